' Part of the main form that handles system suspend and resume, the close confirmation, removal of
' ID rows with TYPE -1, the clock label, the cancel button, the configuration, cylinder and log
' windows, the device-list view options, and refreshing the device list from any thread. The
' background COM-check thread in m_COMCheckThread is stopped on suspend and on a confirmed close,
' and a new one is created by StartThread on resume. The first entry of g_Cradles is the cradle
' whose PC display is switched off and whose serial port is closed. Most button handlers check
' this form's OwnedForms before opening another window.
Imports System.Data.OleDb
Imports System.Threading
Imports System.ComponentModel
Imports DockingPC2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On Suspend each cleanup step has its own Try so that a failure in one step does not skip the
    ''' later ones. The steps are: abort the COM-check thread, switch off the PC display, close the
    ''' serial port and empty g_Cradles, then refresh the list so it shows no cradles. On Resume
    ''' only a new COM-check thread is started.
    ''' </summary>
    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        If e.Mode = Microsoft.Win32.PowerModes.Suspend Then
            g_MainForm.WriteLogList(1, "Suspend")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SystemEvents_PowerModeChanged - Suspend")
            Try
                ' Abort is skipped when no thread was ever created or the thread has already
                ' finished; any other state, including one that is already aborting, leads to
                ' Abort.
                If m_COMCheckThread Is Nothing OrElse m_COMCheckThread.ThreadState = System.Threading.ThreadState.Stopped Then
                Else
                    m_COMCheckThread.Abort()
                End If

            Catch ex As Exception

            End Try


            Try
                If g_Cradles.Count > 0 Then
                    If g_Cradles(0).isPCDisp Then
                        g_Cradles(0).PCDisp(False)
                    End If
                End If

            Catch ex As Exception

            End Try

            Try
                ' The cradle collection is cleared only after the port of its first entry is
                ' closed, because the cleared list no longer holds that cradle.
                g_Cradles(0).SerialClose()
                g_Cradles.Clear()
            Catch ex As Exception

            End Try

            RefreshDeviceList()

        ElseIf e.Mode = Microsoft.Win32.PowerModes.Resume Then
            g_MainForm.WriteLogList(1, "Resume")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SystemEvents_PowerModeChanged - Resume")
            Try

                ' A new Thread object is needed here, because an aborted thread cannot be started
                ' again.
                StartThread()
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Creates and starts the COM-check thread as a background thread, so it does not keep the
    ''' process alive after the form closes. The two control flags are set to True only after Start
    ''' returns.
    ''' </summary>
    Private Sub StartThread()
        m_COMCheckThread = New Thread(AddressOf ComCheckStart)
        m_COMCheckThread.IsBackground = True
        m_COMCheckThread.Name = "ComCheckStart"
        m_COMCheckThread.Start()

        m_COMCheckControl = True
        m_COMCheckStatus = True
    End Sub

    ''' <summary>
    ''' Cancel on the confirmation box keeps the form open. OK stops the COM-check thread and
    ''' switches off the first cradle's PC display before the form closes. Errors are logged with
    ''' their stack trace and reported in the log list, not in a message box.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Dim msg As String = g_ClsAppMessage.GetMessage("Message013")
            Dim msgBoxIcon As MessageBoxIcon = MessageBoxIcon.Question
            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, msgBoxIcon) = DialogResult.Cancel Then
                e.Cancel = True
            Else
                If m_COMCheckThread Is Nothing OrElse m_COMCheckThread.ThreadState = System.Threading.ThreadState.Stopped Then
                Else
                    m_COMCheckThread.Abort()
                End If

                If g_Cradles.Count > 0 Then
                    If g_Cradles(0).isPCDisp Then
                        g_Cradles(0).PCDisp(False)
                    End If
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            WriteLogList(1, strMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, in one transaction, every IDS row with TYPE -1 by passing each ID to delKari on the
    ''' same connection. The rows can be limited to one serial number.
    ''' </summary>
    Private Sub clearJunk(ByVal sno As String)
        Dim dr As System.Data.Common.DbDataReader
        Dim con As OleDbCon = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
        con.BeginTrans()
        Dim strSql As String
        ' An empty serial number selects every TYPE -1 row. Otherwise single quotes are doubled,
        ' so a value such as AB'1 becomes 'AB''1' in the SQL text.
        If Not sno = "" Then
            strSql = "SELECT ID FROM IDS WHERE TYPE = -1 AND SERIALNO = '" & sno.Replace("'", "''") & "'"
        Else
            strSql = "SELECT ID FROM IDS WHERE TYPE = -1"
        End If
        dr = con.SelectSql(strSql)
        While dr.Read
            delKari(con, CInt(dr.GetValue(0)))
        End While
        dr.Close()
        ' The commit comes only after the reader is closed, so every delKari call made during the
        ' read is part of this transaction.
        con.CommitTrans()
    End Sub

    Private Sub tmrStatusTime_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrStatusTime.Tick
        Try
            ' The "G" format gives the short date plus the long time in the current culture.
            lblDateTime.Text = Format(Now, "G")
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            WriteLogList(1, strMsg)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' A Cancel answer does nothing. After OK, if any cradle is in the BumpTestAirLast or
    ''' CalAirLast status, the handler returns without calling StopThread. Otherwise polling is
    ''' stopped.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim msg As String = g_ClsAppMessage.GetMessage("Message572")
        Dim msgBoxIcon As MessageBoxIcon = MessageBoxIcon.Exclamation
        If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, msgBoxIcon) = DialogResult.Cancel Then
        Else
            For i As Integer = 0 To g_Cradles.Count - 1
                If g_Cradles(i).CradleStatus = BaseCradle.EnumBRAVANIAStatus.BumpTestAirLast Then
                    Exit Sub
                End If
                If g_Cradles(i).CradleStatus = BaseCradle.EnumBRAVANIAStatus.CalAirLast Then
                    Exit Sub
                End If
            Next
            StopThread()
        End If
    End Sub

#Region "Cradle Configuration Button"
    ''' <summary>
    ''' The configuration window opens only when this form owns no other windows. After the password
    ''' dialog, a Yes result creates frmConfig with True. Any result other than Cancel and Yes
    ''' creates it with False. Cancel ends the click.
    ''' </summary>
    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Try

            Try
                ' For an empty OwnedForms array GetUpperBound(0) is -1, so any owned window, such
                ' as an open log window, blocks the button.
                If OwnedForms.GetUpperBound(0) >= 0 Then
                    Dim msg As String = g_ClsAppMessage.GetMessage("Message040")
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Cursor.Current = Cursors.WaitCursor

                Dim frmWait As Form = New frmWaiting
                ' If a waiting form is already owned it is brought to the front and the click
                ' ends. Otherwise a new one is shown and then disposed at once, before the
                ' password dialog opens.
                Dim frmOwnedWait As Form = g_ClsOther.GetOwnedFormByType(Me, frmWait.GetType)
                If frmOwnedWait Is Nothing Then
                    AddOwnedForm(frmWait)
                    frmWait.Show()
                Else
                    frmWait.Dispose()
                    frmWait = Nothing
                    frmOwnedWait.Activate()
                    Exit Sub
                End If
                frmWait.Dispose()
                frmWait = Nothing


                Dim frmPass As frmPassword = New frmPassword
                Dim dlgPass As DialogResult = frmPass.ShowDialog
                If dlgPass = Windows.Forms.DialogResult.Cancel Then
                    frmPass.Dispose()
                    Exit Sub
                ElseIf dlgPass = Windows.Forms.DialogResult.Yes Then
                    frmPass.Dispose()
                    ' continue to configuration page
                Else
                    frmPass.Dispose()
                End If

                Dim frmConfig As New frmConfig(dlgPass = Windows.Forms.DialogResult.Yes)
                AddOwnedForm(frmConfig)
                If frmConfig.ShowDialog = DialogResult.OK Then
                    ' The device list is rebuilt only when the configuration dialog returns OK.
                    RefreshDeviceList()
                End If
                frmConfig.Dispose()

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

        Finally
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The password check runs only when the first cradle's PasswordOnOff is 1. In that case the
    ''' window is also refused while other windows are owned, and the status is set to
    ''' POLLING_STOPPED before the password dialog opens. Without the check, the handler goes
    ''' straight to the waiting form and then the cylinder dialog.
    ''' </summary>
    Private Sub btnCylinders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCylinders.Click
        Try
            Cursor.Current = Cursors.WaitCursor

            If g_Cradles(0).PasswordOnOff = 1 Then
                If OwnedForms.GetUpperBound(0) >= 0 Then
                    Dim msg As String = g_ClsAppMessage.GetMessage("Message040")
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Dim frmWait As Form = New frmWaiting
                Dim frmOwnedWait As Form = g_ClsOther.GetOwnedFormByType(Me, frmWait.GetType)
                If frmOwnedWait Is Nothing Then
                    AddOwnedForm(frmWait)
                    frmWait.Show()
                Else
                    frmWait.Dispose()
                    frmWait = Nothing
                    frmOwnedWait.Activate()
                    Exit Sub
                End If
                frmWait.Dispose()
                frmWait = Nothing


                Status = EnumStatus.POLLING_STOPPED
                ' The password is taken from the first cradle and passed to the dialog. Only
                ' Cancel ends the click; every other result goes on to the cylinder window.
                Dim frmPass As frmPassword = New frmPassword(g_Cradles(0).Password)
                Dim dlgPass As DialogResult = frmPass.ShowDialog
                If dlgPass = Windows.Forms.DialogResult.Cancel Then
                    frmPass.Dispose()
                    Exit Sub
                Else
                    frmPass.Dispose()
                    ' continue to cylinder page
                End If
            End If

            'MAT-197
            Dim frmWait2 As Form = New frmWaiting
            ' This waiting-form check runs whether or not a password was asked, so an
            ' already-owned waiting form still blocks the cylinder window.
            Dim frmOwnedWait2 As Form = g_ClsOther.GetOwnedFormByType(Me, frmWait2.GetType)
            If frmOwnedWait2 Is Nothing Then
                AddOwnedForm(frmWait2)
                frmWait2.Show()
            Else
                frmWait2.Dispose()
                frmWait2 = Nothing
                frmOwnedWait2.Activate()
                Exit Sub
            End If
            frmWait2.Dispose()
            frmWait2 = Nothing


            Dim frmCylinder As New frmCylinder
            AddOwnedForm(frmCylinder)
            frmCylinder.ShowDialog()
            frmCylinder.Dispose()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#Region "View Log Button"
    ''' <summary>
    ''' At most one log window is kept. If this form already owns one it is reused; otherwise a new
    ''' one is created with MAIN and an empty serial number and shown without blocking.
    ''' </summary>
    Private Sub btnViewLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click

        Try
            Cursor.Current = Cursors.WaitCursor

            Dim blnFound As Boolean = False
            Dim fmlog As frmLog
            Dim forms() As System.Windows.Forms.Form = g_MainForm.OwnedForms
            Dim x As Integer
            For x = 0 To forms.GetUpperBound(0)
                If TypeOf forms(x) Is frmLog Then
                    blnFound = True
                    Exit For
                End If
            Next

            If Not blnFound Then

                fmlog = New frmLog(frmLog.enumWhereFrom.MAIN, "")
                g_MainForm.AddOwnedForm(fmlog)
                fmlog.Show()
            Else
                ' Exit For leaves x at the index of the log window that was found, so forms(x) is
                ' that window.
                fmlog = DirectCast(forms(x), frmLog)
                ' always put whereFrom with SerialNo
                ' so that decide the action: clear junk or not
                ' when Close it.
                fmlog.whereFrom = frmLog.enumWhereFrom.MAIN
                fmlog.SerialNo = ""
                fmlog.initialView()
                fmlog.Visible = True
                ' A minimized window is restored to Normal; any other window is only activated.
                If fmlog.WindowState = FormWindowState.Minimized Then
                    fmlog.WindowState = FormWindowState.Normal
                Else
                    fmlog.Activate()
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub
#End Region

