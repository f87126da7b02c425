' Stands in for: the docking station itself — the master cradle and its slave cradles as the
' program sees them through the master: the cradle command set (framing in modStation.vb),
' station status per slot (Y0), bump test / calibration / alarm check runs with their results,
' the gas data base and the cylinders set on the inlets, and the log download (QD/Q0, EA/E0).
' Detector frames (two-phase RQ exchange) are passed to the detector in the slot (Detector.vb).
Imports System.Text

Public Class StationState
    ' Local status codes of a slot (BaseCradle.EnumBRAVANIAStatus)
    Public Const ST_NODEVICE As Integer = &H0
    Public Const ST_SETUP As Integer = &H10
    Public Const ST_READY As Integer = &H20
    Public Const ST_CAL As Integer = &H41
    Public Const ST_BUMP As Integer = &H71
    Public Const ST_ALARM As Integer = &H91
    Public Const ST_PASS As Integer = &HA0
    Public Const ST_FAIL As Integer = &HA1
    Public Const ST_CANCEL_BUMP As Integer = &HB0
    Public Const ST_CANCEL_CAL As Integer = &HB1
    Public Const ST_CANCEL_ALARM As Integer = &HB2
    Public Const ST_PC As Integer = &HFF          ' ready slot while the PC display is on (PC,S)

    Private Const BUMP_SECONDS As Integer = 6
    Private Const CAL_SECONDS As Integer = 10
    Private Const ALARM_SECONDS As Integer = 4
    Private Const DOWNLOAD_BLOCK As Integer = &H1000
    Private Const NO_SERIAL As String = "********************"

    Public Class Slot
        Public No As Integer
        Public Det As Detector
        Public Status As Integer = ST_NODEVICE
        Public SubStatus As Integer = 0
        Public StatusUntil As Date = Date.MaxValue    ' when the status moves on by itself
        Public NextStatus As Integer = ST_READY
        Public Op As String = ""                      ' "bump", "cal", "alarm" while running
        Public AlarmAfter As Boolean
        Public ResultFlag As Integer                  ' SX flag: 1 bump, 2 calibration, +4 alarm check
        Public Results As New List(Of String())       ' per gas: SY fields 2..12
        Public AlarmResult As String = "****,****,****"
        Public DownloadReadyAt As Date = Date.MaxValue
        Public Pending As Detector.Reply              ' detector answer waiting for the poll
        Public LastReply As Byte()
        Public PCTaken As Boolean                     ' the PC has talked to this detector
    End Class

    Private m_Is6000 As Boolean
    Private m_Slots As New List(Of Slot)
    Private m_Store As New Dictionary(Of String, String)
    Private m_ClockOffset As TimeSpan = TimeSpan.Zero
    Private m_LastReply As Byte()
    Private m_LastDA As String = "00"
    Private m_ClearAfterDownload As Boolean
    Private m_Eeprom(255) As Byte
    Private m_PCDisp As Boolean

    Public Sub New(ByVal is6000 As Boolean, ByVal slots As Integer)
        m_Is6000 = is6000
        For i As Integer = 1 To slots
            Dim s As New Slot
            s.No = i
            m_Slots.Add(s)
        Next
        ' Detectors docked at start: every slot but the last one.
        For i As Integer = 1 To Math.Max(1, slots - 1)
            Dock(i)
        Next
        For i As Integer = 0 To 255
            m_Eeprom(i) = CByte(i And &H7F)
        Next
        InitDefaults()
    End Sub

    Public ReadOnly Property ModelName() As String
        Get
            Return If(m_Is6000, "BRAVANIA-6000", "BRAVANIA-5")
        End Get
    End Property

    ''' <summary>Model as the station names itself (R0, RC).</summary>
    Public ReadOnly Property NetModel() As String
        Get
            Return If(m_Is6000, "BRAVANIA6000", "BRAVANIA5")
        End Get
    End Property

#Region "Docking"
    Private Sub Dock(ByVal no As Integer)
        Dim s As Slot = m_Slots(no - 1)
        s.Det = New Detector(m_Is6000, no)
        s.PCTaken = False
        s.Status = ST_SETUP
        s.StatusUntil = Now.AddSeconds(2)
        s.NextStatus = ST_READY
        s.Op = ""
        s.ResultFlag = 0
    End Sub

    Public Function Control(ByVal line As String) As String
        Dim w() As String = line.Split(" "c)
        Dim no As Integer = 0
        If w.Length > 1 Then Integer.TryParse(w(1), no)
        Select Case w(0).ToLower()
            Case "dock"
                If no < 1 OrElse no > m_Slots.Count Then Return "no such slot"
                If m_Slots(no - 1).Det IsNot Nothing Then Return "slot busy"
                Dock(no)
                Return "docked " & m_Slots(no - 1).Det.Serial
            Case "undock"
                If no < 1 OrElse no > m_Slots.Count Then Return "no such slot"
                With m_Slots(no - 1)
                    .Det = Nothing
                    .Status = ST_NODEVICE
                    .StatusUntil = Date.MaxValue
                    .Op = ""
                    .ResultFlag = 0
                End With
                Return "slot " & no & " empty"
            Case "set"
                ' set <cmd> <payload>: a station setting as if written (e.g. "set DF 1")
                If w.Length < 3 Then Return "set <cmd> <payload>"
                m_Store(w(1)) = line.Substring(line.IndexOf(w(1)) + 3)
                Return w(1) & " = " & m_Store(w(1))
            Case "cradles"
                ' cradles <n>: the station reports only its first n cradles (slaves switched on later)
                m_Shown = If(no < 1, Integer.MaxValue, no)
                Return "cradles shown " & no
            Case "status"
                Tick()
                Return StatusPayload()
        End Select
        Return "unknown (dock n | undock n | set cmd payload | cradles n | status)"
    End Function
#End Region

#Region "Serial frames"
    Public Function HandleSerial(ByVal req As String) As Byte()
        Tick()
        Dim etx As Integer = req.LastIndexOf(modStation.ETX)
        If req.Length < 10 OrElse etx < 0 Then Return Nothing
        If req.Substring(1, 9) = "0000RQ,W," Then
            Dim ss As String = req.Substring(12, 2)
            Dim no As Integer = CInt("&H" & ss)
            If req.Substring(14, 2) = "RQ" Then Return DetectorFrame(no, ss, req, etx)
            ' Cradle command relayed through the master (RS, HA)
            Dim rcmd As String = req.Substring(14, 2)
            Dim rop As String = req.Substring(17, 1)
            Dim rdata As String = If(etx > 19, req.Substring(19, etx - 19), "")
            Dim rp As String = CradleCmd(no, rcmd, rop, rdata)
            If rp Is Nothing Then Return Nothing
            Return g_Enc.GetBytes(Frame("0000RQ,W,01" & ss & rcmd & "," & rop & "," & rp))
        End If

        ' Master command: STX 01 ss cmd , op , data ETX cc EOT
        Dim mss As String = req.Substring(3, 2)
        Dim cmd As String = req.Substring(5, 2)
        Dim op As String = req.Substring(8, 1)
        Dim data As String = req.Substring(10, etx - 10)
        If data = modStation.NAK.ToString() AndAlso m_LastReply IsNot Nothing Then Return m_LastReply
        Dim head As String = "01" & mss & cmd & "," & op & ","
        Dim rep As Byte()
        If Not FrameSumOK(req) Then
            rep = g_Enc.GetBytes(Frame(head & modStation.NAK))
        ElseIf cmd = "Y1" AndAlso (op = "R" OrElse op = "W") Then
            If op = "W" Then
                Dim raw As Byte() = g_Enc.GetBytes(req.Substring(10, Math.Min(256, etx - 10)))
                Array.Copy(raw, m_Eeprom, raw.Length)
            End If
            rep = BinaryFrame(head, m_Eeprom)
        ElseIf (cmd = "EA" OrElse cmd = "E0") AndAlso op = "R" AndAlso data.Length = 7 Then
            rep = DownloadBlock(head, data)
        Else
            Dim p As String = CradleCmd(CInt("&H" & mss), cmd, op, data)
            If p Is Nothing Then Return Nothing
            rep = g_Enc.GetBytes(Frame(head & p))
        End If
        m_LastReply = rep
        Return rep
    End Function

    ''' <summary>10 header bytes, the data, ETX, checksum, EOT.</summary>
    Private Function BinaryFrame(ByVal head As String, ByVal dat As Byte()) As Byte()
        Dim s As String = STX & head & g_Enc.GetString(dat) & modStation.ETX
        Return g_Enc.GetBytes(s & CheckSum(s) & EOT)
    End Function
