' Shows one stored CX-5 or GX-6000 device record in the frmDeviceCX5 form, lets permitted users
' edit it, and opens the log window for the same device. ReloadDevice sets m_ID and calls
' RefreshDevice. RefreshDevice reads the IDS, PARAM and PARAM_CX5 rows for that ID into the
' controls. It then takes memo and operator from the newest IDS row with the same serial number.
' ToEditMode unlocks panels and sensor cells according to g_Setting permissions. The header serial
' text filled by RefreshDevice drives both the second query and the log window lookup.
Option Strict Off
Option Explicit On
Imports DockingPC2.General
Partial Public Class frmDeviceCX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Memo text as shown once both queries in RefreshDevice have finished, captured before the
    ''' user can type anything.
    ''' </summary>
    Private m_OrgMemo As String

    ''' <summary>
    ''' Designer-created controls; RefreshDevice fills them from the database and ToEditMode changes
    ''' which of them accept input.
    ''' </summary>
    Friend WithEvents txtRomNo As System.Windows.Forms.TextBox
    Friend WithEvents nudSamInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCalInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtHeaderUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderDateTime As System.Windows.Forms.TextBox
    Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderModel As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderStationID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderLoadDate As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents txtHeaderSNO As System.Windows.Forms.TextBox
    Friend WithEvents txtOperator As System.Windows.Forms.TextBox
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents pnlParameterSetting2 As System.Windows.Forms.Panel
    Friend WithEvents pnlParameterSetting1 As System.Windows.Forms.Panel
    Friend WithEvents pnlROM As System.Windows.Forms.Panel
    Friend WithEvents txtCradleRomNo As System.Windows.Forms.TextBox
    Friend WithEvents txtSUM As System.Windows.Forms.TextBox
    Friend WithEvents txtCradleSUM As System.Windows.Forms.TextBox
    Friend WithEvents pnlOption1 As System.Windows.Forms.Panel
    Friend WithEvents rdoL_LL As System.Windows.Forms.RadioButton
    Friend WithEvents chkAutoZero As System.Windows.Forms.CheckBox
    Friend WithEvents chkCalLimitDisp As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogOverwirte As System.Windows.Forms.CheckBox
    Friend WithEvents rdoCalLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents rdoL_H As System.Windows.Forms.RadioButton
    Friend WithEvents pnlOption3 As System.Windows.Forms.Panel
    Friend WithEvents rdoBumpLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents nudCalAfterBump As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkCalAfterBump As System.Windows.Forms.CheckBox
    Friend WithEvents nudBumpThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudBumpTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkBumpRemainder As System.Windows.Forms.CheckBox
    Friend WithEvents nudBumpInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkDemanZero As System.Windows.Forms.CheckBox


    ''' <summary>
    ''' Fills every control from the database for the record in m_ID. It has no Catch, so any read
    ''' or conversion error propagates to the caller after the Finally block disconnects.
    ''' </summary>
    Private Sub RefreshDevice()

        Dim myDr As System.Data.Common.DbDataReader = Nothing
        Dim myOleDbCon As OleDbCon = Nothing
        Dim strSql As String
        Dim strWork1 As String
        Dim strWork2 As String
        Dim i As Integer
        Dim otmp As Object
        Dim tmp() As String
        Dim tmpI As Integer

        Try
            myOleDbCon = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            ' The inner join on ID across three tables means a record appears only when it has a
            ' row in IDS, PARAM and PARAM_CX5 alike.
            strSql = "SELECT * "
            strSql += " FROM IDS,"
            strSql += "  PARAM,"
            strSql += "  PARAM_CX5"
            strSql += "  WHERE "
            strSql += "      IDS.ID = " & m_ID
            strSql += "  AND IDS.ID = PARAM.ID"
            strSql += "  AND IDS.ID = PARAM_CX5.ID"
            myDr = myOleDbCon.SelectSql(strSql)

            ' The result of Read is not checked, so the query must return a row; otherwise the
            ' first GetValue call throws.
            myDr.Read()

            ' Only these two model strings are copied; for any other model the header model box
            ' keeps whatever text it already had.
            If myDr.GetValue(myDr.GetOrdinal("MODEL")) = "GX-6000" Then
                txtHeaderModel.Text = "GX-6000"
            ElseIf myDr.GetValue(myDr.GetOrdinal("MODEL")) = "CX-5" Then
                txtHeaderModel.Text = "CX-5"
            End If
            txtHeaderSerialNo.Text = myDr.GetValue(myDr.GetOrdinal("SERIALNO"))
            txtHeaderStationID.Text = myDr.GetValue(myDr.GetOrdinal("STATION"))
            txtHeaderUserID.Text = myDr.GetValue(myDr.GetOrdinal("USER"))
            txtHeaderDateTime.Text = Format(myDr.GetValue(myDr.GetOrdinal("DATE_TIME")), "G")
            txtHeaderLoadDate.Text = Format(myDr.GetValue(myDr.GetOrdinal("LOAD_DATE")), "G")
            txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("CRADLE_SERIALNO")))
            txtSerialNo.Text = myDr.GetValue(myDr.GetOrdinal("SERIALNO"))
            txtStationID.Text = myDr.GetValue(myDr.GetOrdinal("STATION"))
            txtUserID.Text = myDr.GetValue(myDr.GetOrdinal("USER"))

            ' The maximum is raised before Value is assigned, because NumericUpDown throws
            ' ArgumentOutOfRangeException for a value outside Minimum..Maximum. The other
            ' NumericUpDown assignments below rely on their designer ranges and abort the load the
            ' same way if a stored value falls outside them.
            nudCalInterval.Maximum = 365
            nudCalInterval.Value = g_ClsStringHandler.DBNull2Zero(myDr.GetValue(myDr.GetOrdinal("CAL_LIMIT")))
            nudSamInterval.Value = g_ClsStringHandler.DBNull2Zero(myDr.GetValue(myDr.GetOrdinal("TREND_CYCLE")))
            txtRomNo.Text = myDr.GetValue(myDr.GetOrdinal("ROMNO"))
            txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("SUM")))
            txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("NOTE")))
            txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("OPERATOR")))
            txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("CRADLE_ROMNO")))
            txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("CRADLE_SUM")))

            ' Codes 0, 1 and 2 select Enable, Disable and None; any other number falls back to
            ' Enable. CInt on a DBNull value throws, so this column must be filled.
            Select Case CInt(myDr.GetValue(myDr.GetOrdinal("CAL_PAST_DUE_ACT")))
                Case 0 : rdoCalLimitTypeEnable.Checked = True
                Case 1 : rdoCalLimitTypeDisable.Checked = True
                Case 2 : rdoCalLimitTypeNone.Checked = True
                Case Else : rdoCalLimitTypeEnable.Checked = True
            End Select

            ' With Option Strict Off these comparisons are late-bound on the raw column value. A
            ' value other than 0, 1 or 2 leaves all three radio buttons as they were.
            otmp = myDr.GetValue(myDr.GetOrdinal("OXY_ALARM_TYPE"))
            If otmp = 0 Then
                rdoL_H.Checked = True
            ElseIf otmp = 1 Then
                rdoL_LL.Checked = True
            ElseIf otmp = 2 Then
                rdoH_HH.Checked = True
            End If
            chkCalLimitDisp.Checked = myDr.GetValue(myDr.GetOrdinal("CAL_REMINDER"))
            chkLogOverwirte.Checked = myDr.GetValue(myDr.GetOrdinal("OVERWRITE"))
            chkAutoZero.Checked = myDr.GetValue(myDr.GetOrdinal("AUTO_ZERO"))
            chkDemanZero.Checked = myDr.GetValue(myDr.GetOrdinal("DEMAND_ZERO"))
            chkUserPasswd.Checked = myDr.GetValue(myDr.GetOrdinal("USE_USER_PASSWORD"))
            ' A null password is shown as "0000" rather than an empty box; a non-null value is
            ' shown as stored.
            If myDr.GetValue(myDr.GetOrdinal("USER_PASSWORD")) Is DBNull.Value Then
                txtUserPasswd.Text = "0000"
            Else
                txtUserPasswd.Text = myDr.GetValue(myDr.GetOrdinal("USER_PASSWORD"))
            End If
            chkMaintenancePassword.Checked = myDr.GetValue(myDr.GetOrdinal("USE_MAINTE_PASSWORD"))
            If myDr.GetValue(myDr.GetOrdinal("MAINTE_PASSWORD")) Is DBNull.Value Then
                txtMaintenancePassword.Text = "0000"
            Else
                txtMaintenancePassword.Text = myDr.GetValue(myDr.GetOrdinal("MAINTE_PASSWORD"))
            End If
            chkPasswdProtection.Checked = myDr.GetValue(myDr.GetOrdinal("PASSWORD_PROTECT"))
            ' Only the value 1 turns latching on; 0 or any other number leaves it off.
            chkAlarmLatching.Checked = IIf(myDr.GetValue(myDr.GetOrdinal("ALARM_PATTERN")) = 1, True, False)
            chkAlarmLatching2nd.Checked = IIf(myDr.GetValue(myDr.GetOrdinal("ALARM_PATTERN2ND")) = 1, True, False)

            ' The stored value is read as six characters in YYMMDD order. "20" is prefixed to the
            ' first two characters, and the parts are joined with slashes before CDate. A shorter
            ' or non-numeric value makes CDate throw.
            strWork1 = myDr.GetValue(myDr.GetOrdinal("O2_DATE"))
            dtpO2Start.Value = CDate("20" & Mid(strWork1, 1, 2) & "/" & Mid(strWork1, 3, 2) & "/" & Mid(strWork1, 5, 2))

            strWork2 = myDr.GetValue(myDr.GetOrdinal("POISON_DATE"))
            dtpPoisonStart.Value = CDate("20" & Mid(strWork2, 1, 2) & "/" & Mid(strWork2, 3, 2) & "/" & Mid(strWork2, 5, 2))

            ' Only the value 1 selects rdoA1H; every other value selects rdoTWA.
            If myDr.GetValue(myDr.GetOrdinal("TWA_A1H")) = 1 Then
                rdoA1H.Checked = True
            Else
                rdoTWA.Checked = True
            End If
            chkSpanMargin.Checked = myDr.GetValue(myDr.GetOrdinal("SPAN_MARGIN"))
            ' The stored number is used directly as the list position, so it must lie within the
            ' combo box's item count, or SelectedIndex throws.
            cmbDestination.SelectedIndex = myDr.GetValue(myDr.GetOrdinal("DESTINATION"))
            nudOneTouch.Value = myDr.GetValue(myDr.GetOrdinal("ONE_TOUCH"))
            chkOneTouch.Checked = myDr.GetValue(myDr.GetOrdinal("ONE_TOUCH_ONOFF"))
            nudBacklight.Value = myDr.GetValue(myDr.GetOrdinal("BACKLIGHT_TIME"))
            cmbVibration.SelectedIndex = myDr.GetValue(myDr.GetOrdinal("VIBRATION"))
            ' Unlike the alarm-pattern flags above, any non-zero value counts as on here.
            chkBumpFunction.Checked = IIf(myDr.GetValue(myDr.GetOrdinal("BUMP_FUNC")) <> 0, True, False)
            nudBumpInterval.Value = g_ClsStringHandler.DBNull2Zero(myDr.GetValue(myDr.GetOrdinal("BUMP_LIMIT")))
            chkBumpRemainder.Checked = IIf(myDr.GetValue(myDr.GetOrdinal("BUMP_REMINDER")) <> 0, True, False)
            ' Uses the same mapping as CAL_PAST_DUE_ACT: 0 Enable, 1 Disable, 2 None, anything
            ' else Enable.
            Select Case CInt(myDr.GetValue(myDr.GetOrdinal("BUMP_PAST_DUE_ACT")))
                Case 0 : rdoBumpLimitTypeEnable.Checked = True
                Case 1 : rdoBumpLimitTypeDisable.Checked = True
                Case 2 : rdoBumpLimitTypeNone.Checked = True
                Case Else : rdoBumpLimitTypeEnable.Checked = True
            End Select
            nudBumpTime.Value = g_ClsStringHandler.DBNull2Zero(myDr.GetValue(myDr.GetOrdinal("BUMP_TIME")))
            nudBumpThreshold.Value = g_ClsStringHandler.DBNull2Zero(myDr.GetValue(myDr.GetOrdinal("BUMP_TOLERANCE")))
            nudCalAfterBump.Value = g_ClsStringHandler.DBNull2Zero(myDr.GetValue(myDr.GetOrdinal("BUMP_CAL_TIME")))
            chkCalAfterBump.Checked = IIf(myDr.GetValue(myDr.GetOrdinal("BUMP_FAIL_CAL")) <> 0, True, False)
            cmbBumpFailAction.SelectedIndex = myDr.GetValue(myDr.GetOrdinal("BUMP_FAIL_ACT"))
            myDr.Close()

            strWork1 = ""
            strWork2 = ""

            ' Looks up every IDS row with the same serial number, newest LOAD_DATE first. Only the
            ' first row is read, so memo and operator come from the latest loaded record for that
            ' device. This may differ from the record in m_ID.
            strSql = "SELECT ID, [NOTE], OPERATOR"
            strSql += " FROM IDS "
            strSql += " WHERE SERIALNO = " & myOleDbCon.Val2SqlStr(txtHeaderSerialNo.Text)
            strSql += " ORDER BY LOAD_DATE DESC "

            myDr = myOleDbCon.SelectSql(strSql)
            If myDr.Read Then
                ' A null note or operator in the newest row leaves the value already taken from
                ' the record in m_ID.
                If Not myDr.GetValue(myDr.GetOrdinal("NOTE")) Is DBNull.Value Then
                    txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("NOTE")))
                End If
                If Not myDr.GetValue(myDr.GetOrdinal("OPERATOR")) Is DBNull.Value Then
                    txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(myDr.GetValue(myDr.GetOrdinal("OPERATOR")))
                End If
            End If
            myDr.Close()

            ' Captured only after the override above, so it holds the memo exactly as the user
            ' first sees it.
            m_OrgMemo = txtMemo.Text

            myDr.Close()

        Finally
            ' Runs on success and on failure, so the connection is released even when a conversion
            ' above throws.
            If Not myOleDbCon Is Nothing Then
                myOleDbCon.Disconnect()
            End If
        End Try

        ' Both flags are cleared only when loading completes; an exception skips these lines and
        ' leaves them as they were.
        m_IsModify = False
        m_IsModifyComment = False

    End Sub

    '---------------------------------------------------------------
    '    概要: データの再読み込み
    '    引数: id  データID
    '    戻値: なし
    ' 特記事項: 
    '---------------------------------------------------------------
    Public Sub ReloadDevice(ByVal id As Integer)

        ' m_ID must be set first, because RefreshDevice builds its query from it.
        m_ID = id
        RefreshDevice()

    End Sub

    ' 機能       : 編集モード設定
    '
    ' 機能説明   : 編集モードにする
    '
    ' 備考       : なし

    Public Sub ToEditMode()
        Dim clsDevice As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
        ' Loop counter for the sensor grid rows below.
        Dim i As Integer

        ' パラメータ設定権限を持っていればコントロールを使用可能にする
        If g_Setting.CanDeviceParameterSetting Then

            'Control表示：編集可
            pnlParameterSetting1.Enabled = True
            ' Every option panel and the memo become editable only when the user holds the
            ' parameter-setting permission; otherwise they stay as the designer left them.
            pnlParameterSetting2.Enabled = True
            pnlOption1.Enabled = True
            pnlOption2.Enabled = True
            pnlOption3.Enabled = True
            pnlOption3.Enabled = True
            txtMemo.ReadOnly = False

        End If

        ' センサー設定権限を持っていればコントロールを使用可能にする
        If g_Setting.CanDeviceSensorSetting Then
            ' The grid as a whole becomes editable, but the first-column cells are unlocked only
            ' under the extra sensor-choice permission checked next.
            dgvSensor.ReadOnly = False
            'センサーチョイスは「個別管理」のみに関する操作なのでセン
            'サー設定権限の中に組み込む（個別管理設定権限が無い場合はセ
            'ンサーチョイスの使用可否にも関わらず個別管理メニューは使え
            'ないから。）
            If g_Setting.CanDeviceSensorChoice Then
                'センサー
                For i = 0 To dgvSensor.Rows.Count - 1
                    ' Row index 2 is skipped, so its first cell keeps its current colour and
                    ' read-only state.
                    If i = 2 Then

                    Else
                        ' Resetting to the grid's default row colour makes an unlocked cell look
                        ' the same as the other editable cells.
                        dgvSensor.Rows(i).Cells(0).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                        dgvSensor.Rows(i).Cells(0).ReadOnly = False
                    End If
                Next i
            End If
        End If

        ' 管理コード表示権限を持っていればコントロールを表示する
        If g_Setting.VisibleManagementCode Then
            ' The panel is only ever shown here, never hidden, so it stays visible once turned on.
            pnlROM.Visible = True
        End If


        'ボタン使用可
        btnOK.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens a log window for this device, reusing an open log window owned by the main form if
    ''' there is one. Only one such window exists per main form this way.
    ''' </summary>
    Private Sub btnViewLogs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        Dim msg As String
        Dim frmWork As frmLog
        Dim frmListWork() As Form
        Dim i As Integer
        Dim boO2LogForm As Boolean

        Try
            boO2LogForm = False
            ' An empty owned-forms array gives an upper bound of -1. The loop then never runs, and
            ' a new log window is created.
            frmListWork = g_MainForm.OwnedForms
            '一覧の更新
            For i = 0 To frmListWork.GetUpperBound(0)

                ' After Exit For, i still holds the index of the matching form, which the Else
                ' branch below uses.
                If TypeOf (frmListWork(i)) Is frmLog Then
                    boO2LogForm = True
                    Exit For
                End If

            Next
            If boO2LogForm = False Then
                ' The new window is registered as owned by the main form before Show, so a later
                ' click finds it in OwnedForms and reuses it.
                frmWork = New frmLog(frmLog.enumWhereFrom.DEVICE, txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(frmWork)
                frmWork.Show()
                frmWork.SelectDevice(txtHeaderSerialNo.Text, False)
            Else
                ' An existing window is pointed at this device by resetting its origin, selection
                ' and serial number, then refreshing its view.
                frmWork = CType(frmListWork(i), Global.DockingPC2.frmLog)
                frmWork.whereFrom = frmLog.enumWhereFrom.DEVICE
                frmWork.SelectDevice(txtHeaderSerialNo.Text, True)
                frmWork.SerialNo = txtHeaderSerialNo.Text
                frmWork.initialView()
                frmWork.Visible = True
                ' A minimized window is restored to normal size; one already open is only brought
                ' to the front.
                If frmWork.WindowState = FormWindowState.Minimized Then
                    frmWork.WindowState = FormWindowState.Normal
                Else
                    frmWork.Activate()
                End If
            End If

        Catch ex As Exception
            ' Any failure is written to the application log with its stack trace, and the user
            ' sees the generic Message000 text instead of the exception.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub
End Class
