' Runs the main form's device commands: download, clear logs, edit, power off, and calibration
' start, plus context-menu enabling, column sorting and the SD card indicator. Download and clear
' logs follow one path: the list view selection is matched to devices' IsSelected flags, with busy
' devices (by BusyState) dropped, the user confirms, and the chosen cradles are set to PCcontrol
' with a device Control value. The form's Status and m_ProcStartTime are then set and
' BackProcess_ui is invoked with mode 1. Power off follows the same path but does not drop busy
' devices. Every handler logs an exception and shows the generic Message000 box instead of letting
' it propagate.
Imports DockingPC2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

#End Region

#Region " Process State Management "
#End Region

#Region " Download Log "
    ''' <summary>
    ''' Queues a download for the selected, non-busy devices and passes a slave bitmask to Download.
    ''' </summary>
    Private Sub mniDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDownload.Click
        Try
            Dim strMessage As String
            Dim CradleChk As Boolean = False

            ' Cradle Check
            For Each lvi As ListViewItem In lvwDevice.Items
                ' DeviceBySerialNo returns Nothing when no device matches the row's serial number;
                ' such rows are deselected below.
                Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(lvi.SubItems(chdSerialNo.Index).Text)
                If lvi.Selected Then
                    If Not dev Is Nothing Then
                        ' A busy device is cleared in both the list and its IsSelected flag, so
                        ' the g_Cradles loop after the prompt skips it.
                        If Not BusyState(dev) Then
                            CradleChk = True
                            dev.IsSelected = True
                        Else
                            lvi.Selected = False
                            dev.IsSelected = False
                        End If
                    Else
                        lvi.Selected = False
                    End If
                Else
                    ' Unselected rows have their flag cleared so that IsSelected left over from an
                    ' earlier command cannot include them.
                    If Not dev Is Nothing Then
                        dev.IsSelected = False
                    End If
                End If
            Next
            ' If nothing usable was selected, the handler returns without asking the user.
            If CradleChk = False Then Exit Sub

            'Check if user really wants to send a download command
            strMessage = g_ClsAppMessage.GetMessage("Message586")
            If MessageBox.Show(strMessage, Application.ProductName, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If

            ' One character per slave number, 1 to 10; a selected cradle sets its position to "1".
            ' For SlaveNo 3: Mid(Slave,1,2)="00" & "1" & Mid(Slave,4)="0000000" gives
            ' "0010000000". The mask stays ten characters long only for SlaveNo 1 to 10.
            Dim Slave As String = "0000000000"

            For Each Cradle As BaseCradle In g_Cradles
                If Cradle.Device IsNot Nothing Then
                    If Cradle.Device.IsSelected Then
                        Cradle.Device.Control = BaseDevice.EnumControl.Download

                        Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        Slave = Mid(Slave, 1, Cradle.SlaveNo - 1) & "1" & Mid(Slave, Cradle.SlaveNo + 1)
                    End If
                End If
            Next
            Call Download(Slave)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the download on cradle 0 for the slaves marked in the mask. On success it logs each
    ''' device and starts background processing. On failure it returns the selected devices and
    ''' their cradles to Standby.
    ''' </summary>
    Private Sub Download(ByVal slaves As String)
        Dim strLog As String
        Dim iret As Short = -1
        Dim lMode As Short

        'GX6000 check
        If g_Cradles(0).Model = "BRAVANIA-6000" AndAlso g_Cradles(0).RomNumber.Read > "05620" Then
            ' Mode 1 asks the fast download to clear the device log after storing it, following
            ' the ClearLogAfterStored setting.
            Dim mode As Integer = IIf(g_Setting.ClearLogAfterStored, 1, 0)
            ' The cast requires cradle 0 to be a CradleGX6000 whenever its model reads "BRAVANIA-6000".
            iret = CType(g_Cradles(0), CradleGX6000).StartDownloadFast(slaves, mode)
        End If
        ' Falls back to StartDownload when the fast path was not tried or returned a nonzero
        ' result.
        If iret <> 0 Then
            iret = g_Cradles(0).StartDownload(slaves)
        End If

        If iret = 0 Then
            For Each Cradle As BaseCradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    ' Only devices that the click handler marked with Download are logged. On
                    ' failure, the selected devices that were given Download are reverted instead.
                    If Cradle.Device.Control = BaseDevice.EnumControl.Download Then
                        strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message587"), Trim(Cradle.Device.SerialNo), "", "")
                        WriteLogList(1, strLog)
                    End If
                End If
            Next
            Status = frmMain.EnumStatus.DOWNLOAD
            m_ProcStartTime = Now
            lMode = 1

            ' Me.Invoke runs BackProcess_ui on the form's UI thread with mode 1, the same mode the
            ' other commands use.
            Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), lMode)
        Else
            For Each Cradle As BaseCradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.IsSelected Then
                        Cradle.Device.Control = BaseDevice.EnumControl.Standby
                        Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                    End If
                End If
            Next
            strLog = g_ClsAppMessage.GetMessage("Message651")
            WriteLogList(1, strLog)
        End If
    End Sub
