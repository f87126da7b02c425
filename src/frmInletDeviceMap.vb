' Builds and edits a grid that maps gas inlets (cylinders) to the devices waiting in cradles for a
' bump test or calibration, and puts devices into standby once the user confirms. On load the form
' takes its mode from the first device found in a bump or calibration standby. initMap then
' rebuilds the grid: rows 0–6 show each cylinder's active flag and gases from the database, and
' rows 7 onward show each eligible device, with each sensor placed in the inlet column that fits
' it best. CurrentCellDirtyStateChanged commits checkbox edits at once, CellBeginEdit guards them,
' and CellValueChanged applies them and calls initMap again. OK needs at least one assignment and
' sends deselected devices to plain standby.
Option Strict Off
Imports DockingPC2.BaseCradle
Imports DockingPC2.General

Public Class frmInletDeviceMap

    ''' <summary>
    ''' Mode chosen at load from the device statuses. It decides which standby status counts as
    ''' selected in initMap and CellBeginEdit, and which Control value a checked device row gets. It
    ''' keeps its initial value if no device is in a bump or calibration standby.
    ''' </summary>
    Dim m_type As Int16

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Needs at least one filled assignment cell (inlet columns 2 onward, device rows 7 onward) and
    ''' OK on the mode's confirmation message. It then sets every device still in SelectStandby,
    ''' that is unchecked in column 0, to plain Standby and closes with OK.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim tmp As BaseCradle
        Dim Device As BaseDevice
        Dim selected = False
        Dim msg As String

        ' Any non-empty cell in the assignment area means at least one sensor was matched to an
        ' inlet.
        For i = 2 To dgvMap.ColumnCount - 1
            For j = 7 To dgvMap.RowCount - 1
                If dgvMap(i, j).Value <> "" Then
                    selected = True
                    Exit For
                End If
            Next
        Next

        If selected = False Then
            msg = g_ClsAppMessage.GetMessage("Message671")
            MsgBox(msg, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If m_type = TypeColection.BUMPTEST_MODE Then
            msg = g_ClsAppMessage.GetMessage("Message033")
        Else
            msg = g_ClsAppMessage.GetMessage("Message032")
        End If

        If Windows.Forms.MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel) <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If


        ' Deselected devices leave the selection state, while checked devices keep their bump or
        ' calibration standby.
        For Each tmp In g_Cradles
            Device = tmp.Device
            If Device IsNot Nothing Then
                If Device.Status = BaseDevice.EnumControl.SelectStandby Then
                    Device.Control = BaseDevice.EnumControl.Standby
                End If
            End If
        Next

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmInletDeviceMap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Font = g_Setting.Font
        Dim Device As BaseDevice
        Dim tmp As BaseCradle
        ' The first device found in a bump or calibration standby fixes the mode for the whole
        ' form, and the loop does not look at later devices.
        For Each tmp In g_Cradles

            Device = tmp.Device
            If Device IsNot Nothing Then
                If Device.Status = BaseDevice.EnumControl.BumpStandby Then
                    m_type = TypeColection.BUMPTEST_MODE
                    Exit For

                ElseIf Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                    m_type = TypeColection.CALIBRATION_MODE
                    Exit For

                End If
            End If
        Next

        ' When the first cradle is this model, ActualGasRead runs before initMap, which later
        ' reads ActualGas from the same cradle to colour sensor 4 and 5 assignments.
        If g_Cradles(0).Model = "BRAVANIA-6000" Then
            CType(g_Cradles(0), CradleGX6000).ActualGasRead()
        End If

        initMap()

    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid. MapSetup cuts it back to 7 rows and 2 columns, the cylinder query
    ''' adds one column per cylinder, and one row is added per eligible device. Each sensor goes
    ''' into the matching inlet column whose concentration is closest to the device's
    ''' auto-calibration value. Any exception is logged and shown as a generic message, and the grid
    ''' is left partly built.
    ''' </summary>
    Private Sub initMap()
        Dim oledbrd As System.Data.Common.DbDataReader = Nothing
        Dim curr_no As Integer
        Dim i As Integer
        Dim sql As String
        Dim oledbcon As OleDbCon = Nothing
        Dim msg As String
        Dim idx As Integer = 0
        Dim j, k As Integer
        Dim cradleNo As Integer
        Dim c As DataGridViewCheckBoxCell
        Dim cellValue As DataGridViewTextBoxCell
        Dim tmp As BaseCradle
        Dim gas_det As Single
        Dim act_gas_det As Single
        Dim full_scale As Single
        Dim setpoint As Single
        Dim sensorValue As Single
        Dim text As String

        Try
            MapSetup()

            Try
                oledbcon = New OleDbCon(g_SysDataLocation, "PASSWORD_PLACEHOLDER", 1000, 10)

                ' Rows come ordered by cylinder and then gas number, so all gases of one cylinder
                ' arrive together. The loop opens a new column whenever the cylinder number
                ' changes.
                sql = "SELECT "
                sql &= " t.CYLINDERNO as INLET, t.CYLINDERNO,"
                sql &= " t.LOTNO, t.EXPIRATION,"
                sql &= " r.SYMBOL, r.CONCENTRATION, r.UNIT, t.ACTIVE"
                sql &= " FROM T_CYLINDER t, R_GAS r "
                sql &= " WHERE t.CYLINDERNO = r.CYLINDERNO"
                sql &= " ORDER BY t.CYLINDERNO, r.NO"

                oledbrd = oledbcon.SelectSql(sql)
                k = 0
                curr_no = 0

                Do While oledbrd.Read()
                    ' H2 gases are left out of the inlet columns unless the first cradle has H2
                    ' display enabled.
                    If Not g_Cradles(0).H2Disp AndAlso _
                       oledbrd.GetValue(4) = "H2" Then
                        'Do nothing
                    Else
                        ' curr_no holds the cylinder number plus one, so its start value of 0
                        ' never matches a real cylinder and cylinder 0 still opens a column.
                        ' Before a new column is added, the unused gas rows (idx to 6) of the
                        ' previous last column are locked. For the first cylinder that column is
                        ' Serial No, which is already read-only.
                        If curr_no <> oledbrd.GetValue(0) + 1 Then
                            For i = idx To 6
                                dgvMap(dgvMap.ColumnCount - 1, i).ReadOnly = True
                            Next
                            curr_no = oledbrd.GetValue(0) + 1
                            k += 1
                            dgvMap.ColumnCount = 2 + k
                            ' Gas rows of a column start at row 1, because row 0 holds the active
                            ' checkbox.
                            idx = 1
                        End If

                        'row 0
                        c = New DataGridViewCheckBoxCell
                        c.TrueValue = True
                        ' The row 0 checkbox mirrors the cylinder's ACTIVE column. It is rebuilt
                        ' for every gas row of the same cylinder, with the same value each time.
                        If oledbrd.GetValue(7) = 0 Then c.Value = False Else c.Value = True

                        c.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                        dgvMap(dgvMap.ColumnCount - 1, 0) = c
                        c.ReadOnly = False
                        ' Cylinders numbered above the first cradle's SolenoidCount get a locked
                        ' checkbox.
                        If (curr_no - 1) > g_Cradles(0).SolenoidCount Then
                            c.ReadOnly = True
                        End If

                        ' The column name carries the cylinder number after "GAS", e.g. "GAS3".
                        ' CellValueChanged takes the number back out with Mid(name, 4).
                        dgvMap.Columns(dgvMap.ColumnCount - 1).Name = "GAS" & CStr(curr_no - 1)
                        cellValue = New DataGridViewTextBoxCell
                        ' The text is the symbol followed by the concentration and unit in
                        ' brackets. For example, symbol CO, concentration 100 and unit ppm give
                        ' "CO(100ppm)". The device loop matches sensors against this text.
                        cellValue.Value = oledbrd.GetValue(4) & "(" & _
                                     oledbrd.GetValue(5) & _
                                     oledbrd.GetValue(6) & ")"
                        dgvMap(dgvMap.ColumnCount - 1, idx) = cellValue
                        cellValue.ReadOnly = True
                        idx += 1

                    End If
                Loop

                oledbrd.Close()

                ' Locks the unused gas rows of the final column, since the loop above only does
                ' this when another column follows.
                For i = idx To 6
                    dgvMap(dgvMap.ColumnCount - 1, i).ReadOnly = True
                Next

            Finally
                If oledbcon IsNot Nothing Then oledbcon.Disconnect()
            End Try

            idx = 0
            ' cradleNo counts every cradle, with or without a device, so cradleNo - 1 stays the
            ' cradle's position for the ActualGas lookup.
            cradleNo = 0
            For Each tmp In g_Cradles
                cradleNo += 1
                If tmp.Device IsNot Nothing Then

                    ' A device gets a row when it is in the standby of the current mode (shown
                    ' checked) or in SelectStandby (shown unchecked, so it can be ticked again).
                    If (m_type = TypeColection.BUMPTEST_MODE AndAlso tmp.Device.Status = BaseDevice.EnumControl.BumpStandby) OrElse _
                        (m_type = TypeColection.CALIBRATION_MODE AndAlso tmp.Device.Status = BaseDevice.EnumControl.CalibrationStandby) Or _
                        tmp.Device.Status = BaseDevice.EnumControl.SelectStandby Then

                        idx += 1
                        ' Each device row is appended after the seven inlet rows, so device n sits
                        ' at row 6 + n.
                        dgvMap.RowCount = 7 + idx

                        'column 0
                        c = New DataGridViewCheckBoxCell
                        c.TrueValue = True
                        If tmp.Device.Status = BaseDevice.EnumControl.SelectStandby Then
                            c.Value = False
                        Else
                            c.Value = True
                        End If
                        c.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                        dgvMap(0, dgvMap.RowCount - 1) = c
                        c.ReadOnly = False

                        'column 1
                        cellValue = New DataGridViewTextBoxCell
                        cellValue.Value = tmp.Device.SerialNumber.Read
                        dgvMap(1, dgvMap.RowCount - 1) = cellValue
                        cellValue.ReadOnly = True

                        Dim h2 As Integer = 0

                        ' An BRAVANIA-5 in calibration mode with H2 display enabled checks one more
                        ' sensor index than SensorCount.
                        If tmp.Model = "BRAVANIA-5" And m_type = TypeColection.CALIBRATION_MODE Then
                            h2 = IIf(g_Cradles(0).H2Disp, 1, 0)
                        End If

                        Dim symbolname As String = ""
                        Dim unitname As String = ""

                        ' For each sensor, the loop works out the unit, the full scale and the
                        ' lowest usable concentration (the first alarm setpoint), all in the same
                        ' range as the auto-calibration value.
                        For j = 0 To tmp.Device.SensorCount - 1 + h2

                            symbolname = tmp.Device.AllGasData.Read.GasName(j)
                            gas_det = tmp.Device.Factor(j)
                            act_gas_det = tmp.Device.AutoCALDensity.Read.SensorValue(j)

                            ' When the auto-calibration value is in the low range, the low-range
                            ' unit and full scale apply and a normal-range alarm is multiplied by
                            ' Factor. In the opposite case a low-range alarm is divided by Factor.
                            ' For example, an alarm of 2 with a factor of 10 becomes 20 in the
                            ' first case and 0.2 in the second.
                            If tmp.Device.AutoCALDensity.Read.SensorIsLo(j) Then
                                unitname = tmp.Device.AllGasData.Read.Unit_l(j)
                                full_scale = tmp.Device.AllGasData.Read.FullScale_l(j)
                                setpoint = tmp.Device.FirstAlarm.Read.SensorValue(j)
                                If Not tmp.Device.FirstAlarm.Read.SensorIsLo(j) Then
                                    setpoint = setpoint * gas_det
                                End If
                            Else
                                unitname = tmp.Device.AllGasData.Read.Unit(j)
                                full_scale = tmp.Device.AllGasData.Read.FullScale(j)
                                setpoint = tmp.Device.FirstAlarm.Read.SensorValue(j)
                                If tmp.Device.FirstAlarm.Read.SensorIsLo(j) Then
                                    setpoint = setpoint / gas_det
                                End If
                            End If

                            ' For sensor indexes 1, 4 and 5 the setpoint is 0, so any
                            ' concentration from 0 up to full scale qualifies.
                            If (j = 1 Or j = 4 Or j = 5) Then
                                setpoint = 0
                            End If

                            ' 999999 means no inlet has been found yet. After that, min holds the
                            ' smallest distance seen and col holds its column.
                            Dim min As Single = 999999
                            Dim col As Integer = 0

                            If symbolname <> "---" Then

                                ' Only active inlets (row 0 checked) are searched. A gas must
                                ' match symbol and unit exactly and lie between setpoint and full
                                ' scale. Among those, the one closest to act_gas_det wins, and on
                                ' a tie the first one is kept. For example, with a target of 50,
                                ' inlets holding 45 and 60 give distances 5 and 10, so the 45
                                ' column is chosen.
                                For i = 2 To dgvMap.ColumnCount - 1
                                    If dgvMap(i, 0).Value = True Then
                                        For k = 1 To 6
                                            text = ""
                                            sensorValue = 0
                                            g_ClsOther.PickupNumeric(dgvMap(i, k).Value, text, sensorValue)

                                            ' The prefix test rules out other symbols quickly. The
                                            ' full comparison then needs the whole text to equal
                                            ' symbol(unit).
                                            If InStr(text, symbolname) = 1 Then
                                                If text = symbolname & "(" & unitname & ")" Then

                                                    If sensorValue <= full_scale And sensorValue >= setpoint Then

                                                        If min <> 999999 Then
                                                            If min > Math.Abs(sensorValue - act_gas_det) Then
                                                                col = i
                                                                min = Math.Abs(sensorValue - act_gas_det)
                                                            End If
                                                        Else
                                                            col = i
                                                            min = Math.Abs(sensorValue - act_gas_det)
                                                        End If


                                                    End If

                                                End If
                                            End If

                                        Next
                                    End If
                                Next


                                ' If no inlet qualifies, the sensor is left out of the row.
                                If min <> 999999 Then
                                    Dim sLotOrSN As String = ""

                                    ' For a GX-6000 device, the sensor name gets " !" appended
                                    ' when the device's indexed value for that sensor equals 1.
                                    If tmp.Device.Model = "GX-6000" AndAlso _
                                       CType(tmp.Device, GX6000)(j) = 1 Then
                                        sLotOrSN = " !"
                                    End If

                                    cellValue = New DataGridViewTextBoxCell
                                    ' Several sensors can land on the same inlet, so their names
                                    ' are joined with "/", e.g. "CO" and then "H2S" give "CO/H2S".
                                    If dgvMap(col, dgvMap.RowCount - 1).Value <> "" Then
                                        cellValue.Value = dgvMap(col, dgvMap.RowCount - 1).Value & "/" & _
                                                          symbolname & _
                                                          sLotOrSN
                                    Else
                                        cellValue.Value = symbolname & _
                                                          sLotOrSN
                                    End If
                                    dgvMap(col, dgvMap.RowCount - 1) = cellValue
                                    cellValue.ReadOnly = True

                                    ' For sensors 4 and 5 with a BRAVANIA-6000 first cradle,
                                    ' character j - 3 (1 or 2) of this cradle's ActualGas string
                                    ' decides the magenta highlight.
                                    If (j = 4 OrElse j = 5) AndAlso _
                                       g_Cradles(0).Model = "BRAVANIA-6000" Then
                                        If Mid(CType(g_Cradles(0), CradleGX6000).ActualGas(cradleNo - 1), j - 3, 1) = "1" Then
                                            cellValue.Style.ForeColor = Color.Magenta
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    End If
                End If

            Next


            ' Assignment cells are output only, so only the row 0 and column 0 checkboxes stay
            ' editable.
            For j = 2 To dgvMap.ColumnCount - 1
                dgvMap.Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable
                For i = 7 To dgvMap.RowCount - 1
                    dgvMap(j, i).ReadOnly = True
                Next
            Next

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            msg = g_ClsAppMessage.GetMessage("Message000")
            Windows.Forms.MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If oledbcon IsNot Nothing Then
                oledbcon.Disconnect()
                oledbcon = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Setting RowCount to 7 and ColumnCount to 2 drops rows and columns left from an earlier
    ''' build, and every cell that remains starts locked. initMap unlocks only the checkboxes it
    ''' creates. Grid-level ReadOnly stays False so that the per-cell settings decide what can be
    ''' edited.
    ''' </summary>
    Private Sub MapSetup()
        Try

            With dgvMap

                .AllowUserToResizeRows = False
                .AllowUserToResizeColumns = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ColumnHeadersVisible = True
                .RowHeadersVisible = False
                .ReadOnly = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowCount = 7
                .ColumnCount = 2
                .Columns(0).Name = "Select"
                .Columns(1).Name = "Serial No"
                Dim i, j As Integer

                For j = 0 To .ColumnCount - 1
                    .Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable
                    For i = 0 To .RowCount - 1
                        Me.dgvMap(j, i).ReadOnly = True
                    Next
                Next
            End With

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels an edit that would leave no inlet or no device selected.
    ''' </summary>
    Private Sub dgvMap_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvMap.CellBeginEdit
        Dim displayNo As Integer = 0

        ' Row 0: unchecking is refused when this is the only active inlet. The count includes this
        ' cell, because its value is still the old one.
        If e.RowIndex = 0 Then
            Dim temp As Boolean = dgvMap(e.ColumnIndex, e.RowIndex).Value
            displayNo = 0
            For i = 2 To dgvMap.Columns.Count - 1
                If dgvMap(i, e.RowIndex).Value = True Then
                    displayNo += 1
                End If
            Next

            If temp = True AndAlso displayNo = 1 Then
                e.Cancel = True
            End If

        ElseIf e.ColumnIndex = 0 Then

            ' Column 0: counts the devices currently in the mode's standby. If there is only one
            ' and this row is checked, unchecking it is refused.
            For Each tmp In g_Cradles

                If Not tmp.Device Is Nothing Then

                    If (m_type = TypeColection.BUMPTEST_MODE AndAlso tmp.Device.Status = BaseDevice.EnumControl.BumpStandby) OrElse _
                        (m_type = TypeColection.CALIBRATION_MODE AndAlso tmp.Device.Status = BaseDevice.EnumControl.CalibrationStandby) Then

                        displayNo += 1

                    End If

                End If

            Next

            If displayNo = 1 Then

                If dgvMap(e.ColumnIndex, e.RowIndex).Value = True Then
                    e.Cancel = True
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies a committed checkbox change, then rebuilds the grid with initMap.
    ''' </summary>
    Private Sub dgvMap_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvMap.CellValueChanged

        If e.ColumnIndex = 0 Then

            ' The device is looked up by the serial number shown in column 1 of the same row.
            Dim Device As BaseDevice = g_Cradles.DeviceBySerialNo(dgvMap(e.ColumnIndex + 1, e.RowIndex).Value)

            ' A checked row sets the device to the current mode's standby. An unchecked row sets
            ' SelectStandby, the state that initMap shows unchecked and that OK turns into
            ' Standby.
            If dgvMap(e.ColumnIndex, e.RowIndex).Value Then

                If m_type = TypeColection.BUMPTEST_MODE Then
                    Device.Control = BaseDevice.EnumControl.BumpStandby
                Else
                    Device.Control = BaseDevice.EnumControl.CalibrationStandby
                End If

            Else
                Device.Control = BaseDevice.EnumControl.SelectStandby
            End If

            initMap()

        ElseIf e.RowIndex = 0 Then

            Dim temp As Boolean = dgvMap(e.ColumnIndex, e.RowIndex).Value

            Dim oledbcon As OleDbCon = Nothing
            Dim sql, msg As String

            ' Row 0: stores the new active flag in T_CYLINDER for the cylinder number taken from
            ' the column name, then switches that inlet on the first cradle.
            oledbcon = New OleDbCon(g_SysDataLocation, "PASSWORD_PLACEHOLDER", 1000, 10)

            sql = "UPDATE T_CYLINDER"
            sql &= " SET"
            sql &= " ACTIVE = " & oledbcon.Val2SqlStr(dgvMap(e.ColumnIndex, e.RowIndex).Value)
            sql &= " WHERE CYLINDERNO = " & Mid(dgvMap.Columns(e.ColumnIndex).Name, 4)

            oledbcon.ExecuteSql(sql)

            If Not oledbcon Is Nothing Then
                oledbcon.Disconnect()
            End If

            Dim ret As Integer = g_Cradles(0).InletOnOffWrite(dgvMap(e.ColumnIndex, e.RowIndex).Value, Mid(dgvMap.Columns(e.ColumnIndex).Name, 4))

            ' A non-zero result from InletOnOffWrite is reported with the first cradle's slave
            ' number. The database update made above is kept.
            If ret <> 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                Windows.Forms.MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            ' The main form re-checks cylinder expiration and sends it. initMap then rebuilds the
            ' grid so device assignments follow the new set of active inlets.
            g_MainForm.checkExpiration()
            g_MainForm.SendCylinderExpiration()

            initMap()

        End If

    End Sub

    ''' <summary>
    ''' Checkboxes in column 0 and row 0 are committed as soon as they are clicked, so
    ''' CellValueChanged fires at once rather than when the cell loses focus.
    ''' </summary>
    Private Sub dgvMap_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvMap.CurrentCellDirtyStateChanged
        If dgvMap.CurrentCellAddress.X = 0 OrElse dgvMap.CurrentCellAddress.Y = 0 Then
            If dgvMap.IsCurrentCellDirty Then
                dgvMap.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any mouse movement over the form sets the shared g_ConfirmExist flag.
    ''' </summary>
    Private Sub frmInletDeviceMap_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        g_ConfirmExist = True
    End Sub

End Class
