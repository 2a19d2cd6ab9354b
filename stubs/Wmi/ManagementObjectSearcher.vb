' Stand-in for the WMI query of System.Management that KeyControl makes, because Mono's own
' ManagementObjectSearcher.Get throws NotImplementedException. It answers
' "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE MACAddress is not null" from this
' machine's real network interfaces: one object per interface that has a hardware address.
Namespace System.Management

  Public Class ManagementObjectSearcher

    Public Sub New(ByVal queryString As String)
    End Sub

    Public Function [Get]() As ManagementObjectCollection
      Dim result As New ManagementObjectCollection
      Dim nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
      For index As Integer = 0 To nics.Length - 1
        Dim nic As NetworkInterface = nics(index)
        Dim address As Byte() = nic.GetPhysicalAddress().GetAddressBytes()
        ' Loopback has no hardware address.
        If nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso address.Length > 0 Then
          Dim mo As New ManagementObject
          mo.Item("Index") = index
          ' WMI writes six upper-case hex pairs joined by ':'.
          mo.Item("MacAddress") = String.Join(":", Array.ConvertAll(address, Function(b) b.ToString("X2")))
          mo.Item("IPEnabled") = nic.OperationalStatus = OperationalStatus.Up AndAlso nic.GetIPProperties().UnicastAddresses.Count > 0
          result.Add(mo)
        End If
      Next
      Return result
    End Function

  End Class

  Public Class ManagementObjectCollection
    Inherits Collections.ObjectModel.Collection(Of ManagementObject)
  End Class

  Public Class ManagementObject

    Private m_Properties As New Dictionary(Of String, Object)

    Default Public Property Item(ByVal propertyName As String) As Object
      Get
        Return m_Properties(propertyName)
      End Get
      Set(ByVal value As Object)
        m_Properties(propertyName) = value
      End Set
    End Property

  End Class

End Namespace
