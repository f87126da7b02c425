' Stands in for: the serial flash of a CX-5 detector (128 KB) in the layout CX5.DownloadLogs
' parses: power on/off records at 0, one interval trend session in 128-byte blocks at 46848,
' alarm event records at 76032, calibration / bump history pages at 108800, and the log
' pointer table at 127414 that tells how many records each area holds.
Partial Public Class Detector
    Private Const CX_INTERVAL_SP As Integer = 46848
    Private Const CX_ALARM_EVENT_SP As Integer = 76032
    Private Const CX_CAL_SP As Integer = 108800
    Private Const CX_POINTER_SIDE As Integer = 126999
    Private Const CX_POINTER_SP As Integer = 127414
    Private Const CX_BLOCK As Integer = 128
    Private Const CX_POWER_SZ As Integer = 16
    Private Const CX_TREND_POINTS As Integer = 30

    ''' <summary>
    ''' CX-5 log header: EE EE, log no., flag, user 16, station 16, 1 byte, serial 16, interval
    ''' word, 24-byte channel blocks (tag 02+ch or 42+ch, name 10, full scale, digit, point/unit,
    ''' 4 alarm words), terminator byte, start date, lunch break; interval logs add the TWA type byte.
    ''' </summary>
    Private Function CxHeader(ByVal logNo As Integer, ByVal start As Date, ByVal sampling As Boolean, ByVal twaByte As Boolean) As List(Of Byte)
        Dim b As New List(Of Byte)
        b.Add(&HEE) : b.Add(&HEE) : PutWord(b, logNo) : b.Add(0)
        PutText(b, StoredId("XZ"), 16)
        PutText(b, StoredId("XS"), 16)
        b.Add(0)
        PutText(b, m_Serial, 16)
        PutWord(b, TREND_SECONDS)
        For ch As Integer = 0 To Count - 1
            Dim s As Sensor = m_Sensors(ch)
            b.Add(CByte(If(sampling, &H42, &H2) + ch))
            PutText(b, s.Name, 10)
            PutWord(b, Code(s, s.FullScale))
            PutWord(b, 1)
            b.Add(CByte((UnitCode(s.Unit) << 4) Or s.Point))
            For k As Integer = 0 To 3
                PutWord(b, Code(s, s.Alarm(k)))
            Next
        Next
        b.Add(0)
        PutDate(b, start)
        b.Add(0)
        If twaByte Then b.Add(0)
        Return b
    End Function

    ''' <summary>Writes every CX-5 log area and the pointer table (counts of records written).</summary>
    Private Sub WriteCX5(ByVal img As Byte())
        Dim ptr(12) As Byte
        ' power on/off: count word, date, 1 = on / 0 = off
        Dim n As Integer = 0
        For Each d As Date In m_PowerOn
            For Each ev As Integer In {1, 0}
                Dim b As New List(Of Byte)
                PutWord(b, n + 1) : PutDate(b, If(ev = 1, d, d.AddHours(2))) : b.Add(CByte(ev))
                Put(img, n * CX_POWER_SZ, b)
                n += 1
            Next
        Next
        ptr(7) = CByte(n)
        If m_LogStart <> Date.MinValue Then
            ptr(4) = CByte(WriteCxInterval(img))
            ' one alarm event record: header, 2 bytes, channel 71+ch, event code (1 warning, 2 alarm)
            Dim i As Integer = 0
            For Each code As Integer In {1, 2}
                Dim b As List(Of Byte) = CxHeader(i + 1, m_LogStart.AddSeconds((16 + i) * TREND_SECONDS), False, False)
                b.Add(0) : b.Add(0) : b.Add(&H71) : b.Add(CByte(code))
                Put(img, CX_ALARM_EVENT_SP + i * CX_BLOCK, b)
                i += 1
            Next
            ptr(9) = CByte(i)
        End If
        ptr(8) = CByte(WriteCxCalHistory(img))
        Put(img, CX_POINTER_SP, New List(Of Byte)(ptr))
        ' side bytes of the two pointer copies: the first copy is the newer one
        img(CX_POINTER_SIDE) = 1 : img(CX_POINTER_SIDE + 2048) = 0
    End Sub

    ''' <summary>
    ''' One interval session: header, EE EE, 4-byte records (value word, channel, count 1; an
    ''' alarm event 80+ch at the CO peak), each block's unused end FF, then the trailer in a new
    ''' block followed by the start date that closes it. Returns the number of blocks written.
    ''' </summary>
    Private Function WriteCxInterval(ByVal img As Byte()) As Integer
        Dim recs As New List(Of Byte())
        For i As Integer = 0 To CX_TREND_POINTS - 1
            ' the higher channel first, so the first record after EE EE is no header/trailer tag
            For ch As Integer = Count - 1 To 0 Step -1
                Dim s As Sensor = m_Sensors(ch)
                Dim w As Integer = Code(s, Reading(s, i + 10))
                recs.Add({CByte(w >> 8), CByte(w And &HFF), CByte(ch), 1})
            Next
            If i = 16 Then recs.Add({0, 0, &H80, 2})
        Next
        Dim blk As New List(Of Byte)(CxHeader(1, m_LogStart, False, True))
        blk.Add(&HEE) : blk.Add(&HEE)
        Dim addr As Integer = CX_INTERVAL_SP
        For Each r As Byte() In recs
            If blk.Count + 4 > CX_BLOCK Then
                Put(img, addr, blk) : addr += CX_BLOCK : blk = New List(Of Byte)
            End If
            blk.AddRange(r)
        Next
        Put(img, addr, blk) : addr += CX_BLOCK
        ' trailer: EE EE, log no., per channel 20+ch avg max max-date min min-date, '&', end date
        Dim t As New List(Of Byte)
        t.Add(&HEE) : t.Add(&HEE) : PutWord(t, 1)
        For ch As Integer = 0 To Count - 1
            Dim s As Sensor = m_Sensors(ch)
            Dim vals As New List(Of Double)
            For i As Integer = 0 To CX_TREND_POINTS - 1 : vals.Add(Reading(s, i + 10)) : Next
            Dim iMax As Integer = vals.IndexOf(vals.Max())
            Dim iMin As Integer = vals.IndexOf(vals.Min())
            t.Add(CByte(&H20 + ch))
            PutWord(t, Code(s, vals.Average()))
            PutWord(t, Code(s, vals(iMax))) : PutDate(t, m_LogStart.AddSeconds((iMax + 1) * TREND_SECONDS))
            PutWord(t, Code(s, vals(iMin))) : PutDate(t, m_LogStart.AddSeconds((iMin + 1) * TREND_SECONDS))
        Next
        t.Add(AscW("&"c))
        PutDate(t, m_LogStart.AddSeconds(CX_TREND_POINTS * TREND_SECONDS))
        PutDate(t, m_LogStart)
        Put(img, addr, t) : addr += CX_BLOCK
        Return (addr - CX_INTERVAL_SP) \ CX_BLOCK
    End Function

    ''' <summary>
    ''' Calibration history pages of 128 bytes: header, 2 bytes, calibration records 60+ch before
    ''' after x (6 bytes) or bump records 70+ch after before x judge (7 bytes; judge 1 = pass, the
    ''' program stores it plus one: 2 pass, 1 fail). The last
    ''' calibration and bump the detector knows of come first, then the runs done in the station.
    ''' Returns the number of pages written.
    ''' </summary>
    Private Function WriteCxCalHistory(ByVal img As Byte()) As Integer
        Dim runs As New List(Of KeyValuePair(Of Date, String()))
        If m_LogStart <> Date.MinValue Then
            Dim cal As New List(Of String) From {"C"}
            Dim bump As New List(Of String) From {"B"}
            For Each s As Sensor In m_Sensors
                cal.Add(s.Name & "," & Fmt(s, s.CalGas * 0.97) & "," & Fmt(s, s.CalGas) & ",1")
                bump.Add(s.Name & "," & Fmt(s, s.CalGas) & "," & Fmt(s, s.CalGas * 0.98) & ",1")
            Next
            runs.Add(New KeyValuePair(Of Date, String())(m_LogStart.AddDays(-30), cal.ToArray()))
            runs.Add(New KeyValuePair(Of Date, String())(m_LogStart.AddDays(-7), bump.ToArray()))
        End If
        runs.AddRange(m_History)
        Dim no As Integer = 0
        For Each run In runs
            Dim isBump As Boolean = (run.Value(0) = "B")
            Dim b As List(Of Byte) = CxHeader(no + 1, run.Key.AddTicks(-(run.Key.Ticks Mod TimeSpan.TicksPerSecond)), isBump, False)
            b.Add(0) : b.Add(0)
            For k As Integer = 1 To run.Value.Length - 1
                Dim f() As String = run.Value(k).Split(","c)
                Dim ch As Integer = m_Sensors.FindIndex(Function(x) x IsNot Nothing AndAlso x.Name = f(0))
                If ch < 0 Then Continue For
                Dim s As Sensor = m_Sensors(ch)
                Dim v1 As Double = Val(f(1)), v2 As Double = Val(f(2))
                If isBump Then
                    b.Add(CByte(&H70 + ch)) : PutWord(b, Code(s, v2)) : PutWord(b, Code(s, v1)) : b.Add(0) : b.Add(CByte(If(f(3) = "1", 1, 0)))
                Else
                    b.Add(CByte(&H60 + ch)) : PutWord(b, Code(s, v1)) : PutWord(b, Code(s, v2)) : b.Add(0)
                End If
            Next
            If b.Count > CX_BLOCK Then Continue For
            Put(img, CX_CAL_SP + no * CX_BLOCK, b)
            no += 1
            If no >= 16384 \ CX_BLOCK - 1 Then Exit For
        Next
        Return no
    End Function
End Class
