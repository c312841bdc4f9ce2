''' <summary>
''' The RTP audio that a call party has received: one RTPSynchronizationSourceClass per run of one
''' synchronization source in one recording state, in arrival order. Changing the recording state
''' starts a new run, so a paused span stays apart and is left out when the audio is built.
''' </summary>
<Serializable()> Public Class RTPStreamClass

    Public Enum enumRecordingState
        Recording
        Paused
    End Enum

    Private mSources As New List(Of RTPSynchronizationSourceClass)
    Private mRecordingState As enumRecordingState = enumRecordingState.Recording

    Public Sub New()
    End Sub

    Public Sub AddPacket(RTPPacket As RTPAudioMessageClass)
        SyncLock mSources
            Dim oSource As RTPSynchronizationSourceClass = If(mSources.Count = 0, Nothing, mSources(mSources.Count - 1))
            If oSource Is Nothing OrElse oSource.SynchronizationSourceIdentifier <> RTPPacket.SynchronizationSourceIdentifier OrElse oSource.RecordingState <> mRecordingState Then
                oSource = New RTPSynchronizationSourceClass(RTPPacket.SynchronizationSourceIdentifier, mRecordingState)
                mSources.Add(oSource)
            End If
            oSource.AddPacket(RTPPacket)
        End SyncLock
    End Sub

    Public Sub ChangeRecordingState(eState As enumRecordingState)
        mRecordingState = eState
    End Sub

    Public Sub Clear()
        SyncLock mSources
            mSources.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' The synchronization source of the latest packet; 0 before any packet.
    ''' </summary>
    Public Function CurrentSynchronizationSourceIdentifier() As Long
        SyncLock mSources
            If mSources.Count = 0 Then Return 0
            Return mSources(mSources.Count - 1).SynchronizationSourceIdentifier
        End SyncLock
    End Function

    ''' <summary>
    ''' The recorded audio so far: each recorded run's audio, with silence for a gap of more than
    ''' 100 ms between runs. Paused runs and runs of an unknown codec are left out.
    ''' </summary>
    Public Function BuildAudio() As RTPStreamCompleteClass
        Dim oComplete As New RTPStreamCompleteClass
        Dim dtPreviousEnd As Date? = Nothing
        SyncLock mSources
            For Each oSource As RTPSynchronizationSourceClass In mSources
                If oSource.RecordingState = enumRecordingState.Recording AndAlso oSource.AudioFormat <> RTPAudioType.Unknown Then
                    If dtPreviousEnd.HasValue AndAlso oSource.FirstPacketUTCDateTime > dtPreviousEnd.Value.AddMilliseconds(100) Then
                        oComplete.AppendSilenceItem(oSource.AudioFormat, CInt((oSource.FirstPacketUTCDateTime - dtPreviousEnd.Value).TotalMilliseconds))
                    End If
                    oComplete.AppendItem(oSource.AudioFormat, oSource.BuildAudio())
                End If
                dtPreviousEnd = oSource.LastPacketUTCDateTime
            Next
        End SyncLock
        Return oComplete
    End Function

End Class
