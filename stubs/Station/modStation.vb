' Stands in for: the docking station hardware — the USB-serial link of the master cradle (one end
' of a pty pair made by socat), the station's network port 127.0.0.2:49152 (a loopback address not
' the PC's own; $BRAVANIA_IP gives another), and the FTDI driver's registry entry. The station
' itself (cradles and detectors) is in StationState.vb / Detector.vb.
'   mono Station.exe <pty path> 6000|5 [slots]   run the station (BRAVANIA-6000 or BRAVANIA-5)
'   mono Station.exe --register <port path>      write the FTDIBUS registry entry naming the port
'   mono Station.exe --unregister                remove it again
' While running, lines written to "<pty path>.ctl" are control input:
'   dock <slot> | undock <slot> | set <cmd> <payload> (a station setting) | status
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32

Module modStation
    Public Const STX As Char = ChrW(2)
    Public Const ETX As Char = ChrW(3)
    Public Const EOT As Char = ChrW(4)
    Public Const ACK As Char = ChrW(6)
    Public Const NAK As Char = ChrW(&H15)
    Public Const SUBC As Char = ChrW(&H1A)

    Public Const FTDI_KEY As String = "SYSTEM\CurrentControlSet\Enum\FTDIBUS"
    Public Const FTDI_ID As String = "VID_0403+PID_6001+BRAV0001A"
    Public Const NET_PORT As Integer = 49152

    Public g_Station As StationState
    Public g_Lock As New Object
    Public g_Verbose As Boolean = (Environment.GetEnvironmentVariable("STATION_VERBOSE") = "1")
    ' Latin-1: one byte per character both ways, so binary blocks pass unchanged.
    Public ReadOnly g_Enc As Encoding = Encoding.GetEncoding(28591)

    Function Main(ByVal args() As String) As Integer
        Try
            If args.Length >= 1 AndAlso args(0) = "--register" Then Return Register(args(1))
            If args.Length >= 1 AndAlso args(0) = "--unregister" Then Return Unregister()
            If args.Length < 2 Then
                Console.Error.WriteLine("usage: Station.exe <pty path> 6000|5 [slots] | --register <port> | --unregister")
                Return 2
            End If
            Dim slots As Integer = 3
            If args.Length >= 3 Then slots = CInt(args(2))
            g_Station = New StationState(args(1) <> "5", slots)
            Dim ctl As New Thread(AddressOf ControlLoop)
            ctl.IsBackground = True
            ctl.Start(args(0) & ".ctl")
            Dim net As New Thread(AddressOf NetLoop)
            net.IsBackground = True
            net.Start()
            Log("station " & g_Station.ModelName & " with " & slots & " cradles on " & args(0))
            Try
                SerialLoop(args(0))
            Catch ex As IO.IOException
                ' the pty pair is gone (socat ended)
            End Try
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            Return 1
        End Try
    End Function

    Public Sub Log(ByVal s As String)
        Console.WriteLine(Format(Now, "HH:mm:ss.fff") & " " & s)
    End Sub

    Public Function Visible(ByVal s As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In s
            Select Case AscW(c)
                Case 2 : sb.Append("<STX>")
                Case 3 : sb.Append("<ETX>")
                Case 4 : sb.Append("<EOT>")
                Case 6 : sb.Append("<ACK>")
                Case &H15 : sb.Append("<NAK>")
                Case &H1A : sb.Append("<SUB>")
                Case Is < 32, Is > 126 : sb.Append("."c)
                Case Else : sb.Append(c)
            End Select
        Next
        If sb.Length > 200 Then Return sb.ToString(0, 200) & "..."
        Return sb.ToString()
    End Function

#Region "Framing"
    ''' <summary>Two's complement of the sum of the characters, as 2 upper-case hex digits.</summary>
    Public Function CheckSum(ByVal s As String) As String
        Dim total As Integer = 0
        For Each c As Char In s
            total += AscW(c)
        Next
        Return Hex((-total) And &HFF).PadLeft(2, "0"c)
    End Function

    ''' <summary>STX body ETX checksum EOT.</summary>
    Public Function Frame(ByVal body As String) As String
        Dim s As String = STX & body & ETX
        Return s & CheckSum(s) & EOT
    End Function

    ''' <summary>True when the checksum before EOT matches the sum up to the last ETX.</summary>
    Public Function FrameSumOK(ByVal f As String) As Boolean
        Dim e As Integer = f.LastIndexOf(ETX)
        If e < 0 OrElse f.Length < e + 3 Then Return False
        Return CheckSum(f.Substring(0, e + 1)) = f.Substring(e + 1, 2)
    End Function
#End Region

#Region "Serial side"
    Private Sub SerialLoop(ByVal path As String)
        Using fs As New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
            Dim buf(8191) As Byte
            Dim frm As New List(Of Byte)
            Dim inFrame As Boolean = False
            Do
                Dim n As Integer = fs.Read(buf, 0, buf.Length)
                ' The pty pair is gone (socat ended): so is the station.
                If n <= 0 Then Exit Do
                For i As Integer = 0 To n - 1
                    Dim b As Byte = buf(i)
                    If Not inFrame Then
                        If b = 2 Then inFrame = True : frm.Clear() : frm.Add(b)
                        Continue For
                    End If
                    ' A new STX restarts the frame, except inside the 256 raw bytes of Y1,W.
                    If b = 2 AndAlso Not IsBinaryWrite(frm) Then frm.Clear()
                    frm.Add(b)
                    If b = 4 AndAlso FrameComplete(frm) Then
                        inFrame = False
                        Dim req As String = g_Enc.GetString(frm.ToArray())
                        Dim rep As Byte() = Nothing
                        SyncLock g_Lock
                            rep = g_Station.HandleSerial(req)
                        End SyncLock
                        If rep IsNot Nothing Then
                            fs.Write(rep, 0, rep.Length)
                            fs.Flush()
                        End If
                        If g_Verbose Then Log("> " & Visible(req) & vbCrLf & "             < " & If(rep Is Nothing, "(none)", Visible(g_Enc.GetString(rep))))
                    End If
                Next
            Loop
        End Using
    End Sub

    ''' <summary>Y1,W carries 256 raw bytes: the frame is 270 bytes long whatever they hold.</summary>
    Private Function IsBinaryWrite(ByVal frm As List(Of Byte)) As Boolean
        If frm.Count < 10 Then Return False
        Return frm(5) = AscW("Y"c) AndAlso frm(6) = AscW("1"c) AndAlso frm(8) = AscW("W"c)
    End Function

    Private Function FrameComplete(ByVal frm As List(Of Byte)) As Boolean
        If IsBinaryWrite(frm) Then Return frm.Count >= 270
        Return frm.Contains(3)
    End Function
#End Region

#Region "Network side"
    Private Sub NetLoop()
        Try
            Dim lsn As New TcpListener(IPAddress.Parse(If(Environment.GetEnvironmentVariable("BRAVANIA_IP"), "127.0.0.2")), NET_PORT)
            lsn.Start()
            Do
                Dim cl As TcpClient = lsn.AcceptTcpClient()
                Dim t As New Thread(AddressOf NetClient)
                t.IsBackground = True
                t.Start(cl)
            Loop
        Catch ex As Exception
            Log("network: " & ex.Message)
        End Try
    End Sub

    Private Sub NetClient(ByVal o As Object)
        Dim cl As TcpClient = CType(o, TcpClient)
        Try
            Using ns As NetworkStream = cl.GetStream()
                Dim buf(4095) As Byte
                Dim sb As New StringBuilder
                Do
                    Dim n As Integer = ns.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    sb.Append(g_Enc.GetString(buf, 0, n))
                    Dim p As Integer = sb.ToString().IndexOf(EOT)
                    While p >= 0
                        Dim req As String = sb.ToString(0, p + 1)
                        sb.Remove(0, p + 1)
                        Dim rep As String
                        SyncLock g_Lock
                            rep = g_Station.HandleNetwork(req)
                        End SyncLock
                        If g_Verbose Then Log("net> " & Visible(req) & " < " & Visible(rep))
                        Dim rb As Byte() = Encoding.UTF8.GetBytes(rep)
                        ns.Write(rb, 0, rb.Length)
                        p = sb.ToString().IndexOf(EOT)
                    End While
                Loop
            End Using
        Catch ex As Exception
        Finally
            cl.Close()
        End Try
    End Sub
#End Region

#Region "Control input"
    Private Sub ControlLoop(ByVal o As Object)
        Dim path As String = CStr(o)
        Do
            Try
                If File.Exists(path) Then
                    Dim lines() As String = File.ReadAllLines(path)
                    File.Delete(path)
                    For Each l As String In lines
                        If l.Trim() = "" Then Continue For
                        Dim r As String
                        SyncLock g_Lock
                            r = g_Station.Control(l.Trim())
                        End SyncLock
                        Log("control: " & l.Trim() & " -> " & r)
                    Next
                End If
            Catch ex As Exception
                Log("control: " & ex.Message)
            End Try
            Thread.Sleep(300)
        Loop
    End Sub
#End Region

#Region "Registry entry of the FTDI driver"
    Private Function Register(ByVal port As String) As Integer
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(FTDI_KEY & "\" & FTDI_ID & "\0000\Device Parameters")
            k.SetValue("PortName", port)
        End Using
        Console.WriteLine("HKLM\" & FTDI_KEY & "\" & FTDI_ID & "\0000\Device Parameters\PortName = " & port)
        Return 0
    End Function

    Private Function Unregister() As Integer
        Using k As RegistryKey = Registry.LocalMachine.OpenSubKey(FTDI_KEY, True)
            If k IsNot Nothing AndAlso k.GetSubKeyNames().Contains(FTDI_ID, StringComparer.OrdinalIgnoreCase) Then
                k.DeleteSubKeyTree(FTDI_ID)
            End If
        End Using
        Return 0
    End Function
#End Region
End Module
