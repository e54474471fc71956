Partial Public Class Form1

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.NotifyIcon1 = New NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem21 = New ToolStripMenuItem()
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.ToolStripMenuItem7 = New ToolStripMenuItem()
        Me.ToolStripMenuItem22 = New ToolStripMenuItem()
        Me.ToolStripMenuItem20 = New ToolStripMenuItem()
        Me.ToolStripSeparator2 = New ToolStripSeparator()
        Me.ToolStripMenuItem16 = New ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New ToolStripMenuItem()
        Me.ToolStripSeparator4 = New ToolStripSeparator()
        Me.ToolStripMenuItem14 = New ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New ToolStripMenuItem()
        Me.ToolStripSeparator5 = New ToolStripSeparator()
        Me.ToolStripMenuItem19 = New ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New ToolStripMenuItem()
        Me.ToolStripSeparator3 = New ToolStripSeparator()
        Me.ToolStripMenuItem8 = New ToolStripMenuItem()
        Me.ToolStripMenuItem23 = New ToolStripMenuItem()
        Me.ToolStripSeparator6 = New ToolStripSeparator()
        Me.ToolStripMenuItemUpdate = New ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New ToolStripMenuItem()
        Me.Timer1 = New Timer(Me.components)
        Me.Timer2 = New Timer(Me.components)
        Me.Timer3 = New Timer(Me.components)
        Me.Timer4 = New Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = My.Resources.cloud_blue
        Me.NotifyIcon1.Text = "VPN Edge"
        AddHandler Me.NotifyIcon1.MouseClick, AddressOf Me.NotifyIcon1_MouseClick
        AddHandler Me.NotifyIcon1.BalloonTipClicked, AddressOf Me.ShowWifiShareDialogIfReady
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New ToolStripItem() {Me.ToolStripMenuItem21, Me.ToolStripSeparator1, Me.ToolStripMenuItem7, Me.ToolStripMenuItem22, Me.ToolStripMenuItem20, Me.ToolStripSeparator2, Me.ToolStripMenuItem16, Me.ToolStripMenuItem17, Me.ToolStripMenuItem11, Me.ToolStripSeparator5, Me.ToolStripMenuItem19, Me.ToolStripMenuItem18, Me.ToolStripMenuItem5, Me.ToolStripMenuItem1, Me.ToolStripMenuItem6, Me.ToolStripMenuItem9, Me.ToolStripSeparator3, Me.ToolStripMenuItem8, Me.ToolStripMenuItem23, Me.ToolStripSeparator6, Me.ToolStripMenuItemUpdate, Me.ToolStripMenuItem3})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        Me.ToolStripMenuItem21.Text = "Open VPN Edge"
        AddHandler Me.ToolStripMenuItem21.Click, AddressOf Me.ToolStripMenuItem21_Click
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Text = "Connect"
        AddHandler Me.ToolStripMenuItem7.Click, AddressOf Me.ToolStripMenuItem7_Click
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        Me.ToolStripMenuItem22.Text = "Disconnect"
        Me.ToolStripMenuItem22.Enabled = False
        AddHandler Me.ToolStripMenuItem22.Click, AddressOf Me.ToolStripMenuItem22_Click
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        Me.ToolStripMenuItem20.Visible = False
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        Me.ToolStripMenuItem16.Text = "Internet IP address: "
        Me.ToolStripMenuItem16.Visible = False
        AddHandler Me.ToolStripMenuItem16.Click, AddressOf Me.ToolStripMenuItem16_Click
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        Me.ToolStripMenuItem17.Text = "Local IP address: "
        Me.ToolStripMenuItem17.Visible = False
        AddHandler Me.ToolStripMenuItem17.Click, AddressOf Me.ToolStripMenuItem17_Click
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.DropDownItems.AddRange(New ToolStripItem() {Me.ToolStripMenuItem12, Me.ToolStripMenuItem13, Me.ToolStripSeparator4, Me.ToolStripMenuItem14, Me.ToolStripMenuItem15})
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Text = "Tunnel throughput"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Text = "Send: "
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Text = "Receive: "
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Text = "Maximum send: "
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Text = "Maximum recieve: "
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Visible = False
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        Me.ToolStripMenuItem19.Text = "DNS resolution"
        AddHandler Me.ToolStripMenuItem19.Click, AddressOf Me.ToolStripMenuItem19_Click
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        Me.ToolStripMenuItem18.Text = "Speed test"
        AddHandler Me.ToolStripMenuItem18.Click, AddressOf Me.ToolStripMenuItem18_Click
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Text = "Telemetry"
        AddHandler Me.ToolStripMenuItem5.Click, AddressOf Me.ToolStripMenuItem5_Click
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "VPN Edge portal"
        AddHandler Me.ToolStripMenuItem1.Click, AddressOf Me.ToolStripMenuItem1_Click
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Text = "Root CA certificate"
        AddHandler Me.ToolStripMenuItem6.Click, AddressOf Me.ToolStripMenuItem6_Click
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Text = "Events"
        AddHandler Me.ToolStripMenuItem9.Click, AddressOf Me.ToolStripMenuItem9_Click
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Checked = True
        Me.ToolStripMenuItem8.CheckOnClick = True
        Me.ToolStripMenuItem8.CheckState = CheckState.Checked
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Text = "Show notifications"
        '
        'ToolStripMenuItem23
        '
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        Me.ToolStripMenuItem23.Text = "Start on login"
        AddHandler Me.ToolStripMenuItem23.Click, AddressOf Me.ToolStripMenuItem23_Click
        '
        'ToolStripMenuItemUpdate
        '
        Me.ToolStripMenuItemUpdate.Name = "ToolStripMenuItemUpdate"
        Me.ToolStripMenuItemUpdate.Text = "Update"
        AddHandler Me.ToolStripMenuItemUpdate.Click, AddressOf Me.ToolStripMenuItemUpdate_Click
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Text = "Exit"
        AddHandler Me.ToolStripMenuItem3.Click, AddressOf Me.ToolStripMenuItem3_Click
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        AddHandler Me.Timer1.Tick, AddressOf Me.Timer1_Tick
        '
        'Timer2
        '
        Me.Timer2.Interval = 1000
        AddHandler Me.Timer2.Tick, AddressOf Me.Timer2_Tick
        '
        'Timer3
        '
        Me.Timer3.Interval = 10000
        AddHandler Me.Timer3.Tick, AddressOf Me.Timer3_Tick
        '
        'Timer4
        '
        Me.Timer4.Interval = 1000
        AddHandler Me.Timer4.Tick, AddressOf Me.Timer4_Tick
        '
        'BackgroundWorker1
        '
        AddHandler Me.BackgroundWorker1.DoWork, AddressOf Me.BackgroundWorker1_DoWork
        '
        'BackgroundWorker2
        '
        AddHandler Me.BackgroundWorker2.DoWork, AddressOf Me.BackgroundWorker2_DoWork
        '
        'Form1
        '
        Me.ClientSize = New Size(284, 261)
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.Text = "VPN Edge"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
