' Decodes a binary gas-detector log into the shared GasBase and GasLists state, then into stored
' readings and events. SetHeader reads a header at offset st. The header holds the log number,
' IDs, serial number and sampling interval, then a run of 24-byte channel blocks, an optional
' 13-byte limit block, the start time, a lunch-break byte and 12-byte secondary-scale blocks. From
' these it builds a record name and a folder, and may create that folder on disk. SetData then
' decodes one record at st, using the Interval, Dates and channel scales that SetHeader left, and
' passes readings to PutData and commands to AddEvents. Both methods take st by reference and move
' it forward, so the caller chains calls along one buffer with SetHeader first.
Imports DockingPC2.General

Partial Public Class GX6000
    Inherits BaseDevice

    '2005-01-17 帶入header資料
    Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon, ByVal typ As Integer) As Boolean
        Dim i As Integer '一般迴圈使用參數
        Dim b As Integer '作byte運算用參數
        Dim success As Boolean

        'for check localtion
        Dim Serialnum As String
        Dim MyDevice As String

        Try
            success = LoHeader(vData, st)


            ' 2005-02-23日 紀錄bin file的logNo
            GasBase.LogNo = vData(st + 2) * &H100L + vData(st + 3)


            ' User ID
            GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
            '站台 ID
            GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
            '機器序號
            GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
            ' The serial number comes from bytes 38 to 57; if checkE2string rejects it, the header
            ' is abandoned through wrongHeader.
            If Not g_ClsOther.checkE2string(GasBase.SerialNo, True, True) Then
                GoTo wrongHeader
            End If

            ' The interval is a big-endian 16-bit value at bytes 58 and 59, so bytes 01 2C give
            ' 300. Only the listed values, including the &HDDDD marker (56797), are accepted;
            ' anything else goes to wrongHeader.
            GasBase.Interval = vData(st + 58) * &H100L + vData(st + 59)
            Select Case GasBase.Interval
                Case 10, 20, 30, 60, 180, 300, 600, 5, &HDDDD
                Case Else
                    GoTo wrongHeader
            End Select

            ' The fixed part of the header is 60 bytes, so st now points at the tag of the first
            ' channel block.
            st = st + 60

            ' Consumes 24-byte channel blocks while the tag byte is in one of four ranges. The low
            ' digit minus 2 gives channel 0 to 5, so &H44 means channel 2 with Sampling 1. A tag
            ' outside the ranges leaves through another, without moving st.
            While 1
                Select Case vData(st)
                    Case &H2 To &H7 '玻玻設定值---一組24byte
                        i = vData(st) - &H2
                        GasBase.Sampling = 0
                    Case &H42 To &H47
                        i = vData(st) - &H42
                        GasBase.Sampling = 1
                    Case &H22 To &H27
                        i = vData(st) - &H22
                    Case &H32 To &H37 '累計設定值---一組24byte
                        i = vData(st) - &H32
                    Case Else
                        GoTo another
                End Select
                ' Block layout after the tag: name in bytes 1 to 9, flag byte 10, full scale 11 to
                ' 12, digit 13 to 14, format byte 15, then four limit pairs in bytes 16 to 23.
                GasLists(i).Names = Trim(logStr(vData, st + 1, 9))
                GasLists(i).AlarmLoFlag = vData(st + 10)
                b = vData(st + 15) 'LGi PGi MGi CGi UPi
                ' The sum of the four masked bits equals b And 15, the low nibble, which gives the
                ' decimal places. The next line rebuilds the high nibble the same way, so a format
                ' byte of &H23 gives Points 3 and unit code 2, "ppm".
                GasLists(i).Points = (b And 1) + (b And 2) + (b And 4) + (b And 8)
                b = IIf((b And 16) = 16, 1, 0) + IIf((b And 32) = 32, 2, 0) + IIf((b And 64) = 64, 4, 0) + IIf((b And 128) = 128, 8, 0)
                Select Case b
                    Case 0
                        GasLists(i).Units = "vol%"
                    Case 1
                        GasLists(i).Units = "%LEL"
                    Case 2
                        GasLists(i).Units = "ppm"
                    Case 3
                        GasLists(i).Units = "ppb"
                    Case 4
                        GasLists(i).Units = "%"
                    Case Else
                        GasLists(i).Units = " "
                End Select
                ' Scaled by the decimal places, so bytes 03 E8 (1000) with Points 1 give a
                ' FullScale of 100.
                GasLists(i).FullScale = CInt(vData(st + 11) * &H100L + vData(st + 12)) / (10 ^ GasLists(i).Points)
                GasLists(i).Digit = CInt(vData(st + 13) * &H100L + vData(st + 14)) / (10 ^ GasLists(i).Points)
                '警報:
                If (vData(st + 16) = &HDD And vData(st + 17) = &HDD) Then
                    ' A limit pair made of two equal marker bytes, &HDD, &HFE or &HFF, is stored
                    ' as the sentinel -121, -118 or -101 instead of a scaled number; Alarm, Stel
                    ' and Twa below follow the same rule.
                    GasLists(i).Warning = -121 '&HDDDD
                ElseIf (vData(st + 16) = &HFE And vData(st + 17) = &HFE) Then
                    GasLists(i).Warning = -118
                ElseIf (vData(st + 16) = &HFF And vData(st + 17) = &HFF) Then
                    GasLists(i).Warning = -101
                Else
                    ' Bits 0 to 3 of AlarmLoFlag choose Point_l over Points for Warning, Alarm,
                    ' Stel and Twa respectively. Point_l is only assigned later in this method, so
                    ' here it holds whatever it held before this call.
                    If GasLists(i).AlarmLoFlag And &H1 Then
                        GasLists(i).Warning = CInt(vData(st + 16) * &H100L + vData(st + 17)) / (10 ^ GasLists(i).Point_l)
                    Else
                        GasLists(i).Warning = CInt(vData(st + 16) * &H100L + vData(st + 17)) / (10 ^ GasLists(i).Points)
                    End If
                End If
                '警報:
                If (vData(st + 18) = &HDD And vData(st + 19) = &HDD) Then
                    GasLists(i).Alarm = -121 '&HDDDD
                ElseIf (vData(st + 18) = &HFE And vData(st + 19) = &HFE) Then
                    GasLists(i).Alarm = -118
                ElseIf (vData(st + 18) = &HFF And vData(st + 19) = &HFF) Then
                    GasLists(i).Alarm = -101
                Else
                    If GasLists(i).AlarmLoFlag And &H2 Then
                        GasLists(i).Alarm = CInt(vData(st + 18) * &H100L + vData(st + 19)) / (10 ^ GasLists(i).Point_l)
                    Else
                        GasLists(i).Alarm = CInt(vData(st + 18) * &H100L + vData(st + 19)) / (10 ^ GasLists(i).Points)
                    End If
                End If
                If (vData(st + 20) = &HDD And vData(st + 21) = &HDD) Then
                    GasLists(i).Stel = -121  '&HDDDD
                ElseIf (vData(st + 20) = &HFE And vData(st + 21) = &HFE) Then
                    GasLists(i).Stel = -118
                ElseIf (vData(st + 20) = &HFF And vData(st + 21) = &HFF) Then
                    GasLists(i).Stel = -101
                Else
                    If GasLists(i).AlarmLoFlag And &H4 Then
                        GasLists(i).Stel = CInt(vData(st + 20) * &H100L + vData(st + 21)) / (10 ^ GasLists(i).Point_l)
                    Else
                        GasLists(i).Stel = CInt(vData(st + 20) * &H100L + vData(st + 21)) / (10 ^ GasLists(i).Points)
                    End If
                End If
                If (vData(st + 22) = &HDD And vData(st + 23) = &HDD) Then
                    GasLists(i).Twa = -121 '&HDDDD
                ElseIf (vData(st + 22) = &HFE And vData(st + 23) = &HFE) Then
                    GasLists(i).Twa = -118
                ElseIf (vData(st + 22) = &HFF And vData(st + 23) = &HFF) Then
                    GasLists(i).Twa = -101
                Else
                    If GasLists(i).AlarmLoFlag And &H8 Then
                        GasLists(i).Twa = CInt(vData(st + 22) * &H100L + vData(st + 23)) / (10 ^ GasLists(i).Point_l)
                    Else
                        GasLists(i).Twa = CInt(vData(st + 22) * &H100L + vData(st + 23)) / (10 ^ GasLists(i).Points)
                    End If
                End If
                ' Only channels whose block appears are set Enabled here; the others keep their
                ' previous state.
                GasLists(i).Enabled = True
                st = st + 24
            End While
