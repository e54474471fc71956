' Stand-in for WMI's System.Management, which Mono has but whose queries throw NotImplementedException.
' It answers the two classes that the tray client asks for, from this machine:
'   Win32_PerfRawData_Counters_IPsecDriver: one object whose cumulative BytesSentinTunnelModePersec and
'     BytesReceivedinTunnelModePersec are the bytes sent and received by all network interfaces
'     (/proc/net/dev), read at each Get.
'   Win32_ComputerSystem: one object with Manufacturer and Model where the machine exposes them
'     (/sys/class/dmi/id), Nothing where it does not.
' Any other class gives no objects.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly _className As String

        Public Sub New(queryString As String)
            _className = Regex.Match(queryString, "\bfrom\s+(\w+)", RegexOptions.IgnoreCase).Groups(1).Value
        End Sub

        Public Function [Get]() As List(Of ManagementBaseObject)
            Select Case _className.ToLowerInvariant()
                Case "win32_perfrawdata_counters_ipsecdriver"
                    Dim sent As Long = 0
                    Dim received As Long = 0
                    ' After the two header lines: "name: rx_bytes 7 more receive fields tx_bytes ...".
                    For Each line In File.ReadAllLines("/proc/net/dev").Skip(2)
                        Dim fields = line.Substring(line.IndexOf(":"c) + 1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                        received += Long.Parse(fields(0))
                        sent += Long.Parse(fields(8))
                    Next
                    Return New List(Of ManagementBaseObject) From {New ManagementBaseObject(New Dictionary(Of String, Object) From {
                        {"BytesSentinTunnelModePersec", sent},
                        {"BytesReceivedinTunnelModePersec", received}})}
                Case "win32_computersystem"
                    Return New List(Of ManagementBaseObject) From {New ManagementBaseObject(New Dictionary(Of String, Object) From {
                        {"Manufacturer", ReadDmi("sys_vendor")},
                        {"Model", ReadDmi("product_name")}})}
                Case Else
                    Return New List(Of ManagementBaseObject)()
            End Select
        End Function

        Private Shared Function ReadDmi(name As String) As String
            Try
                Return File.ReadAllText(Path.Combine("/sys/class/dmi/id", name)).Trim()
            Catch
                Return Nothing
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementBaseObject
        Private ReadOnly _properties As Dictionary(Of String, Object)

        Friend Sub New(properties As Dictionary(Of String, Object))
            _properties = properties
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return _properties(propertyName)
            End Get
        End Property
    End Class

End Namespace
