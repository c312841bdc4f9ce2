' Carries a call identifier plus calling and called party identifiers over the inherited case,
' element and time fields, and renders them as one line of text. Its fields and ToString layout
' match CdcTerminationAttempt except for the leading type label. All three properties serialize as
' child elements named after them.
Imports System.Xml.Serialization
Imports L = App.Text.StringTable

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="")>
Public Class CdcOrigination
    Inherits CdcMessage

    Private iCallId As String

    Private iCallingPartyId As String

    Private iCalledPartyId As String

    Public Property CallId() As String
        Get
            Return Me.iCallId
        End Get
        Set(ByVal value As String)
            Me.iCallId = value
        End Set
    End Property

    Public Property CallingPartyId() As String
        Get
            Return Me.iCallingPartyId
        End Get
        Set(ByVal value As String)
            Me.iCallingPartyId = value
        End Set
    End Property

    Public Property CalledPartyId() As String
        Get
            Return Me.iCalledPartyId
        End Get
        Set(ByVal value As String)
            Me.iCalledPartyId = value
        End Set
    End Property

    ''' <summary>
    ''' Appends the type label, then a label and value for case, element, time, call, calling party
    ''' and called party, in that order. Any value that is Nothing or zero-length is replaced by the
    ''' shared empty-value text, so the line always carries all six labels. OrElse keeps Length from
    ''' being read on Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sString As String = String.Empty

        sString &= L.CachedString3433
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
        ' The calling party and called party labels are the same table entries
        ' CdcTerminationAttempt uses, so a change to either affects both types.
        sString &= L.CachedString3426
        If CallingPartyId Is Nothing OrElse CallingPartyId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CallingPartyId
        End If
        sString &= L.CachedString3427
        If CalledPartyId Is Nothing OrElse CalledPartyId.Length = 0 Then
            sString &= L.GetString1159
        Else
            sString &= CalledPartyId
        End If

        Return sString
    End Function
End Class
