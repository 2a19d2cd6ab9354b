' Holds a property whose value is an ordered list of Bean objects, available through
' GetValue/SetValue and as an IList(Of Bean) whose members work on one internal List(Of Bean).
' GetValue returns that same list object. Changes made through it, through the IList members or
' through the list passed to SetValue therefore all affect one store. GetXml writes each item
' inside its own value element, and BeanLoader reads them back one bean per value node, using the
' item bean name kept here to create each bean. Copy builds an independent deep copy, and Equals
' compares type, name and items in order.
Namespace BeanDefine
    Public Class ListProperty
        Inherits AbstractProperty
        Implements IList(Of Bean)

        Private m_valueList As New List(Of Bean)
        ''' <summary>
        ''' Name of the bean type of every item. It is written out as itemBeanName, and BeanLoader
        ''' reads it through BeanName to create each item before filling it.
        ''' </summary>
        Private m_itemName As String

        Public Sub New(ByVal name As String, ByVal category As String, ByVal itemName As String)
            ' The base gets empty strings for default value and label, so each new instance starts
            ' with an empty list.
            MyBase.New(name, category, "", "")
            m_PropertyType = PropertyTypeEnum.ListProperty
            m_valueList = New List(Of Bean)
            m_itemName = itemName
        End Sub

        Public Overrides Function GetValue() As Object
            Return m_valueList
        End Function

        Public ReadOnly Property BeanName() As String
            Get
                Return m_itemName
            End Get
        End Property

        Public Overrides Function SetValue(ByVal value As Object) As Boolean
            Try
                ' Keeps the caller's list by reference, so later changes to that list show here. A
                ' value that is not a List(Of Bean) throws, returns False and leaves the old list
                ' in place. Nothing stores a new empty list.
                m_valueList = If(CType(value, List(Of Bean)), New List(Of Bean))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#Region "Implement IList"
        'IList
        Public Sub Add(ByVal item As Bean) Implements System.Collections.Generic.ICollection(Of Bean).Add
            m_valueList.Add(item)
        End Sub

        'IList
        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of Bean).Clear
            m_valueList.Clear()
        End Sub

        'IList
        Public Function Contains(ByVal item As Bean) As Boolean Implements System.Collections.Generic.ICollection(Of Bean).Contains
            Return m_valueList.Contains(item)
        End Function

        'IList
        Public Sub CopyTo(ByVal array() As Bean, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of Bean).CopyTo
            ' Copies items into the array from position arrayIndex until either the array or the
            ' list runs out, and leaves later slots untouched. Example: three items copied into an
            ' array of length 5 at arrayIndex 1 fill slots 1 to 3 and leave slot 4 as it was. The
            ' same three items copied into an array of length 2 at index 0 copy only the first two
            ' items, with no exception.
            Dim x As Integer = 0
            For i As Integer = arrayIndex To array.Length - 1
                If x < m_valueList.Count Then
                    array(i) = m_valueList.Item(x)
                End If
                x += 1
            Next
        End Sub

        'IList
        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of Bean).Count
            Get
                Return m_valueList.Count
            End Get
        End Property

        'IList
        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of Bean).IsReadOnly
            Get
                Return False
            End Get
        End Property

        'IList
        Public Function Remove(ByVal item As Bean) As Boolean Implements System.Collections.Generic.ICollection(Of Bean).Remove
            Return m_valueList.Remove(item)
        End Function

        'IList
        Public Function IndexOf(ByVal item As Bean) As Integer Implements System.Collections.Generic.IList(Of Bean).IndexOf
            Return m_valueList.IndexOf(item)
        End Function

        'IList
        Public Sub Insert(ByVal index As Integer, ByVal item As Bean) Implements System.Collections.Generic.IList(Of Bean).Insert
            m_valueList.Insert(index, item)
        End Sub

        'IList
        Default Public Property Item(ByVal index As Integer) As Bean Implements System.Collections.Generic.IList(Of Bean).Item
            Get
                Return m_valueList.Item(index)
            End Get
            Set(ByVal value As Bean)
                m_valueList.Item(index) = value
            End Set
        End Property

        'IList
        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of Bean).RemoveAt
            m_valueList.RemoveAt(index)
        End Sub

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Bean) Implements System.Collections.Generic.IEnumerable(Of Bean).GetEnumerator
            Return m_valueList.GetEnumerator

        End Function

        ''' <summary>
        ''' The non-generic enumerator comes from the same list, so both ways of enumerating see the
        ''' same items in the same order.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_valueList.GetEnumerator
        End Function

#End Region

        Public Overrides Function GetXml() As String
            ' An empty list is written as a self-closing element with no value children, which
            ' BeanLoader reads back as an empty list.
            If Nothing Is m_valueList OrElse 0 = m_valueList.Count Then

                Return String.Format("<property name=""{0}"" type=""list"" itemBeanName=""{1}""/>", _
                        Conv2XmlStr(Name), _
                        Conv2XmlStr(m_itemName))

            End If
            Dim result As New Text.StringBuilder
            result.Append(String.Format("<property name=""{0}"" type=""list"" itemBeanName=""{1}"">", _
                    Conv2XmlStr(Name), _
                     Conv2XmlStr(m_itemName)))
            For Each p As Bean In m_valueList

                ' Each item's own XML sits inside a value element, and BeanLoader parses each
                ' value's inner XML into a fresh bean of the item type.
                result.Append(String.Format("<value>{0}</value>", p.GetXml))
            Next
            result.Append("</property>")
            Return result.ToString
        End Function

        Public Overrides Function Copy() As AbstractProperty
            ' Items are copied with Bean.Copy rather than shared, so changing the copy's list or
            ' its beans leaves this property unchanged.
            Dim target As New ListProperty(Name, Category, m_itemName)
            target.m_PropertyType = m_PropertyType
            For Each item As Bean In m_valueList
                target.m_valueList.Add(item.Copy)
            Next
            Return target
        End Function

        Public Overrides Function Equals(ByVal target As AbstractProperty) As Boolean
            If Not target.PropertyType = PropertyType Then Return False
            If Not target.Name.Equals(Name) Then Return False
            ' Items are compared in order with Bean.Equals, so a copy equals its source.
            Dim items As List(Of Bean) = CType(target.GetValue, List(Of Bean))
            ' Checking the counts first keeps the indexed loop within both lists. Category and
            ' item bean name are not compared.
            If items.Count <> m_valueList.Count Then Return False
            For i As Integer = 0 To items.Count - 1
                If Not items(i).Equals(m_valueList(i)) Then Return False
            Next
            Return True
        End Function

    End Class
End Namespace
