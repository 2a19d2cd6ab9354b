Imports DRADEVIO.bt.psda.Core.DataContainer.Utility
Imports System.Management

Namespace BeanSerializer
Public Class KeyControl
    ''' <summary>
    ''' Derives the string key from the MAC address: 6 MAC bytes become 12 shuffled bytes, and
    ''' Base64 of 12 bytes is always 16 characters because 12 is a multiple of 3. Returns an empty
    ''' string when no 6-byte MAC is found in the registry or from an adapter.
    ''' </summary>
    Public Shared Function GetCryptoKey() As String
        Dim dataAccessKey As Byte() = GetAccessPassForGetData()

        If dataAccessKey Is Nothing Then
            Return ""
        Else
            Return Convert.ToBase64String(dataAccessKey)
        End If


    End Function
    ''' <summary>
    ''' Asks WMI directly and ignores the registry value, so it is True only when an IP-enabled
    ''' adapter currently yields six parsed bytes.
    ''' </summary>
    Public Shared Function IsEnableNIC() As Boolean
        Dim MACAddress As Byte() = GetMacAddressFromNIC()
        If MACAddress Is Nothing OrElse MACAddress.Length <> 6 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the 6 MAC bytes twice and swaps each adjacent pair: b0 to b5 become b1 b0 b3 b2 b5 b4
    ''' b1 b0 b3 b2 b5 b4.
    ''' </summary>
    Private Shared Function GetAccessPassForGetData() As Byte()
        Dim dataAccessKey As Byte() = New Byte(11) {}
        Dim macAddress As Byte() = GetMacAddressByBytes()
        If macAddress Is Nothing Then
            Return Nothing
        End If
        Array.Copy(macAddress, dataAccessKey, 6)
        Array.Copy(macAddress, 0, dataAccessKey, 6, 6)

        shuffleByteForGetData(dataAccessKey)

        Return dataAccessKey
    End Function
    ''' <summary>
    ''' Prefers the MAC stored in the registry, so once it is saved the key no longer depends on
    ''' which adapters are present. Only when that value is not 6 bytes long does it query the
    ''' adapters, saving a valid result. A missing registry value reads as a 1-byte array, which
    ''' triggers the lookup.
    ''' </summary>
    Private Shared Function GetMacAddressByBytes() As Byte()
        Dim macAddress As Byte() = GetMacAddressFromRegistry()
        If macAddress.Length <> 6 Then
            macAddress = GetMacAddressFromNIC()
            If macAddress IsNot Nothing AndAlso macAddress.Length = 6 Then
                saveMacAddressToRegistry(macAddress)
            End If
        End If
        Return macAddress
    End Function

    ''' <summary>
    ''' Parses the colon-separated WMI MAC string: each part's first two characters are prefixed
    ''' with &amp;H and converted to a byte, so 1A becomes 26. An empty string splits into one part,
    ''' fewer than six, giving Nothing.
    ''' </summary>
    Private Shared Function GetMacAddressFromNIC() As Byte()
        Dim addressString As String = getMacAddressOnlyIPEnabled()
        Dim macAddress As Byte() = New Byte(5) {} ' 長さ 6 で初期化

        Dim macAddressTemp As String() = addressString.Split(":")

        If macAddressTemp.Length < macAddress.Length Then
            Return Nothing
        End If
        For index As Integer = 0 To macAddressTemp.Length - 1
            macAddress(index) = CType("&H" + macAddressTemp(index).Chars(0) + macAddressTemp(index).Chars(1), Byte)
        Next index
        Return macAddress
    End Function
    Private Shared Function GetMacAddressFromRegistry() As Byte()
        Dim reg As New CRegistry("NIC")
        If reg.HasValue("MAC") Then
            Return CType(reg.GetValue("MAC"), Byte())
        Else
            Dim data(0) As Byte
            Return data
        End If
    End Function
    Private Shared Sub saveMacAddressToRegistry(ByVal data As Byte())
        Dim reg As New CRegistry("NIC")
        reg.SetValue("MAC", data)
    End Sub
    ''' <summary>
    ''' Keys adapters by their WMI Index in a SortedList, so the IP-enabled adapter with the lowest
    ''' Index wins. Returns an empty string when none qualify, or when WMI or a duplicate Index
    ''' raises an exception.
    ''' </summary>
    Private Shared Function getMacAddressOnlyIPEnabled() As String
        Dim macList As New SortedList
        Try
            Dim mo_query As New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE MACAddress is not null")
            Dim mc As ManagementObjectCollection = mo_query.Get()
            Dim mo As ManagementObject
            For Each mo In mc
                Dim nicIndex As Integer = Convert.ToInt32(mo.Item("Index"))
                Dim nicMac As String = Convert.ToString(mo.Item("MacAddress"))
                Dim nicIpEnable As Boolean = Convert.ToBoolean(mo.Item("IPEnabled"))
                If nicIpEnable AndAlso nicMac IsNot Nothing AndAlso Not nicMac.Equals("") Then
                    Dim cni As New CNicInfo(nicIndex, nicMac)
                    macList.Add(nicIndex, cni)
                End If
            Next mo
            If macList.Count > 0 Then
                Return CType(macList.GetByIndex(0), CNicInfo).MacAddress
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Swaps elements 0 and 1, 2 and 3, and so on in place; a Nothing or odd-length array is left
    ''' untouched.
    ''' </summary>
    Private Shared Sub shuffleByteForGetData(ByVal target As Byte())
        If target Is Nothing Then
            Return
        End If
        If target.Length Mod 2 <> 0 Then
            Return
        End If

        For index As Integer = 0 To target.Length \ 2 - 1

            Dim firstIndex As Integer = index * 2
            Dim secondIndex As Integer = firstIndex + 1
            Dim temp As Byte = target(firstIndex)
            target(firstIndex) = target(secondIndex)
            target(secondIndex) = temp
        Next

    End Sub
End Class
End Namespace
