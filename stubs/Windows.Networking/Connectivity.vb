' Stand-in for WinRT's Windows.Networking.Connectivity, which exists only on Windows: the connection
' profiles are the machine's real network interfaces.
Imports System.Net.NetworkInformation

Namespace Windows.Networking.Connectivity

    Public NotInheritable Class NetworkInformation
        ''' <summary>
        ''' One profile for each interface that is present, loopback left out.
        ''' </summary>
        Public Shared Function GetConnectionProfiles() As IReadOnlyList(Of ConnectionProfile)
            Return NetworkInterface.GetAllNetworkInterfaces() _
                .Where(Function(nic) nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso nic.OperationalStatus <> OperationalStatus.NotPresent) _
                .Select(Function(nic) New ConnectionProfile(nic)) _
                .ToList()
        End Function

        ''' <summary>
        ''' The profile of the first interface that is up and has an IPv4 default gateway, or Nothing.
        ''' </summary>
        Public Shared Function GetInternetConnectionProfile() As ConnectionProfile
            Return GetConnectionProfiles().FirstOrDefault(
                Function(p) p.Interface.OperationalStatus = OperationalStatus.Up AndAlso
                            p.Interface.GetIPProperties().GatewayAddresses.Any(Function(g) g.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork))
        End Function
    End Class

    Public NotInheritable Class ConnectionProfile
        Friend ReadOnly [Interface] As NetworkInterface

        Friend Sub New(nic As NetworkInterface)
            [Interface] = nic
            NetworkAdapter = New NetworkAdapter(CUInt(nic.NetworkInterfaceType))
        End Sub

        Public ReadOnly Property ProfileName As String
            Get
                Return [Interface].Name
            End Get
        End Property

        Public ReadOnly Property NetworkAdapter As NetworkAdapter
    End Class

    Public NotInheritable Class NetworkAdapter
        Friend Sub New(ianaInterfaceType As UInteger)
            Me.IanaInterfaceType = ianaInterfaceType
        End Sub

        ''' <summary>
        ''' The IANA ifType, which .NET's NetworkInterfaceType values follow: 71 is Wi-Fi, 6 Ethernet.
        ''' </summary>
        Public ReadOnly Property IanaInterfaceType As UInteger
    End Class

End Namespace
