' Carries a call identifier and a release reason over the inherited case, element and time fields,
' and renders them as one line of text. ReleaseReason is free text, and nothing in this type
' limits its values. Both properties serialize as child elements named after them.
Imports System.Xml.Serialization
Imports L = App.Text.StringTable

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
Public Class CdcRelease
    Inherits CdcMessage

    Private iCallId As String

    Private iReleaseReason As String

    Public Property CallId() As String
        Get
            Return Me.iCallId
        End Get
        Set(ByVal value As String)
            Me.iCallId = value
        End Set
    End Property

    Public Property ReleaseReason() As String
        Get
            Return Me.iReleaseReason
        End Get
        Set(ByVal value As String)
            Me.iReleaseReason = value
        End Set
    End Property

    ''' <summary>
    ''' Appends the type label, then a label and value for case, element, time, call and reason.
    ''' Values that are Nothing or zero-length become the shared empty-value text, so a release with
    ''' no reason still ends with the reason label.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sString As String = String.Empty

        sString &= L.CachedString3428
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
        ' This time format is the table entry every message type's ToString uses; it is a
        ' different entry from the one EventTime serializes with.
        sString &= L.CachedString3421 & EventTimeDate.ToString(L.CachedString3422)
        sString &= L.CachedString3423
        If CallId Is Nothing OrElse CallId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CallId
        End If
        sString &= L.CachedString3429
        If ReleaseReason Is Nothing OrElse ReleaseReason.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= ReleaseReason
        End If

        Return sString
    End Function
End Class
