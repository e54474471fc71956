' Declares the main tray-style form: designer-created controls (timers, buttons, text boxes, menu
' items, background workers), interop declarations for internet connectivity, window corner
' rounding and the shell's stock shield icon, and form-level state for IPsec tunnel byte counters
' and an active Wi-Fi sharing session. Main starts the program by running the form's default
' instance. GetUacShieldIcon turns the native stock shield into a managed Bitmap and frees the
' native handle before returning.
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports Microsoft
Imports System.Management
Imports System.Windows.Forms
Imports System.Windows.Forms.CheckedListBox
Imports Microsoft.Win32
Imports System.Text.Json


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in the class attach to these fields, and
    ''' reassigning a field moves its handlers to the new object.
    ''' </summary>
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Button1 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Button2 As Button
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem5 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem8 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As ToolStripMenuItem
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents ToolStripMenuItem10 As ToolStripMenuItem
    Friend WithEvents Timer2 As Timer
    Friend WithEvents ToolStripMenuItem11 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem14 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem15 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem16 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem17 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents Timer3 As Timer
    Friend WithEvents ToolStripMenuItem19 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents ToolStripMenuItem18 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem20 As ToolStripMenuItem
    Friend WithEvents Timer4 As Timer
    Friend WithEvents ToolStripMenuItem21 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem22 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem23 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemUpdate As ToolStripMenuItem

    ''' <summary>
    ''' Shared, so every instance of the form sees one value, which starts empty.
    ''' </summary>
    Public Shared connectiontype As String = ""
    Private isExiting As Boolean = False ' Flag to determine if the app is exiting
    Private _webServer As LocalWebServer ' Local web server instance
    Private ReadOnly ConnectionStateString As String
    Dim lngFlags As Long = 2
    Dim lngFlagsPrevious As Long = 2
    Dim vpnedgenetworkutilization As NetworkInterface() ' Declare nics at the form level
    ''' <summary>
    ''' ReadOnly means this searcher is built once with the form and reused; the WMI query runs each
    ''' time results are requested from it.
    ''' </summary>
    Private ReadOnly objIPSecDriver As New ManagementObjectSearcher("Select * from Win32_PerfRawData_Counters_IPsecDriver")
    ''' <summary>
    ''' Previous and peak tunnel-mode byte counts are kept as text, each starting at "0".
    ''' </summary>
    Dim prevBytesReceivedinTunnelModePersec As String = "0"
    Dim prevBytesSentinTunnelModePersec As String = "0"
    Dim maximumBytesReceivedinTunnelModePersec As String = "0"
    Dim maximumBytesSentinTunnelModePersec As String = "0"
    Dim DoubleBytes As Double = 0

    ' Win32 API declarations for checking internet connectivity
    Private Declare Function InternetGetConnectedState Lib "wininet.dll" Alias "InternetGetConnectedState" (
    ByRef lpSFlags As Integer,
    dwReserved As Integer
) As Boolean


    ' Win32 API declarations for dark title bar
    <System.Runtime.InteropServices.DllImport("dwmapi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, PreserveSig:=False)>
    Private Shared Sub DwmSetWindowAttribute(
        hwnd As IntPtr,
        dwAttribute As UInteger,
        ByRef pvAttribute As Integer,
        cbAttribute As UInteger)
    End Sub

    ''' <summary>
    ''' Sent through DwmSetWindowAttribute with the value DWMWCP_ROUND. PreserveSig:=False on that
    ''' import turns a failing HRESULT into a thrown exception instead of a return value.
    ''' </summary>
    Private Const DWMWA_WINDOW_CORNER_PREFERENCE As UInteger = 33 ' request rounded corners on Win 11
    Private Const DWMWCP_ROUND As Integer = 2


    ' Win32 API declarations for Stock Icons
    <System.Runtime.InteropServices.DllImport("shell32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function SHGetStockIconInfo(ByVal siid As UInteger, ByVal uFlags As UInteger, ByRef psii As SHSTOCKICONINFO) As Integer
    End Function

    ''' <summary>
    ''' Frees the icon handle that SHGetStockIconInfo hands back. SetLastError lets callers read the
    ''' Win32 error after a failed call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' ORing SHGSI_ICON with SHGSI_SMALLICON gives &amp;H101, which asks for a handle to the small
    ''' version of the icon.
    ''' </summary>
    Private Const SIID_SHIELD As UInteger = 77
    Private Const SHGSI_ICON As UInteger = &H100
    Private Const SHGSI_SMALLICON As UInteger = &H1

    ''' <summary>
    ''' Sequential Unicode layout with szPath fixed at 260 characters makes Marshal.SizeOf equal the
    ''' native structure size, which cbSize must report.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Public Structure SHSTOCKICONINFO
        Public cbSize As UInteger
        Public hIcon As IntPtr
        Public iSysImageIndex As Integer
        Public iIcon As Integer
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szPath As String
    End Structure

    ''' <summary>
    ''' The small UAC shield as a Bitmap, or Nothing when the shell cannot supply it.
    ''' </summary>
    Private Function GetUacShieldIcon() As Bitmap
        Try
            Dim sii As New SHSTOCKICONINFO()
            ' The shell checks cbSize, so it has to be set before the call.
            sii.cbSize = CUInt(System.Runtime.InteropServices.Marshal.SizeOf(GetType(SHSTOCKICONINFO)))
            ' A nonzero HRESULT or a null handle means no icon is available, so Nothing is
            ' returned without calling DestroyIcon.
            If SHGetStockIconInfo(SIID_SHIELD, SHGSI_ICON Or SHGSI_SMALLICON, sii) <> 0 OrElse sii.hIcon = IntPtr.Zero Then Return Nothing
            Try
                ' Icon.FromHandle does not take ownership of the handle. ToBitmap therefore
                ' produces an independent copy that stays valid after the handle is destroyed.
                Using shieldIcon As Icon = Icon.FromHandle(sii.hIcon)
                    Return shieldIcon.ToBitmap()
                End Using
            Finally
                ' Runs after the bitmap has been made, even though the Return sits inside the
                ' Using, so the native handle is released on every path.
                DestroyIcon(sii.hIcon)
            End Try
        Catch
            ' Any interop or GDI failure falls back to Nothing, matching the summary, so callers
            ' must handle a missing image.
            Return Nothing
        End Try
    End Function

    'WIFI sharing
    Dim ShareSeparator As ToolStripSeparator
    Dim ShareConnectionItem As ToolStripMenuItem
    ' Stores the active sharing state so the right-click menu can re-open the dialog at any time
    Private _isWifiSharingActive As Boolean = False
    ''' <summary>
    ''' The SSID, password and adapter name start as Nothing and are kept alongside
    ''' _isWifiSharingActive so the dialog can be reopened with the same values.
    ''' </summary>
    Private _activeSsid As String = Nothing
    Private _activePassword As String = Nothing
    Private _activeAdapterName As String = Nothing
    ' Guard flag to prevent two dialog instances being opened simultaneously
    Private _isWifiShareDialogOpen As Boolean = False
    ' Reference to the currently open dialog (null when no dialog is visible).
    Private _activeWifiShareDialog As WifiShareForm = Nothing

    ''' <summary>
    ''' InitializeComponent has to run first, because it creates every control the WithEvents fields
    ''' refer to.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for COM-based features such as the clipboard
    ''' and drag-and-drop.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        ' My.Forms.Form1 creates the default instance on first access, and Application.Run blocks
        ' until that form closes.
        Application.Run(My.Forms.Form1)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally ensures the base class still releases the window handle if disposing the
        ' components throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left untouched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
