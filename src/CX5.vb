Partial Public Class CX5
    Inherits BaseDevice

    Dim mError As Boolean

    '----------------------------------------------------------------------------------
    'Download Log Data Structure
    '----------------------------------------------------------------------------------
    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType
    ''' <summary>
    ''' Arrays are declared by upper bound, so GasLists holds 3 entries, tmpGasLists 2, mkDt 6
    ''' bytes, GasDatas 129, SettingDatas 113 and GasDataHist 3 by 129.
    ''' </summary>
    Private GasLists(2) As GasIntervalListDataType
    Private tmpGasLists(1) As GasIntervalListDataType

    Private mkDt(5) As Byte

    Private TimeCount(2) As Long
    Private cntEvent As Integer
    Private curDate As Date
    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private GasDatas(128) As GasAlarmValuesType
    Private mDataCount As Long
    Private SettingDatas(112) As ChangeSettingType
    Private mSettingCnt As Long
    Private GasDataHist(2, 128) As GasHistoryValuesType
    Private m_lastinterval As LastIDType


    Protected m_AutoStopTime As Integer
    Protected m_AutoResetTime As Integer
    Protected m_TWA_A1H As Integer

    Protected m_AlarmPattern2 As BaseCommunication.StructureCommandResponse4
    Protected m_WakeupDateTime As String
    Protected m_wakeup As Integer
    Protected m_BumpFailAct As Integer
    Protected m_span_margin As Integer
    Protected m_OneTouchTime As Integer
    Protected m_OneTouchOnOff As Integer
    Protected m_Vibration As Integer
    Protected m_CalDateDay As BaseCommunication.StructureCommandResponse50
    Protected m_BumpDateDay As BaseCommunication.StructureCommandResponse50
    Protected m_DispPeakBar As BaseCommunication.StructureCommandResponse4

    Public Sub New()

        ' The counts are set first because every ReDim below takes its bound from
        ' m_SensorCmdCount. A bound of 2 gives three slots (0 to 2) for two sensors, and the alarm
        ' reads put a fixed value into slot 2.
        m_SensorCount = 2
        m_SensorCmdCount = 2
        m_SensorDataCount = 2 'Now Sensor Value
        m_Model = "CX-5"

        ReDim m_Sensor(m_SensorCmdCount)
        ReDim m_Point.Read.Point(m_SensorCmdCount) '01ch
        ReDim m_Point.Read.Point_l(m_SensorCmdCount) '01ch
        ReDim m_unit.Read.Data(m_SensorCmdCount) '01ch
        ReDim m_SensorType.Read.Type(m_SensorCmdCount)
        ' These arrays do not follow the sensor count: m_Ratio gets 5 entries, m_name 9 and
        ' m_ADValue 16 (bound 16 - 1).
        ReDim m_Ratio.Read.Data(4)
        ReDim m_FullScale.Read.Data(m_SensorCmdCount)
        ReDim m_name.Read.Data(8)
        ReDim m_digit.Read.Data(m_SensorCmdCount)
        ReDim m_ZeroCalibration.Read.SensorValue(m_SensorCmdCount)
        ReDim m_ZeroCalibration.Write.SensorIsOK(m_SensorCmdCount)
        ReDim m_GasCalibration.Read.SensorValue(m_SensorCmdCount)
        ReDim m_GasCalibration.Write.SensorIsOK(m_SensorCmdCount)

        ReDim m_BumpResult.Read.judge(m_SensorCmdCount)
        ReDim m_BumpResult.Read.result(m_SensorCmdCount)
        ReDim m_BumpResult.Read.test(m_SensorCmdCount)
        ReDim m_BumpResult.Read.execDate(m_SensorCmdCount)
        ReDim m_StationID.Read.List(127)
        ReDim m_UserID.Read.List(127)
        ' Slot 0 of both ID lists starts as "-1", while the other 127 entries stay Nothing until
        ' filled.
        m_StationID.Read.List(0) = "-1"
        m_UserID.Read.List(0) = "-1"
        ReDim m_SensorDate.Read.StartDate(m_SensorCmdCount)
        ReDim m_PortChannel.Read.Sensor(m_SensorCmdCount)

        ReDim m_PortChannel.keep.Sensor(m_SensorCmdCount)

        ReDim m_FirstAlarm.Read.SensorValue(m_SensorCmdCount)
        ReDim m_FirstAlarm.Read.SensorIsLo(m_SensorCmdCount)
        ReDim m_SecondAlarm.Read.SensorValue(m_SensorCmdCount)
        ReDim m_SecondAlarm.Read.SensorIsLo(m_SensorCmdCount)
        ReDim m_STELAlarm.Read.SensorValue(m_SensorCmdCount)
        ReDim m_STELAlarm.Read.SensorIsLo(m_SensorCmdCount)
        ReDim m_TWAAlarm.Read.SensorValue(m_SensorCmdCount)
        ReDim m_TWAAlarm.Read.SensorIsLo(m_SensorCmdCount)
        ReDim m_AutoCALDensity.Read.SensorValue(m_SensorCmdCount)
        ReDim m_AutoCALDensity.Read.SensorIsLo(m_SensorCmdCount)
        ReDim m_NowDensityValue.Read.SensorValue(m_SensorCmdCount)
        ReDim m_NowDensityValue.Read.SensorIsLo(m_SensorCmdCount)
        ReDim m_ADValue.Read.Ch(16 - 1)

        ReDim m_GasCalibration.Write.SensorIsOK(m_SensorCmdCount)

        ReDim m_GasCalibration.Write.SensorIsOK(m_SensorCmdCount)

        ReDim m_LastCalibration.Read.Before(m_SensorCmdCount)
        ReDim m_LastCalibration.Read.After(m_SensorCmdCount)

        ReDim m_LastCalibration.Read.CalDate(m_SensorCmdCount)
        ReDim m_LastCalibration.Read.BeforeIsLo(m_SensorCmdCount)
        ReDim m_LastCalibration.Read.AfterIsLo(m_SensorCmdCount)

        ReDim m_LastBump.Read.Before(m_SensorCmdCount)
        ReDim m_LastBump.Read.After(m_SensorCmdCount)
        ReDim m_LastBump.Read.CalDate(m_SensorCmdCount)
        ReDim m_LastBump.Read.BeforeIsLo(m_SensorCmdCount)
        ReDim m_LastBump.Read.AfterIsLo(m_SensorCmdCount)

        ReDim m_AllGasData.Read.GasName(m_SensorCmdCount)
        ReDim m_AllGasData.Read.Unit(m_SensorCmdCount)
        ReDim m_AllGasData.Read.FullScale(m_SensorCmdCount)
        ReDim m_AllGasData.Read.Digit(m_SensorCmdCount)

        ReDim m_AllGasData.Read.GasName_l(m_SensorCmdCount)
        ReDim m_AllGasData.Read.Unit_l(m_SensorCmdCount)
        ReDim m_AllGasData.Read.FullScale_l(m_SensorCmdCount)
        ReDim m_AllGasData.Read.Digit_l(m_SensorCmdCount)

        ReDim Me.m_factor(m_SensorCmdCount)

        ReDim m_ZeroSuppress.Data(m_SensorCmdCount)
        ReDim m_ZeroFollower.Read.Sensor(m_SensorCmdCount)
        ReDim m_ZeroFollower.keep.Sensor(m_SensorCmdCount)

        m_lastinterval.UserID = ""
        m_lastinterval.StationID = ""
        m_lastinterval.SerialNo = ""

        m_FlowError = 2000
        m_BatteryErrorAlkali = 3380
        m_BatteryErrorNiMH = 3440
        IntervalSectorSp = 46848
        IntervalSectorEp = 75904
        IntervalSectorSz = 128
        CalibrationSectorSp = 108800
        CalibrationSectorEp = 108800
        CalibrationSectorSz = 16384
        AlarmTrendSectorSp = 2048
        AlarmTrendSectorEp = 42368
        AlarmTrendSectorSz = 4480
        AlarmTrendSectorGap = 144
        AlarmHeadSectorSp = 2048
        AlarmHeadSectorEp = 42368
        AlarmHeadSectorSz = 4480
        EventAlarmSectorSp = 76032
        EventAlarmSectorEp = 76032
        EventAlarmSectorSz = 16384
        EventTroubleSectorSp = 92416
        EventTroubleSectorEp = 92416
        EventTroubleSectorSz = 16384
        PowerSectorSp = 0
        PowerSectorEp = 0
        PowerSectorSz = 2048
        SettingSectorSp = 125184
        SettingSectorEp = 125184
        SettingSectorSz = 1792
        LG_POWER_SZ = 16
        LG_CALIBRATION_SZ = 128
        LG_ALARM_EVENT_SZ = 128
        LG_TROUBLE_EVENT_SZ = 128
        LG_SETTING_SZ = 16
        LG_ALARM_DATA_SZ = 6
        LG_ALARM_RECORD = 720
        FLASH_SIZE = 131072
        IRDA_GETN = 64
        POINTER_SIDE = 126999
        POINTER_SIDE2 = 129047
        LOGA_POINTER_SP1 = 127414
        LOGA_POINTER_SP2 = 129462
        LOGA_POINTER_SIZE = 13
    End Sub
    ''' <summary>
    ''' Sends one text command and returns 0 with the reply body in retStr, or a negative code. The
    ''' codes are -1 timeout, -2 checksum, -3 NAK or too-short reply, -4 bad header and -5 busy or
    ''' no data; other values come as returned by SendCommand. The frame is STX, a fixed header, the
    ''' slave number, the phase code, "cmd,subcmd,data", ETX, a checksum and endStr. chkPos is the
    ''' 0-based index of the status character in the reply.
    ''' </summary>
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Short = 19) As Integer

        'Make command string
        g_comm_ok = False
        Dim remoteRS As String = "01"
        ' The slave number is written as at least two uppercase hex digits, so 10 gives "0A".
        Dim mySlaveNo As String = Hex(Cradle.SlaveNo).PadLeft(2, "0")
        Dim cmdStr2 As String
        Dim sendStr As String
        Dim endPos As Integer
        Dim retry As Integer
        Dim cmdStr As String = ""
        cmdStr = "0000RQ,W,"
        Dim errMsg As String
        Dim ret As Integer
        Dim acceptCode As String = ""
        ' acceptCode marks the phase. It is "RQ,W,0000" while the command is being written and
        ' "RQ,R," once the device has acknowledged and the loop only polls for the result.
        acceptCode = "RQ,W,0000"

        cmdStr2 = cmd & "," & subcmd & "," & data


        sendStr = STX & cmdStr & remoteRS & mySlaveNo & acceptCode & cmdStr2 & ETX
        sendStr = sendStr & CalculateSum(sendStr) & endStr

        retry = 1
        Dim acceptRetry As Integer = 20
        ' Subcommand "C" gets twice the poll budget and, further down, a longer wait while busy.
        If subcmd = "C" Then acceptRetry = 40
        Do While True
            ' And binds tighter than Or, so the write phase is limited by g_Setting.MaxRetry and
            ' the read phase by acceptRetry. With MaxRetry 3, three write attempts are sent and
            ' the check at retry 4 exits. Polling goes on until retry reaches 21 (41 for "C").
            If retry > g_Setting.MaxRetry And acceptCode = "RQ,W,0000" Or retry > acceptRetry Then
                ' A device still busy, or that only acknowledged, when the retries run out has sent no data.
                If ret = 0 Then ret = -5
                errMsg = "Command " & cmd & " "

                Select Case ret
                    Case -1
                        errMsg = errMsg & "Timeout error"
                    Case -2
                        errMsg = errMsg & "Check sum error"
                    Case -3
                        errMsg = errMsg & "Response error"
                    Case -4
                        errMsg = errMsg & "Header error"
                    Case Else
                        errMsg = errMsg & "COM error"
                End Select
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errMsg)
                '失敗で抜ける前に通信終了(防爆無線を想定)
                g_comm_ok = True
                Return ret
            End If
            If retry > 1 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") ]")
            End If

            ' Cleared before each send so that a reply from the previous attempt is not parsed
            ' again.
            retStr = ""
            g_MainForm.SetPortSignal = True
            ret = g_Cradles(0).SendCommand(sendStr, retStr)
            g_MainForm.SetPortSignal = False

            If ret = -1 Then
                errMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errMsg)
            End If
            ' Header check: the reply must start with STX and share the first 8 characters of the
            ' request frame.
            If ret = 0 Then
                If retStr.Length < 10 Then ret = -4
                If retStr.Substring(0, 1) <> STX Then ret = -4
                If retStr.Substring(0, 8) <> sendStr.Substring(0, 8) Then ret = -4
            End If

            If ret = 0 Then
                If ChechSum(retStr) = False Then ret = -2
            End If

            ' The character at chkPos is the device status. NAK gives -3 and 0x1A gives -5 (busy);
            ' a reply too short to hold it gives -3.
            If ret = 0 Then
                If retStr.Length - 1 < chkPos Then
                    ret = -3
                Else
                    If retStr.Substring(chkPos, 1) = NAK Then
                        ret = -3
                    End If
                    If retStr.Substring(chkPos, 1) = Chr(&H1A) Then ret = -5
                End If
            End If

            If retry > 1 Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & ret & " ]")
            End If

            ' A usable reply or busy status leads to three cases. An ACK in the write phase
            ' switches to polling with an empty body, and busy while polling waits and retries
            ' with ret reset to 0. Anything else returns, so busy during the write phase comes
            ' back as -5 at once.
            If ret = 0 Or ret = -5 Then
                '受信データありまたは容量オーバー
                If acceptCode = "RQ,W,0000" And retStr.Substring(chkPos, 1) = Chr(&H6) Then
                    Threading.Thread.Sleep(100)
                    acceptCode = "RQ,R,"
                    cmdStr2 = ""
                ElseIf ret = -5 And acceptCode = "RQ,R," Then
                    If subcmd = "C" Then
                        Threading.Thread.Sleep(1000)
                    Else
                        Threading.Thread.Sleep(100)
                    End If
                    ret = 0
                Else
                    ' Mid is 1-based, so the first 18 characters of the reply are dropped; callers
                    ' then skip 10 more to reach the payload.
                    retStr = Mid(retStr, 19)
                    g_comm_ok = True
                    Return ret
                End If

            End If
            ' isNg is 1 for codes below -1. Integer And Boolean works bitwise here (True is -1),
            ' so the test holds only for isNg 1 with ret other than -3 or -4, such as a checksum
            ' error -2. In that case the next frame carries NAK in place of the data to ask for a
            ' resend. Timeouts, NAK replies, header errors and busy polls resend the current frame
            ' unchanged.
            Dim isNg As Integer
            If ret >= 0 Or ret = -1 Then isNg = 0 Else isNg = 1
            If (isNg And ret <> -3 And ret <> -4) Then
                sendStr = STX & cmdStr & remoteRS & mySlaveNo & acceptCode & cmd & "," & subcmd & "," & NAK & ETX
                sendStr = sendStr & CalculateSum(sendStr) & endStr
            Else
                sendStr = STX & cmdStr & remoteRS & mySlaveNo & acceptCode & cmdStr2 & ETX
                sendStr = sendStr & CalculateSum(sendStr) & endStr
            End If
            retry = retry + 1
        Loop
    End Function
    ''' <summary>
    ''' Binary counterpart of MakeCmdStrAndSendCmdStr, with the same framing and phase codes, but
    ''' the reply lands in retBin and bytelen is the expected length. A 24-byte reply is taken as a
    ''' status frame and anything else as data. It sends no NAK frames and resends the full command
    ''' body in both phases. Both phases share one limit of g_Setting.MaxRetry passes.
    ''' </summary>
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        'Make command string
        g_comm_ok = False
        Dim remoteRS As String = "01"
        Dim mySlaveNo As String = Hex(Cradle.SlaveNo).PadLeft(2, "0")
        Dim cmdStr2 As String
        Dim retry As Integer
        Dim cmdStr As String = ""
        cmdStr = "0000RQ,W,"
        Dim errMsg As String
        Dim ret As Integer
        Dim acceptCode As String = ""
        acceptCode = "RQ,W,0000"
        Dim recvLen As Integer

        ' Built once up front and rebuilt at the end of each pass, so a change of acceptCode takes
        ' effect on the next send.
        cmdStr2 = STX & cmdStr & remoteRS & mySlaveNo & acceptCode & cmd & "," & subcmd & "," & data & ETX
        cmdStr2 = cmdStr2 & CalculateSum(cmdStr2) & endStr

        retry = 1
        Do While True
            If retry > g_Setting.MaxRetry Then
                ' A 24-byte status reply when the retries run out is not the requested data.
                If ret = 0 Then ret = -5

                errMsg = "Command " & cmd & " "

                Select Case ret
                    Case -1
                        errMsg = errMsg & "Timeout error"
                    Case -2
                        errMsg = errMsg & "Check sum error"
                    Case -3
                        errMsg = errMsg & "Response error"
                    Case -4
                        errMsg = errMsg & "Header error"
                    Case Else
                        errMsg = errMsg & "COM error"
                End Select

                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errMsg)
                '失敗で抜ける前に通信終了(防爆無線を想定)
                g_comm_ok = True
                Return ret
            End If
            If retry > 1 Then
                g_MainForm.WriteLogList(2, "#" & mySlaveNo & " [ " & cmd & " " & subcmd & " (" & retry & ") ]")
            End If

            g_MainForm.SetPortSignal = True
            ' recvLen is reset to bytelen before every attempt. After the call it is compared with
            ' 24 to tell a status frame from data.
            recvLen = bytelen
            ret = g_Cradles(0).SendCommand(cmdStr2, retBin, recvLen)
            g_MainForm.SetPortSignal = False

            If ret = -1 Then
                errMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errMsg)
            End If

            If retry > 1 Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & ret & " ]")
            End If

            If ret = 0 Then
                ' Status frame handling: byte 19 ACK in the write phase moves to polling with
                ' "RQ,R,0000", unlike the "RQ,R," of the text method. 0x1A while polling waits 200
                ' ms, and any other 24-byte reply is simply retried.
                If recvLen = 24 Then
                    If acceptCode = "RQ,W,0000" And Chr(retBin(19)) = Chr(&H6) Then
                        Threading.Thread.Sleep(100)
                        acceptCode = "RQ,R,0000"
                    ElseIf acceptCode = "RQ,R,0000" And Chr(retBin(19)) = Chr(&H1A) Then
                        Threading.Thread.Sleep(200)
                        ret = 0
                    End If
                Else
                    ' A reply of any other length with ret 0 is returned as received and ends the
                    ' exchange.
                    g_comm_ok = True
                    Return ret
                End If
            End If

            cmdStr2 = STX & cmdStr & remoteRS & mySlaveNo & acceptCode & cmd & "," & subcmd & "," & data & ETX
            cmdStr2 = cmdStr2 & CalculateSum(cmdStr2) & endStr
            retry = retry + 1

        Loop
    End Function

    ''' <summary>
    ''' Recomputes CalculateSum over everything up to and including the first ETX; InStr is 1-based,
    ''' so its result is the length through ETX. The sum is compared with the two characters just
    ''' before the last one. For a 30-character reply these are indexes 27 and 28, and index 29 is
    ''' the terminator.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim dat As String
        Dim chksumCurrent As String

        dat = cmdStr.Substring(0, InStr(cmdStr, ETX))
        chksumCurrent = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(dat) = chksumCurrent Then
            Return True
        Else
            Return False
        End If

    End Function

    '----------------------------------------------------------------------------------
    'Alarm Value
    '----------------------------------------------------------------------------------
