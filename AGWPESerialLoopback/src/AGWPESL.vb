' Links up to four serial ports to an AGWPE engine over one TCP socket, passing KISS frames
' between them. Button1_Click (also run from Form1_Load when AutoS is checked) connects through
' DoSocketGet, sends two control headers, opens the serial controls listed in SetupPorts and
' starts Timer1 and Timer2. On each Timer1 tick ListenForData reads one AGWPE frame; frames with
' control code &H4B are KISS-encoded and written to every serial control whose DesiredPort entry
' matches the header's port byte. On each Timer2 tick one character is read from each open serial
' control, collected between C0 bytes, unescaped and sent to AGWPE as a header from SendRawData
' followed by the data. The port list holds strings shaped "Port n:::comm`radio`rate`", which
' SaveSettings writes to isolated storage, ReadSettings reads back and SetPortsVals splits into
' the edit boxes. A socket failure in ListenForData closes the form, and AGWPESL_Closing then
' saves settings and closes the ports and socket.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.IO.IsolatedStorage

Public Class AGWPESL
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Send buffer for the 36-byte AGWPE header, shared by SendRawData, EnableAX25 and
    ''' EnableMonitoring; each of them rewrites all 36 bytes before sending, so nothing carries over
    ''' from an earlier call.
    ''' </summary>
    Dim ByteReg(35) As Byte
    ''' <summary>
    ''' The one TCP connection to AGWPE: DoSocketGet connects it, ListenForData reads from it,
    ''' Timer2_Tick sends on it and AGWPESL_Closing closes it.
    ''' </summary>
    Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
    ''' <summary>
    ''' Holds one received header; ListenForData takes the radio port from byte 0, the control code
    ''' from byte 4 and the data length from bytes 28 to 31.
    ''' </summary>
    Dim RecvBytes(35) As Byte
    ''' <summary>
    ''' Scratch text shared by DoSocketGet (its status result) and ListenForData (its report); each
    ''' call resets it before building.
    ''' </summary>
    Dim strRetPage As String = Nothing
    Dim LengthOfData As Integer
    Dim DataString As String
    Dim ASCII As System.Text.Encoding = System.Text.Encoding.ASCII
    Dim TicksWithData As Integer
    ''' <summary>
    ''' 1 while a KISS frame on Comm has been opened by a C0 and not yet closed, 0 otherwise;
    ''' FrameOpen21 to FrameOpen23 do the same for AxMSComm1 to AxMSComm3.
    ''' </summary>
    Dim FrameOpen As Integer
    Dim FrameOpen21 As Integer
    Dim FrameOpen22 As Integer
    Dim FrameOpen23 As Integer
    ''' <summary>
    ''' The frame being read on each serial control: InputStr for Comm, InputStr1 to InputStr3 for
    ''' AxMSComm1 to AxMSComm3.
    ''' </summary>
    Dim InputStr As String
    Dim InputStr1 As String
    Dim InputStr2 As String
    Dim InputStr3 As String
    ''' <summary>
    ''' The KISS frame ListenForData builds and writes to the matching serial controls; it is
    ''' rebuilt from scratch for each &amp;H4B frame.
    ''' </summary>
    Dim ToSendStr As String

    ''' <summary>
    ''' Radio port for each serial control, indexed Comm, AxMSComm1, AxMSComm2, AxMSComm3;
    ''' Button1_Click fills indexes 0 to 3, and Timer2_Tick writes the entry into the header and
    ''' first data byte of each frame it forwards.
    ''' </summary>
    Dim DesiredPort(4) As Integer
    ''' <summary>
    ''' Last character read from Comm, kept across Timer2 ticks; after a frame closes it holds C0,
    ''' so a C0 right after it opens a new frame instead of closing an empty one.
    ''' </summary>
    Dim PreviousChar As Byte
    ''' <summary>
    ''' Number for the next "Port n" label; ReadSettings resets it to the count of loaded entries
    ''' and Button4_Click increments it.
    ''' </summary>
    Dim NextPortNumber
    Dim I
    ''' <summary>
    ''' Shown by Form1_Load and closed on Timer4's first tick.
    ''' </summary>
    Dim frmSplash As Splash = New Splash
    Dim ControlCode As Integer
    Dim Bytes As Integer

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Load and Button1 handlers are attached here rather than with Handles, so Button1_Click runs
    ''' on a click and can also be called directly from Form1_Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler MyBase.Load, AddressOf Form1_Load
        AddHandler Button1.Click, AddressOf Button1_Click
    End Sub

    <STAThread()> Public Shared Sub Main()
        Application.Run(New AGWPESL)
    End Sub

