' Stand-in for WMI (System.Management), which Mono does not implement, with only what
' Module1.Main calls. It lists this machine's IP-enabled network adapters, as the query
' "Win32_NetworkAdapterConfiguration where IPEnabled=TRUE" does on Windows.
Imports System.Net.NetworkInformation

Namespace Global.System.Management
    Public Class ObjectQuery
        Public Sub New(query As String)
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Public Sub New(query As ObjectQuery)
        End Sub

        ' One result an adapter that is up, has an IP address and is not loopback.
        Public Function [Get]() As List(Of ManagementObject)
            Dim results As New List(Of ManagementObject)
            For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If adapter.OperationalStatus = OperationalStatus.Up AndAlso adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso adapter.GetIPProperties().UnicastAddresses.Count > 0 Then
                    ' WMI gives the MAC as "AA:BB:CC:DD:EE:FF".
                    Dim mac As String = String.Join(":", adapter.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
                    results.Add(New ManagementObject(mac))
                End If
            Next
            Return results
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly properties As New Dictionary(Of String, Object)

        Friend Sub New(macAddress As String)
            properties("MacAddress") = macAddress
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return properties(propertyName)
            End Get
        End Property
    End Class
End Namespace
