' Builds and runs literal INSERT statements that copy the device's current settings into log
' tables keyed by one record ID: per-sensor columns in PORT, parameter rows in PARAM and
' PARAM_CX5, and a TABLE_DATA row holding the user and station lists. Every value passes through
' the connection's Val2SqlStr before it is concatenated, while the ID is appended as a bare
' number. Each statement's column list and value list must therefore stay in the same order and
' count. The user and station lists are stored as text of numbered, separator-joined lines, which
' the list-to-text helpers write and the text-to-list helpers read back in line order. A channel
' lookup checks whether a sensor slot has a name other than "---", and private structures group
' fields for setting-change, alarm, history and interval records.
Partial Public Class CX5 : Inherits BaseDevice
#Region "ログ関連"
    ''' <summary>
    ''' PORT テーブルへのINSERT SQL文を実行する
    ''' </summary>
    ''' <param name="newID">INSERT先のID</param>
    ''' <param name="logOleDB">接続事項</param>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim i As Integer
        Dim SQL4 As String
        ' The statement holds one ID column plus 35 columns per sensor slot, each named with the
        ' slot number as a suffix; with SensorCmdCount = 4 the loop runs five times and the list
        ' has 1 + 5 × 35 = 176 columns.
        SQL4 = "INSERT INTO PORT("
        SQL4 = SQL4 & "ID, "
        ' Slots are numbered from 1 in column names but read from index i - 1 in the setting
        ' arrays, so slot 1 maps to index 0 and the last slot to index SensorCmdCount.
        For i = 1 To SensorCmdCount + 1
            SQL4 = SQL4 & "GASNAME" & i & ","
            SQL4 = SQL4 & "SENSOR_TYPE" & i & ","
            SQL4 = SQL4 & "POINT" & i & ","
            SQL4 = SQL4 & "ZERO_SUPPRESS" & i & ","
            SQL4 = SQL4 & "FULL_SCALE" & i & ","
            SQL4 = SQL4 & "DIGIT" & i & ","
            SQL4 = SQL4 & "UNIT" & i & ","
            SQL4 = SQL4 & "WARNING" & i & ","
            SQL4 = SQL4 & "ALARM" & i & ","
            SQL4 = SQL4 & "STEL" & i & ","
            SQL4 = SQL4 & "TWA" & i & ","
            SQL4 = SQL4 & "CAL_DATE" & i & ","
            SQL4 = SQL4 & "CAL_BEFORE" & i & ","
            SQL4 = SQL4 & "CAL_AFTER" & i & ","
            SQL4 = SQL4 & "BUMP_DATE" & i & ","
            SQL4 = SQL4 & "BUMP_RESULT" & i & ","
            SQL4 = SQL4 & "BUMP_CONCENTRATION" & i & ","
            SQL4 = SQL4 & "AUTO_CAL" & i & ","
            SQL4 = SQL4 & "ZERO_FOLLOWER" & i & ","
            SQL4 = SQL4 & "STARTDATE" & i & ","
            SQL4 = SQL4 & "CHANNEL_MAP" & i & ","
            SQL4 = SQL4 & "FACTOR" & i & ","

            ' The second group of 13 columns per slot takes the low-range values (Point_l,
            ' FullScale_l, Digit_l, Unit_l and the SensorIsLo, BeforeIsLo and AfterIsLo flags), in
            ' the same order that the value loop emits them.
            SQL4 = SQL4 & "POINT" & i & "_l,"
            SQL4 = SQL4 & "FULL_SCALE" & i & "_l,"
            SQL4 = SQL4 & "DIGIT" & i & "_l,"
            SQL4 = SQL4 & "UNIT" & i & "_l,"
            SQL4 = SQL4 & "WARNING" & i & "isL,"
            SQL4 = SQL4 & "ALARM" & i & "isL,"
            SQL4 = SQL4 & "STEL" & i & "isL,"
            SQL4 = SQL4 & "TWA" & i & "isL,"
            SQL4 = SQL4 & "CAL_BEFORE" & i & "isL,"
            SQL4 = SQL4 & "CAL_AFTER" & i & "isL,"
            SQL4 = SQL4 & "BUMP_RESULT" & i & "isL,"
            SQL4 = SQL4 & "BUMP_CONCENTRATION" & i & "isL,"
            SQL4 = SQL4 & "AUTO_CAL" & i & "isL"

            ' A comma goes between slots but not after the last one, so the closing parenthesis
            ' directly follows the final AUTO_CAL column.
            SQL4 = SQL4 & IIf(i < SensorCmdCount + 1, ",", "")
        Next
        SQL4 = SQL4 & ") VALUES ("
        SQL4 = SQL4 & " " & newID & ", "
        ' This loop must mirror the column loop line for line; adding or moving a column in one
        ' loop but not the other shifts every later value into the wrong column or breaks the
        ' column count.
        For i = 1 To SensorCmdCount + 1
            SQL4 = SQL4 & logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(SensorType.Read.Type(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) & ","
            ' Unit is stored as the text that g_ClsOther.StrUnitCode returns for the unit code,
            ' not as the raw code.
            SQL4 = SQL4 & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","
            ' Calibration and bump dates are formatted with LocaleDateFormat before quoting, while
            ' STARTDATE below is passed to Val2SqlStr unformatted.
            SQL4 = SQL4 & logOleDB.Val2SqlStr(Format(LastCalibration.Read.CalDate(i - 1), LocaleDateFormat)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(Format(LastBump.Read.CalDate(i - 1), LocaleDateFormat)) & ","
            ' BUMP_RESULT and BUMP_CONCENTRATION take the bump record's Before and After values
            ' respectively.
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(SensorDate.Read.StartDate(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(PortChannel.Read.Sensor(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(Factor(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(Point.Read.Point_l(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(AllGasData.Read.FullScale_l(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(AllGasData.Read.Digit_l(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit_l(i - 1))) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(STELAlarm.Read.SensorIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastCalibration.Read.BeforeIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastCalibration.Read.AfterIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastBump.Read.BeforeIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(LastBump.Read.AfterIsLo(i - 1)) & ","
            SQL4 = SQL4 & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorIsLo(i - 1))
            SQL4 = SQL4 & IIf(i < SensorCmdCount + 1, ",", "")
        Next
        SQL4 = SQL4 & ")"
        logOleDB.ExecuteSql(SQL4)
    End Sub
    ''' <summary>
    '''PARAM_CX5 テーブルへのINSERT SQL文を実行する
    ''' </summary>
    ''' <param name="newID">INSERT先のID</param>
    ''' <param name="logOleDB">接続事項</param>
    Private Sub Insert_param_CX5(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQL4 As String
        ' Writes one PARAM_CX5 row of 18 columns; the value list below follows the same order one
        ' to one.
        SQL4 = "INSERT INTO PARAM_CX5("
        SQL4 = SQL4 & "ID ,"
        SQL4 = SQL4 & "ALARM_PATTERN2ND ,"
        SQL4 = SQL4 & "AUTO_STOP ,"
        SQL4 = SQL4 & "AUTO_RESET ,"
        SQL4 = SQL4 & "TWA_A1H ,"
        SQL4 = SQL4 & "AUTO_START ,"
        SQL4 = SQL4 & "AUTO_START_DAY ,"
        SQL4 = SQL4 & "BUMP_FAIL_ACT ,"
        SQL4 = SQL4 & "SPAN_MARGIN ,"
        SQL4 = SQL4 & "O2_DATE ,"
        SQL4 = SQL4 & "POISON_DATE, "
        SQL4 = SQL4 & "CAL_REMAIN_DAY,"
        SQL4 = SQL4 & "NEXT_CAL_DATE,"
        SQL4 = SQL4 & "BUMP_REMAIN_DAY,"
        SQL4 = SQL4 & "NEXT_BUMP_DATE,"
        SQL4 = SQL4 & "VIBRATION, "
        SQL4 = SQL4 & "ONE_TOUCH_ONOFF, "
        SQL4 = SQL4 & "ONE_TOUCH "
        SQL4 = SQL4 & ") VALUES ("
        SQL4 = SQL4 & newID & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(AlarmPattern2.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(AutoStopTime) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(AutoResetTime) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(TWA_A1H) & ","
        ' AUTO_START and AUTO_START_DAY are filled from Wakeup and WakeupDateTime.
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Wakeup) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(WakeupDateTime) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpFailAct) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(DispSpanMargin) & ","
        ' O2_DATE and POISON_DATE take the start dates at sensor indexes 0 and 1, so
        ' SensorDate.Read.StartDate must hold at least two entries.
        SQL4 = SQL4 & logOleDB.Val2SqlStr(SensorDate.Read.StartDate(0)) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(SensorDate.Read.StartDate(1)) & ","
        ' The remaining days and next due date for calibration and bump come from the CalDateDay
        ' and BumpDateDay pairs.
        SQL4 = SQL4 & logOleDB.Val2SqlStr(CalDateDay.Remain) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(CalDateDay.NextDate) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpDateDay.Remain) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpDateDay.NextDate) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Vibration) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(OneTouchCalOnOff) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(OneTouchCalTime)
        SQL4 = SQL4 & ")"
        logOleDB.ExecuteSql(SQL4)
    End Sub
    ''' <summary>
    ''' PARAMテーブルへのINSERT SQL文を実行する
    ''' </summary>
    ''' <param name="newID">INSERT先のID</param>
    ''' <param name="logOleDB">接続事項</param>
    Private Sub Insert_param(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQL4 As String
        ' Writes the single PARAM row; in several places a column name differs from the name of
        ' its source, so pair columns with values by position, not by name, when editing.
        SQL4 = "INSERT INTO PARAM("
        SQL4 = SQL4 & "ID, "
        SQL4 = SQL4 & "ALARM_PATTERN, "
        SQL4 = SQL4 & "CAL_LIMIT,"
        SQL4 = SQL4 & "CAL_REMINDER, "
        SQL4 = SQL4 & "CAL_PAST_DUE_ACT, "
        SQL4 = SQL4 & "OVERWRITE, "
        SQL4 = SQL4 & "BACKLIGHT_TIME, "
        SQL4 = SQL4 & "OXY_ALARM_TYPE, "
        SQL4 = SQL4 & "AUTO_ZERO, "
        SQL4 = SQL4 & "DEMAND_ZERO, "
        SQL4 = SQL4 & "USE_MAINTE_PASSWORD, "
        SQL4 = SQL4 & "MAINTE_PASSWORD, "
        SQL4 = SQL4 & "PASSWORD_PROTECT, "
        SQL4 = SQL4 & "DESTINATION, "
        SQL4 = SQL4 & "BUMP_REMINDER, "
        SQL4 = SQL4 & "BUMP_LIMIT, "
        SQL4 = SQL4 & "BUMP_PAST_DUE_ACT, "
        SQL4 = SQL4 & "BUMP_TIME, "
        SQL4 = SQL4 & "BUMP_TOLERANCE, "
        SQL4 = SQL4 & "BUMP_CAL_TIME, "
        SQL4 = SQL4 & "BUMP_FAIL_CAL, "
        SQL4 = SQL4 & "BUMP_FUNC, "
        SQL4 = SQL4 & "CONFIRMATION_BEEP, "
        SQL4 = SQL4 & "SPEC_NO, "
        SQL4 = SQL4 & "ALARM_ONOFF, "
        SQL4 = SQL4 & "LUNCH_BREAK, "
        SQL4 = SQL4 & "PUMP_ONOFF_DISP, "
        SQL4 = SQL4 & "ID_DISP, "
        SQL4 = SQL4 & "ALARM_SILENCE, "
        SQL4 = SQL4 & "BUMP_REMINDER_GAS, "
        SQL4 = SQL4 & "CAL_REMINDER_GAS, "
        SQL4 = SQL4 & "FLOW_THRESHOLD, "
        ' INERT, LBMODE, BARHOLE_TIME and LEAK_SILENSE are filled in this order from LBMode.Data1
        ' to Data4.
        SQL4 = SQL4 & "INERT, "
        SQL4 = SQL4 & "LBMODE, "
        SQL4 = SQL4 & "BARHOLE_TIME, "
        SQL4 = SQL4 & "LEAK_SILENSE, "
        SQL4 = SQL4 & "CONTRAST, "
        SQL4 = SQL4 & "IR_AUTO_RANGE, "
        SQL4 = SQL4 & "INERT_1ST, "
        SQL4 = SQL4 & "INERT_2ND, "
        SQL4 = SQL4 & "USE_USER_PASSWORD, "
        SQL4 = SQL4 & "USER_PASSWORD, "
        SQL4 = SQL4 & "INVERSE, "
        SQL4 = SQL4 & "LOG_REMAIN_DISP, "
        SQL4 = SQL4 & "KEY_SOUND, "
        SQL4 = SQL4 & "PANIC, "
        SQL4 = SQL4 & "MANDOWN, "
        SQL4 = SQL4 & "MANDOWN1, "
        SQL4 = SQL4 & "MANDOWN2, "
        SQL4 = SQL4 & "MANDOWN3, "
        SQL4 = SQL4 & "DATA_LOG_CLEAR, "
        SQL4 = SQL4 & "DATE_FORMAT, "
        ' FLOW_OFFSET is filled from PressureOffset.Read.
        SQL4 = SQL4 & "FLOW_OFFSET, "
        ' Square brackets quote the column name so the SQL parser does not read it as a keyword;
        ' [USER] in TABLE_DATA is quoted the same way.
        SQL4 = SQL4 & "[LANGUAGE], "
        SQL4 = SQL4 & "LEAK_CO_DISP, "
        SQL4 = SQL4 & "CSA_DATA, "
        SQL4 = SQL4 & "PIDNO, "
        SQL4 = SQL4 & "PID_FC, "
        SQL4 = SQL4 & "PID_F, "
        SQL4 = SQL4 & "PID_NAME, "
        SQL4 = SQL4 & "PID_FULL"
        SQL4 = SQL4 & ") VALUES ("
        ' As in the other inserts, the ID is concatenated unquoted and is written as a plain
        ' integer literal.
        SQL4 = SQL4 & newID & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(AlarmPattern.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(CalibrationInterval.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(CalibrationReminder.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LCDBacklightTime.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(OxyAlarmType.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(AutoZero.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(DemandZero.Data1) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PasswordOnOff.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Password.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PasswordProtection.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Destination.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpReminder.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpInterval.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpPeriodCheckMethod.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpCond.BumpTime) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpCond.threshold) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpCond.BumpFailCalTime) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpCond.BumpFailCal) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(m_BumpFunc.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(ConfirmationBeep.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(SPENo.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(AlarmFunction.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PumpOffDisplay) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(IDVisibleOnOff.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(AlarmSilenceOnOff.Read) & ","
        ' BUMP_REMINDER_GAS and CAL_REMINDER_GAS take BumpLimitChekALL and CalLimitChekALL.
        SQL4 = SQL4 & logOleDB.Val2SqlStr(BumpLimitChekALL) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(CalLimitChekALL) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(FlowValueThreshold.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LBMode.Data1) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LBMode.Data2) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LBMode.Data3) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LBMode.Data4) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LCDContrast.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(IRAutoRange.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Inert1st) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Inert2nd) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(UserPasswordOnOff.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(UserPassword.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LCDInverse.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LogaRemainDisp.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(KeySound.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Mandown.Mandown) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Mandown.Panic) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Mandown.Mandown1) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Mandown.Mandown2) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Mandown.Mandown3) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(DataLogClear.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(DateFormat.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PressureOffset.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(Language.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(LeakCo.Read) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(CSA.Read) & ","
        ' The PID columns take the PID settings' No, Factor, formura, ShortName and LongName, in
        ' that order.
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PID.No) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PID.Factor) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PID.formura) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PID.ShortName) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(PID.LongName)
        SQL4 = SQL4 & ")"
        logOleDB.ExecuteSql(SQL4)
    End Sub

    ''' <summary>
    ''' TABLE_DATA テーブルへのINSERT SQL文を実行する
    ''' </summary>
    ''' <param name="newID">INSERT先のID</param>
    ''' <param name="logOleDB">接続事項</param>
    Friend Overrides Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQL4, Sstr As String
        Sstr = ""

        ' Deleting any existing TABLE_DATA row for this ID first makes the insert act as a
        ' replace, so repeated calls for the same ID leave one row, not several.
        SQL4 = "DELETE"
        SQL4 = SQL4 & " FROM TABLE_DATA"
        SQL4 = SQL4 & " WHERE ID = " & newID
        logOleDB.ExecuteSql(SQL4)

        SQL4 = "INSERT INTO TABLE_DATA("
        SQL4 = SQL4 & "ID, "
        SQL4 = SQL4 & "[USER],"
        SQL4 = SQL4 & "STATION"
        SQL4 = SQL4 & ") VALUES ("
        SQL4 = SQL4 & newID & ","
        ' Both lists are written as tab-separated numbered lines of 128 entries each, the form
        ' that Csv2UserList and Csv2StationList read back.
        SQL4 = SQL4 & logOleDB.Val2SqlStr(UserList2Csv(vbTab)) & ","
        SQL4 = SQL4 & logOleDB.Val2SqlStr(StationList2Csv(vbTab))
        SQL4 = SQL4 & ")"
        logOleDB.ExecuteSql(SQL4)
    End Sub

