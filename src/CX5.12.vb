Option Strict Off
Option Explicit On

Imports System.Threading
Imports DockingPC2.General
Imports DockingPC2.CX5
Imports DockingPC2.BaseCommunication
Imports DockingPC2.mdlCalibrationStation

Partial Public Class CX5
    Inherits BaseDevice

    ''' <summary>
    ''' Writes the buffered trouble events to the log database under one "Trouble Events" header row
    ''' in Log_Head, creating that header only when CheckDuplicate finds none, and skipping any
    ''' event row that already exists.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)
        Dim i As Integer

        Dim vRelNo As Long
        Dim vSeqNo As Long
        Dim vSql As String
        Dim rs As Object

        ' A negative result means no matching trouble header exists yet; otherwise the value is
        ' the existing header's SeqNo, which is reused as RelNo for every event row without
        ' changing the header.
        vRelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)
        If vRelNo < 0 Then
            vSql = "SELECT MAX(SEQNO)+1"
            vSql = vSql & " FROM Log_Head"
            rs = logOleDB.SelectSqlScalar(vSql)
            ' MAX over an empty table returns Null, so the first header gets number 1; otherwise
            ' the new number is one past the highest, e.g. 41 when the highest SeqNo is 40.
            If rs Is DBNull.Value Then
                vRelNo = 1
            Else
                vRelNo = rs
            End If

            ' The column list names only the Gas1 and Gas2 groups, fifteen columns each, and the
            ' loop below emits fifteen values per sensor, so the value count lines up only when
            ' SensorCount is 2.
            vSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
            vSql = vSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            vSql = vSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,"
            vSql = vSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            vSql = vSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa"
            vSql = vSql & ") Values ("
            vSql = vSql & vRelNo & ","
            vSql = vSql & "'" & "Trouble Events" & "',"
            vSql = vSql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            vSql = vSql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            vSql = vSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            vSql = vSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            vSql = vSql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"        'SerialNo
            ' Type 6 marks a trouble header; InsertPowerEvent uses 7 for power headers.
            vSql = vSql & 6 & ","      'Types
            vSql = vSql & "'CX-5',"
            vSql = vSql & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","   'RomNum
            vSql = vSql & GasBase.Interval & ","
            vSql = vSql & GasBase.Sampling & ","
            vSql = vSql & "'-----',"
            vSql = vSql & GasBase.Dcount & ","
            vSql = vSql & GasBase.LunchBreak & ","
            For i = 0 To SensorCount - 1
                ' An empty gas name or unit is stored as a single space, and any single quote is
                ' doubled so the text stays inside its SQL literal.
                vSql = vSql & "'" & Replace(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " "), "'", "''") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                vSql = vSql & GasLists(i).Points & ",'" & Replace(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " "), "'", "''") & "',"
                vSql = vSql & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                vSql = vSql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                vSql = vSql & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                vSql = vSql & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & _
                              GasLists(i).Stel & "','" & GasLists(i).Twa & "'"
                ' Every sensor group except the last ends with a comma; the last closes the VALUES
                ' list and the statement.
                vSql = vSql & IIf(i = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(vSql)
        End If

        ' An event is inserted only if no row already has the same RelNo, GasNo, Dates and
        ' Alarm_Type, so reading the same dump again adds no duplicates.
        For i = 0 To mDataCount - 1
            vSql = "SELECT count(*)"
            vSql = vSql & " FROM Trouble_Event"
            vSql = vSql & " Where RelNo=" & vRelNo
            vSql = vSql & " And GasNo=" & GasDatas(i).GasNo
            vSql = vSql & " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#"
            vSql = vSql & " And Alarm_Type = " & GasDatas(i).Events & ";"
            rs = logOleDB.SelectSqlScalar(vSql)
            If rs = 0 Then
                ' The event SeqNo is taken from MAX+1 just before each insert, so rows inserted
                ' earlier in this loop are counted; an empty table starts at 1.
                vSql = "SELECT MAX(SEQNO)+1"
                vSql = vSql & " FROM Trouble_Event"
                rs = logOleDB.SelectSqlScalar(vSql)
                If rs Is DBNull.Value Then
                    vSeqNo = 1
                Else
                    vSeqNo = rs
                End If
                vSql = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                vSql = vSql & vSeqNo & "," & vRelNo & ","
                vSql = vSql & GasDatas(i).GasNo & ","
                ' Gas number 15 is stored with the fixed name 'Body'; any other number is used
                ' directly as an index into GasLists to build the name and unit text.
                If GasDatas(i).GasNo = 15 Then
                    vSql = vSql & "'Body',"
                Else
                    vSql = vSql & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(i).GasNo).Names, GasLists(GasDatas(i).GasNo).Units, GasLists(GasDatas(i).GasNo).FullScale, GasLists(GasDatas(i).GasNo).Points), "'", "''") & "',"
                End If
                vSql = vSql & GasDatas(i).Events & ","
                vSql = vSql & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(vSql)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Reads the power on/off log area of the dump file inside one sub-transaction, committing only
    ''' when every pass returns 0 and rolling back with result -9 otherwise.
    ''' </summary>
    Private Function PowerOnOffEventFileRead(ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim resp As Integer
        Try
            Dim lpCnt As Integer

            logOleDB.Begin()

            Dim isOver As Boolean
            ' After this call lpCnt is used as the last written record position and isOver as the
            ' flag that the ring area has wrapped.
            getPntAds(fpath, 7, lpCnt, isOver)
            lpCnt = lpCnt + 1

            If isOver Then
                ' When the area has wrapped, the records from just after the write position to the
                ' end of the sector are read first, then the ones from the sector start, so
                ' records come in ring order. Example: start 1000, size 500, lpCnt 1200 gives
                ' passes 1200..1499 and then 1000..1199.
                resp = PowerOnOffEventFileRead_sub(logOleDB, fpath, lpCnt, PowerSectorSp + PowerSectorSz - 1)
                ' Throwing a nonzero sub result sends control to the Catch, which rolls back
                ' everything inserted so far.
                If resp <> 0 Then Throw New Exception("Power event read error: " & resp)
            End If
            resp = PowerOnOffEventFileRead_sub(logOleDB, fpath, PowerSectorSp, lpCnt - 1)
            If resp <> 0 Then Throw New Exception("Power event read error: " & resp)

            logOleDB.CommitSubTrans()
            PowerOnOffEventFileRead = 0
        Catch e As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & vbCrLf & e.StackTrace)

            logOleDB.RollbackSubTrans()
            PowerOnOffEventFileRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Scans one byte range of the dump in fixed power-record steps, buffers each used record
    ''' through SetPowerData, and then hands the buffer to InsertPowerEvent; returns 0 or -9.
    ''' </summary>
    Private Function PowerOnOffEventFileRead_sub(ByVal logOleDB As OleDbCon, ByVal fpath As String, ByVal sp As Integer, ByVal ep As Integer) As Integer
        Dim fileNumber As Integer
        Try
            Dim readCnt As Long
            Dim vData() As Byte

            Dim logCntOnPage As Long

            fileNumber = FreeFile()
            FileOpen(fileNumber, fpath, OpenMode.Binary, OpenAccess.Read)
            ' The header and event buffers are cleared on entry, before each pass fills them.
            Call ClearHeaderBuffer()
            Call ClearEventBuffer()

            ' The identity fields come from m_lastinterval, so the power header is stamped with
            ' the user, station and serial number of the last interval read.
            GasBase.UserID = m_lastinterval.UserID
            GasBase.StationID = m_lastinterval.StationID
            GasBase.SerialNo = m_lastinterval.SerialNo

            ' ep is inclusive: the last record read starts at or before ep.
            For readCnt = sp To ep Step LG_POWER_SZ
                ' The short sleep and DoEvents on each record keep the UI responsive during long
                ' scans.
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                vData = getFlashDump(fileNumber, readCnt, LG_POWER_SZ)

                ' A record whose first two bytes are both 0xFF is treated as unused flash and
                ' skipped.
                If Not (vData(0) = &HFFS And vData(1) = &HFFS) Then
                    logCntOnPage = vData(0) * 256L + vData(1)
                    Call SetPowerData(vData)
                End If
            Next
            ' Nothing is written to the database when no record in the range was used.
            If mDataCount > 0 Then
                Call InsertPowerEvent(logOleDB)
            End If
            PowerOnOffEventFileRead_sub = 0
        Catch e As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & vbCrLf & e.StackTrace)
            PowerOnOffEventFileRead_sub = -9
        Finally
            ' The file is closed on both the success and the failure path.
            FileClose(fileNumber)
        End Try
    End Function

    ''' <summary>
    ''' Appends one raw power record to GasDatas at index mDataCount and advances the count; the
    ''' caller must make sure the array has room.
    ''' </summary>
    Public Function SetPowerData(ByVal vData() As Byte) As Boolean
        '****************************************************
        'Description: Set ReceivedData to Memory
        'Parameters : ReceivedData
        'Returns    : if return value is true, success else no
        '****************************************************

        With GasDatas(mDataCount)
            ' Bytes 0 and 1 form a big-endian 16-bit number, e.g. 0x01,0x2C gives 300;
            ' InsertPowerEvent writes this value into the LogCnt column.
            .GasNo = vData(0) * 256L + vData(1)
            .Dates = logDate(vData, 2)
            ' Byte 8 equal to 1 sets Events to True; any other value sets it to False.
            .Events = IIf(vData(5 + 3) = 1, True, False)
        End With
        mDataCount += 1

        Return True
    End Function

    ''' <summary>
    ''' Writes the buffered power records under one "Power Events" header row (type 7), creating the
    ''' header when CheckDuplicate finds none and otherwise only moving its Last time to now.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)
        Dim i As Integer

        Dim vRelNo As Long
        Dim vSeqNo As Long
        Dim vSql As String
        Dim rs As Object

        vRelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        If vRelNo < 0 Then
            vSql = "SELECT MAX(SEQNO)+1"
            vSql = vSql & " FROM Log_Head"
            rs = logOleDB.SelectSqlScalar(vSql)
            If rs Is DBNull.Value Then vRelNo = 1 Else vRelNo = rs

            vSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
            vSql = vSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            vSql = vSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,"
            vSql = vSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            vSql = vSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa"
            vSql = vSql & ") Values ("
            vSql = vSql & vRelNo & ","
            vSql = vSql & "'" & "Power Events" & "',"
            ' Both Dates and Last of a new power header are the current time, not a time taken
            ' from the records.
            vSql = vSql & "#" & Format(Now, LocaleDateFormat) & "#,"
            vSql = vSql & "#" & Format(Now, LocaleDateFormat) & "#,"
            vSql = vSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            vSql = vSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            vSql = vSql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            vSql = vSql & 7 & ","      'Types 7
            vSql = vSql & "'CX-5',"
            vSql = vSql & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            ' Interval, Sampling, Dcount and LunchBreak are stored as zero because power headers
            ' carry no trend data.
            vSql = vSql & "0,"   'Interval
            vSql = vSql & "0,"   'Sampling
            vSql = vSql & "'-----',"
            vSql = vSql & "0,"   'Dcount
            vSql = vSql & "0,"   'Lunch Break
            For i = 0 To SensorCount - 1
                vSql = vSql & "'" & Replace(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " "), "'", "''") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","

                vSql = vSql & GasLists(i).Points & ",'" & Replace(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " "), "'", "''") & "',"

                vSql = vSql & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                vSql = vSql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                vSql = vSql & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                vSql = vSql & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & _
                              GasLists(i).Stel & "','" & GasLists(i).Twa & "'"
                vSql = vSql & IIf(i = SensorCount - 1, ");", ",")
            Next
        Else
            vSql = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & vRelNo
        End If
        ' Runs either the header insert or the Last-time update, whichever branch built vSql.
        logOleDB.ExecuteSql(vSql)

        For i = 0 To mDataCount - 1
            vSql = "SELECT count(*)"
            vSql = vSql & " FROM Power_Event"
            vSql = vSql & " Where RelNo=" & vRelNo
            ' Duplicates are detected by RelNo and timestamp only, so two records with the same
            ' time under one header produce a single row.
            vSql = vSql & " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "# ;"
            rs = logOleDB.SelectSqlScalar(vSql)
            If rs = 0 Then
                vSql = "SELECT MAX(SEQNO)+1"
                vSql = vSql & " FROM Power_Event"
                rs = logOleDB.SelectSqlScalar(vSql)
                If rs Is DBNull.Value Then vSeqNo = 1 Else vSeqNo = rs
                vSql = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                vSql = vSql & vSeqNo & "," & vRelNo & ","
                vSql = vSql & GasDatas(i).GasNo & ","
                vSql = vSql & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#,"
                vSql = vSql & GasDatas(i).Events & ");"
                logOleDB.ExecuteSql(vSql)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prepares a calibration-error header from the device's current user, station, serial number
    ''' and trend interval, and leaves the date buffer holding exactly one entry, the given date.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        GasBase.LogNo = 0
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNo
        GasBase.Interval = Me.IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0

        mDates(0) = dates
        mCount = 1
    End Sub

    '---------------------------------------------------------------------------
    '   Calibration History File Read
    '---------------------------------------------------------------------------
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, _
                                               ByVal calDatePc As Date, _
                                               ByVal calDatePcStart As Date, _
                                               ByVal logOleDB As OleDbCon, _
                                               ByVal fpath As String, _
                                               ByVal subtrans As Boolean _
                                               ) As Integer
        Try
            ' subtrans selects a nested transaction on a connection already in a transaction;
            ' otherwise this call owns a full transaction.
            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If
            ' The history buffer is emptied before scanning so earlier entries are not written
            ' again.
            Call ClearHistBuffer()

            ' The whole calibration sector is read in one pass from its first to its last byte.
            CalibrationHistoryFileRead = CalibrationHistoryFileRead_sub(cradle, calDatePc, calDatePcStart, logOleDB, fpath, subtrans, CalibrationSectorSp, CalibrationSectorSp + CalibrationSectorSz - 1)
            ' A nonzero sub result is turned into an exception so the matching rollback below
            ' runs.
            If CalibrationHistoryFileRead <> 0 Then Throw New Exception("Calibration history read error: " & CalibrationHistoryFileRead)

            If subtrans Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If
            CalibrationHistoryFileRead = 0
        Catch e As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & vbCrLf & e.StackTrace)

            If subtrans Then
                logOleDB.RollbackSubTrans()
            Else
                logOleDB.RollbackTrans()
            End If
            CalibrationHistoryFileRead = -9
        End Try
    End Function

    '---------------------------------------------------------------------------
    '   Calibration History File Read Sub
    '---------------------------------------------------------------------------
    Friend Function CalibrationHistoryFileRead_sub(ByVal cradle As String, _
                                                    ByVal calDatePc As Date, _
                                                    ByVal calDatePcStart As Date, _
                                                    ByVal logOleDB As OleDbCon, _
                                                    ByVal fpath As String, _
                                                    ByVal subtrans As Boolean, _
                                                    ByVal sp As Integer, _
                                                    ByVal ep As Integer) As Integer
        ' Walks the calibration area record by record: a record starting with 0xEE 0xEE begins a
        ' new calibration entry, four 0xFF bytes end the scan, and buffered entries are inserted
        ' with InsertCalHist as the scan goes and once more at the end.
        Dim vFileNo As Integer
        Try
            Dim readCnt As Long
            Dim vData() As Byte
            vFileNo = FreeFile()
            Call FileOpen(vFileNo, fpath, OpenMode.Binary, OpenAccess.Read)

            Dim vLogCount As Long
            Dim i As Integer
            For readCnt = sp To ep Step LG_CALIBRATION_SZ
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                vData = getFlashDump(vFileNo, readCnt, LG_CALIBRATION_SZ)
                ' Each new calibration record clears the history and header buffers first, so only
                ' this record's data is inserted for it.
                If vData(0) = &HEES And vData(1) = &HEES Then
                    ClearHistBuffer()
                    Call ClearHeaderBuffer()

                    '---------------------------------------------------------------------------
                    '   Calibration DATA
                    '---------------------------------------------------------------------------
                    'last pages
                    m_lastCalpage = readCnt

                    ' Bytes 2 and 3 form a big-endian 16-bit log count.
                    vLogCount = vData(2) * 256L + vData(3)

                    '   read header infomation
                    i = 0
                    ' Parsing starts at offset 0 and steps past the two 0xEE marker bytes; the
                    ' entries that follow are read from offset 2 on.
                    Call SetHeader(vData, i, logOleDB, ((2) * 2))
                    i += 2
                    ' The loop depends on SetCalData moving i forward; it stops at an 0xFF byte or
                    ' when i reaches the record size.
                    Do While True
                        If vData(i) = &HFFS Then
                            Exit Do
                        End If
                        Call SetCalData(vData, i, logOleDB)
                        If i >= LG_CALIBRATION_SZ Then Exit Do
                    Loop
                ElseIf vData(0) = &HFFS And vData(1) = &HFFS And vData(2) = &HFFS And vData(3) = &HFFS Then
                    ' An all-0xFF record marks the end of written data, so no later records are
                    ' read.
                    Exit For
                End If
                ' When this call owns a full transaction, each insert is also wrapped in its own
                ' nested transaction.
                If mCount > 0 Then
                    If Not subtrans Then logOleDB.Begin()
                    Call InsertCalHist(logOleDB, cradle, calDatePc, calDatePcStart)
                    If Not subtrans Then logOleDB.CommitSubTrans()
                End If
            Next
            ' The flush after the loop covers the case where Exit For skipped the per-record
            ' insert.
            If mCount > 0 Then
                If Not subtrans Then logOleDB.Begin()
                Call InsertCalHist(logOleDB, cradle, calDatePc, calDatePcStart)
                If Not subtrans Then logOleDB.CommitSubTrans()
            End If

            CalibrationHistoryFileRead_sub = 0
        Catch e As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & vbCrLf & e.StackTrace)
            CalibrationHistoryFileRead_sub = -9
        Finally
            ' The file is closed whether the scan ends normally, by Exit For, or by an exception.
            FileClose(vFileNo)
        End Try
    End Function

End Class
