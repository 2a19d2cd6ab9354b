Imports System.Xml
Imports System.IO

Namespace XmlProxy


Public Class ProxyLoader

    Public Shared Function CreateIntance(ByVal fileName As String) As BeansProxy

        Return loadFromXmlFile(fileName)
    End Function
    ''' <summary>
    ''' doc.Load throws on a missing or malformed file, so those failures reach the caller as
    ''' exceptions, while LoadFromFile alone would turn them into Nothing. The XmlResolver is set to
    ''' Nothing before loading so no external resources are resolved.
    ''' </summary>
    Private Shared Function loadFromXmlFile(ByVal filename As String) As BeansProxy
        ' XML ファイルをロードする
        Dim doc As New XmlDocument()
        doc.XmlResolver = Nothing
        doc.Load(filename)

        Dim currentBeansProxy As BeansProxy = New BeansProxy
        currentBeansProxy = CType(LoadFromFile(filename, currentBeansProxy), BeansProxy)
        Return currentBeansProxy
    End Function
    ''' <summary>
    ''' _target only supplies the runtime type for the XmlSerializer; the returned object is a new
    ''' deserialized instance. Returns Nothing for an empty or Nothing name, a missing file, or any
    ''' read or deserialization error.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal _FileName As String, ByVal _target As Object) As Object
        Dim fs As FileStream = Nothing
        If _FileName Is Nothing OrElse _FileName.Equals("") Then
            Return Nothing
        End If
        Dim fi As New FileInfo(_FileName)
        If Not fi.Exists Then
            Return Nothing
        End If
        Try
            Dim xs As New Xml.Serialization.XmlSerializer(_target.GetType())
            fs = New FileStream(_FileName, FileMode.Open, FileAccess.Read)
            _target = xs.Deserialize(fs)
            fs.Close()
            Return _target
        Catch e As Exception
            Return Nothing
        Finally
            Try
                If Not fs Is Nothing Then
                    fs.Close()
                End If
            Catch e As Exception
            Finally
                fs = Nothing
            End Try
        End Try
    End Function
End Class
End Namespace
