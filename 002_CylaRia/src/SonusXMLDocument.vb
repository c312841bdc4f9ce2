''' <summary>
''' The recording metadata of a Sonus SIPREC INVITE (RFC 7865 style): the first participant is
''' the caller and the second the destination, each with a nameID whose aor holds the number
''' and whose name element holds the name. Elements are matched by local name, so any namespace
''' or prefix is accepted. Missing values read as empty.
''' </summary>
Public Class SonusXMLDocument

    Private oDocument As New System.Xml.XmlDocument

    Public Sub LoadXML(ByVal sXMLBody As String)
        oDocument = New System.Xml.XmlDocument
        oDocument.LoadXml(sXMLBody)
    End Sub

    Public ReadOnly Property CallerPhoneNumber As String
        Get
            Return GetPhoneNumberFromSIPURL(ParticipantValue(1, "/@aor"))
        End Get
    End Property

    Public ReadOnly Property CallerName As String
        Get
            Return ParticipantValue(1, "/*[local-name()='name']")
        End Get
    End Property

    Public ReadOnly Property DestinationPhoneNumber As String
        Get
            Return GetPhoneNumberFromSIPURL(ParticipantValue(2, "/@aor"))
        End Get
    End Property

    Public ReadOnly Property DestinationName As String
        Get
            Return ParticipantValue(2, "/*[local-name()='name']")
        End Get
    End Property

    Private Function ParticipantValue(iParticipant As Integer, sPath As String) As String
        Dim oNode As System.Xml.XmlNode = oDocument.SelectSingleNode("(//*[local-name()='participant'])[" & iParticipant.ToString & "]/*[local-name()='nameID']" & sPath)
        If oNode Is Nothing Then Return String.Empty
        Return oNode.InnerText.Trim
    End Function

End Class
