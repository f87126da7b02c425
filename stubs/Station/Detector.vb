' Stands in for: a GX-6000 or CX-5 gas detector sitting in a cradle of the docking station —
' the detector command set of the two-phase exchange (settings kept and echoed, gas data,
' alarm points, last calibration / bump, zero and span calibration, bump execution), the
' bump test and calibration results the station computes from the cylinder gases, and the
' detector's logs as the flash image the log download carries (FlashImage.vb).
Imports System.Globalization

Partial Public Class Detector
    ''' <summary>The answer to one request, handed out on the poll.</summary>
    Public Class Reply
        Public Cmd As String
        Public Op As String
        Public Text As String
        Public Binary As Byte()
        Public BusyUntil As Date = Date.MinValue
    End Class

    ''' <summary>One sensor: name, unit, full scale, decimals, alarm points, cal gas, sensitivity.</summary>
    Public Class Sensor
        Public Name As String
        Public Unit As String
        Public FullScale As Double
        Public Point As Integer
        Public Alarm() As Double        ' first, second, STEL, TWA
        Public CalGas As Double
        Public Sens As Double           ' reading / true concentration
        Public CalDate As Date
        Public CalBefore As Double
        Public CalAfter As Double
        Public BumpDate As Date
        Public BumpBefore As Double
        Public BumpAfter As Double
    End Class

    Private Shared ReadOnly INV As CultureInfo = CultureInfo.InvariantCulture

    Private m_Is6000 As Boolean
    Private m_Serial As String
    Private m_Sensors As New List(Of Sensor)    ' Nothing = no sensor in that position
    Private m_Store As New Dictionary(Of String, String)
    Private m_ClockOffset As TimeSpan = TimeSpan.Zero
    Private m_Image As Byte()

    Public Sub New(ByVal is6000 As Boolean, ByVal slot As Integer)
        m_Is6000 = is6000
        m_Serial = (If(is6000, "GX6K", "CX5S") & (1000 + slot).ToString()).PadRight(20)
        If is6000 Then
            m_Sensors.Add(NewSensor("H2S", "ppm", 100.0, 1, {5.0, 30.0, 5.0, 1.0}, 25.0, 0.93))
            m_Sensors.Add(NewSensor("O2", "vol%", 40.0, 1, {19.5, 23.5, 0, 0}, 12.0, 0.97))
            m_Sensors.Add(NewSensor("CH4", "%LEL", 100, 0, {10, 50, 0, 0}, 50, 0.9))
            m_Sensors.Add(NewSensor("CO", "ppm", 500, 0, {25, 50, 200, 25}, 50, 0.88))
            m_Sensors.Add(Nothing)
            m_Sensors.Add(Nothing)
        Else
            m_Sensors.Add(NewSensor("CO", "ppm", 500, 0, {25, 50, 200, 25}, 50, 0.9))
            m_Sensors.Add(NewSensor("O2", "vol%", 40.0, 1, {19.5, 23.5, 0, 0}, 12.0, 0.96))
        End If
        InitDefaults()
        InitLogs()
    End Sub

    Private Function NewSensor(ByVal name As String, ByVal unit As String, ByVal fs As Double, ByVal point As Integer, _
                               ByVal alarm() As Double, ByVal calGas As Double, ByVal sens As Double) As Sensor
        Dim s As New Sensor With {.Name = name, .Unit = unit, .FullScale = fs, .Point = point, .Alarm = alarm, .CalGas = calGas, .Sens = sens}
        s.CalDate = Now.AddDays(-30) : s.CalBefore = calGas * 0.97 : s.CalAfter = calGas
        s.BumpDate = Now.AddDays(-7) : s.BumpBefore = calGas : s.BumpAfter = calGas * 0.98
        Return s
    End Function

    Public ReadOnly Property Serial() As String
        Get
            Return m_Serial
        End Get
    End Property

    ''' <summary>Sensor positions the commands report (GX-6000 6, CX-5 2).</summary>
    Private ReadOnly Property Count() As Integer
        Get
            Return m_Sensors.Count
        End Get
    End Property

    ''' <summary>A value with the sensor's decimals, e.g. 25.0 or 50.</summary>
    Private Function Fmt(ByVal s As Sensor, ByVal v As Double) As String
        If s Is Nothing Then Return "*****"
        Return v.ToString("F" & s.Point, INV)
    End Function

    ''' <summary>Fixed width of 5, zero padded (GJ, SO, BO, D1 fields).</summary>
    Private Function Fmt5(ByVal s As Sensor, ByVal v As Double) As String
        If s Is Nothing Then Return "*****"
        Return Fmt(s, v).PadLeft(5, "0"c)
    End Function

    ''' <summary>One value per sensor position, joined with commas ("*****" for an empty one).</summary>
    Private Function PerSensor(ByVal f As Func(Of Sensor, String), Optional ByVal empty As String = "*****") As String
        Dim l As New List(Of String)
        For Each s As Sensor In m_Sensors
            l.Add(If(s Is Nothing, empty, f(s)))
        Next
        Return String.Join(",", l)
    End Function