#Region "Exit Button"
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub
#End Region

#Region "View Radio Buttons"

    Private Sub rdoLargeIcon_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoLargeIcon.CheckedChanged
        If sender.Checked = True Then
            lvwDevice.View = View.LargeIcon
            ' Print is allowed only in the Details view, which this handler leaves.
            btnPrint.Enabled = False
        End If
    End Sub

    Private Sub rdoDetails_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoDetails.CheckedChanged
        If sender.Checked = True Then
            btnPrint.Enabled = True
            lvwDevice.BeginUpdate()
            lvwDevice.View = View.Details
            'MAT-129 column remained even though when no cradle during start-up
            lvwDevice.Columns.Item(0).Width = 0
            For col As Short = 1 To lvwDevice.Columns.Count - 1
                lvwDevice.Columns.Item(col).Width = -2
            Next
            lvwDevice.EndUpdate()
        End If
    End Sub

    Private Sub chkConnectedDevice_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkConnectedDevice.CheckedChanged
        ' Whether the box is checked or cleared, the device list is rebuilt.
        RefreshDeviceList()
    End Sub

#End Region

#Region "Double Click Log to Show Message Box"
    Private Sub lstLog_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLog.DoubleClick
        ' Opens the selected log line in a message box, so a long entry can be read in full.
        MessageBox.Show(lstLog.SelectedItem, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub


    ''' <summary>
    ''' Calls from other threads are passed to the UI thread with Invoke, which waits until
    ''' RefreshDeviceList_ has finished. The power-mode handler calls it this way. Calls already on
    ''' the UI thread run RefreshDeviceList_ directly.
    ''' </summary>
    Public Sub RefreshDeviceList()
        If Me.InvokeRequired Then
            Dim d As New DelegateNone(AddressOf RefreshDeviceList_)
            Me.Invoke(d)
        Else
            RefreshDeviceList_()
        End If
    End Sub
#End Region

End Class
