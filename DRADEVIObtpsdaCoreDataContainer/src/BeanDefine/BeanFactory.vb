' Builds Bean instances from the definitions in a BeansProxy, which give each bean's name and its
' property list. A bean is looked up by name. Each property definition then becomes the property
' class its type string selects, and nested beans are built the same way by a recursive lookup.
Imports System.Collections.Generic
Imports System
Imports System.Xml.Serialization

Namespace BeanDefine
  Public Class BeanFactory


    Public Shared Function CreateInstanceByBeanName(ByVal _beansProxy As DRADEVIO.bt.psda.Core.DataContainer.XmlProxy.BeansProxy, ByVal beanName As String) As Bean
      For Each _beanProxy As DRADEVIO.bt.psda.Core.DataContainer.XmlProxy.BeanProxy In _beansProxy.BeanList
        ' Linear scan in which the first definition with a matching name wins; no match returns
        ' Nothing, and a Nothing beanName throws.
        If beanName.Equals(_beanProxy.Name) Then
          Return CreateInstanceByProxyObject(_beansProxy, _beanProxy)
        End If
      Next
      Return Nothing
    End Function
    Public Shared Function CreateInstanceByProxyObject(ByVal _beansProxy As DRADEVIO.bt.psda.Core.DataContainer.XmlProxy.BeansProxy, ByVal _beanProxy As DRADEVIO.bt.psda.Core.DataContainer.XmlProxy.BeanProxy) As Bean
      Dim obj As New Bean()
      obj.Name = _beanProxy.Name
      For index As Integer = 0 To _beanProxy.PropertyInfo.Length - 1
        Dim p As DRADEVIO.bt.psda.Core.DataContainer.XmlProxy.PropertyProxy = _beanProxy.PropertyInfo(index)
        Dim nam As String = p.Name
        Dim typ As String = p.TypeName

        ' The name is added in the same pass as its property, so both lists keep the same index.
        obj.m_PropertyNameList.Add(nam)
        Select Case typ
          Case "list"
            Dim u As New ListProperty(nam, p.Category, p.BeanName)
            obj.m_PropertyList.Add(u)
          Case "bean"
            ' An unknown BeanName gives a BeanProperty holding Nothing.
            Dim tmpbean As Bean = CreateInstanceByBeanName(_beansProxy, p.BeanName)
            obj.m_PropertyList.Add(New BeanProperty(nam, p.Category, p.BeanName, tmpbean))
          Case "bool"
            obj.m_PropertyList.Add(New BoolProperty(nam, p.Category, p.DefaultValue, p.Label))
          Case "int"
            obj.m_PropertyList.Add(New IntegerProperty(nam, p.Category, p.DefaultValue, p.Label))
          Case "datetime"
            obj.m_PropertyList.Add(New DateTimeProperty(nam, p.Category, p.DefaultValue, p.Label))
          ' Any other type string, an empty one included, becomes a StringProperty.
          Case Else
            obj.m_PropertyList.Add(New StringProperty(nam, p.Category, p.DefaultValue, p.Label))
        End Select
      Next
      Return obj
    End Function

  End Class

End Namespace
