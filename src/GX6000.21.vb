' Reads a GX6000's parameters through its cradle and records them in the OLE DB log database.
' Prepare_read reads identity, gas, alarm and calibration data and builds the Sensor labels. It
' then stores a first IDS record through PreInserDeviceLog, which sets ID, and reports
' calibration-due and sensor-life notices. getAllParameter reads the remaining settings and writes
' the PC clock to the device. In one transaction it then calls delKari with ID and
' InsertDeviceLog. It relies on the Sensor labels and ID that Prepare_read leaves behind.
Option Strict Off
Option Explicit On

Partial Public Class GX6000
    Inherits BaseDevice

    ''' <summary>
    ''' Runs every read in a fixed order and keeps going after failures. A nonzero status sets
    ''' bError and overwrites iRet with a code for that read, so iRet holds the code of the last
    ''' failure. Exceptions return -9 or -10.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer
        Dim bError As Boolean = False
        Dim iRet As Integer = 0
        Try
            'Start Read Parameter
            Dim tmpResult As Integer
            ' Status 0 means success; any other value counts as a failure here.
            tmpResult = StationIDRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 1
            End If
            tmpResult = UserIDRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 2
            End If
            tmpResult = SUMValueRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 5
            End If
            tmpResult = FlowValueThresholdRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 6
            End If
            tmpResult = PressureOffsetRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 7
            End If
            tmpResult = ADValueRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 8
            End If
            ' BaseFlow is copied from channel 0 of ADValue whether or not ADValueRead succeeded.
            BaseFlow = ADValue.Read.Ch(0)
            tmpResult = AlarmPatternRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 9
            End If
            tmpResult = CalibrationReminderRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 11
            End If
            tmpResult = CalibrationPeriodCheckMethodRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 12
            End If
            tmpResult = IntervalTrendCycleRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 13
            End If
            tmpResult = IDVisibleOnOffRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 14
            End If
            tmpResult = LaunchBreakOnOffRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 15
            End If
            tmpResult = AlarmSilenceOnOffRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 16
            End If
            tmpResult = ConfirmationBeepRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 17
            End If
            tmpResult = DataLogOverwriteOnOffRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 18
            End If
            tmpResult = LCDBacklightTimeRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 19
            End If
            tmpResult = OxyAlarmTypeRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 21
            End If
            tmpResult = DemandZeroRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 22
            End If
            tmpResult = LBModeRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 23
            End If
            tmpResult = PasswordSetRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 24
            End If
            tmpResult = AutoZeroRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 25
            End If
            tmpResult = LanguageRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 26
            End If
            tmpResult = BumpCondRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 28
            End If
            tmpResult = AlarmFunctionRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 29
            End If
            tmpResult = SPENoRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 30
            End If
            tmpResult = DispPeakBarRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 31
            End If
            tmpResult = BumpReminderRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 32
            End If

            tmpResult = BumpPeriodCheckMethodRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 34
            End If
            tmpResult = PumpOffDisplayRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 38
            End If
            tmpResult = DataLogClearRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 39
            End If
            tmpResult = DateTimeRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 40
            End If
            ' This local time is captured before the device clock is rewritten below, and it is
            ' passed to InsertDeviceLog as the log time.
            Dim datetimeTmp As Date = Now

            ' Repeats the masking from Prepare_read: a channel whose Sensor label is empty gets
            ' -101 in all five threshold arrays before they are logged.
            For io As Integer = 0 To SensorCount - 1
                If Sensor(io) = "" Then
                    m_FirstAlarm.Read.SensorValue(io) = -101
                    m_SecondAlarm.Read.SensorValue(io) = -101
                    m_STELAlarm.Read.SensorValue(io) = -101
                    m_TWAAlarm.Read.SensorValue(io) = -101
                    m_AutoCALDensity.Read.SensorValue(io) = -101
                End If
            Next
            tmpResult = PasswordProtectionRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -1
            End If
            tmpResult = DestinationRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -2
            End If
            '1.0.4
            tmpResult = LCDContrastRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -5
            End If
            tmpResult = IRAutoRangeRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -7
            End If
            tmpResult = Inert1stRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -8
            End If
            tmpResult = Inert2ndRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -9
            End If
            tmpResult = UserPasswordSetRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -10
            End If
            tmpResult = LCDInverseRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -11
            End If
            tmpResult = LogaRemainDispRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -12
            End If
            tmpResult = KeySoundRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -13
            End If
            tmpResult = MandownRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -14
            End If
            tmpResult = DateFormatRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -15
            End If
            tmpResult = LeakCoRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -17
            End If
            tmpResult = CSARead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -18
            End If
            ' The statuses of InitialGoRead and SensorLifeWarningRead are overwritten by the next
            ' call without being checked, so their failures never set bError.
            tmpResult = InitialGoRead()
            tmpResult = SensorLifeWarningRead()
            'sensor life status read
            tmpResult = PIDRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = -19
            End If
            'ver. 1.0.4.2
            tmpResult = SerialNumberRead()
            If tmpResult <> 0 Then
                bError = True
                iRet = 48
            End If
            ' Compares the stored SerialNo with the value just read from the device; a mismatch
            ' counts as a failure with code 49.
            If SerialNo <> SerialNumber.Read Then
                bError = True
                iRet = 49
            End If
            ' Writes the PC's current time to the device after all reads are done; a failed write
            ' gives code 50.
            Dim datetimewrite As Date = Now
            tmpResult = Me.DateTimeWrite(datetimewrite)
            If tmpResult <> 0 Then
                bError = True
                iRet = 50
            End If

            'End Read Parameter
            Dim OleDb1 As General.OleDbCon = Nothing
            Dim strError As String
            Try
                ' The connection goes to g_Setting.DataLocation and is released in the Finally
                ' block below on every path.
                OleDb1 = New General.OleDbCon(g_Setting.DataLocation, "l:y:egt2@", 1000, 10)

                ' delKari and InsertDeviceLog share this transaction, so either both take effect
                ' or the rollback below undoes both.
                OleDb1.BeginTrans()
                Try
                    'INSERT CALIBRATION HISTORY

                    delKari(OleDb1, ID)
                    ' A nonzero result is turned into an exception so the catch below rolls back
                    ' the whole transaction instead of committing a partial log.
                    If InsertDeviceLog(0, ID, OleDb1, datetimeTmp) <> 0 Then
                        Throw New Exception("InsertDeviceLog returned an error.")
                    End If


                    ' Failed reads do not stop the commit. They only set the cradle status to FAIL
                    ' and add Message598 to the log list, and the record is still stored.
                    If bError Then
                        Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.FAIL
                        strError = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo))
                        g_MainForm.WriteLogList(1, strError)
                    End If
                    strError = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo))
                    g_MainForm.WriteLogList(1, strError)
                    OleDb1.CommitTrans()
                    ' The flag is set only after a successful commit, including when some reads
                    ' failed.
                    m_CompletelyReadParameters = True

                Catch ex As Threading.ThreadAbortException

                Catch ex As Exception
                    ' Any database error is written to the application log, the transaction is
                    ' undone, Message568 is shown, and -9 is returned.
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                    OleDb1.RollbackTrans()
                    strError = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, strError)
                    Return -9

                End Try

            Finally
                ' Runs after commit, after rollback, and after the early return above, so the
                ' connection is always disconnected.
                If Not OleDb1 Is Nothing Then
                    OleDb1.Disconnect()
                    OleDb1 = Nothing
                End If

            End Try
        Catch Th As Threading.ThreadAbortException

            ' An abort during the reads or the database step is reported with Message571 and
            ' String193, and -9 is returned.
            Dim strError As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String193"))
            g_MainForm.WriteLogList(1, strError)
            Return -9
        Catch ex As Exception
            ' Any other exception, including one thrown by a read method, is logged with its stack
            ' trace and returns -10.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Dim strError As String = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strError)
            Return -10
        End Try
    End Function

    ''' <summary>
    ''' Reads the device's basic data. Every failed read overwrites errMessage with the same
    ''' Message573 text, so at most one line is logged for the whole batch. The method then stores a
    ''' first log record and checks calibration due date and sensor life.
    ''' </summary>
    Friend Overrides Sub Prepare_read()
        Dim bError As Boolean = False
        If Not bError Then
            ' The serial shown here is the value held before SerialNumberRead below refreshes it.
            Dim errMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), CStr(Cradle.SlaveNo))
            g_MainForm.WriteLogList(1, errMessage)
            errMessage = ""

            g_MainForm.RefreshDeviceList()
            Dim tmpResult As Integer
            tmpResult = RomNumberRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = SerialNumberRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = StationIDRead(True)
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = UserIDRead(True)
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = ManufactureNumberRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))

            ' AllGasDataRead must come before the label loop, because the labels come from its
            ' GasName and Unit arrays.
            tmpResult = AllGasDataRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))

            'New Version 1.0.1 11 Nov 2015    -Begin
            For io As Integer = 0 To SensorCount - 1
                ' "---" marks an unused channel and gets an empty label. Otherwise the label joins
                ' name and unit: gas name CO with unit ppm gives "CO(ppm)". Both masking loops
                ' test these labels.
                If AllGasData.Read.GasName(io) <> "---" Then

                    Sensor(io) = AllGasData.Read.GasName(io) & "(" & AllGasData.Read.Unit(io) & ")"
                Else
                    Sensor(io) = ""
                End If
            Next
            'New Version 1.0.1 11 Nov 2015    -End

            tmpResult = PortChannelRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = FirstAlarmRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = SecondAlarmRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = STELAlarmRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = TWAAlarmRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = AutoCALDensityRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))

            ' Runs after the five threshold reads because they fill every channel. Channels with
            ' an empty label are reset to -101 afterwards.
            For i As Integer = 0 To SensorCount - 1
                If Sensor(i) = "" Then
                    m_AutoCALDensity.Read.SensorValue(i) = -101
                    m_FirstAlarm.Read.SensorValue(i) = -101
                    m_SecondAlarm.Read.SensorValue(i) = -101
                    m_STELAlarm.Read.SensorValue(i) = -101
                    m_TWAAlarm.Read.SensorValue(i) = -101
                End If
            Next

            tmpResult = ZeroFollowerRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = ZeroSuppressRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = SensorDateRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = CalibrationIntervalRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = BumpIntervalRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = FactorRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = LastCalibrationRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = LastBumpRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))

            tmpResult = BumpFuncRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = BumpLimitChekALLRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = CalLimitChekALLRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            tmpResult = LifeStatusRead()
            If tmpResult <> 0 Then errMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.SlaveNo))
            ' Only one message is written, however many of the reads above failed.
            If errMessage <> "" Then g_MainForm.WriteLogList(1, errMessage)
        End If
        ' Stamps the class-level datetimeTmp, which is separate from the local of the same name in
        ' getAllParameter.
        datetimeTmp = Now
        Dim tempResult2 As Integer
        ' Inserts the first IDS record and sets ID, which getAllParameter later passes to delKari
        ' and InsertDeviceLog.
        tempResult2 = PreInserDeviceLog(Me)
        If tempResult2 <> 0 Then

        End If

        ' The cradle's error count starts again from zero once preparation has run.
        Cradle.CradleErrorCount = 0

        g_MainForm.RefreshDeviceList()
        ' LeastCalDate returning 1/1/1900 is treated as "no calibration date", and the due-date
        ' check is skipped.
        Dim dtLeastcal As Date = g_MainForm.LeastCalDate(SerialNo)
        If dtLeastcal <> #1/1/1900# Then


            ' Due date = last calibration + interval days. With a 90-day interval and a
            ' calibration 100 days ago, the date has passed and String518 is reported. With a
            ' calibration 80 days ago and CalNoticeBefore of 30, the due date is 10 days away,
            ' inside the notice window, so String517 is reported.
            Dim dateWillBeCal As Date = dtLeastcal.AddDays(CalibrationInterval.Read)
            If dateWillBeCal <= Today Then
                Dim errMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message647"), CStr(Cradle.SlaveNo), g_ClsAppMessage.GetMessage("String518"))
                g_MainForm.WriteLogList(1, errMessage)
            Else
                If dateWillBeCal.AddDays(-Cradle.CalNoticeBefore) <= Today Then
                    Dim errMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message647"), CStr(Cradle.SlaveNo), g_ClsAppMessage.GetMessage("String517"))
                    g_MainForm.WriteLogList(1, errMessage)
                End If

            End If
        End If
        ' Builds a comma list of gas names whose life status is 1. splitKa is empty for the first
        ' name, so flagged channels CO and H2S give "CO,H2S" with no leading comma.
        Dim eskeleton As String = ""
        Dim splitKa As String = ""
        For i As Integer = 0 To m_SensorCount - 1

            If m_LifeStatus(i) = 1 Then
                eskeleton += splitKa & m_AllGasData.Read.GasName(i)
                splitKa = ","
            End If
        Next
        ' Message678 is logged only when at least one channel is flagged.
        If eskeleton <> "" Then
            Dim errMsg As String
            errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message678"), Trim(SerialNo), eskeleton)
            g_MainForm.WriteLogList(1, errMsg)

        End If

    End Sub

    ''' <summary>
    ''' Creates a new IDS record in its own transaction, followed by port, table, parameter and last
    ''' calibration and bump history rows. It commits and then stores the new ID in dev. Exceptions
    ''' are logged and return -10.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim OleDb1 As General.OleDbCon = Nothing
        Dim strError As String
        Try
            OleDb1 = New General.OleDbCon(g_Setting.DataLocation, "l:y:egt2@", 1000, 10)

            OleDb1.BeginTrans()
            Try
                ' The ID comes from the global counter g_deviceID. The counter is advanced before
                ' the insert, so a failed insert still uses up that number.
                Dim newID As Integer = g_deviceID
                g_deviceID += 1
                ' TYPE, STATIONID and USERID are written as -1 in this first record.
                ' InsertDeviceLog writes the record again later with the type its caller passes.
                Dim sql As String = "INSERT INTO IDS"
                sql &= " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                sql &= " VALUES ("
                sql &= " " & newID & ""
                sql &= " ,-1 "
                ' Each field value goes through Val2SqlStr before it is joined into the SQL text;
                ' only the numeric ID is appended directly.
                sql &= " ," & OleDb1.Val2SqlStr(dev.Model)
                sql &= " ," & OleDb1.Val2SqlStr(dev.SerialNo)
                sql &= " ," & OleDb1.Val2SqlStr(-1)
                sql &= " ," & OleDb1.Val2SqlStr(-1)
                sql &= " ," & OleDb1.Val2SqlStr(dev.Station)
                sql &= " ," & OleDb1.Val2SqlStr(dev.User)
                sql &= " ," & OleDb1.Val2SqlStr(Now)
                sql &= " ," & OleDb1.Val2SqlStr(Now)
                sql &= ")"

                OleDb1.ExecuteSql(sql)

                ' The dependent rows are keyed by newID and run on the same connection, so the
                ' commit below covers them together with the IDS row.
                Insert_port(newID, OleDb1)
                Insert_table_data(newID, OleDb1)
                Insert_param(newID, OleDb1)

                InsertLastCalHist(OleDb1)
                InsertLastBumpHist(OleDb1)

                OleDb1.CommitTrans()

                ' dev.ID is assigned only after the commit succeeds, so it never refers to an
                ' uncommitted row.
                dev.ID = newID
            Finally
                ' The connection is disconnected on every exit, including when an exception
                ' escapes before CommitTrans.
                If Not OleDb1 Is Nothing Then
                    OleDb1.Disconnect()
                    OleDb1 = Nothing
                End If
            End Try
        Catch th As Threading.ThreadAbortException

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            strError = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strError)
            Return -10
        End Try
    End Function

    ''' <summary>
    ''' Writes a full log set on the caller's connection and inside the caller's transaction. It
    ''' neither commits nor rolls back. Any exception becomes -1 and is logged, and getAllParameter
    ''' then rolls back.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As Date) As Integer
        Dim result As Integer = 0
        Try
            ' Insert IDS
            Insert_ids(typ, newID, logOleDB, GetTime)
            'Insert port
            Insert_port(newID, logOleDB)

            ' History rows take only the connection, not newID, unlike the port, parameter and
            ' table inserts.
            InsertLastCalHist(logOleDB)

            InsertLastBumpHist(logOleDB)
            Insert_param(newID, logOleDB)
            Insert_table_data(newID, logOleDB)
            ' m_ID changes only after all six inserts succeed; on an error it keeps its previous
            ' value.
            m_ID = newID
        Catch ex As Exception
            result = -1

            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

        Return result
    End Function

End Class
