' Carries a call identifier and the parties a call was moved from and to, in addition to the
' inherited case, element and time fields, and renders them as one line of text. The three
' properties serialize as child elements named after them. The text puts the source party before
' the target party.
Imports System.Xml.Serialization
Imports L = App.Text.StringTable

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
Public Class CdcRedirection
    Inherits CdcMessage

    Private iCallId As String

    Private iRedirectedFromPartyId As String

    Private iRedirectedToPartyId As String

    Public Property CallId() As String
        Get
            Return Me.iCallId
        End Get
        Set(ByVal value As String)
            Me.iCallId = value
        End Set
    End Property

    Public Property RedirectedFromPartyId() As String
        Get
            Return Me.iRedirectedFromPartyId
        End Get
        Set(ByVal value As String)
            Me.iRedirectedFromPartyId = value
        End Set
    End Property

    Public Property RedirectedToPartyId() As String
        Get
            Return Me.iRedirectedToPartyId
        End Get
        Set(ByVal value As String)
            Me.iRedirectedToPartyId = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the line field by field in a fixed order. Each string field is checked with OrElse,
    ''' so Length is never read on Nothing, and a missing or empty value prints the shared
    ''' empty-value text. For example, RedirectedToPartyId = Nothing still yields its label followed
    ''' by that text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sString As String = String.Empty

        sString &= L.CachedString3430
        sString &= L.CachedString3419
        If CaseId Is Nothing OrElse CaseId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CaseId
        End If
        sString &= L.CachedString3420
        If AccessingElementId Is Nothing OrElse AccessingElementId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= AccessingElementId
        End If
        sString &= L.CachedString3421 & EventTimeDate.ToString(L.CachedString3422)
        sString &= L.CachedString3423
        If CallId Is Nothing OrElse CallId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CallId
        End If
        ' Among these message types, the from and to labels are table entries used only here.
        sString &= L.CachedString3431
        If RedirectedFromPartyId Is Nothing OrElse RedirectedFromPartyId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= RedirectedFromPartyId
        End If
        sString &= L.CachedString3432
        If RedirectedToPartyId Is Nothing OrElse RedirectedToPartyId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= RedirectedToPartyId
        End If

        Return sString
    End Function
End Class
