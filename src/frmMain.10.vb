' Runs the main form's background station monitor, writes operator log lines from cradle states,
' and probes a serial port to build cradle objects. ComCheck polls about every 100 ms. When
' m_COMCheckControl is set and a second has passed, it waits for GetCommPort, refreshes the device
' list and calls LogMessage when the cradle set changed, checks the SD card every five seconds,
' and starts automatic bump, calibration or alarm runs. FTDIisBRAVANIA clears m_COMCheckControl
' while it owns a port, which makes ComCheck skip its work at the top of each pass; it exchanges
' framed commands through CmdSend and sets the flag again in its Finally block. LogMessage keeps
' m_LastLogMessage and per-device last-message fields so repeated polls do not write the same line
' twice.
Imports System.IO.Ports
Imports DockingPC2.BaseCommunication
Imports DockingPC2.General
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '-------------------------------------------------------------------------------
    ' COM Port 확인
    '-------------------------------------------------------------------------------
    Private Sub ComCheck()

        Dim sPort, sMsg As String
        ' Both timers start at Now, so the first enabled pass does the port scan and the SD card
        ' check at once.
        Dim tNextCodeChk As DateTime = Now
        Dim tNextSDCardChk As DateTime = Now
        Dim nPreCount As Int16
        Dim i, k, nFunctionCheckCount As Integer
        Dim n, m, nMasterCount, nMasterControllerReady, nMasterControllerReadyCount As Integer
        Dim StructureCommandResponse42 As StructureCommandResponse42

        Do While True
            ' When checking is off or the one-second interval has not passed, the loop only copies
            ' the control flag into m_COMCheckStatus and sleeps. The status therefore reads False
            ' while the flag is off.
            If m_COMCheckControl = False OrElse Now < tNextCodeChk Then
                m_COMCheckStatus = m_COMCheckControl
                Threading.Thread.Sleep(100)
                Continue Do
            End If

            Try

                ' The count is taken before the scan, so a cradle added or removed by GetCommPort
                ' is noticed below even if no entry has Changed set.
                nPreCount = g_Cradles.Count

                ' Blocks until GetCommPort reports success, pumping messages every 10 ms. There is
                ' no timeout, so a scan that keeps failing holds the loop here.
                While Not GetCommPort()
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While

                ' Set after the scan, so the next pass starts at least one second after this scan
                ' finished, not after it began.
                tNextCodeChk = Now.AddSeconds(1)

                ' Leaves i at the first changed cradle, or at Count when none changed; the test
                ' below relies on this.
                For i = 0 To g_Cradles.Count - 1
                    If g_Cradles(i).Changed = True Then Exit For
                Next

                ' Example: three cradles, none changed and the count still 3, gives i = 3 and
                ' nothing is refreshed. If cradle 1 changed, i = 1 and both the list and the log
                ' are refreshed.
                If i <= g_Cradles.Count - 1 OrElse nPreCount <> g_Cradles.Count Then
                    RefreshDeviceList()
                    LogMessage()
                End If

                If Now >= tNextSDCardChk Then
                    sdcard(True)
                    tNextSDCardChk = Now.AddSeconds(5)
                End If
                '-------------------------------------------------------------------
                ' Master 가 없을때 자동처리 가능 장비가 있으면 자동처리
                '-------------------------------------------------------------------
                If Now > m_AutoProcessTime Then
                    n = 0
                    m = 0
                    For i = 0 To g_Cradles.Count - 1
                        If g_Cradles(i).Device Is Nothing = False Then
                            ' Bit 16 counts as a pending bump and bit 8 as a pending calibration.
                            ' Because of ElseIf, a device with both bits counts only as a bump.
                            If g_Cradles(i).Device.PendingAutoFlag And 16 Then
                                n += 1
                            ElseIf g_Cradles(i).Device.PendingAutoFlag And 8 Then
                                m += 1
                            End If
                        End If
                    Next
                    ' A pending bump takes precedence: with n = 1 and m = 3, only StartBump runs.
                    ' This path passes -2, while the scheduled path below passes -1.
                    If n > 0 OrElse m > 0 Then
                        g_AutoProcessIn = True
                        g_Cradles(0).ClearResultDisp()
                        If n > 0 Then
                            StartBump(-2)
                        Else
                            StartCalibration(-2)
                        End If
                    Else
                        ' With no pending work, m_AutoProcessTime moves to the far future. This
                        ' branch is then skipped until other code sets it again, so the scheduled
                        ' branch below gets to run.
                        m_AutoProcessTime = New DateTime(9999, 12, 31)
                    End If
                Else
                    If Now > g_AutoProcessTime Then
                        nMasterCount = 0
                        nMasterControllerReady = 0
                        ' Reads the master controller status into cradle 0 before its serial list
                        ' is examined; this path relies on cradle 0 existing.
                        g_Cradles(0).MasterControlerStatusRead()

                        ' For each cradle index k, this counts two things: master-controller
                        ' serial slots holding anything other than the all-asterisk value, and
                        ' devices with bit 4 of PendingAutoFlag. SerialNo must therefore have at
                        ' least as many entries as g_Cradles.
                        For k = 0 To g_Cradles.Count - 1
                            StructureCommandResponse42 = g_Cradles(0).MasterControler

                            ' 현재는 1번 MasterController에 Source 장비 정보가 있음. 추후 다중 Master 개념이 들어가면 변경필요
                            If StructureCommandResponse42.Status.SerialNo(k) <> "********************" Then
                                nMasterControllerReady += 1
                            End If

                            If g_Cradles(k).Device Is Nothing = False Then
                                If g_Cradles(k).Device.PendingAutoFlag And 4 Then
                                    nMasterCount += 1
                                End If
                            End If

                        Next

                        ' The scheduled run starts only when at least one slot is filled and the
                        ' flagged device count equals it. For example, 2 ready and 2 flagged
                        ' starts; 2 ready and 1 flagged waits. AutoType 0, 1 and 2 choose bump,
                        ' calibration and alarm check; any other value only reschedules and sets
                        ' g_AutoProcessIn.
                        If nMasterControllerReady > 0 AndAlso nMasterCount = nMasterControllerReady Then
                            setAutoDayTime()
                            g_AutoProcessIn = True

                            Select Case g_Cradles(0).AutoType
                                Case 0
                                    StartBump(-1)
                                Case 1
                                    StartCalibration(-1)
                                Case 2
                                    StartAlarmCheck(-1)
                            End Select
                        Else
                            ' If no slot is ready more than 30 seconds after the scheduled time,
                            ' the schedule advances, auto mode is cleared and the cradles are
                            ' powered off.
                            If nMasterControllerReady = 0 AndAlso Now > g_AutoProcessTime.AddSeconds(30) Then
                                setAutoDayTime()
                                g_AutoProcessIn = False
                                g_Cradles(0).CradlePowerOff()
                            End If
                        End If
                    End If
                End If

            Catch e As UnauthorizedAccessException
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "UnauthorizedAccessException")
            Catch e As System.Threading.ThreadAbortException
            Catch e As Exception
                ' Other errors are logged with their stack trace, Message620 goes to the on-screen
                ' log list, and the loop goes on. A ThreadAbortException is caught without
                ' logging, and the runtime raises it again at the end of that Catch, so the loop
                ' ends.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, e.Message & Chr(13) & Chr(10) & e.StackTrace)
                sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), "?", "", "")
                WriteLogList(AppLog.EnumLogMode.SECONDARY, sMsg)
            End Try

            ' The loop also pauses after an exception, so a repeating failure does not spin the
            ' CPU.
            Threading.Thread.Sleep(100)
        Loop

    End Sub

    '-------------------------------------------------------------------------------
    ' Log
    '-------------------------------------------------------------------------------
    Private Sub LogMessage()

        ' In the first pass sMsg is reset only here, so a cradle matching no case keeps the
        ' previous cradle's message. That message was either just skipped as a repeat or empty, so
        ' it is skipped again.
        Dim sMsg As String = ""
        Dim nCradles As Integer
        Dim cradle As BaseCradle

        nCradles = g_Cradles.Count - 1

        For i As Integer = 0 To g_Cradles.Count - 1

            cradle = g_Cradles(i)

            ' The first pass maps the cradle status to a gas message and a solenoid: Gas1 goes to
            ' solenoid 1, and calibration gases 1 to 6 go to solenoids 2 to 7. ExclusiveSolenoid
            ' runs for each matching cradle before the repeat check, even when no line is written.
            Select Case cradle.CradleStatus

                Case BaseCradle.EnumBRAVANIAStatus.Gas1 + BRAVANIAStatus_Priority_ADD, BaseCradle.EnumBRAVANIAStatus.Fail_Gas1, BaseCradle.EnumBRAVANIAStatus.Fail_SubGas1  'Gas Empty Fail, Main Fail 의 경우
                    sMsg = g_ClsAppMessage.GetMessage("Message086")
                    ExclusiveSolenoid("sigSolenoid1")

                Case BaseCradle.EnumBRAVANIAStatus.Gas1_Test + BRAVANIAStatus_Priority_ADD
                    sMsg = g_ClsAppMessage.GetMessage("Message086")
                    ExclusiveSolenoid("sigSolenoid1")
                    CommandEnable(-2)

                Case BaseCradle.EnumBRAVANIAStatus.Cal_Gas1, BaseCradle.EnumBRAVANIAStatus.Fail_Cal_Gas1, BaseCradle.EnumBRAVANIAStatus.Fail_SubCal_Gas1
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), "GAS1", "", "")
                    ExclusiveSolenoid("sigSolenoid2")

                Case BaseCradle.EnumBRAVANIAStatus.Cal_Gas2, BaseCradle.EnumBRAVANIAStatus.Fail_Cal_Gas2, BaseCradle.EnumBRAVANIAStatus.Fail_SubCal_Gas2
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), "GAS2", "", "")
                    ExclusiveSolenoid("sigSolenoid3")

                Case BaseCradle.EnumBRAVANIAStatus.Cal_Gas3, BaseCradle.EnumBRAVANIAStatus.Fail_Cal_Gas3, BaseCradle.EnumBRAVANIAStatus.Fail_SubCal_Gas3
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), "GAS3", "", "")
                    ExclusiveSolenoid("sigSolenoid4")

                Case BaseCradle.EnumBRAVANIAStatus.Cal_Gas4, BaseCradle.EnumBRAVANIAStatus.Fail_Cal_Gas4, BaseCradle.EnumBRAVANIAStatus.Fail_SubCal_Gas4
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), "GAS4", "", "")
                    ExclusiveSolenoid("sigSolenoid5")

                Case BaseCradle.EnumBRAVANIAStatus.Cal_Gas5, BaseCradle.EnumBRAVANIAStatus.Fail_Cal_Gas5, BaseCradle.EnumBRAVANIAStatus.Fail_SubCal_Gas5
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), "GAS5", "", "")
                    ExclusiveSolenoid("sigSolenoid6")

                Case BaseCradle.EnumBRAVANIAStatus.Cal_Gas6, BaseCradle.EnumBRAVANIAStatus.Fail_Cal_Gas6, BaseCradle.EnumBRAVANIAStatus.Fail_SubCal_Gas6
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), "GAS6", "", "")
                    ExclusiveSolenoid("sigSolenoid7")

                Case BaseCradle.EnumBRAVANIAStatus.InstantCalOffsetOutRange, BaseCradle.EnumBRAVANIAStatus.InstantCalOffsetOutRange + BRAVANIAStatus_Priority_ADD
                    sMsg = g_ClsAppMessage.GetMessage("Message645")

                Case BaseCradle.EnumBRAVANIAStatus.InstantCalSensitivityOutRange, BaseCradle.EnumBRAVANIAStatus.InstantCalSensitivityOutRange + BRAVANIAStatus_Priority_ADD
                    sMsg = g_ClsAppMessage.GetMessage("Message646")

            End Select

            ' Only one new message is written per call: the first that differs from
            ' m_LastLogMessage, which is kept across calls. With cradle 0 in Cal_Gas2 and cradle 1
            ' in Cal_Gas3, GAS2 is written, the next call writes GAS3, and the call after that
            ' writes GAS2 again.
            If m_LastLogMessage = sMsg OrElse sMsg = "" Then Continue For

            WriteLogList(AppLog.EnumLogMode.SECONDARY, sMsg)
            m_LastLogMessage = sMsg
            Exit For

        Next

        sMsg = ""

        ' The second pass logs battery failure and system error per cradle, naming the slave
        ' number. Cradles without a device are skipped, and repeats are suppressed per device
        ' through LastFailLogMessage.
        For i As Integer = 0 To g_Cradles.Count - 1
            cradle = g_Cradles(i)
            Dim status As BaseCradle.EnumBRAVANIAStatus = cradle.CradleStatus
            sMsg = ""
            Select Case status
                Case BaseCradle.EnumBRAVANIAStatus.FailBattery
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message647"), cradle.SlaveNo, g_ClsAppMessage.GetMessage("String355"), "")
                Case BaseCradle.EnumBRAVANIAStatus.SystemError
                    sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message647"), cradle.SlaveNo, g_ClsAppMessage.GetMessage("String356"), "")
            End Select

            If sMsg = "" OrElse cradle.Device Is Nothing OrElse cradle.Device.LastFailLogMessage = sMsg Then Continue For
            WriteLogList(AppLog.EnumLogMode.SECONDARY, sMsg)
            cradle.Device.LastFailLogMessage = sMsg
        Next

        Dim substatus As BaseCradle.EnumBRAVANIASubStatus
        Dim cap As String
        Dim warm As String
        Dim prese As String
        Dim auto_filter As String


        ' The third pass logs sub-status messages, with repeats suppressed per device through
        ' LastSubStatusMessage. CapErrorSerialNO links a MasterOpen to a later state change on the
        ' same device.
        For i As Integer = 0 To g_Cradles.Count - 1
            cradle = g_Cradles(i)
            substatus = cradle.SubStatus
            sMsg = ""
            Select Case substatus
                Case BaseCradle.EnumBRAVANIASubStatus.Screw_Remove
                    ' Screw removal, warm-up and manual pressure end an open-master episode. If
                    ' MasterOpen recorded this device's serial, Message673 is logged once, and the
                    ' recorded serial is cleared in every case.
                    If cradle.Device IsNot Nothing AndAlso cradle.CapErrorSerialNO <> "" AndAlso cradle.Device.SerialNo = cradle.CapErrorSerialNO Then
                        cap = g_ClsAppMessage.GetMessage("Message673")
                        If cradle.Device.LastSubStatusMessage <> cap Then
                            WriteLogList(AppLog.EnumLogMode.SECONDARY, cap)
                            cradle.Device.LastSubStatusMessage = cap
                        End If
                    End If
                    cradle.CapErrorSerialNO = ""

                Case BaseCradle.EnumBRAVANIASubStatus.Warm_up
                    If cradle.Device IsNot Nothing AndAlso cradle.CapErrorSerialNO <> "" AndAlso cradle.Device.SerialNo = cradle.CapErrorSerialNO Then
                        warm = g_ClsAppMessage.GetMessage("Message673")
                        If cradle.Device.LastSubStatusMessage <> warm Then
                            WriteLogList(AppLog.EnumLogMode.SECONDARY, warm)
                            cradle.Device.LastSubStatusMessage = warm
                        End If
                    End If
                    cradle.CapErrorSerialNO = ""

                Case BaseCradle.EnumBRAVANIASubStatus.PressurMannul
                    If cradle.Device IsNot Nothing AndAlso cradle.CapErrorSerialNO <> "" AndAlso cradle.Device.SerialNo = cradle.CapErrorSerialNO Then
                        prese = g_ClsAppMessage.GetMessage("Message673")
                        If cradle.Device.LastSubStatusMessage <> prese Then
                            WriteLogList(AppLog.EnumLogMode.SECONDARY, prese)
                            cradle.Device.LastSubStatusMessage = prese
                        End If
                    End If
                    cradle.CapErrorSerialNO = ""

                ' Both Message673 and the close line go through LastSubStatusMessage. MasterOpen
                ' then MasterClose on one device therefore logs the open line, then Message673,
                ' then the close line.
                Case BaseCradle.EnumBRAVANIASubStatus.MasterClose
                    If cradle.Device Is Nothing Then
                        sMsg = ""
                    Else
                        sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message672"), Trim(cradle.Device.SerialNo) & " ", g_ClsAppMessage.GetMessage("String515"), "")
                        If cradle.CapErrorSerialNO <> "" AndAlso cradle.Device.SerialNo = cradle.CapErrorSerialNO Then
                            auto_filter = g_ClsAppMessage.GetMessage("Message673")
                            If cradle.Device.LastSubStatusMessage <> auto_filter Then
                                WriteLogList(AppLog.EnumLogMode.SECONDARY, auto_filter)
                                cradle.Device.LastSubStatusMessage = auto_filter
                            End If
                        End If

                        cradle.CapErrorSerialNO = ""
                    End If

                Case BaseCradle.EnumBRAVANIASubStatus.MasterOpen
                    If cradle.Device Is Nothing Then
                        sMsg = ""
                    Else
                        sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message672"), Trim(cradle.Device.SerialNo) & " ", g_ClsAppMessage.GetMessage("String519"), "")
                        ' Records the serial, so the next Screw_Remove, Warm_up, PressurMannul or
                        ' MasterClose on this device logs Message673.
                        cradle.CapErrorSerialNO = cradle.Device.SerialNo
                    End If

                Case BaseCradle.EnumBRAVANIASubStatus.Detect_Alarm
                    If cradle.Device Is Nothing Then
                        sMsg = ""
                    Else
                        sMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message672"), Trim(cradle.Device.SerialNo) & " ", g_ClsAppMessage.GetMessage("String523"), "")
                    End If

                Case Else
                    sMsg = ""
            End Select

            If sMsg = "" OrElse cradle.Device Is Nothing OrElse cradle.Device.LastSubStatusMessage = sMsg Then Continue For
            WriteLogList(AppLog.EnumLogMode.SECONDARY, sMsg)
            cradle.Device.LastSubStatusMessage = sMsg
        Next

    End Sub

    '-------------------------------------------------------------------------------
    ' CX-5, GX-6000 검출
    '-------------------------------------------------------------------------------
    Private Function FTDIisBRAVANIA(ByVal pt As String, ByRef cradles As Cradles) As Boolean

        Dim newSerial As clsSerial
        Dim retstr As String = ""
        Dim strArr() As String
        Dim realBRAVANIA As Boolean = False
        Dim tExpireTime As DateTime = Now.AddSeconds(1)
        Dim strCOMPort As String = ""

        Dim strCmd As String
        Dim strBRAVANIA As String = ""
        Dim i As Integer
        Dim cx5 As CradleCX5
        Dim cx5a As CradleCX5
        Dim gx6000 As CradleGX6000
        Dim gx6000a As CradleGX6000

        Try
            ' While this is False, ComCheck skips its passes, so the probe has the port to itself.
            ' The Finally block sets the flag again on every exit.
            m_COMCheckControl = False
            newSerial = New clsSerial
            newSerial.PortName = pt
            newSerial.BaudRate = 921600
            newSerial.DataBits = 8
            newSerial.Parity = System.IO.Ports.Parity.Even
            newSerial.StopBits = System.IO.Ports.StopBits.One
            ' Retries the open every 10 ms for up to one second. If the port never opens, the loop
            ' just ends and probing goes on with it closed.
            Do
                newSerial.SerialOpen()
                If newSerial.IsOpen = True Then Exit Do
                Threading.Thread.Sleep(10)
                Application.DoEvents()
                If Now > tExpireTime Then Exit Do
            Loop

            '----------------------------------------------------------------
            ' 총 slave 수 알아오기
            '----------------------------------------------------------------
            Dim strline = "" & Chr(&H2) & "0101Y0,R," & Chr(&H3) & "06" & Chr(&H4)

            ' This repeats every second until the reply has "20" at offset 10; after MaxRetry
            ' more tries the port is not taken as a station. A reply shorter than 12 characters
            ' makes Substring throw, which ends probing through the Catch.
            Do
                CmdSend(newSerial, strline, retstr)
                If retstr.Substring(10, 2) = "20" Then Exit Do
                i = i + 1
                If i > g_Setting.MaxRetry Then Return False
                Threading.Thread.Sleep(1000)
                Application.DoEvents()
            Loop

            ' A reply is accepted only when it ends with EOT and splits into at least five
            ' comma-separated fields; that alone makes the result True.
            If Microsoft.VisualBasic.Right(retstr, 1) = Chr(&H4) Then

                strArr = Split(retstr, ",")   ' -> " " & chr(&H2) & "XXYY,R,0003," & chr(&H6) & Chr(&H4) , Arr(4) = "0003"

                If strArr.Length >= 5 Then

                    realBRAVANIA = True

                    '--------------------------------------------------------------
                    ' BRAVANIA100에 꼽혀있는 BRAVANIA 타입 알아오기
                    '--------------------------------------------------------------
                    strArr = Split(retstr.Substring(10), ",")   '  -> XXRQ,W,BRAVANIA1, " & Chr(&H6) & Chr(&H4) or XXRQ,W,BRAVANIA5,01," & Chr(&H6) & Chr(&H4), Arr(2) = "BRAVANIA1"
                    strCmd = "0000" & "RQ,W,"
                    i = 0
                    ' Queries one slot per two fields after the first, counting fields from offset
                    ' 10. Six fields give j = 1, 3, 5, so slots 1 to 3 are queried; i restarts at
                    ' 0 and becomes the slot number.
                    For j As Integer = 1 To strArr.Length - 1 Step 2
                        i = i + 1
                        ' The slot frame is STX, "0101R0,R,", the slot number as two hex digits
                        ' (slot 10 is "0A"), then ETX. Next comes CalcSum of everything so far as
                        ' two hex digits, then EOT.
                        strline = "" & Chr(&H2) & "0101" & "R0,R," & Hex(i).PadLeft(2, "0") & Chr(&H3)
                        strline = strline & Hex(mdlSMUSBVIEW.CalcSum(strline)).PadLeft(2, "0") & Chr(&H4)
                        CmdSend(newSerial, strline, retstr)
                        ' "BRAVANIA5" at 1-based position 14 records the slot as CX5 ("1"); any other
                        ' reply records it as GX6000 ("0").
                        If Mid(retstr, 14, 9) = "BRAVANIA5" Then
                            strBRAVANIA = strBRAVANIA & "1"
                        Else
                            strBRAVANIA = strBRAVANIA & "0"
                        End If
                    Next
                    ' Only the reply from the last slot queried is logged.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, retstr)
                End If
            End If

            ' The Finally block runs before this value reaches the caller, so the cradles are
            ' already added when True is returned.
            Return realBRAVANIA

        Catch ex As Exception
            ' After an exception the function falls through and returns False. The Finally block
            ' still adds cradles for slots classified before the failure.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & Chr(13) & Chr(10) & ex.StackTrace)
        Finally
            ' Runs on every exit, including the early Return False after the retries, when
            ' strBRAVANIA is empty and nothing is added.
            newSerial.Close()

            'BRAVANIA100 체크에서는 CalibStation 아무정보없이 객체만 생성해낸다.
            For i = 1 To strBRAVANIA.Length
                ' One cradle object is added per classified slot, in slot order. Only the first
                ' slot gets the port name; later ones are created without it. With strBRAVANIA
                ' "10", this adds a CradleCX5 on pt and then a CradleGX6000 without a port.
                If Mid(strBRAVANIA, i, 1) = "1" Then
                    If i = 1 Then
                        cx5 = New CradleCX5(pt)
                        cradles.Add(cx5)
                    Else
                        cx5a = New CradleCX5()
                        cradles.Add(cx5a)
                    End If
                Else
                    If i = 1 Then
                        gx6000 = New CradleGX6000(pt)
                        cradles.Add(gx6000)
                    Else
                        gx6000a = New CradleGX6000()
                        cradles.Add(gx6000a)
                    End If
                End If
            Next

            m_COMCheckControl = True
        End Try

    End Function

    '-------------------------------------------------------------------------------
    ' Command 수행 및 로그
    '-------------------------------------------------------------------------------
    Private Sub CmdSend(ByVal l_Serial As clsSerial, ByVal cmdStr As String, ByRef retStr As String)

        Dim bExpire As Boolean
        Dim tExpireTime As DateTime

        ' Both buffers are emptied so leftover bytes from an earlier exchange are not read as part
        ' of this reply.
        l_Serial.DiscardOutBuffer()
        l_Serial.DiscardInBuffer()

        l_Serial.Write(cmdStr)

        If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
            Try
                Dim fn As String
                ' In DEBUG mode the command is appended to a daily file per port. The sortable "s"
                ' format starts with yyyy-MM-dd, and removing the hyphens leaves yyyyMMdd for the
                ' file name. Logging errors are swallowed so they never affect the exchange.
                fn = StartupDirectory & "\log\" & "BRAVANIA" & l_Serial.PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                Dim fs As System.IO.FileStream = New System.IO.FileStream(fn, IO.FileMode.Append)
                Dim sr As System.IO.StreamWriter = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
                sr.WriteLine(Format(Now, "HH:mm:ss.ff") & " > " & mdlSMUSBVIEW.ReplaceEscStr(cmdStr))
                sr.Close()
                sr = Nothing
                fs = Nothing
            Catch ex As Exception
            End Try
        End If

        ' bExpire stays True unless EOT is seen; a timed-out reply is logged with "<<" instead of
        ' "<".
        bExpire = True
        retStr = ""
        tExpireTime = Now.AddSeconds(1)
        ' Input is collected for at most one second, and completion is judged only by whether the
        ' last character received is EOT. The check comes before each read, so one more 10 ms
        ' sleep follows the final read. On timeout retStr holds whatever arrived, possibly
        ' nothing.
        Do While Now < tExpireTime
            If Microsoft.VisualBasic.Right(retStr, 1) = Chr(&H4) Then
                bExpire = False
                Exit Do
            End If
            Threading.Thread.Sleep(10)
            If l_Serial.BytesToRead > 0 Then
                retStr = retStr & l_Serial.ReadExisting
            End If
        Loop

        If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
            Try
                Dim fn As String
                fn = StartupDirectory & "\log\" & "BRAVANIA" & l_Serial.PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                Dim fs As System.IO.FileStream = New System.IO.FileStream(fn, IO.FileMode.Append)
                Dim sr As System.IO.StreamWriter = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
                If bExpire = True Then
                    sr.WriteLine(Format(Now, "HH:mm:ss.ff") & " << " & mdlSMUSBVIEW.ReplaceEscStr(retStr))
                Else
                    sr.WriteLine(Format(Now, "HH:mm:ss.ff") & " < " & mdlSMUSBVIEW.ReplaceEscStr(retStr))
                End If
                sr.Close()
                sr = Nothing
                fs = Nothing
            Catch ex As Exception
            End Try
        End If

    End Sub
End Class
