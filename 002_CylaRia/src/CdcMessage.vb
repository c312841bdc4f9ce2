' Base type for every message in this XML set: it holds the case, accessing element and event time
' fields common to all of them. Its XmlInclude list registers the seven derived types, so the
' XmlSerializer accepts them wherever a CdcMessage is expected. The event time is stored as a Date
' but travels in XML as a string through EventTime.
Imports System.Xml.Serialization
Imports L = App.Text.StringTable

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:=""),
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CdcTerminationAttempt)),
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CdcRelease)),
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CdcRedirection)),
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CdcOrigination)),
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CdcCCOpen)),
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CdcCCClose)),
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CdcAnswer))>
Public Class CdcMessage

    Private iAccessingElementIdField As String

    Private iCaseId As String

    ''' <summary>
    ''' Nothing for a Date is Date.MinValue, so an unset time formats as that value instead of
    ''' failing.
    ''' </summary>
    Private iEventTime As Date = Nothing

    Public Property AccessingElementId() As String
        Get
            Return Me.iAccessingElementIdField
        End Get
        Set(ByVal value As String)
            Me.iAccessingElementIdField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as an XML attribute on the message element; the other properties become child
    ''' elements.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property CaseId() As String
        Get
            Return Me.iCaseId
        End Get
        Set(ByVal value As String)
            Me.iCaseId = value
        End Set
    End Property

    ''' <summary>
    ''' Kept out of the XML so that only the string form, EventTime, is serialized. Both properties
    ''' share iEventTime.
    ''' </summary>
    <XmlIgnore()>
    Public Property EventTimeDate() As Date
        Get
            Return Me.iEventTime
        End Get
        Set(ByVal value As Date)
            Me.iEventTime = value
        End Set
    End Property

    Public Property EventTime() As String
        Get
            Return Me.EventTimeDate.ToString(L.CachedString601)
        End Get
        Set(ByVal value As String)
            ' Date.Parse uses the current culture and throws on Nothing or on text it cannot read,
            ' so a bad time value in incoming XML makes deserialization of that message fail.
            Me.EventTimeDate = Date.Parse(value)
        End Set
    End Property
End Class
