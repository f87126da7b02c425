' Main-form members that keep the status label, menu buttons, command/cancel panels and log list
' in step with what the docking cradles are doing, and that cancel a running operation. Each
' public entry point checks InvokeRequired and, when needed, marshals its work to a private
' underscore-suffixed twin on the UI thread, so worker threads can call it directly. StopThread_
' is the central cancel path: it stops the COM check thread, reads the current Status, cancels the
' matching cradle operation, resets affected devices, then restores the UI and always restarts the
' worker with StartThread. WriteLogList is the shared logging sink used by the cancel path and the
' keyboard shortcuts, writing to both the on-screen list and an optional daily file.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports System.Threading
Imports System.Text
Imports DockingPC2.Shared
Imports DockingPC2.General
Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Stop COM Check

    Public Property Status() As EnumStatus
        Get
            ' Holds the last value assigned; the setter below is the only place that also
            ' refreshes the label.
            Return m_Status
        End Get
        Set(ByVal Value As EnumStatus)
            m_Status = Value
            Dim msgStr As String
            ' Maps the state to a localized message key. DATAREADING and DOWNLOAD share one
            ' message, and any unlisted state (CANCEL, for example) falls through to the standby
            ' text.
            Select Case m_Status
                Case EnumStatus.STANDBY
                    msgStr = g_ClsAppMessage.GetMessage("Message101")
                Case EnumStatus.CALIBRATION
                    msgStr = g_ClsAppMessage.GetMessage("Message102")
                Case EnumStatus.ALARMCHECK
                    msgStr = g_ClsAppMessage.GetMessage("Message103")
                Case EnumStatus.BUMP
                    msgStr = g_ClsAppMessage.GetMessage("Message104")
                Case EnumStatus.DATAREADING
                    msgStr = g_ClsAppMessage.GetMessage("Message105")
                Case EnumStatus.DOWNLOAD
                    msgStr = g_ClsAppMessage.GetMessage("Message105")
                Case EnumStatus.LOG
                    msgStr = g_ClsAppMessage.GetMessage("Message106")
                Case EnumStatus.POLLING_STOPPED
                    msgStr = g_ClsAppMessage.GetMessage("Message107")
                Case EnumStatus.SETTING
                    msgStr = g_ClsAppMessage.GetMessage("Message108")
                Case EnumStatus.CALIBRATIONPRINT
                    msgStr = g_ClsAppMessage.GetMessage("Message109")
                Case EnumStatus.BUMPPRINT
                    msgStr = g_ClsAppMessage.GetMessage("Message110")
                Case EnumStatus.ADJUSTMENT
                    msgStr = g_ClsAppMessage.GetMessage("Message655")
                Case EnumStatus.ANALOG
                    msgStr = g_ClsAppMessage.GetMessage("Message661")
                Case Else
                    msgStr = ""
                    msgStr = g_ClsAppMessage.GetMessage("Message101")
            End Select

            ' Worker threads set Status, so the label update is marshalled to the UI thread and
            ' waits until the label has been written.
            If Me.InvokeRequired Then
                Me.Invoke(New DelegateStr(AddressOf SetStatus_), msgStr)
            Else
                SetStatus_(msgStr)
            End If

        End Set
    End Property

    Private Sub SetStatus_(ByVal msgStr As String)
        lblStatus.Text = msgStr
    End Sub

    Public Sub EnableMenu(ByVal isEnable As Boolean)

        If Me.InvokeRequired Then
            Me.Invoke(New DelegateBoolean(AddressOf EnableMenu_), isEnable)
        Else
            EnableMenu_(isEnable)
        End If

    End Sub

    ''' <summary>
    ''' m_CylindersEnabled mirrors btnCylinders.Enabled so the enabled state can be read without
    ''' touching the control; CommandEnable_ keeps the same pairing.
    ''' </summary>
    Private Sub EnableMenu_(ByVal isEnable As Boolean)
        btnCylinders.Enabled = isEnable
        m_CylindersEnabled = isEnable
        btnBRAVANIA.Enabled = isEnable
    End Sub

    Public WriteOnly Property CanCalibration() As Boolean
        Set(ByVal Value As Boolean)
            If Me.InvokeRequired Then
                Me.Invoke(New DelegateBoolean(AddressOf CanCalibration_), Value)
            Else

                CanCalibration_(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs on the UI thread; only the calibration button is affected, not the rest of the menu.
    ''' </summary>
    Private Sub CanCalibration_(ByVal isOn As Boolean)
        btnCalibration.Enabled = isOn
    End Sub

    Public Sub WriteLogList(ByVal logMode As Short, ByVal logText As String)
        'logMode
        '1:Only write LogList
        '2:Not write LogList
        Const FUN_NAME As String = "WriteLogList"

        ' Locks on the constant function-name string, so every caller shares one lock and file
        ' appends from different threads never interleave.
        System.Threading.Monitor.Enter(FUN_NAME)

        Try
            ' logMode 2 entries are dropped while LogListMode is 1. Exit Sub inside the Try still
            ' runs the Finally, so the lock is released.
            If logMode = 2 And g_Setting.LogListMode = 1 Then Exit Sub
            Dim Msg As String
            Dim nowStr As String = Format(Now, "G")

            ' Indents by (logMode - 1) * 2 spaces after the timestamp: mode 1 gives no indent and
            ' mode 2 gives two spaces, so detail lines sit under normal ones.
            Msg = nowStr & " " & "".PadRight((logMode - 1) * 2) & logText
            ' BeginInvoke posts the list update without waiting, so a worker thread holding the
            ' lock is never blocked on the UI thread.
            BeginInvoke(New DelegateStr(AddressOf WriteLogList_), Msg)
            m_lastlogText = logText


            'Save to file
            If g_Setting.LogListSaveFile = True Then
                ' Format(Now, "s") yields the sortable yyyy-MM-ddTHH:mm:ss form. The first 10
                ' characters with the dashes removed give yyyyMMdd, so each day appends to its own
                ' BRAVANIAyyyyMMdd.log under the log folder.
                Dim FilePath As String = StartupDirectory & "\" & "log\BRAVANIA" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                ' FileMode.Append creates the file if it is missing and otherwise adds to its end.
                Dim fs As FileStream = New FileStream(FilePath, FileMode.Append)
                Dim sw As StreamWriter = New StreamWriter(fs, System.Text.Encoding.Default)
                sw.WriteLine(Msg)
                sw.Close()
            End If

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception

        Finally
            ' Any failure in formatting or file writing is swallowed above, so logging never
            ' raises into the caller.
            System.Threading.Monitor.Exit(FUN_NAME)
        End Try

    End Sub

    Private Sub WriteLogList_(ByVal logText As String)
        lstLog.BeginUpdate()
        Dim Index As Integer = lstLog.Items.Add(logText)
        ' Selecting the new row scrolls the list to it only when auto-scroll is ticked.
        If mniAutoScroll.Checked = True Then
            lstLog.SelectedIndex = Index
        End If

        ' One old row is removed per added row, which keeps the list at LogListRows entries once
        ' it is full.
        If lstLog.Items.Count > g_Setting.LogListRows Then
            lstLog.Items.RemoveAt(0)
        End If
        lstLog.EndUpdate()
        lstLog.Refresh()

    End Sub

    '停止該站動作(如CALIBRATION Cancel)
    Public Sub StopThread()
        If InvokeRequired Then
            Invoke(New DelegateNone(AddressOf StopThread_))
        Else
            StopThread_()
        End If

    End Sub

    ''' <summary>
    ''' The order matters: the COM check thread is stopped first, the prior Status is captured
    ''' before it is overwritten with CANCEL, and StartThread in the Finally runs whatever happens.
    ''' </summary>
    Private Sub StopThread_()
        Dim pcs As BaseCradle
        Dim Status As EnumStatus
        Try
            Dim logstr As String = ""
            Dim oldBRAVANIASimpleStatus As BaseCradle.EnumBRAVANIASimpleStatus

            ' Waits for g_comm_ok before aborting, so the COM check thread is not cut off
            ' mid-exchange. DoEvents keeps the UI pumping while this runs on the UI thread.
            If Not m_COMCheckThread Is Nothing AndAlso m_COMCheckThread.ThreadState <> Threading.ThreadState.Stopped Then
                While Not g_comm_ok
                    Thread.Sleep(10)
                    Application.DoEvents()
                End While
                m_COMCheckThread.Abort()
            End If

            '聲明目前處於取消狀態
            Status = Me.Status
            Me.Status = EnumStatus.CANCEL

            '取出該站(指定插座上的cradle)舊狀態
            oldBRAVANIASimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.Standby

            If Status = EnumStatus.BUMP Then
                g_Cradles(0).CancelBump()          'Cancel 簡化版
                ' m_NeedResult records which operation was cancelled for later result handling.
                m_NeedResult = Status
                oldBRAVANIASimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.BumpTest
                For Each pcs In g_Cradles
                    If Not pcs.Device Is Nothing Then
                        ' Clears any pending auto flag that would restart a bump-related step.
                        ' Devices parked in BumpStandby get their cradle set back to Standby.
                        If pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.DOWNLOAD OrElse pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.ALARMCHECK OrElse pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.BUMP Then pcs.Device.PendingAutoFlag = 0 '2008.07.31 強制
                        If pcs.Device.Status = BaseDevice.EnumControl.BumpStandby Then
                            pcs.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                        End If
                    End If
                Next

                logstr = g_ClsAppMessage.GetMessage("Message104")

            ElseIf Status = EnumStatus.CALIBRATION Then
                g_Cradles(0).CancelCalibration()
                m_NeedResult = Status
                oldBRAVANIASimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.Calibration
                For Each pcs In g_Cradles
                    If Not pcs.Device Is Nothing Then
                        ' Same reset as the bump case, limited to the alarm-check and calibration
                        ' flags and to devices in CalibrationStandby.
                        If pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.ALARMCHECK OrElse pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.CALIBRATION Then pcs.Device.PendingAutoFlag = 0 '2008.07.31 強制
                        If pcs.Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                            pcs.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                        End If
                    End If
                Next

                logstr = g_ClsAppMessage.GetMessage("Message102")

            ElseIf Status = EnumStatus.ALARMCHECK Then
                g_Cradles(0).CancelAlarmCheck()
                m_NeedResult = Status
                oldBRAVANIASimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.AlarmCheck
                For Each pcs In g_Cradles
                    If Not pcs.Device Is Nothing Then
                        ' Only the alarm-check pending flag is cleared here.
                        If pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.ALARMCHECK Then pcs.Device.PendingAutoFlag = 0 '2008.07.31 強制
                        If pcs.Device.Status = BaseDevice.EnumControl.AlarmCheckStandby Then
                            pcs.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                        End If
                    End If
                Next

                logstr = g_ClsAppMessage.GetMessage("Message661")

            ElseIf Status = EnumStatus.DOWNLOAD Then
                ' The fast download cancel applies only when the first cradle is a BRAVANIA-6000
                ' that started a fast download. Every other case uses the ordinary cancel on the
                ' same slave list.
                If g_Cradles(0).Model = "BRAVANIA-6000" AndAlso CType(g_Cradles(0), CradleGX6000).isStartDownloadFast Then
                    CType(g_Cradles(0), CradleGX6000).CancelDownloadFast(g_Cradles(0).m_Slaves)
                Else
                    g_Cradles(0).CancelDownload(g_Cradles(0).m_Slaves)
                End If

                For Each pcs In g_Cradles
                    If Not pcs.Device Is Nothing Then
                        ' Only devices that were downloading are reset. Other devices keep their
                        ' current control state.
                        If pcs.Device.Status = BaseDevice.EnumControl.Download Then
                            pcs.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                            pcs.Device.Control = BaseDevice.EnumControl.Standby

                            ' Tests the NOAUTO bit and subtracts it only when it is set, so the
                            ' remaining value can be compared to a single auto flag below. For
                            ' example, NOAUTO plus CALIBRATION leaves CALIBRATION.
                            If pcs.Device.PendingAutoFlag And BaseDevice.EnumAutoFlag.NOAUTO Then
                                pcs.Device.PendingAutoFlag = pcs.Device.PendingAutoFlag - BaseDevice.EnumAutoFlag.NOAUTO
                            End If
                            ' A remaining pending flag sends the device to the matching standby
                            ' state, and intTmp keeps the status it had before. With no flag left,
                            ' the device simply returns to Standby.
                            If pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.BUMP Then
                                pcs.Device.intTmp = pcs.Device.Status
                                pcs.Device.Control = BaseDevice.EnumControl.BumpStandby
                            ElseIf pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.CALIBRATION Then
                                pcs.Device.intTmp = pcs.Device.Status
                                pcs.Device.Control = BaseDevice.EnumControl.CalibrationStandby
                            ElseIf pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.ALARMCHECK Then
                                pcs.Device.intTmp = pcs.Device.Status
                                pcs.Device.Control = BaseDevice.EnumControl.AlarmCheckStandby
                            ElseIf pcs.Device.PendingAutoFlag = BaseDevice.EnumAutoFlag.DOWNLOAD Then
                                pcs.Device.intTmp = pcs.Device.Status
                                pcs.Device.Control = BaseDevice.EnumControl.BumpStandby
                            Else
                                pcs.Device.Control = BaseDevice.EnumControl.Standby
                            End If

                        End If
                    End If
                Next


            ElseIf Status = EnumStatus.BRAVANIA_DOWNLOAD Then

                ' Only the master-side download is cancelled here; device states are left
                ' untouched.
                If g_Cradles(0).Model = "BRAVANIA-6000" AndAlso CType(g_Cradles(0), CradleGX6000).isStartDownloadFast Then
                    CType(g_Cradles(0), CradleGX6000).CancelDownloadFast(g_Cradles(0).m_Slaves)
                Else
                    g_Cradles(0).CancelDownload(g_Cradles(0).m_Slaves)
                End If

            ElseIf Status = EnumStatus.GETPARAMETER Then
                For Each pcs In g_Cradles
                    If Not pcs.Device Is Nothing Then
                        ' Devices reading parameters are returned to Standby; no cradle-level
                        ' cancel is issued.
                        If pcs.Device.Status = BaseDevice.EnumControl.GetParameter Then
                            pcs.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                            pcs.Device.Control = BaseDevice.EnumControl.Standby
                        End If
                    End If
                Next

            End If

            ' logstr is set only for bump, calibration and alarm check, so only those
            ' cancellations are logged, through the Message571 template.
            If Not logstr = "" Then
                logstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), logstr, "", "")
                WriteLogList(1, logstr)
            End If

            ' Restores the idle UI: menu enabled, command panel shown, device list refreshed, and
            ' both panels returned to the default colour.
            EnableMenu(True)
            CommandEnable(0)
            RefreshDeviceList()
            pnlCommand.BackColor = SystemColors.Control
            pnlCancel.BackColor = SystemColors.Control

            ' Clears the port signal and selects sigSolenoid1 as the only active solenoid after
            ' the cancel.
            SetPortSignal = False
            ExclusiveSolenoid("sigSolenoid1")

            If oldBRAVANIASimpleStatus <> BaseCradle.EnumBRAVANIASimpleStatus.Standby Then
                ' Polls the master controller every 500 ms until no cradle that has a device still
                ' reports the cancelled simple status. In this path Status is left at CANCEL
                ' rather than set to STANDBY here.
                While True
                    g_Cradles(0).MasterControlerStatusRead()
                    Dim tmpBoo As Boolean = True
                    Dim u As Integer
                    For u = 0 To g_Cradles.Count - 1
                        If Not g_Cradles(u).Device Is Nothing Then
                            ' The slot's raw local status is passed as an "&H" hex literal string
                            ' and compared with the state that was cancelled. Any match keeps the
                            ' loop running.
                            If g_Cradles(u).SimpleLocalStatus("&H" & g_Cradles(0).MasterControler.Status.LocalStatus(u)) = oldBRAVANIASimpleStatus Then
                                tmpBoo = False
                                Exit For
                            End If
                        End If
                    Next
                    If tmpBoo Then Exit While

                    Application.DoEvents()
                    System.Threading.Thread.Sleep(500)
                End While
            Else
                Me.Status = EnumStatus.STANDBY
            End If


        Catch Thread As Threading.ThreadAbortException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Abort")
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' StartThread runs after success, a swallowed exception or a thread abort alike.
            StartThread()
        End Try
    End Sub

    Friend Sub CommandEnable(ByVal type As Short)
        'type = 0: Show command panel
        'type = 1 : show cancel panel
        'type = -1: Disable command panel
        'type = -2: Disable cancel panel

        If InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf CommandEnable_), type)
        Else
            CommandEnable_(type)
        End If

    End Sub

    ''' <summary>
    ''' Four modes are handled; any other value leaves the panels and buttons unchanged. Modes -1
    ''' and -2 keep a panel visible but disabled, so it can be seen but not used.
    ''' </summary>
    Private Sub CommandEnable_(ByVal type As Short)

        If type = 0 Then
            pnlCancel.Visible = False
            pnlCancel.Enabled = False
            pnlCommand.Visible = True
            pnlCommand.Enabled = True

            btnBRAVANIA.Enabled = True
            btnCylinders.Enabled = True
            m_CylindersEnabled = True

        ElseIf type = 1 Then
            pnlCancel.Visible = True
            pnlCancel.Enabled = True
            pnlCommand.Visible = False
            pnlCommand.Enabled = False

            btnBRAVANIA.Enabled = False
            btnCylinders.Enabled = False
            m_CylindersEnabled = False

        ElseIf type = -1 Then
            pnlCancel.Visible = False
            pnlCancel.Enabled = False
            pnlCommand.Visible = True
            pnlCommand.Enabled = False

            btnBRAVANIA.Enabled = False
            btnCylinders.Enabled = False
            m_CylindersEnabled = False

        ElseIf type = -2 Then
            pnlCancel.Visible = True
            pnlCancel.Enabled = False
            pnlCommand.Visible = False
            pnlCommand.Enabled = False

            btnBRAVANIA.Enabled = False
            btnCylinders.Enabled = False
            m_CylindersEnabled = False

        End If

    End Sub

    Private Sub StatusButtonText(ByVal type As Short)
        'type = 1 : Finish
        'type = 2 : always show result

        If InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf StatusButtonText_), type)
        Else
            StatusButtonText_(type)
        End If

    End Sub

    ''' <summary>
    ''' A throwaway frmStatus exists only to supply its Type for the owned-form lookup and is
    ''' disposed straight away. When no status form is open, nothing changes.
    ''' </summary>
    Private Sub StatusButtonText_(ByVal type As Short)

        Dim frmTmp As New frmStatus
        Dim frm As frmStatus = g_ClsOther.GetOwnedFormByType(Me, frmTmp.GetType)
        frmTmp.Dispose()
        frmTmp = Nothing
        Dim str As String
        If Not frm Is Nothing Then
            ' Picks the OK button caption: type 1 uses String100, type 2 uses String102, and
            ' anything else uses String099.
            If type = 1 Then
                str = g_ClsAppMessage.GetMessage("String100")
            ElseIf type = 2 Then
                str = g_ClsAppMessage.GetMessage("String102")
            Else
                str = g_ClsAppMessage.GetMessage("String099")
            End If
            frm.btnOK.Text = str
            frm.Refresh()
        End If

    End Sub

    Private Sub ShowResult(ByVal Value As Short)
        If InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf ShowResult_), Value)
        Else
            ShowResult_(Value)
        End If
    End Sub

    ''' <summary>
    ''' Reuses an already owned status form when there is one; otherwise the new instance becomes an
    ''' owned form and is shown. Either way, the form then shows the result for Value.
    ''' </summary>
    Private Sub ShowResult_(ByVal Value As Short)

        Dim frmTmp As New frmStatus
        Dim frm As frmStatus = g_ClsOther.GetOwnedFormByType(Me, frmTmp.GetType)
        If frm Is Nothing Then
            AddOwnedForm(frmTmp)
            frmTmp.Show()
            frmTmp.RefreshResult(Value)
        Else
            frmTmp.Dispose()
            frmTmp = Nothing
            frm.Visible = True
            ' A minimized status form is restored so the result is actually visible.
            If frm.WindowState = FormWindowState.Minimized Then frm.WindowState = FormWindowState.Normal
            frm.Show()
            frm.RefreshResult(Value)
        End If

        ' While a result is displayed, the command panel stays visible but disabled and the main
        ' form cannot be minimized.
        CommandEnable(-1)
        MinimizeBox = False

    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then
            RefreshDeviceList()
        ElseIf e.KeyCode = Keys.F1 Then

        ElseIf e.KeyCode = Keys.Delete Then

            DeleteDevice()

        ElseIf e.KeyCode = Keys.F12 Then

            ' Database compaction is allowed only while idle or with polling stopped, and only
            ' when checkStatus finds no bump or calibration in progress.
            If Not Status = EnumStatus.STANDBY And Not Status = EnumStatus.POLLING_STOPPED Then Exit Sub

            ' The two cradle status values are added together and passed to checkStatus as one
            ' combined argument.
            If checkStatus(BaseCradle.EnumStatus.BUMP + BaseCradle.EnumStatus.CALIBRATION) = True Then Exit Sub
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            g_ClsOther.CompactMDB(g_Setting.DataLocation, "")
            System.Windows.Forms.Cursor.Current = Cursors.Default

        ElseIf e.Alt And e.KeyCode = Keys.O Then 'Last State
            ShowDeviceForm(True)

        ElseIf e.Alt And e.KeyCode = Keys.E Then 'Engineering
            mniEdit_Click(sender, e)

        ElseIf e.Alt And e.KeyCode = Keys.G Then
            mniParameter_Click(sender, e)

        ElseIf e.Alt And e.KeyCode = Keys.D Then 'Download

            mniDownload_Click(sender, e)

        ElseIf e.Alt And e.KeyCode = Keys.L Then 'last parameter

            mniParameter_Click(sender, e)

        ElseIf e.Alt And e.KeyCode = Keys.C Then 'Clear
            mniClearLogs_Click(sender, e)

        ElseIf e.Alt And e.KeyCode = Keys.R Then
            ' Alt+R and Alt+B only recolour every row of the device list.
            Dim i As Integer
            For i = 0 To lvwDevice.Items.Count - 1
                lvwDevice.Items(i).BackColor = Color.LightGreen

            Next
        ElseIf e.Alt And e.KeyCode = Keys.B Then

            Dim i As Integer

            For i = 0 To lvwDevice.Items.Count - 1
                lvwDevice.Items(i).BackColor = Color.BlanchedAlmond

            Next

        ElseIf e.Alt And e.KeyCode = Keys.P Then 'Power Off
            mniPowerOff_Click(sender, e)

        ElseIf e.Shift And e.Control And e.KeyCode = Keys.D Then

            g_AppLog.Mode = AppLog.EnumLogMode.DEBUG
            g_Setting.LogListMode = 2
            WriteLogList(2, "Debug Mode")

        ElseIf e.Control And e.KeyCode = Keys.D Then

            g_AppLog.Mode = AppLog.EnumLogMode.DEBUG
            g_Setting.LogListMode = 1
            WriteLogList(1, "Debug Log")

        ElseIf e.Shift And e.Control And e.KeyCode = Keys.Q Then 'Cancel operation

            ' Cancels the current operation, then pumps messages until Status is STANDBY before
            ' forcing a density read on every cradle that has a device.
            StopThread()
            While g_MainForm.Status <> EnumStatus.STANDBY
                Thread.Sleep(100)
                Application.DoEvents()
            End While

            Dim i As Integer
            Dim J As Integer
            For i = 0 To g_Cradles.Count - 1
                Try
                    WriteLogList(2, "Force DN Check")
                    Dim pcs As BaseDevice
                    pcs = g_Cradles(i).Device
                    If Not pcs Is Nothing Then J = pcs.NowDensityValueRead()
                Finally
                End Try
            Next

        ElseIf e.Shift And e.Control And e.KeyCode = Keys.R Then

            ' "Release Mode" is written as a mode-2 line before LogListMode becomes 1, so it
            ' appears only if detail lines were being shown beforehand.
            lstLog.Items.Clear()
            WriteLogList(2, "Release Mode")
            g_AppLog.Mode = AppLog.EnumLogMode.RELEASE
            g_Setting.LogListMode = 1

        ElseIf e.Shift And e.Control And e.KeyCode = Keys.N Then

            ' Same as Release Mode, except LogListMode 2 keeps detail lines visible afterwards.
            lstLog.Items.Clear()
            WriteLogList(2, "(Release Mode)")
            g_AppLog.Mode = AppLog.EnumLogMode.RELEASE
            g_Setting.LogListMode = 2

        ElseIf e.Shift And e.Control And e.KeyCode = Keys.P Then
            ' Shift+Ctrl+P and Shift+Ctrl+S only write a log line, and only in debug mode.
            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then WriteLogList(2, "Polling Enabled")
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.S Then
            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then WriteLogList(2, "Polling Disabled")
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.C Then 'Command Complete
            ' Shift+Ctrl+C, T and A open the result display with values 1, 0 and 2.
            ShowResult(1)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.T Then
            ShowResult(0)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.A Then
            ShowResult(2)
        End If
    End Sub


End Class
