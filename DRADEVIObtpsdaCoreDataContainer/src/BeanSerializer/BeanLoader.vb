' Saves a bean as encrypted XML and loads beans back from encrypted or plain XML files. Saving
' parses bean.GetXml into an XmlDocument and writes it through the stream from
' CCryptoControl.GetEncryptedStream, keyed by the ASCII bytes of KeyControl.GetCryptoKey or of a
' password. Loading first creates an empty bean of the requested name through BeanFactory and
' reads the document. The private LoadFromXml then fills each property by XPath, recursing through
' a separate document for nested beans and list items. Errors inside the Try blocks are swallowed
' and reported as False or Nothing.
Imports System.Xml
Imports System.IO
Imports DRADEVIO.bt.psda.Core.DataContainer.XmlProxy
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports System.Text


Namespace BeanSerializer
    Public Class BeanLoader


        Public Shared Function SaveWithAES(ByVal bean As Bean, ByVal _FileName As String) As Boolean
            Dim xmlDoc As New XmlDocument
            Dim stream As Stream = Nothing
            ' Every ".xml" in the name becomes ".bin", so "data.xml" is written as "data.bin", and
            ' a name without ".xml" is used unchanged. The encrypted loaders apply the same
            ' change, so saving and loading reach the same file.
            Dim _FileNameBin As String = _FileName.Replace(".xml", ".bin")
            Try
                Dim sCryptoKey As String = KeyControl.GetCryptoKey
                ' A missing or empty key ends the save with False before any stream is opened.
                If Nothing Is sCryptoKey OrElse "".Equals(sCryptoKey) Then
                    Return False
                End If

                ' Encoding.ASCII turns each non-ASCII character of the key into a question-mark
                ' byte, so keys that differ only in such characters give the same bytes.
                Dim bKey() As Byte = Encoding.ASCII.GetBytes(sCryptoKey)

                stream = CCryptoControl.GetEncryptedStream(_FileNameBin, bKey)
                ' Parsing GetXml here means malformed output throws, and the method returns False
                ' without reaching Save.
                xmlDoc.LoadXml(bean.GetXml)
                xmlDoc.Save(stream)
                Return True
            Catch ex As Exception
                Return False
            Finally
                ' The stream is closed on success and failure alike. An error while closing is
                ' ignored, so it cannot replace the result already chosen.
                If Nothing IsNot stream Then
                    Try
                        stream.Close()
                    Catch ex As Exception

                    End Try
                End If
            End Try
        End Function

        ''' <summary>
        ''' Returns the stream from GetEncryptedStream for the ".bin" file, or Nothing when the key
        ''' is missing or opening fails. The caller owns the stream and must close it.
        ''' </summary>
        Public Shared Function GetStreamWithAES(ByVal _FileName As String) As Stream
            Dim stream As Stream = Nothing
            Dim _FileNameBin As String = _FileName.Replace(".xml", ".bin")
            Try
                Dim sCryptoKey As String = KeyControl.GetCryptoKey
                If Nothing Is sCryptoKey OrElse "".Equals(sCryptoKey) Then
                    Return Nothing
                End If

                Dim bKey() As Byte = Encoding.ASCII.GetBytes(sCryptoKey)

                stream = CCryptoControl.GetEncryptedStream(_FileNameBin, bKey)
                Return stream
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function SaveWithAESByPassword(ByVal bean As Bean, ByVal _FileName As String, ByVal sPassword As String) As Boolean
            Dim xmlDoc As New XmlDocument
            Dim stream As Stream = Nothing
            Dim _FileNameBin As String = _FileName.Replace(".xml", ".bin")
            Try

                ' The password is not checked first. A Nothing password makes GetBytes throw, so
                ' the method returns False.
                Dim bKey() As Byte = Encoding.ASCII.GetBytes(sPassword)

                stream = CCryptoControl.GetEncryptedStream(_FileNameBin, bKey)
                xmlDoc.LoadXml(bean.GetXml)
                xmlDoc.Save(stream)
                Return True
            Catch ex As Exception
                Return False
            Finally
                If Nothing IsNot stream Then
                    Try
                        stream.Close()
                    Catch ex As Exception

                    End Try
                End If
            End Try
        End Function

        Public Shared Function LoadFromWithAES(ByVal _FileName As String, ByVal oBeansProxy As BeansProxy, ByVal beanName As String) As Bean
            Dim xmlDoc As New XmlDocument
            ' With no resolver, the document cannot pull in external DTDs or entities while
            ' loading.
            xmlDoc.XmlResolver = Nothing
            ' The empty bean is created outside the Try, so an exception from BeanFactory reaches
            ' the caller instead of becoming Nothing.
            Dim outBean As Bean = BeanFactory.CreateInstanceByBeanName(oBeansProxy, beanName)
            Dim stream As Stream = Nothing
            Dim _FileNameBin As String = _FileName.Replace(".xml", ".bin")
            Try
                ' The key is not checked for empty here. A Nothing key makes GetBytes throw, and
                ' the method returns Nothing.
                Dim bKey() As Byte = Encoding.ASCII.GetBytes(KeyControl.GetCryptoKey)

                stream = CCryptoControl.GetDecryptedStream(_FileNameBin, bKey)
                xmlDoc.Load(stream)
                ' Nothing is returned when the file has no bean element with the requested bean's
                ' name.
                If LoadFromXml(xmlDoc, oBeansProxy, outBean) Then
                    Return outBean
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            Finally
                If Nothing IsNot stream Then
                    Try
                        stream.Close()
                    Catch ex As Exception

                    End Try
                End If
            End Try

        End Function

        Public Shared Function LoadFromWithAESByPass(ByVal sFileName As String, ByVal oBeansProxy As BeansProxy, ByVal beanName As String, ByVal sPassword As String) As Bean
            Dim xmlDoc As New XmlDocument
            xmlDoc.XmlResolver = Nothing
            Dim outBean As Bean = BeanFactory.CreateInstanceByBeanName(oBeansProxy, beanName)
            Dim stream As Stream = Nothing
            Try
                Dim bKey() As Byte = Encoding.ASCII.GetBytes(sPassword)

                ' The same ".xml" to ".bin" change as SaveWithAESByPassword, so both use one file.
                stream = CCryptoControl.GetDecryptedStream(sFileName.Replace(".xml", ".bin"), bKey)
                xmlDoc.Load(stream)
                If LoadFromXml(xmlDoc, oBeansProxy, outBean) Then
                    Return outBean
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            Finally
                If Nothing IsNot stream Then
                    Try
                        stream.Close()
                    Catch ex As Exception

                    End Try
                End If
            End Try

        End Function


        Public Shared Function LoadFromXml(ByVal sFileName As String, ByVal oBeansProxy As BeansProxy, ByVal beanName As String) As Bean
            Dim xmlDoc As New XmlDocument
            xmlDoc.XmlResolver = Nothing
            Dim outBean As Bean = BeanFactory.CreateInstanceByBeanName(oBeansProxy, beanName)
            Try
                ' Reads the plain file as named, without the ".xml" to ".bin" change the encrypted
                ' loaders use.
                xmlDoc.Load(sFileName)
                If LoadFromXml(xmlDoc, oBeansProxy, outBean) Then
                    Return outBean
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Fills outBean's property objects in place and returns False only when no matching bean
        ''' element exists. The results of individual SetValue calls and of nested loads are
        ''' ignored.
        ''' </summary>
        Private Shared Function LoadFromXml(ByVal xmlDoc As XmlDocument, ByVal oBeansProxy As BeansProxy, ByRef outBean As Bean) As Boolean

            'Find node from XML.
            Dim xPathSelect As String = String.Format("//bean[@name=""{0}""]", outBean.Name)
            Dim xp As XmlNode = xmlDoc.SelectSingleNode(xPathSelect)

            'If bean is not found
            If xp Is Nothing Then Return False

            For Each propertyInfo As AbstractProperty In outBean.m_PropertyList
                Select Case propertyInfo.PropertyType
                    Case AbstractProperty.PropertyTypeEnum.StringProperty, _
                    AbstractProperty.PropertyTypeEnum.IntegerProperty, _
                    AbstractProperty.PropertyTypeEnum.BooleanProperty, _
                    AbstractProperty.PropertyTypeEnum.DateTimeProperty
                        setPrimitiveProperty(xmlDoc, propertyInfo, outBean)
                        Exit Select
                    Case AbstractProperty.PropertyTypeEnum.BeanProperty
                        setBeanProperty(xmlDoc, propertyInfo, oBeansProxy, outBean)
                        Exit Select
                    Case AbstractProperty.PropertyTypeEnum.ListProperty
                        setListProperty(xmlDoc, propertyInfo, oBeansProxy, outBean)
                        Exit Select
                    Case Else
                        setPrimitiveProperty(xmlDoc, propertyInfo, outBean)

                End Select
            Next
            Return True
        End Function

        Private Shared Sub setPrimitiveProperty(ByVal xmlDoc As XmlDocument, ByVal propertyInfo As AbstractProperty, ByRef outBean As Bean)
            Dim name As String = propertyInfo.Name
            Dim xPathSelect As String = String.Format("//bean[@name=""{0}""]/property[@name=""{1}""]/value", outBean.Name, name)
            Dim xp As XmlNode = xmlDoc.SelectSingleNode(xPathSelect)
            ' A missing value element, such as the self-closing form written for an undefined
            ' yes/no value, leaves the property as its constructor set it.
            If xp IsNot Nothing Then
                propertyInfo.SetValue(xp.InnerText)
            End If
        End Sub

        Private Shared Sub setBeanProperty(ByVal xmlDoc As XmlDocument, ByVal propertyInfo As AbstractProperty, ByVal oBeansProxy As BeansProxy, ByRef outBean As Bean)
            Dim name As String = propertyInfo.Name
            ' DirectCast throws if the property object is not a BeanProperty. The public loaders
            ' catch that and return Nothing.
            Dim beanName As String = DirectCast(propertyInfo, BeanProperty).BeanName
            Dim innerBean As Bean = BeanFactory.CreateInstanceByBeanName(oBeansProxy, beanName)
            Dim xPathSelect As String = String.Format("//bean[@name=""{0}""]/property[@name=""{1}""]/value", outBean.Name, name)
            Dim xp As XmlNode = xmlDoc.SelectSingleNode(xPathSelect)
            Dim xmlDoc2 As New XmlDocument
            If xp IsNot Nothing Then
                ' The value's inner XML is loaded into a separate document, so the recursive //
                ' lookup searches only that nested XML. The inner bean is set even if its element
                ' is not found there.
                xmlDoc2.LoadXml(xp.InnerXml)
                LoadFromXml(xmlDoc2, oBeansProxy, innerBean)
                propertyInfo.SetValue(innerBean)
            End If
        End Sub

        Private Shared Sub setListProperty(ByVal xmlDoc As XmlDocument, ByVal propertyInfo As AbstractProperty, ByVal oBeansProxy As BeansProxy, ByRef outBean As Bean)
            Dim name As String = propertyInfo.Name
            Dim beanName As String = DirectCast(propertyInfo, ListProperty).BeanName
            Dim innerBean As Bean
            Dim xPathSelect As String = String.Format("//bean[@name=""{0}""]/property[@name=""{1}""]/value", outBean.Name, name)
            ' SelectNodes returns every value element in document order, matching the one value
            ' per item that ListProperty.GetXml writes.
            Dim xp As XmlNodeList = xmlDoc.SelectNodes(xPathSelect)
            Dim xmlDoc2 As New XmlDocument
            Dim result As New List(Of Bean)
            For Each node As XmlNode In xp
                ' A fresh bean for each item keeps list entries from sharing property objects.
                innerBean = BeanFactory.CreateInstanceByBeanName(oBeansProxy, beanName)
                xmlDoc2.LoadXml(node.InnerXml)
                LoadFromXml(xmlDoc2, oBeansProxy, innerBean)
                result.Add(innerBean)
            Next
            ' The result list always exists, so with no value elements the property is set to an
            ' empty list, replacing whatever it held.
            If result IsNot Nothing Then
                propertyInfo.SetValue(result)
            End If
        End Sub

    End Class
End Namespace
