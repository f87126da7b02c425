' Reads alarm and trouble event records from a binary flash dump and stores them in the log
' database, and also decodes alarm trend samples and writes their header row. AlarmEventFileRead
' and TroubleEventFileRead open a sub-transaction, ask getPntAds for a position and a flag, and
' then scan the event sector in one or two passes through their _sub readers. Each reader picks
' out records that start with two 0xEE bytes, parses them into GasBase and GasDatas through
' SetHeader and SetEventData, and then calls the insert routine. The parsers and inserters share
' mDataCount, GasBase and GasLists, so a record must be parsed before it is inserted. All SQL is
' built by concatenating strings, with single quotes doubled and dates wrapped in # delimiters.
Option Strict Off
Option Explicit On

Imports DockingPC2.General

Partial Public Class CX5
    Inherits BaseDevice

    ''' <summary>
    ''' Decodes one alarm trend sample for two channels and passes each value to PutData. It
    ''' advances the caller's cursor st by 6 bytes: 2 for the mask and 4 for the two values. It
    ''' always returns True.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Long, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim tmp As Single
        Dim tmp2 As Integer
        Dim n As Integer, m As Long
        Dim ads As Integer
        Dim sDate As Date
        Dim chk As Integer
        ' The byte at st+1 is a channel mask in which bit n enables channel n. For example, a mask
        ' of 2 enables only channel 1.
        tmp2 = vData(st + 1)
        st = st + 2
        n = 0
        ' The loop runs exactly twice, with ads = st and ads = st+2, and reads one 2-byte value
        ' per channel. n counts 0 and then 1.
        For ads = st To st + 4 - 1 Step 2
            TimeCount(n) = Apnt + LG_ALARM_RECORD / 2 + 1
            ' The sample time is the log start plus Apnt intervals in seconds. For example, Apnt 3
            ' with Interval 10 gives 30 seconds after GasBase.Dates.
            sDate = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
            ' Not (x <> y) reduces to x = y, so this tests whether bit n of the mask is set. If
            ' the channel is disabled or its bit is clear, the value is stored as -101.
            If GasLists(n).Enabled And (Not ((tmp2 And System.Math.Pow(2, n)) <> System.Math.Pow(2, n))) Then
                ' When isConcentration returns a nonzero code, that code is stored instead of a
                ' reading.
                chk = isConcentration(vData(ads), vData(ads + 1))
                If chk = 0 Then
                    If GasLists(n).Points <> -101 Then
                        ' The value is big-endian, high byte times 256 plus the low byte, so bytes
                        ' 0x01 0x2C give 300 before code2ppm is applied. The result is scaled down
                        ' by 10^Points, so m = 1234 with Points = 2 gives 12.34.
                        m = g_ClsOther.code2ppm(vData(ads) * &H100 + vData(ads + 1))
                        tmp = m / System.Math.Pow(10, GasLists(n).Points)
                    Else
                        tmp = -101
                    End If
                Else
                    tmp = chk
                End If
            Else
                tmp = -101
            End If
            ' Channels are passed 1-based (n + 1) to PutData.
            PutData(TimeCount(n), Tfno, n + 1, tmp, sDate, 0)
            n = n + 1
        Next ads
        st = st + 4
        Return True
    End Function
    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)
        Dim fname As String
        Dim funo As Integer
        ' The header row is written only when CheckDuplicate returns a negative value, meaning no
        ' matching header exists.
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) < 0 Then
            Dim isron As Boolean
            isron = Not (GasBase.Names = String.Empty)
            If isron Then
                ' The path is the main name of the data location plus "_Trend\", then the serial
                ' number, the folder ID and the log name, ending in ".Das".
                fname = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Das"

                funo = FreeFile()
                FileOpen(funo, fname, OpenMode.Binary, OpenAccess.Read)
                ' Dcount is the file size in 34-byte records, corrected by the event counters. For
                ' example, 3400 bytes with mEventCount 5 and mUnitEventCount 2 gives 100 + 5 - 2 =
                ' 103.
                GasBase.Dcount = (LOF(funo) / 34 + mEventCount - mUnitEventCount)
                FileClose(funo)
            End If
            Dim strRead As String
            Dim n As System.Object
            ' The next SeqNo is MAX + 1. On an empty table MAX returns DBNull, so numbering starts
            ' at 1.
            strRead = "SELECT MAX(SEQNO)+1"
            strRead += " FROM Log_Head"
            n = logOleDB.SelectSqlScalar(strRead)
            Dim Rno As Long
            If n Is DBNull.Value Then
                Rno = 1
            Else
                Rno = CLng(n)
            End If
            Dim strCmd As String
            ' The column list names only Gas1 and Gas2, and the loop below emits 15 values per
            ' sensor. SensorCount must therefore be 2 for the value count to match.
            strCmd = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,TWAtype,"
            strCmd &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit," _
                        & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa," _
                        & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit," _
                        & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa" _
                        & ") Values ("
            strCmd = strCmd & Rno & ","
            ' Single quotes are doubled to escape them, and an empty name is written as a single
            ' space.
            strCmd = strCmd & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates are formatted with LocaleDateFormat and wrapped in # delimiters as date
            ' literals.
            strCmd = strCmd + "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strCmd = strCmd + "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            strCmd = strCmd + "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strCmd = strCmd + "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strCmd = strCmd + "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' Types 2 marks this trend header, while InsertAlarmEvent writes Types 5.
            strCmd = strCmd & 2 & ","
            strCmd = strCmd & "'CX-5',"
            strCmd = strCmd & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            strCmd = strCmd & GasBase.Interval & ","
            strCmd = strCmd & GasBase.Sampling & ","
            strCmd = strCmd & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            strCmd = strCmd & GasBase.Dcount & ","
            strCmd = strCmd & GasBase.LunchBreak & ","
            strCmd = strCmd & GasBase.TWAtype & ","
            Dim Gas_No As Integer
            For Gas_No = 0 To SensorCount - 1
                strCmd = strCmd & "'" & IIf(Len(GasLists(Gas_No).Names) > 0, Replace(GasLists(Gas_No).Names, "'", "''"), " ") & "','" _
                & GasLists(Gas_No).FullScale & "','" _
                & GasLists(Gas_No).Digit & "',"
                strCmd = strCmd & IIf(GasLists(Gas_No).Enabled, "True", "False") & ","
                strCmd = strCmd & GasLists(Gas_No).Points & ",'" _
                & IIf(Len(GasLists(Gas_No).Units) > 0, Replace(GasLists(Gas_No).Units, "'", "''"), " ") & "',"
                strCmd = strCmd & "'" & GasLists(Gas_No).Max & "','" _
                    & GasLists(Gas_No).Avr & "','" _
                    & GasLists(Gas_No).Min & "',"
                strCmd = strCmd & "#" & Format(GasLists(Gas_No).MaxDate, LocaleDateFormat) & "#,#" _
                    & Format(GasLists(Gas_No).MinDate, LocaleDateFormat) & "#,'" _
                    & GasLists(Gas_No).Warning & "','" _
                    & GasLists(Gas_No).Alarm & "','" _
                    & GasLists(Gas_No).Stel & "','" _
                    & GasLists(Gas_No).Twa & "'"
                ' Only the last sensor closes the VALUES list with ");". Earlier sensors append a
                ' comma.
                strCmd = strCmd & IIf(Gas_No = (SensorCount - 1), ");", ",")
            Next Gas_No
            logOleDB.ExecuteSql(strCmd)
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 on success, the first nonzero code from a pass, or -9 on an exception. Every
    ''' failure rolls back the sub-transaction started here.
    ''' </summary>
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim tmp As Integer
        Dim istr As Boolean
        Try
            logOleDB.Begin()
            ' getPntAds fills tmp with a position inside the sector and sets istr to say whether
            ' the part after it must also be read.
            getPntAds(fpath, 9, tmp, istr)
            If istr Then
                ' When istr is set, the first pass runs from tmp to the sector end and the second
                ' from the sector start to tmp - 1. The records are therefore read in that rotated
                ' order.
                AlarmEventFileRead = AlarmEventFileRead_sub(logOleDB, fpath, tmp, EventAlarmSectorSp + EventAlarmSectorSz - 1)
                If AlarmEventFileRead <> 0 Then
                    logOleDB.RollbackSubTrans()
                    Return AlarmEventFileRead
                End If
            End If
            AlarmEventFileRead = AlarmEventFileRead_sub(logOleDB, fpath, EventAlarmSectorSp, tmp - 1)
            If AlarmEventFileRead <> 0 Then
                logOleDB.RollbackSubTrans()
                Return AlarmEventFileRead
            End If
            ' The sub-transaction is committed only after both passes return 0.
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Scans addresses sp to ep in steps of LG_ALARM_EVENT_SZ. It returns 0 on success or -9 if
    ''' reading or inserting throws. When ep &lt; sp, as when tmp equals the sector start, the loop
    ''' body never runs.
    ''' </summary>
    Private Function AlarmEventFileRead_sub(ByVal logOleDB As OleDbCon, ByVal fpath As String, ByVal sp As Integer, ByVal ep As Integer) As Integer
        Dim funo As Integer
        Dim ads As Long
        Dim getBuff() As Byte
        Dim tmp2 As Long
        Dim p As Integer
        Try
            funo = FreeFile()
            FileOpen(funo, fpath, OpenMode.Binary, OpenAccess.Read)
            ClearEventBuffer()
            For ads = sp To ep Step LG_ALARM_EVENT_SZ
                ' The sleep and DoEvents keep the UI responsive, but they add at least 10 ms per
                ' record.
                Threading.Thread.Sleep(10)
                Application.DoEvents()
                getBuff = getFlashDump(funo, ads, LG_ALARM_EVENT_SZ)
                ' Only records beginning with 0xEE 0xEE are parsed. Other slots are skipped.
                If (getBuff(0) = &HEE) And (getBuff(1) = &HEE) Then
                    tmp2 = getBuff(2) * &H100 + getBuff(3)
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    p = 0
                    ' The header is parsed from offset 0, then p moves 2 further before
                    ' SetEventData reads the gas byte and the event byte.
                    SetHeader(getBuff, p, logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)
                    p = p + 2
                    SetEventData(getBuff, p, logOleDB)
                End If
                ' The insert runs whenever mDataCount is positive, including for slots without the
                ' marker. The count(*) check in InsertAlarmEvent keeps a repeated event from being
                ' inserted twice.
                If mDataCount > 0 Then
                    InsertAlarmEvent(logOleDB)
                End If
            Next ads
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        Finally
            ' The file is closed on both the success path and the exception path.
            FileClose(funo)
        End Try
    End Function
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            ' The gas number is the byte's offset from g_CH1Gas_Val, so a byte equal to
            ' g_CH1Gas_Val gives gas 0.
            GasDatas(mDataCount).GasNo = vData(st) - GasValueEnum.g_CH1Gas_Val
            st = st + 1
            ' The event byte is converted to its decimal string before CheckToEventValue maps it.
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CStr(vData(st)))
            st = st + 1
            ' Each event takes the header's start date as its timestamp.
            GasDatas(mDataCount).Dates = GasBase.Dates
            mDataCount = mDataCount + 1
            Return True
        Catch ex As Exception
            ' Any exception gives False, for example when mDataCount runs past the end of
            ' GasDatas. In that case mDataCount is not incremented.
            Return False
        End Try
    End Function
    Private Sub InsertAlarmEvent(ByVal logOleDB As OleDbCon)
        Dim strRead As String
        Dim n As System.Object
        Dim i As Long, Gas_No As Integer
        Dim strCmd As String
        Dim Relno As Long
        ' An existing header's SeqNo is reused as Relno. Otherwise a new 'Alarm Events' header
        ' with Types 5 and FolderID '-----' is inserted, with no TWAtype column.
        Relno = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)
        If Relno < 0 Then
            strRead = "SELECT MAX(SEQNO)+1"
            strRead += " FROM Log_Head"
            n = logOleDB.SelectSqlScalar(strRead)
            If n Is DBNull.Value Then
                Relno = 1
            Else
                Relno = CLng(n)
            End If
            strCmd = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
            strCmd = strCmd & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit," _
            & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa," _
            & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit," _
            & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa" _
            & ") Values ("
            strCmd = strCmd & Relno & ","
            strCmd = strCmd & "'Alarm Events',"
            strCmd = strCmd + "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strCmd = strCmd + "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            strCmd = strCmd + "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strCmd = strCmd + "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strCmd = strCmd + "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            strCmd = strCmd & 5 & ","
            strCmd = strCmd & "'CX-5',"
            strCmd = strCmd & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            strCmd = strCmd & GasBase.Interval & ","
            strCmd = strCmd & GasBase.Sampling & ","
            strCmd = strCmd & "'-----',"
            strCmd = strCmd & GasBase.Dcount & ","
            strCmd = strCmd & GasBase.LunchBreak & ","
            For Gas_No = 0 To SensorCount - 1
                strCmd = strCmd & "'" & IIf(Len(GasLists(Gas_No).Names) > 0, Replace(GasLists(Gas_No).Names, "'", "''"), " ") & "','" _
                & GasLists(Gas_No).FullScale & "','" _
                & GasLists(Gas_No).Digit & "',"
                strCmd = strCmd & IIf(GasLists(Gas_No).Enabled, "True", "False") & ","
                strCmd = strCmd & GasLists(Gas_No).Points & ",'" _
                & IIf(Len(GasLists(Gas_No).Units) > 0, Replace(GasLists(Gas_No).Units, "'", "''"), " ") & "',"
                strCmd = strCmd & "'" & GasLists(Gas_No).Max & "','" _
                    & GasLists(Gas_No).Avr & "','" _
                    & GasLists(Gas_No).Min & "',"
                strCmd = strCmd & "#" & Format(GasLists(Gas_No).MaxDate, LocaleDateFormat) & "#,#" _
                    & Format(GasLists(Gas_No).MinDate, LocaleDateFormat) & "#,'" _
                    & GasLists(Gas_No).Warning & "','" _
                    & GasLists(Gas_No).Alarm & "','" _
                    & GasLists(Gas_No).Stel & "','" _
                    & GasLists(Gas_No).Twa & "'"
                strCmd = strCmd & IIf(Gas_No = (SensorCount - 1), ");", ",")
            Next Gas_No
            logOleDB.ExecuteSql(strCmd)
        End If
        Dim seqNo As Long
        ' The H2 slot is overwritten after the header insert. The header row therefore keeps the
        ' earlier values, while the event rows below take their gas name from these fixed H2
        ' settings, with -101 as the empty marker.
        With GasLists(EnumGasList.e_H2Gas_No)
            .Names = "H2"
            .FullScale = 2000
            .Digit = 1
            .Points = 0
            .Units = "ppm"
            .Avr = -101
            .Max = -101
            .Min = -101
            .MaxDate = #1/1/1900#
            .MinDate = #1/1/1900#
            .Enabled = True
            .Warning = -101
            .Alarm = -101
            .Stel = -101
            .Twa = -101
        End With
        For i = 0 To mDataCount - 1
            ' A row counts as a duplicate when RelNo, GasNo, Dates and Alarm_Type all match. Only
            ' unmatched events are inserted.
            strRead = "SELECT count(*)"
            strRead += " FROM Alarm_Event"
            strRead += " Where RelNo=" & Relno
            strRead += " And GasNo=" & GasDatas(i).GasNo
            strRead += " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#"
            strRead += " And Alarm_Type = " & GasDatas(i).Events & ";"
            n = logOleDB.SelectSqlScalar(strRead)
            ' With Option Strict off, the scalar count is compared to 0 through late binding.
            If n = 0 Then
                strRead = "SELECT MAX(SEQNO)+1"
                strRead &= " FROM Alarm_Event"
                n = logOleDB.SelectSqlScalar(strRead)
                If n Is DBNull.Value Then
                    seqNo = 1
                Else
                    seqNo = CLng(n)
                End If
                strCmd = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                strCmd = strCmd & seqNo & ","
                strCmd = strCmd & Relno & ","
                strCmd = strCmd & GasDatas(i).GasNo & ","
                ' Body events get the literal name 'Body'. Other gases get a label built from
                ' their name, unit, full scale and decimal points, with quotes doubled.
                If GasDatas(i).GasNo = EnumGasList.e_BodyGas_No Then
                    strCmd = strCmd & "'Body',"
                Else
                    strCmd = strCmd & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(i).GasNo).Names, GasLists(GasDatas(i).GasNo).Units, GasLists(GasDatas(i).GasNo).FullScale, GasLists(GasDatas(i).GasNo).Points), "'", "''") & "',"
                End If
                strCmd = strCmd & GasDatas(i).Events & ","
                strCmd = strCmd & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#" & ")"
                logOleDB.ExecuteSql(strCmd)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' This follows the same two-pass, sub-transaction pattern as AlarmEventFileRead but uses the
    ''' trouble sector bounds. It returns 0, a pass's nonzero code, or -9.
    ''' </summary>
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim tmp As Integer
        Dim istr As Boolean
        Try
            logOleDB.Begin()
            getPntAds(fpath, 10, tmp, istr)
            If istr Then
                TroubleEventFileRead = TroubleEventFileRead_sub(logOleDB, fpath, tmp, EventTroubleSectorSp + EventTroubleSectorSz - 1)
                If TroubleEventFileRead <> 0 Then
                    logOleDB.RollbackSubTrans()
                    Return TroubleEventFileRead
                End If
            End If
            TroubleEventFileRead = TroubleEventFileRead_sub(logOleDB, fpath, EventTroubleSectorSp, tmp - 1)
            If TroubleEventFileRead <> 0 Then
                logOleDB.RollbackSubTrans()
                Return TroubleEventFileRead
            End If
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' This matches AlarmEventFileRead_sub except that it steps by LG_TROUBLE_EVENT_SZ and inserts
    ''' through InsertTroubleEvent.
    ''' </summary>
    Private Function TroubleEventFileRead_sub(ByVal logOleDB As OleDbCon, ByVal fpath As String, ByVal sp As Integer, ByVal ep As Integer) As Integer
        Dim funo As Integer
        Dim ads As Long
        Dim getBuff() As Byte
        Dim tmp2 As Long
        Dim p As Integer
        Try
            funo = FreeFile()
            FileOpen(funo, fpath, OpenMode.Binary, OpenAccess.Read)
            ClearEventBuffer()
            For ads = sp To ep Step LG_TROUBLE_EVENT_SZ
                Threading.Thread.Sleep(10)
                Application.DoEvents()
                getBuff = getFlashDump(funo, ads, LG_TROUBLE_EVENT_SZ)
                If (getBuff(0) = &HEE) And (getBuff(1) = &HEE) Then
                    tmp2 = getBuff(2) * &H100 + getBuff(3)
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    p = 0
                    ' The header is parsed with the same type, enumHeadAlarmEvent, that the alarm
                    ' reader uses.
                    SetHeader(getBuff, p, logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)
                    p = p + 2
                    SetEventData(getBuff, p, logOleDB)
                End If
                If mDataCount > 0 Then
                    InsertTroubleEvent(logOleDB)
                End If
            Next ads
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        Finally
            FileClose(funo)
        End Try
    End Function
End Class
