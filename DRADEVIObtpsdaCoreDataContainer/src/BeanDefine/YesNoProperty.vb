' Holds a three-state yes/no/undefined value parsed from text tokens without regard to case, with
' anything unrecognised falling back to no. Yes or no is written as a value element, while
' undefined is written as an empty element.
Namespace BeanDefine
    Public Class YesNoProperty
        Inherits AbstractProperty

        Public Enum YesNoEnum
            yes
            no
            undefined
        End Enum

        Private m_Value As YesNoEnum = YesNoEnum.undefined

        ''' <summary>
        ''' The tokens are upper-case because SetValue upper-cases its input before looking it up,
        ''' which makes matching case-insensitive.
        ''' </summary>
        Private forYesString() As String = {"YES", "TRUE", "ON", "ENABLE"}
        Private forNoString() As String = {"NO", "FALSE", "OFF", "DISABLE"}
        Private forUndefinedString() As String = {"NOTHING", "NULL"}


        Public Sub New(ByVal name As String, ByVal category As String, ByVal defaultValue As String, ByVal label As String)
            MyBase.New(name, category, defaultValue, label)
            ' Tagged as BooleanProperty, so BeanLoader treats it as a primitive and passes the
            ' value element's text to SetValue.
            m_PropertyType = PropertyTypeEnum.BooleanProperty
            Me.SetValue(defaultValue)
        End Sub

        Public Overrides Function GetValue() As Object
            Return m_Value
        End Function


        Public Overrides Function SetValue(ByVal value As Object) As Boolean
            Try
                ' Nothing converts to an empty string, which matches no token and so becomes no.
                ' The Boolean True converts to "True" and becomes yes, while "maybe" becomes no.
                ' Only NOTHING or NULL give undefined.
                Dim oVal As String = Convert.ToString(value)
                oVal = oVal.ToUpper
                If Array.IndexOf(Me.forYesString, oVal) > -1 Then
                    m_Value = YesNoEnum.yes
                ElseIf Array.IndexOf(Me.forNoString, oVal) > -1 Then
                    m_Value = YesNoEnum.no
                ElseIf Array.IndexOf(Me.forUndefinedString, oVal) > -1 Then
                    m_Value = YesNoEnum.undefined
                Else
                    m_Value = YesNoEnum.no
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function GetXml() As String
            ' Undefined writes no value element, so on loading SetValue is not called and the
            ' property keeps the state its constructor default gave it. Yes and no are written as
            ' the enum names, which SetValue maps back.
            If YesNoEnum.undefined = m_Value Then
                Return String.Format("<property name=""{0}"" type=""yesno""/>",
                        Conv2XmlStr(Name)
                        )
            End If

            Return String.Format("<property name=""{0}"" type=""yesno""><value>{1}</value></property>", Conv2XmlStr(Name),
                    m_Value.ToString)
        End Function

        Public Overrides Function Copy() As AbstractProperty
            Dim target As New YesNoProperty(Name, Category, DefaultValue, Label)
            target.m_Value = Me.m_Value
            target.m_PropertyType = Me.m_PropertyType
            Return target
        End Function

        Public Overrides Function Equals(ByVal target As AbstractProperty) As Boolean
            If Not target.PropertyType = PropertyType Then Return False
            If Not target.Name.Equals(Name) Then Return False
            If Not target.GetValue.Equals(GetValue) Then Return False
            Return True
        End Function
    End Class
End Namespace
