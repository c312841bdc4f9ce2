' Carries a single CccId on top of the inherited case, element and time fields, and renders them
' as one line of text. The XmlSerializer writes CccId as a child element named after the property.
Imports System.Xml.Serialization
Imports L = App.Text.StringTable

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
Public Class CdcCCClose
    Inherits CdcMessage

    Private iCccId As String

    Public Property CccId() As String
        Get
            Return Me.iCccId
        End Get
        Set(ByVal value As String)
            Me.iCccId = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same layout as the other message types: a type label, then label-and-value
    ''' pairs. The shared empty-value text stands in for any value that is Nothing or zero-length.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sString As String = String.Empty

        sString &= L.CachedString3436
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
        ' This CccId label is the same table entry CdcCCOpen uses, so editing it changes both
        ' outputs.
        sString &= L.CachedString3435
        If CccId Is Nothing OrElse CccId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CccId
        End If

        Return sString
    End Function
End Class