#End Region

    ''' <summary>
    ''' Returns the channel itself as its port when the channel is within range and its name entry
    ''' is not "---", and returns -1 otherwise; since "- 1 + 1" cancels, the upper bound is
    ''' m_SensorCmdCount. With m_SensorCmdCount = 4, ch = 5 gives -1, and ch = 2 named "CO" gives 2.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim port As Short = -1
        If ch > m_SensorCmdCount - 1 + 1 Then Return port
        If m_name.Read.Data(ch) <> "---" Then port = ch
        ch2port = port
    End Function

    ''' <summary>
    ''' Produces exactly 128 lines, each made of a number, the separator, a station entry and a
    ''' CRLF, numbered from 1. With a tab separator the first line is "1", a tab, List(0) and a
    ''' CRLF, so List must hold at least 128 entries.
    ''' </summary>
    Private Function StationList2Csv(ByVal sep As String) As String
        Dim i As Integer
        Dim str As String = ""
        For i = 0 To 127
            str = str & CStr(i + 1) & sep & StationID.Read.List(i) & vbCrLf
        Next
        Return str
    End Function

    ''' <summary>
    ''' Fills StationID.Read.List in line order from the second field of each CRLF-terminated line;
    ''' the leading number is ignored and any text after the last CRLF is dropped.
    ''' </summary>
    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        Dim cols() As String
        Dim idx As Integer = 0
        Do
            Dim pos As Integer = InStr(Sstr, vbCrLf)
            If pos = 0 Then Exit Do
            Dim line As String = Mid(Sstr, 1, pos - 1)
            ' CChar keeps only the first character of sep; each line must contain that character,
            ' or cols(1) does not exist and indexing it raises an exception.
            cols = line.Split(CChar(sep))
            StationID.Read.List(idx) = cols(1)
            idx += 1
            ' Cutting at pos + 1 skips only the CR, so the next chunk starts with the LF; that LF
            ' lands in cols(0), which is never read, so the stored values are unaffected.
            Sstr = Mid(Sstr, pos + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Uses the same 128-line numbered format as StationList2Csv, taking its entries from
    ''' UserID.Read.List.
    ''' </summary>
    Private Function UserList2Csv(ByVal sep As String) As String
        Dim i As Integer
        Dim str As String = ""
        For i = 0 To 127
            str = str & CStr(i + 1) & sep & UserID.Read.List(i) & vbCrLf
        Next
        Return str
    End Function

    ''' <summary>
    ''' Reads UserID.Read.List back in line order from the second field of each CRLF-terminated
    ''' line, and stops early once every array slot has been filled.
    ''' </summary>
    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        Dim cols() As String
        Dim idx As Integer = 0
        Do
            Dim pos As Integer = InStr(Ustr, vbCrLf)
            If pos = 0 Then Exit Do
            Dim line As String = Mid(Ustr, 1, pos - 1)
            cols = line.Split(CChar(sep))
            UserID.Read.List(idx) = cols(1)
            idx += 1
            ' The count check runs before the remainder is cut, so lines beyond the array length
            ' are ignored and never indexed past the end.
            If idx = UserID.Read.List.Length Then Exit Do
            Ustr = Mid(Ustr, pos + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Record shape for one settings change: a sequence number, the change time, a Pno text and the
    ''' setting text.
    ''' </summary>
    Private Structure ChangeSettingType
        Public SeqNo As Long
        Public ChangeDate As Date
        Public Pno As String
        Public SettingData As String
    End Structure

    ''' <summary>
    ''' Record shape for a gas alarm entry: a sequence number, a gas number, a time and an integer
    ''' event code.
    ''' </summary>
    Private Structure GasAlarmValuesType
        Public SeqNo As Long
        Public GasNo As Integer
        Public Dates As Date
        Public Events As Integer
    End Structure

    ''' <summary>
    ''' Record shape for one gas history entry: before and after readings, a judge code, and the
    ''' gas's scale, digit, point, unit and ratio.
    ''' </summary>
    Private Structure GasHistoryValuesType
        Public SeqNo As Long
        Public Before As Single
        Public After As Single
        Public GasName As String
        Public Judge As Integer
        Public LunchBreak As Integer
        Public FullScale As Single
        Public Digit As Single
        Public point As Integer
        Public unit As String
        Public Ratio As Single
    End Structure

    ''' <summary>
    ''' Header fields for an interval log: log number, start and last times, the user, station,
    ''' serial and folder identifiers, and interval, sampling and count settings.
    ''' </summary>
    Private Structure GasIntervalBaseInfoType
        Public Names As String
        Public LogNo As Long
        Public Dates As Date
        Public Last As Date
        Public UserID As String
        Public StationID As String
        Public SerialNo As String
        Public FolderID As String
        Public Interval As Long
        Public Sampling As Integer
        Public Dcount As Long
        Public LunchBreak As Integer
        Public TWAtype As Integer
    End Structure

    ''' <summary>
    ''' Per-gas figures for an interval log: scale and display format, the average, the maximum and
    ''' minimum with the time of each, alarm thresholds, and two flags.
    ''' </summary>
    Private Structure GasIntervalListDataType
        Public Names As String
        Public FullScale As Single
        Public Digit As Single
        Public Points As Integer
        Public Units As String
        Public Avr As Single
        Public Max As Single
        Public Min As Single
        Public MaxDate As Date
        Public MinDate As Date
        Public Enabled As Boolean
        Public Warning As Single
        Public Alarm As Single
        Public Stel As Single
        Public Twa As Single
        Public CanInsert As Boolean
    End Structure

    ''' <summary>
    ''' Groups the last user, station and serial identifiers as text.
    ''' </summary>
    Private Structure LastIDType
        Public UserID As String
        Public StationID As String
        Public SerialNo As String
    End Structure

End Class
