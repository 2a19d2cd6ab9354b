' Holds a Boolean property that starts False and takes its default from the definition's string.
' SetValue accepts anything Convert.ToBoolean handles and refuses empty or undefined input,
' keeping the current value. GetXml writes True or False, which SetValue reads back on load.
Namespace BeanDefine
  Public Class BoolProperty
    Inherits AbstractProperty

    Private m_Value As Boolean = False


    '----------------------------------------
    ' Constructor
    '----------------------------------------
    Public Sub New(ByVal name As String, ByVal category As String, ByVal defaultValue As String, ByVal label As String)
      MyBase.New(name, category, defaultValue, label)
      m_PropertyType = AbstractProperty.PropertyTypeEnum.BooleanProperty
      ' An empty or undefined default is refused, so the value stays False.
      Me.SetValue(defaultValue)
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
        ' Returns False without touching m_Value, so a refused input keeps whatever was stored
        ' before.
        If value Is Nothing OrElse String.Empty.Equals(value) OrElse AbstractProperty.UNDEFINED_VALUE.Equals(value) Then
          Return False
        Else
          ' Strings must read true or false in any case; the string 1 throws FormatException and
          ' returns False, while the number 1 converts to True.
          m_Value = Convert.ToBoolean(value)
        End If
      Catch ex As Exception
        Return False
      End Try
      Return True
    End Function
    Public Overrides Function GetXml() As String
      Return "<property name=""" + AbstractProperty.Conv2XmlStr(Name) + """ type=""bool""><value>" + m_Value.ToString() + "</value></property>"
    End Function


    ''' <summary>
    ''' インスタンスのコピーを生成する（戻り値は生成されたコピーです）
    ''' </summary>
    Public Overrides Function Copy() As AbstractProperty
      ' The constructor applies the default first, and the next line overwrites it with the
      ' current value.
      Dim obj As New BoolProperty(Name, Category, DefaultValue, Label)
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
