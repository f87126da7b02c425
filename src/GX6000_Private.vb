' Copies an instrument's current state into the log database as rows that share one
' caller-supplied ID. The IDS row holds identity, firmware and cradle data, the PORT row holds
' per-sensor settings and results, the PARAM row holds instrument-wide settings, and the
' TABLE_DATA row holds the user and station lists. Each insert builds its SQL text by joining a
' column list and a values list whose order must match exactly, passing values through the
' connection's Val2SqlStr. Two helpers map a channel to a port index and turn the station list
' into tab-separated lines.
Option Explicit On
Imports DockingPC2.BaseCommunication


Partial Public Class GX6000
    Inherits BaseDevice

#Region "Func InitialParam"


#End Region


#Region "Method Insert_ids"
    ''' <summary>
    ''' Adds one IDS row for this instrument under newID. The operator and note are copied from the
    ''' instrument's most recent earlier row, so they carry over from one load to the next.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, _
                           ByVal newID As Long, _
                           ByVal logOleDB As General.OleDbCon, _
                           ByVal GetTime As DateTime)
        Dim oleRead As System.Data.Common.DbDataReader
        Dim sTempNote As String = "" '2004/01/15 追加
        Dim sTempOp As String = ""   '2004/07/20 追加
        Dim strSQL As String = ""
        ' Rows for this serial number come newest first by LOAD_DATE, so the first row read is the
        ' latest load.
        strSQL = "SELECT ID, NOTE, OPERATOR"
        strSQL &= " FROM IDS "
        strSQL &= " WHERE SERIALNO = " & logOleDB.Val2SqlStr(Me.SerialNo)
        strSQL &= " ORDER BY LOAD_DATE DESC "
        oleRead = logOleDB.SelectSql(strSQL)
        ' Only the first row is used. If there is no earlier row, or a column is DBNull, the
        ' operator and note stay empty strings.
        If oleRead.Read Then
            If oleRead.GetValue(1) IsNot System.DBNull.Value Then
                sTempNote = oleRead.GetValue(1)
            Else
                sTempNote = ""
            End If
            If oleRead.GetValue(2) IsNot System.DBNull.Value Then
                sTempOp = oleRead.GetValue(2)
            Else
                sTempOp = ""
            End If
        End If
        ' The reader is closed before the INSERT runs on the same logOleDB connection.
        oleRead.Close()

        ' The twenty column names here are matched to the values below by position only, so adding
        ' or moving a column means changing both lists in the same place.
        strSQL = "INSERT INTO IDS ("
        strSQL &= "ID, "
        strSQL &= "TYPE, "
        strSQL &= "MODEL, "
        strSQL &= "SERIALNO, "
        strSQL &= "STATIONID, "
        strSQL &= "USERID, "
        strSQL &= "STATION, "
        strSQL &= "[USER], "
        strSQL &= "DATE_TIME, "
        strSQL &= "LOAD_DATE, "
        strSQL &= "OPERATOR, "
        strSQL &= "[NOTE], "
        strSQL &= "TREND_CYCLE, "
        strSQL &= "ROMNO, "
        strSQL &= "[SUM],"
        strSQL &= "F_SERIALNO,"
        strSQL &= "CRADLE_ROMNO, "
        strSQL &= "CRADLE_FSERIALNO,"
        strSQL &= "CRADLE_SUM, "
        strSQL &= "CRADLE_SERIALNO"
        strSQL &= ") VALUES ("
        ' newID and typ are joined into the text as bare numbers, without Val2SqlStr.
        strSQL &= " " & newID & ""
        strSQL &= " , " & typ & ""
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.Model)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.SerialNumber.Read)
        ' STATIONID and USERID are always written as -1. The station and user names go in the
        ' STATION and [USER] columns instead.
        strSQL &= " ," & logOleDB.Val2SqlStr(-1)
        strSQL &= " ," & logOleDB.Val2SqlStr(-1)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.Station)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.User)
        ' DATE_TIME is the instrument's own clock reading, while LOAD_DATE is the caller's
        ' GetTime. Both are formatted with LocaleDateFormat, so reading them back needs that same
        ' format.
        strSQL &= " ," & logOleDB.Val2SqlStr(Format(Me.DateTime.Read, mdlCalibrationStation.LocaleDateFormat))
        strSQL &= " ," & logOleDB.Val2SqlStr(Format(GetTime, mdlCalibrationStation.LocaleDateFormat))
        ' These are the operator and note taken from the previous row, or empty strings when there
        ' was none.
        strSQL &= " ," & logOleDB.Val2SqlStr(sTempOp)
        strSQL &= " ," & logOleDB.Val2SqlStr(sTempNote)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.IntervalTrendCycle.Read)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.RomNumber.Read)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.SUMValue.Read)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.ManufactureNumber.Read)
        ' The last four columns describe the cradle, read from Me.Cradle in the same order as the
        ' column list.
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.Cradle.RomNumber.Read)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.Cradle.ManufactureNumber.Read)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.Cradle.SUMValue.Read)
        strSQL &= " ," & logOleDB.Val2SqlStr(Me.Cradle.SerialNumber.Read)
        strSQL &= ")"
        logOleDB.ExecuteSql(strSQL)

    End Sub
#End Region


#Region "Method Insert_port"
    ''' <summary>
    ''' Adds one PORT row under newID. It has a block of 36 columns for each sensor from 1 to
    ''' SensorCmdCount, so the table's width grows with the sensor count.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, _
                            ByVal logOleDB As General.OleDbCon)
        Dim i As Integer
        Dim strSQL As String
        strSQL = "INSERT INTO PORT("
        strSQL &= "ID, "
        ' Column names carry the one-based sensor number. For example, sensor 2 gives GASNAME2,
        ' POINT2_l, WARNING2isL and GAS2LIFEWARNING.
        For i = 1 To Me.SensorCmdCount
            strSQL &= "GASNAME" & i & ","
            strSQL &= "SENSOR_TYPE" & i & ","
            strSQL &= "POINT" & i & ","
            strSQL &= "ZERO_SUPPRESS" & i & ","
            strSQL &= "FULL_SCALE" & i & ","
            strSQL &= "DIGIT" & i & ","
            strSQL &= "UNIT" & i & ","
            strSQL &= "WARNING" & i & ","
            strSQL &= "ALARM" & i & ","
            strSQL &= "STEL" & i & ","
            strSQL &= "TWA" & i & ","
            strSQL &= "CAL_DATE" & i & ","
            strSQL &= "CAL_BEFORE" & i & ","
            strSQL &= "CAL_AFTER" & i & ","
            strSQL &= "BUMP_DATE" & i & ","
            strSQL &= "BUMP_RESULT" & i & ","
            strSQL &= "BUMP_CONCENTRATION" & i & ","
            strSQL &= "AUTO_CAL" & i & ","
            strSQL &= "ZERO_FOLLOWER" & i & ","
            strSQL &= "STARTDATE" & i & ","
            strSQL &= "CHANNEL_MAP" & i & ","
            strSQL &= "FACTOR" & i & ","
            ' The _l columns hold the second set of Point, FullScale, Digit and Unit values that
            ' the instrument reports for the same sensor.
            strSQL &= "POINT" & i & "_l,"
            strSQL &= "FULL_SCALE" & i & "_l,"
            strSQL &= "DIGIT" & i & "_l,"
            strSQL &= "UNIT" & i & "_l,"

            ' The isL columns store the SensorIsLo, BeforeIsLo and AfterIsLo flags that go with
            ' each alarm, calibration, bump and auto-cal value.
            strSQL &= "WARNING" & i & "isL,"
            strSQL &= "ALARM" & i & "isL,"
            strSQL &= "STEL" & i & "isL,"
            strSQL &= "TWA" & i & "isL,"
            strSQL &= "CAL_BEFORE" & i & "isL,"
            strSQL &= "CAL_AFTER" & i & "isL,"
            strSQL &= "BUMP_RESULT" & i & "isL,"
            strSQL &= "BUMP_CONCENTRATION" & i & "isL,"
            strSQL &= "AUTO_CAL" & i & "isL,"
            strSQL &= "GAS" & i & "LIFEWARNING"
            ' A comma separates one sensor block from the next but is left off after the last
            ' block. With SensorCmdCount = 2, block 1 ends "GAS1LIFEWARNING," and block 2 ends
            ' "GAS2LIFEWARNING".
            strSQL &= IIf(i < SensorCmdCount, ",", "")
        Next

        strSQL &= ") VALUES ("
        strSQL &= " " & newID & ", "

        ' This loop must write values in the same order as the column loop above. Sensor i reads
        ' index i - 1 of each zero-based array.
        For i = 1 To Me.SensorCmdCount
            strSQL &= logOleDB.Val2SqlStr(Me.AllGasData.Read.GasName(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.SensorType.Read.Type(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.Point.Read.Point(i - 1)) & ","
            ' ZERO_SUPPRESS ByteのArrayパラメータ
            strSQL &= logOleDB.Val2SqlStr(Me.ZeroSuppress.Data(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.AllGasData.Read.FullScale(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.AllGasData.Read.Digit(i - 1)) & ","
            ' The unit is stored as the text returned by StrUnitCode for the instrument's unit
            ' value, not as the raw value. The _l unit below is handled the same way.
            strSQL &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(Me.AllGasData.Read.Unit(i - 1))) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.FirstAlarm.Read.SensorValue(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.SecondAlarm.Read.SensorValue(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.STELAlarm.Read.SensorValue(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.TWAAlarm.Read.SensorValue(i - 1)) & ","

            ' Calibration and bump dates are stored as text in LocaleDateFormat, like the dates in
            ' IDS.
            strSQL &= logOleDB.Val2SqlStr(Format(Me.LastCalibration.Read.CalDate(i - 1), mdlCalibrationStation.LocaleDateFormat)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.LastCalibration.Read.Before(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.LastCalibration.Read.After(i - 1)) & ","

            ' For the bump, BUMP_RESULT gets LastBump's Before value and BUMP_CONCENTRATION gets
            ' its After value.
            strSQL &= logOleDB.Val2SqlStr(Format(Me.LastBump.Read.CalDate(i - 1), mdlCalibrationStation.LocaleDateFormat)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.LastBump.Read.Before(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.LastBump.Read.After(i - 1)) & ","

            strSQL &= logOleDB.Val2SqlStr(Me.AutoCALDensity.Read.SensorValue(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.ZeroFollower.Read.Sensor(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.SensorDate.Read.StartDate(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.PortChannel.Read.Sensor(i - 1)) & ","
            ' Factor and LifeWarning are indexed on the instrument object itself, not through a
            ' Read result.
            strSQL &= logOleDB.Val2SqlStr(Me.Factor(i - 1)) & ","

            strSQL &= logOleDB.Val2SqlStr(Me.Point.Read.Point_l(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.AllGasData.Read.FullScale_l(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.AllGasData.Read.Digit_l(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(Me.AllGasData.Read.Unit_l(i - 1))) & ","

            strSQL &= logOleDB.Val2SqlStr(Me.FirstAlarm.Read.SensorIsLo(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.SecondAlarm.Read.SensorIsLo(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.STELAlarm.Read.SensorIsLo(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.TWAAlarm.Read.SensorIsLo(i - 1)) & ","

            strSQL &= logOleDB.Val2SqlStr(Me.LastCalibration.Read.BeforeIsLo(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.LastCalibration.Read.AfterIsLo(i - 1)) & ","

            strSQL &= logOleDB.Val2SqlStr(Me.LastBump.Read.BeforeIsLo(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.LastBump.Read.AfterIsLo(i - 1)) & ","

            strSQL &= logOleDB.Val2SqlStr(Me.AutoCALDensity.Read.SensorIsLo(i - 1)) & ","
            strSQL &= logOleDB.Val2SqlStr(Me.LifeWarning(i - 1))

            strSQL &= IIf(i < SensorCmdCount, ",", "")
        Next

        ' The statement is sent only after every sensor block has been added, so a bad value in
        ' any block fails the whole row.
        strSQL &= ")"
        logOleDB.ExecuteSql(strSQL)

    End Sub
#End Region

#Region "Method Insert_param"
    ''' <summary>
    ''' Adds one PARAM row of instrument-wide settings under newID. Columns and values are paired
    ''' only by their position in the two lists.
    ''' </summary>
    Private Sub Insert_param(ByVal newID As Long, _
                             ByVal logOleDB As General.OleDbCon)
        Dim strSQL As String
        strSQL = "INSERT INTO PARAM("
        strSQL &= "ID, "
        strSQL &= "ALARM_PATTERN, "
        strSQL &= "CAL_LIMIT,"
        strSQL &= "CAL_REMINDER, "
        strSQL &= "CAL_PAST_DUE_ACT, "
        strSQL &= "OVERWRITE, "
        strSQL &= "BACKLIGHT_TIME, "
        strSQL &= "OXY_ALARM_TYPE, "
        strSQL &= "AUTO_ZERO, "
        strSQL &= "DEMAND_ZERO, "
        strSQL &= "USE_MAINTE_PASSWORD, "
        strSQL &= "MAINTE_PASSWORD, "
        strSQL &= "PASSWORD_PROTECT, "
        strSQL &= "DESTINATION, "
        strSQL &= "BUMP_REMINDER, "
        strSQL &= "BUMP_LIMIT, "
        strSQL &= "BUMP_PAST_DUE_ACT, "
        strSQL &= "BUMP_TIME, "
        strSQL &= "BUMP_TOLERANCE, "
        strSQL &= "BUMP_CAL_TIME, "
        strSQL &= "BUMP_FAIL_CAL, "
        strSQL &= "BUMP_FUNC, "
        strSQL &= "CONFIRMATION_BEEP, "
        strSQL &= "SPEC_NO, "
        strSQL &= "ALARM_ONOFF, "
        strSQL &= "LUNCH_BREAK, "
        strSQL &= "PUMP_ONOFF_DISP, "
        strSQL &= "ID_DISP, "
        strSQL &= "ALARM_SILENCE, "
        strSQL &= "PEAK_BAR_DISP, "
        strSQL &= "BUMP_REMINDER_GAS, "
        strSQL &= "CAL_REMINDER_GAS, "
        strSQL &= "FLOW_THRESHOLD, "
        strSQL &= "INERT, "
        strSQL &= "LBMODE, "
        strSQL &= "BARHOLE_TIME, "
        strSQL &= "LEAK_SILENSE, "
        strSQL &= "CONTRAST, "
        strSQL &= "IR_AUTO_RANGE, "
        strSQL &= "INERT_1ST, "
        strSQL &= "INERT_2ND, "
        strSQL &= "USE_USER_PASSWORD, "
        strSQL &= "USER_PASSWORD, "
        strSQL &= "INVERSE, "
        strSQL &= "LOG_REMAIN_DISP, "
        strSQL &= "KEY_SOUND, "
        strSQL &= "PANIC, "
        strSQL &= "MANDOWN, "
        strSQL &= "MANDOWN1, "
        strSQL &= "MANDOWN2, "
        strSQL &= "MANDOWN3, "
        strSQL &= "DATA_LOG_CLEAR, "
        strSQL &= "DATE_FORMAT, "
        strSQL &= "FLOW_OFFSET, "
        strSQL &= "[LANGUAGE], "
        strSQL &= "LEAK_CO_DISP, "
        strSQL &= "CSA_DATA, "
        '2007.04.04 extension
        strSQL &= "BUMP_INITIAL_GO, "
        strSQL &= "CAL_INITIAL_GO, "
        '2007.04.04 extension
        strSQL &= "SENSORLIFE_WARNING, "

        strSQL &= "PIDNO, "
        strSQL &= "PID_FC, "
        strSQL &= "PID_F, "
        strSQL &= "PID_NAME, "
        strSQL &= "PID_FULL"

        ' From here each value lines up with the column in the same place above. A value added or
        ' removed without its column moves every later pairing.
        strSQL &= ") VALUES ("
        strSQL &= "" & newID & ","
        strSQL &= logOleDB.Val2SqlStr(Me.AlarmPattern.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.CalibrationInterval.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.CalibrationReminder.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.CalibrationPeriodCheckMethod.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.DataLogOverwriteOnOff.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LCDBacklightTime.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.OxyAlarmType.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.AutoZero.Read) & ","
        ' DemandZero and LBMode give raw Data fields instead of a Read value.
        strSQL &= logOleDB.Val2SqlStr(Me.DemandZero.Data1) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PasswordOnOff.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Password.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PasswordProtection.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Destination.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.BumpReminder.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.BumpInterval.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.BumpPeriodCheckMethod.Read) & ","
        ' The four BumpCond fields fill BUMP_TIME, BUMP_TOLERANCE, BUMP_CAL_TIME and BUMP_FAIL_CAL
        ' in that order.
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.BumpTime) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.threshold) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.BumpFailCalTime) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.BumpFailCal) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.m_BumpFunc.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.ConfirmationBeep.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.SPENo.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.AlarmFunction.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LaunchBreakOnOff.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PumpOffDisplay) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.IDVisibleOnOff.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.AlarmSilenceOnOff.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.DispPeakBar.Read) & ","
        ' BUMP_REMINDER_GAS and CAL_REMINDER_GAS take the BumpLimitChekALL and CalLimitChekALL
        ' values.
        strSQL &= logOleDB.Val2SqlStr(Me.BumpLimitChekALL) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.CalLimitChekALL) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.FlowValueThreshold.Read) & ","
        ' The four LBMode data fields fill the four columns from INERT through LEAK_SILENSE.
        strSQL &= logOleDB.Val2SqlStr(Me.LBMode.Data1) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LBMode.Data2) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LBMode.Data3) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LBMode.Data4) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LCDContrast.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.IRAutoRange.Read) & ","
        ' Inert1st and Inert2nd fill INERT_1ST and INERT_2ND.
        strSQL &= logOleDB.Val2SqlStr(Me.Inert1st) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Inert2nd) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.UserPasswordOnOff.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.UserPassword.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LCDInverse.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LogaRemainDisp.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.KeySound.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Mandown.Mandown) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Mandown.Panic) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Mandown.Mandown1) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Mandown.Mandown2) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Mandown.Mandown3) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.DataLogClear.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.DateFormat.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PressureOffset.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.Language.Read) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.LeakCo.Read) & ","
        ' Send As Bit data
        strSQL &= logOleDB.Val2SqlStr(Me.CSA.Read) & ","
        '2007.04.04 extension
        strSQL &= logOleDB.Val2SqlStr(Me.InitialGo(0)) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.InitialGo(1)) & ","
        '2007.04.04 extension
        strSQL &= logOleDB.Val2SqlStr(Me.SensorLifeWarning.Read) & ","

        ' The five PID fields fill PIDNO, PID_FC, PID_F, PID_NAME and PID_FULL. PID_FULL is the
        ' last value, so no comma follows it.
        strSQL &= logOleDB.Val2SqlStr(Me.PID.No) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PID.Factor) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PID.formura) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PID.ShortName) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.PID.LongName)

        strSQL &= ")"
        logOleDB.ExecuteSql(strSQL)

    End Sub