#End Region

#Region "Cradle commands"
    Private Function CradleCmd(ByVal no As Integer, ByVal cmd As String, ByVal op As String, ByVal data As String) As String
        Dim f() As String = data.Split(","c)
        Select Case cmd
            Case "Y0"
                Return StatusPayload()
            Case "R0"
                Return data & "," & NetModel
            Case "N1"
                Return "DS" & If(m_Is6000, "6K", "05") & no.ToString("0000000") & "," & If(m_Is6000, "05630", "01200") & ",5A3C,MF" & no.ToString("000000")
            Case "QA", "QB", "QC"
                If op = "S" Then StartOp(cmd, f) Else CancelOp()
                Return ACK
            Case "QD", "Q0"
                If op = "S" Then
                    m_ClearAfterDownload = (cmd = "Q0" AndAlso f.Length > 1 AndAlso f(1) = "1")
                    For Each s As Slot In MaskSlots(f(0))
                        s.DownloadReadyAt = Now.AddSeconds(2)
                        s.Det.RefreshImage()
                    Next
                Else
                    For Each s As Slot In m_Slots
                        If s.DownloadReadyAt <> Date.MaxValue AndAlso s.Det IsNot Nothing AndAlso m_ClearAfterDownload Then s.Det.ClearLogs()
                        s.DownloadReadyAt = Date.MaxValue
                    Next
                End If
                Return ACK
            Case "EA", "E0"
                Dim s As Slot = SlotOf(data)
                If s Is Nothing OrElse s.Det Is Nothing OrElse s.DownloadReadyAt = Date.MaxValue Then Return SUBC
                If Now < s.DownloadReadyAt Then Return "0"
                Return "1," & Hex(s.Det.Image.Length).PadLeft(8, "0"c)
            Case "SX"
                If op = "E" Then
                    For Each s As Slot In m_Slots
                        If s.Status = ST_PASS OrElse s.Status = ST_FAIL Then s.Status = ST_READY
                        s.ResultFlag = 0
                    Next
                    Return ACK
                End If
                If data = "" Then Return "".PadRight(63, "0"c) & CStr(m_Slots(no - 1).ResultFlag)
                Dim sx As Slot = SlotOf(f(0), False)
                If sx Is Nothing Then Return modStation.NAK
                Return f(0) & "," & "".PadRight(63, "0"c) & CStr(sx.ResultFlag)
            Case "SY"
                ' NN,g (slot, gas) or g alone for this cradle
                Dim sy As Slot = If(f.Length > 1, SlotOf(f(0), False), m_Slots(no - 1))
                Dim g As Integer = CInt(f(f.Length - 1))
                Dim res As String() = Nothing
                If sy IsNot Nothing AndAlso g >= 1 AndAlso g <= sy.Results.Count Then res = sy.Results(g - 1)
                If res Is Nothing Then res = Detector.NoResult(m_Is6000)
                Return If(f.Length > 1, f(0) & ",", "") & g & "," & String.Join(",", res)
            Case "AY"
                Dim sa As Slot = SlotOf(data)
                Return data & "," & If(sa Is Nothing, "****,****,****", sa.AlarmResult)
            Case "LI"
                If CInt(f(0)) > 3 Then Return modStation.NAK
                Return f(0) & "," & f(1) & "," & Lookup("GI:" & f(0) & "," & f(1))
            Case "GI"
                If op = "W" Then
                    If CInt(f(0)) > 3 Then Return modStation.NAK
                    m_Store("GI:" & f(0) & "," & f(1)) = String.Join(",", f, 2, Math.Min(3, f.Length - 2))
                End If
                Return ACK
            Case "DB"
                If op = "W" Then
                    ' Written to the first free entry of the user part of the data base.
                    For i As Integer = 20 To 34
                        Dim k As String = "DB:" & Hex(i).PadLeft(2, "0"c)
                        If Lookup(k).Trim().StartsWith(",") Then
                            m_Store(k) = data & ",0,0"
                            Exit For
                        End If
                    Next
                    Return ACK
                End If
                Return Lookup("DB:" & data)
            Case "HC"
                If op = "W" Then
                    Try
                        m_ClockOffset = DateTime.ParseExact(data, "yyMMddHHmmss", Nothing) - Now
                    Catch ex As Exception
                    End Try
                    Return data
                End If
                Return Format(Now + m_ClockOffset, "yyMMddHHmmss")
            Case "HA"
                Return "0000,0000,0000,0000,0000,0000,0000,0000"
            Case "PC"
                m_PCDisp = (op = "S")
                Return ACK
            Case "L0", "SV", "SW", "UT", "RS", "Y1"
                Return ACK
        End Select

        ' Settings: a write is kept and echoed, a read returns what was written last.
        Dim key As String = cmd
        Select Case cmd
            Case "AD", "AE", "LF", "LU", "GL", "X1"
                key = cmd & ":" & f(0)
            Case "DA"
                If op = "R" Then m_LastDA = f(0)
                key = "DA:" & m_LastDA
        End Select
        If op = "W" Then
            m_Store(key) = data
            Return data
        End If
        Return Lookup(key)
    End Function

    Private Function Lookup(ByVal key As String) As String
        If m_Store.ContainsKey(key) Then Return m_Store(key)
        Dim cmd As String = key.Split(":"c)(0)
        Dim idx As String = If(key.Contains(":"), key.Substring(3), "")
        Select Case cmd
            Case "AD" : Return idx & ",00,01,01"
            Case "AE", "LF" : Return idx & ",0"
            Case "LU" : Return idx & ",1"
            Case "GL" : Return idx & ",".PadRight(11) & ",".PadRight(5) & ",000,00000000,000"
            Case "DA" : Return "0000,0000,0000,0000,0000,0000,0000,0000,0000"
            Case "X1" : Return idx & "," & "".PadRight(128)
            Case "DB" : Return "".PadRight(10) & "," & "".PadRight(48) & ",0,    ,0,0"
            Case "GI" : Return "00,00000,--- "
        End Select
        Return "0"
    End Function

    Private Sub InitDefaults()
        Dim d As New Dictionary(Of String, String) From {
            {"AB", "0"}, {"AL", "0005,0005,0005"}, {"AS", "0"}, {"AT", "08,00"}, {"AW", "0000000000000"},
            {"BB", "0"}, {"BC", "0"}, {"BF", "030"}, {"BG", "060"}, {"BL", "050"}, {"BO", "0"}, {"BP", "030"},
            {"CB", "0"}, {"CD", Format(Now.AddYears(2), "yy,MM,dd")}, {"CF", "030"}, {"CG", "090"}, {"CL", "030"},
            {"CO", "0"}, {"CP", "030"}, {"CX", "0"}, {"DC", "07"}, {"DE", "0"}, {"DF", "0"}, {"DH", "0"},
            {"EB", "0"}, {"EC", "0"}, {"EJ", "0"}, {"FB", "0"}, {"GW", "000,000,000,000"}, {"HD", "0"},
            {"IP", "127,000,000,002"}, {"KL", "030"}, {"LA", "0,0,0,0,0,0,0,0,0,0,0,0,0,0,0"}, {"LC", "00030"},
            {"MA", "00-00-5E-00-53-01"}, {"MD", "1"}, {"MP", "0,0000"}, {"PO", "00030"}, {"SN", "255,255,255,000"},
            {"SQ", "1"}, {"TB", "3F800000,3F800000"}, {"TO", "0000,0000"}, {"TS", "0,1"},
            {"XR", "0000," & "".PadRight(32) & ",000,000,000,000,+0900"}}
        For Each kv In d
            m_Store(kv.Key) = kv.Value
        Next
        ' Gas data base: Name(10),LongName(48),CalValue,Unit,UseOrder,Base (index 2 hex digits)
        Dim gases As String(,) = {{"H2S", "Hydrogen sulfide", "25.0", "ppm"}, {"O2", "Oxygen", "12.0", "vol%"},
                                  {"CH4", "Methane", "50", "%LEL"}, {"CO", "Carbon monoxide", "50", "ppm"},
                                  {"CO2", "Carbon dioxide", "2.50", "vol%"}, {"HC", "Isobutane", "50", "%LEL"},
                                  {"IBL", "Isobutylene", "100", "ppm"}, {"SO2", "Sulfur dioxide", "10.0", "ppm"}}
        For i As Integer = 1 To 34
            Dim k As String = "DB:" & Hex(i).PadLeft(2, "0"c)
            If i <= gases.GetLength(0) Then
                m_Store(k) = gases(i - 1, 0).PadRight(10) & "," & gases(i - 1, 1).PadRight(48) & "," & gases(i - 1, 2).PadRight(5) & "," & gases(i - 1, 3).PadRight(4) & "," & i & ",0"
            End If
        Next
        ' Inlet 1: a four-gas cylinder (H2S 25 ppm, O2 12 vol%, CH4 50 %LEL, CO 50 ppm)
        m_Store("GI:1,1") = "01,25.0,ppm "
        m_Store("GI:1,2") = "02,12.0,vol%"
        m_Store("GI:1,3") = "03,50,%LEL"
        m_Store("GI:1,4") = "04,50,ppm "
    End Sub

    ''' <summary>The cylinder gases on the inlets: gas name → concentration.</summary>
    Private Function CylinderGases() As Dictionary(Of String, Double)
        Dim ret As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        For Each kv In m_Store
            If Not kv.Key.StartsWith("GI:") Then Continue For
            Dim f() As String = kv.Value.Split(","c)
            If f.Length < 2 OrElse f(0) = "00" OrElse f(0) = "" Then Continue For
            Dim db As String = Lookup("DB:" & f(0).PadLeft(2, "0"c))
            Dim name As String = db.Split(","c)(0).Trim()
            Dim conc As Double
            If name <> "" AndAlso Double.TryParse(f(1).Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, conc) Then
                ret(name) = conc
            End If
        Next
        Return ret
    End Function
#End Region

#Region "Status, runs and results"
    Private m_Shown As Integer = Integer.MaxValue     ' cradles the Y0 reply lists ("cradles n")

    Private Function StatusPayload() As String
        Dim sb As New StringBuilder("20")
        For Each s As Slot In m_Slots.Take(m_Shown)
            ' With the PC display on, a ready slot whose detector the PC has read is under PC control.
            Dim st As Integer = If(m_PCDisp AndAlso s.PCTaken AndAlso s.Status = ST_READY, ST_PC, s.Status)
            sb.Append(","c).Append(Hex(st).PadLeft(2, "0"c)).Append(Hex(s.SubStatus).PadLeft(2, "0"c))
            sb.Append(","c).Append(If(s.Det Is Nothing, NO_SERIAL, s.Det.Serial))
        Next
        Return sb.ToString()
    End Function

    Private Function SlotOf(ByVal hex2 As String, Optional ByVal isHex As Boolean = True) As Slot
        Dim no As Integer
        Try
            no = If(isHex, CInt("&H" & hex2.Split(","c)(0)), CInt(hex2))
        Catch ex As Exception
            Return Nothing
        End Try
        If no < 1 OrElse no > m_Slots.Count Then Return Nothing
        Return m_Slots(no - 1)
    End Function

    ''' <summary>Slots with a detector whose character in the 10-character mask is 1.</summary>
    Private Function MaskSlots(ByVal mask As String) As List(Of Slot)
        Dim ret As New List(Of Slot)
        For i As Integer = 1 To Math.Min(mask.Length, m_Slots.Count)
            If mask(i - 1) = "1"c AndAlso m_Slots(i - 1).Det IsNot Nothing Then ret.Add(m_Slots(i - 1))
        Next
        Return ret
    End Function

    Private Sub StartOp(ByVal cmd As String, ByVal f() As String)
        For Each s As Slot In MaskSlots(f(0))
            s.ResultFlag = 0
            s.Results.Clear()
            s.AlarmResult = "****,****,****"
            Select Case cmd
                Case "QA"
                    s.Op = "bump" : s.Status = ST_BUMP : s.StatusUntil = Now.AddSeconds(BUMP_SECONDS)
                    s.AlarmAfter = (Lookup("BB") = "1")
                Case "QB"
                    s.Op = "cal" : s.Status = ST_CAL : s.StatusUntil = Now.AddSeconds(CAL_SECONDS)
                    s.AlarmAfter = (Lookup("CB") = "1")
                Case "QC"
                    s.Op = "alarm" : s.Status = ST_ALARM : s.StatusUntil = Now.AddSeconds(ALARM_SECONDS)
                    s.AlarmAfter = False
            End Select
        Next
    End Sub

    Private Sub CancelOp()
        For Each s As Slot In m_Slots
            If s.Op = "" Then Continue For
            s.Status = If(s.Op = "bump", ST_CANCEL_BUMP, If(s.Op = "cal", ST_CANCEL_CAL, ST_CANCEL_ALARM))
            s.Op = ""
            s.StatusUntil = Now.AddSeconds(2)
            s.NextStatus = ST_READY
        Next
    End Sub

    ''' <summary>Moves the slots on: set-up and cancel states end, runs finish with their results.</summary>
    Private Sub Tick()
        For Each s As Slot In m_Slots
            If Now < s.StatusUntil Then Continue For
            s.StatusUntil = Date.MaxValue
            If s.Det Is Nothing Then s.Status = ST_NODEVICE : s.Op = "" : Continue For
            Select Case s.Op
                Case ""
                    s.Status = s.NextStatus
                Case "bump", "cal"
                    Dim lbl As String = s.Op
                    Dim pass As Boolean
                    Dim thr As Integer = CInt(Val(Lookup("BL")))
                    If lbl = "bump" Then
                        s.Results = s.Det.Bump(CylinderGases(), thr, pass)
                        s.ResultFlag = 1
                    Else
                        s.Results = s.Det.Calibrate(CylinderGases(), pass)
                        s.ResultFlag = 2
                    End If
                    s.Op = ""
                    If s.AlarmAfter Then
                        s.Op = "alarm" : s.Status = ST_ALARM : s.StatusUntil = Now.AddSeconds(ALARM_SECONDS)
                        s.NextStatus = If(pass, ST_PASS, ST_FAIL)
                    Else
                        s.Status = If(pass, ST_PASS, ST_FAIL)
                    End If
                Case "alarm"
                    s.AlarmResult = "PASS,PASS,PASS"
                    s.ResultFlag += 4
                    s.Op = ""
                    If s.ResultFlag = 4 Then s.Status = ST_PASS Else s.Status = s.NextStatus
                    s.NextStatus = ST_READY
            End Select
        Next
    End Sub
#End Region

#Region "Detector frames and download"
    ''' <summary>
    ''' Two-phase exchange: the request (RQ,W,0000cmd,op,data) is accepted with ACK and answered
    ''' on the poll (RQ,R,) with RQ,R,0000cmd,op,payload; SUB while the detector is busy.
    ''' </summary>
    Private Function DetectorFrame(ByVal no As Integer, ByVal ss As String, ByVal req As String, ByVal etx As Integer) As Byte()
        Dim phase As String = req.Substring(17, 1)
        Dim s As Slot = If(no >= 1 AndAlso no <= m_Slots.Count, m_Slots(no - 1), Nothing)
        Dim head As String = "0000RQ,W,01" & ss & "RQ,"
        If s Is Nothing OrElse s.Det Is Nothing OrElse Not FrameSumOK(req) Then
            Return g_Enc.GetBytes(Frame(head & phase & "," & modStation.NAK))
        End If
        s.PCTaken = True
        If phase = "W" Then
            Dim body As String = req.Substring(19, etx - 19)
            Dim cmd As String = body.Substring(4, 2)
            Dim op As String = body.Substring(7, 1)
            Dim data As String = If(body.Length > 9, body.Substring(9), "")
            If data = modStation.NAK.ToString() AndAlso s.LastReply IsNot Nothing Then Return s.LastReply
            s.Pending = s.Det.Handle(cmd, op, data)
            Return g_Enc.GetBytes(Frame(head & "W," & ACK))
        End If
        If s.Pending Is Nothing Then Return g_Enc.GetBytes(Frame(head & "R," & modStation.NAK))
        If Now < s.Pending.BusyUntil Then Return g_Enc.GetBytes(Frame(head & "R," & SUBC))
        Dim rep As Byte()
        If s.Pending.Binary IsNot Nothing Then
            rep = s.Pending.Binary
        Else
            rep = g_Enc.GetBytes(Frame(head & "R,0000" & s.Pending.Cmd & "," & s.Pending.Op & "," & s.Pending.Text))
        End If
        s.LastReply = rep
        ' A detector switched off (RO) no longer answers, so its cradle reports the slot empty until it docks again.
        If s.Pending.Cmd = "RO" Then s.Det = Nothing : s.Status = ST_NODEVICE
        Return rep
    End Function

    ''' <summary>EA/E0,R,NN,BBBB: one 4096-byte block of the detector's flash image.</summary>
    Private Function DownloadBlock(ByVal head As String, ByVal data As String) As Byte()
        Dim f() As String = data.Split(","c)
        Dim s As Slot = SlotOf(f(0))
        If s Is Nothing OrElse s.Det Is Nothing Then Return g_Enc.GetBytes(Frame(head & modStation.NAK))
        Dim img As Byte() = s.Det.Image
        Dim pos As Integer = CInt("&H" & f(1)) * DOWNLOAD_BLOCK
        Dim n As Integer = Math.Max(0, Math.Min(DOWNLOAD_BLOCK, img.Length - pos))
        Dim blk(n - 1) As Byte
        If n > 0 Then Array.Copy(img, pos, blk, 0, n)
        Return BinaryFrame(head, blk)
    End Function
