''' <summary>
''' H.225.0 call signalling: decodes the start of an H323-UserInformation (ASN.1 aligned PER), as
''' carried in the Q.931 user-user element or straight in a TPKT frame. It reads which message
''' body it holds and, where it can be reached, the non-standard data (for example Avaya CCMS).
''' </summary>
Public Module H225Module

    ''' <summary>
    ''' The root alternatives of h323-message-body, then its extension additions.
    ''' </summary>
    Private ReadOnly RootBodies() As String = {"setup", "callProceeding", "connect", "alerting", "information", "releaseComplete", "facility"}
    Private ReadOnly ExtensionBodies() As String = {"progress", "empty", "status", "statusInquiry", "setupAcknowledge", "notify"}

    ''' <summary>
    ''' One decoded H.225 message: the name of its message body and the bytes it came from.
    ''' </summary>
    Public Class H225Class
        Public Property MessageBody As String = String.Empty
        Public Property Data As Byte() = {}

        Public Overrides Function ToString() As String
            Return "H.225 " & MessageBody & " (" & Data.Length.ToString & " bytes)"
        End Function
    End Class

    ''' <summary>
    ''' An H.225 message whose non-standard data was read: who defined it and its payload.
    ''' </summary>
    Public Class H225NonStandardParameterClass
        Inherits H225Class
        Public Property ObjectIdentifier As Byte() = {}
        Public Property T35CountryCode As Integer = 0
        Public Property T35Extension As Integer = 0
        Public Property ManufacturerCode As Integer = 0
        Public Property Payload As Byte() = {}

        Public Overrides Function ToString() As String
            Return MyBase.ToString & " non-standard data from " & T35CountryCode.ToString & "/" & T35Extension.ToString & "/" & ManufacturerCode.ToString & ": " & ToBytesString(Payload)
        End Function
    End Class

    ''' <summary>
    ''' An H.225 facility message.
    ''' </summary>
    Public Class H323FacilityClass
        Inherits H225Class
    End Class

    ''' <summary>
    ''' Aligned PER reader over a byte array; reading past the end throws.
    ''' </summary>
    Private Class PerReader
        Private ReadOnly mData As Byte()
        Private mBit As Integer = 0
        Public Sub New(bData As Byte())
            mData = bData
        End Sub
        Public Function Bits(iCount As Integer) As Integer
            Dim iValue As Integer = 0
            For i = 1 To iCount
                If mBit >= mData.Length * 8 Then Throw New IndexOutOfRangeException("H.225 data ends early")
                iValue = (iValue << 1) Or ((mData(mBit \ 8) >> (7 - mBit Mod 8)) And 1)
                mBit += 1
            Next
            Return iValue
        End Function
        Public Sub Align()
            mBit = ((mBit + 7) \ 8) * 8
        End Sub
        ''' <summary>
        ''' An aligned length determinant (one byte, or two with the top bit set) and that many
        ''' octets.
        ''' </summary>
        Public Function Octets() As Byte()
            Align()
            Dim iLength As Integer = Bits(8)
            If (iLength And &H80) <> 0 Then iLength = ((iLength And &H3F) << 8) Or Bits(8)
            Dim bOut(iLength - 1) As Byte
            For i = 0 To iLength - 1
                bOut(i) = CByte(Bits(8))
            Next
            Return bOut
        End Function
    End Class

    ''' <summary>
    ''' Returns Nothing for empty or undecodable data. A facility gives an H323FacilityClass; a
    ''' message whose non-standard data follows a body that can be stepped over (an extension
    ''' body, which carries its own length) gives an H225NonStandardParameterClass.
    ''' </summary>
    Public Function Populate(ByVal bData As Byte()) As H225Class
        Try
            If bData Is Nothing OrElse bData.Length = 0 Then Return Nothing
            Dim oReader As New PerReader(bData)
            oReader.Bits(1)                                     ' H323-UserInformation extension bit
            oReader.Bits(1)                                     ' user-data present (not read)
            oReader.Bits(1)                                     ' H323-UU-PDU extension bit
            Dim bNonStandard As Boolean = oReader.Bits(1) = 1   ' nonStandardData present
            Dim bExtensionBody As Boolean = oReader.Bits(1) = 1

            If Not bExtensionBody Then
                Dim iIndex As Integer = oReader.Bits(3)
                If iIndex >= RootBodies.Length Then Return Nothing
                ' A root body has no length of its own, so what follows it is not reached.
                If iIndex = 6 Then Return New H323FacilityClass With {.MessageBody = RootBodies(iIndex), .Data = bData}
                Return New H225Class With {.MessageBody = RootBodies(iIndex), .Data = bData}
            End If

            ' An extension body: a small number for its index, then its value as an open type.
            If oReader.Bits(1) <> 0 Then Return Nothing
            Dim iExtension As Integer = oReader.Bits(6)
            Dim sBody As String = If(iExtension < ExtensionBodies.Length, ExtensionBodies(iExtension), "extension" & iExtension.ToString)
            oReader.Octets()
            If Not bNonStandard Then Return New H225Class With {.MessageBody = sBody, .Data = bData}

            ' NonStandardParameter: the identifier choice (object or h221NonStandard), then data.
            Dim oParameter As New H225NonStandardParameterClass With {.MessageBody = sBody, .Data = bData}
            If oReader.Bits(1) <> 0 Then Return Nothing
            If oReader.Bits(1) = 0 Then
                oParameter.ObjectIdentifier = oReader.Octets()
            Else
                oReader.Bits(1)
                oReader.Align()
                oParameter.T35CountryCode = oReader.Bits(8)
                oParameter.T35Extension = oReader.Bits(8)
                oParameter.ManufacturerCode = oReader.Bits(16)
            End If
            oParameter.Payload = oReader.Octets()
            Return oParameter
        Catch ex As Exception
            Main.hLog.LogDebug("H225Module.Populate: returning nothing. " & ex.Message & ".")
            Return Nothing
        End Try
    End Function

End Module