#End Region

#Region "Method Insert_table_data"
    ''' <summary>
    ''' Replaces the TABLE_DATA row for newID with the instrument's user and station lists, each
    ''' stored as one tab-separated text value.
    ''' </summary>
    Friend Overrides Sub Insert_table_data(ByVal newID As Long, _
                              ByVal logOleDB As General.OleDbCon)

        Dim strSQL As String
        ' Any existing row with this ID is deleted first, so calling again with the same ID leaves
        ' one row instead of adding another.
        strSQL = "DELETE"
        strSQL &= " FROM TABLE_DATA"
        strSQL &= " WHERE ID = " & newID
        logOleDB.ExecuteSql(strSQL)
        strSQL = "INSERT INTO TABLE_DATA("
        strSQL &= "ID, "
        strSQL &= "[USER],"
        strSQL &= "STATION"
        strSQL &= ") VALUES ("
        strSQL &= "" & newID & ","
        ' A tab is passed as the separator, so each stored line is a number, a tab and a name.
        strSQL &= logOleDB.Val2SqlStr(Me.UserList2Csv(vbTab)) & ","
        strSQL &= logOleDB.Val2SqlStr(Me.StationList2Csv(vbTab))
        strSQL &= ")"
        logOleDB.ExecuteSql(strSQL)

    End Sub
