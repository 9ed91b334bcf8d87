Partial Class AGWPESL
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents SysTray As AxSysTrayCtl.AxcSysTray
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents Comm As AxMSCommLib.AxMSComm
    Friend WithEvents CommPortTU As System.Windows.Forms.TextBox
    Friend WithEvents AGWPETU As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents TCPIPPort As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents PORTRATE As System.Windows.Forms.ComboBox
    Friend WithEvents AutoS As System.Windows.Forms.CheckBox
    Friend WithEvents MachineName As System.Windows.Forms.TextBox
    Friend WithEvents BasicSettingsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents MultiPortGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SetupPorts As System.Windows.Forms.ListBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents AxMSComm1 As AxMSCommLib.AxMSComm
    Friend WithEvents AxMSComm2 As AxMSCommLib.AxMSComm
    Friend WithEvents AxMSComm3 As AxMSCommLib.AxMSComm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AGWPESL))
        Me.Button1 = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Comm = New AxMSCommLib.AxMSComm
        Me.CommPortTU = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.AGWPETU = New System.Windows.Forms.TextBox
        Me.TCPIPPort = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.Label4 = New System.Windows.Forms.Label
        Me.PORTRATE = New System.Windows.Forms.ComboBox
        Me.MachineName = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.BasicSettingsGroup = New System.Windows.Forms.GroupBox
        Me.MultiPortGroup = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.SetupPorts = New System.Windows.Forms.ListBox
        Me.AxMSComm1 = New AxMSCommLib.AxMSComm
        Me.AxMSComm2 = New AxMSCommLib.AxMSComm
        Me.AxMSComm3 = New AxMSCommLib.AxMSComm
        Me.AutoS = New System.Windows.Forms.CheckBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.SysTray = New AxSysTrayCtl.AxcSysTray
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.Comm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MultiPortGroup.SuspendLayout()
        CType(Me.AxMSComm1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxMSComm2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxMSComm3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SysTray, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Location = New System.Drawing.Point(8, 152)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(288, 24)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "Enable Interface"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "AGWPE Radio Port: "
        '
        'Timer2
        '
        Me.Timer2.Interval = 1
        '
        'Comm
        '
        Me.Comm.Enabled = True
        Me.Comm.Location = New System.Drawing.Point(280, 128)
        Me.Comm.Name = "Comm"
        Me.Comm.OcxState = CType(resources.GetObject("Comm.OcxState"), System.Windows.Forms.AxHost.State)
        Me.Comm.Size = New System.Drawing.Size(38, 38)
        Me.Comm.TabIndex = 6
        '
        'CommPortTU
        '
        Me.CommPortTU.Location = New System.Drawing.Point(136, 16)
        Me.CommPortTU.Name = "CommPortTU"
        Me.CommPortTU.Size = New System.Drawing.Size(24, 20)
        Me.CommPortTU.TabIndex = 0
        Me.CommPortTU.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "COM Port:"
        '
        'AGWPETU
        '
        Me.AGWPETU.Location = New System.Drawing.Point(136, 64)
        Me.AGWPETU.Name = "AGWPETU"
        Me.AGWPETU.Size = New System.Drawing.Size(24, 20)
        Me.AGWPETU.TabIndex = 2
        Me.AGWPETU.Text = ""
        '
        'TCPIPPort
        '
        Me.TCPIPPort.Location = New System.Drawing.Point(136, 88)
        Me.TCPIPPort.Name = "TCPIPPort"
        Me.TCPIPPort.Size = New System.Drawing.Size(32, 20)
        Me.TCPIPPort.TabIndex = 7
        Me.TCPIPPort.Text = "8000"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(168, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "AGWPE Interface Port: "
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem6})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem3})
        Me.MenuItem1.Text = "File"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 0
        Me.MenuItem3.Text = "Exit"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem5})
        Me.MenuItem2.Text = "View"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "Minimize To Tray"
        '
        'MenuItem5
        '
        Me.MenuItem5.Enabled = False
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "Restore Out Of Tray"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7})
        Me.MenuItem6.Text = "Help"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 0
        Me.MenuItem7.Text = "About"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 16)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "COM Port Baudrate:"
        '
        'PORTRATE
        '
        Me.PORTRATE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PORTRATE.Location = New System.Drawing.Point(136, 40)
        Me.PORTRATE.Name = "PORTRATE"
        Me.PORTRATE.Size = New System.Drawing.Size(64, 21)
        Me.PORTRATE.TabIndex = 1
        '
        'MachineName
        '
        Me.MachineName.Location = New System.Drawing.Point(136, 112)
        Me.MachineName.Name = "MachineName"
        Me.MachineName.Size = New System.Drawing.Size(96, 20)
        Me.MachineName.TabIndex = 8
        Me.MachineName.Text = "localhost"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 112)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(184, 16)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "AGWPE Host Address: "
        '
        'BasicSettingsGroup
        '
        Me.BasicSettingsGroup.Name = "BasicSettingsGroup"
        Me.BasicSettingsGroup.Size = New System.Drawing.Size(304, 136)
        Me.BasicSettingsGroup.TabIndex = 19
        Me.BasicSettingsGroup.TabStop = False
        Me.BasicSettingsGroup.Text = "Basic Settings:"
        '
        'MultiPortGroup
        '
        Me.MultiPortGroup.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label6, Me.Button5, Me.Button4, Me.Button3, Me.SetupPorts})
        Me.MultiPortGroup.Location = New System.Drawing.Point(312, 0)
        Me.MultiPortGroup.Name = "MultiPortGroup"
        Me.MultiPortGroup.Size = New System.Drawing.Size(288, 224)
        Me.MultiPortGroup.TabIndex = 20
        Me.MultiPortGroup.TabStop = False
        Me.MultiPortGroup.Text = "Multiple Port Setup:"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(272, 16)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Port:     Parameters:"
        '
        'Button5
        '
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button5.Location = New System.Drawing.Point(144, 168)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(136, 24)
        Me.Button5.TabIndex = 6
        Me.Button5.Text = "Delete Selected Port"
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button4.Location = New System.Drawing.Point(8, 168)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(136, 24)
        Me.Button4.TabIndex = 3
        Me.Button4.Text = "Add New Port"
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Location = New System.Drawing.Point(8, 192)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(272, 24)
        Me.Button3.TabIndex = 4
        Me.Button3.Text = "Update Port"
        '
        'SetupPorts
        '
        Me.SetupPorts.Location = New System.Drawing.Point(8, 32)
        Me.SetupPorts.Name = "SetupPorts"
        Me.SetupPorts.Size = New System.Drawing.Size(272, 121)
        Me.SetupPorts.TabIndex = 5
        '
        'AxMSComm1
        '
        Me.AxMSComm1.Enabled = True
        Me.AxMSComm1.Location = New System.Drawing.Point(280, 88)
        Me.AxMSComm1.Name = "AxMSComm1"
        Me.AxMSComm1.OcxState = CType(resources.GetObject("AxMSComm1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxMSComm1.Size = New System.Drawing.Size(38, 38)
        Me.AxMSComm1.TabIndex = 21
        '
        'AxMSComm2
        '
        Me.AxMSComm2.Enabled = True
        Me.AxMSComm2.Location = New System.Drawing.Point(280, 48)
        Me.AxMSComm2.Name = "AxMSComm2"
        Me.AxMSComm2.OcxState = CType(resources.GetObject("AxMSComm2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxMSComm2.Size = New System.Drawing.Size(38, 38)
        Me.AxMSComm2.TabIndex = 22
        '
        'AxMSComm3
        '
        Me.AxMSComm3.Enabled = True
        Me.AxMSComm3.Location = New System.Drawing.Point(280, 8)
        Me.AxMSComm3.Name = "AxMSComm3"
        Me.AxMSComm3.OcxState = CType(resources.GetObject("AxMSComm3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxMSComm3.Size = New System.Drawing.Size(38, 38)
        Me.AxMSComm3.TabIndex = 23
        '
        'AutoS
        '
        Me.AutoS.Location = New System.Drawing.Point(8, 176)
        Me.AutoS.Name = "AutoS"
        Me.AutoS.Size = New System.Drawing.Size(288, 16)
        Me.AutoS.TabIndex = 10
        Me.AutoS.Text = "AutoStart Interface on Load"
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Location = New System.Drawing.Point(8, 192)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(288, 24)
        Me.Button2.TabIndex = 11
        Me.Button2.Text = "Minimize to Tray"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 136)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(304, 88)
        Me.GroupBox1.TabIndex = 26
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "General Settings:"
        '
        'SysTray
        '
        Me.SysTray.Enabled = True
        Me.SysTray.Location = New System.Drawing.Point(280, 176)
        Me.SysTray.Name = "SysTray"
        Me.SysTray.OcxState = CType(resources.GetObject("SysTray.OcxState"), System.Windows.Forms.AxHost.State)
        Me.SysTray.Size = New System.Drawing.Size(34, 34)
        Me.SysTray.TabIndex = 27
        '
        'Timer3
        '
        '
        'Timer4
        '
        Me.Timer4.Interval = 5000
        '
        'AGWPESL
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(602, 227)
        Me.Controls.Add(Me.SysTray)
        Me.Controls.Add(Me.AutoS)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.AxMSComm3)
        Me.Controls.Add(Me.AxMSComm2)
        Me.Controls.Add(Me.AxMSComm1)
        Me.Controls.Add(Me.MultiPortGroup)
        Me.Controls.Add(Me.MachineName)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PORTRATE)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TCPIPPort)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.AGWPETU)
        Me.Controls.Add(Me.CommPortTU)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Comm)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.BasicSettingsGroup)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "AGWPESL"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AGWPE KISS-Mode Loopback Interface"
        CType(Me.Comm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MultiPortGroup.ResumeLayout(False)
        CType(Me.AxMSComm1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxMSComm2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxMSComm3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SysTray, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
