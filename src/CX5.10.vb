' Decodes a downloaded binary log into the shared GasBase header and the per-slot GasLists,
' TimeCount and event buffers, and resets or refills those buffers. SetHeader, SetData and
' SetTrailer share one ByRef cursor, st, and each moves it past the bytes it used, so a log is
' read header first, then one SetData call per record, then the trailer. SetData takes its
' timestamps from the GasBase.Dates and Interval set by SetHeader and from TimeCount, which only
' ClearHeaderBuffer and setHeaderBuffer reset. Sixteen-bit fields are big-endian and scaled by
' 10^Points, and the byte pairs DDDD, FEFE and FFFF map to the fixed codes -121, -118 and -101.
Imports DockingPC2.General
Imports DockingPC2.Setting
Imports DockingPC2.BaseCommunication
Imports DockingPC2.R17


Partial Public Class CX5
    Inherits BaseDevice

    ''' <summary>
    ''' Reads one header starting at vData(st). It returns True once the header and its sensor
    ''' blocks are parsed. It returns False and moves st 88 bytes on when the serial check or the
    ''' interval check fails. When an exception occurs, it returns False and leaves st wherever the
    ''' read stopped. typ selects the name prefix and folder handling.
    ''' </summary>
    Public Function SetHeader(
        ByVal vData() As Byte,
        ByRef st As Integer,
        ByVal logOleDB As OleDbCon,
        ByVal typ As Integer) As Boolean
        ' ------------------------------------------
        ' BatchInsert:  0
        ' IntervalTrend:1
        ' Event         2
        ' LongTimeTrend:3

        Dim cntwk As Integer
        Dim lp As Integer
        Dim cntData As Integer
        Dim strDt As String
        Dim strFld As String
        Dim j As Integer
        Dim i As Integer
        Try

            ' Big-endian: bytes 0x01 and 0x2C give 1*256+44 = 300.
            GasBase.LogNo = (vData(st + 2) * 256) + vData(st + 3)
            ' A blank UserID, StationID or SerialNo becomes sixteen dashes, so later names and SQL
            ' never get a blank field.
            GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
            GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
            GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 16)) = "", "----------------", logStr(vData, st + 38, 16))
            ' These GoTo jumps run before st is advanced, so the skip at mSkip is counted from the
            ' start of the header.
            If g_ClsOther.checkE2string(GasBase.SerialNo, True, True) = False Then
                GoTo mSkip
            End If
            GasBase.Interval = (vData(st + 54) * 256) + vData(st + 55)
            ' Any interval not in this list rejects the header.
            Select Case GasBase.Interval
                Case 10, 20, 30, 60, 180, 300, 600, 5, 56797
                Case Else
                    GoTo mSkip
            End Select
            ' Sensor blocks start 56 bytes into the header.
            st = st + 56
            ' Each pass reads one 24-byte sensor block. Its tag byte, minus the base of its range,
            ' picks slot 0-5. Tags 2-7 set Sampling 0 and 66-71 set Sampling 1, while 34-39 and
            ' 50-55 leave Sampling unchanged. Any other tag ends the loop.
            While True
                Select Case vData(st)
                    Case 2 To 7
                        cntwk = vData(st) - 2
                        GasBase.Sampling = 0
                    Case 66 To 71 '0x42-0x47
                        cntwk = vData(st) - 66
                        GasBase.Sampling = 1
                    Case 34 To 39 '4 continual measuring    '0x22-0x27
                        cntwk = vData(st) - 34
                    Case 50 To 55
                        cntwk = vData(st) - 50
                    Case Else
                        Exit While
                End Select

                GasLists(cntwk).Names = Trim(logStr(vData, st + 1, 10))
                ' Byte 15 packs Points in the low nibble and the unit code in the high nibble. For
                ' example, 0x21 gives Points 1 and code 2, which is ppm.
                cntData = vData(st + 15)
                ' The sum of the four masked bits equals cntData And &HF.
                GasLists(cntwk).Points = (cntData And &H1) + (cntData And &H2) + (cntData And &H4) + (cntData And &H8)
                ' These bit tests rebuild the high nibble shifted down, the same as cntData \ 16.
                cntData = IIf((cntData And &H10) = &H10, 1, 0) +
                    IIf((cntData And &H20) = &H20, 2, 0) +
                    IIf((cntData And &H40) = &H40, 4, 0) +
                    IIf((cntData And &H80) = &H80, 8, 0)
                Select Case cntData
                    Case 0
                        GasLists(cntwk).Units = "vol%"
                    Case 1
                        GasLists(cntwk).Units = "%LEL"
                    Case 2
                        GasLists(cntwk).Units = "ppm"
                    Case 3
                        GasLists(cntwk).Units = "ppb"
                    Case 4
                        GasLists(cntwk).Units = "%"
                    Case Else
                        GasLists(cntwk).Units = " "
                End Select
                ' For example, bytes 0x03 and 0xE8 are 1000, which with Points 1 gives FullScale
                ' 100.
                GasLists(cntwk).FullScale = ((vData(st + 11) * 256 + vData(st + 12)) / (10 ^ GasLists(cntwk).Points))
                GasLists(cntwk).Digit = ((vData(st + 13) * 256 + vData(st + 14)) / (10 ^ GasLists(cntwk).Points))
                ' The four threshold pairs follow one rule. The marker pairs are tested before
                ' scaling, so they become fixed codes and are never read as numbers.
                If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                    GasLists(cntwk).Warning = (-121)
                ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                    GasLists(cntwk).Warning = (-118)
                ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                    GasLists(cntwk).Warning = (-101)
                Else
                    GasLists(cntwk).Warning = ((vData(st + 16) * 256 + vData(st + 17)) / (10 ^ GasLists(cntwk).Points))
                End If

                If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                    GasLists(cntwk).Alarm = (-121)
                ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                    GasLists(cntwk).Alarm = (-118)
                ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                    GasLists(cntwk).Alarm = (-101)
                Else
                    GasLists(cntwk).Alarm = ((vData(st + 18) * 256 + vData(st + 19)) / (10 ^ GasLists(cntwk).Points))
                End If

                If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                    GasLists(cntwk).Stel = (-121)
                ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                    GasLists(cntwk).Stel = (-118)
                ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                    GasLists(cntwk).Stel = (-101)
                Else
                    GasLists(cntwk).Stel = ((vData(st + 20) * 256 + vData(st + 21)) / (10 ^ GasLists(cntwk).Points))
                End If

                If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                    GasLists(cntwk).Twa = (-121)
                ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                    GasLists(cntwk).Twa = (-118)
                ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                    GasLists(cntwk).Twa = (-101)
                Else
                    GasLists(cntwk).Twa = ((vData(st + 22) * 256 + vData(st + 23)) / (10 ^ GasLists(cntwk).Points))
                End If

                ' ClearHeaderBuffer sets every slot to disabled, so a slot with no block in this
                ' header stays disabled.
                GasLists(cntwk).Enabled = True
                st = st + 24
            End While

            ' Consumes the tag byte that ended the loop.
            st = st + 1
            ' The next six bytes are the start time. mkDt keeps the raw bytes, and g_LastDates
            ' keeps a copy of the decoded date.
            GasBase.Dates = logDate(vData, st)
            g_LastDates = GasBase.Dates
            For cntwk = 0 To 5
                mkDt(cntwk) = vData(st + cntwk)
            Next
            Debug.Print(GasBase.Dates)

            ' Padding and then taking the right two characters gives two digits: 7 becomes "07",
            ' and 12 becomes "012", which is cut to "12". FolderID is built as the second byte, a
            ' slash, then the first byte.
            strFld = Microsoft.VisualBasic.Right("0" & CStr(vData(st)), 2) 'year
            strDt = Microsoft.VisualBasic.Right("0" & CStr(vData(st + 1)), 2) 'month

            ' After the date comes the LunchBreak byte. For typ 0 and 1 only, a TWAtype byte
            ' follows it.
            st = st + 6
            GasBase.LunchBreak = vData(st)
            st = st + 1

            ' Names is the prefix, the start time as ddHHmmss, and the serial. Only typ 1 sets
            ' Dcount. typ 3 picks its prefix from LunchBreak. typ 2 leaves Names as it was, and
            ' SetTrailer writes to the database only when Names is non-empty.
            If typ = 1 Then
                GasBase.Dcount = 720
                GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                GasBase.TWAtype = vData(st)
                st = st + 1
            ElseIf typ = 0 Then
                GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                GasBase.TWAtype = vData(st)
                st = st + 1
            ElseIf typ = 3 Then
                If (GasBase.LunchBreak < 2) Then
                    GasBase.Names = "ss" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = strDt & "/" & strFld
                Else
                    GasBase.Names = "lk" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = strDt & "/" & strFld
                End If
            Else
            End If

            If typ = 0 Or typ = 1 Then
                GasBase.FolderID = strDt & "/" & strFld
                ' The trend folder is the main name of DataLocation plus "_Trend\", the serial and
                ' the switched FolderID. It is created when it does not exist.
                If Not IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                    IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                End If
            End If

            SetHeader = True
        Catch ex As Exception
            SetHeader = False
            Exit Function
        End Try
        Return True
