''' <summary>
''' Enumerations of RTP audio codecs and of SCCP message kinds, both backed by Integer with zero as
''' the unset value, so a newly declared variable of either type reads Unknown or None.
''' </summary>
Public Enum RTPAudioType As Integer
    Unknown = 0
    G711Alaw = 1
    G711Ulaw = 2
    GSM8Khz = 3
    G723 = 4
    G729 = 5
    G726 = 6
    G721 = 7
    Speex = 8
    iLBC = 9
    G722 = 10
    G7221 = 11
    L16 = 12
End Enum

''' <summary>
''' Values run without gaps from 0 to 33, so inserting a member in the middle renumbers every member
''' after it; add new kinds at the end if stored or compared numbers must stay the same.
''' </summary>
Public Enum SCCPMessageType As Integer
    None = 0
    StopMediaTransmission = 1
    OpenReceiveChannel = 2
    CloseReceiveChannel = 3
    CallStateMessage = 4
    KeepAliveMessage = 5
    KeepAliveAckMessage = 6
    KeypadButtonMessage = 7
    DisplayTextMessage = 8
    OffHookMessage = 9
    OnHookMessage = 10
    SetSpeakerModeMessage = 11
    OpenReceiveChannelAck = 12
    SelectSoftKeysMessage = 13
    DisplayPromptStatusMessage = 14
    ClearPromptStatusMessage = 15
    ActivateCallPlaneMessage = 16
    StartToneMessage = 17
    StopToneMessage = 18
    SetLampMessage = 19
    DefineTimeDate = 20
    CallInfoMessage = 21
    SetRingerMessage = 22
    StartMediaTransmission = 23 'gives media port to phone
    SoftkeyEventMessage = 24 'softkey event
    DialedNumberMessage = 25 'number that has been dialed
    MediaPathEventMessage = 26
    DisplayPromptStatusV2Message = 27
    StartMediaTransmissionAck = 28
    OpenMultiMediaReceiveChannelAckMessage = 29
    RegisterMessage = 30
    RegisterAckMessage = 31
    UnregisterMessage = 32
    UnregisterAckMessage = 33
End Enum
