' Drives a GX-6000 gas detector through a cradle link. The constructor sizes the per-sensor
' buffers for six sensors and lays out the device's flash memory map. MakeCmdStrAndSendCmdStr runs
' the text exchange: it sends a write-phase frame, and once the device acknowledges, it switches
' to read-phase polling until data arrives or the retries run out. SendStrReceiveBin does the same
' for binary replies. The calibration and serial-number methods set m_CommTimeOut, call the text
' exchange, then slice fixed offsets out of the returned string. g_comm_ok and
' g_MainForm.SetPortSignal are shared flags toggled around every exchange.
Option Strict Off
Option Explicit On


Imports DockingPC2.General
Imports System.Threading

Partial Public Class GX6000
    Inherits BaseDevice

    '*********************************************************
    '**
    '**  メモリーマップ
    '**
    '*********************************************************
    Protected SnapSectorSp As Long
    Protected SnapSectorEp As Long
    Protected SnapSectorSz As Long

    Protected m_ADValueAdd As BaseCommunication.StructureCommandResponse38
    Private mError As Boolean               'GX6000内部エラー

    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType
    Private GasLists(5) As GasIntervalListDataType
    Private tmpGasLists(5) As GasIntervalListDataType
    Private TimeCount(5) As Long
    Private cntEvent As Integer
    Private curDate As Date
    Private mBinDumpPath As String

    '+++++++++++ イベント対応 ++++++++++++++++++++++++++++
    Private mUnitEventCount As Long  'ユニットの総ﾚｺｰﾄﾞ数

    ''' <summary>
    ''' Visual Basic arrays are declared by upper bound, so GasDatas holds 1025 entries,
    ''' SettingDatas 513 and GasDataHist 7 by 513.
    ''' </summary>
    Private GasDatas(1024) As GasAlarmValuesType
    Private mDataCount As Long

    Private SettingDatas(512) As ChangeSettingType
    Private mSettingCnt As Long

    Private GasDataHist(6, 512) As GasHistoryValuesType

    Private GasDatasSnap(6) As SnapValuesType


    Private m_lastinterval As LastIDType


    '+++++++++++ 1秒波形 ++++++++++++++++++++++++++++++++++++++
    Protected m_DispPeakBar As BaseCommunication.StructureCommandResponse4
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'センサライフ警告
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Protected m_SensorLifeWarning As BaseCommunication.StructureCommandResponse4
    '詳細センサ状態表示
    Protected m_LifeStatus(5) As System.Int16

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '詳細OI 状態表示 ОI-1ｾﾝｻｰ OI-2ｾﾝｻｰ
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private m_OI(1) As System.Int16


    ''' <summary>
    ''' Every per-sensor array used by the command methods is sized here, so the constructor must
    ''' run before any read or parse touches them.
    ''' </summary>
    Public Sub New()

        m_SensorCount = 6
        m_SensorCmdCount = 6
        m_SensorDataCount = 6
        m_Model = "GX-6000"

        ' ReDim takes an upper bound, so n - 1 gives exactly n slots, one per sensor command.
        ReDim m_Sensor(m_SensorCmdCount - 1)
        ReDim m_Point.Read.Point(SensorCmdCount - 1)
        ReDim m_Point.Read.Point_l(SensorCmdCount - 1)
        ReDim m_unit.Read.Data(SensorCmdCount - 1)
        ReDim m_SensorType.Read.Type(SensorCmdCount - 1)
        ' Two buffers here are not tied to the sensor count: m_Ratio gets 5 slots and m_name gets
        ' 9.
        ReDim m_Ratio.Read.Data(4)
        ReDim m_FullScale.Read.Data(SensorCmdCount - 1)
        ReDim m_name.Read.Data(8)
        ReDim m_digit.Read.Data(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.judge(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.result(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.test(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.execDate(SensorCmdCount - 1)
        ' Station and user ID lists get 128 slots, with "-1" placed in slot 0 as their starting
        ' entry.
        ReDim m_StationID.Read.List(127)
        ReDim m_UserID.Read.List(127)
        m_StationID.Read.List(0) = "-1"
        m_UserID.Read.List(0) = "-1"
        ReDim m_SensorDate.Read.StartDate(SensorCmdCount - 1)
        ReDim m_PortChannel.Read.Sensor(SensorCmdCount - 1)
        ReDim m_PortChannel.keep.Sensor(SensorCmdCount - 1)
        ReDim m_FirstAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_FirstAlarm.Read.SensorIsLo(SensorCmdCount - 1)
        ReDim m_SecondAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_SecondAlarm.Read.SensorIsLo(SensorCmdCount - 1)
        ReDim m_STELAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_STELAlarm.Read.SensorIsLo(SensorCmdCount - 1)
        ReDim m_TWAAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_TWAAlarm.Read.SensorIsLo(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Read.SensorIsLo(SensorCmdCount - 1)
        ReDim m_NowDensityValue.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_NowDensityValue.Read.SensorIsLo(SensorCmdCount - 1)
        ' The A/D buffer has 16 channels, independent of the six sensors.
        ReDim m_ADValue.Read.Ch(15)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.Before(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.After(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.CalDate(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.BeforeIsLo(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.AfterIsLo(SensorCmdCount - 1)
        ReDim m_LastBump.Read.Before(SensorCmdCount - 1)
        ReDim m_LastBump.Read.After(SensorCmdCount - 1)
        ReDim m_LastBump.Read.CalDate(SensorCmdCount - 1)
        ReDim m_LastBump.Read.BeforeIsLo(SensorCmdCount - 1)
        ReDim m_LastBump.Read.AfterIsLo(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.GasName_l(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Unit_l(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.FullScale_l(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Digit_l(SensorCmdCount - 1)
        ReDim m_factor(SensorCmdCount - 1)
        ReDim m_ZeroSuppress.Data(SensorCmdCount - 1)
        ReDim m_ZeroFollower.Read.Sensor(SensorCmdCount - 1)
        ReDim m_ZeroFollower.keep.Sensor(SensorCmdCount - 1)

        Dim i As Integer
        ' All six life-status slots start at -101 until a device read replaces them.
        For i = 0 To 5
            m_LifeStatus(i) = -101
        Next

        m_lastinterval.UserID = ""
        m_lastinterval.StationID = ""
        m_lastinterval.SerialNo = ""

        ' These limits are assigned per model here, before any command runs.
        m_FlowError = 2000
        m_BatteryErrorAlkali = 3380
        m_BatteryErrorNiMH = 3440

        '++++++ 容量拡大(1GB) ++++++++++++++++++++++++++++
        IntervalSectorSp = &H40000      '開始アドレス(0x040000)
        IntervalSectorEp = &H4FF00      '終端アドレス(0x04FF00)
        IntervalSectorSz = &H100        '総容量(256byte)

        ' Calibarition data sector
        CalibrationSectorSp = &H70000   '開始アドレス(0x070000)
        CalibrationSectorEp = &H78000   '終端アドレス(0x078000)
        CalibrationSectorSz = &H8000    '総容量(32768byte)

        ' Log of Alarm Data Save Sector
        AlarmTrendSectorSp = &H10000    '開始アドレス(0x010000)
        ' The alarm trend and alarm head regions use the same start and end addresses, 0x10000 to
        ' 0x2B000, so they describe one flash area.
        AlarmTrendSectorEp = &H2B000    '終端アドレス(0x02B000)
        AlarmTrendSectorSz = &H3000     '総容量(12288byte)
        AlarmTrendSectorGap = &H180     '区間
        AlarmHeadSectorSp = &H10000     '開始アドレス(0x010000)
        AlarmHeadSectorEp = &H2B000     '終端アドレス(0x02B000)
        AlarmHeadSectorSz = &H3000      '総容量(12288byte)

        ' Log of Event Alarm Data Save Sector
        EventAlarmSectorSp = &H50000    '開始アドレス(0x050000)
        EventAlarmSectorEp = &H58000    '終端アドレス(0x058000)
        EventAlarmSectorSz = &H8000     '総容量(32768byte)
        ' Log of Event Trouble Data Save Sector
        EventTroubleSectorSp = &H60000  '開始アドレス(0x060000)
        EventTroubleSectorEp = &H68000  '終端アドレス(0x068000)
        EventTroubleSectorSz = &H8000   '総容量(32768byte)

        ' Snap shot
        SnapSectorSp = &H30000          '開始アドレス(0x030000)
        SnapSectorEp = &H3FF00          '終端アドレス(0x03FF00)
        SnapSectorSz = &H10000          '総容量(65536byte)

        ' System Device(m_Power)
        PowerSectorSp = &H0             '開始アドレス(0x000000)
        PowerSectorEp = &H8000          '終端アドレス(0x008000)
        PowerSectorSz = &H8000          '総容量(32768byte)

        ' 機器設定
        SettingSectorSp = &H80000       '開始アドレス(0x080000)
        SettingSectorEp = &H88000       '終端アドレス(0x088000)
        SettingSectorSz = &H8000        '総容量(32768byte)

        'File Size+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        LG_POWER_SZ = &H100             '設定情報構造体のｻｲｽﾞを定義
        LG_CALIBRATION_SZ = &H100       'データ構造体のｻｲｽﾞを定義
        LG_ALARM_EVENT_SZ = &H100       'データ構造体のｻｲｽﾞを定義
        LG_TROUBLE_EVENT_SZ = &H100     'データ構造体のｻｲｽﾞを定義
        LG_SNAP_REC_SZ = &H100          'キャプチャーレコードのサイズ
        LG_SETTING_SZ = &H100           '設定情報構造体のｻｲｽﾞを定義
        LG_ALARM_TREND_SZ = &H4000
        LG_ALARM_HEAD_SZ = &H100
        LG_ALARM_DATA_SZ = &H10         'ｻｲｽﾞは0x10=16bytes
        LG_ALARM_RECORD = &H2D0

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Flash device sector information (PC wise)                       '
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        FLASH_SIZE = &H100000           'Ver1.0.2.0⑥-A (1Mbyte)

        '++++++ 赤外通信拡張 +++++++++++++++++++++++++++++++++++++++++++
        IRDA_GETN = &H200               ' IrDA受信データ数定義

    End Sub


    '-----------------------------------------------------------------------------------------------------------
    '"<ID>"sends to the Model for Response.
    '-----------------------------------------------------------------------------------------------------------
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Short = 19) As Integer

        ' g_comm_ok stays False while the exchange is in progress and is set True on each return
        ' path.
        g_comm_ok = False

        Dim SourcePt As String = "01"
        ' The destination address is the cradle slave number in hex, padded to two characters,
        ' e.g. slave 10 gives "A" and then "0A".
        Dim DestPt As String = Hex(Cradle.SlaveNo).PadLeft(2, "0")   '2桁未満は0埋め(1-0+->)  

        Dim commandStr As String = ""
        Dim commandStr2 As String = ""

        Dim retryCmdCount As Integer
        Dim maxRetryCmd As Integer
        Dim getid_begin As String


        ' flag_col is the phase marker: "RQ,W,0000" while the command is being delivered, and
        ' "RQ,R," once the device has acknowledged and is being polled for the result.
        getid_begin = "0000RQ,W,"
        Dim flag_col As String = ""
        flag_col = "RQ,W,0000"

        Dim TmpMsg As String
        Dim ret As Integer
        Dim Index As Integer

        commandStr = cmd & "," & subcmd & "," & data
        ' Frame layout: STX, "0000RQ,W,", source "01", destination, phase marker,
        ' "cmd,subcmd,data", ETX, then the checksum of everything before it and the caller's
        ' terminator.
        commandStr2 = Chr(2) & getid_begin & SourcePt & DestPt & flag_col & commandStr & Chr(3)

        commandStr2 = commandStr2 & CalculateSum(commandStr2) & endStr

        retryCmdCount = 1
        ' Calibration checks (subcmd "C") get twice the retry budget, because the device can stay
        ' busy longer while it finishes.
        maxRetryCmd = 20
        If subcmd = "C" Then
            maxRetryCmd = 40
        End If

        ' Because And binds tighter than Or, the loop ends in the write phase once the count
        ' passes the smaller of g_Setting.MaxRetry and maxRetryCmd. In the read phase, only
        ' maxRetryCmd applies.
        Do
            '終了処理
            If retryCmdCount > g_Setting.MaxRetry And flag_col = "RQ,W,0000" _
                Or retryCmdCount > maxRetryCmd Then
                ' A device still busy, or that only acknowledged, when the retries run out has sent no data.
                If ret = 0 Then ret = -5

                ' Negative codes map to log text: -4 header, -3 response (NAK or short reply), -2
                ' checksum, -1 timeout. Anything else, including -5, is logged as a COM error.
                TmpMsg = "Command " & cmd & " "
                Select Case ret

                    Case -4
                        TmpMsg = TmpMsg & "Header error"
                    Case -3
                        TmpMsg = TmpMsg & "Response error"
                    Case -2
                        TmpMsg = TmpMsg & "Check sum error"
                    Case -1
                        TmpMsg = TmpMsg & "Timeout error"
                    Case Else
                        TmpMsg = TmpMsg & "COM error"
                End Select

                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, TmpMsg)

                g_comm_ok = True
                Return ret
            End If

            If retryCmdCount > 1 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retryCmdCount & ") ]")
            End If

            'シリアルポートに書き込み

            retStr = ""

            ' SetPortSignal marks the port as in use for the duration of the send, so other code
            ' can see that an exchange is active.
            g_MainForm.SetPortSignal = True                                 'ポート操作フラグON
            ret = g_Cradles(0).SendCommand(commandStr2, retStr)             '
            g_MainForm.SetPortSignal = False                                'ポート操作フラグOFF

            If ret = -1 Then  'タイムアウト
                TmpMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, TmpMsg)
            End If

            If ret = 0 Then

                ' A valid reply is at least 10 characters long and starts with the same 8
                ' characters as the request, i.e. STX followed by "0000RQ,".
                If retStr.Length < 10 Then ret = -4
                If retStr.Substring(0, 1) <> Chr(2) Then ret = -4
                If retStr.Substring(0, 8) <> commandStr2.Substring(0, 8) Then ret = -4
            End If

            If ret = 0 Then
                ' The checksum is verified only after the header passed, so -4 takes precedence
                ' over -2.
                If ChechSum(retStr) = False Then
                    ret = -2   'チェックサムエラー
                End If
            End If

            'メニュー操作中の場合
            If ret = 0 Then
                ' chkPos is a 0-based index into the full reply, including the header. A reply too
                ' short to hold the flag character counts as a response error.
                If retStr.Length - 1 < chkPos Then 'On Ethernet          Indexの指定方法はリクエストキーも含まれる
                    ret = -3
                Else
                    ' NAK (21) at the flag position rejects the command, while SUB (26) means the
                    ' device is still busy and is reported as -5.
                    If retStr.Substring(chkPos, 1) = Chr(21) Then
                        ret = -3
                    End If
                    If retStr.Substring(chkPos, 1) = Chr(26) Then
                        ret = -5
                    End If
                End If

            End If

            ' Every retry and every failure is echoed to the main form's log list.
            If retryCmdCount > 1 Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retryCmdCount & ") -> " & CStr(ret) & " ]")
            End If


            If ret = 0 Or ret = -5 Then


                ' In the write phase, an ACK means the command was taken. After a 100 ms pause,
                ' the next frame becomes a read-phase poll with an empty payload, since commandStr
                ' is cleared.
                If flag_col = "RQ,W,0000" And retStr.Substring(chkPos, 1) = Chr(6) Then

                    System.Threading.Thread.Sleep(100) 'PC2 EVENT READ Wating GX-6000 Error Ethernet/serial fix
                    flag_col = "RQ,R,"
                    commandStr = ""
                ElseIf ret = -5 And flag_col = "RQ,R," Then


                    ' A busy reply while polling is turned into a retry, waiting 1000 ms for
                    ' calibration checks and 100 ms otherwise.
                    If subcmd = "C" Then
                        System.Threading.Thread.Sleep(1000)
                    Else
                        System.Threading.Thread.Sleep(100) 'PC2 EVENT READ Wating GX-6000 Error Ethernet/serial fix
                    End If

                    ' Resetting ret to 0 makes the frame rebuild below resend the plain poll
                    ' rather than the NAK variant.
                    ret = 0
                Else
                    ' Any other accepted reply, including a busy reply still in the write phase,
                    ' is returned with its first 18 characters removed. The callers' offsets, such
                    ' as 10, index into this shortened string.
                    retStr = Mid(retStr, 19)
                    g_comm_ok = True
                    Return ret
                End If
            End If

            ' After a checksum error or another negative code from SendCommand, the retry frame
            ' carries NAK in place of the data, asking the device to repeat its answer. Timeouts,
            ' NAKs and header errors resend the normal frame.
            If ret < 0 AndAlso ret <> -1 And ret <> -3 And ret <> -4 Then      'タイムアウト以外
                '此処でも仕切り直し
                commandStr2 = Chr(2) & getid_begin & SourcePt & DestPt & flag_col & cmd & "," & subcmd & "," & Chr(21) & Chr(3)
                commandStr2 = commandStr2 & CalculateSum(commandStr2) & endStr
            Else
                commandStr2 = Chr(2) & getid_begin & SourcePt & DestPt & flag_col & commandStr & Chr(3)
                commandStr2 = commandStr2 & CalculateSum(commandStr2) & endStr
            End If

            ' The counter is not reset when the phase switches, so write-phase attempts count
            ' against the read-phase limit.
            retryCmdCount = retryCmdCount + 1

        Loop

    End Function


    '-----------------------------------------------------------------------------------------------------------
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer

        ' The binary exchange uses the same frame and phase handshake as the text one, but does no
        ' header or checksum test on the reply.
        g_comm_ok = False

        Dim SourcePt As String = "01"
        Dim DestPt As String = Hex(Cradle.SlaveNo).PadLeft(2, "0")   '2桁未満は0埋め(1-0+->)

        Dim commandStr2 As String = ""

        Dim retryCmdCount As Integer
        Dim getid_begin As String


        getid_begin = "0000RQ,W,"
        Dim flag_col As String = ""
        flag_col = "RQ,W,0000"

        Dim TmpMsg As String
        Dim ret As Integer
        Dim retLen As Integer

        ' Unlike the text exchange, the data payload is kept in every frame, including read-phase
        ' polls.
        commandStr2 = Chr(2) & getid_begin & SourcePt & DestPt & flag_col & cmd & "," & subcmd & "," & data & Chr(3)
        commandStr2 = commandStr2 & CalculateSum(commandStr2) & endStr

        ' The only exit limit here is g_Setting.MaxRetry, with no separate per-subcommand budget.
        retryCmdCount = 1

        Do
            '終了処理
            If retryCmdCount > g_Setting.MaxRetry Then
                ' A 24-byte status reply when the retries run out is not the requested data.
                If ret = 0 Then ret = -5
                TmpMsg = "Command " & cmd & " "
                Select Case ret

                    Case -4
                        TmpMsg = TmpMsg & "Header error"
                    Case -3
                        TmpMsg = TmpMsg & "Response error"
                    Case -2
                        TmpMsg = TmpMsg & "Check sum error"
                    Case -1
                        TmpMsg = TmpMsg & "Timeout error"
                    Case Else
                        TmpMsg = TmpMsg & "COM error"
                End Select

                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, TmpMsg)

                g_comm_ok = True
                Return ret
            End If

            If retryCmdCount > 1 Then
                g_MainForm.WriteLogList(2, "#" & DestPt & " [ " & cmd & " " & subcmd & " (" & retryCmdCount & ") ]")
            End If

            'シリアルポートに書き込み
            g_MainForm.SetPortSignal = True                                 'ポート操作フラグON
            ' retLen is set to the byte count expected before each send. The value left in retLen
            ' afterwards is what the 24-byte status test below reads.
            retLen = bytelen                                                ' 受信バイト数をセット
            ret = g_Cradles(0).SendCommand(commandStr2, retBin, retLen)     '
            g_MainForm.SetPortSignal = False                                'ポート操作フラグOFF

            If ret = -1 Then  'タイムアウト
                TmpMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, TmpMsg)

            End If

            If retryCmdCount > 1 Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retryCmdCount & ") -> " & CStr(ret) & " ]")
            End If

            If ret = 0 Then

                ' A 24-byte reply is treated as a status frame, with its flag at byte 19. Any
                ' other length with ret = 0 is returned at once as the data.
                If retLen = 24 Then

                    '電源立上げ処理中
                    If flag_col = "RQ,W,0000" And Chr(retBin(19)) = Chr(6) Then

                        System.Threading.Thread.Sleep(100) 'シリアル・赤外線通信時

                        ' The read-phase marker here is "RQ,R,0000", which differs from the
                        ' "RQ,R," used by the text exchange.
                        flag_col = "RQ,R,0000"

                    ElseIf flag_col = "RQ,R,0000" And Chr(retBin(19)) = Chr(26) Then

                        ' A busy flag while polling gets a 200 ms pause before the next poll. A
                        ' 24-byte reply with any other flag simply retries in the same phase.
                        System.Threading.Thread.Sleep(200)   'wait for reading EEProm

                        ret = 0

                    End If

                Else

                    g_comm_ok = True
                    Return ret

                End If

            End If


            ' The frame is rebuilt each pass so that a phase change made above takes effect on the
            ' next send.
            commandStr2 = Chr(2) & getid_begin & SourcePt & DestPt & flag_col & cmd & "," & subcmd & "," & data & Chr(3)
            commandStr2 = commandStr2 & CalculateSum(commandStr2) & endStr

            retryCmdCount = retryCmdCount + 1

        Loop

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Private Function ChechSum(ByVal cmdStr As String) As Boolean

        Dim str As String
        Dim chk As String


        ' InStr is 1-based, so its result is the count of characters up to and including the first
        ' ETX, and that whole prefix is summed.
        str = cmdStr.Substring(0, InStr(cmdStr, Chr(3)))
        ' The reply's checksum is taken as the two characters before the final one, so the reply
        ' must end with the checksum and a single terminator character. A 30-character reply, for
        ' example, yields indexes 27 and 28.
        chk = cmdStr.Substring(cmdStr.Length - 3, 2)

        If CalculateSum(str) = chk Then

            Return True

        End If

        Return False

    End Function
    '-----------------------------------------------------------------------------------------------------------

    Public Overrides Function ZeroCalibrationRead() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim i As Integer
        Dim data As String
        Dim bufStr As String, tmpStr As String

        Try
            ' TimeOutA is assigned before each call so that this exchange uses it as the
            ' communication timeout.
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "SZ"
            data = ""
            bufStr = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, "R", data, Chr(4), bufStr)
            If ret <> 0 Then Return ret

            For i = 1 To SensorCmdCount
                ' Each sensor has an 8-character hex field plus one separator, so sensor i starts
                ' at 10 + (i - 1) * 9, e.g. sensor 3 starts at 28.
                tmpStr = bufStr.Substring(10 + (i - 1) * 9, 8).Trim()
                ' "DDDDDDDD" marks a sensor with no value and is stored as -1. Other fields are
                ' converted by Hex2Single.
                If tmpStr = "DDDDDDDD" Then
                    m_ZeroCalibration.Read.SensorValue(i - 1) = -1
                Else
                    m_ZeroCalibration.Read.SensorValue(i - 1) = Hex2Single(tmpStr)
                End If
            Next

            Return 0

        Catch ex As Exception
            ' Any exception, such as a reply too short for the slices, is reported as -9.
            Return -9

        End Try

    End Function

    Public Overrides Function ZeroCalibrationWrite() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim data As String
        Dim bufStr As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "SZ"
            data = ""
            bufStr = ""
            ' The write sends no data; only the exchange result is returned.
            ret = MakeCmdStrAndSendCmdStr(cmd, "W", data, Chr(4), bufStr)
            If ret <> 0 Then Return ret

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    Public Overrides Function ZeroCalibrationCheck() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim i As Integer
        Dim data As String
        Dim bufStr As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "SZ"
            data = ""
            bufStr = ""
            ' Subcommand "C" gives the text exchange its 40-retry budget and its 1000 ms busy
            ' waits.
            ret = MakeCmdStrAndSendCmdStr(cmd, "C", data, Chr(4), bufStr)
            If ret <> 0 Then Return ret

            ' One status character per sensor, packed with no separator from offset 10. "1" is
            ' stored as 0 and "0" as 1, and any other character leaves the previous value
            ' unchanged.
            For i = 1 To SensorCmdCount
                'Ver1.0.2.0④
                If bufStr.Substring(10 + (i - 1), 1) = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                    'Ver1.0.2.0④
                ElseIf bufStr.Substring(10 + (i - 1), 1) = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    Public Overrides Function GasCalibrationRead() As Integer
        Dim ret As Integer
        Dim cmd As String
        Dim i As Integer
        Dim data As String
        Dim bufStr As String, tmpStr As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "S1"
            data = ""
            bufStr = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, "R", data, Chr(4), bufStr)
            If ret <> 0 Then Return ret

            ' When the reply starts with ACK at offset 10, no values are parsed and the stored
            ' readings stay as they were, yet 0 is still returned.
            If bufStr.Substring(10, 1) <> Chr(6) Then

                For i = 1 To SensorCmdCount
                    tmpStr = bufStr.Substring(10 + (i - 1) * 9, 8).Trim()
                    If tmpStr = "DDDDDDDD" Then
                        m_GasCalibration.Read.SensorValue(i - 1) = -1
                    Else
                        m_GasCalibration.Read.SensorValue(i - 1) = Hex2Single(tmpStr)
                    End If
                Next
            End If

            Return 0

        Catch ex As Exception
            Return -9

        End Try
    End Function


    Public Function GasCalibrationWrite(ByVal dat As String) As Integer
        Dim ret As Integer
        Dim cmd As String
        Dim i As Integer
        Dim data As String
        Dim bufStr As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "S1"
            ' The payload is passed through unchanged from the caller.
            data = dat
            bufStr = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, "W", data, Chr(4), bufStr)
            If ret <> 0 Then Return ret

            ' Result flags are one character plus one separator per sensor, so sensor i sits at 10
            ' + (i - 1) * 2, e.g. sensor 4 at 16. The flags use the same inverted mapping as the
            ' zero check.
            For i = 1 To SensorCmdCount
                'Ver1.0.2.0④
                If bufStr.Substring(10 + (i - 1) * 2, 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                    'Ver1.0.2.0④
                ElseIf bufStr.Substring(10 + (i - 1) * 2, 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next
            Return 0

        Catch ex As Exception
            Return -9

        End Try
    End Function


    Public Overrides Function SerialNumberRead() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim data As String
        Dim bufStr As String

        Try
            ' The value is cleared first, so any failed exchange leaves Nothing rather than a
            ' stale number.
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "IN"
            data = ""
            bufStr = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, "R", data, Chr(4), bufStr)
            If ret <> 0 Then Return ret

            ' A 20-character field of blanks is replaced by 20 dashes, so callers always see a
            ' non-blank value.
            If bufStr.Substring(10, 20).Trim <> "" Then
                m_SerialNumber.Read = bufStr.Substring(10, 20)
            Else
                m_SerialNumber.Read = "--------------------"
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim ret As Integer
        Dim cmd As String
        Dim data As String
        Dim bufStr As String
        Dim Index As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "IN"
            ' The serial number is padded to the 20-character field that the device echoes back.
            data = sno.PadRight(20)
            bufStr = ""

            ' シリアル番号設定
            Index = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, "W", data, Chr(4), bufStr)
                If ret <> 0 Then Return ret
                ' The write is confirmed only when the device's echo at offset 10 matches the
                ' padded data.
                If data = bufStr.Substring(10, data.Length) Then Exit Do
                ' Index is checked after each send, so with MaxRetry = 3 the command is sent four
                ' times before -5 is returned.
                If Index > g_Setting.MaxRetry Then Return -5
                Index = Index + 1
            Loop

            ' The stored value is taken from the device's echo, not from the caller's input.
            m_SerialNumber.Read = bufStr.Substring(10, 20)

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

End Class
