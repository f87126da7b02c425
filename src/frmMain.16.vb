' Handles several main-form jobs: checking active gas cylinders for expiry, opening the
' password-gated BRAVANIA configuration, asking selected devices for their parameters, working out
' the next automatic run time, and queuing automatic bump or calibration work for a device. The
' methods share state through globals such as g_Cradles(0), g_Setting, g_AutoProcessTime and the
' form's Status and m_AutoProcessTime. After the configuration dialog returns OK, setAutoDayTime
' recomputes the run time. CheckBumpAndCalibrationDate calls CheckCalibrationDate only when it has
' not just queued a bump, so one call queues at most one of the two.
Option Strict Off
Option Explicit On 

Imports System.Threading
Imports System.Data.OleDb
Imports System.IO
Imports DockingPC2.General
Imports System.Drawing.Printing

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'added below on 11/05/2010
    'added above on 11/05/2010

#Region "Header file member function"
#Region "    Member function Private"
#End Region

#Region "    Member function Public"
    ''' <summary>
    ''' Reads every active cylinder and logs one warning for each cylinder already expired
    ''' (Message051) or inside its notice window (Message634). It also leaves the earliest
    ''' expiration of all those cylinders in g_Setting.CylinderExpiration. Errors are logged and
    ''' shown, and the connection is closed in Finally on every path.
    ''' </summary>
    Friend Sub checkExpiration()
        Dim rs As System.Data.Common.DbDataReader
        Dim msg As String
        Dim sqlstring As String
        Dim openC As General.OleDbCon = Nothing
        Dim weeks As Short
        Try
            openC = New General.OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10) 'g_SysDataLocation
            sqlstring = "SELECT "
            sqlstring &= "CYLINDERNO,"
            sqlstring &= "NAME,"
            sqlstring &= "LOTNO,"
            sqlstring &= "EXPIRATION,"
            sqlstring &= "ACTIVE"
            sqlstring &= " FROM T_CYLINDER WHERE ACTIVE <> 0" & " ORDER BY CYLINDERNO"
            rs = openC.SelectSql(sqlstring)
            ' The notice period is counted in days because it is passed to AddDays. It comes from
            ' the first cradle, or from the global setting when no cradle exists. For example, an
            ' expiration on day 30 with a value of 14 starts the warning once day 16 has passed.
            weeks = 0
            If g_Cradles.Count = 0 Then
                weeks = g_Setting.CylinderWillExpireNotice
            Else
                weeks = g_Cradles(0).ExpiredNoticeDay
            End If

            ' Starting from g_MaxDate lets the loop keep a running minimum. If no row has an
            ' expiration, the setting stays at g_MaxDate.
            g_Setting.CylinderExpiration = g_MaxDate

            Do While rs.Read
                ' The column indexes follow the SELECT order: 3 is EXPIRATION and 1 is NAME. Rows
                ' with a null expiration are skipped completely and do not affect the minimum.
                If rs.GetValue(3) Is System.DBNull.Value = False Then
                    If Now > CDate(rs.GetValue(3)) Then
                        Call WriteLogList(General.EnumLogLevel.WARNING, _
                                          g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message051"), CStr(rs.GetValue(1)), "", ""))
                    Else
                        If Now > CDate(rs.GetValue(3)).AddDays(-weeks) Then
                            Call WriteLogList(General.EnumLogLevel.WARNING, _
                                              g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message634"), CStr(rs.GetValue(1)), "", ""))
                        End If
                    End If
                    ' Expired cylinders count toward the minimum too, so the stored date can
                    ' already be in the past.
                    If g_Setting.CylinderExpiration > CDate(rs.GetValue(3)) Then
                        g_Setting.CylinderExpiration = CDate(rs.GetValue(3))
                    End If
                End If
            Loop
            rs.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            If openC Is Nothing = False Then
                openC.Disconnect()
                openC = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "    Delegate"
    Public Delegate Sub DelegateBoolean(ByVal b As Boolean)
    Public Delegate Sub DelegateNone()
    ''' <summary>
    ''' Used with Invoke so that BackProcess_ui runs on the form's thread with a step number.
    ''' </summary>
    Public Delegate Sub DelegateShort(ByVal s As Short)
    Public Delegate Function DelegateSolenoidSignal(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
    Public Delegate Sub DelegateStr(ByVal s As String)
    Public Delegate Sub DelegateStr2(ByVal s1 As String, ByVal s2 As String)

    ''' <summary>
    ''' Values are numbered from 0 in declaration order, so Gx6k_2 is 12, after the Cx5 entries.
    ''' Inserting a member renumbers every member that follows it.
    ''' </summary>
    Private enum EnumDeviceImage as integer
        cradle6k
        cradle6k_e
        Gx6k_0
        Gx6k_1
        Gx6k_f
        Gx6k_e
        cradlecx5
        cradlecx5_e
        Cx5_0
        Cx5_1
        Cx5_f
        Cx5_e
        Gx6k_2
    End enum

    ''' <summary>
    ''' Only POWER_OFF and RESET have explicit values, and each later member counts up from 0.
    ''' Reordering the list changes their numeric values.
    ''' </summary>
    Public Enum EnumStatus As Integer
        POWER_OFF = -1
        RESET = 0
        STANDBY
        POLLING_STOPPED
        BUMP
        CALIBRATION
        DOWNLOAD
        CANCEL
        CLEARLOG
        DISCHARGE
        GETPARAMETER
        ALARMCHECK
        BRAVANIA_DOWNLOAD
        DATAREADING
        LOG
        SETTING
        CALIBRATIONPRINT
        BUMPPRINT
        ADJUSTMENT
        ANALOG
    End Enum

    ' WriteLogList modes: 2 is a detail line, shown only with LogListMode 2
    Public Enum LogType As Short
        Result = 2
    End Enum

    ' CommandEnable types: 0 shows the command panel
    Public Enum enumCommandMode As Short
        FREE_MODE = 0
    End Enum

    Private Structure PrintAttr
        Public Width As Single
        Public StrFormat As System.Drawing.StringFormat
    End Structure

    Private Structure StructureSolenoidInfo
        Public name As String
        Public solenoidNo As Integer
        Public gasBitNum As Long
        Public open As Integer
        Public experation As DateTime
        Public concentration() As Single
    End Structure

#End Region
#End Region


    ''' <summary>
    ''' When password protection is on, the handler refuses to run while the form owns any other
    ''' form. If a waiting dialog is already owned, it brings that dialog forward and does nothing
    ''' else. It then stops polling and asks for the password. Only after that does it open the
    ''' configuration dialog.
    ''' </summary>
    Private Sub btnBRAVANIA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBRAVANIA.Click
        '***************************************************************************
        '   Description: Check BRAVANIA
        '   Return: None
        '   Side effect: None
        '   Date: #12/28/2007#
        '***************************************************************************
        Dim leaveToStandby As Boolean = False
        Try
            Const allowOneOwnedForm As Integer = 0
            Dim msg As String
            Dim waitingDialog As Windows.Forms.Form
            Dim frmProgBar As Windows.Forms.Form

            Try
                Cursor.Current = Cursors.WaitCursor
                'Password protection of BRAVANIA.
                If g_Cradles(0).PasswordOnOff = General.EnumPasswordOnOff.ON Then
                    ' OwnedForms is an array whose upper bound is -1 when it is empty. Any single
                    ' owned form therefore triggers Message040.
                    If OwnedForms.GetUpperBound(0) >= allowOneOwnedForm Then
                        msg = g_ClsAppMessage.GetMessage("Message040")
                        MessageBox.Show(msg, Application.ProductName, _
                                            MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        Exit Sub
                    End If
                    waitingDialog = New frmWaiting
                    ' Try to find the frmWaiting.
                    frmProgBar = g_ClsOther.GetOwnedFormByType(Me, waitingDialog.GetType)

                    ' See if we found the frmWaiting form.
                    If frmProgBar Is Nothing Then
                        ' We did not find our waiting dialog. Add it.
                        Me.AddOwnedForm(waitingDialog)
                        waitingDialog.Show()
                    Else
                        waitingDialog.Dispose()
                        waitingDialog = Nothing
                        frmProgBar.Activate()
                        Exit Sub
                    End If
                    waitingDialog.Dispose()
                    waitingDialog = Nothing
                    ' Polling stops before the password dialog. The outer Finally puts Status back
                    ' to STANDBY on every exit from here on, including a cancelled password or an error.
                    leaveToStandby = True
                    Status = EnumStatus.POLLING_STOPPED

                    Dim drRtn As DialogResult
                    Dim PCTHWpassword As New frmPassword(g_Cradles(0).Password)
                    drRtn = PCTHWpassword.ShowDialog
                    If drRtn = Windows.Forms.DialogResult.Cancel Then ' Close the owner form
                        PCTHWpassword.Dispose()
                        Exit Sub
                    End If
                    PCTHWpassword.Dispose()
                End If
                ' Set on both the password path and the no-password path. The Finally therefore
                ' returns Status to STANDBY after the dialog even when polling was never stopped
                ' here.
                leaveToStandby = True
                Dim bravaniaConfig As New frmBRAVANIAConfig
                AddOwnedForm(bravaniaConfig)
                If bravaniaConfig.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The next automatic run time and the manual calibration button are refreshed
                    ' only after OK, since only then may the BRAVANIA settings have changed.
                    setAutoDayTime()
                    btnCalibration.Enabled = g_Cradles(0).ManualCal
                End If
                bravaniaConfig.Dispose()

            Catch ex As Exception
                ' The Finally still runs after this, so an error inside the dialog flow also
                ' restores STANDBY once the flag is set.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                msg = g_ClsAppMessage.GetMessage("Message000")
                MessageBox.Show(msg, Application.ProductName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try

        Finally
            ' Return to standby when leaving the BRAVANIA configuration.
            If leaveToStandby Then
                Status = EnumStatus.STANDBY
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Works in two passes over the device list. The first pass decides which devices take part and
    ''' records that in each device's IsSelected. After the user confirms, the second pass logs each
    ''' chosen device. Each chosen cradle is then switched to GetParameter under PC control.
    ''' </summary>
    Private Sub mniParameter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniParameter.Click

        '***************************************************************************
        '   Description:  handle Menu Item Parameter is clicked
        '   Return: None
        '   Side effect: None
        '   Date: #12/28/2007#
        '   Revised on 10/18/2010
        '***************************************************************************
        Dim msg As String
        Try

            Dim dev As BaseDevice
            Dim itemTmp As ListViewItem
            Dim cradle As BaseCradle
            Dim confirm As Boolean = False
            Dim stepNum As Short

            For Each itemTmp In lvwDevice.Items
                'Retrieve selected device
                dev = g_Cradles.DeviceBySerialNo(itemTmp.SubItems(chdSerialNo.Index).Text)

                If itemTmp.Selected Then
                    If dev Is Nothing = False Then
                        If BusyState(dev) = False Then

                            confirm = True
                            'added below on 11/03/2010
                            dev.IsSelected = True
                            'added above on 11/03/2010
                        Else
                            itemTmp.Selected = False
                            'added below on 11/03/2010
                            dev.IsSelected = False
                            'added above on 11/03/2010
                        End If
                    Else
                        itemTmp.Selected = False
                    End If
                Else
                    'added below on 11/03/2010
                    If dev Is Nothing = False Then
                        dev.IsSelected = False
                    End If
                    'added above on 11/03/2010
                End If
            Next

            ' confirm becomes true only when at least one selected row maps to a device that is
            ' not busy. Otherwise nothing happens, and no status change or message is shown.
            If confirm = False Then Exit Sub

            msg = g_ClsAppMessage.GetMessage("Message652")
            ' Cancelling here returns with the IsSelected flags from the first pass still set.
            If MessageBox.Show(msg, Application.ProductName, _
                                        MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            For Each itemTmp In lvwDevice.Items
                'Retrieve selected device
                dev = g_Cradles.DeviceBySerialNo(itemTmp.SubItems(chdSerialNo.Index).Text)

                If itemTmp.Selected Then
                    If dev Is Nothing = False Then
                        'modified below on 11/02/2010
                        If dev.IsSelected Then
                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message654"), Trim(dev.SerialNo), "", "")
                            Call WriteLogList(General.EnumLogLevel.WARNING, msg)
                        End If
                        'modified above on 11/02/2010
                    End If
                End If
            Next

            Status = EnumStatus.GETPARAMETER

            'added below on 11/05/2010
            m_ProcStartTime = Now
            'added above on 11/05/2010


            stepNum = 1
            ' Invoke is synchronous, so the UI update for step 1 finishes before any device's
            ' control is changed.
            Invoke(New DelegateShort(AddressOf BackProcess_ui), New Object() {stepNum})

            'modified below on 11/02/2010
            For Each cradle In g_Cradles
                If cradle.Device Is Nothing = False Then
                    If cradle.Device.IsSelected Then
                        'modified above on 11/02/2010
                        cradle.Device.Control = BaseDevice.EnumControl.GetParameter
                        cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                    End If
                End If
            Next

            RefreshDeviceList()

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub frmMain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Any mouse movement over the form sets this global flag.
        g_ConfirmExist = True
    End Sub

    ''' <summary>
    ''' Finds the next run time from the first cradle's AutoWeekly flags and AutoTime hour and
    ''' minute, and stores it in g_AutoProcessTime. If no character of AutoWeekly is "1", it stores
    ''' the far-future sentinel so that no run is scheduled. Any exception is swallowed, which
    ''' leaves the previous value in place.
    ''' </summary>
    Private Sub setAutoDayTime()
        Dim week(6) As Boolean
        Dim temp As Boolean
        Dim tempday As Integer
        Dim daystart As Integer
        Dim hour As Integer
        Dim minute As Integer
        Dim TodayDay As Integer
        Dim Time As DateTime
        Dim tempTime As DateTime
        Dim tempTime2 As DateTime
        Try
            If InStr(g_Cradles(0).AutoWeekly, "1") = 0 Then   ' No set auto processing
                g_AutoProcessTime = #12/31/9999#
            Else
                hour = g_Cradles(0).AutoTime.Data1
                minute = g_Cradles(0).AutoTime.Data2
                ' setup the prepare handle
                ' Fill up week array
                For daystart = 0 To 12 Step 2
                    ' The flags sit at character positions 1, 3, 5 and so on up to 13, one for
                    ' each day. daystart is always even, so daystart / 2 gives exact indexes 0 to
                    ' 6.
                    week(daystart / 2) = IIf(Mid(g_Cradles(0).AutoWeekly, daystart + 1, 1) = "1", True, False)
                Next
                ' DayOfWeek numbers Sunday as 0 and Saturday as 6, which matches the week array's
                ' order.
                TodayDay = CInt(Today.DayOfWeek())
                For daystart = TodayDay To 6
                    temp = week(daystart)
                    If temp = True Then
                        tempday = (daystart - TodayDay)
                        tempTime = Today.AddDays(tempday)
                        tempTime2 = tempTime.AddHours(hour)
                        Time = tempTime2.AddMinutes(minute)
                        ' The first flagged day from today through Saturday whose time is still
                        ' ahead wins. For example, with Monday and Wednesday flagged at 09:00 and
                        ' now Wednesday 10:00, today's slot has already passed.
                        If Time > Now Then
                            g_AutoProcessTime = Time
                            Exit Sub
                        Else
                            ' A flagged day whose slot has passed sets a tentative time one week
                            ' after today. That value is kept only if no later flagged day is
                            ' found.
                            tempTime = Today.AddDays(7)
                            tempTime2 = tempTime.AddHours(hour)
                            Time = tempTime2.AddMinutes(minute)
                            g_AutoProcessTime = Time
                        End If
                    End If
                Next

                For daystart = 0 To (TodayDay - 1)
                    temp = week(daystart)
                    If temp = True Then
                        ' 6 - TodayDay + 1 is the number of days to next Sunday, and daystart is
                        ' added to it. In the Wednesday example, Monday gives 3 + 1 + 1 = 5 days,
                        ' so next Monday at 09:00 replaces the tentative time.
                        tempday = (6 - TodayDay) + daystart + 1
                        tempTime = Today.AddDays(tempday)
                        tempTime2 = tempTime.AddHours(hour)
                        Time = tempTime2.AddMinutes(minute)
                        If Time > Now Then
                            g_AutoProcessTime = Time
                            Exit Sub
                        End If
                    End If
                Next daystart
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Queues an automatic bump for the device when one is due. Otherwise it hands over to the
    ''' calibration check with forAuto set to True. The bump interval comes from the device when its
    ''' BumpFunc reads 1, and from the global setting otherwise.
    ''' </summary>
    Friend Sub CheckBumpAndCalibrationDate(ByVal dev As BaseDevice)
        Dim iBumpTestInterval As Integer
        Dim dtBumpLeast As DateTime
        Dim openC As General.OleDbCon = Nothing

        ' Only ThreadAbortException is handled, and nothing is done with it. Any other exception
        ' passes to the caller.
        Try

            If dev.BumpFunc.Read = 1 Then
                iBumpTestInterval = dev.BumpInterval.Read
            Else
                iBumpTestInterval = g_Setting.BumpTestInterval
            End If
            dtBumpLeast = LeastBumpDate(dev.SerialNo)
            If dtBumpLeast <> #1/1/1900# Then
                ' A bump is due only if auto bump is enabled, has not already been done for this
                ' device, and the interval has run out since the last bump. For example, a 30-day
                ' interval with the last bump 31 days ago qualifies.
                If g_Setting.AutoBumpTest = True AndAlso dev.AutoBumpProcDone = False AndAlso Now > (dtBumpLeast.AddDays(iBumpTestInterval)) Then
                    'added below on 11/10/2010
                    'Auto bump and calibration test waits for the configured time.
                    m_AutoProcessTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                    'added above on 11/10/2010
                    dev.PendingAutoFlag = dev.PendingAutoFlag + 16
                    ' Keeps the device's status from before it is switched to BumpStandby. A bump
                    ' adds 16 to PendingAutoFlag, while a calibration adds 8.
                    dev.intTmp = dev.Status
                    dev.Control = BaseDevice.EnumControl.BumpStandby

                    dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                    ' Leaving here skips the calibration check, so a due bump takes precedence
                    ' over a due calibration.
                    Exit Sub
                End If
            End If
            Call CheckCalibrationDate(dev, True)
        Catch ex As System.Threading.ThreadAbortException

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Queues an automatic calibration only when forAuto is True, auto calibration is on and not
    ''' yet done, and a last calibration date exists. The interval must also have run out, unless
    ''' the every-time setting forces a calibration anyway. LeastCalDate is called before the Try,
    ''' so its exceptions always reach the caller.
    ''' </summary>
    Private Sub CheckCalibrationDate(ByVal dev As BaseDevice, ByVal forAuto As Boolean)
        Dim tempDate As DateTime

        tempDate = LeastCalDate(dev.SerialNo)
        Try
            If g_Setting.AutoCalibration = True AndAlso dev.AutoCalProcDone = False AndAlso tempDate <> #1/1/1900# Then
                ' For example, with a 90-day CalibrationInterval and a last calibration 91 days
                ' ago, the calibration is queued. With forAuto False, nothing is ever queued.
                If (Now > (tempDate.AddDays(dev.CalibrationInterval.Read)) OrElse g_Setting.AutoCalibrationEveryTime = True) AndAlso forAuto = True Then
                    'added below on 11/10/2010
                    'Auto bump and calibration test waits for the configured time.
                    m_AutoProcessTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                    'added above on 11/10/2010
                    dev.PendingAutoFlag = dev.PendingAutoFlag + 8
                    ' As with a bump, the previous status is saved and the start is delayed by
                    ' WaitingTimeForAutoProcess seconds before the control changes.
                    dev.intTmp = dev.Status
                    dev.Control = BaseDevice.EnumControl.CalibrationStandby

                    dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                End If
            End If
        Catch ex As System.Threading.ThreadAbortException

        Finally
        End Try

    End Sub

End Class
