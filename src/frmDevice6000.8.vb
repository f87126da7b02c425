' Drives the sensor grid and reads the settings controls of the GX6000 device form. When the
' current grid cell changes, one of three combo boxes (gas choice, unit, Off/On) is sized and
' placed over that cell. Its row and column are recorded in mCol and mRow. When editing starts,
' the cell's prior value is saved in m_dgvSensorOrgStr and the grid's validation handler is
' attached to the editing text box. Three mapping functions turn a settings row number into the
' integer held by the matching check box, radio group, combo or up-down. AlarmCheck uses
' CheckWarnAlarm and CheckAutoCalRange to colour failing threshold cells red.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

Imports System.Data.SqlClient
Imports DockingPC2.General


Partial Public Class frmDevice6000
	Inherits System.Windows.Forms.Form

    Private Sub dgvSensor_CurrentCellChanged(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles dgvSensor.CurrentCellChanged

        Dim GX6000 As GX6000 = CType(g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text), GX6000)

        ' Mono's grid clears its current cell when its handle is created (the tab first shown), where Windows keeps it.
        If sender.CurrentCell Is Nothing Then Exit Sub
        ' Column 0 holds the gas name. The choices offered depend on the row, so each gas slot has
        ' its own fixed list.
        If sender.CurrentCell.ColumnIndex = 0 Then                                              ' Gas Name

            mCol = Me.dgvSensor.CurrentCell.ColumnIndex
            mRow = Me.dgvSensor.CurrentCell.RowIndex

            ' The rectangle is relative to the grid, which is why the grid's own Left and Top are
            ' added below to place the combo in the parent's coordinates. Passing True returns
            ' only the visible, clipped part of the cell.
            Dim r As Rectangle = Me.dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)

            Me.cmbUnit.Visible = False
            Me.cmbSensorOnOff.Visible = False
            With Me.cmbSensor
                .Visible = False
                .Width = r.Width
                .Height = r.Height
                .Left = sender.left + r.Left
                .Top = sender.top + r.Top
                .Items.Clear()
                ' Rows 0 to 3 get lists. For any other row the list is left empty after Clear,
                ' though the combo still takes the cell's text.
                Select Case mRow
                    Case 0
                        .Items.Add("---(---)")
                        .Items.Add("CH4(100%LEL)")
                        .Items.Add("HC(100%LEL)")
                    Case 1
                        .Items.Add("---(---)")
                        .Items.Add("O2(40.0%)")
                    Case 2
                        .Items.Add("---(---)")
                        .Items.Add("H2S(100.0ppm)")
                        .Items.Add("H2S(30.0ppm)")
                    Case 3
                        .Items.Add("---(---)")
                        .Items.Add("CO(500ppm)")
                End Select
                ' The old text is cleared first, so the combo opens showing the value the grid
                ' cell holds now rather than one left from an earlier cell.
                .ResetText()
                .Text = sender.CurrentCell.Value
                .BringToFront()

                ' A cell painted in the row-header colour is treated as locked, so the combo is
                ' placed but left hidden over it.
                If Me.dgvSensor.Rows(mRow).Cells(0).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                    .Visible = True
                End If

            End With

        ElseIf sender.CurrentCell.ColumnIndex >= 1 And sender.CurrentCell.ColumnIndex <= 5 Then
            ' All three overlays are hidden first, so a combo left over from another column cannot
            ' stay on screen over this one.
            Me.cmbSensor.Visible = False
            Me.cmbSensorOnOff.Visible = False
            Me.cmbUnit.Visible = False

            mCol = Me.dgvSensor.CurrentCell.ColumnIndex
            mRow = Me.dgvSensor.CurrentCell.RowIndex
            Dim g As Rectangle = Me.dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)

            ' Only rows 6 and 7 get a unit overlay in columns 1 to 5. Every other row in these
            ' columns is edited in the cell itself.
            If mRow = 6 Or mRow = 7 Then
                With Me.cmbUnit
                    .Visible = False
                    .Width = g.Width
                    .Height = g.Height
                    .Left = sender.left + g.Left
                    .Top = sender.top + g.Top
                    .Items.Clear()
                    ' The two unit choices come from the row two above. For example, row 6 offers
                    ' the UNIT_l and UNIT codes of row 4, each turned into text by CodeUnitStr.
                    .Items.Add(g_ClsOther.CodeUnitStr(CInt(Me.dgvSensor.Rows(mRow - 2).Cells("UNIT_l").Value)))
                    .Items.Add(g_ClsOther.CodeUnitStr(CInt(Me.dgvSensor.Rows(mRow - 2).Cells("UNIT").Value)))
                    .ResetText()
                    .Text = sender.CurrentCell.Value
                    .BringToFront()

                    If Me.dgvSensor.Rows(mRow).Cells(mCol).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        .Visible = True
                    End If
                End With
            End If

        ElseIf sender.CurrentCell.ColumnIndex = 15 Then
            ' Column 15 is a sensor on/off switch, so the overlay only offers "Off" and "On".
            Me.cmbSensor.Visible = False
            Me.cmbUnit.Visible = False

            mCol = Me.dgvSensor.CurrentCell.ColumnIndex
            mRow = Me.dgvSensor.CurrentCell.RowIndex
            Dim q As Rectangle = Me.dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)

            With Me.cmbSensorOnOff
                .Visible = False
                .Width = q.Width
                .Height = q.Height
                .Left = sender.left + q.Left
                .Top = sender.top + q.Top
                .Items.Clear()
                .Items.Add("Off")
                .Items.Add("On")
                .ResetText()
                .Text = sender.CurrentCell.Value
                .BringToFront()

                If Me.dgvSensor.Rows(mRow).Cells(mCol).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                    .Visible = True
                End If

            End With

        Else
            ' For any other column at most one overlay is hidden per call. cmbSensor is checked
            ' first, and cmbUnit is not touched here.
            If Me.cmbSensor.Visible Then Me.cmbSensor.Visible = False Else If Me.cmbSensorOnOff.Visible Then Me.cmbSensorOnOff.Visible = False
        End If

    End Sub

    Private Sub dgvSensor_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing
        If Not e.Control Is Nothing Then
            ' The current cell's value is saved before the user types. This lets the validation
            ' handler compare against it or put it back.
            Dim q As Int16 = CShort(Me.dgvSensor.CurrentCellAddress.X)
            Dim r As Int16 = CShort(Me.dgvSensor.CurrentCellAddress.Y)
            m_dgvSensorOrgStr = Me.dgvSensor(q, r).Value
            ' The cast assumes the editing control is a TextBox. Any other editing control type
            ' would throw here.
            Dim q1 As TextBox = CType(e.Control, TextBox)
            ' The grid reuses one editing control for many cells, so the handler is removed before
            ' being added again. Without this it would be attached once more on every edit and run
            ' several times.
            RemoveHandler q1.Validating, AddressOf Me.dgvSensor_Validating
            AddHandler q1.Validating, AddressOf Me.dgvSensor_Validating
        End If
    End Sub

    ''' <summary>
    ''' Maps a maintenance-settings row number to the integer shown by its control. Check boxes give
    ''' 1 or 0, up-downs give their value and radio groups give 0, 1 or 2. Combos give
    ''' SelectedIndex, which is -1 when nothing is selected. If no radio button in a group is
    ''' checked, the result stays 0. An unknown row is logged and returns -1.
    ''' </summary>
    Private Function CheckMainteValue(ByVal Row As Integer) As Integer
        Dim RetValue As Integer

        Select Case Row
            Case 5
                RetValue = CInt(Me.nudBumpTime.Value)
            Case 6
                RetValue = CInt(Me.nudBumpThreshold.Value)
            Case 8
                ' Unlike most check boxes, row 37 further down is inverted: a checked chkDESAuto
                ' gives 0.
                RetValue = IIf(Me.chkCalAfterBump.Checked, 1, 0)
            Case 7
                RetValue = CInt(Me.nudCalAfterBump.Value)
            Case 4
                RetValue = IIf(Me.chkBumpFunction.Checked, 1, 0)
            Case 9
                RetValue = IIf(Me.chkBumpRemainder.Checked, 1, 0)
            Case 11
                If Me.rdoBumpLimitTypeEnable.Checked Then
                    RetValue = 0
                ElseIf Me.rdoBumpLimitTypeDisable.Checked Then
                    RetValue = 1
                ElseIf Me.rdoBumpLimitTypeNone.Checked Then
                    RetValue = 2
                End If
            Case 12
                RetValue = Me.cmbBmpChk.SelectedIndex
            Case 44
                ' Row 44 packs two controls into one value. Beep off gives 0, and beep on gives
                ' the confirmation count, so an up-down value of 3 returns 3.
                RetValue = IIf(Me.chkBeep.Checked, 1, 0)
                If Not RetValue = 0 Then
                    RetValue = CInt(Me.nudConfirmation.Value)
                End If
            Case 43
                RetValue = IIf(Me.chkLogOverwirte.Checked, 1, 0)
            Case 0
                RetValue = IIf(Me.chkCalLimitDisp.Checked, 1, 0)
            Case 2
                If Me.rdoCalLimitTypeEnable.Checked Then
                    RetValue = 0
                ElseIf Me.rdoCalLimitTypeDisable.Checked Then
                    RetValue = 1
                ElseIf Me.rdoCalLimitTypeNone.Checked Then
                    RetValue = 2
                End If
            Case 3
                RetValue = Me.cmbCalChk.SelectedIndex
            Case 46
                RetValue = IIf(Me.chkIDDisp.Checked, 1, 0)
            Case 28
                RetValue = IIf(Me.chkPumpDisp.Checked, 1, 0)
            Case 16
                RetValue = IIf(Me.chkAutoZero.Checked, 1, 0)
            Case 17
                RetValue = IIf(Me.chkDemanZero.Checked, 1, 0)
            Case 34
                RetValue = IIf(Me.chkInert.Checked, 1, 0)
            Case 13
                RetValue = IIf(Me.chkAlarmLatching.Checked, 1, 0)
            Case 38
                RetValue = Me.cmbLBmode.SelectedIndex
            Case 39
                RetValue = CInt(Me.nudBhTime.Value)
            Case 41
                RetValue = IIf(Me.chkLeakCO.Checked, 1, 0)
            Case 40
                RetValue = IIf(Me.chkLeakBuzzer.Checked, 1, 0)
            Case 14
                RetValue = IIf(Me.chkAlarmSilence.Checked, 1, 0)
            Case 15
                RetValue = IIf(Me.chkLunchBreak.Checked, 1, 0)
            Case 42
                RetValue = IIf(Me.chkLogaClear.Checked, 1, 0)
            Case 37
                RetValue = IIf(Me.chkDESAuto.Checked, 0, 1)
            Case 48
                RetValue = IIf(Me.chkKeySound.Checked, 1, 0)
            Case 29
                RetValue = IIf(Me.chkPanic.Checked, 1, 0)
            Case 30
                RetValue = IIf(Me.chkMandown.Checked, 1, 0)
            Case 31
                RetValue = CInt(Me.nudMandown1.Value)
            Case 32
                RetValue = CInt(Me.nudMandown2.Value)
            Case 33
                RetValue = CInt(Me.nudMandown3.Value)
            Case 49  ' Maintenance password
                RetValue = IIf(Me.chkEnableMaintePasswd.Checked, 1, 0)
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckSetupValue not found " & CStr(Row))
                RetValue = -1
        End Select

        Return RetValue

    End Function

    ''' <summary>
    ''' Maps a factory-settings row number to its control value, following the same rules as
    ''' CheckMainteValue. Row 3 is the alarm pattern: L/H is 0, L/LL is 1 and H/HH is 2, and these
    ''' are the radio buttons CheckAutoCalRange and CheckWarnAlarm read.
    ''' </summary>
    Private Function CheckFactoryValue(ByVal Row As Integer) As Integer
        Dim RetValue As Integer
        Select Case Row
            Case 3
                If Me.rdoL_H.Checked Then
                    RetValue = 0
                ElseIf Me.rdoL_LL.Checked Then
                    RetValue = 1
                ElseIf Me.rdoH_HH.Checked Then
                    RetValue = 2
                End If
            Case 4
                RetValue = IIf(Me.chkAlarm.Checked, 1, 0)
            Case 1
                RetValue = Me.cmbDestination.SelectedIndex
            Case 6
                RetValue = IIf(Me.chkDispSpace.Checked, 1, 0)
            Case 7
                RetValue = IIf(Me.chkPasswdProtection.Checked, 1, 0)

            Case 15
                RetValue = IIf(Me.chkCSA.Checked, 1, 0)
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckFactoryValue not found " & CStr(Row))
                RetValue = -1

        End Select
        Return RetValue
    End Function

    ''' <summary>
    ''' Maps a user-settings row number to its control value. Combos give SelectedIndex, check boxes
    ''' give 1 or 0, and unknown rows are logged and return -1.
    ''' </summary>
    Private Function CheckUserValue(ByVal Row As Integer) As Integer
        Dim RetValue As Integer

        Select Case Row
            Case 0
                RetValue = Me.cmbDateForm.SelectedIndex
            Case 1
                RetValue = Me.cmbLangauge.SelectedIndex
            Case 5
                RetValue = IIf(Me.chkInverse.Checked, 1, 0)
            Case 2
                RetValue = IIf(Me.chkEnablePasswd.Checked, 1, 0)
            Case 4
                RetValue = IIf(Me.chkPeakBar.Checked, 1, 0)
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckOtherValue not found " & CStr(Row))
                RetValue = -1
        End Select
        Return RetValue
    End Function

    Private Sub txtUserPasswd_Validating1(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Any length other than exactly four characters cancels validation, which keeps focus in
        ' the password box.
        If Me.txtUserPasswd.TextLength <> 4 Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Checks the auto-calibration value of a gas row against its warning level. A negative value
    ''' passes, and rows other than 0 to 3 always pass. The fixed Range is used only when the
    ''' warning cell is not numeric, or for oxygen in H/HH mode.
    ''' </summary>
    Private Function CheckAutoCalRange(ByVal GasNo As Integer, ByVal Values As Single) As Boolean
        Dim RetValue As Boolean = True
        Dim Range As Single

        If Values < 0 Then
            Return True
        End If

        Select Case GasNo
            Case 0
                Range = 10        ' density
            Case 1
                Range = 19.5      ' density
            Case 2
                Range = 10        ' ppm
            Case 3
                Range = 25        ' ppm
            Case Else
                Return RetValue
        End Select

        Try

            ' Auto Calibration Range Warn(Alarm) < Range
            If Me.dgvSensor("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then
                If Me.rdoH_HH.Checked Then  ' Warn,Alarm H,HH
                    If Values <= Range Then
                        RetValue = True
                    Else
                        RetValue = False
                    End If
                Else
                    If IsNumeric(Me.dgvSensor("Warning", GasNo).Value) Then
                        If Values <= Me.dgvSensor("Warning", GasNo).Value Then
                            RetValue = True
                        Else
                            RetValue = False
                        End If
                    Else
                        If Values <= Range Then
                            RetValue = True
                        Else
                            RetValue = False
                        End If

                    End If
                End If
            Else
                If IsNumeric(Me.dgvSensor("Warning", GasNo).Value) Then
                    If Values >= Me.dgvSensor("Warning", GasNo).Value Then
                        RetValue = True
                    Else
                        RetValue = False
                    End If
                Else
                    If Values >= Range Then
                        RetValue = True
                    Else
                        RetValue = False
                    End If
                End If
            End If
        Catch ex As Exception
            ' Do Nothing
        End Try

        ' RetValue starts as True, so an exception while reading or comparing the cells lets the
        ' check pass.
        Return RetValue

    End Function

    ' 2010.08.13 null sensor bypass
    Private Sub AlarmCheck()

        ' 2010.11.01 Warning > Alarm Check
        Dim CheckFlagErr As Boolean = False
        ' 2010.11.01

        Try
            ' Walks gas rows 0 to 5. Because the Try surrounds the whole loop, one exception ends
            ' the check for all later rows.
            Dim GasNo As Integer = 0

            Do While (GasNo <= 5)

                ' Empty gas slots, shown as "---(---)", are skipped and their colours left
                ' unchanged.
                If Me.dgvSensor.Rows(GasNo).Cells(0).Value <> "---(---)" Then

                    ' Warning and alarm cells are recoloured only when both are editable, meaning
                    ' neither has the row-header colour. Otherwise the locked grey is kept.
                    If Me.dgvSensor.Rows(GasNo).Cells(1).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor And _
                       Me.dgvSensor.Rows(GasNo).Cells(2).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        If CheckWarnAlarm(GasNo) = False Then
                            ' 2010.11.01 Warning > Alarm Check 
                            Me.dgvSensor.Rows(GasNo).Cells(1).Style.BackColor = Color.Red
                            Me.dgvSensor.Rows(GasNo).Cells(2).Style.BackColor = Color.Red
                        Else
                            Me.dgvSensor.Rows(GasNo).Cells(1).Style.BackColor = Color.White
                            Me.dgvSensor.Rows(GasNo).Cells(2).Style.BackColor = Color.White
                        End If
                    End If

                    ' Column 5 holds the auto-cal value, so its cell turns red when
                    ' CheckAutoCalRange rejects it.
                    If CheckAutoCalRange(GasNo, Me.dgvSensor("AUTO_CAL", GasNo).Value) = False Then
                        Me.dgvSensor.Rows(GasNo).Cells(5).Style.BackColor = Color.Red
                    Else
                        Me.dgvSensor.Rows(GasNo).Cells(5).Style.BackColor = Color.White
                    End If
                End If
                GasNo = GasNo + 1
            Loop
        Catch ex As Exception
            ' Do Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether a gas row's warning and alarm levels are in a valid order. If either level
    ''' is negative, the check is skipped and passes.
    ''' </summary>
    Private Function CheckWarnAlarm(ByVal GasNo As Integer) As Boolean
        ' 2010.11.1 Waring <=> Alarm Caculate
        Dim WarningAlarm As Single
        Dim MaxProof As Single
        Dim RetValue As Boolean

        Try
            If Me.dgvSensor("Warning", GasNo).Value >= 0 And Me.dgvSensor("Alarm", GasNo).Value >= 0 Then
                ' For rows 4 and 5 whose warning and alarm are kept in different units, each level
                ' not flagged as the "_l" unit is multiplied by FACTOR before comparing. For
                ' example, warning 2 with FACTOR 1000 becomes 2000. Against an alarm of 1500
                ' already in that unit, the row fails.
                If (GasNo = 4 Or GasNo = 5) And Me.dgvSensor("FULL_SCALE", GasNo).Value <> -101 _
                    And Me.dgvSensor("UNIT", GasNo).Value <> Me.dgvSensor("UNIT_l", GasNo).Value _
                    And Me.dgvSensor("WARNINGisL", GasNo).Value <> Me.dgvSensor("ALARMisL", GasNo).Value Then

                    If Me.dgvSensor("WARNINGisL", GasNo).Value = False Then
                        WarningAlarm = Me.dgvSensor("WARNING", GasNo).Value * Me.dgvSensor("FACTOR", GasNo).Value
                    Else
                        WarningAlarm = Me.dgvSensor("WARNING", GasNo).Value
                    End If

                    If Me.dgvSensor("ALARMisL", GasNo).Value = False Then
                        MaxProof = Me.dgvSensor("ALARM", GasNo).Value * Me.dgvSensor("FACTOR", GasNo).Value
                    Else
                        MaxProof = Me.dgvSensor("ALARM", GasNo).Value
                    End If

                    If WarningAlarm > MaxProof Then
                        RetValue = False
                    Else
                        RetValue = True
                    End If

                Else
                    ' Rising alarms need warning no higher than alarm. Oxygen in L/LL mode is the
                    ' reverse: warning 19.5 with alarm 18 passes, and warning 18 with alarm 19.5
                    ' fails.
                    If (Me.dgvSensor("SENSOR_TYPE", GasNo).Value <> SensorTypeEnum.enumSensorOXY) Or Not Me.rdoL_LL.Checked Then
                        If CSng(Me.dgvSensor("Warning", GasNo).Value) > CSng(Me.dgvSensor("Alarm", GasNo).Value) Then
                            RetValue = False
                        Else
                            RetValue = True
                        End If
                    Else
                        If CSng(Me.dgvSensor("Warning", GasNo).Value) >= CSng(Me.dgvSensor("Alarm", GasNo).Value) Then
                            RetValue = True
                        Else
                            RetValue = False
                        End If
                    End If
                End If
            Else
                RetValue = True
            End If

        Catch ex As Exception

        End Try
        ' RetValue starts as False, so an exception here makes AlarmCheck paint the row red.
        ' CheckAutoCalRange behaves the opposite way on an exception.
        Return RetValue

    End Function

    Private Sub nudBumpTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudBumpTime.ValueChanged
        ' Values not in the allowed set are snapped to a nearby one. For example, 50 becomes 45
        ' and 70 becomes 90. Each assignment raises ValueChanged again, but the new value matches
        ' no case, so the second pass just returns.
        Select Case CInt(sender.Value)
            Case 40, 50
                sender.Value = 45
            Case 55, 80
                sender.Value = 60
            Case 70
                sender.Value = 90
            Case 35
                sender.Value = 30
        End Select

        ' The form is marked modified on every change, including the snapping pass.
        m_IsModify = True
    End Sub

End Class
