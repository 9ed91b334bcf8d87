' Stand-in for the MSComm ActiveX control and its wrapper AxMSCommLib.AxMSComm, which can't be had
' here (no COM under Mono). Port n is the file or link "COMn" in the working directory (a socat pty,
' or a link to a real tty), read and written as a stream, since Mono's SerialPort.Open fails on a
' pty; the line settings stay the device's own. Text is as in MSComm's text mode: each byte read
' becomes Chr of it, and each character written goes out as the byte Asc gives.
Public Class AxMSComm
    Inherits System.Windows.Forms.Control
    Implements System.ComponentModel.ISupportInitialize

    ' Written to by Output; a second stream of the same device feeds the reader.
    Private Device As System.IO.FileStream
    Private DeviceIn As System.IO.FileStream
    Private ReadOnly Received As New System.Text.StringBuilder

    Public Property OcxState As System.Windows.Forms.AxHost.State
    Public Property CommPort As Short
    Public Property Settings As String
    Public Property InputLen As Short

    Public Sub New()
        Visible = False
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub

    Public Property PortOpen As Boolean
        Get
            Return Device IsNot Nothing
        End Get
        Set(ByVal Value As Boolean)
            If Value And Device Is Nothing Then
                DeviceIn = New System.IO.FileStream("COM" & CommPort, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite, 1)
                Device = New System.IO.FileStream("COM" & CommPort, System.IO.FileMode.Open, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite, 1)
                Dim Reader As New System.Threading.Thread(AddressOf ReadDevice)
                Reader.IsBackground = True
                Reader.Start(DeviceIn)
            ElseIf Not Value And Device IsNot Nothing Then
                DeviceIn.Close()
                Device.Close()
                Device = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property Input As String
        Get
            SyncLock Received
                Dim Count As Integer = Received.Length
                If InputLen > 0 And Count > InputLen Then Count = InputLen
                Input = Received.ToString(0, Count)
                Received.Remove(0, Count)
            End SyncLock
        End Get
    End Property

    Public WriteOnly Property Output As String
        Set(ByVal Value As String)
            Dim Bytes(Len(Value) - 1) As Byte
            For Idx As Integer = 0 To Len(Value) - 1
                Bytes(Idx) = Asc(Value.Chars(Idx))
            Next
            Device.Write(Bytes, 0, Bytes.Length)
            Device.Flush()
        End Set
    End Property

    ' Runs until the device is closed or reaches its end.
    Private Sub ReadDevice(ByVal Stream As Object)
        Dim Buffer(1023) As Byte
        Dim Count As Integer
        Try
            Do
                Count = Stream.Read(Buffer, 0, Buffer.Length)
                SyncLock Received
                    For Idx As Integer = 0 To Count - 1
                        Received.Append(Chr(Buffer(Idx)))
                    Next
                End SyncLock
            Loop While Count > 0
        Catch ex As System.Exception
        End Try
    End Sub
End Class
