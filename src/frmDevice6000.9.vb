' Validates and edits sensor settings held in the dgvSensor grid, which has one row per sensor
' (row 0 CAT, 1 O2, 2 H2S and 3 CO in the presets here) and columns 1 to 5 for Warning, Alarm,
' STEL, TWA and AUTO_CAL. Overlay combo boxes edit the cell at mCol/mRow. On Leave, each one
' writes its text back, sets m_IsModify on a real change and hides itself. Choosing a sensor fills
' its row with preset limits, and choosing a unit sets the matching isL flag and reformats the
' value. CheckMaxMin range-checks a value against fixed per-gas bounds or against the row's other
' limits and full scales. Change handlers do nothing until m_DoneFormLoad is set, and m_DoNotExec
' is raised around batch writes to the grid.
Partial Public Class frmDevice6000
    Inherits System.Windows.Forms.Form

#Region "Class Variable"

    ''' <summary>
    ''' Holds the index cmbSensor had at the last sensor choice; only rows 0 and 2 use it, to pick
    ''' between two presets.
    ''' </summary>
    Dim mLs As Integer
    Dim mCol As Integer 'CURRENT COL. ON DATAGRID
    Dim mRow As Integer 'CURRENT ROW ON DATAGRID

#End Region

#Region "Enum Mainte"
    ''' <summary>
    ''' Members number from 0 in order, so the trailing MainteEnumsCnt equals the 51 items before
    ''' it; inserting an item shifts every later value.
    ''' </summary>
    Private Enum MainteEnums
        enumCalLimDisp
        enumCalLimit
        enumCalLimCheck
        enumCalLimCheckALL
        enumBumpFunction
        enumBumpTime
        enumBumpThreshold
        enumBumpFailCalTime
        enumBumpFailAfter
        enumBumpLimDisp
        enumBumpLimit
        enumBumpLimCheck
        enumBumpLimCheckALL
        enumAlarmPattern
        enumAlarmSilence
        enumLunchBreak
        enumAutoZero
        enumDemandZero
        enumTailZeroGas1
        enumTailZeroGas3
        enumTailZeroGas4
        enumTailZeroGas5
        enumTailZeroGas6
        enumSUPPRESS1
        enumSUPPRESS3
        enumSUPPRESS4
        enumSUPPRESS5
        enumSUPPRESS6
        enumPumpOnOffDisplay
        enumPanic
        enumManDown
        enumManDownTime1
        enumManDownTime2
        enumManDownAlarm
        enumInertOnOff
        enumInert1st
        enumInert2nd
        enumIRRange
        enumLcBhMode
        enumBhTime
        enumLcBuzzer
        enumCOdisp
        enumLogaClearDisplay
        enumLogOverWrite
        enumConfirmation
        enumConfirmationTime
        enumIdDisplay
        enumLcdBackLight
        enumKeyTone
        enumUseMaintePassword
        enumMaintePassword
        MainteEnumsCnt
    End Enum
#End Region

#Region "Enum Factory_settings"
    ''' <summary>
    ''' FactorySettingsEnumsCnt equals the 17 items before it, since numbering starts at 0.
    ''' </summary>
    Private Enum FactorySettingsEnums
        enumSpecNo
        enumSpecType
        enumDummySerial
        enumOXYPattern
        enumAlarmOnOff
        enumLcdConstrast
        enumRemainTimeDisp
        enumPasswordProtect
        enumSpanAllowance
        enumSensorDateGas1
        enumSensorDateGas2
        enumSensorDateGas3
        enumSensorDateGas4
        enumSensorDateGas5
        enumSensorDateGas6
        enumCSAsetting
        enumPID
        FactorySettingsEnumsCnt
    End Enum
#End Region

#Region "Enum User Modifiable"
    ''' <summary>
    ''' UserEnumsCnt equals the 6 items before it.
    ''' </summary>
    Private Enum UserEnums
        enumUWdateDisp
        enumLanguage
        enumUseUserPassword
        enumUserPassword2
        enumPeakBarDisplay
        enumLCDinveret
        UserEnumsCnt
    End Enum
