Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class GX6000
    Inherits BaseDevice


    ''' <summary>
    ''' Writes one download's readings to the log database: it finds or creates a Log_Head header
    ''' row, then adds one history row per stored reading, linked to the header through RelNo.
    ''' GasBase.Sampling picks the mode: 0 writes calibration rows to cHistory, and any other value
    ''' writes bump-test rows to bump. Each reading is skipped when a row with the same RelNo
    ''' already has its exact date, or an existing row's PC start/end window strictly contains that
    ''' date. Both header and detail SQL are built as literal text with fixed columns for six gases,
    ''' filled from GasLists and GasDataHist for SensorCount sensors. After the inserts, the first
    ''' user, station and serial seen are kept in m_lastinterval, and any exception is logged and
    ''' rethrown.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date, ByVal calDatePcStart As Date)
        Try

            ' Next SeqNo for the detail row being inserted, computed again before every insert
            ' from the target table's current maximum.
            Dim cnts As Long
            Dim i As Integer, j As Integer
            Dim sql As String
            Dim MyData As Object
            Dim sqlQuary As String

            ' Header sequence number, written as RelNo on every detail row so all readings of one
            ' download point to one Log_Head row.
            Dim logSeqno As Long
            Dim MyData1 As Object
            Dim sqlQuary1 As String

            ' A non-negative result is taken as the SeqNo of a matching header and reused as is;
            ' only a negative result leads to a new header below.
            logSeqno = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadHistory)

            If logSeqno < 0 Then

                ' MAX(SEQNO)+1 is NULL on an empty table, which comes back as DBNull and becomes
                ' 1; if the highest SeqNo is 41, the new header gets 42.
                sqlQuary = "SELECT MAX(SEQNO)+1"
                sqlQuary = sqlQuary & " FROM Log_Head"
                MyData = logOleDB.SelectSqlScalar(sqlQuary)

                If MyData Is System.DBNull.Value Then
                    logSeqno = 1
                Else
                    logSeqno = MyData
                End If

                '----- insert header -----
                sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
                sql = sql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
                sql = sql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
                sql = sql & "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"

                sql = sql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
                sql = sql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
                sql = sql & "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"

                sql = sql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
                sql = sql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
                sql = sql & "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"

                sql = sql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
                sql = sql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
                sql = sql & "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"

                sql = sql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
                sql = sql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
                sql = sql & "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"

                sql = sql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
                sql = sql & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
                sql = sql & "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
                sql = sql & ") Values ("
                sql = sql & logSeqno & ","
                ' Sampling 0 labels the header as a calibration history and any other value as a
                ' bump test; the Types value at 73 follows the same test (3 or 10).
                If GasBase.Sampling = 0 Then
                    sql = sql & "'Calibration Histories',"
                Else
                    sql = sql & "'Bump Test',"
                End If
                ' Dates are wrapped in # delimiters so the database reads them as date literals,
                ' using LocaleDateFormat for the text form.
                sql = sql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
                sql = sql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
                ' UserID and StationID go through ChkNullsQuotes with a limit of 16, and SerialNo
                ' through ChkNulls with 20, before being put inside single quotes.
                sql = sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
                sql = sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
                sql = sql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                If GasBase.Sampling = 0 Then
                    sql = sql & 3 & ","
                Else
                    sql = sql & 10 & ","
                End If

                sql = sql & "'GX-6000',"
                ' The ROM number goes through DBNull2Zero and is appended without quotes as a
                ' numeric value.
                sql = sql & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","

                sql = sql & GasBase.Interval & ","
                sql = sql & GasBase.Sampling & ","
                sql = sql & "'-----',"
                sql = sql & GasBase.Dcount & ","
                sql = sql & GasBase.LunchBreak & ","

                sql = sql & GasBase.LEL_lo & ","
                sql = sql & GasBase.LEL_hi & ","
                sql = sql & GasBase.ppm_lo & ","
                sql = sql & GasBase.ppm_hi & ","
                sql = sql & GasBase.vol_lo & ","
                sql = sql & GasBase.vol_hi & ","

                ' One pass per sensor appends that gas's header values in the same order as the
                ' GasN columns: identity and scale, then Max/Avr/Min and their dates, then limits,
                ' then the _l settings and AlarmLoFlag.
                For i = 0 To SensorCount - 1

                    ' An empty name is stored as a single space; otherwise quotes are doubled so
                    ' the name stays inside its SQL string literal. Units and Unit_l are handled
                    ' the same way.
                    sql = sql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"

                    sql = sql & GasLists(i).FullScale & "','"

                    sql = sql & GasLists(i).Digit & "',"
                    sql = sql & IIf(GasLists(i).Enabled, "True", "False") & ","

                    sql = sql & GasLists(i).Points & ",'"
                    sql = sql & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"

                    sql = sql & "'" & GasLists(i).Max & "','"
                    sql = sql & GasLists(i).Avr & "','"
                    sql = sql & GasLists(i).Min & "',"

                    sql = sql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                    sql = sql & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,"

                    sql = sql & "'" & GasLists(i).Warning & "','"
                    sql = sql & GasLists(i).Alarm & "','"
                    sql = sql & GasLists(i).Stel & "','"
                    sql = sql & GasLists(i).Twa & "',"
                    sql = sql & GasLists(i).Ratio & ",'"

                    sql = sql & GasLists(i).FullScale_l & "','"
                    sql = sql & GasLists(i).Degit_l & "',"
                    sql = sql & GasLists(i).Point_l & ",'"
                    sql = sql & IIf(Len(GasLists(i).Unit_l) > 0, Replace(GasLists(i).Unit_l, "'", "''"), " ") & "','"
                    sql = sql & GasLists(i).Change_l & "','"
                    sql = sql & GasLists(i).Factor_l & "',"

                    ' AlarmLoFlag is appended bare, and the separator after it decides whether
                    ' another gas group follows.
                    sql = sql & GasLists(i).AlarmLoFlag

                    ' Only the last sensor closes the VALUES list, so SensorCount must be at least
                    ' 1 or the statement is left unterminated.
                    sql = sql & IIf(i = SensorCount - 1, ");", ",")
                Next i
                logOleDB.ExecuteSql(sql)

            End If

            '----- insert history -----
            If GasBase.Sampling = 0 Then
                ' mCount is the number of stored readings; reading i has its time in mDates(i) and
                ' its per-sensor values in GasDataHist(sensor, i).
                For i = 0 To mCount - 1
                    sql = "SELECT count(*)"
                    sql = sql & " FROM cHistory"
                    sql = sql & " Where RelNo=" & logSeqno
                    ' First duplicate test: a cHistory row under this header with exactly the same
                    ' reading time.
                    sql = sql & " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
                    MyData = logOleDB.SelectSqlScalar(sql)

                    If MyData = 0 Then
                        sql = "SELECT count(*)"
                        sql = sql & " FROM cHistory"
                        sql = sql & " Where RelNo=" & logSeqno
                        ' Second test, run only when the first finds nothing: the comparisons are
                        ' strict, so a reading is blocked only when it falls inside an existing
                        ' row's Cal_Date_pc_start to Cal_Date_pc window and not on either end.
                        sql = sql & " And Cal_Date_pc_start < #" & Format(mDates(i), LocaleDateFormat) & "#"
                        sql = sql & " And Cal_Date_pc > #" & Format(mDates(i), LocaleDateFormat) & "#"
                        MyData = logOleDB.SelectSqlScalar(sql)
                    End If

                    ' A row is inserted only when both counts are zero; MyData holds whichever
                    ' count ran last.
                    If MyData = 0 Then
                        ' The same MAX+1 scheme as the header, but on cHistory, so detail SeqNo
                        ' values are numbered separately from header SeqNo values.
                        sql = "SELECT MAX(SEQNO)+1"
                        sql = sql & " FROM cHistory"
                        MyData = logOleDB.SelectSqlScalar(sql)
                        If MyData Is System.DBNull.Value Then
                            cnts = 1
                        Else
                            cnts = MyData
                        End If

                        sql = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err, cal_Date_Pc_Start,"
                        sql = sql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,GAS1LOFLAG,"
                        sql = sql & "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1judge,GAS1LIFEWARNING,"

                        sql = sql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,GAS2LOFLAG,"
                        sql = sql & "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2judge,GAS2LIFEWARNING,"

                        sql = sql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,GAS3LOFLAG,"
                        sql = sql & "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3judge,GAS3LIFEWARNING,"

                        sql = sql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,GAS4LOFLAG,"
                        sql = sql & "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4judge,GAS4LIFEWARNING,"

                        sql = sql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,GAS5LOFLAG,"
                        sql = sql & "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5judge,GAS5LIFEWARNING,"

                        sql = sql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6Before,Gas6After,GAS6LOFLAG,"
                        sql = sql & "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6judge,GAS6LIFEWARNING"
                        sql = sql & ") Values ("
                        ' SeqNo and RelNo go in unquoted, and the user, station and serial are
                        ' cleaned and quoted the same way as in the header.
                        sql = sql & cnts & "," & logSeqno & ",'"
                        sql = sql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                        sql = sql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                        sql = sql & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

                        ' #12/31/1899# is the no-value date: when calDatePc equals it, or the
                        ' reading is earlier than calDatePc, the row gets an empty cradle, that
                        ' date for both PC times and 0 for process_err.
                        If calDatePc <> #12/31/1899# Then
                            ' A reading at or after calDatePc takes the cradle, both PC times and
                            ' err. For example, with calDatePc at 14:00, a reading at 14:05 gets
                            ' them and one at 13:59 does not.
                            If mDates(i) >= calDatePc Then
                                ' WriteDates is the moment of writing (Now), while Dates is the
                                ' reading's own time from mDates(i).
                                sql = sql & "#" & Format(Now, LocaleDateFormat) & "#,"
                                sql = sql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                                sql = sql & GasBase.LunchBreak & ","
                                sql = sql & "'" & Replace(cradle, "'", "''") & "',"
                                sql = sql & "#" & Format(calDatePc, LocaleDateFormat) & "#,"
                                sql = sql & err & ","   '1 means error
                                sql = sql & "#" & Format(calDatePcStart, LocaleDateFormat) & "#,"
                            Else
                                sql = sql & "#" & Format(Now, LocaleDateFormat) & "#,"
                                sql = sql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                                sql = sql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                            End If
                        Else
                            sql = sql & "#" & Format(Now, LocaleDateFormat) & "#,"
                            sql = sql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                            sql = sql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                        End If

                        ' Appends one six-column-group block per sensor in cHistory's column
                        ' order; unlike the header, an empty Names or Units is written as an empty
                        ' string, not a space.
                        For j = 0 To SensorCount - 1
                            sql = sql & "'" & Replace(GasLists(j).Names, "'", "''") & "','"
                            sql = sql & GasLists(j).FullScale & "','"
                            sql = sql & GasLists(j).Digit & "',"
                            sql = sql & GasLists(j).Points & ",'"
                            sql = sql & Replace(GasLists(j).Units, "'", "''") & "',"
                            sql = sql & GasLists(j).Ratio & ","
                            ' Enabled is appended as its own text form without quotes, whereas the
                            ' header converts it to True/False explicitly.
                            sql = sql & GasLists(j).Enabled & ",'"

                            ' GasDataHist is indexed sensor first, then reading, so these values
                            ' are sensor j's readings at time i.
                            sql = sql & GasDataHist(j, i).Before & "','"
                            sql = sql & GasDataHist(j, i).After & "',"
                            sql = sql & GasDataHist(j, i).LoFlag & ",'"

                            sql = sql & GasLists(j).FullScale_l & "','"
                            sql = sql & GasLists(j).Degit_l & "',"
                            sql = sql & GasLists(j).Point_l & ",'"
                            sql = sql & IIf(Len(GasLists(j).Unit_l) > 0, Replace(GasLists(j).Unit_l, "'", "''"), " ") & "','"
                            sql = sql & GasLists(j).Change_l & "','"
                            sql = sql & GasLists(j).Factor_l & "',"

                            ' BumpJudge fills the GasNjudge column and LifeWarning fills
                            ' GASNLIFEWARNING, both unquoted, matching their late position in the
                            ' column list.
                            sql = sql & GasDataHist(j, i).BumpJudge & "," & GasDataHist(j, i).LifeWarning

                            sql = sql & IIf(j = SensorCount - 1, ");", ",")
                        Next j
                        logOleDB.ExecuteSql(sql)
                    End If
                Next i
            Else
                ' The bump branch mirrors the calibration branch but works on the bump table,
                ' whose window columns are Date_pc_start and Date_pc.
                For i = 0 To mCount - 1
                    sqlQuary1 = "SELECT count(*)"
                    sqlQuary1 = sqlQuary1 & " FROM bump"
                    sqlQuary1 = sqlQuary1 & " Where RelNo=" & logSeqno
                    sqlQuary1 = sqlQuary1 & " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
                    MyData1 = logOleDB.SelectSqlScalar(sqlQuary1)

                    If MyData1 = 0 Then
                        sqlQuary1 = "SELECT count(*)"
                        sqlQuary1 = sqlQuary1 & " FROM bump"
                        sqlQuary1 = sqlQuary1 & " Where RelNo=" & logSeqno
                        sqlQuary1 = sqlQuary1 & " And Date_pc_start < #" & Format(mDates(i), LocaleDateFormat) & "#"
                        sqlQuary1 = sqlQuary1 & " And Date_pc > #" & Format(mDates(i), LocaleDateFormat) & "#"
                        MyData1 = logOleDB.SelectSqlScalar(sqlQuary1)
                    End If

                    If MyData1 = 0 Then
                        ' Bump rows take their SeqNo from the bump table's own maximum, starting
                        ' at 1 when the table is empty.
                        sqlQuary1 = "SELECT MAX(SEQNO)+1"
                        sqlQuary1 = sqlQuary1 & " FROM bump"
                        MyData1 = logOleDB.SelectSqlScalar(sqlQuary1)
                        If MyData1 Is System.DBNull.Value Then
                            cnts = 1
                        Else
                            cnts = MyData1
                        End If

                        ' Here Judge comes right after Before/After and before LoFlag, so the
                        ' value order in the loop below differs from the cHistory insert.
                        sql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err, Date_Pc_Start,"
                        sql = sql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                        sql = sql & "GAS1LOFLAG, GAS1FULL_L, GAS1DESIT_L, GAS1POINT_L, GAS1UNIT_L, GAS1CHANGE, GAS1FACTOR,"

                        sql = sql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                        sql = sql & "GAS2LOFLAG, GAS2FULL_L, GAS2DESIT_L, GAS2POINT_L, GAS2UNIT_L, GAS2CHANGE, GAS2FACTOR,"

                        sql = sql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                        sql = sql & "GAS3LOFLAG, GAS3FULL_L, GAS3DESIT_L, GAS3POINT_L, GAS3UNIT_L, GAS3CHANGE, GAS3FACTOR,"

                        sql = sql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                        sql = sql & "GAS4LOFLAG, GAS4FULL_L, GAS4DESIT_L, GAS4POINT_L, GAS4UNIT_L, GAS4CHANGE, GAS4FACTOR,"

                        sql = sql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,Gas5Judge,"
                        sql = sql & "GAS5LOFLAG, GAS5FULL_L, GAS5DESIT_L, GAS5POINT_L, GAS5UNIT_L, GAS5CHANGE, GAS5FACTOR,"

                        sql = sql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6Before,Gas6After,Gas6Judge,"
                        sql = sql & "GAS6LOFLAG, GAS6FULL_L, GAS6DESIT_L, GAS6POINT_L, GAS6UNIT_L, GAS6CHANGE, GAS6FACTOR"
                        sql = sql & ") Values ("
                        sql = sql & cnts & "," & logSeqno & ",'"
                        sql = sql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                        sql = sql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                        sql = sql & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

                        ' Same rule as for cHistory: the cradle, the PC times and err are kept
                        ' only for readings at or after a real calDatePc.
                        If calDatePc <> #12/31/1899# Then
                            If mDates(i) >= calDatePc Then
                                sql = sql & "#" & Format(Now, LocaleDateFormat) & "#,"
                                sql = sql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                                sql = sql & GasBase.LunchBreak & ","
                                sql = sql & "'" & Replace(cradle, "'", "''") & "',"
                                sql = sql & "#" & Format(calDatePc, LocaleDateFormat) & "#,"
                                sql = sql & err & ","   '1 means error
                                sql = sql & "#" & Format(calDatePcStart, LocaleDateFormat) & "#,"
                            Else
                                sql = sql & "#" & Format(Now, LocaleDateFormat) & "#,"
                                sql = sql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                                sql = sql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                            End If
                        Else
                            sql = sql & "#" & Format(Now, LocaleDateFormat) & "#,"
                            sql = sql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                            sql = sql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,#12/31/1899#,"
                        End If


                        ' Unlike the cHistory insert, FullScale, Digit, Before and After are
                        ' appended here without quotes, so each table keeps its own quoting.
                        For j = 0 To SensorCount - 1
                            sql = sql & "'" & Replace(GasLists(j).Names, "'", "''") & "',"
                            sql = sql & GasLists(j).FullScale & ","
                            sql = sql & GasLists(j).Digit & ","
                            sql = sql & GasLists(j).Points & ",'"
                            sql = sql & Replace(GasLists(j).Units, "'", "''") & "',"
                            sql = sql & GasLists(j).Ratio & ","
                            sql = sql & GasLists(j).Enabled & ","
                            sql = sql & GasDataHist(j, i).Before & ","
                            sql = sql & GasDataHist(j, i).After & ","
                            sql = sql & GasDataHist(j, i).BumpJudge & ","
                            sql = sql & GasDataHist(j, i).LoFlag & ",'"
                            sql = sql & GasLists(j).FullScale_l & "','"
                            sql = sql & GasLists(j).Degit_l & "',"
                            sql = sql & GasLists(j).Point_l & ",'"
                            sql = sql & IIf(Len(GasLists(j).Unit_l) > 0, Replace(GasLists(j).Unit_l, "'", "''"), " ") & "','"
                            sql = sql & GasLists(j).Change_l & "','"
                            ' Factor_l closes its literal with no trailing comma; the separator or
                            ' the closing bracket comes from the next line.
                            sql = sql & GasLists(j).Factor_l & "'"

                            sql = sql & IIf(j = SensorCount - 1, ");", ",")
                        Next j

                        logOleDB.ExecuteSql(sql)
                    End If
                Next i
            End If

            ' Only the first call with an empty SerialNo fills m_lastinterval, so later downloads
            ' leave it alone until something else clears the serial. It is reached only when every
            ' statement above succeeded.
            If m_lastinterval.SerialNo = "" Then
                m_lastinterval.UserID = GasBase.UserID
                m_lastinterval.StationID = GasBase.StationID
                m_lastinterval.SerialNo = GasBase.SerialNo

            End If
        Catch ex As Exception
            ' Message and stack trace are logged in RELEASE mode, then Throw passes the same
            ' exception on to the caller with its stack intact.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            Throw
        End Try
    End Sub

End Class
