''' <summary>
''' A decoded SIP request: its headers, its body sections and, where a section holds SDP, the
''' session description. SIPModule.SIPDecode builds the subclasses.
''' </summary>
Public MustInherit Class SipMessageClass
    Inherits DecodedMessageClass

    Public Property RequestURI As String = String.Empty
    Public Property Headers As New SIPHeaders
    Public Property ContentSections As New SIPContentSections
    Public Property SipSessionDescription As SIPSessionDescriptionClass = Nothing

    Public ReadOnly Property CallID As String
        Get
            Return Headers.Value("Call-ID")
        End Get
    End Property

    Public ReadOnly Property FromPhoneNumber As String
        Get
            Return GetPhoneNumberFromSIPURL(Headers.Value("From"))
        End Get
    End Property

    Public ReadOnly Property FromDisplayInfo As String
        Get
            Return GetDisplayInfoFromSIPAddressHeader(Headers.Value("From"))
        End Get
    End Property

    Public ReadOnly Property ToPhoneNumber As String
        Get
            Return GetPhoneNumberFromSIPURL(Headers.Value("To"))
        End Get
    End Property

    Friend Sub Populate(sRequestURI As String, oHeaders As SIPHeaders, sBody As String)
        RequestURI = sRequestURI
        Headers = oHeaders
        ContentSections = SIPContentSections.Parse(oHeaders.Value("Content-Type"), oHeaders.Value("Content-Disposition"), sBody)
        Dim oSDPSection As SIPContentSection = ContentSections.Item("application/sdp")
        If oSDPSection IsNot Nothing Then
            Try
                SipSessionDescription = SIPSessionDescriptionClass.Parse(oSDPSection.Body)
            Catch ex As Exception
                SipSessionDescription = Nothing
            End Try
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Me.GetType.Name & " " & RequestURI & " Call-ID: " & CallID & " From: " & Headers.Value("From") & " To: " & Headers.Value("To")
    End Function

End Class

Public Class SipINVITEMessageClass
    Inherits SipMessageClass
End Class

Public Class SipINFOMessageClass
    Inherits SipMessageClass
End Class

Public Class SipUPDATEMessageClass
    Inherits SipMessageClass
End Class

Public Class SipBYEMessageClass
    Inherits SipMessageClass
End Class

Public Class SipOPTIONSMessageClass
    Inherits SipMessageClass
End Class

Public Class SipACKMessageClass
    Inherits SipMessageClass
End Class

