' Holds an Int32 property that starts at 0 and takes its default from the definition's string.
' SetValue refuses Nothing, empty or undefined input and anything Convert.ToInt32 cannot handle,
' returning False and leaving the value as it was. GetXml always writes a value element, 0
' included.
Namespace BeanDefine
  Public Class IntegerProperty
    Inherits AbstractProperty

    Private m_Value As Integer


    '----------------------------------------
    ' Constructor
    '----------------------------------------
    Public Sub New(ByVal name As String, ByVal category As String, ByVal defaultValue As String, ByVal label As String)
      MyBase.New(name, category, defaultValue, label)

      m_PropertyType = AbstractProperty.PropertyTypeEnum.IntegerProperty
      ' An empty or undefined default is refused, leaving 0.
      SetValue(defaultValue)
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

    Public Overrides Function SetValue(ByVal value As Object) As Boolean
      Try
        If value Is Nothing OrElse String.Empty.Equals(value) OrElse AbstractProperty.UNDEFINED_VALUE.Equals(value) Then
          Return False
        Else
          ' The string 42 gives 42, and the string 4.5 throws FormatException; a Double 4.5 rounds
          ' to even and gives 4; the string 3000000000 overflows. Every throw returns False.
          m_Value = Convert.ToInt32(value)
        End If
      Catch ex As Exception
        Return False
      End Try
      Return True
    End Function

    Public Overrides Function GetXml() As String
      Return "<property name=""" + AbstractProperty.Conv2XmlStr(Name) + """ type=""int""><value>" + m_Value.ToString + "</value></property>"
    End Function

    ''' <summary>
    ''' インスタンスのコピーを生成する（戻り値は生成されたコピーです）
    ''' </summary>
    Public Overrides Function Copy() As AbstractProperty
      ' Built with the default, then overwritten with the current value, so the copy keeps both.
      Dim obj As New IntegerProperty(Name, Category, DefaultValue, Label)
      obj.m_Value = m_Value
      obj.m_PropertyType = m_PropertyType
      Return obj
    End Function

    ''' <summary>
    ''' インスタンスの一致比較を行う（戻り値は一致した場合 「True」）
    ''' </summary>
    Public Overrides Function Equals(ByVal target As AbstractProperty) As Boolean
      If target.PropertyType <> PropertyType Then
        Return False
      End If
      If target.Name.Equals(Name) = False Then
        Return False
      End If
      If target.GetValue.Equals(GetValue()) = False Then
        Return False
      End If
      Return True
    End Function

  End Class
End Namespace
