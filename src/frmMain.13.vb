' Gathers the results of calibration, bump test and alarm check runs from the docked cradles and
' stores them in the log database. CalResult, BumpResult and AlarmResult each open a connection
' and start one transaction. Each then walks the cradles whose device is in the matching standby
' status, sets the device's Control from the quick result, and writes history and port rows
' through setResultData and the device's insert methods before it commits. After the commit each
' one returns the form to STANDBY and shows the result views. It then resets finished devices to
' Standby and, in an automatic run, powers the devices and the cradle off. Judge2err maps judge
' strings to device error codes, and isDone reports whether any cradle is still busy with a given
' function.
#Region "Imports..."

Imports DockingPC2.BaseDevice.EnumControl
Imports DockingPC2.General
Imports DockingPC2.BRAVANIA
Imports Microsoft.Win32.Registry
Imports System.Management

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region "Status..."

#End Region

#Region "Public Functions..."

    'Calibrationの実行と結果処理
    Private Sub CalResult()

        Dim K As Integer
        Dim logOleDB As OleDbCon
        Dim strLog As String
        Dim isNonFirstShow As Boolean = False

        logOleDB = Nothing
        ' Each run opens its own connection, and the Finally block below disconnects it whatever
        ' happens.
        logOleDB = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

        Try
            ' The writes for all cradles go into this single transaction, so an exception on any
            ' cradle rolls back the rows of every cradle in this pass.
            logOleDB.BeginTrans()

            Dim pDate As DateTime = Now

            ' One timestamp is shared by all devices in this pass, so their history and alarm rows
            ' carry the same date.
            Dim DateTag As DateTime = pDate

            Dim isExistBump As Boolean = False
            Dim isExistCal As Boolean = False

            Dim iQuick As Short
            ' Cradles without a device are skipped, and only devices waiting in CalibrationStandby
            ' are read.
            For K = 0 To g_Cradles.Count - 1
                'Check device
                If g_Cradles(K).Device Is Nothing Then Continue For

                If g_Cradles(K).Device.Status = CalibrationStandby Then

                    ' Fetches this cradle's result. The cradle number passed is one-based, so
                    ' index 0 is sent as cradle 1.
                    g_Cradles(K).GetResult(K + 1)

                    ' A BumpCal of zero means no result has arrived yet, so the device stays in
                    ' standby and is checked again on a later pass.
                    If g_Cradles(K).BumpCal = 0 Then Continue For
                    ' Bit value 4 of BumpCal marks that an alarm check result comes with this run.
                    ' It drives the alarm insert below and the extra result view.
                    If (g_Cradles(K).BumpCal And 4) <> 0 Then isExistCal = True

                    iQuick = g_Cradles(K).QuickResult
                    ' Quick result 1 maps to success and 2 to fail. Any other value leaves Control
                    ' unchanged, and setResultData may still set it from the per-gas judges.
                    If iQuick = 1 Then
                        g_Cradles(K).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        g_Cradles(K).Device.Control = CalibrationSuccess

                    ElseIf iQuick = 2 Then
                        g_Cradles(K).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        g_Cradles(K).Device.Control = CalibrationFail

                    End If

                    ' The start message is logged once per pass, for the first device that
                    ' returned a result.
                    If isNonFirstShow = False Then
                        strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message577"), g_ClsAppMessage.GetMessage("String509"), "", "")
                        WriteLogList(1, strLog)
                    End If

                    isNonFirstShow = True

                    '---------------------------------------------------------------------------------
                    Dim _offset As Integer = 0

                    'BRAVANIA-5の場合、H2 DispがTrueであれば、_offsetを1に設定
                    If g_Cradles(K).Model = "BRAVANIA-5" Then
                        ' For example, a BRAVANIA-5 with 4 sensors and H2Disp set reads detail
                        ' slots 1 to 5.
                        _offset = IIf(g_Cradles(0).H2Disp, 1, 0)
                    End If

                    '(1) ガス価ディバイスの数分繰り返す
                    '_offsetを考慮してMSDM6000のUDPバッファの値を得る
                    Dim p As Short
                    For p = 1 To CShort(g_Cradles(K).Device.SensorCount + _offset)
                        ' Detail results must be fetched before setResultData runs, because it
                        ' reads them from BravaniaResult.
                        g_Cradles(0).GetDetaileResult(K + 1, p)
                    Next p
                    '---------------------------------------------------------------------------------

                    'データ更新（ポート情報テーブル）
                    Dim iRetry As Integer

                    ' err is cleared before the last calibration date is read, so a failed read
                    ' leaves -5, which setResultData then keeps as the first error.
                    g_Cradles(K).Device.err = 0
                    iRetry = g_Cradles(K).Device.LastCalibrationRead

                    If iRetry <> 0 Then
                        strLog = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(1, strLog)
                        g_Cradles(K).Device.err = -5
                    End If

                    'データ退避（History及びログ）
                    setResultData(0, K, g_Cradles(K).Device, DateTag, m_ProcStartTime, logOleDB)

                    'データ退避（履歴）
                    g_Cradles(K).Device.InsertLastCalHist(logOleDB)

                    'データ退避（ポート情報テーブル）
                    g_Cradles(K).Device.UpdatePortCal(logOleDB)

                    If (g_Cradles(K).BumpCal And 4) <> 0 Then
                        ' The cradle address is sent as two hex digits, so cradle index 10 becomes
                        ' "0B".
                        g_Cradles(K).getAlarmCheckResult(Hex((K + 1)).PadLeft(2, "0"c))
                        g_Cradles(K).Device.setHeaderBuffer()
                        ' The header buffer must be filled before InsertAlarmCheck, which writes
                        ' it with the cradle serial number and the shared timestamp.
                        g_Cradles(K).Device.InsertAlarmCheck(logOleDB, g_Cradles(K).Device.Cradle.SerialNumber.Read, DateTag)
                    End If

                End If

            Next K

            '実行したDeviceがある場合
            If isNonFirstShow = False Then Exit Sub

            ' This line is reached only when at least one device returned a result. Otherwise the
            ' method has already returned without committing, and the Finally block just
            ' disconnects.
            logOleDB.CommitTrans()

            strLog = g_ClsAppMessage.GetMessage("Message063")
            WriteLogList(1, strLog)

            Status = EnumStatus.STANDBY

            'Calibration finished, change command buttons
            CommandEnable(0)
            ' The base result view is always shown after a calibration pass, and view 2 only when
            ' an alarm check ran.
            ShowResult(1)
            If isExistCal = True Then ShowResult(2)

            Dim intStandby As Integer = 0

            ' In this second pass, finished devices go back to Standby, and intStandby counts
            ' every device still in another state.
            For K = 0 To g_Cradles.Count - 1
                If g_Cradles(K).Device Is Nothing Then Continue For
                If g_Cradles(K).Device.Control = CalibrationSuccess Or _
                      g_Cradles(K).Device.Control = CalibrationFail Then

                    g_Cradles(K).Device.Control = Standby

                    ' In an automatic run each finished device is powered off right away.
                    If g_AutoProcessIn Then g_Cradles(K).Device.PowerOffWrite()

                Else
                    intStandby = intStandby + 1

                End If

            Next K

            If g_AutoProcessIn Then
                g_AutoProcessIn = False
                ' The automatic flag is cleared in every case, but the cradle is powered off only
                ' when no device is left in another state.
                If intStandby = 0 Then g_Cradles(0).CradlePowerOff()
            End If

        Catch ex As Exception
            ' Errors are logged with the stack trace and not rethrown. The rollback discards this
            ' pass's rows, while Control and CradleStatus changes already made on the devices
            ' stay.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            logOleDB.RollbackTrans()
        Finally
            If Not logOleDB Is Nothing Then
                logOleDB.Disconnect()
                logOleDB = Nothing
            End If
        End Try

    End Sub

    'Bumpの実行と結果処理
    Private Sub BumpResult()

        Dim K As Integer
        Dim logOleDB As OleDbCon
        Dim strLog As String
        Dim isNonFirstShow As Boolean = False

        logOleDB = Nothing
        logOleDB = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

        Try
            ' As in CalResult, one transaction covers every cradle in this pass.
            logOleDB.BeginTrans()

            Dim pDate As DateTime = Now

            Dim DateTag As DateTime = pDate

            Dim isExistBump As Boolean = False
            Dim isExistCal As Boolean = False

            Dim iQuick As Short
            For K = 0 To g_Cradles.Count - 1

                If g_Cradles(K).Device Is Nothing Then Continue For
                ' Only devices waiting in BumpStandby are handled.
                If g_Cradles(K).Device.Status = BumpStandby Then
                    ' This is set when any sensor also returned a calibration judge, meaning
                    ' calibration data must be stored for this device too.
                    Dim _isRealExistCal As Boolean = False

                    ' The result request is issued through cradle 0, with the one-based number of
                    ' cradle K.
                    g_Cradles(0).GetResult(K + 1)

                    '結果がない場合、次のデバイスチェック処理へ
                    If g_Cradles(K).BumpCal = 0 Then Continue For

                    If (g_Cradles(K).BumpCal And 4) <> 0 Then isExistCal = True

                    iQuick = g_Cradles(K).QuickResult
                    ' Quick result 1 maps to BumpSuccess and 2 to BumpFail. Other values leave
                    ' Control for setResultData to decide.
                    If iQuick = 1 Then
                        g_Cradles(K).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        g_Cradles(K).Device.Control = BumpSuccess
                    ElseIf iQuick = 2 Then
                        g_Cradles(K).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        g_Cradles(K).Device.Control = BumpFail
                    End If

                    If isNonFirstShow = False Then
                        strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message577"), g_ClsAppMessage.GetMessage("String508"), "", "")
                        WriteLogList(1, strLog)
                    End If

                    isNonFirstShow = True

                    Dim p As Short
                    For p = 1 To g_Cradles(K).Device.SensorCount
                        ' Sensors of type 16 are skipped here and in setResultData, and no detail
                        ' result is fetched for them.
                        If g_Cradles(K).Device.SensorType.Read.Type(p - 1) <> 16 Then
                            g_Cradles(0).GetDetaileResult(K + 1, p)
                            ' A CalJudge other than "****" shows that the bump run also calibrated
                            ' this sensor.
                            If g_Cradles(K).BravaniaResult.Gas(p - 1).CalJudge IsNot Nothing AndAlso _
                               g_Cradles(K).BravaniaResult.Gas(p - 1).CalJudge <> "****" Then
                                _isRealExistCal = True
                                isExistBump = True
                            End If
                        End If
                    Next p

                    ' Calibration rows are written before the bump rows. setResultData(0) sets
                    ' Control from the calibration judges, and the later setResultData(1) can
                    ' override it with the bump judges.
                    If _isRealExistCal Then
                        'データ更新（ポート情報テーブル）
                        '*********************************************************************************
                        Dim iRetry As Integer

                        g_Cradles(K).Device.err = 0
                        iRetry = g_Cradles(K).Device.LastCalibrationRead

                        If iRetry <> 0 Then
                            strLog = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(1, strLog)
                            g_Cradles(K).Device.err = -5
                        End If
                        '*********************************************************************************


                        'データ退避（履歴）
                        g_Cradles(K).Device.InsertLastCalHist(logOleDB)

                        'データ退避（ポート情報テーブル）
                        g_Cradles(K).Device.UpdatePortCal(logOleDB)

                        setResultData(0, K, g_Cradles(K).Device, DateTag, m_ProcStartTime, logOleDB)

                    End If

                    'データ更新（ポート情報テーブル）
                    '*********************************************************************************
                    Dim iRetry1 As Integer

                    ' err is cleared again so that the bump rows start from a fresh error code,
                    ' independent of the calibration pass above.
                    g_Cradles(K).Device.err = 0
                    iRetry1 = g_Cradles(K).Device.LastBumpRead

                    If iRetry1 <> 0 Then
                        strLog = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(1, strLog)
                        g_Cradles(K).Device.err = -5
                    End If
                    '*********************************************************************************

                    'データ退避（履歴）
                    g_Cradles(K).Device.InsertLastBumpHist(logOleDB)

                    'データ退避（ポート情報テーブル）
                    g_Cradles(K).Device.UpdatePortBump(logOleDB)

                    'データ退避（履歴）
                    setResultData(1, K, g_Cradles(K).Device, DateTag, m_ProcStartTime, logOleDB)

                    ' The alarm check result is stored when cradle 0 is set to check alarms after
                    ' a bump test.
                    If g_Cradles(0).CheckAlarmAfterBumpTest Then
                        g_Cradles(K).getAlarmCheckResult(Hex((K + 1)).PadLeft(2, "0"c))
                        g_Cradles(K).Device.setHeaderBuffer()
                        g_Cradles(K).Device.InsertAlarmCheck(logOleDB, g_Cradles(K).Device.Cradle.SerialNumber.Read, DateTag)
                    End If

                End If

            Next K

            '実行したDeviceがある場合
            If isNonFirstShow = False Then Exit Sub

            logOleDB.CommitTrans()

            strLog = g_ClsAppMessage.GetMessage("Message066")
            WriteLogList(1, strLog)

            Status = EnumStatus.STANDBY
            CommandEnable(0)
            ' View 0 is always shown after a bump pass, view 1 only when calibration data came
            ' with it, and view 2 only for an alarm check.
            ShowResult(0)
            If isExistBump = True Then ShowResult(1)
            If isExistCal = True Then ShowResult(2)


            Dim intStandby As Integer = 0
            For K = 0 To g_Cradles.Count - 1
                If g_Cradles(K).Device Is Nothing Then Continue For
                If g_Cradles(K).Device.Control = BumpSuccess Or _
                         g_Cradles(K).Device.Control = BumpFail Then

                    g_Cradles(K).Device.Control = Standby
                Else
                    intStandby = intStandby + 1
                End If

                If g_AutoProcessIn Then
                    ' In an automatic run the calibration date is checked for every device,
                    ' finished or not. A device with a pending automatic job is counted as busy
                    ' instead of being powered off.
                    CheckCalibrationDate(g_Cradles(K).Device, True)

                    If g_Cradles(K).Device.PendingAutoFlag = 0 Then
                        g_Cradles(K).Device.PowerOffWrite()
                    Else
                        intStandby = intStandby + 1
                    End If

                End If
            Next K

            ' Here the automatic flag is cleared only together with the cradle power-off, so it
            ' stays set while any device is busy or pending.
            If g_AutoProcessIn Then
                If intStandby = 0 Then
                    g_Cradles(0).CradlePowerOff()
                    g_AutoProcessIn = False
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            logOleDB.RollbackTrans()
        Finally
            If Not logOleDB Is Nothing Then
                logOleDB.Disconnect()
                logOleDB = Nothing
            End If
        End Try

    End Sub

    Private Sub AlarmResult()

        Dim K As Integer
        Dim logOleDB As OleDbCon
        Dim strLog As String
        Dim quickData As Short
        Dim pDate As DateTime
        Dim isExistCal As Boolean = False

        logOleDB = Nothing
        logOleDB = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

        Try
            logOleDB.BeginTrans()

            pDate = Now

            Dim DateTag As DateTime = pDate

            For K = 0 To g_Cradles.Count - 1
                If g_Cradles(K).Device Is Nothing Then Continue For

                ' Unlike the other runs, no GetResult is called and BumpCal is not checked. The
                ' alarm result is fetched directly below.
                If g_Cradles(K).Device.Status = AlarmCheckStandby Then

                    quickData = g_Cradles(K).QuickResult

                    If quickData = 1 Then
                        g_Cradles(K).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        g_Cradles(K).Device.Control = AlarmCheckSuccess
                    ElseIf quickData = 2 Then
                        g_Cradles(K).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        g_Cradles(K).Device.Control = AlarmCheckFail
                    End If

                    g_Cradles(K).getAlarmCheckResult(Hex((K + 1)).PadLeft(2, "0"c))
                    ' A Data value above -1 means that alarm item returned a value. Rows are
                    ' written only when at least one of the three did.
                    If _
                        g_Cradles(K).AlarmCheckResult.Data1 > -1 Or _
                         g_Cradles(K).AlarmCheckResult.Data2 > -1 Or _
                          g_Cradles(K).AlarmCheckResult.Data3 > -1 Then
                        g_Cradles(K).Device.setHeaderBuffer()
                        g_Cradles(K).Device.InsertAlarmCheck(logOleDB, g_Cradles(K).Device.Cradle.SerialNumber.Read, DateTag)
                        isExistCal = True
                    End If

                End If

            Next K

            ' The transaction is committed and the finish message logged even when no device was
            ' in AlarmCheckStandby.
            logOleDB.CommitTrans()

            strLog = g_ClsAppMessage.GetMessage("Message663")
            WriteLogList(1, strLog)

            CommandEnable(0)
            If isExistCal = True Then ShowResult(2)

            '処理終了に持っていく
            Status = EnumStatus.STANDBY

            Dim intStandby As Integer = 0
            ' Finished devices go back to Standby, and any other device counts against the
            ' automatic cradle power-off.
            For K = 0 To g_Cradles.Count - 1
                If g_Cradles(K).Device Is Nothing Then Continue For
                If g_Cradles(K).Device.Control = AlarmCheckSuccess Or _
                      g_Cradles(K).Device.Control = AlarmCheckFail Then

                    g_Cradles(K).Device.Control = Standby

                    If g_AutoProcessIn Then g_Cradles(K).Device.PowerOffWrite()

                Else
                    intStandby = intStandby + 1
                End If
            Next K

            If g_AutoProcessIn Then
                g_AutoProcessIn = False
                If intStandby = 0 Then g_Cradles(0).CradlePowerOff()
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            logOleDB.RollbackTrans()
        Finally
            If Not logOleDB Is Nothing Then
                logOleDB.Disconnect()
                logOleDB = Nothing
            End If
        End Try

    End Sub

    Friend Sub SendCylinderExpiration()
        Dim strLog As String
        Dim iRtn As Integer

        ' A setting equal to g_MaxDate skips the write entirely.
        If g_Setting.CylinderExpiration <> g_MaxDate Then
            ' The date is written through cradle 0. A nonzero return logs a message with that
            ' cradle's slave number.
            iRtn = g_Cradles(0).ExpiredDateWrite(g_Setting.CylinderExpiration)
            If iRtn <> 0 Then
                strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                WriteLogList(1, strLog)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one device's per-gas results into its buffers and inserts a bump (typ 1) or
    ''' calibration (typ 0) history row. The index i selects the entry in g_Cradles that supplies
    ''' the result and holds the error code, while dev receives the buffers and Control.
    ''' </summary>
    Private Sub setResultData(ByVal typ As Short, ByVal i As Int32, _
                                ByVal dev As BaseDevice, _
                                ByVal calDatePc As DateTime, _
                                ByVal calDatePcStart As DateTime, _
                                ByVal logOleDB As OleDbCon)

        Dim str, gas As String
        Dim iJudge As Integer
        Dim jdg As String
        Dim j As Integer
        Dim k As Single
        Dim Conc As Single
        Dim _offset As Integer = 0


        ' The header and history buffers are filled first, so the insert at the end writes them
        ' together with the per-gas buffers.
        dev.setHeaderBuffer()

        'データ履歴バッファにセット
        dev.setHistBuffer(calDatePc)

        'CX-5の場合、H2 DispがTrueであれば、_offsetを1に設定
        If dev.Model = "CX-5" Then
            ' For example, a CX-5 with 3 command sensors and H2Disp set walks gases 1 to 4.
            _offset = IIf(g_Cradles(0).H2Disp, 1, 0)
        End If

        ' The caller clears err before its last-date read, so a -5 from that read is kept. Only
        ' the first nonzero error per device is kept.
        For j = 1 To dev.SensorCmdCount + _offset

            ' Sensors of type 16 get no buffer entry.
            If g_Cradles(i).Device.SensorType.Read.Type(j - 1) <> 16 Then
                Dim iRtn As Integer

                ' iJudge is a bit sum showing which readings are within range, and it restarts at
                ' zero for each gas.
                iJudge = 0

                If typ = 1 Then
                    ' For a bump, the before reading is Concentration and the after reading is
                    ' BumpResult. For a calibration, the before reading is CalBefore and the after
                    ' reading is Concentration.
                    jdg = g_Cradles(i).BravaniaResult.Gas(j - 1).BumpJudge
                    gas = g_Cradles(i).BravaniaResult.Gas(j - 1).BumpResult
                    str = g_Cradles(i).BravaniaResult.Gas(j - 1).Concentration
                    If g_Cradles(i).Device.err = 0 Then
                        g_Cradles(i).Device.err = Judge2err(typ, jdg)
                    End If
                Else
                    jdg = g_Cradles(i).BravaniaResult.Gas(j - 1).CalJudge
                    If g_Cradles(i).Device.err = 0 Then
                        g_Cradles(i).Device.err = Judge2err(typ, jdg)
                    End If
                    gas = g_Cradles(i).BravaniaResult.Gas(j - 1).Concentration
                    str = g_Cradles(i).BravaniaResult.Gas(j - 1).CalBefore

                    ' Only a GX6000 keeps sensor life warnings; a CX-5 has none.
                    If Not TypeOf dev Is GX6000 Then
                    ElseIf Trim(g_Cradles(i).BravaniaResult.Gas(j - 1).LifeWarning) = "OK" Then
                        ' OK maps to 0, WARN to 1 and anything else to -1. Trimming lets padded
                        ' strings match.
                        CType(dev, GX6000).LifeWarn(j - 1) = 0
                    ElseIf Trim(g_Cradles(i).BravaniaResult.Gas(j - 1).LifeWarning) = "WARN" Then
                        CType(dev, GX6000).LifeWarn(j - 1) = 1
                    Else
                        CType(dev, GX6000).LifeWarn(j - 1) = -1
                    End If

                End If

                ' "****" means this gas has no span judge, and its zero judge is handled in the
                ' Else branch.
                If jdg <> "****" Then
                    ' iRtn is 2 for a pass and 1 for a fail. A pass sets Control to success only
                    ' if no earlier gas has failed, so one failing gas keeps the whole device in
                    ' the fail state.
                    If jdg = "PASS" Then
                        iRtn = 2
                        If typ = 1 Then
                            If Not dev.BumpIsFail Then
                                dev.Control = BumpSuccess
                            End If
                        Else
                            If Not dev.CalibrationIsFail Then
                                dev.Control = CalibrationSuccess
                            End If
                        End If
                    Else
                        iRtn = 1
                        If typ = 1 Then
                            dev.BumpIsFail = True
                            dev.Control = BumpFail
                        Else
                            dev.CalibrationIsFail = True
                            dev.Control = CalibrationFail
                        End If
                    End If

                    If IsNumeric(str) = False Then
                        ' -118 marks a non-numeric reading in the buffer.
                        k = -118
                    Else
                        k = CSng(str)

                        ' A Factor of -101 clears the in-range flag for this gas.
                        If dev.Factor(j - 1) <> -101 Then
                            ' When the device unit equals Unit_l, the reading must not exceed
                            ' FullScale_l. When only the result's own unit matches Unit_l, the
                            ' reading counts as in range without a scale check.
                            If dev.AllGasData.Read.Unit(j - 1) = dev.AllGasData.Read.Unit_l(j - 1) Then
                                If k <= dev.AllGasData.Read.FullScale_l(j - 1) Then
                                    ' A bump adds 2 for the before reading and 1 for the after
                                    ' reading, and a calibration the reverse. With both readings
                                    ' in range, either run gives 3.
                                    iJudge = IIf(typ = 1, 2, 1)
                                End If
                            ElseIf g_Cradles(i).BravaniaResult.Gas(j - 1).Unit = dev.AllGasData.Read.Unit_l(j - 1) Then
                                iJudge = IIf(typ = 1, 2, 1)
                            End If
                        Else
                            iJudge = 0
                        End If
                    End If

                    If IsNumeric(gas) = False Then
                        Conc = -118
                    Else
                        Conc = CSng(gas)

                        If dev.Factor(j - 1) <> -101 Then
                            If dev.AllGasData.Read.Unit(j - 1) = dev.AllGasData.Read.Unit_l(j - 1) Then
                                If Conc <= dev.AllGasData.Read.FullScale_l(j - 1) Then
                                    iJudge += IIf(typ = 1, 1, 2)
                                End If
                            ElseIf g_Cradles(i).BravaniaResult.Gas(j - 1).Unit = dev.AllGasData.Read.Unit_l(j - 1) Then
                                iJudge += IIf(typ = 1, 1, 2)
                            End If
                        Else
                            ' Unlike the first block, this also discards the before reading's bit,
                            ' so iJudge ends at 0.
                            iJudge = 0
                        End If

                        ' A failed calibration stores -118 in place of the measured concentration.
                        If typ = 0 And iRtn = 1 Then Conc = -118
                    End If

                    If typ = 1 Then
                        ' The buffer slot is j - 1, the zero-based gas index.
                        dev.setBumpBuffer(j - 1, Conc, k, iRtn, iJudge)
                    Else
                        dev.setBumpBuffer(j - 1, Conc, k, iRtn, iJudge)
                    End If
                Else
                    ' The zero result is used only for a gas without a span judge.
                    jdg = g_Cradles(i).BravaniaResult.Gas(j - 1).ZeroJudge

                    'Calibration Zero Result
                    'GX-6000
                    If g_Cradles(i).Device.err = 0 Then
                        ' Passing 2 makes a FAIL judge count as error -6. A row is written only
                        ' when the device has no earlier error and the zero judge maps to an
                        ' error, and that error code goes into the buffer as iRtn.
                        If Judge2err(2, jdg) <> 0 Then
                            g_Cradles(i).Device.err = Judge2err(2, jdg)
                            iRtn = g_Cradles(i).Device.err

                            Dim _O2Zero As Single
                            If g_Cradles(i).BravaniaResult.Gas(j - 1).Name = "O2" Then
                                ' For a bump, the O2 baseline of 20.9 (0 for other gases) goes in
                                ' the before slot. For a calibration, -121 takes the concentration
                                ' slot and ZeroBefore goes in the before slot.
                                _O2Zero = 20.9
                            Else
                                _O2Zero = 0
                            End If
                            If typ = 1 Then
                                dev.setBumpBuffer(j - 1, CSng(g_Cradles(i).BravaniaResult.Gas(j - 1).ZeroBefore), _O2Zero, iRtn, iJudge)
                            Else
                                dev.setBumpBuffer(j - 1, -121, CSng(g_Cradles(i).BravaniaResult.Gas(j - 1).ZeroBefore), iRtn, iJudge)
                            End If

                        End If
                    End If
                End If
            End If
        Next j

        'ログバッファにセット
        If typ = 1 Then
            ' The row carries the cradle serial number, the pass timestamp and the process start
            ' time.
            dev.InsertBumpHist(logOleDB, dev.Cradle.SerialNumber.Read, calDatePc, calDatePcStart)
        Else
            dev.InsertCalHist(logOleDB, dev.Cradle.SerialNumber.Read, calDatePc, calDatePcStart)
        End If

    End Sub

    ''' <summary>
    ''' Maps a judge string to a device error code, and any unlisted string yields 0. For example,
    ''' "FAIL" yields -6 with typ 2 but 0 with typ 0 or 1, so a failed span judge leaves err at 0
    ''' while a failed zero judge sets it.
    ''' </summary>
    Private Function Judge2err(ByVal typ As Integer, ByVal Judge As String) As Integer

        Judge2err = 0     'Pass

        Select Case Judge
            Case "PASS"
                Judge2err = 0
            Case "FAIL"
                If typ = 2 Then
                    Judge2err = -6     'Fail
                Else
                    Judge2err = 0     'Pass
                End If
            Case "****"
                Judge2err = 0
            Case "FLOW"
                Judge2err = -4     'Flow Error
            Case "TXER"
                Judge2err = -5     'TX Error
            ' The case string includes a trailing space, so only the exact four-character text
            ' matches.
            Case "CAP "
                Judge2err = -7      'Capacity over
        End Select

    End Function

    ''' <summary>
    ''' Returns True when no cradle is in the given simple status. For bump or calibration, a cradle
    ''' in AlarmCheck also counts as not done when cradle 0's matching check-alarm-after flag is
    ''' set. For example, with func BumpTest and that flag set, one cradle in AlarmCheck gives
    ''' False.
    ''' </summary>
    Private Function isDone(ByVal func As BaseCradle.EnumBRAVANIASimpleStatus) As Boolean

        Dim result As Boolean = True

        For i As Integer = 0 To g_Cradles.Count - 1
            If g_Cradles(i).SimpleStatus = func Then
                result = False
            ElseIf (g_Cradles(0).CheckAlarmAfterBumpTest = True AndAlso func = BaseCradle.EnumBRAVANIASimpleStatus.BumpTest) OrElse _
                    (g_Cradles(0).CheckAlarmAfterCalibration = True AndAlso func = BaseCradle.EnumBRAVANIASimpleStatus.Calibration) Then
                If g_Cradles(i).SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.AlarmCheck Then
                    result = False
                End If
            End If
        Next

        Return result
    End Function

#End Region

End Class
