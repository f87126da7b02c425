' Writes a CX5 device's latest calibration, bump and alarm-check results from the object's
' read-back properties into an Access database through OleDBCon, and reads setting event data
' inside one transaction. Every method builds its SQL as one concatenated string, passes text
' through ChkNullsQuotes, Replace or Val2SqlStr, and wraps dates in Access # delimiters formatted
' with LocaleDateFormat. New row keys come from MAX(SEQNO)+1 on the target table, so each key
' query has to run just before its matching insert. The latest-history inserts first delete the
' row for the same serial, user and station, which keeps one row per combination. Option Strict
' Off lets the Object results of scalar queries be assigned to Long and compared with 0 without
' explicit casts.
Option Strict Off
Option Explicit On 
Imports DockingPC2.General
Imports BaseCommunication

Partial Public Class CX5
    Inherits BaseDevice

    '**********************************************************
    ' Args         LogOleDB  : Access DB OleDB class
    ' Functions    InsertLastCalHist : LAST CALIBRATION INFO를 DB에 INSERT
    ' Returns      None
    ' Description  전역변수에 담겨 있는 정보를 DB에 저장한다.
    '**********************************************************
    Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDBCon)
        Dim sSQL As String = "Delete From cLatestHist Where "
        Dim i As Integer
        Dim seqNo As Long
        Dim o_seq_no As Object

        '반복되는 Serial No 가 있으면 지운다.
        sSQL &= " SerialNo='" & g_ClsOther.ChkNullsQuotes(SerialNo, 20) & "'"
        ' The delete key uses the same ChkNullsQuotes lengths as the insert below (20 for serial,
        ' 16 for user and station), so the values match what an earlier call of this method
        ' stored.
        sSQL &= " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        sSQL &= " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"
        ' The delete runs before the sequence query. If the deleted row held the highest SeqNo,
        ' that number is handed out again: with rows 1 to 7 and row 7 deleted, the new row also
        ' gets 7.
        logOleDB.ExecuteSql(sSQL)

        sSQL = "SELECT MAX(SEQNO)+1"
        sSQL &= " FROM cLatestHist"

        ' On an empty table MAX returns NULL, so NULL+1 comes back as DBNull and numbering starts
        ' at 1. Otherwise the next number follows the current maximum, for example 8 after 7.
        o_seq_no = logOleDB.SelectSqlScalar(sSQL)
        If o_seq_no Is System.DBNull.Value Then
            seqNo = 1
        Else
            seqNo = o_seq_no
        End If

        sSQL = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        sSQL &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        sSQL &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After,"
        sSQL &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3AutoCal,Gas3CalDate,Gas3Before,Gas3After"
        sSQL &= ") Values ("
        sSQL &= seqNo & ",'" & g_ClsOther.ChkNullsQuotes(User, 16) & "','" & _
                             g_ClsOther.ChkNullsQuotes(SerialNo, 20) & "','" & _
                             g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        ' WriteDates records the time of this call, not the time of the calibration. The
        ' calibration-limit column takes CalibrationPeriodCheckMethod.Read unquoted, so that value
        ' must already be valid SQL.
        sSQL &= "#" & Format(Now, LocaleDateFormat) & "#," & CalibrationPeriodCheckMethod.Read & ","

        ' The loop is inclusive, so it adds SensorCmdCount + 1 groups of eleven values. The number
        ' of groups must equal the three Gas groups in the column list, or the insert fails on a
        ' column count mismatch.
        For i = 0 To SensorCmdCount
            sSQL &= logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(FullScale.Read.Data(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(Digit.Read.Data(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(Point.Read.Point(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(Unit.Read.Data(i)) & ","
            ' Every row stores the constant -101 in the GasNRatio column instead of a value read
            ' from the device.
            sSQL &= logOleDB.Val2SqlStr(-101) & ","
            ' A channel counts as enabled when ch2port maps it to a port, meaning any value other
            ' than -1.
            sSQL &= IIf(ch2port(i) <> -1, "True", "False") & ","
            sSQL &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i)) & ","
            sSQL &= "#" & Format(LastCalibration.Read.CalDate(i), LocaleDateFormat) & "#,"
            sSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.After(i))

            ' The last group closes the Values list; every earlier group is followed by a comma
            ' that separates it from the next gas group.
            sSQL &= IIf(i = SensorCmdCount, ");", ",")
        Next i

        logOleDB.ExecuteSql(sSQL)
    End Sub

    '**********************************************************
    ' Args         LogOleDB  : Access DB OleDB class
    ' Functions    InsertLastBumpHist : LAST Bump INFO를 DB에 INSERT
    ' Returns      None
    ' Description  전역변수에 담겨 있는 정보를 DB에 저장한다.
    '**********************************************************
    Overrides Sub InsertLastBumpHist(ByVal logOleDB As OleDBCon)
        Dim sSQL As String = "Delete From cLatestBumpHist Where "
        Dim i As Integer
        Dim seqNo As Long
        Dim o_seq_no As Object

        '반복되는 Serial No 가 있으면 지운다.
        sSQL &= " SerialNo='" & g_ClsOther.ChkNullsQuotes(SerialNo, 20) & "'"
        sSQL &= " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        sSQL &= " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"
        logOleDB.ExecuteSql(sSQL)

        ' The bump table uses the same delete-then-MAX(SEQNO)+1 numbering as cLatestHist,
        ' including DBNull giving 1.
        sSQL = "SELECT MAX(SEQNO)+1"
        sSQL &= " FROM cLatestBumpHist"

        o_seq_no = logOleDB.SelectSqlScalar(sSQL)
        If o_seq_no Is System.DBNull.Value Then
            seqNo = 1
        Else
            seqNo = o_seq_no
        End If

        sSQL = "Insert Into cLatestBumpHist (SeqNo,UserID,SerialNo,StationID,WriteDates,BUMPLIMIT,"
        sSQL &= "GAS1NAME,GAS1DESIT,GAS1POINT,GAS1UNIT,GAS1ENABLE,GAS1CONCENTRATION,GAS1BUMPDATE,GAS1RESULT,"
        sSQL &= "Gas2Name,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,GAS2CONCENTRATION,GAS2BUMPDATE,GAS2RESULT"
        sSQL &= ") Values ("
        sSQL &= seqNo & ",'" & g_ClsOther.ChkNullsQuotes(User, 16) & "','" & _
                             g_ClsOther.ChkNullsQuotes(SerialNo, 20) & "','" & _
                             g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        sSQL &= "#" & Format(Now, LocaleDateFormat) & "#," & BumpPeriodCheckMethod.Read & ","

        ' Unlike the calibration loop, this one stops at SensorCmdCount - 1, giving SensorCmdCount
        ' groups of eight values. That count must match the two Gas groups named in the column
        ' list.
        For i = 0 To SensorCmdCount - 1
            sSQL &= logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(Digit.Read.Data(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(Point.Read.Point(i)) & ","
            sSQL &= logOleDB.Val2SqlStr(Unit.Read.Data(i)) & ","
            sSQL &= IIf(ch2port(i) <> -1, "True", "False") & ","
            ' Values go to columns by position: After fills GASnCONCENTRATION, CalDate fills
            ' GASnBUMPDATE and Before fills GASnRESULT. UpdatePortBump uses the same mapping.
            sSQL &= logOleDB.Val2SqlStr(LastBump.Read.After(i)) & ","
            sSQL &= "#" & Format(LastBump.Read.CalDate(i), LocaleDateFormat) & "#,"
            sSQL &= logOleDB.Val2SqlStr(LastBump.Read.Before(i))
            'GasName,GasConc,BumpDate,BumpResult
            sSQL &= IIf(i = SensorCmdCount - 1, ");", ",")
        Next i

        logOleDB.ExecuteSql(sSQL)
    End Sub

    '*******************************************************************************************
    ' Args         logOleDB        : DB Class
    '              cradleNo        : Cradle Number
    '              CalDatePc       : Calibration Date
    ' Functions    InsertAlarmCheck: Alarm Check Data를 DB로 변환한다.
    ' Returns      None
    ' Description  Alarm Check Data를 DB로 변환한다.
    '*******************************************************************************************
    Friend Overrides Sub InsertAlarmCheck(ByVal logOleDB As OleDBCon, _
                                            ByVal cradleNo As String, _
                                            ByVal calDatePc As Date)
        Dim sSQL As String
        Dim o_seq_no As Object
        Dim seqNo As Long, rtnNo As Long
        Dim i As Integer

        ' A negative result means no Log_Head row exists yet for this alarm-check header. Any
        ' other value is used directly as RelNo, which links the Alarm_Check row to that header.
        rtnNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmCheck)

        '이미 등록된 릴레이션 헤더가 없다. 새로운 릴레이션 헤더를 만들자!!
        If rtnNo < 0 Then
            sSQL = "SELECT MAX(SEQNO)+1"
            sSQL &= " FROM Log_Head"

            o_seq_no = logOleDB.SelectSqlScalar(sSQL)
            If o_seq_no Is System.DBNull.Value Then
                rtnNo = 1
            Else
                ' The new header's number comes from MAX(SEQNO)+1 on Log_Head, starting at 1 when
                ' the table is empty. It stays in rtnNo so the Alarm_Check row below can point at
                ' it.
                rtnNo = o_seq_no
            End If

            sSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
            sSQL &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSQL &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,"
            sSQL &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSQL &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa"
            sSQL &= ") Values ("
            sSQL &= rtnNo & ","
            ' The header is written with the fixed name 'Alarm Check', type 15, model 'CX-5' and
            ' folder '-----'. Its dates, user, station, serial and logging settings come from
            ' GasBase.
            sSQL &= "'Alarm Check',"
            sSQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sSQL &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            sSQL &= 15 & ","
            sSQL &= "'CX-5',"
            sSQL &= g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            sSQL &= GasBase.Interval & ","
            sSQL &= GasBase.Sampling & ","
            sSQL &= "'-----',"
            sSQL &= GasBase.Dcount & ","
            sSQL &= GasBase.LunchBreak & ","

            ' Each gas adds fifteen values, in the order of one GasN group in the column list. The
            ' loop runs SensorCount times, and that count must equal the two groups listed.
            For i = 0 To SensorCount - 1
                ' An empty gas name or unit is stored as a single space rather than an empty
                ' string. Numeric fields are converted to text, quoted, and have their single
                ' quotes doubled.
                sSQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & Replace(CStr(GasLists(i).FullScale), "'", "''") & "','" & Replace(CStr(GasLists(i).Digit), "'", "''") & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                sSQL &= GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                sSQL &= "'" & Replace(CStr(GasLists(i).Max), "'", "''") & "','" & Replace(CStr(GasLists(i).Avr), "'", "''") & "','" & Replace(CStr(GasLists(i).Min), "'", "''") & "',"
                sSQL &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sSQL &= Replace(CStr(GasLists(i).Warning), "'", "''") & "','" & Replace(CStr(GasLists(i).Alarm), "'", "''") & "','" & Replace(CStr(GasLists(i).Stel), "'", "''") & "','" & Replace(CStr(GasLists(i).Twa), "'", "''") & "'"
                sSQL &= IIf(i = SensorCount - 1, ");", ",")
            Next i

            logOleDB.ExecuteSql(sSQL)
        End If

        ' This count makes the insert idempotent per header and date. A second call with the same
        ' RelNo and calDatePc finds one row and adds nothing.
        sSQL = "SELECT count(*)"
        sSQL &= " FROM Alarm_Check"
        sSQL &= " Where RelNo=" & rtnNo
        sSQL &= " And Dates=#" & Format(calDatePc, LocaleDateFormat) & "#"

        o_seq_no = logOleDB.SelectSqlScalar(sSQL)
        ' The Object returned by the count is compared with 0 through late binding, which Option
        ' Strict Off allows.
        If o_seq_no = 0 Then
            sSQL = "SELECT MAX(SEQNO)+1"
            sSQL &= " FROM Alarm_Check"

            o_seq_no = logOleDB.SelectSqlScalar(sSQL)
            If o_seq_no Is System.DBNull.Value Then
                seqNo = 1
            Else
                seqNo = o_seq_no
            End If

            sSQL = "Insert Into Alarm_Check (SeqNo,RelNo,UserID,StationID, SerialNo,"
            sSQL &= " WriteDates, Dates, CRADLE, Date_Pc,"
            sSQL &= " VIBRATION, LIGHT, BUZZER"
            sSQL &= ") Values ("
            sSQL &= seqNo & "," & rtnNo & "," & _
                    "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & _
                    g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & _
                    g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' Dates and Date_Pc both receive calDatePc, while WriteDates receives the current
            ' time. The cradle number is quoted with its single quotes doubled.
            sSQL &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(calDatePc, LocaleDateFormat) & "#,'" & Replace(cradleNo, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#,"

            'Alarm Check Data
            sSQL &= Cradle.AlarmCheckResult.Data1 & "," & _
                    Cradle.AlarmCheckResult.Data2 & "," & _
                    Cradle.AlarmCheckResult.Data3 & ")"

            logOleDB.ExecuteSql(sSQL)
        End If
    End Sub

    '**********************************************************
    ' Args         LogOleDB  : Access DB OleDB class
    ' Functions    PortCalibration Data 를 DB에 update 한다.
    ' Returns      None
    ' Description  
    '************************************************ ******
    Overrides Sub UpdatePortCal(ByVal logOleDB As OleDBCon)
        Dim sSQL As String
        Dim intPrmX As Integer
        Try
            sSQL = "UPDATE PORT SET "

            ' Column suffixes are 1-based while the LastCalibration arrays are 0-based. With
            ' m_SensorCmdCount = 2, columns CAL_DATE1 to CAL_DATE3 take indices 0 to 2.
            For intPrmX = 1 To m_SensorCmdCount + 1
                sSQL &= "  CAL_DATE" & intPrmX & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(intPrmX - 1))
                sSQL &= ", CAL_BEFORE" & intPrmX & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.Before(intPrmX - 1))
                sSQL &= ", CAL_AFTER" & intPrmX & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.After(intPrmX - 1))
                sSQL &= ", CAL_BEFORE" & intPrmX & "isL = " & logOleDB.Val2SqlStr(LastCalibration.Read.BeforeIsLo(intPrmX - 1))
                sSQL &= ", CAL_AFTER" & intPrmX & "isL = " & logOleDB.Val2SqlStr(LastCalibration.Read.AfterIsLo(intPrmX - 1))
                ' No comma follows the last sensor's group, so the WHERE clause attaches directly
                ' to the SET list.
                sSQL &= IIf(intPrmX = m_SensorCmdCount + 1, "", ",")
            Next intPrmX
            ' Only the PORT row whose ID equals this object's ID is updated.
            sSQL &= " WHERE ID = " & logOleDB.Val2SqlStr(ID)

            logOleDB.ExecuteSql(sSQL)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    '**********************************************************
    ' Args         LogOleDB  : Access DB OleDB class
    ' Functions    Port BumpData 를 DB에 update 한다.
    ' Returns      None
    ' Description  
    '************************************************ ******
    Overrides Sub UpdatePortBump(ByVal logOleDB As OleDBCon)
        Dim sSQL As String
        Dim intPrmX As Integer
        Try
            sSQL = "UPDATE PORT SET "

            ' The bump update writes m_SensorCmdCount sensor groups, one fewer than UpdatePortCal,
            ' with the same 1-based column and 0-based index offset.
            For intPrmX = 1 To m_SensorCmdCount
                sSQL &= "  BUMP_DATE" & intPrmX & " = " & logOleDB.Val2SqlStr(LastBump.Read.CalDate(intPrmX - 1))
                ' As in InsertLastBumpHist, Before supplies the result and After supplies the
                ' concentration.
                sSQL &= ", BUMP_RESULT" & intPrmX & " = " & logOleDB.Val2SqlStr(LastBump.Read.Before(intPrmX - 1))
                sSQL &= ", BUMP_CONCENTRATION" & intPrmX & " = " & logOleDB.Val2SqlStr(LastBump.Read.After(intPrmX - 1))
                sSQL &= ", BUMP_RESULT" & intPrmX & "isL = " & logOleDB.Val2SqlStr(LastBump.Read.BeforeIsLo(intPrmX - 1))
                sSQL &= ", BUMP_CONCENTRATION" & intPrmX & "isL = " & logOleDB.Val2SqlStr(LastBump.Read.AfterIsLo(intPrmX - 1))
                sSQL &= IIf(intPrmX = m_SensorCmdCount, "", ",")
            Next intPrmX
            sSQL &= " WHERE ID = " & logOleDB.Val2SqlStr(ID)

            logOleDB.ExecuteSql(sSQL)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Function SettingEventFileRead(ByVal logOleDB As OleDBCon, ByVal fpath As String) As Integer
        Dim uPntADS As Integer, bCycleEX As Boolean
        Dim rtn As Integer

        Try
            ' Both passes below run inside one transaction, so a failure in either one rolls back
            ' everything read so far.
            logOleDB.Begin()

            ' getPntAds returns through its ByRef arguments the current pointer address and
            ' whether the record area has wrapped.
            Call getPntAds(fpath, &HC, uPntADS, bCycleEX)

            If bCycleEX = True Then
                ' When the area has wrapped, the span from the pointer to the area's end is
                ' processed first, then the span from the start to just before the pointer. With
                ' start 100, size 50 and pointer 120, addresses 120 to 149 are read before 100 to
                ' 119.
                rtn = SettingEventFileRead_sub(logOleDB, fpath, uPntADS, SettingSectorSp + SettingSectorSz - 1)
            End If
            rtn = SettingEventFileRead_sub(logOleDB, fpath, SettingSectorSp, uPntADS - 1)

            logOleDB.CommitSubTrans()
            ' Returns 0 after a commit and -9 after a logged exception and rollback.
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function

End Class
