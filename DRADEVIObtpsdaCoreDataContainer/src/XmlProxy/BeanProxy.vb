Imports System.Xml.Serialization

Namespace XmlProxy

<System.Xml.Serialization.XmlRootAttribute(ElementName:="bean")> _
Public Class BeanProxy

    <XmlElement(ElementName:="property")> _
    Public PropertyInfo() As PropertyProxy
    <XmlAttribute(AttributeName:="name")> _
        Public Name As String


    ''' <summary>
    ''' Grows PropertyInfo by one slot per call and appends the new entry: a Nothing array becomes
    ''' one element, and with 2 entries the ReDim to index 2 gives 3. BeanName keeps its default,
    ''' and the result is always True.
    ''' </summary>
    Public Function AddProperty(ByVal name As String, ByVal typeName As String, ByVal category As String, ByVal defaultvalue As String, ByVal label As String) As Boolean
        Dim pi As New PropertyProxy
        pi.Name = name
        pi.TypeName = typeName
        pi.Category = category
        pi.DefaultValue = defaultvalue
        pi.Label = label
        Dim length As Integer = 0
        If PropertyInfo IsNot Nothing Then
            length = PropertyInfo.Length
        End If
        ReDim Preserve PropertyInfo(length)
        PropertyInfo(length) = pi
        Return True
    End Function
End Class
End Namespace
