' Carries a call identifier and an answering party identifier on top of the case, element and time
' fields it inherits, and renders all of them as one line of text. The XmlSerializer writes both
' new string properties as child elements named after them. ToString only reads these properties
' and has no effect on the XML form.
Imports System.Xml.Serialization
Imports L = App.Text.StringTable

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
Public Class CdcAnswer
    Inherits CdcMessage

    Private iCallId As String

    Private iAnsweringPartyId As String

    Public Property CallId() As String
        Get
            Return Me.iCallId
        End Get
        Set(ByVal value As String)
            Me.iCallId = value
        End Set
    End Property

    Public Property AnsweringPartyId() As String
        Get
            Return Me.iAnsweringPartyId
        End Get
        Set(ByVal value As String)
            Me.iAnsweringPartyId = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the text in a fixed order: a type label first, then a table label and a value for
    ''' each field. A field that is Nothing or zero-length is written as the shared empty-value
    ''' text, so a CdcAnswer with only CallId set still shows every label. OrElse stops before
    ''' Length is read on Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sString As String = String.Empty

        sString &= L.CachedString3418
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
        ' Time label, then EventTimeDate formatted with a table format string. An unset time
        ' prints as Date.MinValue in that format.
        sString &= L.CachedString3421 & EventTimeDate.ToString(L.CachedString3422)
        sString &= L.CachedString3423
        If CallId Is Nothing OrElse CallId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CallId
        End If
        sString &= L.CachedString3424
        If AnsweringPartyId Is Nothing OrElse AnsweringPartyId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= AnsweringPartyId
        End If

        Return sString
    End Function
End Class
