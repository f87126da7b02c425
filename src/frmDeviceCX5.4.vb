' Writes the settings edited on this form to a connected CX5 device, records the write in the
' database, and enforces the form's input rules. SettingDeviceAndInsertDeviceLog first checks the
' device's serial number. It then sends each setting group in a fixed order and stops at the first
' failed write. After that it commits with EEPROMWrite and RefreshSetting, then logs the write to
' the database. InsertCommentLog stores the memo and operator on the IDS row for m_ID. The event
' handlers snap numeric inputs to allowed steps, filter keystrokes, and set the m_IsModify and
' m_IsModifyComment flags shared across the form.
Option Strict Off
Option Explicit On

Imports DockingPC2.General

Partial Public Class frmDeviceCX5
	Inherits System.Windows.Forms.Form

#Region "Save Data"
	''' <summary>
	''' Returns 0 when every setting was written, committed and logged, and -2 when the serial
	''' number read now differs from the dev.SerialNo held for this device. Returns -1 for any other
	''' failed read or write, or any exception. Writes run in a fixed sequence and the function
	''' exits at the first nonzero error code, so settings sent before a failure stay sent but
	''' EEPROMWrite and RefreshSetting are never reached.
	''' </summary>
	Private Function SettingDeviceAndInsertDeviceLog(ByRef dev As CX5) As Integer
		Dim IntRtn As Integer
		Dim IsWriteToDevice As Boolean
		Dim Selection As Integer
		Dim TempI As Integer
		Dim IntErrCode As Integer
		Dim db As OleDbCon
		Dim TmpValue() As Single
		Dim SigValue() As Integer
		Dim UnitValue() As String
        Dim SensorDate() As String
        Dim SerialNoRead As String = ""
		
		' Two start dates are kept: index 0 comes from the O2 picker and index 1 from
		' dtpPoisonStart.
		ReDim SensorDate(1)
		' Sized SensorCmdCount + 1 so indexes 0 to SensorCmdCount are valid; the one TmpValue
		' buffer is refilled for each alarm group in turn.
		ReDim TmpValue(dev.SensorCmdCount)
		ReDim SigValue(dev.SensorCmdCount)
		ReDim UnitValue(dev.SensorCmdCount)
		
		' Set before the Try so the Finally can test it even when the function returns before any
		' connection is opened.
		db = Nothing
		
		' Reading the serial number first confirms the device still answers; a failed read returns
		' -1 before anything is written.
		IntErrCode = dev.SerialNumberRead()
		If IntErrCode <> 0 Then
			SettingDeviceAndInsertDeviceLog = -1
			Exit Function
		End If
        ' The freshly read serial must match dev.SerialNo, so settings are only written to the
        ' device this form was opened for; otherwise -2.
        If dev.SerialNo <> dev.SerialNumber.Read Then
            SettingDeviceAndInsertDeviceLog = -2
            Exit Function
        End If
		
		IsWriteToDevice = False
		If txtSerialNo.Text <> dev.SerialNo Then
			IsWriteToDevice = True
		End If
		
		Try
			' Start and end log lines bracket the write, so a failed save leaves only the start
			' line.
			g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " start")
			'General
			
			IntErrCode = dev.UserIDWrite(txtUserID.Text)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			IntErrCode = dev.StationIDWrite(txtStationID.Text)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			IntErrCode = dev.AlarmPatternWrite(CheckFactoryValue(1))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			IntErrCode = dev.AlarmPatternWrite2(CheckFactoryValue(2))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'数据保存间隔
			IntErrCode = dev.IntervalTrendCycleWrite(CInt(nudSamInterval.Value))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Calibration
			
			'校准提示
			IntErrCode = dev.CalibrationReminderWrite(CheckSetupValue(10))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'下次校准到期的确认方法
			Selection = CheckSetupValue(11)
			IntErrCode = dev.CalibrationPeriodCheckMethodWrite(Selection)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'校准间隔
			Selection = CInt(nudCalInterval.Value)
			IntErrCode = dev.CalibrationIntervalWrite(Selection)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'循环错误
			Selection = CheckSetupValue(8)
			IntErrCode = dev.DataLogOverwriteOnOffWrite(Selection)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'氧气传感器报警
			Selection = CheckOtherValue(5)
			
			IntErrCode = dev.OxyAlarmTypeWrite(Selection)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			' 气体名称/单位/量程on/off
			Dim GASNAME(dev.SensorCmdCount) As String
			Dim UNIT(dev.SensorCmdCount) As String
			Dim FULL_SCALE(dev.SensorCmdCount) As String
			Dim DIGIT(dev.SensorCmdCount) As String
			
			' Every slot starts as asterisk filler of fixed width (10 for name, 4 for unit, 5 each
			' for full scale and digit), so rows the grid shows as "---(---)" still send fields of
			' the expected length.
			For i As Integer = 0 To GASNAME.GetUpperBound(0)
				GASNAME(i) = "".PadRight(10, "*")
				UNIT(i) = "".PadRight(4, "*")
				FULL_SCALE(i) = "".PadRight(5, "*")
                DIGIT(i) = "".PadRight(5, "*")
			Next
			
			For i As Integer = 0 To dev.SensorCmdCount
				' Rows with a real sensor replace the filler; both FULL_SCALE and DIGIT are
				' formatted by DigitToFormat using that row's DIGIT value as the precision.
				If (dgvSensor.Item("SensorFullName", i).Value <> "---(---)") Then
					GASNAME(i) = dgvSensor.Item("GASNAME", i).Value.ToString
					UNIT(i) = g_ClsOther.CodeUnitStr(dgvSensor.Item("UNIT", i).Value)
					FULL_SCALE(i) = g_ClsOther.DigitToFormat(CSng(dgvSensor.Item("FULL_SCALE", i).Value), CSng(dgvSensor.Item("DIGIT", i).Value), True)
					DIGIT(i) = g_ClsOther.DigitToFormat(CSng(dgvSensor.Item("DIGIT", i).Value), CSng(dgvSensor.Item("DIGIT", i).Value), True)
				End If
			Next
			
			IntErrCode = dev.AllGasDataWrite(GASNAME, UNIT, FULL_SCALE, DIGIT)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			Dim blnWarning As Boolean
			Dim blnAlarm As Boolean
			Dim blnSTEL As Boolean
			Dim blnTWA As Boolean
			Dim blnAUTO_CAL As Boolean
			blnWarning = False
			blnAlarm = False
			blnSTEL = False
			blnTWA = False
			blnAUTO_CAL = False
			' Up to three passes; each of the five alarm groups is resent only while its flag is
			' still False, so a group that succeeded on pass 1 is not written again. After the
			' loop all five flags must be True, or the function returns -1.
			For TempI = 1 To 3
				If (blnWarning = False) Then
					' The Warning, Alarm, STEL and TWA groups read rows 0 to SensorCmdCount - 1.
					For iColumn As Integer = 0 To dev.SensorCmdCount - 1
						' Non-numeric or empty cells are sent as -121 for that sensor. UnitValue
						' goes with every alarm write as allocated; no element of it is assigned
						' in this function.
						If (IsNumeric(dgvSensor.Item("Warning", iColumn).Value)) Then
							TmpValue(iColumn) = CSng(dgvSensor.Item("Warning", iColumn).Value)
						Else
							TmpValue(iColumn) = -121
						End If
					Next
					
					IntErrCode = dev.FirstAlarmWrite(TmpValue, UnitValue)
					If IntErrCode = 0 Then
						blnWarning = True
					End If
				End If
				
				If (blnAlarm = False) Then
					For iColumn As Integer = 0 To dev.SensorCmdCount - 1
						If (IsNumeric(dgvSensor.Item("Alarm", iColumn).Value)) Then
							TmpValue(iColumn) = CSng(dgvSensor.Item("Alarm", iColumn).Value)
						Else
							TmpValue(iColumn) = -121
						End If
					Next
					
					IntErrCode = dev.SecondAlarmWrite(TmpValue, UnitValue)
					If IntErrCode = 0 Then
						blnAlarm = True
					End If
				End If
				
				If (blnSTEL = False) Then
					For iColumn As Integer = 0 To dev.SensorCmdCount - 1
						If (IsNumeric(dgvSensor.Item("STEL", iColumn).Value)) Then
							TmpValue(iColumn) = CSng(dgvSensor.Item("STEL", iColumn).Value)
						Else
							TmpValue(iColumn) = -121
						End If
					Next
					
					IntErrCode = dev.STELAlarmWrite(TmpValue, UnitValue)
					If IntErrCode = 0 Then
						blnSTEL = True
					End If
				End If
				
				If (blnTWA = False) Then
					For iColumn As Integer = 0 To dev.SensorCmdCount - 1
						If (IsNumeric(dgvSensor.Item("TWA", iColumn).Value)) Then
							TmpValue(iColumn) = CSng(dgvSensor.Item("TWA", iColumn).Value)
						Else
							TmpValue(iColumn) = -121
						End If
					Next
					
					IntErrCode = dev.TWAAlarmWrite(TmpValue, UnitValue)
					If IntErrCode = 0 Then
						blnTWA = True
					End If
				End If
				
				If (blnAUTO_CAL = False) Then
					' This group reads rows 0 through SensorCmdCount, one row more than the other
					' four groups.
					For iColumn As Integer = 0 To dev.SensorCmdCount
						If (IsNumeric(dgvSensor.Item("AUTO_CAL", iColumn).Value)) Then
							TmpValue(iColumn) = CSng(dgvSensor.Item("AUTO_CAL", iColumn).Value)
						Else
							TmpValue(iColumn) = -121
						End If
					Next
					
					IntErrCode = dev.AutoCALDensityWrite(TmpValue, UnitValue)
					If IntErrCode = 0 Then
						blnAUTO_CAL = True
					End If
				End If
			Next TempI
			
			If Not (blnWarning = True And blnAlarm = True And blnSTEL = True And blnTWA = True And blnAUTO_CAL = True) Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			IntErrCode = dev.AutoZeroWrite(CheckSetupValue(14))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			' The user and maintenance passwords are each sent with their enable selection;
			' PasswordProtectionWrite then sends the checkbox as 1 or 0.
			IntErrCode = dev.UserPasswordSetWrite(CheckSetupValue(16), txtUserPasswd.Text)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			IntErrCode = dev.PasswordSetWrite(CheckSetupValue(18), txtMaintenancePassword.Text)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			IntErrCode = dev.PasswordProtectionWrite(IIf(chkPasswdProtection.Checked, 1, 0))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'零点迁移
			Selection = CheckSetupValue(15)
			TempI = 0
			
			IntErrCode = dev.DemandZeroWrite(Selection)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'After bump to
			IntErrCode = dev.DestinationWrite(CheckOtherValue(8))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'LCD背光时间
			IntErrCode = dev.LCDBacklightTimeWrite(CInt(nudBacklight.Value))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Bump
			
			'进行Bump测试
			IntErrCode = dev.BumpFuncWrite(CheckOtherValue(4))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Bump提示
			IntErrCode = dev.BumpReminderWrite(CheckSetupValue(1))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Bump间隔
			IntErrCode = dev.BumpIntervalWrite(CInt(nudBumpInterval.Value))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			Selection = CheckSetupValue(2)
			IntErrCode = dev.BumpPeriodCheckMethodWrite(Selection)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Bump标准
			IntErrCode = dev.BumpCondWrite(CInt(nudBumpTime.Value), CInt(nudBumpThreshold.Value), CInt(nudCalAfterBump.Value), IIf(chkCalAfterBump.Checked = True, 1, 0))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Bump失败的场合
			IntErrCode = dev.TWA_A1HWrite(CInt(IIf(rdoA1H.Checked = True, 1, 0)))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Bump Fail动作
			IntErrCode = dev.BumpFailActWrite(cmbBumpFailAction.SelectedIndex)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'General
			
			'Range Warning
			IntErrCode = dev.DispSpanMarginWrite(CInt(IIf(chkSpanMargin.Checked = True, 1, 0)))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			IntErrCode = dev.VibrationWrite(cmbVibration.SelectedIndex)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'传感开始使用日期
			SensorDate(0) = Format(dtpO2Start.Value, "yyMMdd")
			SensorDate(1) = Format(dtpPoisonStart.Value, "yyMMdd")
			IntErrCode = dev.SensorDateWrite(SensorDate)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'一触式快速校准
			IntErrCode = dev.OneTouchCalTimeWrite(CInt(IIf(chkOneTouch.Checked = True, 1, 0)), CInt(nudOneTouch.Value))
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Other Settings
			'L-CX SERIAL Number
			IntErrCode = dev.SerialNumberWrite(txtSerialNo.Text)
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			' After the serial number from the text box is written, dev.SerialNo takes the
			' device's read-back value, so the next save's serial check compares against the new
			' number.
			dev.SerialNo = dev.SerialNumber.Read

			'Write to Device EEPROM
			IntErrCode = dev.EEPROMWrite()
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			'Refresh Setting
			IntErrCode = dev.Cradle.RefreshSetting()
			If IntErrCode <> 0 Then
				SettingDeviceAndInsertDeviceLog = -1
				Exit Function
			End If
			
			' The connection is opened only after the device accepted every write, so a log row is
			' added only for a completed write.
			db = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
			
			'Insert Device Log
			Dim deviceID As Long = g_deviceID
			g_deviceID = g_deviceID + 1
			dev.InsertDeviceLog(CalibrationDeviceLog.EMode.Write, deviceID, db, Now)
			
			' A cradle still in MessureMode is set to NoDevice, and the main form's device list is
			' refreshed to show the change.
			If dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.MessureMode Then
				dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.NoDevice
				g_MainForm.RefreshDeviceList()
			End If
			
			g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " end")
			
			SettingDeviceAndInsertDeviceLog = 0
			
		Catch excpt As Exception
			' Any exception is logged with its stack trace and turned into -1; the Finally
			' disconnects db whenever it was opened.
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
			SettingDeviceAndInsertDeviceLog = -1
		Finally
			If Not db Is Nothing Then
				db.Disconnect()
			End If
		End Try
	End Function
	
#End Region
	
#Region "Insert Comment Log"
	''' <summary>
	''' Saves txtMemo and txtOperator into NOTE and OPERATOR of the IDS row whose ID is m_ID,
	''' returning 0 after commit and -1 after rollback. An exception from opening the connection or
	''' BeginTrans is outside the inner Try, so it propagates instead of returning -1, though the
	''' outer Finally still disconnects.
	''' </summary>
	Private Function InsertCommentLog() As Integer
		Dim db As OleDbCon = Nothing
		Dim SQL As String
		Try
			db = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
			db.BeginTrans()
			
			Try
				
				SQL = "UPDATE IDS "
				SQL = SQL & " SET "
				' Each value passes through Val2SqlStr to become its SQL literal before it is
				' concatenated into the statement.
				SQL = SQL & " [NOTE] = " & db.Val2SqlStr(txtMemo.Text) & " , " & "OPERATOR = " & db.Val2SqlStr(txtOperator.Text)
				SQL = SQL & " WHERE ID = " & db.Val2SqlStr(m_ID)
				
				db.ExecuteSql(SQL)
				db.CommitTrans()
				
				Dim device As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
				
				Return 0
			Catch excpt As Exception
				g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excpt.Message & vbCrLf & excpt.StackTrace)
				
				db.RollbackTrans()
				
				Return -1
			End Try
		Finally
			If Not db Is Nothing Then
				db.Disconnect()
			End If
		End Try
	End Function
#End Region
	
#Region "CommandButton"
	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
		Close()
	End Sub
#End Region
	
	Private Sub frmDevice_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		' The owner drops this form from its owned-forms list before Dispose releases it.
		Owner.RemoveOwnedForm(Me)
		Dispose()
	End Sub
	
#Region "Device Ejected"
	''' <summary>
	''' Called when the device is removed. It brings the form forward and disables it, then shows a
	''' modal dialog that closes itself after 10 seconds; the same 10 is formatted into Message042.
	''' Finally it clears both modify flags and closes the form.
	''' </summary>
	Public Sub CloseByDeviceEject()
		Visible = True
		
		If Me.WindowState = FormWindowState.Minimized Then
			Me.WindowState = FormWindowState.Normal
		Else
			Me.Activate()
		End If
		
		Enabled = False
		Dim Message As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")
		
		Dim frm As New frmTimingDialog
		frm.Message1 = g_ClsAppMessage.GetMessage("Message041")
		frm.Message2 = Message
		frm.CloseSecond = 10
		frm.ShowDialog(Me)
		
		' Clearing both flags before Close means no pending-change state remains as the form
		' closes.
		m_IsModify = False
		m_IsModifyComment = False
		Close()
	End Sub
