' Carries a call identifier and a CccId together with the inherited case, element and time fields,
' and renders them as one line of text. Both new properties serialize as child elements named
' after them. The text prints the call identifier before the CccId.
Imports System.Xml.Serialization
Imports L = App.Text.StringTable

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
Public Class CdcCCOpen
    Inherits CdcMessage

    Private iCallId As String

    Private iCccId As String

    Public Property CallId() As String
        Get
            Return Me.iCallId
        End Get
        Set(ByVal value As String)
            Me.iCallId = value
        End Set
    End Property

    Public Property CccId() As String
        Get
            Return Me.iCccId
        End Get
        Set(ByVal value As String)
            Me.iCccId = value
        End Set
    End Property

    ''' <summary>
    ''' Appends a type label, then each field's label and value. The shared empty-value text
    ''' replaces any value that is Nothing or zero-length, so a CallId of "" yields the CallId label
    ''' followed by that text rather than nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sString As String = String.Empty

        sString &= L.CachedString3434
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
        ' This CallId label is the table entry used by every call-carrying type here. The CccId
        ' label below is shared with CdcCCClose.
        sString &= L.CachedString3423
        If CallId Is Nothing OrElse CallId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CallId
        End If
        sString &= L.CachedString3435
        If CccId Is Nothing OrElse CccId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CccId
        End If

        Return sString
    End Function
End Class
