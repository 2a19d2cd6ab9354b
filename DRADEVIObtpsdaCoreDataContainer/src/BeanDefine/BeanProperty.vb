' Wraps a nested Bean as a property value, together with the definition name it was built from.
' The nested bean is written inside a value element, deep-copied by Copy and compared by content
' in Equals.
Namespace BeanDefine
  Public Class BeanProperty
    Inherits AbstractProperty

    ''' <summary>
    ''' May be Nothing; GetXml then writes an element with no value.
    ''' </summary>
    Private m_Value As Bean
    ''' <summary>
    ''' GetXml does not write this; LoadXml recovers it from the nested bean's name, or leaves it
    ''' empty when there is none.
    ''' </summary>
    Private m_BeanName As String


    '----------------------------------------
    ' Constructor
    '----------------------------------------
    Public Sub New(ByVal name As String, ByVal category As String, ByVal beanName As String, ByVal defaultBean As Bean)
      MyBase.New(name, category, "", "")
      m_PropertyType = AbstractProperty.PropertyTypeEnum.BeanProperty
      m_BeanName = beanName
      m_Value = defaultBean
    End Sub

    '----------------------------------------
    ' Method
    '----------------------------------------
    ''' <summary>
    ''' Property値
    ''' </summary>
    Public Overrides Function GetValue() As Object
      Return m_Value
    End Function
    Public ReadOnly Property BeanName() As String
      Get
        Return m_BeanName
      End Get
    End Property
    Public Overrides Function SetValue(ByVal value As Object) As Boolean
      Try
        ' A value that is not a Bean throws InvalidCastException, so the method returns False and
        ' keeps the old value; Nothing is accepted and clears it.
        m_Value = CType(value, Bean)
      Catch ex As Exception
        Return False
      End Try
      Return True
    End Function
    Public Overrides Function GetXml() As String
      If m_Value Is Nothing Then
        Return "<property name=""" + AbstractProperty.Conv2XmlStr(Name) + """ type=""bean""/>"
      End If
      Return "<property name=""" + AbstractProperty.Conv2XmlStr(Name) + """ type=""bean""><value>" + m_Value.GetXml + "</value></property>"
    End Function


    ''' <summary>
    ''' インスタンスのコピーを生成する（戻り値は生成されたコピーです）
    ''' </summary>
    Public Overrides Function Copy() As AbstractProperty
      ' Bean.Copy duplicates the nested bean, so the copy does not share this Bean object.
      Dim obj As New BeanProperty(Name, Category, BeanName, If(m_Value Is Nothing, Nothing, m_Value.Copy()))
      obj.m_PropertyType = m_PropertyType
      Return obj
    End Function

    ''' <summary>
    ''' インスタンスの一致比較を行う（戻り値は一致した場合 「True」）
    ''' </summary>
    Public Overrides Function Equals(ByVal target As AbstractProperty) As Boolean
      ' Checked first so that the CType below only sees the value of a property of the bean type.
      If target.PropertyType <> PropertyType Then
        Return False
      End If
      If target.Name.Equals(Name) = False Then
        Return False
      End If
      ' The nested beans are compared with Bean.Equals, so a deep copy equals its source. Two
      ' empty values are equal.
      Dim value As Bean = CType(target.GetValue, Bean)
      If value Is Nothing OrElse m_Value Is Nothing Then
        Return value Is m_Value
      End If
      If value.Equals(m_Value) = False Then
        Return False
      End If
      Return True
    End Function

  End Class
End Namespace