#End Region

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmSplash.Show()
        Timer4.Enabled = True
        PORTRATE.Items.AddRange(New Object() {"110", "300", "600", "1200", "2400", "9600", "14400", "19200", "28800", "38400", "56000", "128000", "256000"})
        ' 9600, the MSComm default.
        PORTRATE.SelectedIndex = 5
        ' Timer1 stays off until the interface is enabled: polling a socket that never connected
        ' would take ListenForData's error path and close the program.
        Timer1.Enabled = False
        ' Must run before the AutoS check: it loads AutoS itself and fills SetupPorts, from which
        ' Button1_Click opens the serial ports.
        ReadSettings()
        If AutoS.Checked Then
            Button1_Click(Button1, EventArgs.Empty)
            ' Timer3 hides the form on its first tick, so an auto-started program is reached again
            ' only through the tray icon or MenuItem5.
            Timer3.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the socket is connected first because EnableAX25 and EnableMonitoring send on
    ''' it, the serial ports open next, and Timer1 and Timer2 start only once every DesiredPort
    ''' entry is set.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DoSocketGet(MachineName.Text) <> "Connected!" Then
            MsgBox("AGWPE could not be reached at " & MachineName.Text & ":" & TCPIPPort.Text & ". Please check that AGWPE is running.")
            Exit Sub
        End If
        EnableAX25()
        EnableMonitoring()
        ' SerialPorts and DesiredPort share indexes, so list entry Idx drives control Idx; only
        ' the first four entries are opened.
        Dim SerialPorts() As AxMSCommLib.AxMSComm = {Comm, AxMSComm1, AxMSComm2, AxMSComm3}
        Dim Idx
        For Idx = 0 To 3
            ' A radio port that no frame carries keeps ListenForData from writing to a closed port.
            DesiredPort(Idx) = -1
            If Idx < SetupPorts.Items.Count Then
                ' SetPortsVals puts the selected entry's fields into the COM port, radio port and
                ' baud rate boxes.
                SetupPorts.SelectedIndex = Idx
                SetPortsVals()
                SerialPorts(Idx).CommPort = CommPortTU.Text
                ' Example: PORTRATE index 5 gives the settings "9600,N,8,1".
                SerialPorts(Idx).Settings = PORTRATE.SelectedItem & ",N,8,1"
                ' Timer2 reads one character a tick and looks at it alone.
                SerialPorts(Idx).InputLen = 1
                SerialPorts(Idx).PortOpen = True
                ' AGWPETU.Text is converted to Integer on assignment, so the radio port box must
                ' hold a number.
                DesiredPort(Idx) = AGWPETU.Text
            End If
        Next
        Timer1.Enabled = True
        Timer2.Enabled = True
        ' A second raw-frame request would turn raw frames off again.
        Button1.Enabled = False
    End Sub

    ''' <summary>
    ''' Writes one line: CommPortTU, rate index, AGWPETU, TCP port, AutoS, machine name, then every
    ''' list entry as ":::" plus its fields ending in a backtick; selecting each entry in turn
    ''' leaves the last one selected.
    ''' </summary>
    Function SaveSettings()
        On Error Resume Next
        Dim Idx
        Dim PortList
        Dim FieldsStart
        PortList = ""
        For Idx = 0 To SetupPorts.Items.Count - 1
            SetupPorts.SelectedIndex = Idx
            Dim PortItem
            PortItem = SetupPorts.SelectedItem
            ' FieldsStart points just past ":::", and Mid stops before the trailing backtick,
            ' which the next line adds back. Example: "Port 0:::1`0`5`" has ":::" at 7, so
            ' FieldsStart is 10, the 5 characters "1`0`5" are taken and ":::1`0`5`" is stored. The
            ' "Port n" label is dropped, so ReadSettings renumbers on load.
            FieldsStart = InStr(1, PortItem, ":::", CompareMethod.Text) + 3
            PortList = PortList & ":::" & Mid(PortItem, FieldsStart, Len(PortItem) - FieldsStart) & "`"
        Next
        Dim ifs As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or _
        IsolatedStorageScope.Domain Or IsolatedStorageScope.Assembly, Nothing, Nothing)

        ' FileMode.CreateNew fails if the file already exists, so the old file is deleted first;
        ' on a first save the failed delete is passed over by On Error Resume Next.
        ifs.DeleteFile("AGWPELIsettings.ini")

        Dim isfs As IsolatedStorageFileStream = New IsolatedStorageFileStream("AGWPELIsettings.ini", _
        FileMode.CreateNew, ifs)

        Dim Writer As StreamWriter = New StreamWriter(isfs)

        ' ReadSettings splits this line on commas, so none of these text fields may contain one.
        Writer.WriteLine(CommPortTU.Text & "," & PORTRATE.SelectedIndex & "," & AGWPETU.Text & "," & TCPIPPort.Text & "," & AutoS.Checked & "," & MachineName.Text & "," & PortList)
        Writer.Close()
    End Function


    ''' <summary>
    ''' Appends entries to SetupPorts without clearing it, so a caller that reloads clears the list
    ''' first, as Button5_Click does. Under On Error Resume Next a step that throws is skipped and
    ''' the next one runs.
    ''' </summary>
    Function ReadSettings()
        On Error Resume Next

        Dim ifs As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or _
        IsolatedStorageScope.Domain Or IsolatedStorageScope.Assembly, Nothing, Nothing)

        Dim isfs As IsolatedStorageFileStream = New IsolatedStorageFileStream("AGWPELIsettings.ini", _
        FileMode.Open, ifs)

        Dim E
        Dim J
        Dim F
        Dim CommPort
        Dim RadioPort
        Dim RateIndex


        Dim Reader As StreamReader = New StreamReader(isfs)
        Dim SettingsLine = Reader.ReadLine
        Reader.Close()


        ' Each InStr result minus 1 is kept, so F and J sit one before a comma and each field
        ' starts at +2. The first three fields are stepped over; only fields 4 to 6 are loaded.
        J = 1
        F = InStr(SettingsLine, ",", CompareMethod.Text)
        J = InStr(F + 1, SettingsLine, ",", CompareMethod.Text) - 1
        F = InStr(J + 2, SettingsLine, ",", CompareMethod.Text) - 1
        J = InStr(F + 2, SettingsLine, ",", CompareMethod.Text) - 1
        ' Example: "1,5,0,8000,True,localhost,:::1`0`5`" has commas at 2, 4, 6, 11, 16 and 26, so
        ' F is 5 and J is 10 here and Mid(7, 4) gives "8000"; the next two steps give "True" and
        ' "localhost".
        TCPIPPort.Text = Mid(SettingsLine, F + 2, J - F - 1)
        F = InStr(J + 2, SettingsLine, ",", CompareMethod.Text) - 1
        ' The text "True" or "False" is converted to Boolean on assignment.
        AutoS.Checked = Mid(SettingsLine, J + 2, F - J - 1)
        J = InStr(F + 2, SettingsLine, ",", CompareMethod.Text) - 1
        MachineName.Text = Mid(SettingsLine, F + 2, J - F - 1)
        E = 1
        NextPortNumber = 0
        ' Each pass finds the next ":::" after the last backtick read and takes the three
        ' backtick-ended fields after it; when none is left InStr gives 0, E becomes -1 and the
        ' function returns. In the example above the one entry becomes "Port 0:::1`0`5`", and
        ' NextPortNumber ends at the entry count.
        Do While E <> -1
            J = InStr(F + 2, SettingsLine, ":::", CompareMethod.Text) - 1
            E = J
            J = J + 2
            If E = -1 Then Return Nothing
            F = InStr(J + 2, SettingsLine, "`", CompareMethod.Text) - 1
            CommPort = Mid(SettingsLine, J + 2, F - J - 1)
            J = InStr(F + 2, SettingsLine, "`", CompareMethod.Text) - 1
            RadioPort = Mid(SettingsLine, F + 2, J - F - 1)
            F = InStr(J + 2, SettingsLine, "`", CompareMethod.Text) - 1
            RateIndex = Mid(SettingsLine, J + 2, F - J - 1)
            SetupPorts.Items.Add("Port " & NextPortNumber & ":::" & CommPort & "`" & RadioPort & "`" & RateIndex & "`")
            NextPortNumber = NextPortNumber + 1
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Handles at most one AGWPE frame per call; the 1-microsecond Poll returns at once when
    ''' nothing is waiting. Any error jumps to Err, which stops every timer and closes the form.
    ''' </summary>
    Function ListenForData() As String
        On Error GoTo Err
        ControlCode = 0
        Dim RadioPort As Integer
        Dim Got As Integer
        strRetPage = ""
        LengthOfData = 0
        If s.Poll(1, SelectMode.SelectRead) Then
            TicksWithData = TicksWithData + 1
            ' Receive can return fewer than 36 bytes, so it is called until the whole header is in.
            Bytes = s.Receive(RecvBytes)
            ' Nothing received on a readable socket: AGWPE has closed the connection.
            If Bytes = 0 Then GoTo Err
            Do While Bytes < RecvBytes.Length
                Got = s.Receive(RecvBytes, Bytes, RecvBytes.Length - Bytes, SocketFlags.None)
                If Got = 0 Then GoTo Err
                Bytes += Got
            Loop
            strRetPage = "AGWPE's response is:" & vbCrLf
            I = 0
            ' The report lists each header byte in hex, then the count received.
            For I = 0 To RecvBytes.Length - 1
                strRetPage += " " & Hex(RecvBytes(I))
            Next
            strRetPage += ":::" & Bytes & vbCrLf & vbCrLf

            ' The data length is bytes 28 to 31, low byte first.
            LengthOfData = BitConverter.ToInt32(RecvBytes, 28)
            strRetPage += ".:." & LengthOfData
            ' Byte 4 chooses the handling: &H4B data is re-framed for the serial ports, and any
            ' other code with data is decoded as ASCII into the report only.
            ControlCode = RecvBytes(4)
            RadioPort = RecvBytes(0)
            If LengthOfData <> 0 Then
                ' b has LengthOfData + 1 slots; the data fills 0 to LengthOfData - 1 and the last
                ' slot stays spare.
                Dim b(LengthOfData) As Byte
                ' Receive may return fewer than LengthOfData bytes, so it is called until all are in.
                Bytes = s.Receive(b, LengthOfData, SocketFlags.None)
                Do While Bytes < LengthOfData
                    Got = s.Receive(b, Bytes, LengthOfData - Bytes, SocketFlags.None)
                    If Got = 0 Then GoTo Err
                    Bytes += Got
                Loop
                If ControlCode = &H4B Then
                    strRetPage += "KISS HEX VALUES: " + vbCrLf
                    ' The frame is C0, a zero byte in place of data byte 0, data bytes 1 to
                    ' LengthOfData - 1 with C0 escaped as DB DC and DB as DB DD, then a closing
                    ' C0. Example: data 00 41 C0 (length 3) gives C0 00 41 DB DC C0.
                    ToSendStr = Chr(&HC0) + Chr(0)
                    b(0) = &HC0
                    b(LengthOfData) = &HC0
                    For I = 1 To b.Length - 2
                        strRetPage += " " + Hex(b(I))
                        If b(I) = &HDB Then
                            ToSendStr += Chr(&HDB) + Chr(&HDD)
                        ElseIf b(I) = &HC0 Then
                            ToSendStr += Chr(&HDB) + Chr(&HDC)
                        Else
                            ToSendStr += Chr(b(I))
                        End If

                    Next

                    ToSendStr += Chr(&HC0)

                    ' Every serial control whose DesiredPort entry equals RadioPort gets the same
                    ' frame, and more than one can match.
                    If RadioPort = DesiredPort(0) Then
                        Comm.Output = ToSendStr
                    End If
                    If RadioPort = DesiredPort(1) Then
                        AxMSComm1.Output = ToSendStr
                    End If
                    If RadioPort = DesiredPort(2) Then
                        AxMSComm2.Output = ToSendStr
                    End If
                    If RadioPort = DesiredPort(3) Then
                        AxMSComm3.Output = ToSendStr
                    End If
                Else
                    strRetPage += vbCrLf & ".:.:."
                    DataString = ASCII.GetString(b)

                    strRetPage = strRetPage & ".::." & TicksWithData & vbCrLf

                    strRetPage += DataString
                    LengthOfData = 0
                End If
            End If

            Return strRetPage
        Else
            ' TicksWithData counts consecutive ticks that had data and restarts here when a tick finds
            ' none.
            TicksWithData = 0
        End If

        Exit Function