''' <summary>A response: RequestURI holds its status code.</summary>
Public Class SipResponseMessageClass
    Inherits SipMessageClass
End Class

''' <summary>
''' One header of a SIP message. Repeated headers are held once, their values joined with ", ".
''' Its elements are the ";name=value" parameters of the value, inside and after the angle
''' brackets; callers name them with or without the "element" prefix.
''' </summary>
Public Class SIPHeader

    Public Property Name As String = String.Empty
    Public Property Value As String = String.Empty

    Public Function ContainsElement(sName As String) As Boolean
        Return Elements.ContainsKey(ElementKey(sName))
    End Function

    ''' <summary>Empty when the element is absent or has no value.</summary>
    Public Function GetElementValue(sName As String) As String
        Dim sValue As String = Nothing
        If Elements.TryGetValue(ElementKey(sName), sValue) Then Return sValue
        Return String.Empty
    End Function

    Private Shared Function ElementKey(sName As String) As String
        If sName Is Nothing Then Return String.Empty
        If sName.StartsWith("element", StringComparison.OrdinalIgnoreCase) Then Return sName.Substring(7)
        Return sName
    End Function

    Private Function Elements() As Dictionary(Of String, String)
        Dim oElements As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each sPart As String In Value.Split(";"c).Skip(1)
            Dim sParameter As String = sPart.Split(">"c)(0).Trim
            Dim iEquals As Integer = sParameter.IndexOf("="c)
            Dim sKey As String = If(iEquals < 0, sParameter, sParameter.Substring(0, iEquals)).Trim
            If sKey.Length > 0 AndAlso Not oElements.ContainsKey(sKey) Then
                oElements.Add(sKey, If(iEquals < 0, String.Empty, sParameter.Substring(iEquals + 1).Trim.Trim(""""c)))
            End If
        Next
        Return oElements
    End Function

End Class

''' <summary>
''' The headers of a SIP message by name, ignoring case; compact names (i, f, t, v, m, l, c, k)
''' are held under their full names.
''' </summary>
Public Class SIPHeaders

    Private ReadOnly oHeaders As New Dictionary(Of String, SIPHeader)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly oKeys As New List(Of String)

    ''' <summary>Reads the header lines after the start line (sLines(0)); folded lines are joined.</summary>
    Public Shared Function Parse(sLines() As String) As SIPHeaders
        Dim oResult As New SIPHeaders
        Dim sName As String = Nothing
        Dim sValue As String = Nothing
        For iLine As Integer = 1 To sLines.Length
            Dim sLine As String = If(iLine < sLines.Length, sLines(iLine), String.Empty)
            If sLine.Length > 0 AndAlso (sLine(0) = " "c OrElse sLine(0) = vbTab) AndAlso sName IsNot Nothing Then
                sValue &= " " & sLine.Trim
                Continue For
            End If
            If sName IsNot Nothing Then oResult.Add(sName, sValue)
            sName = Nothing
            Dim iColon As Integer = sLine.IndexOf(":"c)
            If iColon > 0 Then
                sName = sLine.Substring(0, iColon).Trim
                sValue = sLine.Substring(iColon + 1).Trim
            End If
        Next
        Return oResult
    End Function

    Public Sub Add(sName As String, sValue As String)
        Select Case sName.ToLowerInvariant
            Case "i" : sName = "Call-ID"
            Case "f" : sName = "From"
            Case "t" : sName = "To"
            Case "v" : sName = "Via"
            Case "m" : sName = "Contact"
            Case "l" : sName = "Content-Length"
            Case "c" : sName = "Content-Type"
            Case "k" : sName = "Supported"
        End Select
        If oHeaders.ContainsKey(sName) Then
            oHeaders(sName).Value &= ", " & sValue
        Else
            oHeaders.Add(sName, New SIPHeader With {.Name = sName, .Value = sValue})
            oKeys.Add(sName)
        End If
    End Sub

    ''' <summary>Empty when the header is absent.</summary>
    Public Function Value(sName As String) As String
        If Not oHeaders.ContainsKey(sName) Then Return String.Empty
        Return oHeaders(sName).Value
    End Function

    Public Function Contains(sName As String) As Boolean
        Return oHeaders.ContainsKey(sName)
    End Function

    ''' <summary>Nothing when the header is absent.</summary>
    Public Function Item(sName As String) As SIPHeader
        If Not oHeaders.ContainsKey(sName) Then Return Nothing
        Return oHeaders(sName)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return oKeys.Count
        End Get
    End Property

    Public ReadOnly Property AllKeys As String()
        Get
            Return oKeys.ToArray
        End Get
    End Property

End Class

''' <summary>
''' One section of a message body: the whole body, or one part of a multipart body
''' (ParentContentType then names the multipart type).
''' </summary>
Public Class SIPContentSection
    Public Property ContentType As String = String.Empty
    Public Property ContentDisposition As String = String.Empty
    Public Property ParentContentType As String = String.Empty
    Public Property Body As String = String.Empty
End Class

