' Drives a calibration run from the main form and keeps the solenoid indicator lights in step with
' it. StartCalibration moves the chosen devices into CalibrationStandby, remembering each earlier
' status in intTmp. It then passes a per-slave bitmap to the first cradle and either records the
' run as started or returns the devices to Standby. getSolenoid turns each waiting device's
' sensors into per-cylinder gas-map strings and counts the uses in the solenoid table.
' EEPROM_Check polls a device for up to a minute. SolenoidSignal routes indicator changes onto the
' UI thread through SolenoidSignal_.
Imports System.Threading
Imports DockingPC2.General
Imports DockingPC2.General.BRAVANIA

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Member Variables"

#End Region

#Region " Methods "
    ''' <summary>
    ''' typ picks the path. Standby puts every connected device into CalibrationStandby, and
    ''' AutoCalibration uses whatever devices are already in CalibrationStandby. Any other value is
    ''' a manual run on the list selection, with checks, an SD-card prompt and the inlet map dialog.
    ''' </summary>
    Private Sub StartCalibration(ByVal typ As Integer)
        Dim Cradle As BaseCradle
        Dim Device As BaseDevice
        Dim msg As String
        Dim i As Integer
        Dim res As MsgBoxResult
        Dim SerialNo As String
        Dim idx As Integer
        Dim ConfirmMode As Boolean
        Dim SelectedItem As Object
        Dim frmMap As frmInletDeviceMap


        If typ = BaseCradle.EnumBRAVANIAStatus.Standby Then
            For Each Cradle In g_Cradles
                Device = Cradle.Device
                If Not Device Is Nothing Then
                    ' intTmp keeps the status before the change so that a cancelled dialog can put
                    ' it back.
                    Device.intTmp = Device.Status
                    Device.Control = BaseDevice.EnumControl.CalibrationStandby
                End If
            Next

        Else
            If typ <> BaseCradle.EnumBRAVANIAStatus.AutoCalibration Then
                If lvwDevice.SelectedItems.Count = 0 Then
                    msg = g_ClsAppMessage.GetMessage("Message044")
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                '可能な状態かチェック
                For Each Cradle In g_Cradles
                    Device = Cradle.Device
                    If Not Device Is Nothing Then
                        If Not canNewAction(Device) Then
                            msg = g_ClsAppMessage.GetMessage("Message052")
                            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    End If
                Next

                '実行するデバイスがあるかチェック
                Dim tmp1 As Boolean = False
                ' Only finding one actionable device matters here; the loop at 94 changes the
                ' devices.
                For Each SelectedItem In lvwDevice.SelectedItems
                    Device = g_Cradles.DeviceBySerialNo(SelectedItem.SubItems(chdSerialNo.Index).Text)
                    If Not Device Is Nothing Then
                        If canAction(Device) Then
                            tmp1 = True
                            Exit For
                        End If
                    End If
                Next
                If tmp1 = False Then
                    msg = g_ClsAppMessage.GetMessage("Message076")
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' The prompt appears only when both sdcard(False) and the first cradle's SDcardSts
                ' are 0.
                If sdcard(False) = 0 AndAlso g_Cradles(0).SDcardSts = 0 Then
                    ConfirmMode = True
                Else
                    ConfirmMode = False
                End If


                If ConfirmMode Then
                    '未登録のSDカードが接続された場合は警告を表示する
                    '警告：データはSDに自動的に記録されます。
                    '未登録のSDカードが接続されました。現在挿入されているSDカードのシリアルナンバーは000000です。
                    'このSDカードをキャリブレーションステーションに登録していますか？
                    msg = g_ClsAppMessage.GetMessage("Message674") & vbNewLine & g_ClsAppMessage.GetMessage("Message675")
                    res = MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Question)
                    If res <> MsgBoxResult.Yes Then
                        Exit Sub
                    End If
                End If


                For Each SelectedItem In lvwDevice.SelectedItems
                    Device = g_Cradles.DeviceBySerialNo(SelectedItem.SubItems(chdSerialNo.Index).Text)
                    If Not Device Is Nothing Then
                        If canAction(Device) Then
                            Device.intTmp = Device.Status
                            Device.Control = BaseDevice.EnumControl.CalibrationStandby
                        Else
                            ' Deselecting devices that can't act keeps the cancel loop at 118 to
                            ' devices that were changed.
                            SelectedItem.Selected = False
                        End If
                    End If
                Next

                'スタータキットの場合はすべてのクレードルで代用できる
                'そのため、割り込みを行う時も他の動作に関係なく通信が可能
                Try
                    ' COMCheckControl(False) is called before the dialog, and the Finally block
                    ' always calls COMCheckControl(True), even on cancel or an exception. A result
                    ' of 0 only shows an error; the run goes on.
                    res = CType(g_MainForm.COMCheckControl(False), MsgBoxResult)
                    If res = 0 Then
                        msg = g_ClsAppMessage.GetMessage("Message576")
                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    frmMap = New frmInletDeviceMap
                    If frmMap.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                        'キャンセル時は、select状態を解除しcontrolを待機中に戻す
                        For Each SelectedItem In lvwDevice.SelectedItems
                            Device = g_Cradles.DeviceBySerialNo(SelectedItem.SubItems(chdSerialNo.Index).Text)
                            If Not Device Is Nothing Then
                                If Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                                    Device.Control = CType(Device.intTmp, BaseDevice.EnumControl)
                                End If
                            End If
                        Next
                        Exit Sub
                    End If
                Finally
                    If frmMap IsNot Nothing Then
                        frmMap.Dispose()
                    End If
                    res = CType(g_MainForm.COMCheckControl(True), MsgBoxResult)
                    If res = 0 Then
                        msg = g_ClsAppMessage.GetMessage("Message576")
                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End Try

            End If
        End If
        ' Each of the ten characters is one slave, and position SlaveNo becomes "1" for a device
        ' in CalibrationStandby. For example, a device on SlaveNo 3 gives "0010000000". Mid here
        ' works only for SlaveNo 1 to 10.
        SerialNo = "0000000000"
        For Each Cradle In g_Cradles
            If Not Cradle.Device Is Nothing Then
                If Cradle.Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                    Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                    SerialNo = Mid(SerialNo, 1, Cradle.SlaveNo - 1) & "1" & Mid(SerialNo, Cradle.SlaveNo + 1)
                End If
            End If
        Next

        ' Mode is 0 for Standby and manual runs. For AutoCalibration it is 1, or 2 when
        ' AutoCalAllGas is set.
        i = 0
        If typ = BaseCradle.EnumBRAVANIAStatus.AutoCalibration Then
            i = CInt(IIf(g_Setting.AutoCalAllGas, 2, 1))
        End If
        ' idx = 0 counts as success below, but only if at least one device is still able to act.
        idx = g_Cradles(0).StartCalibration(SerialNo, i)

        Dim count As Integer = 0
        Dim CalStandbyCount As Integer = 0
        ' Devices still waiting but no longer able to act go back to Standby and are counted for
        ' the log message. PendingAutoFlag values 4 and 8 are cleared and mark the auto
        ' calibration as done.
        For Each Cradle In g_Cradles
            If Not Cradle.Device Is Nothing Then
                If Cradle.Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                    If Not canAction(Cradle.Device) Then
                        Cradle.Device.Control = BaseDevice.EnumControl.Standby
                        count += 1
                    Else
                        CalStandbyCount += 1
                    End If
                    If Cradle.Device.PendingAutoFlag = 4 OrElse Cradle.Device.PendingAutoFlag = 8 Then
                        Cradle.Device.PendingAutoFlag = 0
                        Cradle.Device.AutoCalProcDone = True 'ノンプロのオートキャリのために追加
                    End If
                End If
            End If
        Next

        'デバイスが存在する場合
        If idx = 0 And CalStandbyCount > 0 Then
            If count > 0 Then
                msg = g_ClsAppMessage.GetMessage("Message062") & " " & g_ClsAppMessage.GetMessage("String524")
            Else
                msg = g_ClsAppMessage.GetMessage("Message062")
            End If
            WriteLogList(1, msg)
            Status = EnumStatus.CALIBRATION
            m_ProcStartTime = Now()
            Dim uiType As Short = 1
            ' The UI update goes through Invoke with type 1. BackProcess_ui then disables commands
            ' and menus because Status is no longer STANDBY.
            Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), New Object() {uiType})
            StatusButtonText(1)

        Else
            ' On failure every waiting device goes back to Standby, and in non-pro mode it is
            ' powered off. calCount counts devices that were not waiting. When it is 0 the whole
            ' cradle is switched off and g_AutoProcessIn is cleared.
            Dim calCount As Integer = 0
            For Each Cradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                        Cradle.Device.Control = BaseDevice.EnumControl.Standby
                        If g_AutoProcessIn Then Cradle.Device.PowerOffWrite() 'ノンプロの場合は、電源OFF
                    Else
                        calCount += 1
                    End If

                End If
            Next
            msg = g_ClsAppMessage.GetMessage("Message650")
            WriteLogList(1, msg)
            If g_AutoProcessIn Then
                g_AutoProcessIn = False
                If calCount = 0 Then
                    'ノンプロの場合は、クレードルをOFFする
                    g_Cradles(0).CradlePowerOff()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs as an endless loop and stops only when its thread is aborted. Once a second it forces
    ''' every serial number in m_selectedDeviceIDAry back into CalibrationStandby and refreshes the
    ''' list.
    ''' </summary>
    Private Sub ExecuteManualCalibration()
        Dim msg As String
        Dim tr As DateTime = Now
        Dim ck As Boolean = True
        Try
            Dim Device As BaseDevice
            Do
                ' tr is set once at entry and never moved forward, so this test passes on every
                ' pass.
                If Now >= tr Then
                    ck = True
                End If
                If ck Then
                    ck = False
                    ' m_selectedDeviceIDAry is indexed from 0, so the loop reads i - 1.
                    For i As Integer = 1 To m_selectedDeviceIDAry.Count
                        Device = g_Cradles.DeviceBySerialNo(CStr(m_selectedDeviceIDAry(i - 1)))
                        If Not Device Is Nothing Then
                            Device.Control = BaseDevice.EnumControl.CalibrationStandby
                        End If
                    Next i
                    RefreshDeviceListStatus()
                End If
                Thread.Sleep(1000)
            Loop
        Catch thr As ThreadAbortException
            Exit Sub
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            WriteLogList(1, msg)
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' type is only applied while Status is STANDBY. In any other state commands are set to 1 and
    ''' menus are disabled, whatever is passed.
    ''' </summary>
    Private Sub BackProcess_ui(ByVal type As Short)
        If Status <> EnumStatus.STANDBY Then
            CommandEnable(1)
            EnableMenu(False)
        Else
            CommandEnable(type)
            EnableMenu(True)
            RefreshDeviceList()
        End If
    End Sub

    ''' <summary>
    ''' Polls CheckComplete("DW") once a second for up to one minute, calling DoEvents so the form
    ''' keeps responding. It returns True once the check succeeds. On a timeout it sets err to -7
    ''' and raises a custom error, so the function returns False.
    ''' </summary>
    Public Function EEPROM_Check(ByVal dev As BaseDevice, ByVal checkOnly As Boolean) As Boolean
        Dim Complete As Boolean = False, msg As String
        Dim et As DateTime

        Try
            et = Now.AddMinutes(1)
            Do While Now < et
                Complete = dev.CheckComplete("DW")
                If Complete Then Exit Do
                Thread.Sleep(1000)
                Application.DoEvents()
            Loop
            If Now > et Then
                dev.err = -7
                msg = g_ClsAppMessage.GetMessage("Message576")
                ' vbObjectError + 513 marks the timeout so the Catch can tell it apart from
                ' unexpected errors.
                Err.Raise(vbObjectError + 513, , msg)
            End If
            EEPROM_Check = Complete
        Catch ex As Exception
            ' Only unexpected errors set err to -9, record the description and log the exception.
            ' The timeout keeps the -7 set above.
            If Err.Number <> vbObjectError + 513 Then
                dev.err = -9
                dev.ErrDescription = "EEPROM_Check()" & ex.Message
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            End If
        End Try
    End Function


#End Region

#Region "Control Method"
    ''' <summary>
    ''' Switches the indicators sigSolenoid1 to sigSolenoid7 off, then lights Name green. If Name is
    ''' not one of those seven, all seven stay off.
    ''' </summary>
    Public Sub ExclusiveSolenoid(ByVal Name As String)
        Dim i As Short

        'すべて消灯を表示し、Nameの色付けをする
        For i = 1 To 7
            SolenoidSignal("sigSolenoid" & i, Signal.EnumSignal.OFF)
        Next

        SolenoidSignal(Name, Signal.EnumSignal.GREEN)
    End Sub

    ''' <summary>
    ''' Callable from any thread. From a worker thread it runs SolenoidSignal_ through Invoke, so
    ''' the control is touched only on the UI thread. Either way it returns the signal value from
    ''' before the change.
    ''' </summary>
    Private Function SolenoidSignal(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
        'シグナルコントロールのイメージを変更する
        If Me.InvokeRequired Then
            Dim dlg As New DelegateSolenoidSignal(AddressOf SolenoidSignal_)
            Return CShort(Me.Invoke(dlg, New Object() {Name, sig}))
        Else
            Return SolenoidSignal_(Name, sig)
        End If
    End Function

    ''' <summary>
    ''' Looks up the Signal control by name inside pnlSolenoidSignal and swaps its d value for sig,
    ''' returning the old one.
    ''' </summary>
    Private Function SolenoidSignal_(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
        'シグナルコントロールのイメージを変更する
        Dim SignalSol As Signal = CType(g_ClsOther.GetControlByName(Me.pnlSolenoidSignal.Controls, Name), Signal)
        Dim Sts As Signal.EnumSignal

        Sts = SignalSol.d
        SignalSol.d = sig

        Return Sts
    End Function
#End Region

    ''' <summary>
    ''' Builds one gas-map string per solenoid row for each device, with one character per sensor,
    ''' and adds to the row's Application count for each use. It returns 0, or -2 when a connected
    ''' sensor matched no row. It returns -1 when any row has an Application of 0, and since that
    ''' check runs last it overrides -2. An exception is logged and the current erno is returned.
    ''' </summary>
    Friend Function getSolenoid(ByVal serialNoStr As String, ByVal dtbSolenoidAndGas As DataTable, ByVal Standby As Boolean) As Integer

        Dim dbcGas As DataColumn = Nothing, drwGas As DataRow = Nothing
        ' Gas columns in dtbSolenoidAndGas start at index 4; the columns before them are skipped.
        Dim firstGasColNum As Integer = 4, h As Short, i As Integer, j As Integer, erno As Integer = 0, gas As String, cnt As Integer = 0

        Try

            For Each Cradle As BaseCradle In g_Cradles
                Dim Device As BaseDevice = Cradle.Device

                '有効なスレーブが見つかった場合
                If Not Device Is Nothing Then
                    '複数のガスを扱えるため、redimによって変更する可能性も～
                    'ATOF、DOTR・・・4種ガスまでOK
                    '他・・・最大12ガス対応
                    Dim x As Integer
                    ' The map entries are resized from the gas-group column count and cleared to
                    ' "" before any are filled.
                    Device.CylinderGasMapRedim(mdlCalibrationStation.dtbGasGroup.Columns.Count - 2)
                    'ガスマップを初期化し、デバイスに割り当てる
                    For x = 0 To mdlCalibrationStation.dtbGasGroup.Columns.Count - 2
                        Device(x) = ""
                    Next
                    'ノンプロの場合はPowerOnされていない場合がある
                    If (Not Standby And (Device.Status = BaseDevice.EnumControl.CalibrationStandby Or Device.Status = BaseDevice.EnumControl.BumpStandby)) _
                        Or (Standby And (Device.Status = BaseDevice.EnumControl.CalibrationStandby Or Device.Status = BaseDevice.EnumControl.BumpStandby)) Then
                        '各デバイスにセンサの数だけガスマップを作成する
                        For i = 0 To Device.SensorCmdCount - 1
                            gas = g_ClsOther.GasNameAndUnitStr(Trim(Device.Name.Read.Data(i)), g_ClsOther.CodeUnitStr(Device.Unit.Read.Data(i)), _
                                                               Device.AutoCALDensity.Read.SensorValue(i), Device.Point.Read.Point(i))
                            ' Each row gets a "0" for sensor i first, so every string grows by one
                            ' character per sensor.
                            For h = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                Device(h) = Device(h) & "0"
                            Next
                            ' A negative PortChannel sensor value leaves the "0" in place and is
                            ' not checked for a match.
                            If Device.PortChannel.Read.Sensor(i) >= 0 Then
                                '各ガスに対するソレノイド番号を検索(comnameに基づいて)
                                For j = firstGasColNum To dtbSolenoidAndGas.Columns.Count - 1
                                    ' Only the first gas column that matches is used. Within it,
                                    ' the first row with a non-null cell wins.
                                    If IsSameGas(gas, dtbSolenoidAndGas.Columns.Item(j).ColumnName) Then
                                        For h = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                            If Not dtbSolenoidAndGas.Rows.Item(h).Item(dtbSolenoidAndGas.Columns.Item(j).ColumnName) Is DBNull.Value Then
                                                dtbSolenoidAndGas.Rows.Item(h).Item("Application") += 1
                                                ' Keeps the first i characters and adds "1", so the
                                                ' "0" just added becomes "1". For example, with i =
                                                ' 2, "000" becomes "001".
                                                Device.CylinderGasMap(h) = Mid(Device.CylinderGasMap(h), 1, i) & "1"
                                                Exit For
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next
                                Dim tmp1 As Boolean = False
                                ' If no row has "1" at position i + 1 after the search, the sensor
                                ' found no cylinder and erno becomes -2.
                                For h = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                    If Mid(Device.CylinderGasMap(h), i + 1, 1) = "1" Then
                                        tmp1 = True
                                    End If
                                Next
                                If Not tmp1 Then
                                    erno = -2 'ガスマップに表示されない不具合があるため
                                End If
                            End If
                        Next
                        ' Each mapped device's serial number and map strings are written to the
                        ' release log.
                        mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SerialNo=" + Device.SerialNo)
                        For h = 0 To dtbSolenoidAndGas.Rows.Count - 1
                            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "GASMAP=" + CStr(Device.CylinderGasMap(h)))
                        Next
                    End If
                End If
            Next
            ' A row whose Application count is still 0 after every device is mapped sets erno to
            ' -1.
            For h = 0 To dtbSolenoidAndGas.Rows.Count - 1
                If dtbSolenoidAndGas.Rows.Item(h).Item("Application") = 0 Then
                    erno = -1
                End If
            Next

        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
        Return erno
    End Function

#Region "Control Event"


    Private Sub btnAlarmCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAlarmCheck.Click
        Dim msg As String

        Try
            ' The auto-process flag is cleared before an alarm check started by this button. Any
            ' exception is logged and a general error message is shown.
            g_AutoProcessIn = False
            StartAlarmCheck(0)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region
End Class
