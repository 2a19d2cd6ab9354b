' Defines the common shape of a named, typed value held in a Bean: a name, label, category and
' default string kept here, plus a type tag each subclass sets in its constructor. Subclasses
' supply reading, writing, copying, comparing and XML output. LoadXml reverses that output: it
' picks the subclass from the type attribute and feeds the value text through that subclass's
' SetValue. Conv2XmlStr escapes the names written into those attributes.
Imports System
Imports System.Web
Namespace BeanDefine
  Public MustInherit Class AbstractProperty

    Private m_PropertyName As String
    Private m_Label As String
    Private m_DefaultValue As String
    Private m_Category As String
    ''' <summary>
    ''' Set by each subclass constructor and exposed read-only through PropertyType; Bean's typed
    ''' getters and every shown Equals compare on it.
    ''' </summary>
    Protected m_PropertyType As PropertyTypeEnum

    ''' <summary>
    ''' The setters treat this string like Nothing or an empty string: the bool and int setters
    ''' refuse it, and the datetime setter stores its minimum.
    ''' </summary>
    Public Const UNDEFINED_VALUE As String = "undefined"


    '----------------------------------------
    ' Constructor
    '----------------------------------------
    Private Sub New()
    End Sub
    ''' <summary>
    ''' The only usable constructor, so every subclass must pass name, category, default and label;
    ''' the default is stored as given, and each subclass decides how to apply it.
    ''' </summary>
    Protected Sub New(ByVal name As String, ByVal category As String, ByVal defaultValue As String, ByVal label As String)
      m_PropertyName = name
      m_Category = category
      m_DefaultValue = defaultValue
      m_Label = label
    End Sub

    '----------------------------------------
    ' Property
    '----------------------------------------
    ''' <summary>
    ''' Property名
    ''' </summary>
    Public Property Name() As String
      Get
        Return m_PropertyName
      End Get
      Set(ByVal Value As String)
        m_PropertyName = Value
      End Set
    End Property
    Public Property Label() As String
      Get
        Return m_Label
      End Get
      Set(ByVal Value As String)
        m_Label = Value
      End Set
    End Property
    ''' <summary>
    ''' デフォルト値 
    ''' </summary>
    Public Property DefaultValue() As String
      Get
        Return m_DefaultValue
      End Get
      Set(ByVal Value As String)
        m_DefaultValue = Value
      End Set
    End Property
    Public Property Category() As String
      Get
        Return m_Category
      End Get
      Set(ByVal Value As String)
        m_Category = Value
      End Set
    End Property
    ''' <summary>
    ''' Property種別
    ''' </summary>
    Public ReadOnly Property PropertyType() As PropertyTypeEnum
      Get
        Return m_PropertyType
      End Get
    End Property


    Public Enum PropertyTypeEnum
      ''' <summary>文字列Property種別</summary>
      StringProperty
      ''' <summary>数値Property種別</summary>
      IntegerProperty
      ''' <summary>真偽値Property種別</summary>
      BooleanProperty
      ''' <summary>日時Property種別</summary>
      DateTimeProperty
      ''' <summary>Beanクラス種別</summary>
      BeanProperty
      ''' <summary>リスト クラス種別</summary>
      ListProperty
    End Enum

    '----------------------------------------
    ' Method
    '----------------------------------------
    ''' <summary>
    ''' Property値
    ''' </summary>
    Public MustOverride Function GetValue() As Object
    Public MustOverride Function SetValue(ByVal value As Object) As Boolean
    Public MustOverride Function GetXml() As String
    Public MustOverride Function Copy() As AbstractProperty
    Public MustOverride Function Equals(ByVal target As AbstractProperty) As Boolean

    ''' <summary>
    ''' Reads what a property's GetXml writes into a new property of the type it names. Values go
    ''' through that property's SetValue, and a missing value element leaves its empty default.
    ''' </summary>
    Public Shared Function LoadXml(ByVal xmlString As String) As AbstractProperty
      Dim xmlDoc As New XmlDocument
      ' With no resolver, any DTD or external entity named in the input is not fetched while
      ' parsing.
      xmlDoc.XmlResolver = Nothing
      xmlDoc.LoadXml(xmlString)
      Dim node As XmlElement = xmlDoc.DocumentElement
      Dim name As String = node.GetAttribute("name")
      Dim values As XmlNodeList = node.SelectNodes("value")
      Dim prop As AbstractProperty
      ' Category is not carried in the XML, so each constructor below gets an empty category; the
      ' scalar types also get an empty default and label.
      Select Case node.GetAttribute("type")
        Case "list"
          Dim list As New ListProperty(name, "", node.GetAttribute("itemBeanName"))
          For Each value As XmlNode In values
            Dim item As New Bean()
            item.LoadXml(value.InnerXml)
            list.Add(item)
          Next
          Return list
        Case "bean"
          ' The nested bean's name is its definition name, as BeanFactory makes it.
          Dim inner As Bean = Nothing
          If values.Count > 0 Then
            inner = New Bean()
            inner.LoadXml(values(0).InnerXml)
          End If
          Return New BeanProperty(name, "", If(inner Is Nothing, "", inner.Name), inner)
        Case "bool"
          prop = New BoolProperty(name, "", "", "")
        Case "yesno"
          prop = New YesNoProperty(name, "", "", "")
        Case "int"
          prop = New IntegerProperty(name, "", "", "")
        Case "datetime"
          prop = New DateTimeProperty(name, "", "", "")
        Case Else
          prop = New StringProperty(name, "", "", "")
      End Select
      ' Only the first value element is read, as its InnerText; for example, a property element
      ' named age of type int whose value element holds 42 gives an IntegerProperty named age
      ' holding 42.
      If values.Count > 0 Then
        prop.SetValue(values(0).InnerText)
      End If
      Return prop
    End Function

    ''' <summary>
    ''' HTML-encodes the text so it fits inside a double-quoted attribute, e.g. a&lt;b&amp;"c
    ''' becomes a&amp;lt;b&amp;amp;&amp;quot;c.
    ''' </summary>
    Public Shared Function Conv2XmlStr(ByVal target As String) As String
      Return HttpUtility.HtmlEncode(target)
    End Function

  End Class
End Namespace
