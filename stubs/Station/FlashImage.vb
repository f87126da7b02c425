' Stands in for: the serial flash of a GX-6000 / CX-5 detector — the logs the station downloads
' (EA/E0 blocks) and the detector serves block by block (EP), in the layout DownloadLogs parses:
' GX-6000 (1 MB): power on/off records at 0x0000, one interval trend session at 0x40000 (log
' header, EE EE, 4-byte readings, trailer), calibration / bump history pages at 0x70000 from the
' runs done in the station. CX-5 (128 KB): FlashImageCX5.vb.
Partial Public Class Detector
    Private Const INTERVAL_SP As Integer = &H40000
    Private Const CAL_SP As Integer = &H70000
    Private Const SECTOR As Integer = &H100
    Private Const TREND_POINTS As Integer = 60
    Private Const TREND_SECONDS As Integer = 60

    Private m_History As New List(Of KeyValuePair(Of Date, String()))   ' "B"/"C", then name,before,after,ok
    Private m_LogStart As Date
    Private m_PowerOn As New List(Of Date)

    Public ReadOnly Property Image() As Byte()
        Get
            If m_Image Is Nothing Then RefreshImage()
            Return m_Image
        End Get
    End Property

    Private Sub InitLogs()
        m_LogStart = Now.AddHours(-3)
        m_LogStart = m_LogStart.AddTicks(-(m_LogStart.Ticks Mod TimeSpan.TicksPerSecond))
        m_PowerOn.Add(m_LogStart.AddMinutes(-1))
        If HasLeakAndBenzene Then m_PowerOn.Insert(0, m_LogStart.AddHours(-4))
    End Sub

    Private Sub AddHistory(ByVal kind As String, ByVal entries As List(Of String))
        Dim l As New List(Of String) From {kind}
        l.AddRange(entries)
        m_History.Add(New KeyValuePair(Of Date, String())(Now, l.ToArray()))
        m_Image = Nothing
    End Sub

    ''' <summary>Data log clear (XC, or "clear after download"): the flash is erased.</summary>
    Public Sub ClearLogs()
        m_History.Clear()
        m_PowerOn.Clear()
        m_LogStart = Date.MinValue
        m_Image = Nothing
    End Sub

    Public Sub RefreshImage()
        Dim img(If(m_Is6000, &H100000, 131072) - 1) As Byte
        For i As Integer = 0 To img.Length - 1 : img(i) = &HFF : Next
        If m_Is6000 Then
            WritePower(img)
            If m_LogStart <> Date.MinValue Then WriteInterval(img)
            WriteCalHistory(img)
            WriteGasEvent(img)
        Else
            WriteCX5(img)
        End If
        m_Image = img
    End Sub

#Region "Pieces"
    Private Shared Sub PutWord(ByVal b As List(Of Byte), ByVal v As Integer)
        b.Add(CByte((v >> 8) And &HFF)) : b.Add(CByte(v And &HFF))
    End Sub

    Private Shared Sub PutDate(ByVal b As List(Of Byte), ByVal d As Date)
        b.Add(CByte(d.Year Mod 100)) : b.Add(CByte(d.Month)) : b.Add(CByte(d.Day))
        b.Add(CByte(d.Hour)) : b.Add(CByte(d.Minute)) : b.Add(CByte(d.Second))
    End Sub

    Private Shared Sub PutText(ByVal b As List(Of Byte), ByVal s As String, ByVal n As Integer)
        For Each c As Char In s.PadRight(n).Substring(0, n)
            b.Add(CByte(AscW(c) And &HFF))
        Next
    End Sub

    ''' <summary>A value as the log word: value × 10^decimals.</summary>
    Private Shared Function Code(ByVal s As Sensor, ByVal v As Double) As Integer
        Return CInt(Math.Round(Math.Max(0, v) * 10 ^ s.Point))
    End Function

    Private Shared Function UnitCode(ByVal unit As String) As Integer
        Select Case unit
            Case "vol%" : Return 0
            Case "%LEL" : Return 1
            Case "ppm" : Return 2
            Case "ppb" : Return 3
        End Select
        Return 4
    End Function

    ''' <summary>
    ''' Log header: EE EE, log no., flag, user 16, station 16, 1 byte, serial 20, interval word,
    ''' 24-byte channel blocks (tag 02+ch, or 42+ch for a bump), one skipped byte, start date,
    ''' lunch break.
    ''' </summary>
    Private Function Header(ByVal logNo As Integer, ByVal start As Date, ByVal sampling As Boolean) As List(Of Byte)
        Dim b As New List(Of Byte)
        b.Add(&HEE) : b.Add(&HEE) : PutWord(b, logNo) : b.Add(0)
        PutText(b, StoredId("XZ"), 16)
        PutText(b, StoredId("XS"), 16)
        b.Add(0)
        PutText(b, m_Serial, 20)
        PutWord(b, TREND_SECONDS)
        For ch As Integer = 0 To Count - 1
            Dim s As Sensor = m_Sensors(ch)
            If s Is Nothing Then Continue For
            PutChannel(b, If(sampling, &H42, &H2) + ch, s)
        Next
        b.Add(0)
        PutDate(b, start)
        b.Add(0)
        Return b
    End Function

    ''' <summary>24-byte channel block: tag, name 9, 1 byte, full scale, digit, unit/decimals, four alarm words.</summary>
    Private Shared Sub PutChannel(ByVal b As List(Of Byte), ByVal tag As Integer, ByVal s As Sensor)
        b.Add(CByte(tag))
        PutText(b, s.Name, 9)
        b.Add(0)
        PutWord(b, Code(s, s.FullScale))
        PutWord(b, 1)
        b.Add(CByte((UnitCode(s.Unit) << 4) Or s.Point))
        For k As Integer = 0 To 3
            PutWord(b, Code(s, s.Alarm(k)))
        Next
    End Sub

    Private Function StoredId(ByVal cmd As String) As String
        Dim v As String = ""
        If m_Store.TryGetValue(cmd & ":****", v) AndAlso v.Length > 5 Then Return v.Substring(5)
        Return ""
    End Function

    ''' <summary>Copies b to the image from addr; where a sector would be crossed, pads to it.</summary>
    Private Shared Sub Put(ByVal img As Byte(), ByVal addr As Integer, ByVal b As List(Of Byte))
        b.CopyTo(img, addr)
    End Sub
#End Region

#Region "Areas"
    ''' <summary>Power records of 0x100 bytes: count word, date, 1 = on / 0 = off.</summary>
    Private Sub WritePower(ByVal img As Byte())
        Dim addr As Integer = 0
        Dim n As Integer = 0
        For Each d As Date In m_PowerOn
            For Each ev As Integer In {1, 0}
                Dim b As New List(Of Byte)
                n += 1
                PutWord(b, n)
                PutDate(b, If(ev = 1, d, d.AddHours(2)))
                b.Add(CByte(ev))
                Put(img, addr, b)
                addr += &H100
            Next
        Next
    End Sub

    ''' <summary>Reading of channel ch at point i of the session (a small gas event in the middle).</summary>
    Private Function Reading(ByVal s As Sensor, ByVal i As Integer) As Double
        Dim bump As Double = If(i >= 25 AndAlso i < 31, 1.0, 0.0)
        Select Case s.Name
            Case "O2" : Return 20.9 - bump * 0.4
            Case "H2S" : Return bump * (2.0 + (i Mod 3))
            Case "CO" : Return 2 + (i Mod 4) + bump * 18
            Case Else : Return bump * 4
        End Select
    End Function

    ''' <summary>
    ''' One interval trend session: header, EE EE, readings (value word, 80+ch, count 1) sector by
    ''' sector with FF filling a sector's unused end, and the trailer at the start of a new sector.
    ''' </summary>
    Private Sub WriteInterval(ByVal img As Byte())
        Dim sec As New List(Of Byte)(Header(1, m_LogStart, False))
        sec.Add(&HEE) : sec.Add(&HEE)
        Dim addr As Integer = INTERVAL_SP
        For i As Integer = 0 To TREND_POINTS - 1
            For ch As Integer = 0 To Count - 1
                Dim s As Sensor = m_Sensors(ch)
                If s Is Nothing Then Continue For
                If sec.Count + 4 > SECTOR Then
                    Put(img, addr, sec) : addr += SECTOR : sec = New List(Of Byte)
                End If
                PutWord(sec, Code(s, Reading(s, i)))
                sec.Add(CByte(&H80 + ch)) : sec.Add(1)
            Next
        Next
        Put(img, addr, sec) : addr += SECTOR
        ' trailer: EE EE, log no., per channel 20+ch avg max max-date min min-date flags, '&', end date
        Dim t As New List(Of Byte)
        t.Add(&HEE) : t.Add(&HEE) : PutWord(t, 1)
        For ch As Integer = 0 To Count - 1
            Dim s As Sensor = m_Sensors(ch)
            If s Is Nothing Then Continue For
            Dim vals As New List(Of Double)
            For i As Integer = 0 To TREND_POINTS - 1 : vals.Add(Reading(s, i)) : Next
            Dim iMax As Integer = vals.IndexOf(vals.Max())
            Dim iMin As Integer = vals.IndexOf(vals.Min())
            t.Add(CByte(&H20 + ch))
            PutWord(t, Code(s, vals.Average()))
            PutWord(t, Code(s, vals(iMax))) : PutDate(t, m_LogStart.AddSeconds((iMax + 1) * TREND_SECONDS))
            PutWord(t, Code(s, vals(iMin))) : PutDate(t, m_LogStart.AddSeconds((iMin + 1) * TREND_SECONDS))
            t.Add(0)
        Next
        t.Add(AscW("&"c))
        PutDate(t, m_LogStart.AddSeconds(TREND_POINTS * TREND_SECONDS))
        Put(img, addr, t)
    End Sub

    ''' <summary>
    ''' Calibration history, one 0x100 page per run: header (tag 42+ch for a bump), 2 bytes, then
    ''' calibration records 60+ch before after LoFlag, or bump records 70+ch after before LoFlag judge.
    ''' </summary>
    Private Sub WriteCalHistory(ByVal img As Byte())
        Dim addr As Integer = CAL_SP
        Dim runs As New List(Of KeyValuePair(Of Date, String()))
        ' The last calibration the detector knows of comes first.
        Dim first As New List(Of String) From {"C"}
        Dim d0 As Date = Date.MaxValue
        For Each s As Sensor In m_Sensors
            If s Is Nothing Then Continue For
            If s.CalDate < d0 Then d0 = s.CalDate
        Next
        If m_LogStart <> Date.MinValue Then
            For Each s As Sensor In m_Sensors
                If s IsNot Nothing Then first.Add(s.Name & "," & Fmt(s, s.CalGas * 0.97) & "," & Fmt(s, s.CalGas) & ",1")
            Next
            runs.Add(New KeyValuePair(Of Date, String())(m_LogStart.AddDays(-30), first.ToArray()))
        End If
        runs.AddRange(m_History)
        Dim no As Integer = 0
        For Each run In runs
            Dim bump As Boolean = (run.Value(0) = "B")
            no += 1
            Dim b As List(Of Byte) = Header(no, run.Key.AddTicks(-(run.Key.Ticks Mod TimeSpan.TicksPerSecond)), bump)
            b.Add(0) : b.Add(0)
            For k As Integer = 1 To run.Value.Length - 1
                Dim f() As String = run.Value(k).Split(","c)
                Dim ch As Integer = m_Sensors.FindIndex(Function(x) x IsNot Nothing AndAlso x.Name = f(0))
                If ch < 0 Then Continue For
                Dim s As Sensor = m_Sensors(ch)
                Dim v1 As Double = Val(f(1)), v2 As Double = Val(f(2))
                If bump Then
                    b.Add(CByte(&H70 + ch)) : PutWord(b, Code(s, v2)) : PutWord(b, Code(s, v1)) : b.Add(0) : b.Add(CByte(If(f(3) = "1", 0, 1)))
                Else
                    b.Add(CByte(&H60 + ch)) : PutWord(b, Code(s, v1)) : PutWord(b, Code(s, v2)) : b.Add(0)
                End If
            Next
            If b.Count > SECTOR Then Continue For
            Put(img, addr, b)
            addr += SECTOR
            If addr >= CAL_SP + &H8000 Then Exit For
        Next
    End Sub
#End Region
End Class
