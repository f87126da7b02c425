Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Partial Public Class CX5
	Inherits BaseDevice


    ''' <summary>
    ''' Stores the downloaded records in the log database. It first makes sure a header row exists
    ''' in Log_Head and gets its number as relNo. It then writes one detail row per record, into
    ''' cHistory when GasBase.Sampling is 0 and into bump otherwise. Records already stored are
    ''' skipped. The cradle and calibration dates are attached only to records at or after
    ''' calDatePc.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date, ByVal calDatePcStart As Date)
        Try
            Dim i As Integer, SeqNo As Long, sqlstr As String
            Dim a As Integer, res As Object
            Dim relNo As Long

            Dim strSql As String
            Dim strID As Object

            Dim strfields$

            ' Supplies the last seven values of each gas group in a detail insert: LOFLAG, Full_l,
            ' Desit_l, Point_l, Unit_l, Change and Factor. Here that is 0, four -101 values and a
            ' single-space Unit_l. If those seven columns change, the value count here must change
            ' to match.
            strfields = "0," & -101 & "," & -101 & "," & -101 & ",' '," & -101 & "," & -101

            ' Sampling 0 takes the calibration-history path and any other value takes the
            ' bump-test path. The same test chooses the header type, header name, Types value and
            ' detail table below.
            If GasBase.Sampling = 0 Then
                relNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)
            Else
                relNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
            End If

            ' A negative result from CheckDuplicate means no matching header was found, so a new
            ' one is created. Otherwise the returned number is reused and only the detail rows are
            ' added under it.
            If relNo < 0 Then
                strSql = "SELECT MAX(SEQNO)+1"
                strSql = strSql & " FROM Log_Head"
                strID = logOleDB.SelectSqlScalar(strSql)
                ' MAX over an empty table returns DBNull, so the first header gets 1. If the
                ' highest SeqNo is 41, the query returns 42.
                If strID Is System.DBNull.Value Then : relNo = 1 : Else : relNo = CLng(strID) : End If

                ' The column list has 15 header columns plus 16 columns for each of three gases.
                ' The loop below emits 16 values per sensor from 0 to SensorCount, so the
                ' statement lines up only when SensorCount is 2.
                sqlstr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
                sqlstr = sqlstr & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
                sqlstr = sqlstr & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1LoFlag,"
                sqlstr = sqlstr & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
                sqlstr = sqlstr & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2LoFlag,"
                sqlstr = sqlstr & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
                sqlstr = sqlstr & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3LoFlag"
                sqlstr = sqlstr & ") Values ("

                sqlstr = sqlstr & relNo & ","
                If GasBase.Sampling = 0 Then
                    sqlstr = sqlstr & "'" & "Calibration Histories" & "',"
                Else
                    sqlstr = sqlstr & "'" & "Bump Test" & "',"
                End If
                ' Dates are wrapped in # as Jet/Access date literals, using the LocaleDateFormat
                ' pattern. The same form is used for every date in this method.
                sqlstr = sqlstr & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#" & ","
                sqlstr = sqlstr & "#" & Format(GasBase.Last, LocaleDateFormat) & "#" & ","
                sqlstr = sqlstr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
                sqlstr = sqlstr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
                sqlstr = sqlstr & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                ' Types gets 3 for calibration history and 10 for bump test.
                If GasBase.Sampling = 0 Then
                    sqlstr = sqlstr & CStr(3) & ","
                Else
                    sqlstr = sqlstr & CStr(10) & ","
                End If
                sqlstr = sqlstr & "'" & "CX-5" & "',"
                sqlstr = sqlstr & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
                sqlstr = sqlstr & GasBase.Interval & ","
                sqlstr = sqlstr & GasBase.Sampling & ","
                sqlstr = sqlstr & "'" & "-----',"
                sqlstr = sqlstr & GasBase.Dcount & ","
                sqlstr = sqlstr & GasBase.LunchBreak & ","

                For i = 0 To SensorCount
                    ' Empty names and units are written as a single space, not an empty literal.
                    ' Embedded apostrophes are doubled so the quoted SQL text stays intact.
                    ' FullScale and Digit go in as quoted text.
                    sqlstr = sqlstr & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                    sqlstr = sqlstr & GasLists(i).Points & "," & "'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                    sqlstr = sqlstr & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                    sqlstr = sqlstr & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#," & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#," & "'"
                    ' The trailing 0 fills the gas's LoFlag column.
                    sqlstr = sqlstr & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "',0"
                    ' Only the last sensor closes the VALUES list; every earlier one ends with a
                    ' comma.
                    sqlstr = sqlstr & IIf(i = SensorCount, ");", ",")
                Next i

                ' Runs only for a new header, so a reused relNo never gets a second Log_Head row.
                logOleDB.ExecuteSql(sqlstr)
            End If

            ' Each index i pairs mDates(i) with column i of GasDataHist, so both must hold at
            ' least mCount entries.
            If GasBase.Sampling = 0 Then
                ' The first duplicate check looks for a row under the same relNo with exactly this
                ' record date.
                For i = 0 To mCount - 1
                    sqlstr = "SELECT count(*)"
                    sqlstr = sqlstr & " FROM cHistory"
                    sqlstr = sqlstr & " Where RelNo=" & relNo
                    sqlstr = sqlstr & " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
                    res = logOleDB.SelectSqlScalar(sqlstr)

                    ' The second check runs only when there is no exact match. It counts rows
                    ' whose window from Cal_Date_pc_start to Cal_Date_pc strictly contains the
                    ' record date. For example, with a stored window of 10:00–10:30, a 10:15
                    ' record counts 1 and is skipped. A record at exactly 10:00 is not caught by
                    ' this check.
                    If res = 0 Then
                        sqlstr = "SELECT count(*)"
                        sqlstr = sqlstr & " FROM cHistory"
                        sqlstr = sqlstr & " Where RelNo=" & relNo
                        sqlstr = sqlstr & " And Cal_Date_pc_start < #" & Format(mDates(i), LocaleDateFormat) & "#"
                        sqlstr = sqlstr & " And Cal_Date_pc > #" & Format(mDates(i), LocaleDateFormat) & "#"
                        res = logOleDB.SelectSqlScalar(sqlstr)
                    End If

                    If res = 0 Then
                        ' The next SeqNo is read again before every insert, so rows added earlier
                        ' in this loop are taken into account.
                        sqlstr = "SELECT MAX(SEQNO)+1"
                        sqlstr = sqlstr & " FROM cHistory"
                        res = logOleDB.SelectSqlScalar(sqlstr)
                        If res Is System.DBNull.Value Then : SeqNo = 1 : Else : SeqNo = CLng(res) : End If

                        sqlstr = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err, cal_Date_Pc_Start,"
                        sqlstr = sqlstr & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1Before,Gas1After,GAS1JUDGE,"
                        sqlstr = sqlstr & "GAS1LOFLAG,Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,"
                        sqlstr = sqlstr & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2Before,Gas2After,GAS2JUDGE,"
                        sqlstr = sqlstr & "GAS2LOFLAG,Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,"
                        sqlstr = sqlstr & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3Before,Gas3After,GAS3JUDGE,"
                        sqlstr = sqlstr & "GAS3LOFLAG,Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor"
                        sqlstr = sqlstr & ") Values ("
                        sqlstr = sqlstr & SeqNo & "," & relNo & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" _
                            & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

                        ' The cradle, cal_Date_Pc, process_err and cal_Date_Pc_Start values are
                        ' written only when calDatePc differs from #12/31/1899# and the record is
                        ' not older than calDatePc. In every other case the cradle is blank, both
                        ' dates get #12/31/1899# and process_err gets 0. For example, with
                        ' calDatePc at 9:00, a record at 8:59 gets the blank values. WriteDates is
                        ' always the current time.
                        If calDatePc <> #12/31/1899# Then
                            If mDates(i) >= calDatePc Then
                                sqlstr = sqlstr & "#" & Format(Now, LocaleDateFormat) & "#" & "," & "#" & Format(mDates(i), LocaleDateFormat) & "#" & "," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ",#" & Format(calDatePcStart, LocaleDateFormat) & "#,"
                            Else
                                sqlstr = sqlstr & "#" & Format(Now, LocaleDateFormat) & "#" & "," & "#" & Format(mDates(i), LocaleDateFormat) & "#" & "," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                            End If
                        Else
                            sqlstr = sqlstr & "#" & Format(Now, LocaleDateFormat) & "#" & "," & "#" & Format(mDates(i), LocaleDateFormat) & "#" & "," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                        End If

                        ' Each sensor adds nine values (Name through Judge) plus the seven from
                        ' strfields, which gives the 16 columns of each gas group. Unlike the
                        ' header insert, empty names and units are written as empty literals here.
                        For a = 0 To SensorCount
                            sqlstr = sqlstr & "'" & Replace(GasLists(a).Names, "'", "''") & "','" & GasLists(a).FullScale & "','" & GasLists(a).Digit & "'," & GasLists(a).Points & "," & "'" & Replace(GasLists(a).Units, "'", "''") & "',"
                            ' Enabled is joined directly as a Boolean, so it appears as the text
                            ' True or False. Judge is unquoted, while Before and After are quoted.
                            sqlstr = sqlstr & GasLists(a).Enabled & ",'" & GasDataHist(a, i).Before & "','" & GasDataHist(a, i).After & "'," & GasDataHist(a, i).Judge & ","
                            sqlstr = sqlstr & strfields
                            sqlstr = sqlstr & IIf(a = SensorCount, ");", ",")
                        Next
                        logOleDB.ExecuteSql(sqlstr)
                    End If
                Next i
            Else

                ' The bump branch repeats the calibration logic against the bump table, using its
                ' Date_pc_start and Date_pc window columns.
                For i = 0 To mCount - 1
                    sqlstr = "SELECT count(*)"
                    sqlstr = sqlstr & " FROM bump"
                    sqlstr = sqlstr & " Where RelNo=" & relNo
                    sqlstr = sqlstr & " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
                    res = logOleDB.SelectSqlScalar(sqlstr)

                    If res = 0 Then
                        sqlstr = "SELECT count(*)"
                        sqlstr = sqlstr & " FROM bump"
                        sqlstr = sqlstr & " Where RelNo=" & relNo
                        sqlstr = sqlstr & " And Date_pc_start < #" & Format(mDates(i), LocaleDateFormat) & "#"
                        sqlstr = sqlstr & " And Date_pc > #" & Format(mDates(i), LocaleDateFormat) & "#"
                        res = logOleDB.SelectSqlScalar(sqlstr)
                    End If

                    If res = 0 Then
                        sqlstr = "SELECT MAX(SEQNO)+1"
                        sqlstr = sqlstr & " FROM bump"
                        res = logOleDB.SelectSqlScalar(sqlstr)
                        If res Is System.DBNull.Value Then : SeqNo = 1 : Else : SeqNo = CLng(res) : End If

                        ' The bump table names its window columns Date_Pc and Date_Pc_Start rather
                        ' than the cal_ names used in cHistory.
                        sqlstr = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err, Date_Pc_Start,"
                        sqlstr = sqlstr & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                        sqlstr = sqlstr & "GAS1LOFLAG, GAS1FULL_L, GAS1DESIT_L, GAS1POINT_L, GAS1UNIT_L, GAS1CHANGE, GAS1FACTOR,"
                        sqlstr = sqlstr & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                        sqlstr = sqlstr & "GAS2LOFLAG, GAS2FULL_L, GAS2DESIT_L, GAS2POINT_L, GAS2UNIT_L, GAS2CHANGE, GAS2FACTOR,"
                        sqlstr = sqlstr & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                        sqlstr = sqlstr & "GAS3LOFLAG, GAS3FULL_L, GAS3DESIT_L, GAS3POINT_L, GAS3UNIT_L, GAS3CHANGE, GAS3FACTOR"
                        sqlstr = sqlstr & ") Values ("
                        sqlstr = sqlstr & SeqNo & "," & relNo & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" _
                            & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

                        If calDatePc <> #12/31/1899# Then
                            If mDates(i) >= calDatePc Then
                                sqlstr = sqlstr & "#" & Format(Now, LocaleDateFormat) & "#" & "," & "#" & Format(mDates(i), LocaleDateFormat) & "#" & "," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ",#" & Format(calDatePcStart, LocaleDateFormat) & "#,"
                            Else
                                sqlstr = sqlstr & "#" & Format(Now, LocaleDateFormat) & "#" & "," & "#" & Format(mDates(i), LocaleDateFormat) & "#" & "," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                            End If
                        Else
                            sqlstr = sqlstr & "#" & Format(Now, LocaleDateFormat) & "#" & "," & "#" & Format(mDates(i), LocaleDateFormat) & "#" & "," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                        End If

                        ' This loop runs over a fixed three sensors, not SensorCount. FullScale
                        ' and Digit are written unquoted here, whereas the cHistory insert quotes
                        ' them.
                        For a = 0 To 2
                            sqlstr = sqlstr & "'" & Replace(GasLists(a).Names, "'", "''") & "'," & GasLists(a).FullScale & "," & GasLists(a).Digit & "," & GasLists(a).Points & "," & "'" & Replace(GasLists(a).Units, "'", "''") & "',"
                            sqlstr = sqlstr & GasLists(a).Enabled & ",'" & GasDataHist(a, i).Before & "','" & GasDataHist(a, i).After & "'," & GasDataHist(a, i).Judge & ","
                            sqlstr = sqlstr & strfields
                            sqlstr = sqlstr & IIf(a = 2, ");", ",")
                        Next
                        logOleDB.ExecuteSql(sqlstr)
                    End If
                Next i

            End If
            ' The UserID, StationID and SerialNo of m_lastinterval are taken from GasBase only
            ' while its SerialNo is still empty. Once set, they are left as they are on later
            ' calls.
            If Me.m_lastinterval.SerialNo = "" Then
                Me.m_lastinterval.UserID = Me.GasBase.UserID
                Me.m_lastinterval.StationID = Me.GasBase.StationID
                Me.m_lastinterval.SerialNo = Me.GasBase.SerialNo
            End If

        Catch ex As Exception
            ' The message and stack trace are written to the application log, then the exception
            ' is rethrown unchanged so the caller still sees the failure.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Throw
        End Try
    End Sub
End Class