''' <summary>
''' The sections of a message body in order: the whole body first, then the parts of a
''' multipart body (nested ones included). Types compare without their parameters, ignoring
''' case.
''' </summary>
Public Class SIPContentSections

    Private ReadOnly oSections As New List(Of SIPContentSection)

    Public Shared Function Parse(sContentType As String, sContentDisposition As String, sBody As String) As SIPContentSections
        Dim oResult As New SIPContentSections
        If sBody IsNot Nothing AndAlso sBody.Length > 0 Then oResult.AddSection(sContentType, sContentDisposition, String.Empty, sBody)
        Return oResult
    End Function

    Private Sub AddSection(sContentType As String, sContentDisposition As String, sParentContentType As String, sBody As String)
        Dim sType As String = MediaType(sContentType)
        oSections.Add(New SIPContentSection With {.ContentType = sType, .ContentDisposition = MediaType(sContentDisposition), .ParentContentType = sParentContentType, .Body = sBody})
        If Not sType.StartsWith("multipart/") Then Exit Sub

        Dim oBoundary As New SIPHeader With {.Value = sContentType}
        Dim sBoundary As String = oBoundary.GetElementValue("boundary")
        If sBoundary.Length = 0 Then Exit Sub
        Dim sParts() As String = sBody.Split({"--" & sBoundary}, StringSplitOptions.None)
        For iPart As Integer = 1 To sParts.Length - 1
            Dim sPart As String = sParts(iPart)
            If sPart.StartsWith("--") Then Exit For
            If sPart.StartsWith(vbCrLf) Then sPart = sPart.Substring(2)
            If sPart.EndsWith(vbCrLf) Then sPart = sPart.Substring(0, sPart.Length - 2)
            Dim sPartHead As String = String.Empty
            Dim iHeadEnd As Integer = sPart.IndexOf(vbCrLf & vbCrLf)
            If sPart.StartsWith(vbCrLf) Then
                sPart = sPart.Substring(2)
            ElseIf iHeadEnd >= 0 Then
                sPartHead = sPart.Substring(0, iHeadEnd)
                sPart = sPart.Substring(iHeadEnd + 4)
            End If
            Dim oPartHeaders As SIPHeaders = SIPHeaders.Parse((vbCrLf & sPartHead).Split({vbCrLf}, StringSplitOptions.None))
            AddSection(oPartHeaders.Value("Content-Type"), oPartHeaders.Value("Content-Disposition"), sType, sPart)
        Next
    End Sub

    Private Shared Function MediaType(sValue As String) As String
        If sValue Is Nothing Then Return String.Empty
        Return sValue.Split(";"c)(0).Trim.ToLowerInvariant
    End Function

    Public Function Contains(sContentType As String) As Boolean
        Return Item(sContentType) IsNot Nothing
    End Function

    Public Function Contains(sContentType As String, sInner As String) As Boolean
        Return Item(sContentType, sInner) IsNot Nothing
    End Function

    ''' <summary>The first section of that type; Nothing when there is none.</summary>
    Public Function Item(sContentType As String) As SIPContentSection
        Return oSections.FirstOrDefault(Function(o) o.ContentType = MediaType(sContentType))
    End Function

    ''' <summary>
    ''' A section of sContentType whose disposition is sInner, or a part of type sInner within a
    ''' multipart body of type sContentType; Nothing when there is none.
    ''' </summary>
    Public Function Item(sContentType As String, sInner As String) As SIPContentSection
        Dim sType As String = MediaType(sContentType)
        Dim sInnerType As String = MediaType(sInner)
        Return oSections.FirstOrDefault(Function(o) (o.ContentType = sType AndAlso o.ContentDisposition = sInnerType) OrElse (o.ParentContentType = sType AndAlso o.ContentType = sInnerType))
    End Function

    Public Function Item(iIndex As Integer) As SIPContentSection
        Return oSections(iIndex)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return oSections.Count
        End Get
    End Property

End Class

''' <summary>
''' One SDP attribute: Value is the text after "a=", Name the part before its first colon.
''' </summary>
Public Class SIPSDPAttribute

    Public Property Value As String = String.Empty

    Public ReadOnly Property Name As String
        Get
            Return Value.Split(":"c)(0).Trim
        End Get
    End Property

    ''' <summary>
    ''' An SDES crypto attribute (RFC 4568): "crypto:tag suite inline:key|lifetime|mki".
    ''' </summary>
    <Serializable>
    Public Class Crypto
        Public Property Tag As Integer = 0
        Public Property Suite As String = String.Empty
        ''' <summary>The base64 master key and salt of the inline key parameter.</summary>
        Public Property Key As String = String.Empty

        ''' <summary>Nothing when the attribute is not a crypto attribute with tag, suite and key.</summary>
        Public Shared Function FromAttribute(oAttribute As SIPSDPAttribute) As Crypto
            If oAttribute Is Nothing Then Return Nothing
            Dim iColon As Integer = oAttribute.Value.IndexOf(":"c)
            If iColon < 0 Then Return Nothing
            Dim sFields() As String = oAttribute.Value.Substring(iColon + 1).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim iTag As Integer
            If sFields.Length < 3 OrElse Not Integer.TryParse(sFields(0), iTag) OrElse Not sFields(2).StartsWith("inline:") Then Return Nothing
            Return New Crypto With {.Tag = iTag, .Suite = sFields(1), .Key = sFields(2).Substring(7).Split("|"c)(0)}
        End Function
    End Class

End Class

''' <summary>
''' The SDP attributes of a session description in the order they appear; duplicates are kept.
''' </summary>
Public Class SIPSDPAttributes

    Private ReadOnly oAttributes As New List(Of SIPSDPAttribute)

    Public Sub Add(sValue As String)
        oAttributes.Add(New SIPSDPAttribute With {.Value = If(sValue, String.Empty).Trim})
    End Sub

    Public Function Contains(sName As String) As Boolean
        Return FirstItem(sName) IsNot Nothing
    End Function

    ''' <summary>Nothing when no attribute has that name.</summary>
    Public Function FirstItem(sName As String) As SIPSDPAttribute
        Return oAttributes.FirstOrDefault(Function(o) o.Name = sName)
    End Function

    Public Function Items(sName As String) As SIPSDPAttribute()
        Return oAttributes.Where(Function(o) o.Name = sName).ToArray
    End Function

End Class
