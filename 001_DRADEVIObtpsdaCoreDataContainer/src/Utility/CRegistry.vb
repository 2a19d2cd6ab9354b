Imports Microsoft.Win32

Namespace Utility
Public Class CRegistry
    Private myRegistry As RegistryKey
    Private key As RegistryKey
    Private myRegistryKey As String

    Private Const REDISTRY_DIR As String = "SOFTWARE\SYVOZA JALNEVO\PSDAV4\Core"

    Private Sub New()
        myRegistry = Registry.CurrentUser
    End Sub
    Public Sub New(ByVal subkey As String)
        myRegistry = Registry.CurrentUser
        myRegistryKey = REDISTRY_DIR & "\" & subkey
    End Sub
    Public Function GetValue(ByVal sItem As String) As Object
        key = myRegistry.OpenSubKey(myRegistryKey)
        If key Is Nothing Then
            key = myRegistry.CreateSubKey(myRegistryKey)
            Return Nothing
        Else
            Return key.GetValue(sItem)
        End If
    End Function
    Public Function HasValue(ByVal sItem As String) As Boolean
        key = myRegistry.OpenSubKey(myRegistryKey)
        If key Is Nothing Then
            Return False
        Else
            Dim sSubKeys As String() = key.GetValueNames()
            For Each subkey As String In sSubKeys
                If subkey.Equals(sItem) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    Public Sub SetValue(ByVal sItem As String, ByVal value As Object)
        key = myRegistry.CreateSubKey(myRegistryKey)
        key.SetValue(sItem, value)
    End Sub
    Public Sub DeleteValue(ByVal sItem As String)
        If GetValue(sItem) Is Nothing Then
            Exit Sub
        Else
            key = myRegistry.OpenSubKey(myRegistryKey, True)
            key.DeleteValue(sItem)
            key.Close()
        End If
    End Sub
    Public Sub DeleteSubKey(ByVal sSubKey As String)
        If Not myRegistry.OpenSubKey(REDISTRY_DIR & "\" & sSubKey) Is Nothing Then
            myRegistry.DeleteSubKey(REDISTRY_DIR & "\" & sSubKey)
        End If
    End Sub
    Public Sub CreateSubKey(ByVal sSubKey As String)
        If myRegistry.OpenSubKey(REDISTRY_DIR & "\" & sSubKey) Is Nothing Then
            myRegistry.CreateSubKey(REDISTRY_DIR & "\" & sSubKey)
        End If
    End Sub
End Class
End Namespace