mSkip:
        ' 56 + 24 + 8 = 88 bytes, measured from the header start, because st was not advanced
        ' before the jump.
        st = st + 56 + 24 + 8
        Return False
    End Function

    ''' <summary>
    ''' Decodes one record of 4 bytes, or 20 for event -182. In byte 2, a value below 0x80 marks a
    ''' trend record and a higher value marks an event record, and the low nibble gives the sensor
    ''' slot. It returns True on success. It returns False on a trapped error or on event-buffer
    ''' overflow, and st still advances in both of those cases.
    ''' </summary>
    Public Function SetData(
        ByVal vData() As Byte,
        ByRef st As Integer,
        ByVal logOleDB As OleDbCon,
        ByVal Tfno As Integer) As Boolean

        Dim sqlStr As String
        Dim i As Integer
        Dim cyc As Integer
        Dim lp As Integer
        Dim lp2 As Integer
        Dim cntwk As Integer
        Dim cntwk1 As Integer
        Dim pp As Integer
        Dim Clmn As Integer
        Dim pp2 As Integer
        Dim CntSt As String
        Dim dic As Object
        Dim recLen As Integer = 4
        SetData = False
        ' The low nibble: 0x83 gives slot 3, and 0x8F gives 15, which means every sensor.
        cntwk = (vData(st + 2) And &H1) + (vData(st + 2) And &H2) + (vData(st + 2) And &H4) + (vData(st + 2) And &H8)
        On Error GoTo mSkip
        If vData(st + 2) < &H80 Then
            ' In a trend record, byte 3 is a repeat count: the same two-byte value is stored that
            ' many times, one interval apart. For example, with Interval 10 and TimeCount at 4, a
            ' count of 2 writes points 5 and 6 at Dates+50 s and Dates+60 s. A count of 0 writes
            ' nothing.
            For lp = 1 To vData(st + 3)
                Dim dd As Long
                Dim dt As Date
                Dim cd As Integer
                TimeCount(cntwk) = TimeCount(cntwk) + 1
                dt = DateAdd("s", TimeCount(cntwk) * GasBase.Interval, GasBase.Dates)
                ' A result of 0 means a plain reading, which is converted and scaled. Any other
                ' result is stored as-is in place of a value.
                cd = isConcentration(vData(st), vData(st + 1))
                If cd = 0 Then
                    dd = (vData(st) * 256 + vData(st + 1))
                    cyc = g_ClsOther.code2ppm(dd)
                    Dim ee As Single
                    ee = cyc / (10 ^ GasLists(cntwk).Points)
                    ' PutData receives the sensor number as 1-based, slot plus 1.
                    PutData(TimeCount(cntwk), Tfno, cntwk + 1, ee, dt, 0)
                Else
                    PutData(TimeCount(cntwk), Tfno, cntwk + 1, cd, dt, 0)
                End If
            Next
        Else
            Dim str1 As String
            Dim lb As Integer
            Dim lc As Integer
            ' Byte 3 carries the event code.
            cyc = g_ClsOther.CheckToEventValue(vData(st + 3))
            If cyc = -182 Then recLen = 20
            ' Slot 15 sends the event to slots 0 through m_SensorCmdCount-1. Slots with no name
            ' are skipped.
            If cntwk = 15 Then
                lb = 0
                lc = m_SensorCmdCount - 1
            Else
                lb = cntwk
                lc = cntwk
            End If
            For lp2 = lb To lc
                If Not GasLists(lp2).Names = "" Then
                    Dim dd As Long
                    Dim dt As Date
                    dd = (vData(st)) * 256 + vData(st + 1)
                    ' Bytes 0-1 are an offset in seconds, added after that sensor's samples so
                    ' far. For example, an offset of 5 with TimeCount 3 and Interval 10 gives
                    ' Dates+35 s.
                    dt = DateAdd("s", (dd + TimeCount(lp2) * GasBase.Interval), GasBase.Dates)
                    ' Event code -182 carries 16 bytes of text after the record. Nulls are turned
                    ' into spaces, and st skips those bytes at mSkip.
                    If cyc = -182 Then
                        str1 = ""
                        For i = 1 To 16
                            str1 = str1 & Chr(vData(st + 3 + i))
                        Next
                        str1 = Replace(str1, vbNullChar, " ")
                    Else
                        str1 = ""
                    End If
                    AddEvents(lp2, dt, cyc, GasBase.Dates, str1)
                    ' Once the event count passes the upper bound of GasEvents, decoding stops
                    ' with False.
                    If mEventCount > UBound(GasEvents) Then
                        GoTo mSkip
                    End If
                End If
            Next
        End If
        SetData = True
