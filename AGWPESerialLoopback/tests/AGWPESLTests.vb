Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs the program in a fresh folder that holds its settings store (XDG_CONFIG_HOME) and,
' as its working directory, the serial ports: socat pty pairs COMn for the program, TNCn for the far
' end. A TcpListener on this machine plays AGWPE.
Public Class AGWPESLTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Socats As New List(Of Process)
    Private Window As AGWPESL

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder)
        Directory.SetCurrentDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Window.IsDisposed Then Window.Close()
        For Each Socat In Socats
            Socat.Kill()
        Next
    End Sub

    <Fact>
    Public Sub StartShowsTheSplashForFiveSecondsThenTheWindowWithTheBaudRates()
        Start()
        Dim Splash = Application.OpenForms.OfType(Of Splash)().Last()
        Assert.True(Splash.Visible And Window.Visible)
        ' No message meanwhile: Timer1 doesn't poll before the interface is enabled.
        Assert.Null(MessageOf(Sub() Assert.False(WaitFor(Function() Splash.IsDisposed, 4.5))))
        Assert.True(WaitFor(Function() Splash.IsDisposed, 1))
        Assert.Equal({"110", "300", "600", "1200", "2400", "9600", "14400", "19200", "28800", "38400", "56000", "128000", "256000"}, Window.PORTRATE.Items.Cast(Of String)())
        Assert.Equal("9600", Window.PORTRATE.SelectedItem)
        Assert.True(Window.Visible)
    End Sub

    <Fact>
    Public Sub PortsAreAddedSelectedUpdatedAndDeleted()
        Start()
        Assert.Contains("fill in all required fields", AddPort("", "0"))
        For N = 1 To 4
            Window.PORTRATE.SelectedIndex = N
            Assert.Null(AddPort(N, N - 1))
        Next
        Assert.Contains("Maximum of Four", AddPort("5", "4"))
        ' The refused first add took label 0.
        Assert.Equal({"Port 1:::1`0`1`", "Port 2:::2`1`2`", "Port 3:::3`2`3`", "Port 4:::4`3`4`"}, Window.SetupPorts.Items.Cast(Of String)())

        ClickPort(2)
        Assert.Equal({"3", "2", "1200"}, {Window.CommPortTU.Text, Window.AGWPETU.Text, Window.PORTRATE.SelectedItem})
        Window.CommPortTU.Text = "7"
        Assert.Null(MessageOf(AddressOf Window.Button3.PerformClick))
        Assert.Equal("Port 2:::7`2`3`", Window.SetupPorts.Items(2))
        Window.AGWPETU.Text = ""
        Assert.Contains("select a port to update", MessageOf(AddressOf Window.Button3.PerformClick))
        Window.AGWPETU.Text = "2"
        Window.SetupPorts.SelectedIndex = -1
        Assert.Contains("select a port to update", MessageOf(AddressOf Window.Button3.PerformClick))

        Assert.Contains("select a port before deleting", MessageOf(AddressOf Window.Button5.PerformClick))
        ClickPort(0)
        Assert.Null(MessageOf(AddressOf Window.Button5.PerformClick))
        Assert.Equal({"Port 0:::2`1`2`", "Port 1:::7`2`3`", "Port 2:::4`3`4`"}, Window.SetupPorts.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub SettingsAreSavedOnExitAndRestoredOnTheNextStart()
        Start()
        AddPort("1", "2")
        AddPort("3", "4")
        Window.TCPIPPort.Text = "8123"
        Window.MachineName.Text = "radio-host"
        Window.MenuItem3.PerformClick()
        Assert.True(Window.IsDisposed)

        Start()
        Assert.Equal({"8123", "radio-host"}, {Window.TCPIPPort.Text, Window.MachineName.Text})
        Assert.False(Window.AutoS.Checked)
        Assert.Equal({"Port 0:::1`2`5`", "Port 1:::3`4`5`"}, Window.SetupPorts.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheVersionAndCloses()
        Start()
        Dim Box As About = Dismiss(AddressOf Window.MenuItem7.PerformClick, "About")
        Assert.Equal("Version 1.0.0.0", Box.Label2.Text)
        Assert.False(Box.Visible)
    End Sub

    <Fact>
    Public Sub EnableInterfaceRequestsRawFramesAndMonitoringAndOpensThePorts()
        SerialPair(1)
        Start()
        AddPort("1", "0")
        Enable()
        Assert.True(Window.Comm.PortOpen)
        Assert.False(Window.AxMSComm1.PortOpen Or Window.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub EnableInterfaceSaysSoWhenAgwpeCannotBeReached()
        Start()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Window.TCPIPPort.Text = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Assert.Contains("could not be reached", MessageOf(AddressOf Window.Button1.PerformClick))
        Assert.True(Window.Button1.Enabled)
        Assert.False(WaitFor(Function() Not Window.Visible, 0.5))
    End Sub

    <Fact>
    Public Sub SerialFrameGoesToAgwpeAsRawFrame()
        Dim FarEnd = SerialPair(1)
        Start()
        AddPort("1", "0")
        Dim Client = Enable()
        FarEnd.Write({&HC0, 0, &H41, &H42, &HC0}, 0, 5)
        FarEnd.Flush()
        Dim Frame = Receive(Client, 39)
        Assert.Equal(New Byte() {0, &H4B, 3}, {Frame(0), Frame(4), Frame(28)})
        Assert.Equal(New Byte() {0, &H41, &H42}, Frame.Skip(36))
        ' DB DD is one DB, even before DC; the length of a long frame goes low byte first.
        Dim Data = Enumerable.Repeat(CByte(&H4C), 298)
        FarEnd.Write(New Byte() {&HC0, 0, &HDB, &HDD, &HDC}.Concat(Data).Concat({&HC0}).ToArray(), 0, 304)
        FarEnd.Flush()
        Frame = Receive(Client, 337)
        Assert.Equal(New Byte() {45, 1}, {Frame(28), Frame(29)})
        Assert.Equal(New Byte() {0, &HDB, &HDC}.Concat(Data), Frame.Skip(36))
    End Sub

    <Fact>
    Public Sub AgwpeRawFrameGoesToTheSerialPortKissEncoded()
        Dim FarEnd = SerialPair(1)
        Start()
        AddPort("1", "0")
        Dim Client = Enable()
        Client.Send(RawFrame(0, {0, &H41, &HC0, &HDB}))
        ' No message meanwhile: no frame is written to a port that isn't open.
        Assert.Null(MessageOf(Sub() Assert.Equal(New Byte() {&HC0, 0, &H41, &HDB, &HDC, &HDB, &HDD, &HC0}, ReadFrame(FarEnd))))
        ' A frame that TCP splits inside its header and inside its data.
        Dim Split = RawFrame(0, {0, &H41, &H42})
        Client.Send(Split.Take(20).ToArray())
        Threading.Tasks.Task.Run(
            Sub()
                Threading.Thread.Sleep(200)
                Client.Send(Split.Skip(20).Take(18).ToArray())
                Threading.Thread.Sleep(200)
                Client.Send(Split.Skip(38).ToArray())
            End Sub)
        Assert.Equal(New Byte() {&HC0, 0, &H41, &H42, &HC0}, ReadFrame(FarEnd))
        ' A frame of more than 255 bytes.
        Dim Data = Enumerable.Repeat(CByte(&H4C), 300).ToArray()
        Client.Send(RawFrame(0, Data))
        Assert.Equal(New Byte() {&HC0, 0}.Concat(Data.Skip(1)).Concat({&HC0}), ReadFrame(FarEnd))
    End Sub

    <Fact>
    Public Sub EachSerialPortBridgesItsOwnRadioPortBothWays()
        Dim FarEnds = Enumerable.Range(1, 4).Select(AddressOf SerialPair).ToArray()
        Start()
        For N = 1 To 4
            AddPort(N, N + 4)
        Next
        Dim Client = Enable()
        For N As Byte = 1 To 4
            ' An escaped C0 is one byte of data.
            FarEnds(N - 1).Write({&HC0, 0, N, &HDB, &HDC, &H42, &HC0}, 0, 7)
            FarEnds(N - 1).Flush()
            Dim Frame = Receive(Client, 40)
            Assert.Equal(New Byte() {N + 4, &H4B, 4}, {Frame(0), Frame(4), Frame(28)})
            Assert.Equal(New Byte() {N + 4, N, &HC0, &H42}, Frame.Skip(36))
        Next
        Assert.False(WaitFor(Function() Client.Available > 0, 0.2))
        For N As Byte = 1 To 4
            Client.Send(RawFrame(N + 4, {0, N}))
        Next
        For N As Byte = 1 To 4
            Assert.Equal(New Byte() {&HC0, 0, N, &HC0}, ReadFrame(FarEnds(N - 1)))
        Next
        ' Frames that arrive on all four ports at once, each opened with a doubled C0, stay apart.
        For N As Byte = 1 To 4
            FarEnds(N - 1).Write({&HC0, &HC0, 0, N, &HC0}, 0, 5)
            FarEnds(N - 1).Flush()
        Next
        Dim Frames = Receive(Client, 4 * 38)
        Assert.Equal({"5 2 5 1", "6 2 6 2", "7 2 7 3", "8 2 8 4"}, Enumerable.Range(0, 4).Select(Function(K) String.Join(" ", Frames(K * 38), Frames(K * 38 + 28), Frames(K * 38 + 36), Frames(K * 38 + 37))).OrderBy(Function(Text) Text))
    End Sub

    <Fact>
    Public Sub ClosesWhenAgwpeGoesAway()
        Start()
        Dim Client = Enable()
        Client.Close()
        Assert.Contains("no longer connected", MessageOf(Sub() WaitFor(Function() Window.IsDisposed)))
        Assert.True(Window.IsDisposed)
    End Sub

    <Fact>
    Public Sub MinimizeToTrayAndRestoreFromTheTrayIcon()
        Start()
        Window.Button2.PerformClick()
        Assert.Equal({False, False, True}, {Window.Visible, Window.MenuItem4.Enabled, Window.MenuItem5.Enabled})
        ClickTrayIcon()
        Assert.Equal({True, True, False}, {Window.Visible, Window.MenuItem4.Enabled, Window.MenuItem5.Enabled})
        Window.MenuItem4.PerformClick()
        Assert.False(Window.Visible)
        Window.MenuItem5.PerformClick()
        Assert.True(Window.Visible)
        ' Removing a handler that was never added does nothing.
        Dim Provider = GetType(SysTrayCtl.__cSysTray_Event).Assembly.GetType("SysTrayCtl.__cSysTray_EventProvider")
        Dim Events As SysTrayCtl.__cSysTray_Event = Activator.CreateInstance(Provider, New Object() {Nothing})
        RemoveHandler Events.MouseUp, Sub(ByRef Button As Short, ByRef Id As Integer) Window.Hide()
    End Sub

    <Fact>
    Public Sub AutoStartEnablesTheInterfaceAndHidesToTheTray()
        SerialPair(1)
        Start()
        AddPort("1", "0")
        Dim Listener = Agwpe()
        Window.AutoS.Checked = True
        Window.Close()

        Start()
        Dim Client = Listener.AcceptSocket()
        Assert.Equal(72, Receive(Client, 72).Length)
        Assert.True(WaitFor(Function() Not Window.Visible))
        Assert.True(Window.Comm.PortOpen And Window.MenuItem5.Enabled)
        ClickTrayIcon()
        Assert.True(Window.Visible)

        Window.MenuItem3.PerformClick()
        Assert.False(Window.Comm.PortOpen)
        Assert.True(WaitFor(Function() Client.Poll(0, SelectMode.SelectRead) And Client.Available = 0))
    End Sub

    Private Sub Start()
        Window = New AGWPESL
        Window.Show()
    End Sub

    ' Pumps the program's messages and timers until Done holds; False when Seconds pass first.
    Private Shared Function WaitFor(ByVal Done As Func(Of Boolean), Optional ByVal Seconds As Double = 5) As Boolean
        Dim Deadline = DateTime.Now.AddSeconds(Seconds)
        Do Until Done()
            If DateTime.Now > Deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop
        Return True
    End Function

    ' Runs Action and closes the first form named FormName that opens meanwhile, and returns it.
    Private Shared Function Dismiss(ByVal Action As Action, ByVal FormName As String) As Form
        Dim Found As Form = Nothing
        Dim Closer As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler Closer.Tick,
            Sub()
                Found = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(Open) Open.GetType().Name = FormName)
                If Found IsNot Nothing Then
                    Closer.Enabled = False
                    Found.Close()
                End If
            End Sub
        Action()
        Closer.Dispose()
        Return Found
    End Function

    ' The text of the message box that Action shows, or Nothing.
    Private Shared Function MessageOf(ByVal Action As Action) As String
        Dim Box = Dismiss(Action, "MessageBoxForm")
        If Box Is Nothing Then Return Nothing
        Return Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box)
    End Function

    Private Function AddPort(ByVal Com As String, ByVal Radio As String) As String
        Window.CommPortTU.Text = Com
        Window.AGWPETU.Text = Radio
        Return MessageOf(AddressOf Window.Button4.PerformClick)
    End Function

    Private Sub ClickPort(ByVal Index As Integer)
        Window.SetupPorts.SelectedIndex = Index
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Window.SetupPorts, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    ' What the tray control does when its icon is clicked.
    Private Sub ClickTrayIcon()
        Dim Sink As New AxSysTrayCtl.AxcSysTrayEventMulticaster(Window.SysTray)
        Sink.MouseUp(1, 0)
    End Sub

    ' Makes COMn for the program, and returns its far end TNCn.
    Private Function SerialPair(ByVal N As Integer) As FileStream
        Socats.Add(Process.Start("socat", "pty,raw,echo=0,link=COM" & N & " pty,raw,echo=0,link=TNC" & N))
        Assert.True(WaitFor(Function() File.Exists("COM" & N) And File.Exists("TNC" & N)))
        Return New FileStream("TNC" & N, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
    End Function

    ' Reads one KISS frame, C0 to C0, from a far end while the program runs.
    ' It reads through a stream of its own: Mono's FileStream writes what it has read back out with
    ' its next write.
    Private Shared Function ReadFrame(ByVal FarEnd As FileStream) As Byte()
        Dim Frame As New List(Of Byte)
        Using Stream As New FileStream(FarEnd.Name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
            Dim Reader = Threading.Tasks.Task.Run(
                Sub()
                    Do
                        Frame.Add(Stream.ReadByte())
                    Loop Until Frame.Count > 1 And Frame.Last() = &HC0
                End Sub)
            Assert.True(WaitFor(Function() Reader.IsCompleted))
        End Using
        Return Frame.ToArray()
    End Function

    ' Plays AGWPE on this machine, at the program's TCP port.
    Private Function Agwpe() As TcpListener
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Window.TCPIPPort.Text = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Return Listener
    End Function

    ' Enables the interface against a new AGWPE and returns the program's connection, after its
    ' raw-frame ('k') and monitoring ('m') requests.
    Private Function Enable() As Socket
        Dim Listener = Agwpe()
        Window.Button1.PerformClick()
        Dim Client = Listener.AcceptSocket()
        Dim Requests = Receive(Client, 72)
        Assert.Equal(New Byte() {&H6B, &H6D}, {Requests(4), Requests(40)})
        Return Client
    End Function

    Private Shared Function Receive(ByVal Client As Socket, ByVal Count As Integer) As Byte()
        Assert.True(WaitFor(Function() Client.Available >= Count))
        Dim Data(Count - 1) As Byte
        Client.Receive(Data)
        Return Data
    End Function

    ' An AGWPE 'K' frame for a radio port: the header, then the data.
    Private Shared Function RawFrame(ByVal RadioPort As Byte, ByVal Data As Byte()) As Byte()
        Dim Header(35) As Byte
        Header(0) = RadioPort
        Header(4) = &H4B
        BitConverter.GetBytes(Data.Length).CopyTo(Header, 28)
        Return Header.Concat(Data).ToArray()
    End Function
End Class
