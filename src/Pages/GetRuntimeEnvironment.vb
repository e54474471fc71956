Imports System.Management

Namespace Pages
''' <summary>
''' Tells whether this PC is a virtual or a physical machine, and its maker and model, from WMI's
''' Win32_ComputerSystem.
''' </summary>
Public Module GetRuntimeEnvironment
    ' Words that hypervisors put into the maker or model that their guests report.
    Private ReadOnly VirtualMarkers As String() = {"virtual", "vmware", "kvm", "qemu", "xen", "hyper-v", "bochs", "parallels"}

    ''' <summary>
    ''' "Unknown" for both parts when WMI fails or reports neither maker nor model.
    ''' </summary>
    Public Function Detect() As (Category As String, Name As String)
        Try
            Using searcher As New ManagementObjectSearcher("Select * from Win32_ComputerSystem")
                For Each computer As ManagementBaseObject In searcher.Get()
                    Dim name As String = String.Join(" ", {computer("Manufacturer"), computer("Model")}.Where(Function(v) v IsNot Nothing AndAlso v.ToString().Trim() <> "").Select(Function(v) v.ToString().Trim()))
                    If name = "" Then Exit For
                    Dim isVirtual As Boolean = VirtualMarkers.Any(Function(marker) name.ToLowerInvariant().Contains(marker))
                    Return (If(isVirtual, "Virtual machine", "Physical machine"), name)
                Next
            End Using
        Catch
        End Try
        Return ("Unknown", "Unknown")
    End Function
End Module
End Namespace
