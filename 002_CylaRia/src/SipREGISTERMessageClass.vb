' Holds values for a SIP REGISTER message: the From display name and URL, the User-Agent string,
' an optional expiry in seconds and the full header set. The class only stores these values and
' formats a summary of them for logging. Empty strings and a missing expiry are shown as 'none' in
' that summary, and the header set is left out of it.
Imports App.Text

Public Class SipREGISTERMessageClass
    Inherits DecodedMessageClass

#Region "Properties"
    Private _FromDisplayInfo As String = String.Empty
    Private _FromURL As String = String.Empty
    Private _UserAgent As String = String.Empty
    ''' <summary>
    ''' This is nullable so an absent expiry can be told apart from an explicit zero; ToString
    ''' prints 'none' when it has no value.
    ''' </summary>
    Private _ExpiresSeconds As Integer? = Nothing
    ''' <summary>
    ''' This is kept for callers but is not included in ToString output.
    ''' </summary>
    Private _Headers As SIPHeaders = Nothing

    Public Property FromDisplayInfo() As String
        Get
            Return _FromDisplayInfo
        End Get
        Set(ByVal value As String)
            _FromDisplayInfo = value
        End Set
    End Property

    Public Property FromURL() As String
        Get
            Return _FromURL
        End Get
        Set(ByVal value As String)
            _FromURL = value
        End Set
    End Property

    Public Property UserAgent() As String
        Get
            Return _UserAgent
        End Get
        Set(ByVal value As String)
            _UserAgent = value
        End Set
    End Property

    Public Property ExpiresSeconds() As Integer?
        Get
            Return _ExpiresSeconds
        End Get
        Set(ByVal value As Integer?)
            _ExpiresSeconds = value
        End Set
    End Property

    Public Property Headers() As SIPHeaders
        Get
            Return _Headers
        End Get
        Set(ByVal value As SIPHeaders)
            _Headers = value
        End Set
    End Property

#End Region

    Public Overrides Function ToString() As String
        Try
            Dim sStringToReturn As String = String.Empty

            ' Each field fragment is concatenated straight onto the previous one after this
            ' prefix.
            sStringToReturn = StringTable.GetString3717()

            ' Length is read directly, so these string properties are expected to stay
            ' non-Nothing, as their String.Empty defaults are.
            If (Me.FromDisplayInfo.Length = 0) Then
                sStringToReturn = sStringToReturn + "FromDisplayInfo: none"
            Else
                sStringToReturn = sStringToReturn + "FromDisplayInfo: " + Me.FromDisplayInfo
            End If

            If (Me.FromURL.Length = 0) Then
                sStringToReturn = sStringToReturn + "FromURL: none"
            Else
                sStringToReturn = sStringToReturn + "FromURL: " + Me.FromURL
            End If

            If (Me.UserAgent.Length = 0) Then
                sStringToReturn = sStringToReturn + "UserAgent: none"
            Else
                sStringToReturn = sStringToReturn + "UserAgent: " + Me.UserAgent
            End If

            If Not Me.ExpiresSeconds.HasValue Then
                sStringToReturn = sStringToReturn + "ExpiresSeconds: none"
            Else
                sStringToReturn = sStringToReturn + "ExpiresSeconds: " + Me.ExpiresSeconds.Value.ToString()
            End If

            Return sStringToReturn
        Catch excp As Exception
            ' Logs the message and stack trace, then rethrows so callers still see the failure.
            hLog.LogNormal(StringTable.GetString3726() + excp.Message + vbCrLf + vbTab + excp.StackTrace + StringTable.CachedString59())
            Throw
        End Try
    End Function

End Class