#End Region

#Region " Clear Log "
    ''' <summary>
    ''' Clears the data logs of the selected, non-busy devices. The selection check matches the
    ''' download handler's.
    ''' </summary>
    Private Sub mniClearLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniClearLogs.Click
        Try
            Dim strMessage As String
            Dim CradleChk As Boolean = False

            ' Cradle Check
            For Each lvi As ListViewItem In lvwDevice.Items
                Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(lvi.SubItems(chdSerialNo.Index).Text)
                If lvi.Selected Then
                    If Not dev Is Nothing Then
                        If Not BusyState(dev) Then
                            CradleChk = True
                            dev.IsSelected = True
                        Else
                            lvi.Selected = False
                            dev.IsSelected = False
                        End If
                    Else
                        lvi.Selected = False
                    End If
                Else
                    If Not dev Is Nothing Then
                        dev.IsSelected = False
                    End If
                End If
            Next

            If CradleChk = False Then Exit Sub

            'Check if user really wants to clear all logs
            strMessage = g_ClsAppMessage.GetMessage("Message590")
            If MessageBox.Show(strMessage, Application.ProductName, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If

            For Each Cradle As BaseCradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.IsSelected Then
                        ' The clear is executed on the device before its Control and cradle status
                        ' are set, all before background processing is started.
                        Cradle.Device.DataLogClearExec()
                        Cradle.Device.Control = BaseDevice.EnumControl.ClearLogs
                        Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                    End If
                End If
            Next

            strMessage = g_ClsAppMessage.GetMessage("Message666")
            WriteLogList(1, strMessage)

            Status = frmMain.EnumStatus.CLEARLOG
            m_ProcStartTime = Now

            Dim lMode As Short = 1
            Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), lMode)

            ' Unlike the download path, this command calls CommandEnable(-1) once background
            ' processing has been invoked.
            CommandEnable(-1)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region " Edit Log "
    ''' <summary>
    ''' Opens the device settings form for the first selected row. With no selection,
    ''' SelectedItems(0) throws and the generic error is shown.
    ''' </summary>
    Private Sub mniEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniEdit.Click
        Try
            Dim strMessage As String
            Dim strSerialNo As String = lvwDevice.SelectedItems(0).SubItems(chdSerialNo.Index).Text
            Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(strSerialNo)
            Dim frm As frmWaiting

            ' A serial number with no matching device gets its own message (Message070) instead of
            ' the generic one.
            If dev Is Nothing Then
                strMessage = g_ClsAppMessage.GetMessage("Message070")
                MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Flash Form Show
            frm = New frmWaiting()
            ' Owning the waiting form keeps it above the main form while it is shown.
            Me.AddOwnedForm(frm)
            frm.Show()
            frm.Dispose()

            ShowDeviceForm(False)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region " Power Off "
    ''' <summary>
    ''' Powers off the selected devices. Unlike download and clear logs, busy devices are not
    ''' filtered out here.
    ''' </summary>
    Private Sub mniPowerOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniPowerOff.Click
        Try
            Dim strMessage As String
            Dim CradleChk As Boolean = False

            ' Cradle Check
            For Each lvi As ListViewItem In lvwDevice.Items
                Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(lvi.SubItems(chdSerialNo.Index).Text)
                If lvi.Selected Then
                    If Not dev Is Nothing Then
                        CradleChk = True
                        dev.IsSelected = True
                    End If
                Else
                    If Not dev Is Nothing Then
                        dev.IsSelected = False
                    End If
                End If
            Next
            If CradleChk = False Then Exit Sub

            'Check if user really wants to Power Off
            strMessage = g_ClsAppMessage.GetMessage("Message588")
            If MessageBox.Show(strMessage, Application.ProductName, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If
            For Each Cradle As BaseCradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.IsSelected Then
                        ' Both the cradle and its device receive GoOff, so the cradle-level and
                        ' device-level controls agree.
                        Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        Cradle.Control = BaseCradle.EnumControl.GoOff
                        Cradle.Device.Control = BaseDevice.EnumControl.GoOff
                    End If
                End If
            Next

            Status = frmMain.EnumStatus.POWER_OFF
            m_ProcStartTime = Now

            Dim lMode As Short = 1
            Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), lMode)

            CommandEnable(-1)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region " Popup Menu "
    ''' <summary>
    ''' Rebuilds the context menu's enabled state each time it opens. Every item starts disabled,
    ''' and only the rules below enable one.
    ''' </summary>
    Private Sub mnuMain_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMain.Popup
        Try
            Dim state As Boolean = False
            Dim stdMode As Boolean = False
            Dim strCommPort, strSerialNo, strSamInterval As String
            Dim sdStatus As Boolean = False

            mniOpen.Enabled = False
            mniEdit.Enabled = False
            mniParameter.Enabled = False
            mniDownload.Enabled = False
            mniPowerOff.Enabled = False
            mniClearLogs.Enabled = False

            If lvwDevice.SelectedItems.Count = 0 Then Exit Sub

            ' In this loop an item is enabled if any selected row qualifies: a model other than
            ' BRAVANIA-6000 or BRAVANIA-5, and a COMM column other than "----" for the device
            ' commands.
            For index As Integer = lvwDevice.SelectedItems.Count - 1 To 0 Step -1
                ' Communication Port
                strCommPort = lvwDevice.SelectedItems(index).SubItems(chdCOMM.Index).Text

                ' ReadLog Mode
                If lvwDevice.SelectedItems(index).SubItems(chdModel.Index).Text <> "BRAVANIA-6000" And _
                    lvwDevice.SelectedItems(index).SubItems(chdModel.Index).Text <> "BRAVANIA-5" Then
                    mniOpen.Enabled = True

                    ' Device Settings
                    If strCommPort <> "----" Then
                        mniEdit.Enabled = True
                        mniClearLogs.Enabled = True
                        mniPowerOff.Enabled = True
                        mniDownload.Enabled = True
                        mniParameter.Enabled = True
                    End If
                End If

                If strCommPort <> "----" Then
                End If

                'DataLog
                strSamInterval = lvwDevice.SelectedItems(index).SubItems(chdSamInterval.Index).Text
                If strSamInterval = "-" Then
                    mniOpen.Enabled = False
                End If
            Next

            ' This loop only disables items, so the order of rows does not matter. Any device with
            ' unread parameters blocks Edit, and any busy device blocks every command.
            For index As Integer = lvwDevice.SelectedItems.Count - 1 To 0 Step -1
                ' Communication Port
                strCommPort = lvwDevice.SelectedItems(index).SubItems(chdCOMM.Index).Text

                strSerialNo = lvwDevice.SelectedItems(index).SubItems(chdSerialNo.Index).Text

                Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(strSerialNo)
                If Not dev Is Nothing Then
                    If Not dev.CompletelyReadParameters Then
                        mniEdit.Enabled = False
                    End If
                    If BusyState(dev) Then
                        mniOpen.Enabled = False
                        mniEdit.Enabled = False
                        mniPowerOff.Enabled = False
                        mniClearLogs.Enabled = False
                        mniDownload.Enabled = False
                        mniParameter.Enabled = False
                        If dev.Cradle.CradleStatus = 1 Then
                            stdMode = True
                        End If
                    End If
                End If
            Next

            ' Global overrides are applied last: the parameter-setting switch can block Edit, and
            ' any form Status other than STANDBY blocks every command.
            If g_Setting.CanDeviceParameterSetting = False Then
                mniEdit.Enabled = False
            End If

            If stdMode Then
            End If
            If Not Status = frmMain.EnumStatus.STANDBY Then
                mniOpen.Enabled = False
                mniEdit.Enabled = False
                mniPowerOff.Enabled = False
                mniClearLogs.Enabled = False
                mniDownload.Enabled = False
                mniParameter.Enabled = False
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Reports a device as busy unless its cradle is in Standby, or is in PCcontrol with the device
    ''' in one of the seven listed states. Any other cradle status counts as busy. dev.Cradle must
    ''' not be Nothing.
    ''' </summary>
    Public Function BusyState(ByVal dev As BaseDevice) As Boolean
        Dim ret As Boolean = False

        If dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby Then
            ret = False
        ElseIf dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol Then
            Select Case dev.Status
                Case BaseDevice.EnumStatus.Standby
                    ret = False
                Case BaseDevice.EnumStatus.Measuring
                    ret = False
                Case BaseDevice.EnumStatus.Logging
                    ret = False
                Case BaseDevice.EnumStatus.Measurerate
                    ret = False
                Case BaseDevice.EnumStatus.Calibrate
                    ret = False
                Case BaseDevice.EnumStatus.Readlog
                    ret = False
                Case BaseDevice.EnumStatus.GotoOFF
                    ret = False
                Case Else
                    ret = True
            End Select
        Else
            ret = True
        End If

        Return ret
    End Function

    Private Sub mniAutoScroll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniAutoScroll.Click
        mniAutoScroll.Checked = Not mniAutoScroll.Checked
    End Sub

    ''' <summary>
    ''' Toggles the sort direction of the clicked column. The current sorter is cast to
    ''' General.Comparer and indexed by the column, and the negated value goes to m_Comp.Sorter. If
    ''' the sorter is not a General.Comparer, the cast throws and the generic error is shown.
    ''' </summary>
    Private Sub lvwDevice_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwDevice.ColumnClick
        Try
            ' sender is used late-bound; BeginUpdate and EndUpdate keep the list from redrawing
            ' while it re-sorts.
            sender.BeginUpdate()
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, Not (CType(sender.ListViewItemSorter, General.Comparer)(e.Column)))
            sender.Sort()
            sender.EndUpdate()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region " Auto-Calibration Process "
    ''' <summary>
    ''' Starts calibration from the button with g_AutoProcessIn cleared first, then calls
    ''' StartCalibration(0).
    ''' </summary>
    Private Sub btnCalibration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalibration.Click
        Try
            g_AutoProcessIn = False

            StartCalibration(0)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region " SD Card Information "
    ''' <summary>
    ''' Reads the SD card status of cradle 0 and colours lblSD to match. Returns -9 when there are
    ''' no cradles, -1 when the COM check fails or an exception occurs, and otherwise the result of
    ''' SDcardStsRead.
    ''' </summary>
    Private Function sdcard(ByVal InComCheck As Boolean) As Integer

        Dim res As Integer
        Dim message As String
        Dim stdMode As Boolean

        If g_Cradles.Count = 0 Then
            Return -9
        End If
        Try
            ' When the caller has not done its own COM check, COMCheckControl(False) runs before
            ' the read and COMCheckControl(True) runs in Finally. Finally runs even after the
            ' early Return -1, so the second call happens on every path.
            If Not InComCheck Then
                stdMode = g_MainForm.COMCheckControl(False)
                If stdMode = False Then
                    message = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(message, Application.ProductName, _
                               MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Return -1
                End If
            End If

            res = g_Cradles(0).SDcardStsRead()
            If (res = 0) Then
                ' Only a successful read updates the colour. Status values other than 0 to 3 leave
                ' the label colour unchanged.
                Select Case (g_Cradles(0).SDcardSts())
                    Case 0
                        lblSD.BackColor = Color.LightGray
                    Case 1
                        lblSD.BackColor = Color.YellowGreen
                    Case 2
                        lblSD.BackColor = Color.Yellow
                    Case 3
                        lblSD.BackColor = Color.Red

                End Select
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            res = -1
        Finally
            If Not InComCheck Then
                stdMode = g_MainForm.COMCheckControl(True)
                If stdMode = False Then
                    message = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(message, Application.ProductName, _
                               MessageBoxButtons.OK, MessageBoxIcon.Stop)
                End If
            End If
        End Try
        Return res

    End Function

#End Region

End Class