#End Region
	
	'Click Event
	Private Sub rdoClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rdoH_HH.Click, rdoA1H.Click, rdoTWA.Click
		' Choosing any bump-failure option marks the settings as modified.
		m_IsModify = True
	End Sub
	
	Private Sub CheckBoxModify_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkMentenancePassword.CheckedChanged, chkMaintenancePassword.CheckedChanged, chkEnablePasswd.CheckedChanged, chkOneTouch.CheckedChanged, chkSpanMargin.CheckedChanged, chkAlarmLatching.CheckedChanged, chkAlarmLatching2nd.CheckedChanged, chkUserPasswd.CheckedChanged, chkPasswdProtection.CheckedChanged
		' Any listed checkbox change marks the settings as modified.
		m_IsModify = True
	End Sub
	
	''' <summary>
	''' Snaps values that are not on the interval list to a neighbour: 15 becomes 10, 50 becomes 30,
	''' 40 or 170 become 60, 70 or 290 become 180, 190 or 590 become 300, and 310 becomes 600. Other
	''' values stay as they are. Setting Value raises ValueChanged again with the snapped value,
	''' which then passes through unchanged.
	''' </summary>
	Private Sub nudSamInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudSamInterval.ValueChanged
		
		Dim interval As Integer = sender.Value
		If interval = 10 Then
			'do nothing
		ElseIf interval = 15 Then
			sender.Value = 10
		ElseIf interval = 20 Then
			'do nothing
		ElseIf interval = 50 Then
			sender.Value = 30
		ElseIf interval = 40 OrElse interval = 170 Then
			sender.Value = 60
		ElseIf interval = 70 OrElse interval = 290 Then
			sender.Value = 180
		ElseIf interval = 190 OrElse interval = 590 Then
			sender.Value = 300
		ElseIf interval = 310 Then
			sender.Value = 600
		End If
		
		m_IsModify = True
		
	End Sub
	
	''' <summary>
	''' Text rejected by IsAlphaNumeric(text, 4) shows Message073, resets the control to Minimum and
	''' cancels validation so focus stays put. Accepted text is clamped into the Minimum to Maximum
	''' range.
	''' </summary>
	Private Sub nudBumpInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpInterval.Validating
		Dim Message As String
		If (Not g_ClsOther.IsAlphaNumeric(nudBumpInterval.Text, 4)) Then
			Message = g_ClsAppMessage.GetMessage("Message073")
			System.Windows.Forms.MessageBox.Show(Message, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			nudBumpInterval.Text = CStr(nudBumpInterval.Minimum)
			e.Cancel = True
		Else
			If CInt(nudBumpInterval.Text) < nudBumpInterval.Minimum Then
				nudBumpInterval.Text = CStr(nudBumpInterval.Minimum)
			ElseIf CInt(nudBumpInterval.Text) > nudBumpInterval.Maximum Then 
				nudBumpInterval.Text = CStr(nudBumpInterval.Maximum)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Rounds to 30, 45, 60 or 90: up to 37 gives 30, 38 to 52 gives 45, 53 to 75 gives 60, and
	''' above 75 gives 90; for example, 50 becomes 45 and 80 becomes 90.
	''' </summary>
	Private Sub nudBumpTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpTime.Validating
		Dim Message As String
		If (Not g_ClsOther.IsAlphaNumeric(nudBumpTime.Text, 4)) Then
			Message = g_ClsAppMessage.GetMessage("Message073")
			System.Windows.Forms.MessageBox.Show(Message, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			nudBumpTime.Text = CStr(nudBumpTime.Minimum)
			e.Cancel = True
		Else
			Dim TempValue As Integer
			TempValue = CInt(nudBumpTime.Text)
			If TempValue <= 37 Then
				TempValue = 30
			ElseIf TempValue <= 52 Then 
				TempValue = 45
			ElseIf TempValue <= 75 Then 
				TempValue = 60
			Else
				TempValue = 90
			End If
			
			nudBumpTime.Text = CStr(TempValue)
		End If
	End Sub
	
	''' <summary>
	''' Rounds to the nearest multiple of 10 from 10 to 50, with halves going up: 14 becomes 10, 15
	''' becomes 20, 44 becomes 40, and 45 or more becomes 50.
	''' </summary>
	Private Sub nudBumpThreshold_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpThreshold.Validating
		Dim Message As String
		If (Not g_ClsOther.IsAlphaNumeric(nudBumpThreshold.Text, 4)) Then
			Message = g_ClsAppMessage.GetMessage("Message073")
			System.Windows.Forms.MessageBox.Show(Message, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			nudBumpThreshold.Text = CStr(nudBumpThreshold.Minimum)
			e.Cancel = True
		Else
			Dim TempValue As Integer
			TempValue = CInt(nudBumpThreshold.Text)
			If TempValue < 15 Then
				TempValue = 10
			ElseIf TempValue < 25 Then 
				TempValue = 20
			ElseIf TempValue < 35 Then 
				TempValue = 30
			ElseIf TempValue < 45 Then 
				TempValue = 40
			Else
				TempValue = 50
			End If
			
			nudBumpThreshold.Text = CStr(TempValue)
		End If
	End Sub
	
	''' <summary>
	''' Snaps to 60, 90 or 120, with cut points at 75 and 105; for example, 100 becomes 90 and 105
	''' becomes 120.
	''' </summary>
	Private Sub nudCalAfterBump_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalAfterBump.Validating
		Dim Message As String
		If (Not g_ClsOther.IsAlphaNumeric(nudCalAfterBump.Text, 4)) Then
			Message = g_ClsAppMessage.GetMessage("Message073")
			System.Windows.Forms.MessageBox.Show(Message, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			nudCalAfterBump.Text = CStr(nudCalAfterBump.Minimum)
			e.Cancel = True
		Else
			Dim TempValue As Integer
			TempValue = CInt(nudCalAfterBump.Text)
			If TempValue < 75 Then
				TempValue = 60
			ElseIf TempValue < 105 Then 
				TempValue = 90
			Else
				TempValue = 120
			End If
			
			nudCalAfterBump.Text = CStr(TempValue)
		End If
	End Sub
	
	'ValueChanged Event
	Private Sub NumericUDModify_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudBacklight.ValueChanged, nudOneTouch.ValueChanged
		' Backlight and one-touch time changes mark the settings as modified.
		m_IsModify = True
	End Sub
	
	Private Sub txtSerialNo_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStationID.GotFocus, txtUserID.GotFocus
		' Focus on the station or user ID refreshes the space-count label; losing focus clears it.
		Call lblSpaceCountUpdate(eventSender, eventArgs)
	End Sub
	
	Private Sub txtSerialNo_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtSerialNo.KeyPress
		' Keys rejected by CheckE2Chr are swallowed with a beep. Once the box holds more than 19
		' characters, any key but backspace (code 8) is swallowed, which caps typed input at 20
		' characters.
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
		
		If g_ClsOther.CheckE2Chr(KeyAscii, False, False) = True Then
			If Len(eventSender.text) > 19 And Asc(eventArgs.KeyChar) <> 8 Then
				eventArgs.KeyChar = Chr(0)
				eventArgs.Handled = True
				Beep()
			Else
				eventArgs.KeyChar = Chr(KeyAscii)
			End If
		Else
			eventArgs.KeyChar = Chr(0)
			eventArgs.Handled = True
			Beep()
		End If
	End Sub
	
	Private Sub txtStationUser_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtStationID.KeyPress, txtUserID.KeyPress
		' Station and user IDs get the same character filter and 20-character cap as the serial
		' number.
		Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
		
		If g_ClsOther.CheckE2Chr(KeyAscii, False, False) = True Then
			If Len(eventSender.text) > 19 And Asc(eventArgs.KeyChar) <> 8 Then
				eventArgs.KeyChar = Chr(0)
				eventArgs.Handled = True
				Beep()
			Else
				eventArgs.KeyChar = Chr(KeyAscii)
			End If
		Else
			eventArgs.KeyChar = Chr(0)
			eventArgs.Handled = True
			Beep()
		End If
	End Sub
	
	Private Sub txtSerialNo_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStationID.LostFocus, txtUserID.LostFocus
		Call lblSpaceCountClear(eventSender, eventArgs)
	End Sub
	
	' TextChanged Event
	Private Sub TextBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStationID.TextChanged, txtUserID.TextChanged
		' Each edit refreshes the space-count label and marks the settings as modified.
		If eventSender IsNot txtUserPasswd Then
			Call lblSpaceCountUpdate(eventSender, eventArgs)
		End If
		m_IsModify = True
	End Sub
	
	Private Sub TextBoxModify2_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMaintenancePassword.TextChanged, txtUserPasswd.TextChanged
		' Password edits set m_IsModifyComment rather than m_IsModify.
		m_IsModifyComment = True
	End Sub
End Class