mSkip:
        ' Every data record is 4 bytes, 20 with the text of event -182, and this step runs on both
        ' the success and the error path.
        st = st + recLen

    End Function

    ''' <summary>
    ''' Skips 4 bytes and reads 19-byte summary blocks until tag 38 or 102. It then reads the close
    ''' time and writes each sensor's summary to T_LOG_HEAD. No return value is assigned.
    ''' </summary>
    Public Function SetTrailer(
        ByVal vData() As Byte,
        ByRef st As Integer,
        ByVal logOleDB As OleDbCon) As Boolean
        Dim strSql As String
        Dim cntwk As Integer
        st = st + 4 'skip 4 byte
        Dim i As Integer
        While True
            ' Tags 32-37 and 96-101 pick the slot. The terminator tag is consumed by st + 1 below.
            Select Case vData(st)
                Case 32 To 37 '0x20 - 0x25
                    cntwk = vData(st) - 32
                Case 96 To 101 '0x60 - 0x65
                    cntwk = vData(st) - 96
                Case 38, 102
                    Exit While
            End Select

            ' Uses the same marker mapping as the header thresholds. Avr is at offset 1, Max at 3,
            ' Min at 11, and the block is 19 bytes long.
            If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
                GasLists(cntwk).Avr = (-121)
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(cntwk).Avr = (-118)
            ElseIf vData(st + 1) = &HFF And vData(st + 2) = &HFF Then
                GasLists(cntwk).Avr = (-101)
            Else
                GasLists(cntwk).Avr = ((vData(st + 1) * 256 + vData(st + 2)) / (10 ^ GasLists(cntwk).Points))
            End If

            If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
                GasLists(cntwk).Max = (-121)
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(cntwk).Max = (-118)
            ElseIf vData(st + 3) = &HFF And vData(st + 4) = &HFF Then
                GasLists(cntwk).Max = (-101)
            Else
                GasLists(cntwk).Max = ((vData(st + 3) * 256 + vData(st + 4)) / (10 ^ GasLists(cntwk).Points))
            End If

            ' MaxDate is six date bytes from offset 5. DDDD in the first two bytes gives the
            ' 1900-01-01 placeholder.
            If Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD) Then
                GasLists(cntwk).MaxDate = (logDate(vData, st + 5))
            Else
                GasLists(cntwk).MaxDate = #1/1/1900#
            End If

            If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
                GasLists(cntwk).Min = (-121)
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(cntwk).Min = (-118)
            ElseIf vData(st + 11) = &HFF And vData(st + 12) = &HFF Then
                GasLists(cntwk).Min = (-101)
            Else
                GasLists(cntwk).Min = ((vData(st + 11) * 256 + vData(st + 12)) / (10 ^ GasLists(cntwk).Points))
            End If

            ' MinDate is six bytes from offset 13 and follows the same placeholder rule.
            If Not (vData(st + 13) = &HDD And vData(st + 14) = &HDD) Then
                GasLists(cntwk).MinDate = (logDate(vData, st + 13))
            Else
                GasLists(cntwk).MinDate = #1/1/1900#
            End If

            st = st + 19
        End While

        st = st + 1

        ' A DDDD close time leaves Last at the placeholder and leaves Dates unchanged.
        If vData(st) = &HDD And vData(st + 1) = &HDD Then
            GasBase.Last = #1/1/1900#
        Else
            GasBase.Last = logDate(vData, st)
            ' With Sampling 1 (header tags 66-71), Dates is recomputed as one interval before
            ' Last. Timestamps already written by SetData keep the old base.
            If GasBase.Sampling = 1 Then
                GasBase.Dates = GasBase.Last.AddSeconds(-GasBase.Interval)
            End If
        End If
        st = st + 6

        ' Only slots that are both enabled and CanInsert are updated. Each row is matched on ID,
        ' serial, 1-based sensor number and SAM_ID. SAM_COUNT is that slot's TimeCount plus the
        ' shared cntEvent.
        If Not GasBase.Names = "" Then
            Dim i1 As Integer
            For i1 = 1 To m_SensorDataCount
                If GasLists(i1 - 1).Enabled Then
                    If GasLists(i1 - 1).CanInsert = True Then
                        strSql = "UPDATE T_LOG_HEAD SET "
                        strSql = strSql & " SAM_COUNT = " & TimeCount(i1 - 1) + cntEvent
                        strSql = strSql & ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(i1 - 1).Avr)
                        strSql = strSql & ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(i1 - 1).Min)
                        strSql = strSql & ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(i1 - 1).Max)
                        strSql = strSql & ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(i1 - 1).MinDate)
                        strSql = strSql & ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(i1 - 1).MaxDate)
                        strSql = strSql & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                        strSql = strSql & " WHERE ID = " & logOleDB.Val2SqlStr(ID)
                        strSql = strSql & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                        strSql = strSql & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(i1)
                        strSql = strSql & " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)
                        logOleDB.ExecuteSql(strSql)
                    End If
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Resets the header first, then sets every GasEvents entry to -101 and 1900-01-01.
    ''' </summary>
    Private Sub ClearIntervalBuffer()
        Dim i As Integer
        Call ClearHeaderBuffer()
        For i = 0 To GasEvents.Length - 1
            GasEvents(i).SeqNo = 0
            GasEvents(i).BaseDate = (#1/1/1900#)
            GasEvents(i).Dates = (#1/1/1900#)
            GasEvents(i).Gas1Event = (-101)
            GasEvents(i).Gas2Event = (-101)
            GasEvents(i).Gas3Event = (-101)
            GasEvents(i).Gas4Event = (-101)
            GasEvents(i).Gas5Event = (-101)
            GasEvents(i).Gas6Event = (-101)
        Next
    End Sub

    ''' <summary>
    ''' Resets mDataCount and every GasDatas entry.
    ''' </summary>
    Private Sub ClearEventBuffer()
        Dim i As Integer
        mDataCount = (0)
        For i = 0 To UBound(GasDatas)
            GasDatas(i).SeqNo = 0
            GasDatas(i).Events = (-101)
            GasDatas(i).GasNo = (-101)
            GasDatas(i).Dates = (#1/1/1900#)
        Next
    End Sub

    ''' <summary>
    ''' Clears rows 0 to 2 of GasDataHist across all columns. SeqNo starts at -1 here, not 0 as in
    ''' the other buffers.
    ''' </summary>
    Private Sub ClearHistBuffer()
        Dim i As Integer
        Dim j As Integer
        mCount = (0)
        For i = 0 To 2
            For j = 0 To UBound(GasDataHist, 2)
                GasDataHist(i, j).SeqNo = (-1)
                GasDataHist(i, j).Before = (-101)
                GasDataHist(i, j).After = (-101)
                GasDataHist(i, j).Judge = 0
                GasDataHist(i, j).Digit = 0
                GasDataHist(i, j).FullScale = 0
                GasDataHist(i, j).GasName = ("")
                GasDataHist(i, j).unit = ("")
                GasDataHist(i, j).Ratio = (-101)
                GasDataHist(i, j).LunchBreak = (-101)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Must run before SetHeader for a new log. SetHeader overwrites only the slots that have
    ''' blocks and never resets TimeCount, cntEvent or the event counters.
    ''' </summary>
    Private Sub ClearHeaderBuffer()
        Dim i As Integer
        GasBase.LogNo = (0)
        GasBase.Names = ("")
        GasBase.Dates = (#1/1/1900#)
        GasBase.Last = (#1/1/1900#)
        GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 16)
        GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.FolderID = ""
        GasBase.Interval = 0
        GasBase.Sampling = 0
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0

        ' Every slot is disabled and given the -101 and 1900-01-01 empty values, and its TimeCount
        ' returns to 0.
        For i = 0 To GasLists.Length - 1
            With GasLists(i)
                .Names = ""
                .FullScale = (-101)
                .Digit = (-101)
                .Points = (-101)
                .Units = ""
                .Avr = (-101)
                .Max = (-101)
                .Min = (-101)
                .MaxDate = (#1/1/1900#)
                .MinDate = (#1/1/1900#)
                .Enabled = False
                .Warning = (-101)
                .Alarm = (-101)
                .Stel = (-101)
                .Twa = (-101)
            End With
            TimeCount(i) = 0
        Next
        cntEvent = 0
        curDate = (#1/1/1900#)
        mUnitEventCount = 0
        mEventCount = 0
        g_LastDates = (#1/1/1900#)
    End Sub

    Private Sub ClearSettingBuffer()
        Dim i As Integer
        mSettingCnt = (0)
        For i = 0 To UBound(SettingDatas)
            SettingDatas(i).SeqNo = 0
            SettingDatas(i).ChangeDate = (#1/1/1900#)
            SettingDatas(i).Pno = ("")
            SettingDatas(i).SettingData = ("")
        Next
    End Sub

    ''' <summary>
    ''' Fills the header from the instrument's current settings rather than from log bytes: LogNo is
    ''' -1 and both times are Now. ch2port maps a slot to a port, and -1 marks an absent sensor,
    ''' which gets the empty values. g_LastDates is left unchanged.
    ''' </summary>
    Friend Overrides Sub setHeaderBuffer()
        Dim i As Integer
        Dim no As Integer

        With GasBase
            .LogNo = (-1) 'BaseLog
            .Names = ("")
            .Dates = (Now)
            .Last = (Now)
            .SerialNo = SerialNumber.Read
            .StationID = Station
            .UserID = User
            .FolderID = ""
            .Interval = IntervalTrendCycle.Read 'Interval
            .Sampling = 0
            .Dcount = 0
            .LunchBreak = 0
            .TWAtype = 0
        End With

        For i = 0 To GasLists.Length - 1
            With GasLists(i)
                no = ch2port(i)
                If no <> -1 Then
                    .Names = (Name.Read.Data(no))
                    .FullScale = (FullScale.Read.Data(no))
                    .Digit = (Digit.Read.Data(no))
                    .Points = (Point.Read.Point(no))
                    .Units = g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(no)))
                    .Warning = (FirstAlarm.Read.SensorValue(no))
                    .Alarm = (SecondAlarm.Read.SensorValue(no))
                    .Stel = (STELAlarm.Read.SensorValue(no))
                    .Twa = (TWAAlarm.Read.SensorValue(no))
                    .Enabled = (True)
                Else
                    .Names = ("")
                    .FullScale = (-101)
                    .Digit = (-101)
                    .Points = (-101)
                    .Units = ("")
                    .Warning = (-101)
                    .Alarm = (-101)
                    .Stel = (-101)
                    .Twa = (-101)
                    .Enabled = (False)
                End If
                .Avr = (-101)
                .Max = (-101)
                .Min = (-101)
                .MaxDate = (#1/1/1900#)
                .MinDate = (#1/1/1900#)
            End With
            TimeCount(i) = 0
        Next
        cntEvent = 0
        curDate = (#1/1/1900#)
        mUnitEventCount = 0
        mEventCount = 0
    End Sub

    ''' <summary>
    ''' Stores the result in column 0 of the GasDataHist row chosen by ch2port(gasNo). An unmapped
    ''' gasNo is ignored, and loflag is not read.
    ''' </summary>
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single, ByVal loflag As Short)

        Dim no As Integer

        no = ch2port(gasNo)
        If no <> -1 Then
            GasDataHist(no, 0).After = after_result
            GasDataHist(no, 0).Before = defore_concentration
            GasDataHist(no, 0).Judge = judge
        End If

    End Sub

End Class