#End Region


    ''' <summary>
    ''' Turns a zero-based channel index into a port index. It returns 0 when ch is past the sensor
    ''' count, -1 when that channel's name is "---", and ch otherwise.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim cmd_count As Short
        Dim temp As Short
        temp = -1
        cmd_count = m_SensorCmdCount
        ' For example, with m_SensorCmdCount = 4, ch = 4 gives 0 here. The name check below is
        ' reached only for ch up to 3.
        If ch > cmd_count - 1 Then
            Return 0
        End If
        ' With ch = 2 and channel 2 named "---", temp stays -1. With any other name, the result is
        ' 2.
        If Not (m_name.Read.Data(ch) = "---") Then
            temp = ch
        End If
        Return temp
    End Function

#Region "List->CSV変換"
    ''' <summary>
    ''' Builds one text block from the station list, one line per entry, each made of the one-based
    ''' number, sep and the name, and ending in vbNewLine.
    ''' </summary>
    Private Function StationList2Csv(ByVal sep As String) As String
        Dim i As Integer
        Dim csv As String
        csv = ""
        ' Exactly 128 entries are always written, whatever their content, so the List must hold at
        ' least 128 items.
        For i = 0 To 127
            ' The addition happens before the string joins. With i = 0 and a tab separator, the
            ' line is "1", a tab, List(0) and a newline.
            csv = csv & i + 1 & sep & StationID.Read.List(i) & vbNewLine
        Next
        Return csv
    End Function
#End Region


End Class
