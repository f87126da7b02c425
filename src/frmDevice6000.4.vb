' Handles the edit-and-save side of the device settings form. ToEditMode unlocks panels, the memo
' box and sensor grid cells according to the g_Setting permission flags, and btnOK_Click validates
' and confirms the changes. A comment-only change is saved at once through InsertCommentLog. A
' settings change also inserts the comment log, takes the COM check with
' g_MainForm.COMCheckControl(False), shows m_fmWaiting and arms tmrSave. tmrSave_Tick then runs
' SettingDeviceAndInsertDeviceLog once, reports its result code, refreshes the device list and
' closes the form, and its Finally block always hands the COM check back with
' COMCheckControl(True). m_IsModify and m_IsModifyComment decide which path OK takes, and both are
' False whenever OK or the save calls Close.
#Region "Option Explicit On"

Option Explicit On

#End Region

#Region "Imports"

Imports DockingPC2.General

#End Region

Partial Public Class frmDevice6000
    Inherits System.Windows.Forms.Form

#Region "Member Variables"

#Region "Modify Management"

    ''' <summary>
    ''' デバイスのコメント初期値
    ''' </summary>
    ''' <remarks></remarks>
    Private m_OrgMemo As String

#End Region

    ''' <summary>
    ''' Waiting form created by btnOK_Click just before tmrSave is armed, and disposed by
    ''' tmrSave_Tick on both its success and exception paths.
    ''' </summary>
    Private m_fmWaiting As frmWaiting

#End Region

#Region "Controls"

    Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tmrSave As System.Windows.Forms.Timer
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents pnlParameterSetting2 As System.Windows.Forms.Panel
    Friend WithEvents pnlParameterSetting1 As System.Windows.Forms.Panel
    Friend WithEvents pnlROM As System.Windows.Forms.Panel
    Friend WithEvents btnUserImport As System.Windows.Forms.Button
    Friend WithEvents btnStationImport As System.Windows.Forms.Button
    ''' <summary>
    ''' The Text of this combo and of cmbUserID must be non-blank before OK proceeds, but only when
    ''' dgvStation holds three or more rows.
    ''' </summary>
    Friend WithEvents cmbUserID As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStationID As System.Windows.Forms.ComboBox
    Friend WithEvents dgvStation As System.Windows.Forms.DataGridView
    Friend WithEvents No As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlOption1 As System.Windows.Forms.Panel
    Friend WithEvents rdoL_LL As System.Windows.Forms.RadioButton

#End Region

#Region "Method"

#Region "ボタンモード切替(EditMode)"

    ''' <summary>
    ''' EditMode時のコントロールEnable/Disable制御メソッド
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ToEditMode()
        ''① Obtain device information
        Dim wDevice As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        ' The import buttons are enabled unconditionally, while everything below depends on a
        ' permission flag. This method only ever turns things on, so a control that is already
        ' enabled stays enabled whatever the flags say.
        btnStationImport.Enabled = True
        btnUserImport.Enabled = True


        ''② Check setting status
        If g_Setting.CanDeviceParameterSetting = True Then
            ' Panels and the memo become editable only with parameter-setting permission, so
            ' without it txtMemo stays read-only and no comment change can reach btnOK_Click.
            pnlParameterSetting1.Enabled = True
            pnlParameterSetting2.Enabled = True
            pnlOption1.Enabled = True
            pnlOption2.Enabled = True
            pnlOption3.Enabled = True
            pnlOption4.Enabled = True
            pnlOption5.Enabled = True

            txtMemo.ReadOnly = False
        End If

        ''③ Set sensor condition
        If g_Setting.CanDeviceSensorSetting = True Then
            ' Grid-wide ReadOnly is lifted first, then column 15 of every row is unlocked. Its
            ' back colour is reset to the grid's default row colour so the cell no longer looks
            ' locked.
            dgvSensor.ReadOnly = False
            For i As Integer = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(i).Cells(15).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                dgvSensor.Rows(i).Cells(15).ReadOnly = False
            Next i
        End If

        ' Column 0 is unlocked under its own permission, so sensor choice and the column-15
        ' setting can be granted independently of each other.
        If g_Setting.CanDeviceSensorChoice = True Then
            For i As Integer = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(i).Cells(0).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                dgvSensor.Rows(i).Cells(0).ReadOnly = False
            Next i
        End If

        ''④ Set mc setting condition
        If g_Setting.VisibleManagementCode = True Then
            ' The ROM panel is only ever made visible here, never hidden.
            pnlROM.Visible = True
        End If

        ''⑤ Set OKbutton condition to enable
        btnOK.Enabled = True
    End Sub

