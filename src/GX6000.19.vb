Option Strict Off
Option Explicit On

Imports DockingPC2.General
Imports System.Math
Partial Public Class GX6000
    Inherits DockingPC2.BaseDevice

    ''' <summary>
    ''' Replaces the latest-calibration record in cLatestHist for this instrument, user and station
    ''' with one built from the current sensor reads. The delete runs first, so at most one row
    ''' remains for each serial, user and station. The whole insert is assembled as one literal SQL
    ''' string and run through ExecuteSql.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDbCon)

        Dim SQL As String
        Dim I As Integer
        Dim SeqNo As Long
        Dim objSeqNo As Object

        'Check Duplicate
        SQL = "Delete From cLatestHist Where "
        SQL = SQL & " SerialNo='" & g_ClsOther.ChkNulls(SerialNo, 20) & "'"
        SQL = SQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        SQL = SQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"

        logOleDB.ExecuteSql(SQL)

        ' The next number is computed after the delete, so if the removed row held the highest
        ' SeqNo that number is reused. For example, with rows 1 to 5 and row 5 deleted, MAX+1
        ' gives 5 again. On an empty table MAX returns NULL, which is turned into 1 below.
        SQL = "SELECT MAX(SEQNO)+1"
        SQL = SQL & " FROM cLatestHist"

        objSeqNo = logOleDB.SelectSqlScalar(SQL)
        If objSeqNo Is DBNull.Value Then
            SeqNo = 1
        Else
            SeqNo = CLng(objSeqNo)
        End If

        ' The column list fixes six gas blocks, and only gases 5 and 6 carry the two extra lo-flag
        ' columns. The loop below has to emit its values in exactly this order and count.
        SQL = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        SQL = SQL & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,GAS1LIFEWARNING,"
        SQL = SQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After,GAS2LIFEWARNING,"
        SQL = SQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3AutoCal,Gas3CalDate,Gas3Before,Gas3After,GAS3LIFEWARNING,"
        SQL = SQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4AutoCal,Gas4CalDate,Gas4Before,Gas4After,GAS4LIFEWARNING,"
        SQL = SQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5AutoCal,Gas5CalDate,Gas5Before,Gas5After,GAS5LIFEWARNING,Gas5BeforeLoFlag, Gas5AfterLoFlag,"
        SQL = SQL & "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6AutoCal,Gas6CalDate,Gas6Before,Gas6After,GAS6LIFEWARNING,Gas6BeforeLoFlag, Gas6AfterLoFlag"
        SQL = SQL & ") Values ("
        SQL = SQL & SeqNo & ",'" & g_ClsOther.ChkNullsQuotes(User, 16) & "','" & g_ClsOther.ChkNulls(SerialNo, 20) & "','" & g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        ' Dates are wrapped in # delimiters, the Access/Jet date literal form, and formatted with
        ' LocaleDateFormat. WriteDates takes the PC's current time. The limit column takes
        ' CalibrationPeriodCheckMethod.Read, written unquoted.
        SQL = SQL & "#" & Format(Now, LocaleDateFormat) & "#," & CalibrationPeriodCheckMethod.Read & ","

        ' Each pass appends one twelve-value gas block, plus two values for indices 4 and 5.
        ' SensorCmdCount must line up with the six blocks named in the column list for the value
        ' count to match.
        For I = 0 To SensorCmdCount - 1
            SQL = SQL & logOleDB.Val2SqlStr(Name.Read.Data(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(FullScale.Read.Data(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(Digit.Read.Data(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(Point.Read.Point(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(Unit.Read.Data(I)) & ","
            ' The Ratio column receives the fixed value -101 for every gas rather than a read
            ' value.
            SQL = SQL & logOleDB.Val2SqlStr(-101) & ","
            ' A gas is stored as enabled when ch2port maps its index to anything other than -1.
            SQL = SQL & IIf(ch2port(I) <> -1, "True", "False") & ","
            SQL = SQL & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(I)) & ","
            SQL = SQL & "#" & Format(LastCalibration.Read.CalDate(I), LocaleDateFormat) & "#,"
            SQL = SQL & logOleDB.Val2SqlStr(LastCalibration.Read.Before(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(LastCalibration.Read.After(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(Me.LifeWarning(I))
            ' Indices 4 and 5 are gases 5 and 6, the only blocks whose columns include BeforeIsLo
            ' and AfterIsLo.
            If I = 4 Or I = 5 Then
                SQL = SQL & "," & logOleDB.Val2SqlStr(LastCalibration.Read.BeforeIsLo(I))
                SQL = SQL & "," & logOleDB.Val2SqlStr(LastCalibration.Read.AfterIsLo(I))
            End If
            ' Blocks are separated by commas, and the last block closes the Values list with ");"
            ' instead.
            SQL = SQL & IIf(I = SensorCmdCount - 1, ");", ",")
        Next I

        logOleDB.ExecuteSql(SQL)

    End Sub

    ''' <summary>
    ''' Uses the same delete-then-insert pattern as InsertLastCalHist, but on cLatestBumpHist,
    ''' keeping one latest bump record per serial, user and station. BumpPeriodCheckMethod goes in
    ''' the BUMPLIMIT column.
    ''' </summary>
    Public Overrides Sub InsertLastBumpHist(ByVal logOleDB As OleDbCon)

        Dim SQL As String
        Dim I As Integer
        Dim SeqNo As Long
        Dim objSeqNo As Object

        'Check Duplicate
        SQL = "Delete From cLatestBumpHist Where "
        SQL = SQL & " SerialNo='" & g_ClsOther.ChkNulls(SerialNo, 20) & "'"
        SQL = SQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        SQL = SQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"

        logOleDB.ExecuteSql(SQL)


        ' As in the calibration history, the number is taken after the delete, and an empty table
        ' yields 1.
        SQL = "SELECT MAX(SEQNO)+1"
        SQL = SQL & " FROM cLatestBumpHist"

        objSeqNo = logOleDB.SelectSqlScalar(SQL)
        If objSeqNo Is DBNull.Value Then
            SeqNo = 1
        Else
            SeqNo = CLng(objSeqNo)
        End If


        ' Bump blocks have eight columns, with no full scale, ratio or life warning. Gases 5 and 6
        ' add the concentration and result lo flags.
        SQL = "Insert Into cLatestBumpHist (SeqNo,UserID,SerialNo,StationID,WriteDates,BUMPLIMIT,"
        SQL = SQL & "GAS1NAME,GAS1DESIT,GAS1POINT,GAS1UNIT,GAS1ENABLE,GAS1CONCENTRATION,GAS1BUMPDATE,GAS1RESULT,"
        SQL = SQL & "Gas2Name,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,GAS2CONCENTRATION,GAS2BUMPDATE,GAS2RESULT,"
        SQL = SQL & "Gas3Name,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,GAS3CONCENTRATION,GAS3BUMPDATE,GAS3RESULT,"
        SQL = SQL & "Gas4Name,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,GAS4CONCENTRATION,GAS4BUMPDATE,GAS4RESULT,"
        SQL = SQL & "Gas5Name,Gas5Desit,Gas5Point,Gas5Unit,Gas5Enable,GAS5CONCENTRATION,GAS5BUMPDATE,GAS5RESULT,GAS5CONCENTRATIONLoFlag,GAS5RESULTLoFlag,"
        SQL = SQL & "Gas6Name,Gas6Desit,Gas6Point,Gas6Unit,Gas6Enable,GAS6CONCENTRATION,GAS6BUMPDATE,GAS6RESULT,GAS6CONCENTRATIONLoFlag,GAS6RESULTLoFlag"
        SQL = SQL & ") Values ("
        SQL = SQL & SeqNo & ",'" & g_ClsOther.ChkNullsQuotes(User, 16) & "','" & g_ClsOther.ChkNulls(SerialNo, 20) & "','" & g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        SQL = SQL & "#" & Format(Now, LocaleDateFormat) & "#," & BumpPeriodCheckMethod.Read & ","

        For I = 0 To SensorCmdCount - 1
            SQL = SQL & logOleDB.Val2SqlStr(Name.Read.Data(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(Digit.Read.Data(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(Point.Read.Point(I)) & ","
            SQL = SQL & logOleDB.Val2SqlStr(Unit.Read.Data(I)) & ","
            SQL = SQL & IIf(ch2port(I) <> -1, "True", "False") & ","
            ' By column order, LastBump.After lands in GASnCONCENTRATION and, after the date,
            ' LastBump.Before lands in GASnRESULT. The lo flags follow the same pairing: AfterIsLo
            ' first, then BeforeIsLo.
            SQL = SQL & logOleDB.Val2SqlStr(LastBump.Read.After(I)) & ","
            SQL = SQL & "#" & Format(LastBump.Read.CalDate(I), LocaleDateFormat) & "#,"
            SQL = SQL & logOleDB.Val2SqlStr(LastBump.Read.Before(I))
            If I = 4 Or I = 5 Then
                SQL = SQL & "," & logOleDB.Val2SqlStr(LastBump.Read.AfterIsLo(I))
                SQL = SQL & "," & logOleDB.Val2SqlStr(LastBump.Read.BeforeIsLo(I))
            End If
            ' Separator or terminator, as in the calibration loop: a comma between blocks, and
            ' ");" after the last one.
            SQL = SQL & IIf(I = SensorCmdCount - 1, ");", ",")
        Next I

        logOleDB.ExecuteSql(SQL)

    End Sub

    ''' <summary>
    ''' Records an alarm-check result linked to a Log_Head entry. CheckDuplicate returns an existing
    ''' header's number, or a negative value when there is none, in which case a new header is
    ''' written first. The Alarm_Check row is then tied to the header through RelNo and added only
    ''' when none exists for that header and PC date.
    ''' </summary>
    Friend Overrides Sub InsertAlarmCheck(ByVal logOleDB As OleDbCon, ByVal cradleName As String, ByVal calDatePc As Date)

        Dim SQL As String
        Dim I As Integer
        Dim MaxSeqNo As Long
        Dim IDNo As Long

        IDNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmCheck)

        ' When no header exists, IDNo becomes Log_Head's MAX(SEQNO)+1, or 1 on an empty table. The
        ' same IDNo is reused as RelNo below, so the header insert has to come before the detail.
        If IDNo < 0 Then

            SQL = "SELECT MAX(SEQNO)+1"
            SQL = SQL & " FROM Log_Head"

            Dim objMaxSeqNo As Object = logOleDB.SelectSqlScalar(SQL)
            If objMaxSeqNo Is DBNull.Value Then
                IDNo = 1
            Else
                IDNo = CLng(objMaxSeqNo)
            End If

            'Insert detail into Log header
            SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"

            ' Each gas contributes 23 columns in three groups: identity and display settings, then
            ' recorded statistics and alarm levels, then the _l fields ending in the lo flag. The
            ' loop writes its values in the same order.
            SQL = SQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SQL = SQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SQL = SQL & "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"

            SQL = SQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            SQL = SQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            SQL = SQL & "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"

            SQL = SQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            SQL = SQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            SQL = SQL & "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"

            SQL = SQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            SQL = SQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            SQL = SQL & "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"

            SQL = SQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            SQL = SQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            SQL = SQL & "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"

            SQL = SQL & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            SQL = SQL & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            SQL = SQL & "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"

            SQL = SQL & ") Values ("

            'autointeger
            SQL = SQL & IDNo & ","

            'Operation Name
            SQL = SQL & "'Alarm Check',"

            '----- Create in PC2 
            'Create Data
            SQL = SQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"

            'Last Update
            SQL = SQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"

            'User ID
            SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            'Station ID 
            SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            'Serial No
            SQL = SQL & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

            'GX-6000 Type
            SQL = SQL & CStr(15) & ","
            'GX-6000 Model
            SQL = SQL & "'GX-6000',"

            'GX-6000 Rom Revolution
            SQL = SQL & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","

            'Interval
            SQL = SQL & GasBase.Interval & ","
            'Sampling Cycle
            SQL = SQL & GasBase.Sampling & ","
            'Folder
            SQL = SQL & "'-----',"
            'Dust Count
            SQL = SQL & GasBase.Dcount & ","
            'LunchBreak
            SQL = SQL & GasBase.LunchBreak & ","
            'LEL-Lo
            SQL = SQL & GasBase.LEL_lo & ","
            'LEL-Hi
            SQL = SQL & GasBase.LEL_hi & ","
            'ppm-Lo
            SQL = SQL & GasBase.ppm_lo & ","
            'ppm-Hi
            SQL = SQL & GasBase.ppm_hi & ","
            'vol% Lo
            SQL = SQL & GasBase.vol_lo & ","
            'vol% Hi
            SQL = SQL & GasBase.vol_hi & ","

            ' Header values come from GasBase and GasLists, not from the Read properties used by
            ' the history methods. The loop runs over SensorCount rather than SensorCmdCount.
            For I = 0 To SensorCount - 1

                'Gas Lists. Enabled, Points, Ratio desc. ratio, digit, gas name (32)
                SQL = SQL & "'" & IIf(Len(GasLists(I).Names) > 0, Replace(GasLists(I).Names, "'", "''"), " ") & "','" & GasLists(I).FullScale & "','" & GasLists(I).Digit & "'," & IIf(GasLists(I).Enabled, "True", "False") & ","
                ' As with the name above, single quotes in the unit are doubled for the SQL
                ' literal, and an empty unit is stored as a single space.
                SQL = SQL & GasLists(I).Points & ",'" & IIf(Len(GasLists(I).Units) > 0, Replace(GasLists(I).Units, "'", "''"), " ") & "',"

                'Gas Max., Avr., Min.
                SQL = SQL & "'" & GasLists(I).Max & "','" & GasLists(I).Avr & "','" & GasLists(I).Min & "',"

                ' MaxDate and MinDate use the same # date literal and LocaleDateFormat as the
                ' other dates.
                SQL = SQL & "#" & Format(GasLists(I).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(I).MinDate, LocaleDateFormat) & "#,'"

                'Warning, alarm, Stel alarm, Twa alarm
                SQL = SQL & GasLists(I).Warning & "','" & GasLists(I).Alarm & "','" & GasLists(I).Stel & "','" & GasLists(I).Twa & "'," & GasLists(I).Ratio & ",'"

                ' Fills the _l group. AlarmLoFlag closes each block, and after the last sensor the
                ' same step also closes the Values list with ");".
                SQL = SQL & GasLists(I).FullScale_l & "','" & GasLists(I).Degit_l & "'," & GasLists(I).Point_l & ",'" & IIf(Len(GasLists(I).Unit_l) > 0, Replace(GasLists(I).Unit_l, "'", "''"), " ") & "','" & GasLists(I).Change_l & "','" & GasLists(I).Factor_l & "'," & GasLists(I).AlarmLoFlag & IIf(I = SensorCount - 1, ");", ",")
            Next I

            ' This runs only inside the If, so a header that CheckDuplicate already found is
            ' reused as it stands and never rewritten.
            logOleDB.ExecuteSql(SQL)
        End If

        ' The detail's duplicate check matches on RelNo and the PC date. Calling again with the
        ' same header and calDatePc therefore writes nothing.
        SQL = "SELECT count(*)"
        SQL = SQL & " FROM Alarm_Check"
        SQL = SQL & " Where RelNo=" & IDNo
        SQL = SQL & " And Dates=#" & Format(calDatePc, LocaleDateFormat) & "#"

        Dim objCnt As Object = logOleDB.SelectSqlScalar(SQL)
        ' With Option Strict Off, the scalar object is compared against 0 by late binding.
        If objCnt = 0 Then

            SQL = "SELECT MAX(SEQNO)+1"
            SQL = SQL & " FROM Alarm_Check"

            ' Alarm_Check keeps its own sequence, separate from Log_Head, with the same NULL-to-1
            ' rule.
            Dim objSeqNo As Object = logOleDB.SelectSqlScalar(SQL)
            If objSeqNo Is DBNull.Value Then
                MaxSeqNo = 1
            Else
                MaxSeqNo = CLng(objSeqNo)
            End If

            SQL = "Insert Into Alarm_Check (SeqNo,RelNo,UserID,StationID, SerialNo,"
            SQL = SQL & " WriteDates, Dates, CRADLE, Date_Pc,"
            SQL = SQL & " VIBRATION, LIGHT, BUZZER"
            SQL = SQL & ") Values ("
            SQL = SQL & MaxSeqNo & "," & IDNo & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' Dates and Date_Pc both take calDatePc, while WriteDates takes the current time. The
            ' cradle name has its single quotes doubled.
            SQL = SQL & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(calDatePc, LocaleDateFormat) & "#,'" & Replace(cradleName, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#,"
            ' Data1, Data2 and Data3 of Cradle.AlarmCheckResult fill VIBRATION, LIGHT and BUZZER
            ' in that order, written unquoted.
            SQL = SQL & Cradle.AlarmCheckResult.Data1 & "," & Cradle.AlarmCheckResult.Data2 & "," & Cradle.AlarmCheckResult.Data3 & ")"
            logOleDB.ExecuteSql(SQL)

        End If

    End Sub


End Class
