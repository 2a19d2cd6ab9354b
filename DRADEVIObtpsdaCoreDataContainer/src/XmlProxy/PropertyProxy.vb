Imports System.Xml.Serialization

Namespace XmlProxy
<System.Xml.Serialization.XmlRootAttribute(ElementName:="property")> _
Public Class PropertyProxy
    ''' <summary>
    ''' Every attribute starts as this value, and XmlSerializer builds objects through the default
    ''' constructor, so attributes absent from the XML read back as undefined rather than Nothing.
    ''' </summary>
    Public Const NOVALUESTRING As String = "undefined"

    <XmlAttribute(AttributeName:="name")> _
    Public Name As String = NOVALUESTRING

    <XmlAttribute(AttributeName:="label")> _
    Public Label As String = NOVALUESTRING

    <XmlAttribute(AttributeName:="category")> _
    Public Category As String = NOVALUESTRING

    <XmlAttribute(AttributeName:="type")> _
    Public TypeName As String = NOVALUESTRING

    <XmlAttribute(AttributeName:="defaultvalue")> _
    Public DefaultValue As String = NOVALUESTRING

    <XmlAttribute(AttributeName:="beanName")> _
    Public BeanName As String = NOVALUESTRING
End Class
End Namespace
