' Holds a named set of properties in two parallel lists, one of names and one of property objects,
' where position i of one matches position i of the other. BeanFactory and LoadXml fill both in
' step, and Copy keeps the order. Lookups find a name with IndexOf and use that index in the
' property list, so the first entry wins when a name repeats. The typed getters turn a missing
' name, a wrong type or a failed conversion into a fixed fallback value rather than an exception.
Imports System.Collections
Imports System.Collections.Generic
Imports System
Imports System.Text
Imports System.Xml.Serialization
Namespace BeanDefine
  Public Class Bean

    Private m_Name As String
    ''' <summary>
    ''' Friend so BeanFactory can append names directly; it must stay the same length and order as
    ''' m_PropertyList.
    ''' </summary>
    Friend m_PropertyNameList As List(Of String) = New List(Of String)
    Friend m_PropertyList As List(Of AbstractProperty) = New List(Of AbstractProperty)

    ''' <summary>
    ''' デフォルトコンストラクタ
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>Bean名称</summary>
    Public Property Name() As String
      Get
        Return m_Name
      End Get
      Set(ByVal Value As String)
        m_Name = Value
      End Set
    End Property

    ''' <summary>
    ''' Propertyを取得する
    ''' </summary>
    Public Function GetProperty(ByVal name As String) As AbstractProperty
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      If index > -1 Then
        Return m_PropertyList.Item(index)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Propertyの値を取得する
    ''' </summary>
    ''' <param name="name">Propertyプロパティ名</param>
    Public Function GetValue(ByVal name As String) As Object
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      If index > -1 Then
        Return m_PropertyList.Item(index).GetValue()
      End If
      Return Nothing
    End Function
    Public Function GetValueAsString(ByVal name As String) As String
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      If index > -1 Then
        Dim p As AbstractProperty = m_PropertyList.Item(index)
        ' Convert.ToString turns a Nothing value into an empty string, so only a missing name
        ' gives Nothing here.
        Return Convert.ToString(p.GetValue)
      End If
      Return Nothing
    End Function
    Public Function GetValueAsBoolean(ByVal name As String) As Boolean
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      Try
        ' A missing name leaves index at -1, and Item(-1) throws, which the Catch turns into
        ' False.
        Dim p As AbstractProperty = m_PropertyList.Item(index)
        Dim value As String = GetValueAsString(name)
        If String.Empty.Equals(value) Then
          Return False
        End If
        ' Values such as True or false convert; a string property holding yes throws
        ' FormatException and yields False.
        Return Convert.ToBoolean(p.GetValue)
      Catch Ex As Exception
        Return False
      End Try
    End Function
    Public Function GetValueAsDateTime(ByVal name As String) As DateTime
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      Try
        Dim p As AbstractProperty = m_PropertyList.Item(index)
        ' A property that is not a datetime yields DateTime.MinValue even if its text would parse.
        If p.PropertyType <> AbstractProperty.PropertyTypeEnum.DateTimeProperty Then
          Return DateTime.MinValue
        End If
        Dim value As String = GetValueAsString(name)
        If String.Empty.Equals(value) Then
          Return DateTime.MinValue
        End If
        Return Convert.ToDateTime(p.GetValue)
      Catch Ex As Exception
        Return DateTime.MinValue
      End Try
    End Function
    Public Function GetValueAsInteger(ByVal name As String) As Integer
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      Try
        Dim p As AbstractProperty = m_PropertyList.Item(index)
        ' Integer.MinValue stands for a missing name, a wrong type, an empty value or a failed
        ' conversion, so a stored Integer.MinValue cannot be told apart from those cases.
        If p.PropertyType <> AbstractProperty.PropertyTypeEnum.IntegerProperty Then
          Return Integer.MinValue
        End If
        Dim value As String = GetValueAsString(name)
        If String.Empty.Equals(value) Then
          Return Integer.MinValue
        End If
        Return Convert.ToInt32(p.GetValue)
      Catch Ex As Exception
        Return Integer.MinValue
      End Try
    End Function
    Public Function GetValueAsBean(ByVal name As String) As Bean
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      If index > -1 Then
        Dim p As AbstractProperty = m_PropertyList.Item(index)
        ' CType throws InvalidCastException when the named property holds something other than a
        ' Bean or Nothing, and nothing here catches it.
        Return CType(p.GetValue(), Bean)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Propertyの値を設定する
    ''' </summary>
    ''' <param name="name">Propertyプロパティ名</param>
    ''' <param name="value">値</param>
    Public Function SetValue(ByVal name As String, ByVal value As Object) As Boolean
      Dim index As Integer = m_PropertyNameList.IndexOf(name)
      If index > -1 Then
        ' The property's own SetValue decides whether the value is accepted; an unknown name
        ' returns False and changes nothing.
        Return m_PropertyList.Item(index).SetValue(value)
      End If
      Return False
    End Function


    ''' <summary>
    ''' インスタンスのコピーを生成する（戻り値は生成されたコピーです）
    ''' </summary>
    Public Function Copy() As Bean
      Dim obj As New Bean()
      obj.Name = Name
      For Each key As String In m_PropertyNameList
        obj.m_PropertyNameList.Add(key)
      Next
      For Each prop As AbstractProperty In m_PropertyList
        ' Each property's Copy decides how deep the copy goes; for a BeanProperty the nested bean
        ' is copied too.
        obj.m_PropertyList.Add(prop.Copy())
      Next
      Return obj
    End Function

    ''' <summary>
    ''' インスタンスの一致比較を行う（戻り値は一致した場合 「True」）
    ''' </summary>
    Public Function Equals(ByVal target As Bean) As Boolean
      ' Property order and this bean's Name are not compared; each property is looked up in target
      ' by name and must pass that property's Equals. Passing Nothing throws.
      If target.m_PropertyNameList.Count <> m_PropertyNameList.Count Then
        Return False
      End If
      For Each prop As AbstractProperty In m_PropertyList
        Dim propname As String = prop.Name
        Dim targetProp As AbstractProperty = target.GetProperty(propname)
        If targetProp Is Nothing Then
          Return False
        End If
        If targetProp.Equals(prop) = False Then
          Return False
        End If
      Next
      Return True
    End Function

    ''' <summary>
    ''' インスタンスをXML文字列化する
    ''' </summary>
    Public Function GetXml() As String
      Dim sb As New StringBuilder()
      sb.Append("<bean name=""" + AbstractProperty.Conv2XmlStr(Name) + """>")
      For Each prop As AbstractProperty In m_PropertyList
        ' Each property element is followed by CRLF; this whitespace sits between elements, so
        ' LoadXml, which selects only property elements, ignores it.
        sb.Append(prop.GetXml() + vbCrLf)
      Next
      sb.Append("</bean>")
      Return sb.ToString()
    End Function

    ''' <summary>
    ''' Replaces the name and every property with what GetXml wrote, both lists filled in step.
    ''' </summary>
    Public Sub LoadXml(ByVal xmlString As String)
      Dim xmlDoc As New XmlDocument
      xmlDoc.XmlResolver = Nothing
      xmlDoc.LoadXml(xmlString)
      Name = xmlDoc.DocumentElement.GetAttribute("name")
      m_PropertyNameList.Clear()
      m_PropertyList.Clear()
      For Each node As XmlNode In xmlDoc.DocumentElement.SelectNodes("property")
        Dim prop As AbstractProperty = AbstractProperty.LoadXml(node.OuterXml)
        m_PropertyNameList.Add(prop.Name)
        m_PropertyList.Add(prop)
      Next
    End Sub

    ''' <summary>
    ''' Returns the internal name list itself, so changing it through this reference changes the
    ''' bean's lookups without touching the property list.
    ''' </summary>
    Public Function GetPropertyNames() As IList
      Return m_PropertyNameList
    End Function

  End Class
End Namespace
