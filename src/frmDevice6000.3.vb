' Fills the GX-6000 device form from one joined IDS/PARAM row chosen by m_ID. It then replaces
' memo and operator with values from the most recently loaded IDS record that has the same serial
' number. ReloadDevice is the entry point: it sets m_ID and then calls RefreshDevice, which opens
' a connection, runs two queries in turn on it and disconnects in a Finally block. A separate
' routine turns CRLF-terminated, tab-separated text into the station and user grids and their
' matching combo boxes. m_OptionPage keeps the fifth option tab while it is hidden, so a later
' refresh can put it back.
Imports System.Data.OleDb

Partial Public Class frmDevice6000
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the page taken from index 4 of tabOption while it is removed from the control; Nothing
    ''' means the page is currently shown. Keeping the object lets reinsertion restore the same page
    ''' with its controls and their state.
    ''' </summary>
    Private m_OptionPage As TabPage = Nothing

    ''' <summary>
    ''' Copies each column of the device row into controls, tab by tab, then closes the reader
    ''' before running the second query on the same connection. The result of Read is not checked,
    ''' so m_ID must match a row in both IDS and PARAM.
    ''' </summary>
    Private Sub RefreshDevice()

        Dim dr As System.Data.Common.DbDataReader

        Dim db As General.OleDbCon = Nothing

        Try
            ' db is assigned inside Try so that the Finally block can disconnect it even when a
            ' later read or control assignment throws.
            db = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            Dim SqlCommand As String
            SqlCommand = "SELECT * "
            SqlCommand &= " FROM IDS,"
            SqlCommand &= "  PARAM"
            SqlCommand &= "  WHERE "
            ' The ID condition selects the identity row, and the join condition pairs it with the
            ' parameter row that has the same ID.
            SqlCommand &= "      IDS.ID = " & m_ID

            SqlCommand &= "  AND IDS.ID = PARAM.ID"

            dr = db.SelectSql(SqlCommand)

            dr.Read()

            '' Header Tab
            txtHeaderModel.Text = "GX-6000"
            ' Columns assigned straight to Text go through a late-bound conversion, which throws
            ' on DBNull, so these columns must hold values; the ones that may be empty go through
            ' DBNull2NullStr instead.
            txtHeaderSerialNo.Text = dr.GetValue(dr.GetOrdinal("SERIALNO"))
            txtHeaderStationID.Text = dr.GetValue(dr.GetOrdinal("STATION"))
            txtHeaderUserID.Text = dr.GetValue(dr.GetOrdinal("USER"))
            ' Format with "G" shows the date and the long time in the current culture's general
            ' pattern.
            txtHeaderDateTime.Text = Format(dr.GetValue(dr.GetOrdinal("DATE_TIME")), "G")
            txtHeaderLoadDate.Text = Format(dr.GetValue(dr.GetOrdinal("LOAD_DATE")), "G")

            txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("CRADLE_SERIALNO")))

            '' Identity Tab
            txtSerialNo.Text = dr.GetValue(dr.GetOrdinal("SERIALNO"))
            cmbStationID.Text = dr.GetValue(dr.GetOrdinal("STATION"))
            cmbUserID.Text = dr.GetValue(dr.GetOrdinal("USER"))
            ' Maximum is raised before Value is set because a NumericUpDown throws when Value
            ' exceeds Maximum; for example, a CAL_LIMIT of 200 would fail against the default
            ' maximum of 100.
            nudCalInterval.Maximum = 365
            nudCalInterval.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(dr.GetOrdinal("CAL_LIMIT")))
            nudSamInterval.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(dr.GetOrdinal("TREND_CYCLE")))
            txtRomNo.Text = dr.GetValue(dr.GetOrdinal("ROMNO"))

            ' DBNull or -1 means the unit has no such setting, so the label and the combo are
            ' hidden. Any other value is used directly as the combo index, so 2 selects the third
            ' item. AndAlso keeps the -1 comparison from ever seeing DBNull.
            If dr.GetValue(dr.GetOrdinal("BUMP_REMINDER_GAS")) IsNot DBNull.Value _
            AndAlso Not dr.GetValue(dr.GetOrdinal("BUMP_REMINDER_GAS")) = -1 Then
                lblBmpChk.Visible = True
                cmbBmpChk.Visible = True
                cmbBmpChk.SelectedIndex = dr.GetValue(dr.GetOrdinal("BUMP_REMINDER_GAS"))
            Else
                lblBmpChk.Visible = False
                cmbBmpChk.Visible = False
            End If
            If dr.GetValue(dr.GetOrdinal("CAL_REMINDER_GAS")) IsNot DBNull.Value _
            AndAlso Not dr.GetValue(dr.GetOrdinal("CAL_REMINDER_GAS")) = -1 Then
                lblCalChk.Visible = True
                cmbCalChk.Visible = True
                cmbCalChk.SelectedIndex = dr.GetValue(dr.GetOrdinal("CAL_REMINDER_GAS"))
            Else
                lblCalChk.Visible = False
                cmbCalChk.Visible = False
            End If

            '' Unit Sum Tab
            txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("SUM")))
            txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("NOTE")))
            txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("OPERATOR")))
            txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("CRADLE_ROMNO")))
            txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("CRADLE_SUM")))

            ' These flags convert implicitly, so zero unchecks the box and any nonzero number
            ' checks it.
            chkAlarmLatching.Checked = dr.GetValue(dr.GetOrdinal("ALARM_PATTERN"))
            chkAlarmSilence.Checked = dr.GetValue(dr.GetOrdinal("ALARM_SILENCE"))
            chkIDDisp.Checked = dr.GetValue(dr.GetOrdinal("ID_DISP"))
            chkLunchBreak.Checked = dr.GetValue(dr.GetOrdinal("LUNCH_BREAK"))
            ' The values 0, 1 and 2 map to three radio buttons, and any other value falls back to
            ' Enable, so a numeric value always leaves one button checked.
            Select Case dr.GetValue(dr.GetOrdinal("CAL_PAST_DUE_ACT"))
                Case 0
                    rdoCalLimitTypeEnable.Checked = True

                Case 1
                    rdoCalLimitTypeDisable.Checked = True

                Case 2
                    rdoCalLimitTypeNone.Checked = True

                Case Else
                    rdoCalLimitTypeEnable.Checked = True
            End Select
            Dim pOxyAlmType As Object
            pOxyAlmType = dr.GetValue(dr.GetOrdinal("OXY_ALARM_TYPE"))
            ' Unlike the past-due mapping, values outside 0 to 2 set no button, so the selection
            ' left from an earlier load stays as it was.
            If pOxyAlmType = 0 Then
                rdoL_H.Checked = True
            ElseIf pOxyAlmType = 1 Then
                rdoL_LL.Checked = True
            ElseIf pOxyAlmType = 2 Then
                rdoH_HH.Checked = True
            End If

            chkCalLimitDisp.Checked = dr.GetValue(dr.GetOrdinal("CAL_REMINDER"))
            chkLogaClear.Checked = dr.GetValue(dr.GetOrdinal("DATA_LOG_CLEAR"))
            chkLogOverwirte.Checked = dr.GetValue(dr.GetOrdinal("OVERWRITE"))
            chkDispSpace.Checked = dr.GetValue(dr.GetOrdinal("LOG_REMAIN_DISP"))
            chkAutoZero.Checked = dr.GetValue(dr.GetOrdinal("AUTO_ZERO"))
            chkDemanZero.Checked = dr.GetValue(dr.GetOrdinal("DEMAND_ZERO"))
            ' Uses the same convention as the reminder gas: DBNull or -1 hides the pump checkbox,
            ' and any other value sets it.
            If dr.GetValue(dr.GetOrdinal("PUMP_ONOFF_DISP")) IsNot DBNull.Value _
            AndAlso Not dr.GetValue(dr.GetOrdinal("PUMP_ONOFF_DISP")) = -1 Then
                chkPumpDisp.Visible = True
                chkPumpDisp.Checked = dr.GetValue(dr.GetOrdinal("PUMP_ONOFF_DISP"))
            Else
                chkPumpDisp.Visible = False
            End If

            '' Unit Display Tab
            cmbLangauge.SelectedIndex = dr.GetValue(dr.GetOrdinal("LANGUAGE"))
            nudBacklight.Value = dr.GetValue(dr.GetOrdinal("BACKLIGHT_TIME"))
            nudContrast.Value = dr.GetValue(dr.GetOrdinal("CONTRAST"))
            chkInverse.Checked = IIf(dr.GetValue(dr.GetOrdinal("INVERSE")) <> 0, True, False)
            chkBeep.Checked = IIf(dr.GetValue(dr.GetOrdinal("CONFIRMATION_BEEP")) <> 0, True, False)
            ' One column is both the on/off flag and the count: 0 unchecks the box and leaves
            ' nudConfirmation untouched, while 3 checks the box and sets the count to 3.
            If chkBeep.Checked Then
                nudConfirmation.Value = dr.GetValue(dr.GetOrdinal("CONFIRMATION_BEEP"))
            End If

            ' The list is rebuilt before SelectedIndex is set, so LBMODE 0 to 3 picks these
            ' entries in this order, for example 2 gives "BAR HOLE ONLY". Clearing first prevents
            ' duplicate entries when the form is reloaded.
            cmbLBmode.Items.Clear()
            cmbLBmode.Items.Add("OFF")
            cmbLBmode.Items.Add("LEAK CHECK ONLY")
            cmbLBmode.Items.Add("BAR HOLE ONLY")
            cmbLBmode.Items.Add("BH & LC")
            cmbLBmode.SelectedIndex = dr.GetValue(dr.GetOrdinal("LBMODE"))

            nudBhTime.Value = dr.GetValue(dr.GetOrdinal("BARHOLE_TIME"))
            chkLeakBuzzer.Checked = IIf(dr.GetValue(dr.GetOrdinal("LEAK_SILENSE")) <> 0, True, False)
            chkLeakCO.Checked = IIf(dr.GetValue(dr.GetOrdinal("LEAK_CO_DISP")) <> 0, True, False)
            chkPeakBar.Checked = IIf(dr.GetValue(dr.GetOrdinal("PEAK_BAR_DISP")) <> 0, True, False)
            chkEnablePasswd.Checked = dr.GetValue(dr.GetOrdinal("USE_USER_PASSWORD"))
            ' An empty password column shows "0000" rather than a blank box.
            If dr.GetValue(dr.GetOrdinal("USER_PASSWORD")) Is DBNull.Value Then
                txtUserPasswd.Text = "0000"
            Else
                txtUserPasswd.Text = dr.GetValue(dr.GetOrdinal("USER_PASSWORD"))
            End If
            chkPasswdProtection.Checked = dr.GetValue(dr.GetOrdinal("PASSWORD_PROTECT"))
            chkEnableMaintePasswd.Checked = dr.GetValue(dr.GetOrdinal("USE_MAINTE_PASSWORD"))
            If dr.GetValue(dr.GetOrdinal("MAINTE_PASSWORD")) Is DBNull.Value Then
                txtMaintePasswd.Text = "0000"
            Else
                txtMaintePasswd.Text = dr.GetValue(dr.GetOrdinal("MAINTE_PASSWORD"))
            End If
            '' Unit Bump Tab
            chkBumpFunction.Checked = IIf(dr.GetValue(dr.GetOrdinal("BUMP_FUNC")) <> 0, True, False)
            nudBumpInterval.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(dr.GetOrdinal("BUMP_LIMIT")))
            chkBumpRemainder.Checked = IIf(dr.GetValue(dr.GetOrdinal("BUMP_REMINDER")) <> 0, True, False)
            ' Uses the same 0, 1, 2 mapping and Enable fallback as the calibration past-due
            ' action.
            Select Case dr.GetValue(dr.GetOrdinal("BUMP_PAST_DUE_ACT"))
                Case 0
                    rdoBumpLimitTypeEnable.Checked = True

                Case 1
                    rdoBumpLimitTypeDisable.Checked = True

                Case 2
                    rdoBumpLimitTypeNone.Checked = True

                Case Else
                    rdoBumpLimitTypeEnable.Checked = True
            End Select
            nudBumpTime.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(dr.GetOrdinal("BUMP_TIME")))
            nudBumpThreshold.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(dr.GetOrdinal("BUMP_TOLERANCE")))
            nudCalAfterBump.Value = g_ClsStringHandler.DBNull2Zero(dr.GetValue(dr.GetOrdinal("BUMP_CAL_TIME")))
            chkCalAfterBump.Checked = IIf(dr.GetValue(dr.GetOrdinal("BUMP_FAIL_CAL")) <> 0, True, False)

            '' Unit System Tab
            chkAlarm.Checked = IIf(dr.GetValue(dr.GetOrdinal("ALARM_ONOFF")) <> 0, True, False)
            cmbDestination.SelectedIndex = dr.GetValue(dr.GetOrdinal("DESTINATION"))
            chkPanic.Checked = IIf(dr.GetValue(dr.GetOrdinal("PANIC")) <> 0, True, False)
            chkMandown.Checked = IIf(dr.GetValue(dr.GetOrdinal("MANDOWN")) <> 0, True, False)
            '' Block for Mandown() Event processing
            m_DoNotExec = True
            nudMandown1.Value = dr.GetValue(dr.GetOrdinal("MANDOWN1"))
            nudMandown2.Value = dr.GetValue(dr.GetOrdinal("MANDOWN2"))
            nudMandown3.Value = dr.GetValue(dr.GetOrdinal("MANDOWN3"))
            '' Release block
            m_DoNotExec = False
            chkInert.Checked = IIf(dr.GetValue(dr.GetOrdinal("INERT")) <> 0, True, False)

            ' Both inert thresholds are formatted with the POINT cell of row 1 in dgvSensor, so
            ' the sensor grid must already hold at least two rows before this method runs.
            txtInertWarning.Text = g_ClsOther.GasValueAtFormat(dr.GetValue(dr.GetOrdinal("INERT_1ST")), dgvSensor.Rows(1).Cells("POINT").Value)
            txtInertAlarm.Text = g_ClsOther.GasValueAtFormat(dr.GetValue(dr.GetOrdinal("INERT_2ND")), dgvSensor.Rows(1).Cells("POINT").Value)
            cmbDateForm.SelectedIndex = dr.GetValue(dr.GetOrdinal("DATE_FORMAT"))

            ' The mapping is inverted here: IR_AUTO_RANGE 0 checks the box, and any other value
            ' unchecks it.
            chkDESAuto.Checked = IIf(dr.GetValue(dr.GetOrdinal("IR_AUTO_RANGE")) = 0, True, False)
            chkKeySound.Checked = IIf(dr.GetValue(dr.GetOrdinal("KEY_SOUND")) <> 0, True, False)
            chkCSA.Checked = IIf(dr.GetValue(dr.GetOrdinal("CSA_DATA")) <> 0, True, False)

            ' v counts how many of the three optional settings apply to this unit. A setting that
            ' applies is checked only when its value is exactly 1, so a value such as 2 shows the
            ' box unchecked.
            Dim v As Integer
            v = 0
            If dr.GetValue(dr.GetOrdinal("BUMP_INITIAL_GO")) IsNot DBNull.Value _
            AndAlso Not dr.GetValue(dr.GetOrdinal("BUMP_INITIAL_GO")) = -1 Then
                v += 1
                chkBumpInitialGo.Visible = True
                chkBumpInitialGo.Checked = IIf(dr.GetValue(dr.GetOrdinal("BUMP_INITIAL_GO")) = 1, True, False)
            Else
                chkBumpInitialGo.Visible = False
            End If
            If dr.GetValue(dr.GetOrdinal("CAL_INITIAL_GO")) IsNot DBNull.Value _
            AndAlso Not dr.GetValue(dr.GetOrdinal("CAL_INITIAL_GO")) = -1 Then
                v += 1
                chkCalInitialGo.Visible = True
                chkCalInitialGo.Checked = IIf(dr.GetValue(dr.GetOrdinal("CAL_INITIAL_GO")) = 1, True, False)
            Else
                chkCalInitialGo.Visible = False
            End If
            If dr.GetValue(dr.GetOrdinal("SENSORLIFE_WARNING")) IsNot DBNull.Value _
            AndAlso Not dr.GetValue(dr.GetOrdinal("SENSORLIFE_WARNING")) = -1 Then
                v += 1
                chkSensorLifeWarning.Visible = True
                chkSensorLifeWarning.Checked = IIf(dr.GetValue(dr.GetOrdinal("SENSORLIFE_WARNING")) = 1, True, False)
            Else
                chkSensorLifeWarning.Visible = False
            End If
            ' With no optional setting, the fifth tab is removed and kept. The Nothing test stops
            ' a second refresh from removing whatever page has moved into index 4. For example, a
            ' first load with v=0 removes the page, and a reload with v=2 inserts it back at index
            ' 4.
            If v = 0 Then
                If m_OptionPage Is Nothing Then
                    m_OptionPage = tabOption.TabPages(4)
                    tabOption.TabPages.RemoveAt(4)    '' remove the tab
                End If
            ElseIf m_OptionPage IsNot Nothing Then
                tabOption.TabPages.Insert(4, m_OptionPage)
                m_OptionPage = Nothing
            End If

            '' Notice: PID infomation needs to be overtaken from LOADED VERSUS
            grpPID.Text = dr.GetValue(dr.GetOrdinal("PID_NAME")) & " Information"
            txtPIDNo.Text = dr.GetValue(dr.GetOrdinal("PIDNO"))
            txtPID_FC.Text = dr.GetValue(dr.GetOrdinal("PID_FC"))
            txtPID_F.Text = dr.GetValue(dr.GetOrdinal("PID_F"))
            txtPID_FULL.Text = dr.GetValue(dr.GetOrdinal("PID_FULL"))
            ' "***" as the PID name hides the group, and nothing in this method makes it visible
            ' again.
            If dr.GetValue(dr.GetOrdinal("PID_NAME")) = "***" Then
                grpPID.Visible = False
            End If
            ' The reader must be closed before the connection runs the next query.
            dr.Close()

            ''// Setting  Memo/Operator automatic from IDS

            Dim LastModified As String
            Dim LastModifiedOperator As String
            LastModified = ""
            LastModifiedOperator = ""

            SqlCommand = "SELECT ID, [NOTE], OPERATOR"

            SqlCommand &= " FROM IDS "

            ' Rows are sorted by LOAD_DATE newest first, and only the first row is read, so memo
            ' and operator come from the latest load. A DBNull field in that row keeps the value
            ' set by the first query.
            SqlCommand &= " WHERE SERIALNO = " & db.Val2SqlStr(txtHeaderSerialNo.Text)
            SqlCommand &= " ORDER BY LOAD_DATE DESC "

            dr = db.SelectSql(SqlCommand)

            If dr.Read() Then
                If dr.GetValue(dr.GetOrdinal("NOTE")) IsNot DBNull.Value Then
                    txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("NOTE")))
                End If
                If dr.GetValue(dr.GetOrdinal("OPERATOR")) IsNot DBNull.Value Then
                    txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(dr.GetOrdinal("OPERATOR")))
                End If
            End If

            dr.Close()
            ' Records the memo as finally displayed, after the override from the newest record.
            m_OrgMemo = txtMemo.Text
            ' MaxLength limits only what the user types, so a longer serial number already
            ' assigned above is not cut short.
            txtSerialNo.MaxLength = 20

            dr.Close()

        Finally
            ' Disconnect is called only if the OleDbCon constructor returned an object.
            If db IsNot Nothing Then

                db.Disconnect()
            End If
        End Try
        '' Modify off
        m_IsModify = False
        m_IsModifyComment = False
    End Sub

    ''' <summary>
    ''' Builds both lookup grids and combo boxes from text in which each record ends with CRLF and
    ''' its fields are separated by tabs; only the second field is used. For example,
    ''' "1&lt;TAB&gt;A&lt;CRLF&gt;2&lt;TAB&gt;B&lt;CRLF&gt;" gives the rows (1, A) and (2, B). Text
    ''' after the last CRLF is ignored, and every record needs at least one tab, or xArray(1)
    ''' throws.
    ''' </summary>
    Private Sub initStationUser(ByVal StationTsv As String, ByVal UserTsv As String)
        Dim xArray() As String
        Dim iCount As Integer
        Dim iLen As Integer
        Dim sArray(1) As String

        Dim I As Integer
        Dim sTmp As String
        Dim TAB As String
        TAB = Chr(9)


        ''//---
        ''// FOR Station ID
        '' Station ID datagridview
        dgvStation.AllowUserToResizeRows = False
        dgvStation.AllowUserToResizeColumns = False
        dgvStation.ReadOnly = True

        ' Setting ColumnCount to 2 creates two text columns, which are then named and styled in
        ' place.
        dgvStation.ColumnCount = 2

        For I = 0 To dgvStation.ColumnCount - 1
            dgvStation.Columns(I).SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        dgvStation.Columns(0).Name = "No"
        dgvStation.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvStation.Columns(0).ReadOnly = True
        dgvStation.Columns(0).DefaultCellStyle.BackColor = dgvStation.RowHeadersDefaultCellStyle.BackColor
        dgvStation.Columns(1).Name = "Station"
        dgvStation.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvStation.Columns(1).ReadOnly = False

        cmbStationID.Items.Clear()

        ''// Setting DATASET

        iCount = 0
        Do
            ' InStr is 1-based and returns the position of the CR, so Mid up to iLen-1 takes the
            ' record without its line break.
            iLen = InStr(StationTsv, vbCrLf)
            If iLen = 0 Then
                Exit Do
            End If

            sTmp = Mid(StationTsv, 1, iLen - 1)
            xArray = sTmp.Split(TAB)
            ' Row numbers come from the loop counter starting at 1, not from the first field of
            ' the record.
            sArray(0) = iCount + 1
            sArray(1) = xArray(1)
            dgvStation.Rows.Add(sArray)
            cmbStationID.Items.Add(xArray(1))
            iCount = iCount + 1

            ' Text is kept from iLen+1, which is the LF, so the next record starts with it. The LF
            ' ends up only in the first field, which is never used.
            StationTsv = Mid(StationTsv, iLen + 1)
        Loop

        ''//---
        ''// For User ID
        '' User ID datagridview
        dgvUser.AllowUserToResizeRows = False
        dgvUser.AllowUserToResizeColumns = False
        dgvUser.ReadOnly = True

        dgvUser.ColumnCount = 2
        For I = 0 To dgvUser.ColumnCount - 1
            dgvUser.Columns(I).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        dgvUser.Columns(0).Name = "No"
        dgvUser.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvUser.Columns(0).ReadOnly = True
        dgvUser.Columns(0).DefaultCellStyle.BackColor = dgvUser.RowHeadersDefaultCellStyle.BackColor
        dgvUser.Columns(1).Name = "User"
        dgvUser.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvUser.Columns(1).ReadOnly = False

        cmbUserID.Items.Clear()

        ''// Setting DATASET
        iCount = 0
        Do
            iLen = InStr(UserTsv, vbCrLf)
            If iLen = 0 Then
                Exit Do
            End If

            sTmp = Mid(UserTsv, 1, iLen - 1)
            xArray = sTmp.Split(TAB)
            sArray(0) = iCount + 1
            sArray(1) = xArray(1)
            dgvUser.Rows.Add(sArray)
            cmbUserID.Items.Add(xArray(1))
            iCount = iCount + 1

            UserTsv = Mid(UserTsv, iLen + 1)
        Loop
    End Sub
    ''' <summary>
    ''' m_ID must be set before RefreshDevice runs, because its query builds the ID condition from
    ''' m_ID.
    ''' </summary>
    Public Sub ReloadDevice(ByVal id As Integer)
        m_ID = id
        RefreshDevice()
    End Sub
End Class
