' Holds a text value in which empty and undefined input both become an empty string. It writes
' itself as a string property element with the text escaped by Conv2XmlStr, and it compares by
' type, name and text.
Namespace BeanDefine
    Public Class StringProperty
        Inherits AbstractProperty

        Private m_Value As String = String.Empty

        Public Sub New(ByVal name As String, ByVal category As String, ByVal defaultValue As String, ByVal label As String)
            MyBase.New(name, category, defaultValue, label)
            m_PropertyType = PropertyTypeEnum.StringProperty
            ' The default goes through SetValue, so a Nothing or UNDEFINED_VALUE default starts
            ' the property as an empty string.
            Me.SetValue(defaultValue)
        End Sub

        Public Overrides Function GetValue() As Object
            Return m_Value
        End Function

        Public Overrides Function SetValue(ByVal value As Object) As Boolean
            Try
                ' Nothing, an empty string and UNDEFINED_VALUE all become the empty string. Any
                ' other value is turned into text by Convert.ToString, so the integer 5 is stored
                ' as "5".
                If value Is Nothing OrElse String.Empty.Equals(value) OrElse _
                    UNDEFINED_VALUE.Equals(value) Then
                    m_Value = String.Empty
                Else
                    m_Value = Convert.ToString(value)
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function GetXml() As String
            If Nothing Is m_Value Then
                Return String.Format("<property name=""{0}"" type=""string""/>", _
                        Conv2XmlStr(Name)
                        )
            End If

            ' An empty string still produces a value element with no text, which the loader reads
            ' back as an empty string.
            Return String.Format("<property name=""{0}"" type=""string""><value>{1}</value></property>", _
                Conv2XmlStr(Name), Conv2XmlStr(m_Value))
        End Function

        Public Overrides Function Copy() As AbstractProperty
            Dim target As New StringProperty(Name, Category, DefaultValue, Label)
            target.m_Value = Me.m_Value
            target.m_PropertyType = Me.m_PropertyType
            Return target
        End Function

        Public Overrides Function Equals(ByVal target As AbstractProperty) As Boolean
            If Not target.PropertyType = PropertyType Then Return False
            If Not target.Name.Equals(Name) Then Return False
            ' Text is compared case-sensitively with Equals. Category, default and label are not
            ' compared.
            If Not target.GetValue.Equals(GetValue) Then Return False
            Return True
        End Function

    End Class
End Namespace