#End Region

#Region "CheckMaxMin"
    ''' <summary>
    ''' Returns True when dat is acceptable for grid row Gas as the kind of value Typ selects. Rows
    ''' 0 to 3 use hard bounds, and later rows compare against their own limits and full scales. For
    ''' rows 0 and 1 only Typ 1 and 2 are checked, so Typ 3 or 4 there returns False.
    ''' </summary>
    Private Function CheckMaxMin(ByVal Gas As Integer, ByVal dat As Single, ByVal Typ As Integer) As Boolean
        Dim gWarning, gAlarm, gUnitFullScale As Single
        ' -101 passes before any lookup, so a value of -101 never fails the check.
        If dat = -101 Then Return True
        CheckMaxMin = False
        Select Case Gas
            Case 0  'CAT
                Select Case Typ
                    Case 1 ''Display
                        If dat >= 0 Then CheckMaxMin = True
                    Case 2 ''Zero
                        ' The zero limit is 60% of the row's FULL_SCALE: with FULL_SCALE 100, 60
                        ' passes and 60.5 fails.
                        If dat <= dgvSensor.Rows(Gas).Cells("FULL_SCALE").Value * 0.6 Then CheckMaxMin = True
                End Select
            Case 1 'O2
                ' Bounds depend on which O2 mode button is checked; if none is, the result stays
                ' False.
                If rdoL_H.Checked Then
                    Select Case Typ
                        Case 1 ''Display
                            If (dat >= 18 And dat <= 25) Then CheckMaxMin = True
                        Case 2 ''Zero
                            If (dat >= 18 And dat <= 25) Then CheckMaxMin = True
                    End Select
                ElseIf rdoL_LL.Checked Then
                    Select Case Typ
                        Case 1 ''Display
                            If (dat >= 18 And dat <= 20.9) Then CheckMaxMin = True
                        Case 2 ''Zero
                            If (dat >= 18 And dat <= 20.9) Then CheckMaxMin = True
                    End Select

                ElseIf rdoH_HH.Checked Then
                    Select Case Typ
                        Case 1 ''Display
                            If (dat >= 0 And dat <= 40) Then CheckMaxMin = True
                        Case 2 ''Zero
                            If (dat >= 0 And dat <= 40) Then CheckMaxMin = True
                    End Select
                End If
            Case 2   'H2S
                Select Case Typ
                    Case 1, 2, 3, 4
                        ' These bounds are fixed and not read from FULL_SCALE, so H2S stays 0 to
                        ' 30 even when its preset full scale is 100.
                        If (dat >= 0 And dat <= 30) Then CheckMaxMin = True
                End Select
            Case 3    'CO
                Select Case Typ
                    Case 1, 2, 3, 4
                        If (dat >= 0 And dat <= 200) Then CheckMaxMin = True
                End Select
            Case Else
                Select Case Typ
                    Case 1 'Warning
                        ' With no numeric Alarm (or an Alarm of -101) there is nothing to compare
                        ' the warning with, so any warning is accepted.
                        If (IsNumeric(dgvSensor("Alarm", Gas).Value) AndAlso dgvSensor("Alarm", Gas).Value <> -101) Then
                        Else
                            Return True
                        End If

                        ' When the row has a second unit that differs from the main one, both
                        ' limits are brought into the second unit before comparing. A value whose
                        ' isL flag is False must not exceed FULL_SCALE and is then multiplied by
                        ' FACTOR; a flagged value must not exceed FULL_SCALE_l. Example with
                        ' FACTOR 10: warning 2 in the main unit becomes 20, a flagged alarm of 50
                        ' stays 50, and 20 <= 50 passes.
                        If (dgvSensor("FULL_SCALE_l", Gas).Value <> -101 AndAlso dgvSensor("UNIT", Gas).Value <> dgvSensor("UNIT_l", Gas).Value) Then
                            If dgvSensor("WARNINGisL", Gas).Value = False Then
                                ' Exit Function here returns the False set before the Select.
                                If dat > dgvSensor("FULL_SCALE", Gas).Value Then Exit Function
                                gWarning = dat * dgvSensor("FACTOR", Gas).Value
                            Else
                                If dat > dgvSensor("FULL_SCALE_l", Gas).Value Then Exit Function
                                gWarning = dat
                            End If
                            If dgvSensor("ALARMisL", Gas).Value = False Then
                                gAlarm = dgvSensor("ALARM", Gas).Value * dgvSensor("FACTOR", Gas).Value
                            Else
                                gAlarm = dgvSensor("ALARM", Gas).Value
                            End If
                        Else
                            gWarning = dat
                            gAlarm = dgvSensor("Alarm", Gas).Value
                        End If

                        ' The warning must be non-negative and not above the alarm.
                        If (gWarning >= 0 And gWarning <= gAlarm) Then CheckMaxMin = True

                    Case 2 'Alarm
                        ' Mirrors the warning case: without a numeric Warning, any alarm is
                        ' accepted.
                        If (IsNumeric(dgvSensor("Warning", Gas).Value) AndAlso dgvSensor("Warning", Gas).Value <> -101) Then
                        Else
                            Return True
                        End If

                        If (dgvSensor("FULL_SCALE_l", Gas).Value <> -101 AndAlso dgvSensor("UNIT", Gas).Value <> dgvSensor("UNIT_l", Gas).Value) Then
                            ' The ceiling is the second unit's full scale. Converted values above
                            ' it are clamped to it rather than rejected, so they then compare as
                            ' equal to the ceiling.
                            gUnitFullScale = dgvSensor("FULL_SCALE_l", Gas).Value
                            If dgvSensor("WARNINGisL", Gas).Value = False Then
                                gWarning = dgvSensor("Warning", Gas).Value * dgvSensor("FACTOR", Gas).Value
                                If gWarning > gUnitFullScale Then gWarning = gUnitFullScale
                            Else
                                gWarning = dgvSensor("Warning", Gas).Value
                            End If

                            If dgvSensor("ALARMisL", Gas).Value = False Then
                                If dat > dgvSensor("FULL_SCALE", Gas).Value Then Exit Function
                                gAlarm = dat * dgvSensor("FACTOR", Gas).Value
                                If gAlarm > gUnitFullScale Then gAlarm = gUnitFullScale
                            Else
                                If dat > dgvSensor("FULL_SCALE_l", Gas).Value Then Exit Function
                                gAlarm = dat
                            End If
                        Else
                            ' For a single-unit row, raw values are compared with FULL_SCALE as
                            ' the ceiling.
                            gWarning = dgvSensor("WARNING", Gas).Value
                            gAlarm = dat
                            gUnitFullScale = dgvSensor("FULL_SCALE", Gas).Value
                        End If

                        ' The alarm must lie between the warning and the ceiling, both inclusive.
                        If (gAlarm >= gWarning And gAlarm <= gUnitFullScale) Then CheckMaxMin = True

                    Case 3 'STEL
                        ' STEL and TWA are bounded only by the full scale of whichever unit their
                        ' isL flag selects; neither is compared with the other limits.
                        If dgvSensor("STELisL", Gas).Value = False Then
                            gUnitFullScale = dgvSensor("FULL_SCALE", Gas).Value
                        Else
                            gUnitFullScale = dgvSensor("FULL_SCALE_l", Gas).Value
                        End If
                        If (dat >= 0 And dat <= gUnitFullScale) Then CheckMaxMin = True

                    Case 4 'TWA
                        If dgvSensor("TWAisL", Gas).Value = False Then
                            gUnitFullScale = dgvSensor("FULL_SCALE", Gas).Value
                        Else
                            gUnitFullScale = dgvSensor("FULL_SCALE_l", Gas).Value
                        End If
                        If (dat >= 0 And dat <= gUnitFullScale) Then CheckMaxMin = True
                End Select
        End Select

    End Function
#End Region

#Region "frmDevice6000_Events"

    ''' <summary>
    ''' Commits the on/off combo's text into the cell it overlays, marks the form modified only on a
    ''' real change, and hides the combo.
    ''' </summary>
    Private Sub cmbSensorOnOff_Leave(sender As Object, e As EventArgs) Handles cmbSensorOnOff.Leave
        If dgvSensor.Item(mCol, mRow).Value <> cmbSensorOnOff.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbSensorOnOff.Text
        End If
        cmbSensorOnOff.Visible = False
    End Sub


    ''' <summary>
    ''' Commits the sensor choice into the overlaid cell. On a real change it loads the row's gas
    ''' name, type, unit code, full scale, DIGIT, POINT and default limits for columns 1 to 5.
    ''' </summary>
    Private Sub cmbSensor_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSensor.Leave
        Dim i As Integer
        Dim s As String

        If dgvSensor.Item(mCol, mRow).Value <> cmbSensor.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbSensor.Text
            ' The '---(---)' item means no sensor, so columns 1 to 5 are blanked with '*****'.
            ' m_DoNotExec is True only while those five cells are written.
            If cmbSensor.Text = "---(---)" Then
                m_DoNotExec = True
                For i = 1 To 5
                    dgvSensor.Item(i, mRow).Value = "*****"
                Next
                m_DoNotExec = False
            Else
                mLs = cmbSensor.SelectedIndex
                ' The preset depends on the row, not on the item chosen; rows past 3 get only the
                ' new cell text.
                Select Case mRow
                    Case 0
                        ' The gas name is the text before '(', padded to three characters, e.g.
                        ' 'AB(CD)' gives 'AB '. The text must contain '(', because InStr then
                        ' returns 0 and Mid gets a length of -1, which throws.
                        s = Mid(cmbSensor.Text, 1, InStr(cmbSensor.Text, "(") - 1)
                        dgvSensor.Item("GASNAME", mRow).Value = s.PadRight(3, " "c)
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorCAT

                        ' STEL and TWA do not apply to this row.
                        dgvSensor.Item(3, mRow).Value = "*****"
                        dgvSensor.Item(4, mRow).Value = "*****"

                        ' Indexes 1 and 2 load the same preset; any other index keeps the row's
                        ' previous unit, scale and limits.
                        If mLs = 1 Then
                            dgvSensor.Item("UNIT", mRow).Value = 1
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 100
                            dgvSensor.Item("DIGIT", mRow).Value = 1
                            dgvSensor.Item("POINT", mRow).Value = 0

                            ' The second argument of GasValueAtFormat matches the POINT written
                            ' for the row, 0 here.
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)

                        ElseIf mLs = 2 Then
                            dgvSensor.Item("UNIT", mRow).Value = 1
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 100
                            dgvSensor.Item("DIGIT", mRow).Value = 1
                            dgvSensor.Item("POINT", mRow).Value = 0

                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 0)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        End If

                    Case 1
                        dgvSensor.Item("GASNAME", mRow).Value = "O2 "
                        dgvSensor.Item("UNIT", mRow).Value = 4
                        dgvSensor.Item("FULL_SCALE", mRow).Value = 40.0
                        dgvSensor.Item("DIGIT", mRow).Value = 0.1
                        dgvSensor.Item("POINT", mRow).Value = 1
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorOXY

                        ' Warning 19.5 and Alarm 23.5 equal the rdoL_H preset in
                        ' rdoOXYCheckedChanged.
                        dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(19.5, 1)
                        dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(23.5, 1)
                        dgvSensor.Item(3, mRow).Value = "*****"
                        dgvSensor.Item(4, mRow).Value = "*****"
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(12, 1)

                    Case 2
                        dgvSensor.Item("GASNAME", mRow).Value = "H2S"
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX

                        dgvSensor.Item("UNIT", mRow).Value = 2
                        ' Index 1 selects full scale 100 with limits 10/30; any other index uses
                        ' full scale 30 with limits 1/10.
                        If mLs = 1 Then
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 100.0
                        Else
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 30.0
                        End If
                        dgvSensor.Item("DIGIT", mRow).Value = 0.5
                        dgvSensor.Item("POINT", mRow).Value = 1

                        If (mLs = 1) Then
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(30, 1)
                        Else
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(1, 1)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                        End If
                        dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(5, 1)
                        dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(1, 1)
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(25, 1)

                    Case 3
                        dgvSensor.Item("GASNAME", mRow).Value = "CO "
                        dgvSensor.Item("UNIT", mRow).Value = 2
                        dgvSensor.Item("FULL_SCALE", mRow).Value = 500
                        dgvSensor.Item("DIGIT", mRow).Value = 1
                        dgvSensor.Item("POINT", mRow).Value = 0
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX

                        dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(200, 0)
                        dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                End Select
            End If
        End If
        cmbSensor.Visible = False
    End Sub


    ''' <summary>
    ''' Reloads Warning and Alarm on the O2 row (row 1) from the preset of the checked mode,
    ''' formatted with that row's POINT. rdoL_LL is not in the Handles list, so its branch runs only
    ''' when this handler fires from rdoL_H or rdoH_HH while rdoL_LL is checked.
    ''' </summary>
    Private Sub rdoOXYCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoL_H.CheckedChanged, rdoH_HH.CheckedChanged
        Dim i As Integer = 1
        ' Skipped during load and when row 1 has no sensor, so the '*****' placeholders are not
        ' overwritten.
        If Me.m_DoneFormLoad = False Then Exit Sub
        If dgvSensor("SensorFullName", i).Value = "---(---)" Then Exit Sub
        m_DoNotExec = True
        If rdoL_H.Checked Then
            dgvSensor.Item("Warning", i).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor.Item("POINT", i).Value)
            dgvSensor.Item("Alarm", i).Value = g_ClsOther.GasValueAtFormat(23.5, dgvSensor.Item("POINT", i).Value)
        ElseIf rdoL_LL.Checked Then
            dgvSensor.Item("Warning", i).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor.Item("POINT", i).Value)
            ' In this mode the alarm of 18 lies below the warning of 19.5.
            dgvSensor.Item("Alarm", i).Value = g_ClsOther.GasValueAtFormat(18, dgvSensor.Item("POINT", i).Value)
        ElseIf rdoH_HH.Checked Then
            dgvSensor.Item("Warning", i).Value = g_ClsOther.GasValueAtFormat(5, dgvSensor.Item("POINT", i).Value)
            dgvSensor.Item("Alarm", i).Value = g_ClsOther.GasValueAtFormat(10, dgvSensor.Item("POINT", i).Value)
        End If
        m_DoNotExec = False
    End Sub

    ''' <summary>
    ''' Keeps the three man-down values in the order nudMandown1 &lt;= nudMandown2 &lt;=
    ''' nudMandown3. Assigning Value raises this event again, but the second pass finds the order
    ''' satisfied and only marks the form again. Example: setting 1 to 10 while 2 is 8 snaps 1 back
    ''' to 8.
    ''' </summary>
    Private Sub nudMandown1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudMandown1.ValueChanged
        If Me.m_DoneFormLoad = False Then Exit Sub
        If (nudMandown1.Value > nudMandown2.Value) Then nudMandown1.Value = nudMandown2.Value
        m_IsModify = True
    End Sub

    Private Sub nudMandown2_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudMandown2.ValueChanged
        If Me.m_DoneFormLoad = False Then Exit Sub
        ' The value is clamped down to the third one first, then up to the first one.
        If (nudMandown2.Value > nudMandown3.Value) Then nudMandown2.Value = nudMandown3.Value
        If (nudMandown2.Value < nudMandown1.Value) Then nudMandown2.Value = nudMandown1.Value
        m_IsModify = True
    End Sub

    Private Sub nudMandown3_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudMandown3.ValueChanged
        If Me.m_DoneFormLoad = False Then Exit Sub
        ' Lowering the third below the second pushes the third back up rather than moving the
        ' second down.
        If (nudMandown2.Value > nudMandown3.Value) Then nudMandown3.Value = nudMandown2.Value
        m_IsModify = True
    End Sub

    Private Sub frmDevice6000_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Only movement over the form's own surface raises this event; movement over child
        ' controls raises their events instead.
        g_ConfirmExist = True
    End Sub

    ''' <summary>
    ''' Applies a unit chosen two rows below a sensor row: the unit cell is at mRow and the sensor
    ''' row is mRow - 2, so mRow must be at least 2. Example: choosing a unit at row 4, column 2
    ''' updates the Alarm of row 2.
    ''' </summary>
    Private Sub cmbUnit_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles cmbUnit.Leave
        Dim CurrentUnit As String
        Dim gCurrPoint As Integer
        Dim gIsL As Boolean
        Dim gL_Unit As String

        If dgvSensor.Item(mCol, mRow).Value <> cmbUnit.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbUnit.Text

            gL_Unit = g_ClsOther.CodeUnitStr(dgvSensor.Rows(mRow - 2).Cells("UNIT_l").Value)
            CurrentUnit = g_ClsOther.CodeUnitStr(dgvSensor.Rows(mRow - 2).Cells("UNIT").Value)

            ' A match with the second unit's string sets the isL flag and takes the decimal places
            ' from POINT_l; any other unit uses the main unit's POINT.
            If cmbUnit.Text = gL_Unit Then
                gIsL = True
                gCurrPoint = dgvSensor.Rows(mRow - 2).Cells("POINT_l").Value
            Else
                gIsL = False
                gCurrPoint = dgvSensor.Rows(mRow - 2).Cells("POINT").Value
            End If


            ' Only a numeric value is touched; '*****' cells keep their text and their isL flag.
            ' The number is not converted between units, only rewritten with the new decimal
            ' places. The isL flag set here is what CheckMaxMin reads to decide whether FACTOR
            ' applies.
            If IsNumeric(dgvSensor.Rows(mRow - 2).Cells(mCol).Value) Then
                Select Case mCol
                    Case 1
                        dgvSensor.Rows(mRow - 2).Cells("WARNINGisL").Value = gIsL
                        dgvSensor.Rows(mRow - 2).Cells("Warning").Value = g_ClsOther.GasValueAtFormat(dgvSensor.Rows(mRow - 2).Cells("Warning").Value, gCurrPoint)
                    Case 2
                        dgvSensor.Rows(mRow - 2).Cells("ALARMisL").Value = gIsL
                        dgvSensor.Rows(mRow - 2).Cells("Alarm").Value = g_ClsOther.GasValueAtFormat(dgvSensor.Rows(mRow - 2).Cells("Alarm").Value, gCurrPoint)
                    Case 3
                        dgvSensor.Rows(mRow - 2).Cells("STELisL").Value = gIsL
                        dgvSensor.Rows(mRow - 2).Cells("STEL").Value = g_ClsOther.GasValueAtFormat(dgvSensor.Rows(mRow - 2).Cells("STEL").Value, gCurrPoint)
                    Case 4
                        dgvSensor.Rows(mRow - 2).Cells("TWAisL").Value = gIsL
                        dgvSensor.Rows(mRow - 2).Cells("TWA").Value = g_ClsOther.GasValueAtFormat(dgvSensor.Rows(mRow - 2).Cells("TWA").Value, gCurrPoint)
                    Case 5
                        dgvSensor.Rows(mRow - 2).Cells("AUTO_CALisL").Value = gIsL
                        dgvSensor.Rows(mRow - 2).Cells("AUTO_CAL").Value = g_ClsOther.GasValueAtFormat(dgvSensor.Rows(mRow - 2).Cells("AUTO_CAL").Value, gCurrPoint)
                End Select
            End If
        End If
        cmbUnit.Visible = False
    End Sub
#End Region

End Class
