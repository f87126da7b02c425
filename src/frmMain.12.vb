' Polls the USB bus for attached cradles, keeps the global g_Cradles collection in step with what
' is plugged in, and finishes any timed operation that the form's Status says is running. Each
' call starts by clearing Confirm on every known cradle, then sets it again for cradles whose port
' is still found, and ends by removing every cradle left unconfirmed, so one call is one
' mark-and-sweep pass. New ports are probed with FTDIisBRAVANIA and registered as a master plus
' its slaves, while known ports get their slave count and status refreshed. Status and
' m_ProcStartTime, set elsewhere, choose which completion branch runs once its delay has passed.
#Region "Imports Statements"

Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Timers
Imports Microsoft.Win32
Imports System.Threading
Imports System.Management

Imports DockingPC2.General
Imports DockingPC2.General.Win32API

Imports DockingPC2.General.Win32API_postMessage
Imports System.Runtime.InteropServices

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declare Constant,Varable"

#End Region

#Region "Properties"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns True when the pass removed no cradle, or at once when a new port is found while
    ''' m_COMCheckControl is False. Returns False when at least one cradle was dropped in the sweep.
    ''' If an exception escapes, it returns whatever bolTest held at that moment.
    ''' </summary>
    Private Function GetCommPort() As Boolean

        Dim Models As String = ""
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim g_strVID_CDM As String = ""
        Dim bolTest As Boolean = True
        Dim objWMIService As ManagementObjectSearcher
        Dim objItem As ManagementObject
        Dim aRegistry As RegistryKey
        Dim aStrKey As String = ""
        Dim astrValueNames() As String
        Dim aStrPortName As String
        Dim aCradles As Cradles
        Dim l As Integer
        Dim aCradleGX6000 As BaseCradle
        Dim aCradle As BaseCradle

        Try
            '-----Report Mark-----
            For Each aCradle In g_Cradles         '-- refresh the beat value
                aCradle.Confirm = False
                aCradle.Changed = False
            Next

            ' Each Win32_USBControllerDevice instance links a USB controller to a device. Only the
            ' Dependent reference string is used, to find devices whose identifier contains the
            ' fixed VID/PID substring.
            objWMIService = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_USBControllerDevice")
            For Each objItem In objWMIService.Get
                ' Upper-casing the reference string lets the InStr search below match regardless
                ' of how the identifier's letters are cased.
                Models = CStr(objItem("Dependent")).ToUpper()
                x = InStr(Models, "\VID_0403+PID_6001+")
                ' Compatible with USB-3000 and USB-4000
                If x Then
                    ' Keeps the text from the matched substring to the end of the reference, then
                    ' drops its last character. The remainder is used as the device's instance
                    ' path under the FTDIBUS enumeration key.
                    g_strVID_CDM = Mid(Models, x)
                    g_strVID_CDM = Mid(g_strVID_CDM, 1, Len(g_strVID_CDM) - 1)
                    aStrKey = "SYSTEM\CurrentControlSet\Enum\FTDIBUS\" & g_strVID_CDM & "\Device Parameters"
                End If

                If x Then
                    ' A missing key yields Nothing, and that device is skipped without error.
                    ' OpenSubKey opens the key read-only.
                    aRegistry = Registry.LocalMachine.OpenSubKey(aStrKey)

                    If aRegistry IsNot Nothing Then
                        astrValueNames = aRegistry.GetValueNames

                        For y = 0 To astrValueNames.GetUpperBound(0)
                            ' Only the value named PortName matters. Its data is the serial port
                            ' name that the cradle lookup and the probe are keyed on.
                            If astrValueNames(y) = "PortName" Then
                                aStrPortName = CStr(aRegistry.GetValue(astrValueNames(y)))
                                ' A Nothing result means this port has no cradle yet, so it must
                                ' be probed and registered. Otherwise the existing cradle is
                                ' refreshed.
                                aCradle = g_Cradles.CradleByPort(aStrPortName)
                                If aCradle Is Nothing Then
                                    If InStr(Models, "\VID_0403+PID_6001+") Then
                                        aCradles = New Cradles()
                                        ' When COM checking is switched off, the call returns True
                                        ' before probing. The sweep and the operation-completion
                                        ' checks are skipped for this call, and the registry key
                                        ' is left open.
                                        If Not m_COMCheckControl Then Return True

                                        ' FTDIisBRAVANIA fills aCradles for the port. On failure,
                                        ' Continue For moves on to the next value name of the same
                                        ' key, so the port is only retried on a later call.
                                        If Not FTDIisBRAVANIA(aStrPortName, aCradles) Then

                                            Continue For
                                        End If
                                        ' The master is always entry 0 with SlaveNo 1. It is
                                        ' confirmed before being added so the sweep later in this
                                        ' same call keeps it.
                                        aCradles(0).Confirm = True
                                        aCradles(0).DeviceID = g_strVID_CDM
                                        aCradles(0).SlaveNo = 1
                                        g_Cradles.Add(aCradles(0))
                                        aCradles(0).Control = BaseCradle.EnumControl.Standby
                                        LogMark()

                                        ' ReadCradle runs before ManualCal is used, so
                                        ' CanCalibration reflects the freshly read master.
                                        aCradles(0).ReadCradle()
                                        CanCalibration = CBool(aCradles(0).ManualCal)


                                        ' The clock write and the following setup calls run only
                                        ' once, when a master is first registered. Known cradles
                                        ' go through the refresh branch instead.
                                        aCradles(0).DateTimeWrite(Now)
                                        setAutoDayTime()
                                        SendCylinderExpiration()
                                        g_Setting.UpdateBRAVANIACurrentFile()
                                        UpdateCylinder()
                                        ' MasterControlerStatusRead must run before the slave loop
                                        ' because it sets SlaveCount. With a count of 1 the loop
                                        ' body never runs.
                                        aCradles(0).MasterControlerStatusRead()
                                        ' Slave z lives at aCradles(z - 1). For a count of 3,
                                        ' entries 1 and 2 are added with SlaveNo 2 and 3.
                                        For z = 2 To aCradles(0).SlaveCount
                                            aCradles(z - 1).Confirm = True
                                            aCradles(z - 1).SlaveNo = CShort(z)

                                            g_Cradles.Add(aCradles(z - 1))
                                            aCradles(z - 1).Control = BaseCradle.EnumControl.Standby
                                            aCradles(z - 1).ReadCradle()

                                        Next


                                        ' Reuses Models as a scratch string to hold the formatted
                                        ' port and slave-count log line.
                                        Models = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), aCradles(0).CommPort, CType(aCradles(0).SlaveCount, String), "")
                                        WriteLogList(1, Models)

                                    End If
                                Else


                                    ' Remembers the slave count before re-reading the master, so
                                    ' growth can be detected. For example, l = 2 and a new count
                                    ' of 4 creates slots 3 and 4.
                                    l = aCradle.SlaveCount
                                    aCradle.MasterControlerStatusRead()

                                    ' Only an increase is handled here. A lower count creates
                                    ' nothing and falls through to the PC-display check instead.
                                    If (l < aCradle.SlaveCount) Then
                                        For z = l + 1 To aCradle.SlaveCount

                                            ' A slave cradle is of the master's kind: CradleCX5 on a BRAVANIA-5.
                                            If aCradle.Model = "BRAVANIA-5" Then aCradleGX6000 = New CradleCX5() Else aCradleGX6000 = New CradleGX6000()
                                            aCradleGX6000.Confirm = True
                                            aCradleGX6000.SlaveNo = CShort(z)

                                            g_Cradles.Add(aCradleGX6000)
                                            aCradleGX6000.Control = BaseCradle.EnumControl.Standby
                                            aCradleGX6000.ReadCradle()

                                            aCradleGX6000.DateTimeWrite(Now)
                                        Next
                                        Models = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), aCradle.CommPort, CType(aCradle.SlaveCount, String), "")
                                        WriteLogList(1, Models)
                                    Else

                                        ' GlobalStatus is parsed as a hexadecimal string, so the
                                        ' text "20" gives 32. The status tested is that of
                                        ' g_Cradles(0), not necessarily this port's cradle.
                                        If Not aCradle.isPCDisp AndAlso CInt("&H" & g_Cradles(0).MasterControler.GlobalStatus) = 32 Then

                                            ' PCDisp returns 0 on success, which re-enables the
                                            ' commands. Any other value logs Message668 instead.
                                            z = aCradle.PCDisp(True)
                                            If z = 0 Then
                                                Me.CommandEnable(0)
                                            Else

                                                Models = g_ClsAppMessage.GetMessage("Message668")

                                                If g_Cradles(0).Model = "BRAVANIA-5" Then Models = Models.Replace("BRAVANIA-6000", "BRAVANIA-5")

                                                ' Comparing with m_lastlogText keeps the same
                                                ' failure text from being appended on every polling
                                                ' pass.
                                                If m_lastlogText <> Models Then
                                                    WriteLogList(1, Models)
                                                End If
                                            End If
                                        End If

                                    End If
                                    ' Every known cradle is confirmed here, not just the one on
                                    ' this port. This happens only when some already-known port is
                                    ' seen in this pass.
                                    For z = 0 To g_Cradles.Count - 1
                                        g_Cradles(z).Confirm = True
                                        If g_Cradles(z).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol Then

                                            ' Cradles under PC control are only read for status
                                            ' when no operation owns them and no results window
                                            ' (frmStatus) is open. Download, ClearLogs and
                                            ' GetParameter mark them Changed, and the three
                                            ' standby states are left alone.
                                            If g_Cradles(z).Device.Status = BaseDevice.EnumControl.GoOff Then
                                                ' A device in GoOff is powered off and put back to
                                                ' Standby at both device and cradle level, so later
                                                ' passes no longer treat it as under PC control.
                                                g_Cradles(z).Device.PowerOffWrite()
                                                g_Cradles(z).Device.Control = BaseDevice.EnumControl.Standby
                                                g_Cradles(z).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                                            ElseIf g_Cradles(z).Device.Status = BaseDevice.EnumControl.Download Then
                                                g_Cradles(z).Changed = True
                                            ElseIf g_Cradles(z).Device.Status = BaseDevice.EnumControl.ClearLogs Then
                                                g_Cradles(z).Changed = True
                                            ElseIf g_Cradles(z).Device.Status = BaseDevice.EnumControl.AlarmCheckStandby OrElse _
                                                   g_Cradles(z).Device.Status = BaseDevice.EnumControl.BumpStandby OrElse _
                                                   g_Cradles(z).Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                                                ' do nothing
                                            ElseIf g_Cradles(z).Device.Status = BaseDevice.EnumControl.GetParameter Then
                                                g_Cradles(z).Changed = True
                                            Else
                                                ' While a frmStatus window owned by this form is
                                                ' open, the status read is skipped so its displayed
                                                ' results are not refreshed underneath it.
                                                Dim StatusFm As frmStatus = _
                                                    CType(g_ClsOther.GetOwnedFormByType(Me, GetType(frmStatus)), frmStatus)
                                                If StatusFm Is Nothing Then
                                                    StatusCheck(z)
                                                End If
                                            End If
                                        Else
                                            ' Cradles not under PC control are always
                                            ' status-checked.
                                            StatusCheck(z)
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        ' The key is closed only after all its value names have been handled.
                        aRegistry.Close()
                    End If


                End If
            Next

            ' 1st Check the operation for waiting current. Does the process have done?

            Dim strMsg() As String = New String(9) {}

            ' Each branch waits a fixed time after m_ProcStartTime (3, 3, 1 and 2 seconds) before
            ' checking completion. This gives the devices time to change state after the operation
            ' was started.
            If Status = EnumStatus.BUMP And Now > m_ProcStartTime.AddSeconds(3) Then
                If isDone(BaseCradle.EnumBRAVANIASimpleStatus.BumpTest) Then
                    BumpResult()

                    ' Detect if it is in auto process
                    If g_AutoProcessIn Then
                        ' During an automatic run, devices whose PendingAutoFlag equals 8 are
                        ' moved on to CalibrationStandby. Their current status is saved in intTmp
                        ' first.
                        For z = 0 To g_Cradles.Count - 1
                            If g_Cradles(z).Device IsNot Nothing AndAlso g_Cradles(z).Device.PendingAutoFlag = 8 Then
                                g_Cradles(z).Device.intTmp = CType(g_Cradles(z).Device.Status, Integer)
                                g_Cradles(z).Device.Control = BaseDevice.EnumControl.CalibrationStandby
                            End If
                        Next
                    End If
                End If
            ElseIf Status = EnumStatus.CALIBRATION And Now > m_ProcStartTime.AddSeconds(3) Then
                If isDone(BaseCradle.EnumBRAVANIASimpleStatus.Calibration) Then
                    CalResult()
                End If
            ElseIf Status = EnumStatus.ALARMCHECK And Now > m_ProcStartTime.AddSeconds(1) Then
                If isDone(BaseCradle.EnumBRAVANIASimpleStatus.AlarmCheck) Then
                    AlarmResult()
                End If
            ElseIf Status = EnumStatus.GETPARAMETER And Now > m_ProcStartTime.AddSeconds(2) Then
                ' The inner Try around each device keeps one failing getAllParameter from stopping
                ' the others. Its Finally returns that device to Standby whether or not the read
                ' succeeded.
                Try
                    Dim aDevice As BaseDevice
                    For z = 0 To g_Cradles.Count - 1
                        aDevice = g_Cradles(z).Device
                        If aDevice IsNot Nothing Then
                            If aDevice.Status = BaseDevice.EnumControl.GetParameter Then
                                Try
                                    aDevice.getAllParameter()
                                Catch ex As Exception
                                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
                                Finally
                                    g_Cradles(z).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                                    aDevice.Control = BaseDevice.EnumControl.Standby
                                End Try
                            End If
                        End If
                    Next
                    ' Status returns to STANDBY after the loop whatever the per-device outcome, so
                    ' this branch runs once per GETPARAMETER operation.
                    Status = EnumStatus.STANDBY
                    CommandEnable(0)

                Catch ex As Exception
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)

                Finally
                End Try
            ElseIf Status = EnumStatus.DOWNLOAD And Now > m_ProcStartTime.AddSeconds(2) Then

                ' strMsg has ten slots, indices 0 to 9, and entry z belongs to cradle z. Slots of
                ' cradles not downloading stay empty.
                For z = 0 To g_Cradles.Count - 1
                    strMsg(z) = ""
                    Dim aDevice As BaseDevice = g_Cradles(z).Device
                    If aDevice IsNot Nothing Then
                        If aDevice.Status = BaseDevice.EnumControl.Download Then
                            ' Builds the per-device data file name. A serial of " 123 " and a
                            ' model of "M" give StartupDirectory\log\123_M.DAT, provided
                            ' ValideName leaves "123" unchanged.
                            strMsg(z) = StartupDirectory & "\log\" & ValideName(Trim(aDevice.SerialNo)) & "_" & aDevice.Model & ".DAT"

                        End If
                    End If
                Next
                ' The fast transfer is used only when the first cradle is an BRAVANIA-6000 that started
                ' a fast download.
                If g_Cradles(0).Model = "BRAVANIA-6000" AndAlso CType(g_Cradles(0), CradleGX6000).isStartDownloadFast Then

                    ' Both download calls take the whole strMsg array and return a code in x,
                    ' where 0 means success.
                    x = CType(g_Cradles(0), CradleGX6000).GetDownloadDataFast(strMsg)

                Else

                    x = g_Cradles(0).GetDownloadData(strMsg)
                End If

                ' Only on success are the logs written to the files with DownloadLogs.
                If x = 0 Then
                    For z = 0 To g_Cradles.Count - 1
                        Dim aDevice As BaseDevice = g_Cradles(z).Device
                        If aDevice IsNot Nothing Then
                            If aDevice.Status = BaseDevice.EnumControl.Download Then
                                aDevice.DownloadLogs(strMsg(z))
                                g_Cradles(z).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                                ' PendingAutoFlag is a bit set. The DownloadLogs bit is subtracted
                                ' only when it is present, so the value never goes below zero.
                                If aDevice.PendingAutoFlag And CType(BaseDevice.EnumControl.DownloadLogs, Short) Then
                                    aDevice.PendingAutoFlag -= CType(BaseDevice.EnumControl.DownloadLogs, Short)
                                End If
                                ' The remaining flag is matched exactly. If DownloadLogs plus
                                ' BumpTest were pending, only BumpTest is left and the device
                                ' moves to BumpStandby. Any combination of two or more remaining
                                ' bits falls to plain Standby.
                                If aDevice.PendingAutoFlag = CType(BaseDevice.EnumControl.BumpTest, Short) Then
                                    aDevice.intTmp = CType(aDevice.Status, Integer)
                                    aDevice.Control = BaseDevice.EnumControl.BumpStandby
                                ElseIf aDevice.PendingAutoFlag = CType(BaseDevice.EnumControl.CalibrationTest, Short) Then
                                    aDevice.intTmp = CType(aDevice.Status, Integer)
                                    aDevice.Control = BaseDevice.EnumControl.CalibrationStandby
                                ElseIf aDevice.PendingAutoFlag = CType(BaseDevice.EnumControl.AlarmCheck, Short) Then
                                    aDevice.intTmp = CType(aDevice.Status, Integer)
                                    aDevice.Control = BaseDevice.EnumControl.AlarmCheckStandby
                                ElseIf aDevice.PendingAutoFlag = CType(BaseDevice.EnumControl.BumpMode, Short) Then
                                    aDevice.intTmp = CType(aDevice.Status, Integer)
                                    aDevice.Control = BaseDevice.EnumControl.BumpStandby
                                Else
                                    aDevice.Control = BaseDevice.EnumControl.Standby
                                End If
                            End If
                        End If
                    Next
                ElseIf x <> -8 Then
                    ' On any failure code except -8, downloading devices are reset and their
                    ' pending automatic steps are still advanced, without writing logs. With -8
                    ' their state is left as Download.
                    For Each aCradle In g_Cradles
                        If aCradle.Device IsNot Nothing Then
                            If aCradle.Device.Status = BaseDevice.EnumControl.Download Then
                                aCradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                                aCradle.Device.Control = BaseDevice.EnumControl.Standby
                                If aCradle.Device.PendingAutoFlag And CType(BaseDevice.EnumControl.DownloadLogs, Short) Then
                                    aCradle.Device.PendingAutoFlag -= CType(BaseDevice.EnumControl.DownloadLogs, Short)
                                End If
                                If aCradle.Device.PendingAutoFlag = CType(BaseDevice.EnumControl.BumpTest, Short) Then
                                    aCradle.Device.intTmp = CType(aCradle.Device.Status, Integer)
                                    aCradle.Device.Control = BaseDevice.EnumControl.BumpStandby
                                ElseIf aCradle.Device.PendingAutoFlag = CType(BaseDevice.EnumControl.CalibrationTest, Short) Then
                                    aCradle.Device.intTmp = CType(aCradle.Device.Status, Integer)
                                    aCradle.Device.Control = BaseDevice.EnumControl.CalibrationStandby
                                ElseIf aCradle.Device.PendingAutoFlag = CType(BaseDevice.EnumControl.AlarmCheck, Short) Then
                                    aCradle.Device.intTmp = CType(aCradle.Device.Status, Integer)
                                    aCradle.Device.Control = BaseDevice.EnumControl.AlarmCheckStandby
                                ElseIf aCradle.Device.PendingAutoFlag = CType(BaseDevice.EnumControl.BumpMode, Short) Then
                                    aCradle.Device.intTmp = CType(aCradle.Device.Status, Integer)
                                    aCradle.Device.Control = BaseDevice.EnumControl.BumpStandby
                                Else
                                    aCradle.Device.Control = BaseDevice.EnumControl.Standby
                                End If
                            End If
                        End If
                    Next
                End If
                ' The download session is cancelled for all slaves after every download, whether
                ' it succeeded or not, using the same fast-or-normal choice as the transfer.
                If g_Cradles(0).Model = "BRAVANIA-6000" AndAlso CType(g_Cradles(0), CradleGX6000).isStartDownloadFast Then

                    x = CType(g_Cradles(0), CradleGX6000).CancelDownloadFast(g_Cradles(0).m_Slaves)

                Else
                    x = g_Cradles(0).CancelDownload(g_Cradles(0).m_Slaves)

                End If


                ' Returning to STANDBY here ends the DOWNLOAD operation after a single pass.
                Status = EnumStatus.STANDBY
                CommandEnable(0)
            ElseIf Status = EnumStatus.CLEARLOG And Now > m_ProcStartTime.AddSeconds(2) Then
                ' Clearing is confirmed one device at a time, so several devices being cleared can
                ' take up to a minute each.
                For z = 0 To g_Cradles.Count - 1
                    Dim aDevice As BaseDevice = g_Cradles(z).Device
                    If aDevice IsNot Nothing Then
                        If aDevice.Status = BaseDevice.EnumControl.ClearLogs Then
                            Dim StartTime As Date = Now
                            Dim Endtime As Date = StartTime.AddMinutes(1)
                            ' Polls CheckComplete("XC") once a second for up to one minute.
                            ' bolTest is borrowed to hold the result.
                            While Now < Endtime
                                bolTest = aDevice.CheckComplete("XC")
                                If bolTest Then
                                    Exit While
                                End If
                                Thread.Sleep(1000)
                                ' DoEvents lets the form keep handling window messages during this
                                ' blocking wait on the UI thread.
                                System.Windows.Forms.Application.DoEvents()
                            End While

                            g_Cradles(z).Control = BaseCradle.EnumControl.Standby
                            g_Cradles(z).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                            ' On timeout the device error is set to -7 and Err.Raise throws. The
                            ' outer Catch then logs it, so later devices, the Status reset and the
                            ' sweep are all skipped for this call.
                            If Now > Endtime Then
                                aDevice.err = -7
                                Dim Message As String = _
                                g_ClsAppMessage.GetMessage("Message576")

                                Err.Raise(-2147220991, , Message)

                            Else

                                Models = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message667"), Trim(aDevice.SerialNo), "", "")
                                WriteLogList(1, Models)
                            End If
                        End If
                    End If
                Next
                Status = EnumStatus.STANDBY
                CommandEnable(0)
            ElseIf Status = EnumStatus.POWER_OFF And Now > m_ProcStartTime.AddSeconds(2) Then
                ' Power-off needs no completion check. After two seconds the form simply returns
                ' to STANDBY.
                Status = EnumStatus.STANDBY
                CommandEnable(0)
            End If


            '-----Sweep Mark-----
            bolTest = True
            ' Walks backwards so removals do not shift the indexes that are still to be visited.
            For z = g_Cradles.Count - 1 To 0 Step -1
                ' RemoveByPort removes every cradle on the port, so z may already be past the end.
                If z > g_Cradles.Count - 1 Then Continue For
                Dim aDevice As BaseCradle = g_Cradles(z)     ' This is BaseCradle, not BaseDevice
                ' An unconfirmed cradle is treated as disconnected. It is flagged Changed and
                ' everything on its port is removed.
                If Not aDevice.Confirm Then
                    bolTest = False
                    aDevice.Changed = True
                    g_Cradles.RemoveByPort(aDevice.CommPort)
                    ' The removal message is logged only for cradles that have a port name.
                    If aDevice.CommPort <> "" Then
                        Models = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), aDevice.CommPort, "", "")
                        WriteLogList(1, Models)
                    End If
                    ' CommandEnable(-1) is called once for each cradle removed.
                    CommandEnable(-1)
                End If
            Next

        Catch ex As UnauthorizedAccessException
            ' Access and thread-abort exceptions are logged only in DEBUG mode. A
            ' ThreadAbortException is raised again by the runtime when this handler ends.
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
        Catch ex As Threading.ThreadAbortException
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch ThreadAbortException")
        Catch ex As Exception
            ' Any other exception, including the clear-log timeout raised above, is logged with
            ' its stack trace in RELEASE mode.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try

        ' True means no cradle was dropped during this pass.
        Return bolTest
    End Function

#End Region
End Class