#Region "Commands"
    Public Function Handle(ByVal cmd As String, ByVal op As String, ByVal data As String) As Reply
        Dim r As New Reply With {.Cmd = cmd, .Op = op}
        r.Text = Answer(cmd, op, data, r)
        Return r
    End Function

    Private Function Answer(ByVal cmd As String, ByVal op As String, ByVal data As String, ByVal r As Reply) As String
        If op = "C" Then Return "".PadRight(Count, "0"c)      ' completion check: done, all OK
        Select Case cmd
            Case "EP"
                ' Flash block read: exactly one block of raw bytes, no frame.
                Dim n As Integer = If(m_Is6000, &H200, 64)
                Dim blk(n - 1) As Byte
                Dim pos As Integer = CInt("&H" & data) * n
                If pos < Image.Length Then Array.Copy(Image, pos, blk, 0, Math.Min(n, Image.Length - pos))
                r.Binary = blk
                Return ""
            Case "XC"
                ClearLogs()
                r.BusyUntil = Now.AddSeconds(2)
                Return ACK
            Case "RO", "UX", "DW", "FB", "RC"
                Return ACK
            Case "VS"
                Return "1A2B"
            Case "HC"
                If op = "W" Then
                    Try
                        m_ClockOffset = DateTime.ParseExact(data, "yyMMddHHmmss", INV) - Now
                    Catch ex As Exception
                    End Try
                    Return data
                End If
                Return Format(Now + m_ClockOffset, "yyMMddHHmmss")
            Case "GJ"
                If op = "W" Then m_Store("GJ") = data
                Return GasData()
            Case "SO"
                ' An empty sensor place answers zeros: LastCalibrationRead / LastBumpRead read a number
                ' before and after for every one of the SensorCmdCount places.
                ' A CX-5 adds its H2 place (LastCalibrationRead reads SensorCmdCount + 1 fields).
                Return PerSensor(Function(s) Format(s.CalDate, "yyMMddHHmmss") & Fmt5(s, s.CalBefore) & Fmt5(s, s.CalAfter), "".PadRight(22, "0"c)) & If(m_Is6000, ",HH,HH", "," & "".PadRight(22, "0"c))
            Case "BO"
                Return PerSensor(Function(s) Format(s.BumpDate, "yyMMddHHmmss") & Fmt5(s, s.BumpBefore) & Fmt5(s, s.BumpAfter), "".PadRight(22, "0"c)) & If(m_Is6000, ",HH,HH", "")
            Case "SZ"
                ' zero calibration: W starts it, R gives the zero values, C the judges
                If op = "W" Then r.BusyUntil = Now.AddSeconds(1) : Return ACK
                Return PerSensor(Function(s) "00000000", "DDDDDDDD")
            Case "S1"
                If op = "W" Then
                    ' span calibration with the gas values sent: result per sensor (0 = OK)
                    For Each s As Sensor In m_Sensors
                        If s Is Nothing Then Continue For
                        s.CalBefore = s.CalGas * s.Sens : s.CalAfter = s.CalGas : s.CalDate = Now : s.Sens = 1.0
                    Next
                    r.BusyUntil = Now.AddSeconds(1)
                    Return PerSensor(Function(s) "0", "*")
                End If
                Return PerSensor(Function(s) Hex(BitConverter.ToInt32(BitConverter.GetBytes(CSng(s.CalAfter)), 0)).PadLeft(8, "0"c), "DDDDDDDD")
            Case "S2"
                Return "".PadRight(Count, "0"c)
            Case "D1"
                Return BumpExec()
            Case "DN"
                Return PerSensor(Function(s) Fmt(s, If(s.Name = "O2", 20.9, 0)))
            Case "LS"
                Return PerSensor(Function(s) "0", "*")
            Case "GK"
                Return "********,********"
        End Select

        ' Settings: a write is kept and echoed, a read returns what was written last.
        Dim key As String = cmd
        If cmd = "XS" OrElse cmd = "XZ" Then key = cmd & ":" & Left(data, 4)
        If op = "W" Then
            m_Store(key) = data
            Return data
        End If
        If m_Store.ContainsKey(key) Then Return m_Store(key)
        If key.Length > 3 Then Return key.Substring(3) & "," & "".PadRight(16)
        Return "0000000000"
    End Function

    Private Sub InitDefaults()
        Dim gx As Boolean = m_Is6000
        Dim flags As String = If(gx, ",H,H", "")
        Dim d As New Dictionary(Of String, String) From {
            {"VP", If(gx, "01030", "00520")}, {"IN", m_Serial}, {"HN", ("MN" & m_Serial.Trim()).PadRight(20)},
            {"XS:****", "****," & "STATION-01".PadRight(16)}, {"XZ:****", "****," & "USER-01".PadRight(16)},
            {"A1", PerSensor(Function(s) Fmt(s, s.Alarm(0))) & flags},
            {"A2", PerSensor(Function(s) Fmt(s, s.Alarm(1))) & flags},
            {"AS", PerSensor(Function(s) Fmt(s, s.Alarm(2))) & flags},
            {"AW", PerSensor(Function(s) Fmt(s, s.Alarm(3))) & flags},
            {"SA", PerSensor(Function(s) Fmt(s, s.CalGas)) & flags},
            {"UG", String.Join(",", Enumerable.Range(0, Count))},
            {"US", PerSensor(Function(s) "0", "0")}, {"UZ", "".PadRight(Count, "0"c)},
            {"PS", PerSensor(Function(s) Format(Now.AddYears(-1), "yyMMdd"), "000000")},
            {"SC", "00B4"}, {"BK", "001E"}, {"BV", "1"}, {"BW", "0"}, {"SW", "0"},
            {"IG", "0,0"}, {"LW", "0"}, {"MO", "0,0000"}, {"MP", "0,0000"}, {"G1", "0,100,,,"},
            {"AN", "0,0,1E,1E,1E"}, {"BU", "1E,32,5A,0"}, {"WB", "0,0,1E,0"}, {"XB", "0,00"}, {"SE", "0,00"},
            {"HA", String.Join(",", Enumerable.Repeat("0000", 16))},
            {"BY", "001E," & Format(Now.AddDays(-7), "yyMMdd")}, {"BZ", "00B4," & Format(Now.AddDays(-30), "yyMMdd")},
            {"XP", "003C"}, {"XT", "001E"}, {"UL", "08"}, {"AI", "00"}, {"AJ", "00"}}
        For Each kv In d
            m_Store(kv.Key) = kv.Value
        Next
        ' The station and user lists hold the current entries (first) and a few more names.
        For i As Integer = 0 To 3
            Dim idx As String = Hex(i).PadLeft(4, "0"c)
            m_Store("XS:" & idx) = idx & "," & ("STATION-0" & (i + 1)).PadRight(16)
            m_Store("XZ:" & idx) = idx & "," & ("USER-0" & (i + 1)).PadRight(16)
        Next
    End Sub

    ''' <summary>GJ: 26-character records name(10) ',' fullscale(5) digit(5) unit(4) ','.</summary>
    Private Function GasData() As String
        If m_Store.ContainsKey("GJ") Then Return m_Store("GJ")
        Dim sb As New Text.StringBuilder
        Dim recs As Integer = If(m_Is6000, Count + 2, Count + 1)
        For i As Integer = 0 To recs - 1
            Dim s As Sensor = If(i < Count, m_Sensors(i), Nothing)
            If s Is Nothing Then
                sb.Append("".PadRight(25, "*"c))
            Else
                Dim digit As String = If(s.Point = 0, "00001", (1 / 10 ^ s.Point).ToString("F" & s.Point, INV).PadLeft(5, "0"c))
                sb.Append(s.Name.PadRight(10)).Append(","c).Append(Fmt5(s, s.FullScale)).Append(digit).Append(s.Unit.PadRight(4))
            End If
            sb.Append(","c)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>D1: judges from 10, 12-character result/test blocks from 16, date at 76.</summary>
    Private Function BumpExec() As String
        Dim p(89) As Char
        For i As Integer = 0 To p.Length - 1 : p(i) = " "c : Next
        For i As Integer = 0 To Count - 1
            Dim s As Sensor = m_Sensors(i)
            p(i) = If(s Is Nothing, "0"c, "1"c)
            Dim blk As String = Fmt5(s, If(s Is Nothing, 0, s.CalGas * s.Sens)) & "," & Fmt5(s, If(s Is Nothing, 0, s.CalGas)) & ","
            blk.CopyTo(0, p, 6 + i * 12, Math.Min(12, p.Length - (6 + i * 12)))
        Next
        Format(Now, "yyMMddHHmmss").CopyTo(0, p, 66, 12)
        Return New String(p)
    End Function
#End Region

#Region "Bump test and calibration run by the station"
    ''' <summary>SY fields 2.. for a gas position without a result.</summary>
    Public Shared Function NoResult(ByVal is6000 As Boolean) As String()
        If is6000 Then Return {"", "", "*****", "*****", "****", "*****", "****", "*****", "****", "*****", "OK"}
        Return {"", "", "*****", "*****", "****", "*****", "****", "*****", "****"}
    End Function

    ''' <summary>
    ''' Bump test with the cylinder gases: reading = gas × sensitivity, PASS when it is within the
    ''' threshold (percent) of the gas. Sensors without a cylinder gas are not tested.
    ''' </summary>
    Public Function Bump(ByVal cyl As Dictionary(Of String, Double), ByVal threshold As Integer, ByRef pass As Boolean) As List(Of String())
        Dim ret As New List(Of String())
        Dim tested As Integer = 0
        pass = True
        Dim entries As New List(Of String)
        For Each s As Sensor In m_Sensors
            Dim res As String() = NoResult(m_Is6000)
            If s IsNot Nothing Then
                res(0) = s.Name : res(1) = s.Unit
                If cyl.ContainsKey(s.Name) Then
                    Dim gas As Double = cyl(s.Name)
                    Dim reading As Double = Math.Round(gas * s.Sens, s.Point)
                    Dim ok As Boolean = Math.Abs(reading - gas) <= gas * threshold / 100.0
                    res(2) = Fmt(s, gas) : res(3) = Fmt(s, reading) : res(4) = If(ok, "PASS", "FAIL")
                    s.BumpDate = Now : s.BumpBefore = gas : s.BumpAfter = reading
                    tested += 1
                    If Not ok Then pass = False
                    entries.Add(s.Name & "," & Fmt(s, gas) & "," & Fmt(s, reading) & "," & If(ok, "1", "0"))
                End If
            End If
            ret.Add(res)
        Next
        If tested = 0 Then pass = False
        AddHistory("B", entries)
        Return ret
    End Function

    ''' <summary>
    ''' Calibration with the cylinder gases: zero in air for every sensor, span for those with a
    ''' cylinder gas; before = gas × sensitivity, after = gas; sensitivity is then 1. FAIL when the
    ''' sensor had lost more than 60 % of its sensitivity.
    ''' </summary>
    Public Function Calibrate(ByVal cyl As Dictionary(Of String, Double), ByRef pass As Boolean) As List(Of String())
        Dim ret As New List(Of String())
        pass = True
        Dim entries As New List(Of String)
        For Each s As Sensor In m_Sensors
            Dim res As String() = NoResult(m_Is6000)
            If s IsNot Nothing Then
                res(0) = s.Name : res(1) = s.Unit
                res(7) = Fmt(s, If(s.Name = "O2", 20.9, 0)) : res(8) = "PASS"
                If cyl.ContainsKey(s.Name) Then
                    Dim gas As Double = cyl(s.Name)
                    Dim before As Double = Math.Round(gas * s.Sens, s.Point)
                    Dim ok As Boolean = s.Sens >= 0.4
                    res(2) = Fmt(s, gas) : res(5) = Fmt(s, before) : res(6) = If(ok, "PASS", "FAIL")
                    If m_Is6000 Then res(9) = Fmt(s, gas)
                    s.CalDate = Now : s.CalBefore = before : s.CalAfter = If(ok, gas, before)
                    If ok Then s.Sens = 1.0
                    If Not ok Then pass = False
                    entries.Add(s.Name & "," & Fmt(s, before) & "," & Fmt(s, s.CalAfter) & "," & If(ok, "1", "0"))
                End If
            End If
            ret.Add(res)
        Next
        AddHistory("C", entries)
        Return ret
    End Function
#End Region
End Class