#End Region

#Region "ログ表示ボタンクリック"

    ''' <summary>
    ''' ログ表示ボタンをクリックした時にログ表示画面を開く
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnViewLogs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        Try
            Dim fmLog As frmLog
            Dim wOwnedForms As Form()
            Dim wIndex As Integer
            Dim wExistFlag As Boolean = False

            ''① Check whether the Log are opened
            wOwnedForms = g_MainForm.OwnedForms
            ' If a frmLog is found, Exit For leaves wIndex pointing at it for the Else branch.
            ' With no owned forms GetUpperBound returns -1 and the loop body never runs, so
            ' wExistFlag stays False.
            For wIndex = 0 To wOwnedForms.GetUpperBound(0)
                If TypeOf wOwnedForms(wIndex) Is frmLog Then
                    wExistFlag = True
                    Exit For
                End If
            Next

            ''② Show Log or update data in existed Log
            If wExistFlag = False Then
                ' A new log form is owned by the main form rather than by this dialog, so the
                ' search loop above can find it on a later click even after this dialog has
                ' closed.
                fmLog = New frmLog(frmLog.enumWhereFrom.DEVICE, txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(fmLog)

                fmLog.Show()

                fmLog.SelectDevice(txtHeaderSerialNo.Text, False)
            Else
                ' An existing log window is reused instead of opening a second one. It is
                ' re-pointed at this device, reinitialised, and then restored from minimized or
                ' brought to the front.
                fmLog = CType(wOwnedForms(wIndex), frmLog)

                ''③ Clear Log history before doing the search
                fmLog.whereFrom = frmLog.enumWhereFrom.DEVICE
                fmLog.SelectDevice(txtHeaderSerialNo.Text, True)
                fmLog.SerialNo = txtHeaderSerialNo.Text

                fmLog.initialView()
                fmLog.Visible = True
                If fmLog.WindowState = FormWindowState.Minimized Then
                    fmLog.WindowState = FormWindowState.Normal
                Else
                    fmLog.Activate()
                End If
            End If
        Catch wExcept As Exception
            ' Any failure is written to the release log with its stack trace, and the user only
            ' sees the generic Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, wExcept.Message & vbNewLine & wExcept.StackTrace)
            Dim wMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "OKボタンクリック"

    ''' <summary>
    ''' OKボタンをクリックした時にデバイス設定/コメント変更を保存する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim wConvert As New ConvertUnit

        ''① Check connection of device
        Dim wDevice As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        ' wDevice is looked up before any check but tested only after the comment-only branch, so
        ' a comment-only change is saved even when the device is no longer found.
        Try
            ''② Check modify
            If m_IsModifyComment = True Then
                ' If the memo was edited and then put back to the text saved in m_OrgMemo, the
                ' comment flag is dropped. For example, "abc" changed to "abd" and back to "abc"
                ' counts as no change.
                If txtMemo.Text = Me.m_OrgMemo Then
                    Me.m_IsModifyComment = False
                End If
            End If

            ''② Check modify
            If m_IsModify = False And m_IsModifyComment = False Then
                ' With nothing changed, OK behaves like a plain close.
                Me.Close()
                Exit Sub
            ElseIf m_IsModify = False And m_IsModifyComment = True Then
                Dim wResult As DialogResult
                Dim wMessage As String

                wMessage = g_ClsAppMessage.GetMessage("Message005")  ' 6000設定を変更せずにコメントのみ変更して、OKボタンを押されたメッセージを表示
                ' Yes saves only the comment log, No discards the changes and closes, and Cancel
                ' returns to the form with everything intact. A nonzero InsertCommentLog result
                ' keeps the form open so the user can retry.
                wResult = MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If wResult = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                ElseIf wResult = Windows.Forms.DialogResult.No Then
                    Me.m_IsModify = False
                    Me.m_IsModifyComment = False
                    Me.Close()
                    Exit Sub
                Else
                    If Me.InsertCommentLog() <> 0 Then
                        wMessage = g_ClsAppMessage.GetMessage("Message567")  ' コメントのみ変更を保存する失敗メッセージを表示
                        MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        Me.m_IsModify = False
                        Me.m_IsModifyComment = False
                        Me.Close()
                    End If
                    Exit Sub
                End If
            End If

            ''② Check connection of device
            If wDevice Is Nothing Then
                ' From here on, device settings are to be written, so a device that is no longer
                ' found ends the dialog through CloseByDeviceEject.
                Me.CloseByDeviceEject()
                Exit Sub
            End If

            ''③ Check serial no.
            If txtSerialNo.Text = "" Then
                Dim wMessage As String = g_ClsAppMessage.GetMessage("Message026") ' シリアルNo.が入力されていないメッセージ
                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ''③ Check station and user
            If dgvStation.Rows.Count - 1 > 1 Then
                ' Station is tested before user, so only one of Message027 and Message028 is shown
                ' per click.
                If cmbStationID.Text = "" Then
                    Dim wMessage As String = g_ClsAppMessage.GetMessage("Message027")    ' Stationが入力されていないメッセージを表示
                    MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                ElseIf cmbUserID.Text = "" Then
                    Dim wMessage As String = g_ClsAppMessage.GetMessage("Message028")    ' Userが入力されていないメッセージを表示
                    MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If


            ''④ Valid input range of sensor (GM60, OXY, TC, ...)
            Dim wSelectedSensorCount As Integer = 0 '選択行カウント
            For i As Integer = 0 To dgvSensor.Rows.Count - 1
                ' A row whose SensorFullName is "---(---)" is treated as unselected and does not
                ' count. At least one selected row is required before any value checks run.
                If dgvSensor.Item("SensorFullName", i).Value <> "---(---)" Then
                    wSelectedSensorCount += 1
                End If
            Next

            If wSelectedSensorCount = 0 Then
                ' 選択行が0行の場合、エラーとする
                Dim wMessage As String = g_ClsAppMessage.GetMessage("Message098")    ' 選択行が0行の場合、センサ選択をすることメッセージを表示
                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            For Each dr As DataGridViewRow In dgvSensor.Rows
                ''④.1 Check the gas name
                If dr.Cells("SensorFullName").Value <> "---(---)" Then
                    ' Selected rows with a blank GASNAME are skipped entirely, so none of the
                    ' value checks below apply to them.
                    Dim wGasName As String = CStr(dr.Cells("GASNAME").Value)

                    ''④.2 Valid gas name (only gas name)
                    If wGasName = "" Then
                        Continue For
                    End If

                    ' wUnit is computed from the UNIT code but not used by the checks that follow.
                    Dim wUnit As String = g_ClsOther.CodeUnitStr(CInt(dr.Cells("UNIT").Value))

                    ''④.3 Check the warning and alarm value
                    If dr.Cells("Warning").Value <> "*****" And dr.Cells("Alarm").Value <> "*****" Then
                        ' The comparison runs only when neither Warning nor Alarm is "*****",
                        ' which also keeps CSng away from that text. For OXY the direction depends
                        ' on rdoL_LL: when it is checked, Warning 19.5 with Alarm 18.0 passes,
                        ' while Warning 18.0 with Alarm 19.5 fails with Message596.
                        If dr.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                            If rdoL_LL.Checked Then
                                'Select LL sensor

                                ''④.3.1.1 Warning value is never less than "Alarm value"
                                If CSng(dr.Cells("Warning").Value) < CSng(dr.Cells("Alarm").Value) Then
                                    Dim wMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message596"), CStr(dr.Cells("SensorFullName").Value), "", "")
                                    MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Else
                                'Select H sensor

                                ''④.3.1.2 Warning value is never greater than "Alarm value"
                                If CSng(dr.Cells("Warning").Value) > CSng(dr.Cells("Alarm").Value) Then
                                    ' For OXY with rdoL_LL unchecked, and for every other type
                                    ' below, Warning must not exceed Alarm. Equal values pass in
                                    ' both directions.
                                    Dim wMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), CStr(dr.Cells("SensorFullName").Value), "", "")
                                    MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        Else
                            ''④.3.2 Warning value is always less than "Alarm value"
                            If CSng(dr.Cells("Warning").Value) > CSng(dr.Cells("Alarm").Value) Then
                                Dim wMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), CStr(dr.Cells("SensorFullName").Value), "", "")
                                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        End If
                    End If

                    ''④.3.3 Check for "OXY" sensor
                    If dr.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                        ' For OXY the AUTO_CAL check needs both Warning and AUTO_CAL to hold real
                        ' values. With rdoH_HH checked the limit is the fixed 19.5, so 20.0 fails.
                        ' Otherwise AUTO_CAL may not exceed Warning.
                        If dr.Cells("Warning").Value <> "*****" Then
                            If dr.Cells("AUTO_CAL").Value <> "*****" Then
                                If rdoH_HH.Checked Then
                                    If CSng(dr.Cells("AUTO_CAL").Value) > 19.5 Then
                                        Dim wMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075"), CStr(dr.Cells("GASNAME").Value), CStr(19.5), "")
                                        MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                Else
                                    If CSng(dr.Cells("AUTO_CAL").Value) > CSng(dr.Cells("Warning").Value) Then
                                        Dim wMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075"), CStr(dr.Cells("GASNAME").Value), g_ClsAppMessage.GetMessage("String042"), "")
                                        MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    ElseIf dr.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorTC Then
                        ''④.3.4 Check for "TC" sensor
                    Else
                        ' Types other than OXY and TC use the opposite bound, where AUTO_CAL may
                        ' not be below Warning. For example, AUTO_CAL 50 with Warning 100 fails
                        ' with Message081. TC rows get no AUTO_CAL check at all.
                        If dr.Cells("Warning").Value <> "*****" Then
                            If dr.Cells("AUTO_CAL").Value <> "*****" _
                                AndAlso CSng(dr.Cells("AUTO_CAL").Value) < CSng(dr.Cells("Warning").Value) Then
                                Dim wMessage As String = g_ClsStringHandler.FormatMessage( _
                                                g_ClsAppMessage.GetMessage("Message081"), CStr(dr.Cells("GASNAME").Value), g_ClsAppMessage.GetMessage("String042"), "")
                                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next

            ''⑤ Confirm with user
            Dim wResult1 As DialogResult
            Dim wMessage1 As String

            wMessage1 = g_ClsAppMessage.GetMessage("Message005")  ' ------------キャンセルの場合、デバイス設定変更を中止する安内図を表示 
            ' This is the same Message005 prompt as the comment-only path, with the same meanings:
            ' Cancel stays on the form, No discards and closes, and Yes continues to the save.
            wResult1 = MessageBox.Show(wMessage1, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If wResult1 = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            ElseIf wResult1 = Windows.Forms.DialogResult.No Then
                Me.m_IsModify = False
                Me.m_IsModifyComment = False
                Me.Close()
                Exit Sub
            End If

            ' The wait cursor is set only for the current message cycle, so it covers the COM
            ' check and the comment insert that follow.
            Cursor.Current = Cursors.WaitCursor

            ''⑥ Check communication of COM
            Dim wComResult As Boolean

            '通信制御開始
            wComResult = g_MainForm.COMCheckControl(False)

            '通信中でない場合
            If wComResult = False Then
                ' This message is shown when COMCheckControl(False) returns False.
                Dim wMessage As String = g_ClsAppMessage.GetMessage("Message576") '自動実行中は実行できないメッセージを表示
                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A pause that was not granted is withdrawn, so the COM check does not stay stopped.
                g_MainForm.COMCheckControl(True)
                Exit Sub
            End If

            ' The comment log is inserted before the device settings are sent from tmrSave_Tick,
            ' so a failure reported later by the device comes after this insert has already
            ' returned success. On failure the COM check is handed back before leaving.
            If Me.InsertCommentLog() <> 0 Then
                g_MainForm.COMCheckControl(True)
                Dim wMessage As String = g_ClsAppMessage.GetMessage("Message567")  ' コメントのみ変更を保存する失敗メッセージを表示
                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            ' The waiting form is shown and the save is handed to tmrSave, so the Click handler
            ' returns and the window can paint before the long device operation runs in the Tick.
            Me.m_fmWaiting = New frmWaiting
            Me.AddOwnedForm(Me.m_fmWaiting)
            Me.m_fmWaiting.Show()

            Me.tmrSave.Enabled = True
        Catch wExcept As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, wExcept.Message & vbNewLine & wExcept.StackTrace)
            Dim wMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region "保存処理(tmrSave->Tick)"

    ''' <summary>
    ''' 一定間隔で設定を保存します
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tmrSave_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        ' Runs once per OK confirmation, and expects m_fmWaiting to exist and the COM check to
        ' have been taken by btnOK_Click.
        Dim wMessage As String
        Dim wCommandResult As Integer
        Dim wResult As Boolean

        ' The timer is stopped first so the save cannot start again while this handler is still
        ' running.
        Try
            ''① Stop timer
            Me.tmrSave.Enabled = False '一度止めないと次のtickが実行される

            ''① Insert database and control device
            Dim wDevice As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

            ' The start of the save is logged to the main form's list before the device is
            ' contacted, and the outcome is logged afterwards.
            wMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), Trim(txtHeaderSerialNo.Text), "", "")
            g_MainForm.WriteLogList(1, wMessage)

            ' wDevice may be Nothing here if the device disappeared after OK. A zero result in
            ' that case is reported with Message072 instead of the normal completion message.
            wCommandResult = Me.SettingDeviceAndInsertDeviceLog(wDevice)

            ' The waiting form is disposed as soon as the device call returns, before any message
            ' box appears.
            Me.m_fmWaiting.Dispose()

            If wCommandResult <> 0 Then
                Select Case wCommandResult
                    ' Result codes map to messages: -1 gives Message061, -2 gives Message059 and
                    ' -3 gives Message025.
                    Case -1
                        wMessage = g_ClsAppMessage.GetMessage("Message061")  ' コマンド返信電文エラー
                    Case -2
                        wMessage = g_ClsAppMessage.GetMessage("Message059")  ' デバイスからの復帰電文エラー
                    Case -3
                        wMessage = g_ClsAppMessage.GetMessage("Message025")  ' デバイス設定に失敗しました。
                End Select

                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If wDevice Is Nothing Then
                    wMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message072"), Trim(txtHeaderSerialNo.Text), Trim(txtSerialNo.Text), "")  ' デバイスが装置に装着されていないため、NULL装着時範囲の点検履歴を終了にて処理しました
                    g_MainForm.WriteLogList(1, wMessage)
                Else
                    wMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), Trim(txtHeaderSerialNo.Text), "", "")  ' 設定が正常に完了しました。
                    g_MainForm.WriteLogList(1, wMessage)
                End If
            End If

            ' The device list is refreshed and the form closes whether the save succeeded or
            ' failed. Only an exception keeps the form open.
            g_MainForm.RefreshDeviceList()

            Me.m_IsModify = False
            Me.m_IsModifyComment = False

            Me.Close()
        Catch wExcept As Exception
            ' On an exception, m_fmWaiting may already have been disposed before the failing step,
            ' so this second Dispose runs only behind the Nothing check.
            If Me.m_fmWaiting IsNot Nothing Then
                Me.m_fmWaiting.Dispose()
            End If
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, wExcept.Message & vbNewLine & wExcept.StackTrace)
            wMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ''⑧ Close communication of COM and set the enable icon in COM check image
            wResult = g_MainForm.COMCheckControl(True)

            ' The Finally block runs on success, on error and on exception, so the COM check taken
            ' in btnOK_Click is always handed back. A False return here is reported with
            ' Message576.
            If wResult = False Then
                wMessage = g_ClsAppMessage.GetMessage("Message576") '自動実行中は実行できないメッセージを表示
                MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

    End Sub

#End Region

#End Region

End Class