#End Region

#Region "Network (127.0.0.2:49152)"
    ''' <summary>STX 0000 cmd ETX cc EOT; the answer carries the data from offset 10.</summary>
    Public Function HandleNetwork(ByVal req As String) As String
        Tick()
        Dim etx As Integer = req.LastIndexOf(modStation.ETX)
        If req.Length < 10 OrElse etx < 0 Then Return Frame("0000" & modStation.NAK)
        Dim cmd As String = req.Substring(5, 2)
        Dim head As String = req.Substring(1, 9)
        Select Case cmd
            Case "RC"
                Return Frame(head & NetModel)
            Case "IN"
                Return Frame(head & CradleCmd(1, "N1", "R", "").Split(","c)(0).PadRight(20))
            Case "TL"
                Return Frame(head & TestLog())
        End Select
        Return Frame(head & modStation.NAK)
    End Function

    ''' <summary>When the station took each result list (a run makes a new list), for DATE TIME.</summary>
    Private m_ResultTime As New Dictionary(Of List(Of String()), Date)

    ''' <summary>
    ''' Results held by the station as an exported log file, the layout mdlSMUSBVIEW.ReadLog reads:
    ''' one record per slot with a bump test or calibration result, lines "LABEL" padded to 13, ":",
    ''' then the values after tabs; an empty line ends a record. Every gas position is listed, an
    ''' empty one as "---"; no value is "*****" (readings) or "****" (PASS/FAIL, sensor life).
    ''' </summary>
    Private Function TestLog() As String
        Dim sb As New StringBuilder
        Dim sid As String = CradleCmd(1, "N1", "R", "").Split(","c)(0)
        For Each s As Slot In m_Slots
            ' The results stay after the PC ends the run (SX,E clears ResultFlag only).
            If s.Det Is Nothing OrElse s.Results.Count = 0 Then Continue For
            If Not m_ResultTime.ContainsKey(s.Results) Then m_ResultTime(s.Results) = Now
            Dim res As List(Of String()) = s.Results
            Dim col As Func(Of Func(Of String(), String), String) = _
                Function(f) String.Join(vbTab, res.Select(Function(r) If(r(0) = "", "---", f(r))))
            ' A calibration gives every sensor a zero reading (field 7); a bump test leaves it empty.
            Dim cal As Boolean = res.Any(Function(r) r(0) <> "" AndAlso r(7) <> "*****")
            Dim line As Action(Of String, String) = Sub(lbl, v) sb.Append(lbl.PadRight(13)).Append(":"c).Append(vbTab).Append(v).Append(vbCrLf)
            line("MODEL", If(m_Is6000, "GX-6000", "CX-5"))
            ' The serial as the detector holds it, padded as the download stores it (a CX-5 is cut to 16).
            line("SERIAL NO", s.Det.Serial)
            line("STATION ID", sid)
            line("USER ID", "")
            line("DATE TIME", m_ResultTime(res).ToString("yyyy/MM/dd" & vbTab & "HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
            line("ITEM", If(cal, "CALIBRATION", "BUMP TEST"))
            line("GAS NAME", col(Function(r) r(0)))
            line("TEST GAS", col(Function(r) r(2)))
            If cal Then
                line("BEFORE CAL", col(Function(r) r(5)))
                line("AFTER CAL", col(Function(r) If(r(6) = "PASS", r(2), r(5))))
                line("PASS/FAIL?", col(Function(r) r(6)))
            Else
                line("TEST RESULT", col(Function(r) r(3)))
                line("PASS/FAIL?", col(Function(r) r(4)))
            End If
            line("SENSOR LIFE", col(Function(r) "****"))
            sb.Append(vbCrLf)
        Next
        Return sb.ToString()
    End Function
#End Region
End Class
