' Edits and validates the gas sensor rows of a device settings form, which are held in the
' dgvSensor grid. When the sensor combo loses focus, cmbSensor_Leave writes the chosen sensor's
' properties and default levels into the row at mRow. The O2 alarm-pattern radio buttons rewrite
' row 1's warning and alarm levels. AlarmCheck scans rows 0 and 1 and turns cells red when
' CheckWarnAlarm or CheckAutoCalRange rejects them, and getGasNo maps the GASNAME cell to the
' index that those range checks switch on. Programmatic grid writes are wrapped in m_DoNotExec,
' and user edits set m_IsModify.
Imports System.Data.OleDb

Partial Public Class frmDeviceCX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Consecutive indexes from 0, one per miscellaneous device setting.
    ''' </summary>
    Private Enum OtherEnums
        enumSpecNo = 0
        enumDummySerial = 1
        enumIsCustom = 2
        enumBattery = 3
        enumBumpFunction = 4
        enumOXYPattern = 5
        enumAlarmOnOff = 6
        enumStelTwaOnOff = 7
        enumSpecType = 8
        enumPeakBarDisplay = 9
    End Enum
    ''' <summary>
    ''' Consecutive indexes from 0, one per bump, calibration, display, zero and password setting.
    ''' </summary>
    Private Enum SetupEnums
        enumBumpLimit = 0
        enumBumpLimDisp = 1
        enumBumpLimCheck = 2
        enumBumpTime = 3
        enumBumpThreshold = 4
        enumBumpFailCalTime = 5
        enumBumpFailAfter = 6
        enumConfirmation = 7
        enumLogOverWrite = 8
        enumCalLimit = 9
        enumCalLimDisp = 10
        enumCalLimCheck = 11
        enumIdDisplay = 12
        enumLcdBackLight = 13
        enumAutoZero = 14
        enumDemandZero = 15
        enumUseUserPassword = 16
        enumUserPassword = 17
        enumUseMaintePassword = 18
        enumMaintePassword = 19
    End Enum

    ''' <summary>
    ''' Consecutive indexes from 0, one per factory-level pattern, timing and display setting.
    ''' </summary>
    Private Enum FactoryEnums
        enumHcPattern = 0
        enumAlarmPattern1 = 1
        enumAlarmPattern2 = 2
        enumLcBhMode = 3
        enumBhTime = 4
        enumLcBuzzer = 5
        enumLC_PpmAuto = 6
        enumTailZeroGas1 = 7
        enumTailZeroGas3 = 8
        enumTailZeroGas4 = 9
        enumTailZeroGas5 = 10
        enumAlarmSilence = 11
        enumLunchBreak = 12
        enumLogaClearDisplay = 13
    End Enum


#Region "Alarm and calibration range checks"
    ''' <summary>
    ''' Returns True without checking when Values is negative, and keeps the initial True if a grid
    ''' read throws. Otherwise the O2 sensor must stay at or below a ceiling and any other sensor at
    ''' or above a floor. Example: H2S with Warning 10.0 and auto-cal 25 gives 25 &gt;= 10, so True.
    ''' </summary>
    Private Function CheckAutoCalRange(ByVal GasNo As Integer, ByVal Values As Single) As Boolean
        Dim Max As Single
        CheckAutoCalRange = True
        If Values >= 0 Then
            ' Names that getGasNo does not recognise return 0 and land in the CO2 case, so Max is
            ' set for every row.
            Select Case getGasNo(GasNo)
                Case 0 'CO2
                    Max = 10
                Case 1 'O2
                    Max = 19.5
                Case 2 'H2S
                    Max = 10
                Case 3 'CO
                    Max = 25
            End Select
            Try
                If dgvSensor("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then
                    ' In the H-HH pattern the O2 warning is a rising level, so the auto-cal value
                    ' is bounded by the fixed 19.5 instead of by the warning cell.
                    If rdoH_HH.Checked Then
                        If Values <= Max Then
                            CheckAutoCalRange = True
                        Else
                            CheckAutoCalRange = False
                        End If
                    Else
                        ' For other O2 patterns the warning cell is the ceiling when it holds a
                        ' number. A "*****" or blank cell falls back to Max.
                        If IsNumeric(dgvSensor("Warning", GasNo).Value) Then
                            If Values <= dgvSensor("Warning", GasNo).Value Then
                                CheckAutoCalRange = True
                            Else
                                CheckAutoCalRange = False
                            End If
                        Else
                            If Values <= Max Then
                                CheckAutoCalRange = True
                            Else
                                CheckAutoCalRange = False
                            End If
                        End If
                    End If
                Else
                    ' For toxic sensors the value must not be below the warning level. Example: CO
                    ' with Warning 25 accepts an auto-cal of 50 but rejects 20.
                    If IsNumeric(dgvSensor("Warning", GasNo).Value) Then
                        If Values >= dgvSensor("Warning", GasNo).Value Then
                            CheckAutoCalRange = True
                        Else
                            CheckAutoCalRange = False
                        End If
                    Else
                        If Values >= Max Then
                            CheckAutoCalRange = True
                        Else
                            CheckAutoCalRange = False
                        End If
                    End If
                End If
            Catch ex As Exception
                Debug.Print("CheckAutoCalRange err")
            End Try
        End If
    End Function
    ''' <summary>
    ''' Only rows 0 and 1 are checked, and any row set to "---(---)" is skipped. Row 2, when
    ''' present, is never coloured here.
    ''' </summary>
    Private Sub AlarmCheck()
        Dim iCnt As Integer = 0
        Dim IsCopy As Boolean = False
        Try
            For iCnt = 0 To 1
                If dgvSensor.Rows(iCnt).Cells(0).Value <> "---(---)" Then
                    ' A warning or alarm cell painted in the row-header colour counts as disabled,
                    ' so its colour is left alone and only enabled cell pairs are recoloured.
                    If dgvSensor.Rows(iCnt).Cells(1).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor And _
                        dgvSensor.Rows(iCnt).Cells(2).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        If Not CheckWarnAlarm(iCnt) Then
                            dgvSensor.Rows(iCnt).Cells(1).Style.BackColor = Color.Red
                            dgvSensor.Rows(iCnt).Cells(2).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(iCnt).Cells(1).Style.BackColor = Color.White
                            dgvSensor.Rows(iCnt).Cells(2).Style.BackColor = Color.White
                        End If
                    End If
                    ' Cell 5 holds the auto-cal value. It turns red when CheckAutoCalRange rejects
                    ' it and back to white when it passes.
                    If Not CheckAutoCalRange(iCnt, dgvSensor("AUTO_CAL", iCnt).Value) Then
                        dgvSensor.Rows(iCnt).Cells(5).Style.BackColor = Color.Red
                    Else
                        dgvSensor.Rows(iCnt).Cells(5).Style.BackColor = Color.White
                    End If

                End If
            Next iCnt
        Catch ex As Exception
            Debug.Print(" AlarmCheck err ")
        End Try
    End Sub
    'Alarm
    Private Function CheckWarnAlarm(ByVal GasNo As Integer) As Boolean
        ' Returns True when either level is not numeric. If the grid read throws, the function
        ' falls through and returns the default False.
        Try
            If IsNumeric(dgvSensor("Warning", GasNo).Value) And IsNumeric(dgvSensor("Alarm", GasNo).Value) Then
                ' A toxic sensor, or O2 in the L-H or H-HH pattern, needs warning <= alarm
                ' (example: H2S 30/10 fails). O2 in L-LL alarms on falling oxygen, so it needs
                ' warning >= alarm (example: 19.5/18 passes).
                If dgvSensor("SENSOR_TYPE", GasNo).Value <> SensorTypeEnum.enumSensorOXY Or Not rdoL_LL.Checked Then
                    If CSng(dgvSensor("Warning", GasNo).Value) > CSng(dgvSensor("Alarm", GasNo).Value) Then
                        CheckWarnAlarm = False
                        Exit Function
                    Else
                        CheckWarnAlarm = True
                        Exit Function
                    End If
                Else
                    If CSng(dgvSensor("Warning", GasNo).Value) >= CSng(dgvSensor("Alarm", GasNo).Value) Then
                        CheckWarnAlarm = True
                        Exit Function
                    Else
                        CheckWarnAlarm = False
                        Exit Function
                    End If
                End If
            Else
                CheckWarnAlarm = True
            End If
        Catch ex As Exception
            Debug.Print(" CheckWarnAlarm err ")
        End Try
    End Function
#End Region
#Region "Bump time"
    ''' <summary>
    ''' Snaps values outside the accepted set to a neighbour: 35 becomes 30, 40 and 50 become 45, 55
    ''' and 80 become 60, and 70 becomes 90. Assigning sender.Value raises this handler again, but
    ''' 30, 45, 60 and 90 match no case, so the second pass changes nothing.
    ''' </summary>
    Private Sub nudBumpTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudBumpTime.ValueChanged

        ' sender is Object, so Value is resolved by late binding at run time.
        Dim tVal As Integer = CInt(sender.Value)
        Select Case tVal
            Case 40, 50
                sender.Value = 45
            Case 55, 80
                sender.Value = 60
            Case 70
                sender.Value = 90
            Case 35
                sender.Value = 30
        End Select
        m_IsModify = True

    End Sub
#End Region
    '           "AUTO_ZERO, AUTO_CAL, MAN_CAL_HIGH, MAN_CAL_LOW"
    Private Function CheckMaxMin(ByVal Gas As Integer, ByVal dat As Single, ByVal Typ As Integer) As Boolean
        ' Any Typ other than those listed for the gas, and O2 with no pattern button checked,
        ' leaves the result at False.
        CheckMaxMin = False
        Select Case getGasNo(Gas)
            Case 0  '"CO2"
                Select Case Typ
                    Case 1
                        If dat >= 0 Then CheckMaxMin = True
                    Case 2
                        ' The CO2 upper limit is 60% of the row's FULL_SCALE. Example: a full
                        ' scale of 2000 allows values up to 1200.
                        If dat <= dgvSensor.Rows(Gas).Cells("FULL_SCALE").Value * 0.6 Then CheckMaxMin = True
                End Select
            Case 1  '"O2"
                ' O2 limits depend on the alarm pattern: 18 to 25 for L-H, 18 to 20.9 for L-LL,
                ' and 0 to 40 for H-HH.
                If rdoL_H.Checked Then
                    Select Case Typ
                        Case 1
                            If dat >= 18 And dat <= 25 Then CheckMaxMin = True
                        Case 2
                            If dat >= 18 And dat <= 25 Then CheckMaxMin = True
                    End Select
                ElseIf rdoL_LL.Checked Then
                    Select Case Typ
                        Case 1
                            If dat >= 18 And dat <= 20.9 Then CheckMaxMin = True
                        Case 2
                            If dat >= 18 And dat <= 20.9 Then CheckMaxMin = True
                    End Select
                ElseIf rdoH_HH.Checked Then
                    Select Case Typ
                        Case 1
                            If dat >= 0 And dat <= 40 Then CheckMaxMin = True
                        Case 2
                            If dat >= 0 And dat <= 40 Then CheckMaxMin = True
                    End Select
                End If
            Case 2  '"H2S"
                Select Case Typ
                    Case 1
                        If dat >= 0 And dat <= 30 Then CheckMaxMin = True
                    Case 2, 3, 4
                        If dat >= 0 And dat <= 30 Then CheckMaxMin = True
                End Select
            Case 3  '"CO"
                Select Case Typ
                    Case 1
                        If dat >= 0 And dat <= 2000 Then CheckMaxMin = True
                    Case 2, 3, 4
                        If dat >= 0 And dat <= 2000 Then CheckMaxMin = True
                End Select
        End Select
    End Function
    '0:CO2 
    '1:O2 
    '2:H2S 
    '3:CO 
    Private Function getGasNo(ByVal Gas As Integer) As Integer
        ' The name is compared after Trim. Any name other than O2, CO or H2S, such as "H2" in row
        ' 2, returns the Integer default 0, which callers treat as CO2.
        If Trim(dgvSensor.Rows(Gas).Cells("GASNAME").Value) = "O2" Then
            getGasNo = 1
        ElseIf Trim(dgvSensor.Rows(Gas).Cells("GASNAME").Value) = "CO" Then
            getGasNo = 3
        ElseIf Trim(dgvSensor.Rows(Gas).Cells("GASNAME").Value) = "H2S" Then
            getGasNo = 2
        End If
    End Function

#Region "When select Outfit change value"
    Private Sub cmbSensor_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSensor.Leave
        Dim idx As Integer

        ' Nothing changes unless the committed text differs from the cell at (mCol, mRow). The
        ' combo is still hidden when the text is the same.
        If dgvSensor.Item(mCol, mRow).Value <> cmbSensor.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbSensor.Text

            ' "---(---)" marks an empty slot, so columns 1 to 5 are masked with "*****".
            ' m_DoNotExec is held True while these cells are written.
            If cmbSensor.Text = "---(---)" Then
                m_DoNotExec = True
                For idx = 1 To 5
                    dgvSensor.Item(idx, mRow).Value = "*****"
                Next
                ' Row 2 is tied to row 0. Emptying row 0 on a three-row grid empties row 2 as
                ' well.
                If mRow = 0 And dgvSensor.Rows.Count = 3 Then
                    dgvSensor.Item(0, 2).Value = "---(---)"
                    For idx = 1 To 5
                        dgvSensor.Item(idx, 2).Value = "*****"
                    Next
                End If
                m_DoNotExec = False

            Else
                ' Row 0 takes either CO or H2S. Row 1 is always set up as O2, whatever text was
                ' chosen.
                Select Case mRow
                    Case 0
                        If cmbSensor.Text = "CO(2000ppm)" Then

                            dgvSensor("GASNAME", mRow).Value = "CO"
                            dgvSensor("UNIT", mRow).Value = 2
                            dgvSensor("FULL_SCALE", mRow).Value = 2000
                            dgvSensor("DIGIT", mRow).Value = 1
                            dgvSensor("POINT", mRow).Value = 0
                            dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX

                            ' The second argument of GasValueAtFormat matches the row's POINT
                            ' value: 0 for CO here and 1 for H2S and O2. Columns 1 to 5 are filled
                            ' with the gas's default values.
                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                            dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(200, 0)
                            dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)

                            ' Choosing CO also sets up row 2 as H2 on a three-row grid. Only its
                            ' column 5 gets a value (500), and the other columns are masked.
                            ' Choosing H2S leaves row 2 as it is.
                            If dgvSensor.Rows.Count = 3 Then
                                dgvSensor.Item(0, 2).Value = "H2(2000ppm)"

                                dgvSensor("GASNAME", 2).Value = "H2"
                                dgvSensor("UNIT", 2).Value = 2
                                dgvSensor("FULL_SCALE", 2).Value = 2000
                                dgvSensor("DIGIT", 2).Value = 1
                                dgvSensor("POINT", 2).Value = 0
                                dgvSensor("SENSOR_TYPE", 2).Value = SensorTypeEnum.enumSensorTOX

                                dgvSensor.Item(1, 2).Value = "*****"
                                dgvSensor.Item(2, 2).Value = "*****"
                                dgvSensor.Item(3, 2).Value = "*****"
                                dgvSensor.Item(4, 2).Value = "*****"
                                dgvSensor.Item(5, 2).Value = g_ClsOther.GasValueAtFormat(500, 0)
                            End If
                        ElseIf cmbSensor.Text = "H2S(100.0ppm)" Then

                            dgvSensor("GASNAME", mRow).Value = "H2S"
                            dgvSensor("UNIT", mRow).Value = 2
                            dgvSensor("FULL_SCALE", mRow).Value = 100.0
                            dgvSensor("DIGIT", mRow).Value = 0.5
                            dgvSensor("POINT", mRow).Value = 1
                            dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX

                            dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(30, 1)
                            dgvSensor.Item(3, mRow).Value = g_ClsOther.GasValueAtFormat(15, 1)
                            dgvSensor.Item(4, mRow).Value = g_ClsOther.GasValueAtFormat(10, 1)
                            dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(25, 1)
                        End If
                    Case 1

                        dgvSensor("GASNAME", mRow).Value = "O2"
                        dgvSensor("UNIT", mRow).Value = 4
                        dgvSensor("FULL_SCALE", mRow).Value = 40.0
                        dgvSensor("DIGIT", mRow).Value = 0.1
                        dgvSensor("POINT", mRow).Value = 1
                        dgvSensor("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorOXY

                        dgvSensor.Item(1, mRow).Value = g_ClsOther.GasValueAtFormat(19.5, 1)
                        dgvSensor.Item(2, mRow).Value = g_ClsOther.GasValueAtFormat(23.5, 1)
                        ' O2 has no values for columns 3 and 4, so they are masked.
                        dgvSensor.Item(3, mRow).Value = "*****"
                        dgvSensor.Item(4, mRow).Value = "*****"
                        dgvSensor.Item(5, mRow).Value = g_ClsOther.GasValueAtFormat(12, 1)
                End Select

            End If
        End If
        cmbSensor.Visible = False

    End Sub
#End Region

#Region "OXY alarm pattern changed"
    ''' <summary>
    ''' Runs for both the button being cleared and the one being set. Each call writes the defaults
    ''' for whichever pattern is checked at that moment, so the last write wins.
    ''' </summary>
    Private Sub rdoOXYCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoH_HH.CheckedChanged, rdoL_H.CheckedChanged, rdoL_LL.CheckedChanged

        ' A local mRow fixed at 1, the O2 row, hides the form-level mRow used by cmbSensor_Leave.
        Dim mRow As Integer = 1
        ' Skipped until form load has finished, so loading saved levels does not overwrite them.
        ' It is also skipped when the O2 slot is empty.
        If Not m_DoneFormLoad Then Exit Sub
        If dgvSensor("SensorFullName", mRow).Value = "---(---)" Then Exit Sub

        m_DoNotExec = True
        ' The default levels keep CheckWarnAlarm satisfied for each pattern: L-H 19.5/23.5, L-LL
        ' 19.5/18 (warning above alarm), and H-HH 5/10.
        If rdoL_H.Checked Then
            dgvSensor("Warning", mRow).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor("POINT", mRow).Value)
            dgvSensor("Alarm", mRow).Value = g_ClsOther.GasValueAtFormat(23.5, dgvSensor("POINT", mRow).Value)
        ElseIf rdoL_LL.Checked Then
            dgvSensor("Warning", mRow).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor("POINT", mRow).Value)
            dgvSensor("Alarm", mRow).Value = g_ClsOther.GasValueAtFormat(18, dgvSensor("POINT", mRow).Value)
        ElseIf rdoH_HH.Checked Then
            dgvSensor("Warning", mRow).Value = g_ClsOther.GasValueAtFormat(5, dgvSensor("POINT", mRow).Value)
            dgvSensor("Alarm", mRow).Value = g_ClsOther.GasValueAtFormat(10, dgvSensor("POINT", mRow).Value)
        End If
        m_DoNotExec = False
    End Sub
#End Region

    ''' <summary>
    ''' Any change to either start-time picker marks the settings as modified.
    ''' </summary>
    Private Sub dtp_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpPoisonStart.ValueChanged, dtpO2Start.ValueChanged
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' A change of selection in any of these three combos marks the settings as modified.
    ''' </summary>
    Private Sub cmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBumpFailAction.SelectedIndexChanged, _
                                                                                                             cmbDestination.SelectedIndexChanged, _
                                                                                                             cmbVibration.SelectedIndexChanged
        m_IsModify = True
    End Sub
End Class