Err:
        ' Every timer is stopped first so no tick runs while the message box is up; Me.Close then
        ' runs AGWPESL_Closing, which saves settings and closes the ports and socket.
        Timer1.Enabled = False
        Timer2.Enabled = False
        Timer3.Enabled = False
        Timer4.Enabled = False
        MsgBox("AGWPE KISS-Mode Looback Interface is no longer connected to AGWPE.  The program will now close.")
        Me.Close()
    End Function

    ''' <summary>
    ''' Sends only the 36-byte header: byte 0 the radio port, byte 4 &amp;H4B, bytes 28 to 31 the
    ''' length, the rest zero. The caller sends the data right after on the same socket, so the two
    ''' Sends must stay in that order with nothing between them.
    ''' </summary>
    Function SendRawData(ByVal Length As Integer, ByVal RadioPort As Integer) As String
        Dim BytesLength(3) As Byte

        If Length < 256 Then
            BytesLength(0) = Length
            BytesLength(1) = 0
            BytesLength(2) = 0
            BytesLength(3) = 0
        End If

        ' The length goes low byte first. Example: Length 300 gives byte 28 = 44 and byte 29 = 1.
        ' A Length of 65536 or more leaves all four length bytes zero.
        If Length > 255 And Length < 65536 Then
            BytesLength(0) = Length Mod 256
            BytesLength(1) = Length \ 256
            BytesLength(2) = 0
            BytesLength(3) = 0
        End If

        ByteReg(0) = RadioPort
        ByteReg(1) = 0
        ByteReg(2) = 0
        ByteReg(3) = 0
        ByteReg(4) = &H4B
        ByteReg(5) = 0
        ByteReg(6) = 0
        ByteReg(7) = 0
        ByteReg(8) = 0
        ByteReg(9) = 0
        ByteReg(10) = 0
        ByteReg(11) = 0
        ByteReg(12) = 0
        ByteReg(13) = 0
        ByteReg(14) = 0
        ByteReg(15) = 0
        ByteReg(16) = 0
        ByteReg(17) = 0
        ByteReg(18) = 0
        ByteReg(19) = 0
        ByteReg(20) = 0
        ByteReg(21) = 0
        ByteReg(22) = 0
        ByteReg(23) = 0
        ByteReg(24) = 0
        ByteReg(25) = 0
        ByteReg(26) = 0
        ByteReg(27) = 0
        ByteReg(28) = BytesLength(0)
        ByteReg(29) = BytesLength(1)
        ByteReg(30) = BytesLength(2)
        ByteReg(31) = BytesLength(3)
        ByteReg(32) = 0
        ByteReg(33) = 0
        ByteReg(34) = 0
        ByteReg(35) = 0
        s.Send(ByteReg, ByteReg.Length, SocketFlags.None)
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends a header with code &amp;H6B and every other byte zero, length included, so no data
    ''' follows; the result reads "Sent!  ASCII CODE: 107 In Hex: 6B".
    ''' </summary>
    Function EnableAX25() As String
        ByteReg(0) = 0
        ByteReg(1) = 0
        ByteReg(2) = 0
        ByteReg(3) = 0
        ByteReg(4) = &H6B
        ByteReg(5) = 0
        ByteReg(6) = 0
        ByteReg(7) = 0
        ByteReg(8) = 0
        ByteReg(9) = 0
        ByteReg(10) = 0
        ByteReg(11) = 0
        ByteReg(12) = 0
        ByteReg(13) = 0
        ByteReg(14) = 0
        ByteReg(15) = 0
        ByteReg(16) = 0
        ByteReg(17) = 0
        ByteReg(18) = 0
        ByteReg(19) = 0
        ByteReg(20) = 0
        ByteReg(21) = 0
        ByteReg(22) = 0
        ByteReg(23) = 0
        ByteReg(24) = 0
        ByteReg(25) = 0
        ByteReg(26) = 0
        ByteReg(27) = 0
        ByteReg(28) = 0
        ByteReg(29) = 0
        ByteReg(30) = 0
        ByteReg(31) = 0
        ByteReg(32) = 0
        ByteReg(33) = 0
        ByteReg(34) = 0
        ByteReg(35) = 0
        s.Send(ByteReg, ByteReg.Length, SocketFlags.None)
        Return "Sent!  ASCII CODE: " & ByteReg(4) & " In Hex: " & Hex(ByteReg(4))
    End Function

    ''' <summary>
    ''' Same all-zero header as EnableAX25 but with code &amp;H6D; returns Nothing.
    ''' </summary>
    Function EnableMonitoring() As String
        ByteReg(0) = 0
        ByteReg(1) = 0
        ByteReg(2) = 0
        ByteReg(3) = 0
        ByteReg(4) = &H6D
        ByteReg(5) = 0
        ByteReg(6) = 0
        ByteReg(7) = 0
        ByteReg(8) = 0
        ByteReg(9) = 0
        ByteReg(10) = 0
        ByteReg(11) = 0
        ByteReg(12) = 0
        ByteReg(13) = 0
        ByteReg(14) = 0
        ByteReg(15) = 0
        ByteReg(16) = 0
        ByteReg(17) = 0
        ByteReg(18) = 0
        ByteReg(19) = 0
        ByteReg(20) = 0
        ByteReg(21) = 0
        ByteReg(22) = 0
        ByteReg(23) = 0
        ByteReg(24) = 0
        ByteReg(25) = 0
        ByteReg(26) = 0
        ByteReg(27) = 0
        ByteReg(28) = 0
        ByteReg(29) = 0
        ByteReg(30) = 0
        ByteReg(31) = 0
        ByteReg(32) = 0
        ByteReg(33) = 0
        ByteReg(34) = 0
        ByteReg(35) = 0
        s.Send(ByteReg, ByteReg.Length, SocketFlags.None)
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns "Connected!" only when s reports connected. Under On Error Resume Next a failed
    ''' lookup or connect leaves s unconnected, and the last error number comes back as text, which
    ''' Button1_Click treats as failure. The first resolved address is used, and TCPIPPort.Text is
    ''' converted to Integer for the port.
    ''' </summary>
    Function DoSocketGet(ByVal server As String) As String
        On Error Resume Next
        ' Get the IP Address of the server connecting to
        Dim addresses As IPAddress
        addresses = System.Net.Dns.Resolve(server).AddressList(0)

        ' Create a new IPEndPoint object
        Dim endpoint As New IPEndPoint(addresses, TCPIPPort.Text)

        ' Connect to the Server
        s.Connect(endpoint)
        strRetPage = "Connected!"
        If s.Connected = False Then
            strRetPage = Err.Number
            Return strRetPage
        Else
            Return strRetPage
        End If

    End Function


    ''' <summary>
    ''' One ListenForData call per tick, so at most one AGWPE frame is handled per tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ListenForData()
    End Sub

    ''' <summary>
    ''' Four copies of the same reader, one per serial control, each with its own buffer, open flag
    ''' and previous character; the Comm copy keeps its previous character in the field PreviousChar
    ''' and the others in Static locals that persist across ticks.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Dim TypedOut As String
        Dim Idx
        Static PreviousChar21 As Byte
        Static PreviousChar22 As Byte
        Static PreviousChar23 As Byte
        ' A failed read or send on one control is skipped, and the remaining controls are still
        ' read in the same tick.
        On Error Resume Next
        If Comm.PortOpen Then
            TypedOut = ""
            TypedOut = Comm.Input
            ' Every character joins InputStr, even while no frame is open; that text is dropped
            ' when the next opening C0 replaces InputStr.
            If TypedOut <> "" Then
                InputStr &= TypedOut
                If Asc(TypedOut) = &HC0 Then
                    ' A C0 opens a frame when none is open or when the previous character was also
                    ' C0, so an empty C0 C0 frame is never forwarded; the second C0 just starts
                    ' over.
                    If FrameOpen = 0 Or PreviousChar = &HC0 Then
                        FrameOpen = 1
                        InputStr = TypedOut
                    Else
                        ' Only a C0 arriving while a frame is open closes it and forwards the
                        ' decoded bytes.
                        If FrameOpen = 1 Then
                            Timer2.Enabled = False
                            Dim B(Len(InputStr)) As Byte
                            PreviousChar = 0
                            Dim OffsetVal As Integer
                            OffsetVal = 0
                            ' Reads characters 2 through Len(InputStr), skipping the opening C0
                            ' and keeping the closing one. Each DB DC pair is folded into one C0
                            ' written over the DB slot, each DB DD pair into the DB already there,
                            ' and OffsetVal counts the folds. Other bytes are copied unchanged.
                            For Idx = 0 To Len(InputStr) - 2
                                If PreviousChar = &HDB And Asc(Mid(InputStr, Idx + 2, 1)) = &HDC Then
                                    OffsetVal += 1
                                    B(Idx - OffsetVal) = &HC0
                                    PreviousChar = 0
                                ElseIf PreviousChar = &HDB And Asc(Mid(InputStr, Idx + 2, 1)) = &HDD Then
                                    OffsetVal += 1
                                    PreviousChar = 0
                                Else
                                    B(Idx - OffsetVal) = Asc(Mid(InputStr, Idx + 2, 1))
                                    PreviousChar = B(Idx - OffsetVal)
                                End If
                            Next
                            ' The first decoded byte, the one after the opening C0, is replaced by
                            ' this control's radio port.
                            B(0) = DesiredPort(0)
                            ' The header goes first because it carries the length the engine uses
                            ' to read the data that follows. Example: C0 00 41 42 C0 gives B six
                            ' slots, count 3, so the port byte, 41 and 42 are sent. Each folded
                            ' pair shortens the data by one more byte.
                            SendRawData(B.Length - 3 - OffsetVal, DesiredPort(0))
                            s.Send(B, B.Length - 3 - OffsetVal, SocketFlags.None)
                            InputStr = ""
                            FrameOpen = 0
                            Timer2.Enabled = True
                        End If
                    End If
                End If
                ' Set after decoding, so the closing C0 becomes PreviousChar and replaces the
                ' scratch value the loop left in it.
                PreviousChar = Asc(TypedOut)
            End If
        End If
        ' Same decoder for AxMSComm1 with its own state; here Timer2 stays enabled while the frame
        ' is sent.
        If AxMSComm1.PortOpen Then
            TypedOut = ""
            TypedOut = AxMSComm1.Input
            If TypedOut <> "" Then
                InputStr1 &= TypedOut
                If Asc(TypedOut) = &HC0 Then
                    If FrameOpen21 = 0 Or PreviousChar21 = &HC0 Then
                        FrameOpen21 = 1
                        InputStr1 = TypedOut
                    Else
                        If FrameOpen21 = 1 Then
                            PreviousChar21 = 0
                            Dim B1(Len(InputStr1)) As Byte
                            Dim OffsetVal21 As Integer
                            OffsetVal21 = 0
                            For Idx = 0 To Len(InputStr1) - 2
                                If PreviousChar21 = &HDB And Asc(Mid(InputStr1, Idx + 2, 1)) = &HDC Then
                                    OffsetVal21 += 1
                                    B1(Idx - OffsetVal21) = &HC0
                                    PreviousChar21 = 0
                                ElseIf PreviousChar21 = &HDB And Asc(Mid(InputStr1, Idx + 2, 1)) = &HDD Then
                                    OffsetVal21 += 1
                                    PreviousChar21 = 0
                                Else
                                    B1(Idx - OffsetVal21) = Asc(Mid(InputStr1, Idx + 2, 1))
                                    PreviousChar21 = B1(Idx - OffsetVal21)
                                End If
                            Next
                            B1(0) = DesiredPort(1)
                            ' Each folded pair shortens the decoded data by one byte, so the
                            ' count also subtracts OffsetVal21.
                            SendRawData(B1.Length - 3 - OffsetVal21, DesiredPort(1))
                            s.Send(B1, B1.Length - 3 - OffsetVal21, SocketFlags.None)
                            InputStr1 = ""
                            FrameOpen21 = 0
                        End If
                    End If
                End If
                PreviousChar21 = Asc(TypedOut)
            End If
        End If

        ' Same decoder for AxMSComm2 using InputStr2, FrameOpen22 and PreviousChar22; frames go
        ' out under DesiredPort(2).
        If AxMSComm2.PortOpen Then
            TypedOut = ""
            TypedOut = AxMSComm2.Input
            If TypedOut <> "" Then
                InputStr2 &= TypedOut
                If Asc(TypedOut) = &HC0 Then
                    If FrameOpen22 = 0 Or PreviousChar22 = &HC0 Then
                        FrameOpen22 = 1
                        InputStr2 = TypedOut
                    Else
                        If FrameOpen22 = 1 Then
                            Dim B2(Len(InputStr2)) As Byte
                            PreviousChar22 = 0
                            Dim OffsetVal22 As Integer
                            OffsetVal22 = 0
                            For Idx = 0 To Len(InputStr2) - 2
                                If PreviousChar22 = &HDB And Asc(Mid(InputStr2, Idx + 2, 1)) = &HDC Then
                                    OffsetVal22 += 1
                                    B2(Idx - OffsetVal22) = &HC0
                                    PreviousChar22 = 0
                                ElseIf PreviousChar22 = &HDB And Asc(Mid(InputStr2, Idx + 2, 1)) = &HDD Then
                                    OffsetVal22 += 1
                                    PreviousChar22 = 0
                                Else
                                    B2(Idx - OffsetVal22) = Asc(Mid(InputStr2, Idx + 2, 1))
                                    PreviousChar22 = B2(Idx - OffsetVal22)
                                End If
                            Next
                            B2(0) = DesiredPort(2)
                            SendRawData(B2.Length - 3 - OffsetVal22, DesiredPort(2))
                            s.Send(B2, B2.Length - 3 - OffsetVal22, SocketFlags.None)
                            InputStr2 = ""
                            FrameOpen22 = 0
                        End If
                    End If
                End If
                PreviousChar22 = Asc(TypedOut)
            End If
        End If


        ' Same decoder for AxMSComm3 using InputStr3, FrameOpen23 and PreviousChar23; frames go
        ' out under DesiredPort(3).
        If AxMSComm3.PortOpen Then
            TypedOut = ""
            TypedOut = AxMSComm3.Input
            If TypedOut <> "" Then
                InputStr3 &= TypedOut
                If Asc(TypedOut) = &HC0 Then
                    If FrameOpen23 = 0 Or PreviousChar23 = &HC0 Then
                        FrameOpen23 = 1
                        InputStr3 = TypedOut
                    Else
                        If FrameOpen23 = 1 Then
                            Dim B3(Len(InputStr3)) As Byte
                            PreviousChar23 = 0
                            Dim OffsetVal23 As Integer
                            OffsetVal23 = 0
                            For Idx = 0 To Len(InputStr3) - 2
                                If PreviousChar23 = &HDB And Asc(Mid(InputStr3, Idx + 2, 1)) = &HDC Then
                                    OffsetVal23 += 1
                                    B3(Idx - OffsetVal23) = &HC0
                                    PreviousChar23 = 0
                                ElseIf PreviousChar23 = &HDB And Asc(Mid(InputStr3, Idx + 2, 1)) = &HDD Then
                                    OffsetVal23 += 1
                                    PreviousChar23 = 0
                                Else
                                    B3(Idx - OffsetVal23) = Asc(Mid(InputStr3, Idx + 2, 1))
                                    PreviousChar23 = B3(Idx - OffsetVal23)
                                End If
                            Next
                            B3(0) = DesiredPort(3)
                            SendRawData(B3.Length - 3 - OffsetVal23, DesiredPort(3))
                            s.Send(B3, B3.Length - 3 - OffsetVal23, SocketFlags.None)
                            InputStr3 = ""
                            FrameOpen23 = 0
                        End If
                    End If
                End If
                PreviousChar23 = Asc(TypedOut)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Hides the form. MenuItem4 and MenuItem5 are kept with exactly one enabled, so the menu
    ''' offers only the opposite action; MenuItem5_Click and Timer3_Tick keep the same pairing.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Me.Visible = False
        MenuItem4.Enabled = False
        MenuItem5.Enabled = True
    End Sub

    ''' <summary>
    ''' Shows the form again; the tray icon's mouse-up also arrives here.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Me.Visible = True
        Me.BringToFront()
        Me.Focus()
        MenuItem4.Enabled = True
        MenuItem5.Enabled = False
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' MenuItem4_Click ignores its sender, so any value can be passed.
        MenuItem4_Click("MouseUp", EventArgs.Empty)
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' Closing runs AGWPESL_Closing, so settings are saved on every exit through this menu.
        Me.Close()
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveSettings()
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ReadSettings()
    End Sub

    ''' <summary>
    ''' Settings are saved before the ports close; under On Error Resume Next each step still runs
    ''' if an earlier one throws.
    ''' </summary>
    Private Sub AGWPESL_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        On Error Resume Next
        SaveSettings()
        If Comm.PortOpen Then
            Comm.PortOpen = False
        End If

        If AxMSComm1.PortOpen Then
            AxMSComm1.PortOpen = False
        End If

        If AxMSComm2.PortOpen Then
            AxMSComm2.PortOpen = False
        End If

        If AxMSComm3.PortOpen Then
            AxMSComm3.PortOpen = False
        End If
        s.Close()
    End Sub

    Private Sub SetupPorts_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SetupPorts.MouseUp
        ' Clicking an entry copies its fields into the edit boxes so Button3 can rewrite it.
        SetPortsVals()
    End Sub

    ''' <summary>
    ''' Example: "Port 0:::1`0`5`" gives CommPortTU "1", AGWPETU "0" and PORTRATE index 5.
    ''' </summary>
    Function SetPortsVals()
        On Error Resume Next
        Dim PortDesc
        Dim PortComm
        Dim ReadStr
        ReadStr = SetupPorts.SelectedItem
        ' PortDesc ends on the last colon of ":::" and PortComm one before each backtick, so each
        ' Mid takes exactly the text between two separators.
        PortDesc = InStr(1, ReadStr, ":::", CompareMethod.Text) + 2
        PortComm = InStr(PortDesc + 2, ReadStr, "`", CompareMethod.Text) - 1

        CommPortTU.Text = Mid(ReadStr, PortDesc + 1, PortComm - PortDesc)
        PortDesc = InStr(PortComm + 2, ReadStr, "`", CompareMethod.Text) - 1
        AGWPETU.Text = Mid(ReadStr, PortComm + 2, PortDesc - PortComm - 1)
        PortComm = InStr(PortDesc + 2, ReadStr, "`", CompareMethod.Text) - 1
        PORTRATE.SelectedIndex = Mid(ReadStr, PortDesc + 2, PortComm - PortDesc - 1)
    End Function

    ''' <summary>
    ''' Rewrites the selected entry in place and labels it with its list index.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim PortIndex
        PortIndex = -1
        PortIndex = SetupPorts.SelectedIndex


        If (Not CommPortTU.Text = "") And (Not AGWPETU.Text = "") And (PortIndex > -1) Then
            SetupPorts.Items.RemoveAt(PortIndex)
            SetupPorts.Items.Insert(PortIndex, "Port " & PortIndex & ":::" & CommPortTU.Text & "`" & AGWPETU.Text & "`" & PORTRATE.SelectedIndex & "`")
        Else
            MsgBox("Please fill in all required fields and select a port to update before updating")
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Caps the list at four entries, matching the four serial controls Button1_Click can open.
        If SetupPorts.Items.Count < 4 Then
            If (Not CommPortTU.Text = "") And Not (AGWPETU.Text = "") Then
                SetupPorts.Items.Add("Port " & NextPortNumber & ":::" & CommPortTU.Text & "`" & AGWPETU.Text & "`" & PORTRATE.SelectedIndex & "`")
            Else
                MsgBox("Please fill in all required fields before adding a port to the interface")
            End If
        Else
            MsgBox("Sorry, a Maximum of Four Ports is imposed on this Version")
        End If
        ' NextPortNumber advances even when the add is refused, so labels can skip numbers.
        NextPortNumber = NextPortNumber + 1

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If SetupPorts.SelectedIndex = -1 Then
            MsgBox("Please select a port before deleting")
        Else
            ' After removal, saving, clearing and reloading renumbers the remaining entries from
            ' "Port 0" and resets NextPortNumber to their count; the file is rewritten at once.
            SetupPorts.Items.RemoveAt(SetupPorts.SelectedIndex)
            SetupPorts.Visible = False
            SaveSettings()
            SetupPorts.Items.Clear()
            ReadSettings()
            SetupPorts.Visible = True
        End If

    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        MenuItem4_Click("MouseUp", EventArgs.Empty)
    End Sub

    Private Sub MenuItem7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        Dim AboutBox As New About()
        AboutBox.ShowDialog()
    End Sub

    Private Sub SysTray_MouseUpEvent(ByVal sender As Object, ByVal e As AxSysTrayCtl.__cSysTray_MouseUpEvent) Handles SysTray.MouseUpEvent
        MenuItem5_Click("MouseUp", EventArgs.Empty)
    End Sub

    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        ' Runs once: it disables itself, then hides the form and sets the menu items as
        ' MenuItem4_Click does.
        Timer3.Enabled = False
        MenuItem4.Enabled = False
        MenuItem5.Enabled = True
        Me.Visible = False
    End Sub

    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        ' Runs once, closing the splash shown by Form1_Load.
        Timer4.Enabled = False
        frmSplash.Close()
    End Sub
End Class
