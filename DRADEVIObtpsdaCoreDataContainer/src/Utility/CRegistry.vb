Imports Microsoft.Win32

Namespace Utility
Public Class CRegistry
    Private myRegistry As RegistryKey
    ''' <summary>
    ''' Reused as a scratch handle: methods open it, use it and close it before returning, so no key
    ''' stays open between calls.
    ''' </summary>
    Private key As RegistryKey
    Private myRegistryKey As String

    Private Const REGISTRY_DIR As String = "SOFTWARE\SYVOZA JALNEVO\PSDAV4\Core"

    Private Sub New()
        myRegistry = Registry.CurrentUser
    End Sub
    ''' <summary>
    ''' The value methods work under HKEY_CURRENT_USER at REGISTRY_DIR plus this subkey; New("NIC")
    ''' targets REGISTRY_DIR\NIC.
    ''' </summary>
    Public Sub New(ByVal subkey As String)
        myRegistry = Registry.CurrentUser
        myRegistryKey = REGISTRY_DIR & "\" & subkey
    End Sub
    ''' <summary>
    ''' Creates the subkey when it is missing and returns Nothing; a missing value under an existing
    ''' subkey also returns Nothing.
    ''' </summary>
    Public Function GetValue(ByVal sItem As String) As Object
        key = myRegistry.OpenSubKey(myRegistryKey)
        If key Is Nothing Then
            key = myRegistry.CreateSubKey(myRegistryKey)
            key.Close()
            Return Nothing
        Else
            Dim value As Object = key.GetValue(sItem)
            key.Close()
            Return value
        End If
    End Function
    ''' <summary>
    ''' Matches value names with an exact, case-sensitive comparison.
    ''' </summary>
    Public Function HasValue(ByVal sItem As String) As Boolean
        key = myRegistry.OpenSubKey(myRegistryKey)
        If key Is Nothing Then
            Return False
        Else
            Dim sSubKeys As String() = key.GetValueNames()
            key.Close()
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
        key.Close()
    End Sub
    ''' <summary>
    ''' Does nothing when the value is absent; otherwise reopens the subkey writable, which deletion
    ''' requires.
    ''' </summary>
    Public Sub DeleteValue(ByVal sItem As String)
        If GetValue(sItem) Is Nothing Then
            Exit Sub
        Else
            key = myRegistry.OpenSubKey(myRegistryKey, True)
            key.DeleteValue(sItem)
            key.Close()
        End If
    End Sub
    ''' <summary>
    ''' Unlike the value methods, this and CreateSubKey take a sibling name under REGISTRY_DIR, not
    ''' the constructor's subkey.
    ''' </summary>
    Public Sub DeleteSubKey(ByVal sSubKey As String)
        key = myRegistry.OpenSubKey(REGISTRY_DIR & "\" & sSubKey)
        If Not key Is Nothing Then
            key.Close()
            myRegistry.DeleteSubKey(REGISTRY_DIR & "\" & sSubKey)
        End If
    End Sub
    Public Sub CreateSubKey(ByVal sSubKey As String)
        key = myRegistry.OpenSubKey(REGISTRY_DIR & "\" & sSubKey)
        If key Is Nothing Then
            key = myRegistry.CreateSubKey(REGISTRY_DIR & "\" & sSubKey)
        End If
        key.Close()
    End Sub
End Class
End Namespace
