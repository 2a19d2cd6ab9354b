Imports System.Xml.Serialization

Namespace XmlProxy
<System.Xml.Serialization.XmlRootAttribute(ElementName:="beans")> _
Public Class BeansProxy
    ''' <summary>
    ''' Each bean serializes as a repeated bean element directly under beans, with no wrapper
    ''' element around the list.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(ElementName:="bean")> _
    Public BeanList() As BeanProxy
    <XmlAttribute(AttributeName:="name")> _
        Public Name As String

End Class
End Namespace
