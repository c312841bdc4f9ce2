' Root wrapper for a single message: the XML root element is Cdc, and the name of its one child
' element decides which derived message type the XmlSerializer creates. For example, a Cdc root
' holding a Release element yields Item as a CdcRelease.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
 System.SerializableAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(Namespace:=""),
 System.Xml.Serialization.XmlRootAttribute("Cdc", [Namespace]:="", IsNullable:=False)>
Public Class MessageChoice

    Private iTemField As CdcMessage

    ''' <summary>
    ''' Each element name maps to exactly one type. An Item whose runtime type is not among these
    ''' seven has no element name to be written under.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Answer", GetType(CdcAnswer)),
     System.Xml.Serialization.XmlElementAttribute("CCClose", GetType(CdcCCClose)),
     System.Xml.Serialization.XmlElementAttribute("CCOpen", GetType(CdcCCOpen)),
     System.Xml.Serialization.XmlElementAttribute("Origination", GetType(CdcOrigination)),
     System.Xml.Serialization.XmlElementAttribute("Redirection", GetType(CdcRedirection)),
     System.Xml.Serialization.XmlElementAttribute("Release", GetType(CdcRelease)),
     System.Xml.Serialization.XmlElementAttribute("TerminationAttempt", GetType(CdcTerminationAttempt))> _
    Public Property Item() As CdcMessage
        Get
            Return Me.iTemField
        End Get
        Set(ByVal value As CdcMessage)
            Me.iTemField = value
        End Set
    End Property
End Class
