' Validates the CX5 settings entered on this form, asks the user to confirm, then saves them in
' two stages. btnOK_Click checks the header fields and every sensor row in dgvSensor, writes the
' comment log, shows a waiting form and enables tmrSave. tmrSave_Tick then does the device write
' through SettingDeviceAndInsertDeviceLog, reports the result, refreshes the main device list and
' closes the form. The two handlers share m_fmWaiting and the m_IsModify and m_IsModifyComment
' flags, and the tick relies on a click having created m_fmWaiting first. When only the memo
' changed, the click saves just the comment log and closes without any device write.
Imports System.Threading
Imports System.Data.odbc
Imports System.data.OleDb
Imports System.io
Imports DockingPC2.General.AppLog

Partial Public Class frmDeviceCX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enabled only at the end of a successful btnOK_Click and disabled at the start of its own
    ''' tick, so each OK press produces one save pass.
    ''' </summary>
    Friend WithEvents tmrSave As System.Windows.Forms.Timer

#Region "Declare constant value"

    '// Modify Status                   '2016.08.11 Add Comment Log
    Private m_fmWaiting As frmWaiting

#End Region

#Region "Button Handler"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim msg As String
        Dim dgr As DialogResult

        '1 point count
        Dim intPointCount As Integer
        Dim i As Integer = 0

        Dim irow As DataGridViewRow

        Dim intGasType As String
        Dim strUnitStr As String

        Dim bln_H_HH As Boolean

        Dim ConvertGasStr As New ConvertUnit
        ' Looked up by the header serial number before anything else. A Nothing result is only
        ' acted on after the comment-only path, so a memo change can still be saved when the
        ' device is gone.
        Dim device As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)


        Try


            '2016.08.11 Add Comment Log
            If m_IsModifyComment = True Then
                ' A memo edited back to its original text no longer counts as a change.
                If txtMemo.Text = m_OrgMemo Then
                    m_IsModifyComment = False
                End If
            End If

            ' With no change at all the form closes without prompting. The next branch handles a
            ' change to the memo only.
            If m_IsModify = False And m_IsModifyComment = False Then
                Me.Close()
                Exit Sub
            ElseIf m_IsModify = False And m_IsModifyComment = True Then


                ' On the comment-only path, Cancel keeps the form open and No discards the memo
                ' and closes. Yes closes only when InsertCommentLog returns 0; otherwise
                ' Message567 is shown and the form stays open.
                msg = g_ClsAppMessage.GetMessage("Message005")
                dgr = MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If dgr = Windows.Forms.DialogResult.Cancel Then
                    'Do nothing
                    Exit Sub
                ElseIf dgr = Windows.Forms.DialogResult.No Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                    Exit Sub
                Else
                    '2016.08.11 Add Comment Log
                    If Me.InsertCommentLog = 0 Then
                        m_IsModify = False
                        m_IsModifyComment = False
                        Me.Close()
                    Else                                                            'Add 2012.04.26
                        msg = g_ClsAppMessage.GetMessage("Message567")
                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
                Exit Sub
            End If 'Add End 2016.08.11

            ' Reached only when settings changed but the cradle no longer reports this serial
            ' number.
            If device Is Nothing Then
                '// If this cradle is not currently active, set to status nothing
                Call CloseByDeviceEject()
                Exit Sub
            End If

            ' Required fields are checked in this order: serial number, station ID, then user ID.
            ' The first empty one stops the save with its own message.
            If txtSerialNo.Text = "" Then
                msg = g_ClsAppMessage.GetMessage("Message026")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If txtStationID.Text = "" Then
                msg = g_ClsAppMessage.GetMessage("Message027")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If txtUserID.Text = "" Then
                msg = g_ClsAppMessage.GetMessage("Message028")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '2012.05.04
            intPointCount = 0
            ' Counts rows whose SensorFullName is not the "---(---)" placeholder. For example,
            ' four rows with three placeholders give a count of 1, and the save continues.
            For i = 0 To dgvSensor.Rows.Count - 1
                If dgvSensor.Item("SensorFullName", i).Value <> "---(---)" Then
                    intPointCount += 1
                End If
            Next
            If intPointCount = 0 Then
                '// 点検ガスまたは点検プロファイルを設定してください。
                msg = g_ClsAppMessage.GetMessage("Message098")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '// Modified 2012.02.07(s) 
            '// Warning min value < Alarm min value
            For Each irow In dgvSensor.Rows
                ' Placeholder rows are skipped entirely. A "*****" in Warning or Alarm means there
                ' is no value, so the ordering check is skipped, because CSng cannot convert that
                ' text.
                If irow.Cells("SensorFullName").Value <> "---(---)" Then
                    intGasType = irow.Cells("GASNAME").Value
                    strUnitStr = g_ClsOther.CodeUnitStr(irow.Cells("UNIT").Value)

                    If CStr(irow.Cells("Warning").Value) <> "*****" And _
                       CStr(irow.Cells("Alarm").Value) <> "*****" Then

                        ' For oxygen sensors, rdoL_LL decides the direction. When it is checked,
                        ' Warning must not be below Alarm; when it is not, Warning must not exceed
                        ' Alarm. For example, Warning 18 and Alarm 19.5 with rdoL_LL checked fails
                        ' with Message596.
                        If irow.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                            bln_H_HH = rdoL_LL.Checked
                            If bln_H_HH = True Then
                                If CSng(irow.Cells("Warning").Value) < CSng(irow.Cells("Alarm").Value) Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message596"), irow.Cells("SensorFullName").Value, "", "")
                                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Else
                                If CSng(irow.Cells("Warning").Value) > CSng(irow.Cells("Alarm").Value) Then
                                    '警報の下限値＞＞危険の下限値であるとき、警告を出す
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), irow.Cells("SensorFullName").Value, "", "")
                                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        Else
                            ' For all other sensor types, Warning must not exceed Alarm. For
                            ' example, Warning 50 with Alarm 25 is rejected with Message621.
                            If CSng(irow.Cells("Warning").Value) > CSng(irow.Cells("Alarm").Value) Then
                                '警報の下限値＞＞危険の下限値であるとき、警告を出す
                                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), irow.Cells("SensorFullName").Value, "", "")
                                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        End If
                    End If

                    '// Auto Cal Value
                    If irow.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                        If CStr(irow.Cells("Warning").Value) <> "*****" Then
                            If rdoH_HH.Checked = True Then
                                If CSng(irow.Cells("AUTO_CAL").Value) > 19.5 Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075"), irow.Cells("GASNAME").Value, 19.5, "")
                                    '// 校正濃度が濃度値単位設定の上限を超えています
                                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Else
                                If CStr(irow.Cells("AUTO_CAL").Value) <> "*****" Then
                                    If CSng(irow.Cells("AUTO_CAL").Value) > CSng(irow.Cells("Warning").Value) Then
                                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075"), irow.Cells("GASNAME").Value, g_ClsAppMessage.GetMessage("String042"), "")
                                        '// 校正濃度が濃度値単位設定の上限を超えています
                                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    ElseIf irow.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorTC Then

                    Else
                        ' For other sensors, AUTO_CAL must be at least Warning. For example,
                        ' Warning 25 with AUTO_CAL 20 is rejected with Message081. Either cell
                        ' holding "*****" skips the check.
                        If CStr(irow.Cells("Warning").Value) <> "*****" Then
                            If CStr(irow.Cells("AUTO_CAL").Value) <> "*****" Then
                                If CSng(irow.Cells("AUTO_CAL").Value) < CSng(irow.Cells("Warning").Value) Then
                                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message081"), irow.Cells("GASNAME").Value, g_ClsAppMessage.GetMessage("String042"), "")
                                    '// 校正濃度が濃度値単位設定の下限を超えています
                                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                End If
            Next
            '// Modified 2012.02.07(e) 

            msg = g_ClsAppMessage.GetMessage("Message005")
            ' Final confirmation. Cancel keeps the form open for more edits, and No closes the
            ' form and drops every change.
            dgr = MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If dgr = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            ElseIf dgr = Windows.Forms.DialogResult.No Then
                m_IsModify = False
                m_IsModifyComment = False
                Me.Close()
                Exit Sub
            End If

            '// Modified 2008.04.08(e) 
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            '2016.08.11 Add Comment Log
            If Me.InsertCommentLog() <> 0 Then
                msg = g_ClsAppMessage.GetMessage("Message567")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '2017.03.24 
            m_fmWaiting = New frmWaiting
            ' The waiting form is owned by this form and shown modelessly. That lets this handler
            ' return, so tmrSave can fire on the UI thread while the waiting form is visible.
            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()

            '2016.08.05 
            tmrSave.Enabled = True

        Catch ex As Exception
            ' Any exception here is logged with its stack trace and reported with the generic
            ' Message000, and the form stays open.
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub tmrSave_Tick(sender As System.Object, e As System.EventArgs) Handles tmrSave.Tick

        Dim msg As String

        Dim device As BaseDevice
        Dim lngReturnValue As Integer

        '2016.08.05 
        Dim cx5Device As CX5

        Try

            ' Disabled first so the timer cannot tick again while the device write and message
            ' boxes are running.
            tmrSave.Enabled = False

            ' Looked up again because the device may have been removed between the click and this
            ' tick. The result is passed on even when it is Nothing.
            device = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

            '/* 2008.04.08 */
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), Trim(txtHeaderSerialNo.Text), "", "")    '// [ ]校正器の設定中です
            ' Posts a progress line to the main form's log list before the write starts.
            g_MainForm.WriteLogList(EnumLogType.LOG_TYPE_INFORMATION, msg)  'Left message to bottom

            '// Modified 2008.04.21
            lngReturnValue = SettingDeviceAndInsertDeviceLog(device)

            '2017.03.24 
            m_fmWaiting.Dispose()

            ' Return codes -1, -2 and -3 each map to their own message. Any other nonzero code
            ' leaves msg holding the Message082 progress text built above.
            If lngReturnValue <> 0 Then
                Select Case lngReturnValue
                    Case -1
                        msg = g_ClsAppMessage.GetMessage("Message061")
                    Case -2
                        msg = g_ClsAppMessage.GetMessage("Message059")
                    Case -3
                        msg = g_ClsAppMessage.GetMessage("Message025")
                End Select
                '// Error
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' On success, a Nothing device logs Message072 with both serial numbers, and a
                ' found device logs the Message083 completion text.
                If device Is Nothing Then
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message072"), Trim(txtHeaderSerialNo.Text), Trim(txtSerialNo.Text), "")
                    g_MainForm.WriteLogList(EnumLogType.LOG_TYPE_INFORMATION, msg)  'Left message to bottom
                Else
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), Trim(txtHeaderSerialNo.Text), "", "")        '// [ ]校正器の設定が終了しました
                    g_MainForm.WriteLogList(EnumLogType.LOG_TYPE_INFORMATION, msg)  'Left message to bottom
                End If
            End If

            ' Reached after both success and failure. The device list is refreshed and both
            ' modification flags are cleared before the form closes.
            g_MainForm.RefreshDeviceList()
            m_IsModify = False
            m_IsModifyComment = False
            Me.Close()

        Catch ex As Exception
            ' Disposes the waiting form only if it was created. After an exception the form stays
            ' open, so the user can press OK again.
            If m_fmWaiting IsNot Nothing Then
                m_fmWaiting.Dispose()
            End If
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