#Region "Alarm Value"
    ''' <summary>
    ''' Reads the first alarm level of each sensor. All alarm methods parse the same way: skip 10
    ''' characters past the 18 already removed, then cut the last 4 (ETX, two checksum characters
    ''' and the terminator). The rest is split on commas, and field i-1 is converted with that
    ''' sensor's m_Point value. A reply with too few fields throws and comes back as -9, like any
    ''' other exception.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "A1"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer

            'Send command
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(&H4), retStr)
            If ret <> 0 Then Return ret

            retStr = Mid(retStr, 11)
            retStr = Mid(retStr, 1, Len(retStr) - 4)

            Dim retArray() As String
            retArray = Split(retStr, ",")

            For i As Integer = 1 To SensorCmdCount
                Dim data1str As String = retArray(i - 1)
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, data1str, m_Point.Read.Point(i - 1))
            Next

            ' Slot 2 exists only because the arrays hold m_SensorCmdCount + 1 entries, and every
            ' successful read sets it to a fixed -121.
            m_FirstAlarm.Read.SensorValue(2) = -121

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes the first alarm level of each sensor, then verifies and stores the device's echo.
    ''' Each value is formatted with its sensor's m_Point value, padded left to 5 characters and
    ''' joined by commas. For example, formatted values "50" and "100" give "   50,  100".
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "A1"
            Dim subcmd As String = "W"
            Dim data As String = ""
            Dim dataCma As String = ""
            Dim alarmCode As String = ""
            Dim retStr As String = ""
            Dim ret As Integer

            'Making command string
            For i As Integer = 0 To SensorCmdCount - 1
                alarmCode = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))

                data &= dataCma & alarmCode.PadLeft(5, " ")
                dataCma = ","
            Next

            'Send command
            Dim retry As Integer
            retStr = ""
            retry = 1
            ' Resends until the payload appears in the reply starting at index 10. The retry check
            ' comes after the comparison, so with MaxRetry 3 up to four sends are made before -5.
            ' A reply shorter than the payload throws and yields -9.
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(&H4), retStr)
                If ret <> 0 Then Return ret
                If data = retStr.Substring(10, data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop

            ' Values are parsed from the echo, so the stored levels are what the device reports
            ' after the write rather than the requested ones.
            retStr = Mid(retStr, 11)
            retStr = Mid(retStr, 1, Len(retStr) - 4)
            Dim retArray() As String
            retArray = Split(retStr, ",")

            For i As Integer = 1 To SensorCmdCount
                Dim data1str As String = retArray(i - 1)
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, data1str, m_Point.Read.Point(i - 1))
            Next

            m_FirstAlarm.Read.SensorValue(2) = -121
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same flow as FirstAlarmRead with command "A2", filling m_SecondAlarm.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "A2"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            Dim ret As Integer
            'Send command
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(&H4), retStr)
            If ret <> 0 Then Return ret

            retStr = Mid(retStr, 11)
            retStr = Mid(retStr, 1, Len(retStr) - 4)

            Dim retArray() As String
            retArray = Split(retStr, ",")

            For i As Integer = 1 To SensorCmdCount
                Dim data2str As String = retArray(i - 1)
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, data2str, m_Point.Read.Point(i - 1))
            Next

            m_SecondAlarm.Read.SensorValue(2) = -121
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same flow as FirstAlarmWrite with command "A2", storing the echoed levels in m_SecondAlarm.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "A2"
            Dim subcmd As String = "W"
            Dim data As String = ""
            Dim dataCma As String = ""
            Dim alarmCode As String = ""

            Dim retStr As String = ""
            Dim ret As Integer

            'Making command string
            For i As Integer = 0 To SensorCmdCount - 1
                alarmCode = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                data &= dataCma & alarmCode.PadLeft(5, " ")
                dataCma = ","
            Next

            'Send command
            Dim retry As Integer
            retStr = ""

            retry = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(&H4), retStr)
                If ret <> 0 Then Return ret
                If data = retStr.Substring(10, data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop

            retStr = Mid(retStr, 11)
            retStr = Mid(retStr, 1, Len(retStr) - 4)
            Dim retArray() As String
            retArray = Split(retStr, ",")

            For i As Integer = 1 To SensorCmdCount
                Dim data2str As String = retArray(i - 1)
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, data2str, m_Point.Read.Point(i - 1))
            Next

            m_SecondAlarm.Read.SensorValue(2) = -121
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "Auto Stop Timer"
    ''' <summary>Stop Timer</summary>
    Public ReadOnly Property AutoStopTime() As Integer
        Get
            Return m_AutoStopTime
        End Get
    End Property

    ''' <summary>Stop Timer Read</summary>
    Public Function AutoStopTimeRead() As Integer
        Try
            ' Cleared first so that any failure, including an exception, leaves 0 in AutoStopTime.
            m_AutoStopTime = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AI"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            'Send command
            Dim ret As Integer
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(&H4), retStr)
            If ret <> 0 Then Return ret

            ' The two characters at index 10 are hex. Prefixing "&H" lets the implicit
            ' string-to-Integer conversion parse them, so "1E" gives 30.
            m_AutoStopTime = "&H" & retStr.Substring(10, 2)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> Stop Timer Write </summary>
    ''' <param name="intervalTrendCycle"> 0 - 30 (min)</param>
    Public Function AutoStopTimeWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            ' The same reset to 0 as the read; the stored value comes only from the verified echo.
            m_AutoStopTime = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AI"
            Dim subcmd As String = "W"
            ' Sent as at least two uppercase hex digits, so 30 becomes "1E" and 5 becomes "05".
            Dim data As String = Hex(intervalTrendCycle).PadLeft(2, "0")
            Dim retStr As String = ""

            'Send command
            Dim retry As Integer
            Dim ret As Integer
            retry = 1
            ' The same echo loop as the alarm writes: up to MaxRetry + 1 sends, then -5.
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(&H4), retStr)
                If ret <> 0 Then Return ret
                If data = retStr.Substring(10, data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop


            m_AutoStopTime = "&H" & retStr.Substring(10, 2)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Auto Reset Time"
    ''' <summary>Reset Timer (min)</summary>
    Public ReadOnly Property AutoResetTime() As Integer
        Get
            Return m_AutoResetTime
        End Get
    End Property

#End Region

    End Class
