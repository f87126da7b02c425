' Stands in for: the GX-6000 flash areas of one gas event, in the layout DownloadLogs parses:
' the alarm trend (0x10000, area 0: header, then 720 records of 16 bytes from +0x180), the alarm
' events of that event (0x50000: header, 2 bytes, 70+ch code pairs, FF) and two snapshots
' (0x30000, records of 0x100: header, 2 bytes, six value word + flag slots); the detector of
' cradle 1 adds a leak-check snapshot (lunch break 2) and a benzene record (lunch break 4), taken
' in a power session of their own before the logged one.
Partial Public Class Detector
    Private Const ALARM_SP As Integer = &H10000
    Private Const ALARM_GAP As Integer = &H180
    Private Const ALARM_RECORDS As Integer = 720
    Private Const ALARM_SECONDS As Integer = 5
    Private Const EVENT_SP As Integer = &H50000
    Private Const SNAP_SP As Integer = &H30000

    ''' <summary>The moment of the gas event: in the middle of the interval session's small bump.</summary>
    Private ReadOnly Property AlarmTime() As Date
        Get
            Return m_LogStart.AddMinutes(27)
        End Get
    End Property

    Private ReadOnly Property HasLeakAndBenzene() As Boolean
        Get
            Return m_Is6000 AndAlso m_Serial.Trim() = "GX6K1001"
        End Get
    End Property

    ''' <summary>The three areas; all need the logged session (nothing after a log clear).</summary>
    Private Sub WriteGasEvent(ByVal img As Byte())
        If m_LogStart = Date.MinValue Then Exit Sub
        WriteAlarmTrend(img)
        WriteAlarmEvents(img)
        WriteSnapshots(img)
    End Sub

    ''' <summary>Reading of a sensor t seconds from the alarm: a peak of 2 minutes, rising and falling over a minute.</summary>
    Private Function EventReading(ByVal s As Sensor, ByVal t As Integer) As Double
        Dim f As Double
        If t < -60 OrElse t > 180 Then
            f = 0
        ElseIf t < 0 Then
            f = (t + 60) / 60.0
        ElseIf t <= 120 Then
            f = 1
        Else
            f = (180 - t) / 60.0
        End If
        Select Case s.Name
            Case "O2" : Return 20.9 - f * 1.8
            Case "H2S" : Return f * 8.0
            Case "CO" : Return 2 + f * 58
            Case Else : Return f * 12
        End Select
    End Function

    ''' <summary>Header with the alarm trend's interval word (5 seconds) in place of the interval session's.</summary>
    Private Function EventHeader(ByVal logNo As Integer, ByVal start As Date) As List(Of Byte)
        Dim b As List(Of Byte) = Header(logNo, start, False)
        b(58) = 0 : b(59) = CByte(ALARM_SECONDS)
        Return b
    End Function

    ''' <summary>
    ''' Alarm trend area 0: header (log no. 0 = area) at its start; from +0x180 720 records
    ''' `0, channel mask, six value words (FF FF for no sensor), status 0, 0`, record 361 at the alarm.
    ''' </summary>
    Private Sub WriteAlarmTrend(ByVal img As Byte())
        Put(img, ALARM_SP, EventHeader(0, AlarmTime))
        Dim mask As Integer = 0
        For ch As Integer = 0 To Count - 1
            If m_Sensors(ch) IsNot Nothing Then mask = mask Or (1 << ch)
        Next
        Dim b As New List(Of Byte)
        For k As Integer = 0 To ALARM_RECORDS - 1
            Dim t As Integer = (k - 360) * ALARM_SECONDS
            b.Add(0) : b.Add(CByte(mask))
            For ch As Integer = 0 To 5
                Dim s As Sensor = If(ch < Count, m_Sensors(ch), Nothing)
                If s Is Nothing Then
                    b.Add(&HFF) : b.Add(&HFF)
                Else
                    PutWord(b, Code(s, EventReading(s, t)))
                End If
            Next
            b.Add(0) : b.Add(0)
        Next
        Put(img, ALARM_SP + ALARM_GAP, b)
    End Sub

    ''' <summary>
    ''' Alarm events of the gas event: header, 2 bytes, then `70+ch, code` pairs (0 warning,
    ''' 1 alarm) for each sensor whose peak passed its levels (O2: below the first), FF.
    ''' </summary>
    Private Sub WriteAlarmEvents(ByVal img As Byte())
        Dim b As List(Of Byte) = EventHeader(1, AlarmTime)
        b.Add(0) : b.Add(0)
        For ch As Integer = 0 To Count - 1
            Dim s As Sensor = m_Sensors(ch)
            If s Is Nothing Then Continue For
            Dim v As Double = EventReading(s, 0)
            For lvl As Integer = 0 To 1
                Dim hit As Boolean = If(s.Name = "O2" AndAlso lvl = 0, v <= s.Alarm(lvl), s.Alarm(lvl) > 0 AndAlso v >= s.Alarm(lvl))
                If hit Then b.Add(CByte(&H70 + ch)) : b.Add(CByte(lvl))
            Next
        Next
        b.Add(&HFF)
        Put(img, EVENT_SP, b)
    End Sub

    ''' <summary>
    ''' Two snapshots taken by the user: before the gas event and at its peak. Each: header
    ''' (lunch break 0 = normal snapshot), 2 bytes, six slots `value word, flag` (FF FF for no sensor).
    ''' </summary>
    Private Sub WriteSnapshots(ByVal img As Byte())
        Dim n As Integer = 0
        For Each t As Integer In {-600, 30}
            Dim b As List(Of Byte) = EventHeader(n + 1, AlarmTime.AddSeconds(t))
            b.Add(0) : b.Add(0)
            For ch As Integer = 0 To 5
                Dim s As Sensor = If(ch < Count, m_Sensors(ch), Nothing)
                If s Is Nothing Then
                    b.Add(&HFF) : b.Add(&HFF)
                Else
                    PutWord(b, Code(s, EventReading(s, t)))
                End If
                b.Add(0)
            Next
            Put(img, SNAP_SP + n * SECTOR, b)
            n += 1
        Next
        If HasLeakAndBenzene Then
            Put(img, SNAP_SP + n * SECTOR, LeakRecord(n + 1))
            Put(img, SNAP_SP + (n + 1) * SECTOR, BenzeneRecord(n + 2))
        End If
    End Sub

    ''' <summary>
    ''' Leak check in PEAK mode (lunch break 2): the download reads only slots 1 and 4, here H2S
    ''' 3.6 ppm and CO 42 ppm; the other slots FF FF.
    ''' </summary>
    Private Function LeakRecord(ByVal logNo As Integer) As List(Of Byte)
        Dim b As List(Of Byte) = EventHeader(logNo, m_LogStart.AddMinutes(-210))
        b(b.Count - 1) = 2
        b.Add(0) : b.Add(0)
        For ch As Integer = 0 To 5
            Select Case ch
                Case 0 : PutWord(b, Code(m_Sensors(0), 3.6))
                Case 3 : PutWord(b, Code(m_Sensors(3), 42))
                Case Else : b.Add(&HFF) : b.Add(&HFF)
            End Select
            b.Add(0)
        Next
        Return b
    End Function

    ''' <summary>
    ''' Benzene record (lunch break 4 = value): a header with the one channel block of a benzene
    ''' sensor in place 5 (C6H6, 0-10.00 ppm), 2 bytes, its value word 0.42 ppm and flag in slot 1.
    ''' </summary>
    Private Function BenzeneRecord(ByVal logNo As Integer) As List(Of Byte)
        Dim s As New Sensor With {.Name = "C6H6", .Unit = "ppm", .FullScale = 10, .Point = 2, .Alarm = {1, 2.5, 2.5, 0.5}}
        Dim b As List(Of Byte) = EventHeader(logNo, m_LogStart.AddMinutes(-200))
        b.RemoveRange(60, b.Count - 68)
        Dim blk As New List(Of Byte)
        PutChannel(blk, &H2 + 4, s)
        b.InsertRange(60, blk)
        b(b.Count - 1) = 4
        b.Add(0) : b.Add(0)
        PutWord(b, Code(s, 0.42)) : b.Add(0)
        Return b
    End Function
End Class