another:
            '氧氣
            If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
                ' Limit block: the tag &H08, &H28 or &H48 is followed by six big-endian pairs, 13
                ' bytes in all, and &HDDDD becomes -121.
                st = st + 1
                GasBase.LEL_lo = If((vData(st) = &HDD And vData(st + 1) = &HDD), -121, CInt(vData(st) * &H100L + vData(st + 1))) '下限
                st = st + 2
                GasBase.LEL_hi = If((vData(st) = &HDD And vData(st + 1) = &HDD), -121, CInt(vData(st) * &H100L + vData(st + 1))) '上限
                st = st + 2
                GasBase.ppm_lo = If((vData(st) = &HDD And vData(st + 1) = &HDD), -121, CInt(vData(st) * &H100L + vData(st + 1))) '下限
                st = st + 2
                GasBase.ppm_hi = If((vData(st) = &HDD And vData(st + 1) = &HDD), -121, CInt(vData(st) * &H100L + vData(st + 1))) '上限
                st = st + 2
                GasBase.vol_lo = If((vData(st) = &HDD And vData(st + 1) = &HDD), -121, CInt(vData(st) * &H100L + vData(st + 1))) '下限
                st = st + 2
                GasBase.vol_hi = If((vData(st) = &HDD And vData(st + 1) = &HDD), -121, CInt(vData(st) * &H100L + vData(st + 1))) '上限
                st = st + 2
            End If

            ' Skips one byte in both cases: the tag that failed to match when there was no limit
            ' block, or the byte after the block when there was one.
            st = st + 1
            '起始時間
            GasBase.Dates = logDate(vData, st)

            ' The start time is kept globally as well as in GasBase.
            g_LastDates = GasBase.Dates               '保存最後Dates ( check location )
            '2005-02-16 新增 取小時與分鐘
            MyDevice = Right("0" & vData(st), 2)
            Serialnum = Right("0" & vData(st + 1), 2)

            ' The date field is taken as 6 bytes, followed by the lunch-break byte.
            st = st + 6
            '午休設定
            GasBase.LunchBreak = vData(st)
            st = st + 1
            ' Consumes 12-byte secondary blocks tagged &H0A to &H0F: full scale in bytes 1 to 2,
            ' digit 3 to 4, format 5, change 6 to 7, factor 8 to 11. Scaling uses the block's own
            ' Point_l, decoded from the format byte as above.
            While 1
                Select Case vData(st)
                    Case &HA To &HF
                        ' When LunchBreak is 4 or 5, i is not recomputed, so the block is written
                        ' to whichever channel i last held.
                        If GasBase.LunchBreak = 4 Or GasBase.LunchBreak = 5 Then
                            '午休中或無午休
                        Else
                            i = vData(st) - &HA
                        End If
                        With GasLists(i)
                            b = vData(st + 5) 'LGi PGi MGi CGi UPi
                            .Point_l = (b And 1) + (b And 2) + (b And 4) + (b And 8)
                            b = IIf((b And 16) = 16, 1, 0) + IIf((b And 32) = 32, 2, 0) + IIf((b And 64) = 64, 4, 0) + IIf((b And 128) = 128, 8, 0)
                            Select Case b
                                Case 0 : .Unit_l = "vol%"
                                Case 1 : .Unit_l = "%LEL"
                                Case 2 : .Unit_l = "ppm"
                                Case 3 : .Unit_l = "ppb"
                                Case 4 : .Unit_l = "%"
                                Case Else : .Unit_l = " "
                            End Select
                            .FullScale_l = CType(vData(st + 1) * &H100L + vData(st + 2), Double) / (10 ^ .Point_l)
                            .Degit_l = CType(vData(st + 3) * &H100L + vData(st + 4), Double) / (10 ^ .Point_l)
                            .Change_l = CType(vData(st + 6) * &H100L + vData(st + 7), Double) / (10 ^ .Point_l)
                            ' The factor bytes are reversed into a hex string, so wire bytes 00 00
                            ' 80 3F become "3F800000". Each byte is padded to two digits before
                            ' Hex2Single converts the string.
                            Dim sLine As String = Right("00" & Hex(vData(st + 8 + 3)), 2) & Right("00" & Hex(vData(st + 8 + 2)), 2) & Right("00" & Hex(vData(st + 8 + 1)), 2) & Right("00" & Hex(vData(st + 8 + 0)), 2)
                            .Factor_l = Hex2Single(sLine)
                        End With
                        st = st + 12
                    Case Else
                        Exit While
                End Select
            End While

            ' typ picks the name prefix: 1 gives "al" (and Dcount 720), 0 gives "iv", and 3 picks
            ' by LunchBreak: below 2 "ss", 2 or 3 "lk", otherwise "bnz". The day and time of
            ' Dates, such as "05140309", follow the prefix, then the cleaned serial. Any other typ
            ' leaves Names unchanged.
            If typ = 1 Then
                '過爆次數
                GasBase.Dcount = 720
                GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 0 Then
                GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 3 Then
                If GasBase.LunchBreak < 2 Then
                    GasBase.Names = "ss" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = Serialnum & "/" & MyDevice
                ElseIf GasBase.LunchBreak < 4 Then
                    GasBase.Names = "lk" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = Serialnum & "/" & MyDevice
                Else
                    GasBase.Names = "bnz" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = Serialnum & "/" & MyDevice
                End If
            End If
            '2005-02-16 新增
            If typ = 0 Or typ = 1 Then
                ' For typ 0 and 1 the trend folder is DataLocation's main name plus "_Trend\", the
                ' cleaned serial, "\" and FolderID passed through SwitchRL. It is created only
                ' when it does not already exist.
                GasBase.FolderID = Serialnum & "/" & MyDevice
                Dim check_filePath(4) As String
                check_filePath(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                check_filePath(1) = "_Trend\"
                check_filePath(2) = ValideName(Trim(GasBase.SerialNo))
                check_filePath(3) = "\"
                check_filePath(4) = g_ClsOther.SwitchRL(GasBase.FolderID)
                If System.IO.Directory.Exists(check_filePath(0) & check_filePath(1) & check_filePath(2) & check_filePath(3) & check_filePath(4)) = False Then
                    Dim check_fileName(4) As String
                    check_fileName(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                    check_fileName(1) = "_Trend\"
                    check_fileName(2) = ValideName(Trim(GasBase.SerialNo))
                    check_fileName(3) = "\"
                    check_fileName(4) = g_ClsOther.SwitchRL(GasBase.FolderID)
                    System.IO.Directory.CreateDirectory(check_fileName(0) & check_fileName(1) & check_fileName(2) & check_fileName(3) & check_fileName(4))
                End If
            End If
            SetHeader = True
        Catch ex As Exception
            ' Any exception, for example reading past the end of vData, returns False with st left
            ' wherever parsing reached.
            SetHeader = False
        End Try
        Exit Function
wrongHeader:
        ' wrongHeader is only reached before st first moves, so st ends 92 bytes past the header
        ' start: the 60-byte fixed part, one 24-byte block and 8 more.
        st = st + (60 + 24 + 8)
        SetHeader = False
        Exit Function
    End Function
    ''' <summary>
    ''' Record layout: bytes 0 and 1 hold a value or time offset, byte 2 holds the record kind in
    ''' its high range and the channel in its low nibble, and byte 3 holds a repeat count or an
    ''' event code.
    ''' </summary>
    Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer) As Boolean
        Dim myValue As Single
        Dim tmpValue As Integer
        Dim i As Integer, j As Integer, k As Integer '一般迴圈使用參數
        Dim MSec As Integer
        Dim ppm As Integer
        Dim ms As Integer
        Dim ms_CMD As Integer
        Dim Chn As Integer '通道別
        Dim pubStr As String
        Dim timeS As Long, newDate As Date
        Dim GasAlarm As Short
        Dim successful As Boolean = False
        Dim recLen As Integer = 4

        '通道、事件、命令點、讀數點 == MSec
        MSec = (vData(st + 2) And 1) + (vData(st + 2) And 2) + (vData(st + 2) And 4) + (vData(st + 2) And 8)
        ' Any error returns False, but st still advances past the record.
        On Error GoTo LL
        ' Reading record: the same value is stored ms times. Each repeat advances the channel's
        ' TimeCount and stamps Dates plus TimeCount times Interval seconds, so with Interval 30, a
        ' count going from 4 to 5 stamps 150 seconds after the start.
        If vData(st + 2) >= &H80 Then
            '讀數點
            ms = vData(st + 3)
            For i = 1 To ms
                TimeCount(MSec) = TimeCount(MSec) + 1
                newDate = DateAdd("s", TimeCount(MSec) * GasBase.Interval, GasBase.Dates)
                ' A nonzero result from isConcentration is stored as it is; zero means the code is
                ' converted by code2ppm and scaled by the channel's Points.
                tmpValue = isConcentration(vData(st), vData(st + 1))
                If tmpValue = 0 Then
                    ppm = g_ClsOther.code2ppm(vData(st) * &H100L + vData(st + 1))
                    myValue = ppm / (10 ^ GasLists(MSec).Points)
                Else
                    myValue = tmpValue
                End If

                GasAlarm = 0 '0~15
                PutData(TimeCount(MSec), Tfno, MSec + 1, myValue, newDate, GasAlarm)
            Next
        ElseIf vData(st + 2) >= &H70 Then
            '命令點
            ms_CMD = g_ClsOther.CheckToEventValue(vData(st + 3))
            ' Command record: only event code -182 carries 16 bytes of text, which makes the
            ' record 20 bytes long.
            If ms_CMD = (-182) Then recLen = 20
            ' Channel nibble 15 addresses every channel from 0 to m_SensorCmdCount - 1; any other
            ' nibble addresses just that channel.
            If MSec = 15 Then
                Chn = 0 : j = m_SensorCmdCount - 1
            Else
                Chn = MSec : j = MSec
            End If
            'Command_CP
            For i = Chn To j
                ' Channels without a name from the header are skipped.
                If GasLists(i).Names <> "" Then
                    timeS = vData(st) * &H100L + vData(st + 1)
                    ' The command time is its own seconds offset plus the channel's current
                    ' TimeCount times Interval; command records do not advance TimeCount.
                    newDate = DateAdd("s", timeS + TimeCount(i) * GasBase.Interval, GasBase.Dates)
                    If ms_CMD = (-182) Then
                        pubStr = ""
                        ' The text occupies bytes 4 to 19, and NUL characters become spaces.
                        For k = 1 To 16
                            pubStr += Chr(vData(st + 3 + k))
                        Next
                        pubStr = Replace(pubStr, Chr(0), " ")
                    Else
                        pubStr = ""
                    End If
                    AddEvents(i, newDate, ms_CMD, GasBase.Dates, pubStr)
                    ' An event array overflow returns False.
                    If mEventCount > UBound(GasEvents) Then
                        GoTo LL
                    End If
                End If
            Next
        ElseIf vData(st + 2) >= &H50 Then
            '事件點
            ms = vData(st + 3)
            ' Event record: it is timed like a reading, but it carries an alarm bit for its
            ' channel, 2 to the channel number, so channel 2 gives 4.
            For i = 1 To ms
                TimeCount(MSec) = TimeCount(MSec) + 1
                newDate = DateAdd("s", TimeCount(MSec) * GasBase.Interval, GasBase.Dates)
                ' GasAlarm is at least 1 here, so the conversion below takes the secondary scale
                ' Point_l.
                GasAlarm = 2 ^ MSec
                tmpValue = isConcentration(vData(st), vData(st + 1))
                If tmpValue = 0 Then
                    ppm = g_ClsOther.code2ppm(vData(st) * &H100L + vData(st + 1))
                    If GasAlarm = 0 Then
                        myValue = ppm / (10 ^ GasLists(MSec).Points)
                    Else
                        myValue = ppm / (10 ^ GasLists(MSec).Point_l)
                    End If
                Else
                    myValue = tmpValue
                End If
                PutData(TimeCount(MSec), Tfno, MSec + 1, myValue, newDate, GasAlarm)
            Next
        End If
        ' Reached only when no error jumped to LL.
        successful = True
LL:
        ' A record is 4 bytes, 20 with the text of command -182, on success and on error alike.
        st = st + recLen
        SetData = successful
        Exit Function
    End Function
End Class
