' Starts alarm-check and bump runs on docked devices from the main form, along with the helpers
' both use. Both starters follow the same path. They pick devices (all, the first, already queued,
' or those selected in lvwDevice), save each device's Status in intTmp, and set its Control to a
' standby value. They then encode the slots whose devices read that standby status into a
' ten-character mask and send it through g_Cradles(0), and afterwards count which devices can
' still act, log success, or roll devices back to Standby and, during an automatic run, possibly
' power the cradle off. COMCheckControl requests a state in m_COMCheckControl and waits for
' m_COMCheckStatus to match, while ComCheckStart runs ComCheck in an endless loop.
#Region "Imports statements"

Imports DockingPC2.General
Imports System.ComponentModel
Imports System.Threading

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Define variables"

#End Region

#Region "Define subs"

    ''' <summary>
    ''' Starts an alarm check. typ -1 queues every docked device without prompts; any other value
    ''' works on the lvwDevice selection after validation and two confirmations, and returns without
    ''' changing anything if a check fails or the user declines.
    ''' </summary>
    Private Sub StartAlarmCheck(ByVal typ As Integer)
        Dim tmpCradle As BaseCradle, tmpDevice As BaseDevice
        Dim intRtn As Integer
        Dim strRtn As String
        Dim answer As MsgBoxResult
        Dim arg As Short
        Dim strFreeSts As String
        Dim intSts As Integer, bSelected As Boolean
        Dim i As Object
        Dim cnt As Integer
        Dim iRet As Integer
        If typ = -1 Then
            For Each tmpCradle In g_Cradles
                tmpDevice = tmpCradle.Device
                If Not tmpDevice Is Nothing Then
                    ' Status is saved in intTmp before Control changes, so the previous state
                    ' stays available to code that restores it.
                    tmpDevice.intTmp = tmpDevice.Status
                    tmpDevice.Control = BaseDevice.EnumControl.AlarmCheckStandby
                End If
            Next
        Else
            ' With nothing selected the user is told and the method stops before any device is
            ' touched.
            If lvwDevice.SelectedItems.Count = 0 Then
                strRtn = g_ClsAppMessage.GetMessage("Message044")
                MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Every docked device is checked, not only the selected ones: if any cradle is already
            ' in a bump, calibration or alarm-check state, no new alarm check may start anywhere.
            For Each tmpCradle In g_Cradles
                tmpDevice = tmpCradle.Device
                If Not tmpDevice Is Nothing Then
                    If canNewAction(tmpDevice) = False Then
                        strRtn = g_ClsAppMessage.GetMessage("Message052")
                        MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If
            Next

            cnt = 0
            bSelected = False
            ' One selected row whose device can act is enough; rows whose serial number matches no
            ' device are ignored, and the loop stops at the first hit.
            For Each i In lvwDevice.SelectedItems
                tmpDevice = g_Cradles.DeviceBySerialNo(i.SubItems(chdSerialNo.Index).Text)
                If Not tmpDevice Is Nothing Then
                    If canAction(tmpDevice) Then
                        bSelected = True
                        Exit For
                    End If
                End If
            Next
            If bSelected = False Then
                strRtn = g_ClsAppMessage.GetMessage("Message076")
                MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The Yes/No question appears only when both sdcard(False) and the first cradle's
            ' SDcardSts are zero; a nonzero value on either skips it, and any answer other than
            ' Yes cancels.
            If Not (sdcard(False) <> 0 OrElse g_Cradles(0).SDcardSts <> 0) Then
                strRtn = g_ClsAppMessage.GetMessage("Message674") + vbCrLf + g_ClsAppMessage.GetMessage("Message675")
                answer = MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If answer <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If

            ' Final OK/Cancel confirmation; cancelling leaves every device unchanged because
            ' marking happens only after it.
            strRtn = g_ClsAppMessage.GetMessage("Message120")
            If MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OKCancel) <> DialogResult.OK Then
                Exit Sub
            End If

            For Each i In lvwDevice.SelectedItems
                tmpDevice = g_Cradles.DeviceBySerialNo(i.SubItems(chdSerialNo.Index).Text)
                If Not tmpDevice Is Nothing Then
                    If canAction(tmpDevice) Then
                        tmpDevice.intTmp = tmpDevice.Status
                        tmpDevice.Control = BaseDevice.EnumControl.AlarmCheckStandby
                    Else
                        ' Selected devices that cannot act are deselected so the list shows only
                        ' the devices actually queued.
                        i.Selected = False
                    End If
                End If
            Next i
        End If

        ' One character per slot at position SlaveNo, '1' for a queued device, and that cradle is
        ' set to Standby. Example: SlaveNo 3 gives Mid(s,1,2) "00" & "1" & Mid(s,4) "0000000" =
        ' "0010000000", still ten characters; SlaveNo 1 gives "" & "1" & "000000000".
        strFreeSts = "0000000000"
        For Each tmpCradle In g_Cradles
            If tmpCradle.Device IsNot Nothing Then
                If tmpCradle.Device.Status = BaseDevice.EnumControl.AlarmCheckStandby Then
                    tmpCradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                    strFreeSts = Mid(strFreeSts, 1, tmpCradle.SlaveNo - 1) & "1" & Mid(strFreeSts, tmpCradle.SlaveNo + 1)
                End If
            End If
        Next tmpCradle

        ' The whole mask goes through the first cradle only, which carries the request for every
        ' slot; a zero return counts as success below.
        arg = g_Cradles(0).StartAlarmCheck(strFreeSts)
        intSts = 0
        iRet = 0
        ' Queued devices that can no longer act go back to Standby and are counted in intSts; the
        ' rest are counted in iRet. PendingAutoFlag 4 is cleared on every queued device either
        ' way.
        For Each tmpCradle In g_Cradles
            If Not tmpCradle.Device Is Nothing Then
                If tmpCradle.Device.Status = BaseDevice.EnumControl.AlarmCheckStandby Then
                    If canAction(tmpCradle.Device) = False Then
                        tmpCradle.Device.Control = BaseDevice.EnumControl.Standby
                        intSts = intSts + 1
                    Else
                        iRet = iRet + 1
                    End If
                    If tmpCradle.Device.PendingAutoFlag = 4 Then
                        tmpCradle.Device.PendingAutoFlag = 0
                    End If
                End If
            End If
        Next tmpCradle

        ' Success needs both a zero return and at least one device still able to act. Example:
        ' three queued, one now busy gives intSts 1 and iRet 2, so the log line gets String524
        ' appended. arg is then reused as 1 for BackProcess_ui, run through Invoke, and
        ' m_ProcStartTime records when the check began.
        If arg = 0 And iRet > 0 Then
            If intSts > 0 Then
                strRtn = g_ClsAppMessage.GetMessage("Message662") & " " & g_ClsAppMessage.GetMessage("String524")
            Else
                strRtn = g_ClsAppMessage.GetMessage("Message662")
            End If
            WriteLogList(1, strRtn)

            Status = EnumStatus.ALARMCHECK
            m_ProcStartTime = Now

            arg = 1
            Invoke(New DelegateShort(AddressOf BackProcess_ui), arg)
            StatusButtonText(2)
        Else
            ' Failure path: queued devices return to Standby, and during an automatic run each
            ' also gets PowerOffWrite; iRetry counts docked devices that were not queued.
            Dim iRetry As Integer
            iRetry = 0
            For Each tmpCradle In g_Cradles
                If Not tmpCradle.Device Is Nothing Then
                    If tmpCradle.Device.Status = BaseDevice.EnumControl.AlarmCheckStandby Then
                        tmpCradle.Device.Control = BaseDevice.EnumControl.Standby
                        If g_AutoProcessIn Then
                            tmpCradle.Device.PowerOffWrite()
                        End If
                    Else
                        iRetry = iRetry + 1
                    End If
                End If
            Next
            strRtn = g_ClsAppMessage.GetMessage("Message664")
            WriteLogList(1, strRtn)
            ' An automatic run ends here; the cradle itself is powered off only when every docked
            ' device was part of this request (iRetry 0).
            If g_AutoProcessIn Then
                g_AutoProcessIn = False
                If iRetry = 0 Then
                    g_Cradles(0).CradlePowerOff()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Manual bump from the button: clearing g_AutoProcessIn first makes the failure path in
    ''' StartBump skip PowerOffWrite and CradlePowerOff, then the selection path (typ 0) runs. Any
    ''' exception is logged with its stack trace and shown as a generic error.
    ''' </summary>
    Private Sub btnBump_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBump.Click
        Try
            g_AutoProcessIn = False

            Call StartBump(0)

        Catch ex As Exception
            Dim strRtn As String
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strRtn = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' False when the device's cradle SimpleStatus is any of the six bump, calibration or
    ''' alarm-check states, running or standby; true otherwise. Callers apply it to every docked
    ''' device as a gate for the whole set.
    ''' </summary>
    Private Function canNewAction(ByVal dev As BaseDevice) As Boolean
        Select Case dev.Cradle.SimpleStatus
            Case BaseCradle.EnumBRAVANIASimpleStatus.BumpTest
                canNewAction = False
            Case BaseCradle.EnumBRAVANIASimpleStatus.BumpStandby
                canNewAction = False
            Case BaseCradle.EnumBRAVANIASimpleStatus.Calibration
                canNewAction = False
            Case BaseCradle.EnumBRAVANIASimpleStatus.CalStandby
                canNewAction = False
            Case BaseCradle.EnumBRAVANIASimpleStatus.AlarmCheckStandby
                canNewAction = False
            Case BaseCradle.EnumBRAVANIASimpleStatus.AlarmCheck
                canNewAction = False
            Case Else
                canNewAction = True
        End Select
    End Function

    ''' <summary>
    ''' A device can act only when BusyState reports it not busy and its cradle's SubStatus is not
    ''' CapError.
    ''' </summary>
    Private Function canAction(ByVal dev As BaseDevice) As Boolean
        canAction = IIf(BusyState(dev), False, True)

        If canAction Then
            If dev.Cradle.SubStatus = BaseCradle.EnumBRAVANIASubStatus.CapError Then
                canAction = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Starts a bump test. typ 1 queues only the first cradle's device, -1 all docked devices, -2
    ''' skips queuing and sends whatever devices already read BumpStandby as an automatic bump, and
    ''' any other value (0 from the button) uses the lvwDevice selection with validation and the
    ''' inlet mapping dialog.
    ''' </summary>
    Private Sub StartBump(ByVal typ As Integer)
        Dim tmpCradle As BaseCradle, tmpDevice As BaseDevice
        Dim intRtn As Integer = 0
        Dim strRtn As String
        Dim answer As MsgBoxResult
        Dim arg As Short
        Dim strFreeSts As String
        Dim intSts As Integer, bSelected As Boolean
        Dim autoType As Integer
        Dim i As Object
        Dim frmMap As frmInletDeviceMap
        Dim j As Object
        Dim iRet As Integer
        Dim iRetry As Integer


        If typ = 1 Then
            tmpDevice = g_Cradles(0).Device
            tmpDevice.intTmp = tmpDevice.Status
            tmpDevice.Control = BaseDevice.EnumControl.BumpStandby
        ElseIf typ = -1 Then
            For Each tmpCradle In g_Cradles
                tmpDevice = tmpCradle.Device
                If Not tmpDevice Is Nothing Then
                    tmpDevice.intTmp = tmpDevice.Status
                    tmpDevice.Control = BaseDevice.EnumControl.BumpStandby
                End If
            Next
        ElseIf typ = -2 Then
            ' Jumps straight to building the mask; autoType below is set only for this case.
            GoTo bp
        Else
            If lvwDevice.SelectedItems.Count = 0 Then
                strRtn = g_ClsAppMessage.GetMessage("Message044")
                MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            For Each tmpCradle In g_Cradles
                tmpDevice = tmpCradle.Device
                If Not tmpDevice Is Nothing Then
                    If canNewAction(tmpDevice) = False Then
                        strRtn = g_ClsAppMessage.GetMessage("Message052")
                        MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If
            Next

            bSelected = False
            For Each i In lvwDevice.SelectedItems
                tmpDevice = g_Cradles.DeviceBySerialNo(i.SubItems(chdSerialNo.Index).Text)
                If Not tmpDevice Is Nothing Then
                    If canAction(tmpDevice) Then
                        bSelected = True
                        Exit For
                    End If
                End If
            Next
            If bSelected = False Then
                strRtn = g_ClsAppMessage.GetMessage("Message076")
                MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If Not (sdcard(False) <> 0 OrElse g_Cradles(0).SDcardSts <> 0) Then
                strRtn = g_ClsAppMessage.GetMessage("Message674") & vbCrLf & g_ClsAppMessage.GetMessage("Message675")
                answer = MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If answer <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If

            ' Marking happens before the mapping dialog opens, so a cancelled dialog must undo it,
            ' which the Cancel branch does from intTmp.
            For Each j In lvwDevice.SelectedItems
                tmpDevice = g_Cradles.DeviceBySerialNo(j.SubItems(chdSerialNo.Index).Text)
                If Not tmpDevice Is Nothing Then
                    If canAction(tmpDevice) Then
                        tmpDevice.intTmp = tmpDevice.Status
                        tmpDevice.Control = BaseDevice.EnumControl.BumpStandby
                    Else
                        j.Selected = False
                    End If
                End If
            Next j

            ' The automatic COM check is stopped while the dialog is open; a timeout only shows
            ' Message576 and the dialog still opens.
            Try
                '先設定 COM Port 要不停止自動檢查
                answer = g_MainForm.COMCheckControl(False)
                If answer = False Then
                    strRtn = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                '顯示設定 Inlet - Device 對映的 Dialog
                frmMap = New frmInletDeviceMap

                ' On Cancel, devices still reading BumpStandby get their saved intTmp written back
                ' to Control, and the method exits without sending a bump.
                If frmMap.ShowDialog() = DialogResult.Cancel Then
                    For Each j In lvwDevice.SelectedItems
                        tmpDevice = g_Cradles.DeviceBySerialNo(j.SubItems(chdSerialNo.Index).Text)
                        If Not tmpDevice Is Nothing Then
                            If tmpDevice.Status = BaseDevice.EnumControl.BumpStandby Then
                                tmpDevice.Control = tmpDevice.intTmp
                            End If
                        End If
                    Next j

                    Exit Sub
                End If
            Finally
                ' Finally also runs on Cancel and on exceptions, so the dialog is disposed and the
                ' COM check restarted in those cases too.
                If frmMap IsNot Nothing Then
                    frmMap.Dispose()
                End If
                '開啟 COM Port 要不停止自動檢查
                answer = g_MainForm.COMCheckControl(True)
                If answer = False Then
                    strRtn = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(strRtn, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try

        End If

bp:     strFreeSts = "0000000000"
        For Each tmpCradle In g_Cradles
            If tmpCradle.Device IsNot Nothing Then
                If tmpCradle.Device.Status = BaseDevice.EnumControl.BumpStandby Then
                    tmpCradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                    strFreeSts = Mid(strFreeSts, 1, tmpCradle.SlaveNo - 1) & "1" & Mid(strFreeSts, tmpCradle.SlaveNo + 1)
                End If
            End If
        Next tmpCradle

        ' autoType 0 means a manual bump; for typ -2 it is 2 when g_Setting.AutoBumpAllGas is set,
        ' otherwise 1.
        autoType = 0
        If typ = -2 Then
            autoType = IIf(g_Setting.AutoBumpAllGas, 2, 1)
        End If
        arg = g_Cradles(0).StartBump(strFreeSts, autoType)
        intSts = 0
        iRet = 0
        For Each tmpCradle In g_Cradles
            If Not tmpCradle.Device Is Nothing Then
                If tmpCradle.Device.Status = BaseDevice.EnumControl.BumpStandby Then
                    If canAction(tmpCradle.Device) = False Then
                        tmpCradle.Device.Control = BaseDevice.EnumControl.Standby
                        intSts = intSts + 1
                    Else
                        iRet = iRet + 1
                    End If

                    ' Flags 2, 4 and 16 are cleared and AutoBumpProcDone set for every queued
                    ' device, whether or not it could still act.
                    If tmpCradle.Device.PendingAutoFlag = 2 OrElse tmpCradle.Device.PendingAutoFlag = 4 OrElse tmpCradle.Device.PendingAutoFlag = 16 Then
                        tmpCradle.Device.PendingAutoFlag = 0
                        tmpCradle.Device.AutoBumpProcDone = True
                    End If
                End If
            End If
        Next tmpCradle

        ' Unlike the alarm check, success here only writes the log; Status and BackProcess_ui are
        ' left alone.
        If arg = 0 And iRet > 0 Then
            If intSts > 0 Then
                strRtn = g_ClsAppMessage.GetMessage("Message065") & " " & g_ClsAppMessage.GetMessage("String524")
            Else
                strRtn = g_ClsAppMessage.GetMessage("Message065")
            End If
            WriteLogList(1, strRtn)
        Else
            ' Same rollback as the alarm check: queued devices return to Standby, get
            ' PowerOffWrite during an automatic run, and the first cradle is powered off only if
            ' iRetry stays 0.
            iRetry = 0
            For Each tmpCradle In g_Cradles
                If Not tmpCradle.Device Is Nothing Then
                    If tmpCradle.Device.Status = BaseDevice.EnumControl.BumpStandby Then
                        tmpCradle.Device.Control = BaseDevice.EnumControl.Standby
                        If g_AutoProcessIn Then
                            tmpCradle.Device.PowerOffWrite()
                        End If
                    Else
                        iRetry = iRetry + 1
                    End If
                End If
            Next
            strRtn = g_ClsAppMessage.GetMessage("Message649")
            WriteLogList(1, strRtn)
            If g_AutoProcessIn Then
                g_AutoProcessIn = False
                If iRetry = 0 Then
                    g_Cradles(0).CradlePowerOff()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' True if any cradle's CradleStatus has the same numeric value as sts; both sides are
    ''' converted to Integer, so only the number is compared. An empty g_Cradles gives False.
    ''' </summary>
    Function checkStatus(ByVal sts As BaseCradle.EnumStatus) As Boolean
        Dim intI As Integer
        Dim objItem As BaseCradle

        checkStatus = False

        For Each objItem In g_Cradles
            If CType(objItem.CradleStatus, Integer) = CType(sts, Integer) Then
                checkStatus = True
                Exit For
            End If
        Next objItem

    End Function

    '============================================================================================================================
    'Description:           Com port 要不停止自動檢查(target) 
    'parameter:             True 要自動檢查, False 要停止自動檢查
    '=============================================================================================================================
    Friend Function COMCheckControl(ByVal bl As Boolean) As Boolean
        '要求所有的 COM Port 停止自動檢查
        m_COMCheckControl = bl

        ' Polls until m_COMCheckStatus equals the requested value, pumping the message queue with
        ' DoEvents and sleeping 10 ms each pass, so the form keeps handling events, including
        ' reentrant clicks, while it waits.
        Dim tmpTime As DateTime = Now

        Do While m_COMCheckStatus <> bl
            Application.DoEvents()
            Threading.Thread.Sleep(10)

            '等待超過一分鐘時脫離
            If tmpTime.AddMinutes(1) < Now Then
                Exit Do
            End If
        Loop

        ' True only if the requested state was reached; on timeout m_COMCheckControl still holds
        ' the requested value.
        If m_COMCheckStatus <> bl Then
            Return False
        Else
            Return True
        End If

    End Function

    '============================================================================================================================
    'Description:           COM port 自動檢查 
    '=============================================================================================================================
    Private Sub ComCheckStart()
        ' Runs ComCheck repeatedly with a 100 ms pause between passes; exceptions are logged and
        ' the loop continues, so it has no exit of its own.
        Do
            Try
                ComCheck()

            Catch ex1 As UnauthorizedAccessException
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "UnauthorizedAccessException")
            Catch ex2 As ThreadAbortException
                ' The runtime raises a ThreadAbortException again at the end of this catch block,
                ' so an aborted thread still leaves the loop after logging.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ThreadAbortException")
            Catch ex3 As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex3.Message + vbCrLf + ex3.StackTrace)
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, " ComCheckStart ")
            End Try

            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(100)
        Loop

    End Sub

#End Region

End Class
