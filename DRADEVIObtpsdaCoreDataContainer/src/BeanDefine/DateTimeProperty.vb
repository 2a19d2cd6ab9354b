' Holds a date and time, where DateTime.MinValue means no value. Unlike the bool and int setters,
' this SetValue accepts an empty, undefined or Nothing input and resets the value to MinValue.
' GetXml leaves out the value element for MinValue. LoadXml then keeps the MinValue the
' constructor set, so an empty value survives the round trip.
Namespace BeanDefine
  Public Class DateTimeProperty
    Inherits AbstractProperty

    ''' <summary>
    ''' Nothing here gives the default DateTime, which equals DateTime.MinValue.
    ''' </summary>
    Private m_Value As DateTime = Nothing


    '----------------------------------------
    ' Constructor
    '----------------------------------------
    Public Sub New(ByVal name As String, ByVal category As String, ByVal defaultValue As String, ByVal label As String)
      MyBase.New(name, category, defaultValue, label)
      m_PropertyType = AbstractProperty.PropertyTypeEnum.DateTimeProperty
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
          m_Value = DateTime.MinValue
        Else
          ' A string is parsed with the current culture; text that does not parse throws
          ' InvalidCastException, which returns False and keeps the old value.
          m_Value = CType(value, DateTime)
        End If
      Catch ex As Exception
        Return False
      End Try
      Return True
    End Function
    Public Overrides Function GetXml() As String
      If m_Value = DateTime.MinValue Then
        Return "<property name=""" + AbstractProperty.Conv2XmlStr(Name) + """ type=""datetime""/>"
      End If
      ' ToString uses the current culture's format, the same culture SetValue parses with on load.
      Return "<property name=""" + AbstractProperty.Conv2XmlStr(Name) + """ type=""datetime""><value>" + m_Value.ToString + "</value></property>"
    End Function


    ''' <summary>
    ''' インスタンスのコピーを生成する（戻り値は生成されたコピーです）
    ''' </summary>
    Public Overrides Function Copy() As AbstractProperty
      Dim obj As New DateTimeProperty(Name, Category, DefaultValue, Label)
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
      ' DateTime equality compares ticks only.
      If target.GetValue.Equals(GetValue()) = False Then
        Return False
      End If
      Return True
    End Function

  End Class
End Namespace
