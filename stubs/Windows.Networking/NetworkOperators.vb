' Stand-in for WinRT's Windows.Networking.NetworkOperators (the Mobile Hotspot), which exists only on
' Windows. The hotspot itself is a device function and is not rebuilt: this process holds one
' hotspot's state, and a tethering manager is given only where the machine has a Wi-Fi adapter.
Imports System.Net.NetworkInformation
Imports Windows.Networking.Connectivity

Namespace Windows.Networking.NetworkOperators

    Public Enum TetheringOperationalState
        Unknown = 0
        [On] = 1
        ''' <summary>
        ''' WinRT also defines InTransition, which this stub lacks, so the state here only ever
        ''' moves between On and Off.
        ''' </summary>
        Off = 2
    End Enum

    Public Enum TetheringOperationStatus
        ''' <summary>
        ''' Only Success exists here, while WinRT's enum lists many failure codes that this stub can
        ''' never report.
        ''' </summary>
        Success = 0
    End Enum

    Public NotInheritable Class NetworkOperatorTetheringAccessPointConfiguration
        Public Property Ssid As String = Environment.MachineName
        Public Property Passphrase As String = String.Empty
    End Class

    Public NotInheritable Class NetworkOperatorTetheringOperationResult
        Friend Sub New(status As TetheringOperationStatus, message As String)
            Me.Status = status
            AdditionalErrorMessage = message
        End Sub

        Public ReadOnly Property Status As TetheringOperationStatus
        Public ReadOnly Property AdditionalErrorMessage As String
    End Class

    Public NotInheritable Class NetworkOperatorTetheringManager
        ' One hotspot per process, whichever profile its manager was made from.
        Private Shared ReadOnly HotspotLock As New Object()
        Private Shared _state As TetheringOperationalState = TetheringOperationalState.Off
        Private Shared _configuration As New NetworkOperatorTetheringAccessPointConfiguration()

        Private Sub New()
        End Sub

        Public Shared Function CreateFromConnectionProfile(profile As ConnectionProfile) As NetworkOperatorTetheringManager
            If profile Is Nothing Then Throw New ArgumentNullException(NameOf(profile))
            If Not NetworkInterface.GetAllNetworkInterfaces().Any(Function(nic) nic.NetworkInterfaceType = NetworkInterfaceType.Wireless80211) Then
                Throw New InvalidOperationException("No Wi-Fi adapter on this machine can host a hotspot.")
            End If
            Return New NetworkOperatorTetheringManager()
        End Function

        Public Shared Function CreateFromConnectionProfile(profile As ConnectionProfile, adapter As NetworkAdapter) As NetworkOperatorTetheringManager
            If adapter Is Nothing OrElse adapter.IanaInterfaceType <> 71 Then Throw New ArgumentException("The adapter is not a Wi-Fi adapter.", NameOf(adapter))
            Return CreateFromConnectionProfile(profile)
        End Function

        Public ReadOnly Property TetheringOperationalState As TetheringOperationalState
            Get
                SyncLock HotspotLock
                    Return _state
                End SyncLock
            End Get
        End Property

        Public Function GetCurrentAccessPointConfiguration() As NetworkOperatorTetheringAccessPointConfiguration
            SyncLock HotspotLock
                Return New NetworkOperatorTetheringAccessPointConfiguration() With {.Ssid = _configuration.Ssid, .Passphrase = _configuration.Passphrase}
            End SyncLock
        End Function

        Public Function ConfigureAccessPointAsync(configuration As NetworkOperatorTetheringAccessPointConfiguration) As Task
            SyncLock HotspotLock
                _configuration = New NetworkOperatorTetheringAccessPointConfiguration() With {.Ssid = configuration.Ssid, .Passphrase = configuration.Passphrase}
            End SyncLock
            Return Task.CompletedTask
        End Function

        ''' <summary>
        ''' Always completes at once with Success, whereas the WinRT call can finish with a failure
        ''' status.
        ''' </summary>
        Public Function StartTetheringAsync() As Task(Of NetworkOperatorTetheringOperationResult)
            SyncLock HotspotLock
                _state = TetheringOperationalState.On
            End SyncLock
            Return Task.FromResult(New NetworkOperatorTetheringOperationResult(TetheringOperationStatus.Success, String.Empty))
        End Function

        Public Function StopTetheringAsync() As Task(Of NetworkOperatorTetheringOperationResult)
            SyncLock HotspotLock
                _state = TetheringOperationalState.Off
            End SyncLock
            Return Task.FromResult(New NetworkOperatorTetheringOperationResult(TetheringOperationStatus.Success, String.Empty))
        End Function
    End Class

End Namespace
