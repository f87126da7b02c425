' Holds the model-independent part of a gas detector driver: the flash sector layout, the last
' command responses read from the detector, the state of its automatic download, bump and
' calibration steps, and helpers for parsing a flash dump file and writing interval events to the
' log database. The sector layout fields are never set here, so a derived model class must fill
' them before the dump helpers run. It also implements every command through the MustOverride
' members. A dump is parsed by first locating its written range with getAdderss or getAlarmSp,
' then reading sectors with getFlashDump and stepping with NextOne, all by zero-based file
' offsets. Interval events are gathered in GasEvents by AddEvents and written by
' InsertIntervalEvents under a LOG_HEAD row that CheckDuplicateHead can look up first.
Option Explicit On

Imports System.IO
Imports System.IO.File
Imports System.Text.Encoding
Imports System.Text

''' <summary>
''' Only derived model classes can be created; they supply the commands, the flash layout and the
''' size values, while this class keeps per-detector state and the shared parsing and database code.
''' </summary>
Public MustInherit Class BaseDevice
    Inherits BaseCommunication


    ''' <summary>
    ''' Fill byte that InitializeBinary writes over a new dump file; it is the same FF that
    ''' getAdderss, getAlarmSp and NextOne test for when deciding that a sector holds nothing.
    ''' </summary>
    Protected Const BLANK As Long = &HFF
    ''' <summary>
    ''' The start mark used in this class is tested byte by byte as the pair EE EE in getAlarmSp and
    ''' search_EEEE rather than through this constant.
    ''' </summary>
    Protected Const START As Long = &HEEEE

    'for CGI
    Protected IntervalSectorSp As Long
    ''' <summary>
    ''' Ep is the offset of the last interval sector itself, not one past it: getAdderss and NextOne
    ''' both visit Ep, and a full forward scan in getAdderss ends with its index at Ep + Sz.
    ''' </summary>
    Protected IntervalSectorEp As Long
    ''' <summary>
    ''' Sector step for every interval walk; Ep - Sp has to be a whole multiple of it, otherwise the
    ''' Step loops in getAdderss stop short of Ep and never test that sector.
    ''' </summary>
    Protected IntervalSectorSz As Long

    Protected CalibrationSectorSp As Long
    Protected CalibrationSectorEp As Long
    Protected CalibrationSectorSz As Long

    Protected AlarmTrendSectorSp As Long
    Protected AlarmTrendSectorEp As Long
    Protected AlarmTrendSectorSz As Long
    Protected AlarmTrendSectorGap As Long


    ''' <summary>
    ''' Alarm head area: getAlarmSp tests the first four bytes at Sp and at Ep for the EE EE mark
    ''' and, when only the first is marked, scans between them in steps of Sz.
    ''' </summary>
    Protected AlarmHeadSectorSp As Long
    Protected AlarmHeadSectorEp As Long
    Protected AlarmHeadSectorSz As Long

    Protected EventAlarmSectorSp As Long
    Protected EventAlarmSectorEp As Long
    Protected EventAlarmSectorSz As Long

    Protected EventTroubleSectorSp As Long
    Protected EventTroubleSectorEp As Long
    Protected EventTroubleSectorSz As Long

    Protected AlarmWorkSectorSp As Long
    Protected AlarmWorkSectorEp As Long
    Protected AlarmWorkSectorESp As Long
    Protected AlarmWorkSectorSz As Long

    Protected PowerSectorSp As Long
    Protected PowerSectorEp As Long
    Protected PowerSectorSz As Long

    Protected SettingSectorSp As Long
    Protected SettingSectorEp As Long
    Protected SettingSectorSz As Long


    Protected LG_POWER_SZ As Integer
    Protected LG_CALIBRATION_SZ As Integer
    Protected LG_ALARM_EVENT_SZ As Integer
    Protected LG_TROUBLE_EVENT_SZ As Integer
    Protected LG_ALARM_TREND_SZ As Integer
    Protected LG_ALARM_HEAD_SZ As Integer
    Protected LG_ALARM_DATA_SZ As Integer
    Protected LG_ALARM_RECORD As Integer
    Protected LG_SNAP_REC_SZ As Integer
    Protected LG_SETTING_SZ As Integer
    Protected FLASH_SIZE As Long
    Protected IRDA_GETN As Integer


    Protected Const LG_PAGE As Integer = 128        'CX ROM 書き込み1ページサイズ 128Byte
    Protected POINTER_SIDE As Integer
    Protected POINTER_SIDE2 As Integer
    Protected LOGA_POINTER_SP1 As Long
    Protected LOGA_POINTER_SP2 As Long
    Protected LOGA_POINTER_SIZE As Integer
    Protected fData() As Byte
    Protected m_lastCalpage As Long
    ''' <summary>
    ''' One enum serves both as the requested action (Control) and the reported state (Status),
    ''' because the Control setter copies its value into m_Status.
    ''' </summary>
    Public Enum EnumControl
        ''' <summary>
        ''' Implicit values run from 0 for Standby to 14 for SelectStandby.
        ''' </summary>
        Standby
        Download
        BumpStandby
        CalibrationStandby
        ClearLogs
        GoOff
        BumpFail
        BumpSuccess
        CalibrationFail
        CalibrationSuccess
        GetParameter
        AlarmCheckStandby
        AlarmCheckFail
        AlarmCheckSuccess
        SelectStandby
        ' Steps shown for a cradle status of &HFF (frmMain.6.vb). They start at 32 so they never
        ' equal a state above or a PendingAutoFlag bit below.
        POWER_ON = 32
        ''' <summary>
        ''' HORIZONTAL_IN continues from POWER_ON, so this block runs from 33 up to 42 for
        ''' CONNECTED.
        ''' </summary>
        HORIZONTAL_IN
        HORIZONTAL_OUT
        EXHAUST_IN
        EXHAUST_OUT
        POWER_OFF
        SELF_ZERO_START
        SELF_ZERO_END
        SPAN_CHECK_START
        SPAN_CHECK_END
        CONNECTED
        ' PendingAutoFlag bit values under the names frmMain.12.vb uses (same bits as EnumAutoFlag).
        DownloadLogs = 1
        BumpMode = 2
        AlarmCheck = 4
        CalibrationTest = 8
        BumpTest = 16
    End Enum
    ''' <summary>
    ''' Bits of PendingAutoFlag: 1 download, 2 bump on docking, 4 scheduled auto process, 8
    ''' calibration due, 16 bump due.
    ''' </summary>
    Public Enum EnumAutoFlag As Short
        NOAUTO = 1
        BUMP = 2
        ALARMCHECK = 4
        CALIBRATION = 8
        DOWNLOAD = 16
    End Enum
    ''' <summary>
    ''' Detector states BusyState treats as free; compared with Status.
    ''' </summary>
    Public Enum EnumStatus
        ''' <summary>
        ''' Values run from 0 for Standby to 6 for GotoOFF.
        ''' </summary>
        Standby
        Measuring
        Logging
        Measurerate
        Calibrate
        Readlog
        GotoOFF
    End Enum
    Protected m_SensorCount As Short = 0
    Protected m_SensorCmdCount As Short = 0
    Protected m_SensorDataCount As Short = 0
    Protected m_Model As String
    Protected m_SerialNo As String = ""         'シリアル№
    Protected m_Station As String = ""          'ステーションID
    Protected m_User As String = ""             'ユーザーID
    Protected m_ID As Integer = -1
    Protected m_SendNo As Integer = -1
    ''' <summary>
    ''' Exposed through the Cradle property; nothing here creates it, so it stays Nothing until a
    ''' caller assigns one.
    ''' </summary>
    Protected m_DockingModule As BaseCradle
    Protected m_IsSelected As Boolean = False   ' 選択フラグ #store will remove
    Protected m_did As Boolean = False
    ''' <summary>
    ''' Not allocated until CylinderGasMapRedim runs; the default indexer's getter hides that by
    ''' returning an empty string.
    ''' </summary>
    Protected m_CylinderGasMap() As String
    ''' <summary>
    ''' Bit set of EnumAutoFlag values; 0 means no bit is set.
    ''' </summary>
    Protected m_PendingAutoFlag As Short = 0
    Protected m_AutoPowerOffTime As Date
    Protected m_IsAutoPowerOff As Boolean = False
    Protected m_Downloaded As Boolean = False
    Protected m_CompletelyReadParameters As Boolean = False
    ''' <summary>
    ''' m_Control and m_Status are written together by the Control setter; derived classes may
    ''' change m_Status on its own since it is protected.
    ''' </summary>
    Protected m_Control As EnumControl
    Protected m_Status As EnumControl
    Protected m_Sensor() As String
    Protected m_SensorBitNum As Integer
    Protected m_AutoBumpProcDone As Boolean
    Protected m_AutoCalProcDone As Boolean
    Protected m_BumpIsFail As Boolean
    Protected m_CalibrationIsFail As Boolean
    Protected m_BumpToCal As Boolean
    ''' <summary>
    ''' Backing field of the FlowUpperLevel property, despite its name.
    ''' </summary>
    Protected m_FlowError As Integer
    Protected m_BaseFlow As Integer
    Protected m_BatteryErrorAlkali As Integer
    Protected m_BatteryErrorNiMH As Integer
    Protected m_MaxFlow As Integer
    Protected m_err As Integer
    Protected m_ErrDescription As String
    ''' <summary>
    ''' General scratch values with public accessors; nothing in this class reads or writes them
    ''' besides those accessors.
    ''' </summary>
    Protected m_booleanTmp As Boolean
    Protected m_booleanTmp2 As Boolean
    Protected m_intTmp As Integer
    Protected m_intTmp2 As Integer
    Protected m_datetimeTmp As Date
    Protected mCount As Short
    Protected mDates(512) As DateTime
    Protected NAK_AF As Boolean = False
    Protected NAK_UI As Boolean = False
    Protected NAK_UW As Boolean = False
    Protected NAK_BN As Boolean = False
    Protected NAK_UA As Boolean = False
    Protected NAK_LB As Boolean = False
    Protected NAK_LA As Boolean = False
    Protected NAK_G1 As Boolean = False
    Protected NAK_LJ As Boolean = False
    ''' <summary>
    ''' Private, so derived classes can only reach these two messages through the
    ''' LastSubStatusMessage and LastFailLogMessage properties.
    ''' </summary>
    Private m_LastSubStatusMessage As String
    Private m_LastFailLogMessage As String
    'Command parameter   ***************************************************
    Protected m_Point As StructureCommandResponse22 'ポイント
    Protected m_SensorType As StructureCommandResponse26 'センサー種別
    Protected m_Ratio As StructureCommandResponse27 'センサーRatio
    Protected m_FullScale As StructureCommandResponse27 'センサーFull Scale
    Protected m_digit As StructureCommandResponse27   '小数点桁数
    Protected m_unit As StructureCommandResponse28   '単位
    Protected m_name As StructureCommandResponse28
    Protected m_ZeroCalibration As StructureCommandResponse1 ' ゼロ校正
    Protected m_GasCalibration As StructureCommandResponse1 ' ガス校正
    Protected m_SerialNumber As StructureCommandResponse3 ' シリアル番号
    Protected m_ManufactureNumber As StructureCommandResponse3 ' 製造番号
    Protected m_StationID As StructureCommandResponse23 ' ステーションID
    Protected m_UserID As StructureCommandResponse25 ' ユーザID
    Protected m_PortChannel As StructureCommandResponse7 ' ポートチャネル
    Protected m_DateTime As StructureCommandResponse6 ' 日時
    Protected m_FirstAlarm As StructureCommandResponse2 ' 第1警報
    Protected m_SecondAlarm As StructureCommandResponse2 ' 第2警報
    Protected m_STELAlarm As StructureCommandResponse2 ' STEL警報
    Protected m_TWAAlarm As StructureCommandResponse2 ' TWA警報
    Protected m_AutoCALDensity As StructureCommandResponse2 ' 自動校正濃度
    Protected m_AlarmPattern As StructureCommandResponse4 ' 警報パターン
    Protected m_CalibrationInterval As StructureCommandResponse4 ' 校正間隔
    Protected m_IntervalTrendCycle As StructureCommandResponse4 ' 間隔トレンドサイクル
    Protected m_IDVisibleOnOff As StructureCommandResponse4 ' ID画面表示スイッチ
    Protected m_CalibrationReminder As StructureCommandResponse4 ' 校正リマインダ
    Protected m_CalibrationPeriodCheckMethod As StructureCommandResponse4 ' 校正期間チェック手法
    Protected m_LaunchBreakOnOff As StructureCommandResponse4 ' スタート/ストップスイッチ
    Protected m_AlarmSilenceOnOff As StructureCommandResponse4 ' 警報消音スイッチ
    Protected m_ConfirmationBeep As StructureCommandResponse4 ' 確認ビープ
    Protected m_DataLogOverwriteOnOff As StructureCommandResponse4 ' データログ上書きスイッチ
    Protected m_LCDBacklightTime As StructureCommandResponse4 ' LCDバックライト時間
    Protected m_NowDensityValue As StructureCommandResponse8 ' 現在の各ガス値
    Protected m_RomNumber As StructureCommandResponse9 ' ROM番号
    Protected m_SUMValue As StructureCommandResponse9     'SUM値
    Protected m_ADValue As StructureCommandResponse10 '生のAD値
    Protected m_DataLogClear As StructureCommandResponse11 ' データログクリア
    Protected m_PowerOff As StructureCommandResponse11 ' 電源オフ
    Protected m_DefaultSet As StructureCommandResponse11 ' デフォルトセット
    Protected m_LCDContrast As StructureCommandResponse4 ' LCDコントラスト
    Protected m_LastCalibration As StructureCommandResponse19 ' 最終校正
    Protected m_LastBump As StructureCommandResponse19 ' 最終バンプ
    Protected m_AllGasData As StructureCommandResponse15 ' 全ガスデータ
    Protected m_ZeroSuppress As StructureCommandResponse31 ' ゼロサプレス
    Protected m_ZeroFollower As StructureCommandResponse7 ' ゼロフォロー
    Protected m_Complete As StructureCommandResponse18 '完了検知
    Protected m_BalvePomp As StructureCommandResponse4 'バルブポンプ
    Protected m_OxyAlarmType As StructureCommandResponse4 'IR
    Protected m_destination As StructureCommandResponse4
    Protected m_AutoZero As StructureCommandResponse4
    Protected m_DemandZero As StructureCommandResponse29
    Protected m_LBMode As StructureCommandResponse32
    Protected m_PasswordOnOff As StructureCommandResponse4 ' A-1 Password ON/OFF
    Protected m_Password As StructureCommandResponse9 ' A-1 Password
    Protected m_UserPasswordOnOff As StructureCommandResponse4 ' A-2 Password ON/OFF
    Protected m_UserPassword As StructureCommandResponse9 ' A-2 Password
    Protected m_PasswordProtection As StructureCommandResponse4 ' Password Protection
    Protected m_CalLimitChekALL As Short                ' #57 校正期間限度超過チェック
    Protected m_BumpLimitChekALL As Short               ' #58 バンプ期間限度超過チェック
    Protected m_PumpOffDisplay As Short
    Protected m_BumpInterval As StructureCommandResponse4 'バンプ感覚
    Protected m_BumpPeriodCheckMethod As StructureCommandResponse4 'バンプ期間チェック手法
    Protected m_IRAutoRange As StructureCommandResponse4 'IR オートレンジ
    Protected m_LogaRemainDisp As StructureCommandResponse4 'ログ残容量表示
    Protected m_AlarmPointDisp As StructureCommandResponse4 'アラーム発生個数表示
    Protected m_DateFormat As StructureCommandResponse4 '日付形式
    Protected m_PressureOffset As StructureCommandResponse12 '圧力オフセット
    Protected m_FlowValueThreshold As StructureCommandResponse21 '流量閾値
    Protected m_BumpCond As StructureCommandResponse40 'バンプ基準（下限・上限）
    Protected m_BumpReminder As StructureCommandResponse4 'バンプ期間リマインダー
    Protected m_BumpFunc As StructureCommandResponse4 'バンプ機能
    Protected m_BumpResult As StructureCommandResponse41 'バンプ結果
    Protected m_AlarmFunction As StructureCommandResponse4 '警報機能
    Protected m_SPENo As StructureCommandResponse9 'SPE NO
    Protected m_SensorDate As StructureCommandResponse44 'センサー期間
    Protected m_Inert1st As Single '不活性濃度1st
    Protected m_Inert2nd As Single '不活性濃度2nd
    Protected m_LCDInverse As StructureCommandResponse4 'LCDInverse
    Protected m_KeySound As StructureCommandResponse4 'Key Sound
    Protected m_Mandown As StructureCommandResponse45 'Maｎdown
    Protected m_Language As StructureCommandResponse4 'Language
    Protected m_LeakCo As StructureCommandResponse4 'Leak Co
    Protected m_CSA As StructureCommandResponse4 'CSA
    Protected m_PID As StructureCommandResponse46
    ''' <summary>
    ''' Read through the Factor property, which has no bounds guard, so the array must be sized
    ''' before any Factor call.
    ''' </summary>
    Protected m_factor() As Single

#Region "=== MustOverride ==="
    ' Command
    Public MustOverride Function ZeroCalibrationRead() As Integer
    Public MustOverride Function ZeroCalibrationWrite() As Integer
    Public MustOverride Function ZeroCalibrationCheck() As Integer
    Public MustOverride Function GasCalibrationRead() As Integer
    Public MustOverride Function SerialNumberRead() As Integer
    Public MustOverride Function SerialNumberWrite(ByVal sno As String) As Integer
    Public MustOverride Function ManufactureNumberRead() As Integer
    Public MustOverride Function ManufactureNumberWrite(ByVal sno As String) As Integer
    Public MustOverride Function StationIDRead() As Integer
    Public MustOverride Function StationIDWrite(ByVal lst() As String) As Integer
    Public MustOverride Function UserIDRead() As Integer
    Public MustOverride Function UserIDWrite(ByVal uid() As String) As Integer
    Public MustOverride Function PortChannelRead() As Integer
    Public MustOverride Function PortChannelWrite(ByVal lst() As Integer) As Integer
    Public MustOverride Function DateTimeRead() As Integer
    Public MustOverride Function DateTimeWrite(ByVal dateTimeData As Date) As Integer
    Public MustOverride Function FirstAlarmRead() As Integer
    Public MustOverride Function FirstAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer ' #010
    Public MustOverride Function SecondAlarmRead() As Integer
    Public MustOverride Function SecondAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer ' #010
    Public MustOverride Function STELAlarmRead() As Integer
    Public MustOverride Function STELAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer ' #010
    Public MustOverride Function TWAAlarmRead() As Integer
    Public MustOverride Function TWAAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer ' #010
    Public MustOverride Function AutoCALDensityRead() As Integer
    Public MustOverride Function AutoCALDensityWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer ' #010
    Public MustOverride Function AlarmPatternRead() As Integer
    Public MustOverride Function AlarmPatternWrite(ByVal isOn As Integer) As Integer ' #055_2
    Public MustOverride Function CalibrationIntervalRead() As Integer
    Public MustOverride Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
    Public MustOverride Function IntervalTrendCycleRead() As Integer
    Public MustOverride Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer ' #055_2
    Public MustOverride Function IDVisibleOnOffRead() As Integer
    Public MustOverride Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer    ' #055_2
    Public MustOverride Function CalibrationReminderRead() As Integer
    Public MustOverride Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function CalibrationPeriodCheckMethodRead() As Integer
    Public MustOverride Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
    Public MustOverride Function LaunchBreakOnOffRead() As Integer
    Public MustOverride Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer 'vmm changes
    Public MustOverride Function AlarmSilenceOnOffRead() As Integer
    Public MustOverride Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer ' #055_2
    Public MustOverride Function ConfirmationBeepRead() As Integer
    Public MustOverride Function ConfirmationBeepWrite(ByVal isOn As Integer) As Integer  ' #055_2
    Public MustOverride Function DataLogOverwriteOnOffRead() As Integer
    Public MustOverride Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer    ' #055_2
    Public MustOverride Function LCDBacklightTimeRead() As Integer
    Public MustOverride Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
    Public MustOverride Function NowDensityValueRead() As Integer
    Public MustOverride Function RomNumberRead() As Integer
    Public MustOverride Function SUMValueRead() As Integer
    Public MustOverride Function ADValueRead() As Integer
    Public MustOverride Function DataLogClearExec() As Integer
    Public MustOverride Function DataLogClearRead() As Integer
    Public MustOverride Function DataLogClearWrite(ByVal isOn As Integer) As Integer    ' #055_2
    Public MustOverride Function PowerOffWrite() As Integer
    Public MustOverride Function FlashMemoryDumpRead(ByVal filename As String) As Integer    ' #034
    Public MustOverride Function DefaultSetWrite() As Integer
    Public MustOverride Function FactoryRestore() As Integer    ' #034
    Public MustOverride Function FactorySave() As Integer    ' #034
    Public MustOverride Function LCDContrastRead() As Integer
    Public MustOverride Function LCDContrastWrite(ByVal contrast As Integer) As Integer ' #080
    Public MustOverride Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer ' #086
    Public MustOverride Function GasCalibrationCheck2() As Integer ' #086
    Public MustOverride Function LastCalibrationRead() As Integer
    ''' <summary>
    ''' The logging subs take an open General.OleDbCon from the caller rather than opening their
    ''' own, unlike getLastLoadDate below.
    ''' </summary>
    Public MustOverride Sub InsertLastCalHist(ByVal logOleDB As General.OleDbCon)
    Public MustOverride Sub UpdatePortCal(ByVal logOleDB As General.OleDbCon)    ' #136
    Public MustOverride Function LastBumpRead() As Integer
    Public MustOverride Sub UpdatePortBump(ByVal logOleDB As General.OleDbCon)   ' #136
    Public MustOverride Sub InsertLastBumpHist(ByVal logOleDB As General.OleDbCon)
    Public MustOverride Function AllGasDataRead() As Integer
    Public MustOverride Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String, ByVal gas_l() As String, ByVal unit_l() As String, ByVal fullscale_l() As String, ByVal digit_l() As String) As Integer
    Public MustOverride Function ZeroSuppressRead() As Integer
    Public MustOverride Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer ' #010
    Public MustOverride Function ZeroFollowerRead() As Integer
    Public MustOverride Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer ' #010
    Public MustOverride Function CheckComplete(ByVal cmd As String) As Boolean
    Public MustOverride Function BalvePompRead() As Integer    ' vmm changes
    Public MustOverride Function BalvePompWrite(ByVal value As Integer) As Integer ' #055_2
    Public MustOverride Function OxyAlarmTypeRead() As Integer
    Public MustOverride Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer    ' vmm changes
    Public MustOverride Function DestinationRead() As Integer
    Public MustOverride Function DestinationWrite(ByVal language As Integer) As Integer    ' #055_2
    Public MustOverride Function AutoZeroRead() As Integer
    Public MustOverride Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer    ' #055_2
    Public MustOverride Function DemandZeroRead() As Integer
    Public MustOverride Function DemandZeroWrite(ByVal DemandZero As Integer) As Integer ' #054_7
    Public MustOverride Function LBModeRead() As Integer
    Public MustOverride Function LBModeWrite(ByVal Inert As Integer, ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer 'vmm changes ' #059_43
    Public MustOverride Function PasswordProtectionRead() As Integer
    Public MustOverride Function PasswordProtectionWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function BumpIntervalRead() As Integer
    Public MustOverride Function BumpIntervalWrite(ByVal BumpPeriod As Integer) As Integer
    Public MustOverride Function BumpPeriodCheckMethodRead() As Integer
    Public MustOverride Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
    Public MustOverride Function IRAutoRangeRead() As Integer
    Public MustOverride Function IRAutoRangeWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function LogaRemainDispRead() As Integer
    Public MustOverride Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function AlarmPointDispRead() As Integer
    Public MustOverride Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function DateFormatRead() As Integer
    Public MustOverride Function DateFormatWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function FlowValueThresholdRead() As Integer
    Public MustOverride Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
    Public MustOverride Function BumpFuncRead() As Integer
    Public MustOverride Function BumpExec() As Integer
    Public MustOverride Function SensorDateRead() As Integer
    Public MustOverride Function SensorDateWrite(ByVal sensorValue() As String) As Integer
    Public MustOverride Function Inert1stRead() As Integer
    Public MustOverride Function Inert1stWrite(ByVal sensorValue As Single) As Integer
    Public MustOverride Function Inert2ndRead() As Integer
    Public MustOverride Function Inert2ndWrite(ByVal sensorValue As Single) As Integer
    Public MustOverride Function LCDInverseRead() As Integer
    Public MustOverride Function LCDInverseWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function KeySoundRead() As Integer
    Public MustOverride Function KeySoundWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function MandownRead() As Integer
    Public MustOverride Function MandownWrite(ByVal dat() As Integer) As Integer
    Public MustOverride Function LanguageRead() As Integer
    Public MustOverride Function LanguageWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function LeakCoRead() As Integer
    Public MustOverride Function LeakCoWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function CSARead() As Integer
    Public MustOverride Function CSAWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function PIDRead() As Integer

    ' #004 Auto Compatibility Check
    Friend MustOverride Function FactorRead() As Integer

    Friend MustOverride Sub InsertCalHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date, ByVal calDatePcStart As Date)    ' #136
    Friend MustOverride Sub MakeCalErrHeader(ByVal dates As Date)

    Friend MustOverride Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date, ByVal calDatePcStart As Date)    ' #136
    Friend MustOverride Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal before_concentration As Single, ByVal judge As Single, ByVal LoFlag As Short)
    Friend MustOverride Sub setHistBuffer(ByVal dates As Date)

    Friend MustOverride Sub InsertAlarmCheck(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
    Friend MustOverride Sub setHeaderBuffer()
    Friend MustOverride Function DownloadLogs(ByVal filename As String) As Integer
    Friend MustOverride Function getAllParameter() As Integer
    Friend MustOverride Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As Date) As Integer
    Friend MustOverride Sub Prepare_read()
    Friend MustOverride Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
    Public MustOverride Function UserPasswdRead() As Integer

    ''' <summary>
    ''' Reads the second alarm latching (pattern) setting. Only the CX-5 has one; other models
    ''' return -1.
    ''' </summary>
    Public Overridable Function AlarmLatching2ndRead() As Integer
        Return -1
    End Function

#End Region


#Region "=== Property ==="
    ''' <summary>
    ''' Stored exactly as given; callers combine EnumAutoFlag bits themselves, for example 2 Or 8
    ''' gives 10, holding both the bump-on-docking and calibration-due bits.
    ''' </summary>
    Public Property PendingAutoFlag() As Short
        Get
            Return m_PendingAutoFlag
        End Get
        Set(ByVal value As Short)
            m_PendingAutoFlag = value
        End Set
    End Property

    ''' <summary>
    ''' idx is the upper bound, so CylinderGasMapRedim(3) gives four entries, 0 to 3; ReDim without
    ''' Preserve drops every earlier entry, leaving all of them Nothing.
    ''' </summary>
    Public Sub CylinderGasMapRedim(ByVal idx As Integer)
        ReDim m_CylinderGasMap(idx)
    End Sub

    ''' <summary>
    ''' Default property, so a device object can be indexed directly. Reads are guarded: an index
    ''' outside the array, or an array never sized, ends in the Catch and yields an empty string.
    ''' Writes have no guard and throw in those same cases, so CylinderGasMapRedim has to run first.
    ''' </summary>
    Default Public Property CylinderGasMap(ByVal idx As Integer) As String
        Get
            Try
                Return m_CylinderGasMap(idx)
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            m_CylinderGasMap(idx) = value
        End Set
    End Property

    Public ReadOnly Property SensorCount() As Short
        Get
            Return m_SensorCount
        End Get
    End Property

    Public ReadOnly Property SensorCmdCount() As Short
        Get
            Return m_SensorCmdCount
        End Get
    End Property

    Public ReadOnly Property SensorDataCount() As Short
        Get
            Return m_SensorDataCount
        End Get
    End Property

    ''' <summary>
    ''' Set only by derived classes through m_Model; the SerialNo setter depends on its exact text.
    ''' </summary>
    Public ReadOnly Property Model() As String
        Get
            Return m_Model
        End Get
    End Property

    Public Property SerialNo() As String
        Get
            Return m_SerialNo
        End Get
        Set(ByVal value As String)
            ' Only the exact Model text CX-5 truncates: Mid keeps at most the first 16 characters,
            ' so a 20-character value is stored as its first 16 and shorter values pass unchanged.
            ' Both the plain string and the Read member of m_SerialNumber get the same text, so
            ' the two views stay in step.
            If Model = "CX-5" Then
                m_SerialNo = Mid(value, 1, 16)
                m_SerialNumber.Read = Mid(value, 1, 16)
            Else
                m_SerialNo = value
                m_SerialNumber.Read = value
            End If
        End Set
    End Property

    Public Property Station() As String
        Get
            Return m_Station
        End Get
        Set(ByVal value As String)
            m_Station = value
        End Set
    End Property

    Public Property User() As String
        Get
            Return m_User
        End Get
        Set(ByVal value As String)
            m_User = value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the docking module field m_DockingModule under the name Cradle.
    ''' </summary>
    Public Property Cradle() As BaseCradle
        Get
            Return m_DockingModule
        End Get
        Set(ByVal value As BaseCradle)
            m_DockingModule = value
        End Set
    End Property

    Public Property LastSubStatusMessage() As String
        Get
            Return m_LastSubStatusMessage
        End Get
        Set(ByVal value As String)
            m_LastSubStatusMessage = value
        End Set
    End Property

    Public Property LastFailLogMessage() As String
        Get
            Return m_LastFailLogMessage
        End Get
        Set(ByVal value As String)
            m_LastFailLogMessage = value
        End Set
    End Property

    Public Property AutoPowerOffTime() As Date
        Get
            Return m_AutoPowerOffTime
        End Get
        Set(ByVal value As Date)
            m_AutoPowerOffTime = value
        End Set
    End Property

    Public Property IsAutoPowerOff() As Boolean
        Get
            Return m_IsAutoPowerOff
        End Get
        Set(ByVal value As Boolean)
            m_IsAutoPowerOff = value
        End Set
    End Property

    Public Property Downloaded() As Boolean
        Get
            Return m_Downloaded
        End Get
        Set(ByVal value As Boolean)
            m_Downloaded = value
        End Set
    End Property

    Public Property CompletelyReadParameters() As Boolean
        Get
            Return m_CompletelyReadParameters
        End Get
        Set(ByVal value As Boolean)
            m_CompletelyReadParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside; it changes whenever Control is assigned or a derived class writes
    ''' m_Status.
    ''' </summary>
    Public ReadOnly Property Status() As EnumControl
        Get
            Return m_Status
        End Get
    End Property

    Public Property Control() As EnumControl
        Get
            Return m_Control
        End Get
        Set(ByVal value As EnumControl)
            ' Setting Control also overwrites Status with the same value, so right after an
            ' assignment both report the new step until a derived class changes m_Status alone.
            m_Control = value
            m_Status = value
        End Set
    End Property

    ''' <summary>
    ''' No guard on idx: m_Sensor must already be sized by a derived class, otherwise both get and
    ''' set throw.
    ''' </summary>
    Public Property Sensor(ByVal idx As Integer) As String
        Get
            Return m_Sensor(idx)
        End Get
        Set(ByVal Value As String)
            m_Sensor(idx) = Value
        End Set
    End Property

    Public Property SensorBitNum() As Integer
        Get
            Return m_SensorBitNum
        End Get
        Set(ByVal value As Integer)
            m_SensorBitNum = value
        End Set
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsSelected = value
        End Set
    End Property

    Public Property Did() As Boolean
        Get
            Return m_did
        End Get
        Set(ByVal value As Boolean)
            m_did = value
        End Set
    End Property

    Public Property BumpIsFail() As Boolean
        Get
            Return m_BumpIsFail
        End Get
        Set(ByVal value As Boolean)
            m_BumpIsFail = value
        End Set
    End Property

    Public Property AutoBumpProcDone() As Boolean
        Get
            Return m_AutoBumpProcDone
        End Get
        Set(ByVal value As Boolean)
            m_AutoBumpProcDone = value
        End Set
    End Property

    Public Property AutoCalProcDone() As Boolean
        Get
            Return m_AutoCalProcDone
        End Get
        Set(ByVal value As Boolean)
            m_AutoCalProcDone = value
        End Set
    End Property

    Public Property CalibrationIsFail() As Boolean
        Get
            Return m_CalibrationIsFail
        End Get
        Set(ByVal value As Boolean)
            m_CalibrationIsFail = value
        End Set
    End Property

    Public Property BumpToCal() As Boolean
        Get
            Return m_BumpToCal
        End Get
        Set(ByVal value As Boolean)
            m_BumpToCal = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes m_FlowError; no range check is made on the value.
    ''' </summary>
    Public Property FlowUpperLevel() As Integer
        Get
            Return m_FlowError
        End Get
        Set(ByVal value As Integer)
            m_FlowError = value
        End Set
    End Property

    Public Property BaseFlow() As Integer
        Get
            Return m_BaseFlow
        End Get
        Set(ByVal value As Integer)
            m_BaseFlow = value
        End Set
    End Property

    Public Property BatteryErrorAlkali() As Integer
        Get
            Return m_BatteryErrorAlkali
        End Get
        Set(ByVal value As Integer)
            m_BatteryErrorAlkali = value
        End Set
    End Property

    Public Property BatteryErrorNiMH() As Integer
        Get
            Return m_BatteryErrorNiMH
        End Get
        Set(ByVal value As Integer)
            m_BatteryErrorNiMH = value
        End Set
    End Property

    Public Property MaxFlow() As Integer
        Get
            Return m_MaxFlow
        End Get
        Set(ByVal value As Integer)
            m_MaxFlow = value
        End Set
    End Property

    Public Property err() As Integer
        Get
            Return m_err
        End Get
        Set(ByVal value As Integer)
            m_err = value
        End Set
    End Property

    Public Property ErrDescription() As String
        Get
            Return m_ErrDescription
        End Get
        Set(ByVal value As String)
            m_ErrDescription = value
        End Set
    End Property

    Public Property booleanTmp() As Boolean
        Get
            Return m_booleanTmp
        End Get
        Set(ByVal value As Boolean)
            m_booleanTmp = value
        End Set
    End Property

    Public Property booleanTmp2() As Boolean
        Get
            Return m_booleanTmp2
        End Get
        Set(ByVal value As Boolean)
            m_booleanTmp2 = value
        End Set
    End Property

    Public Property intTmp() As Integer
        Get
            Return m_intTmp
        End Get
        Set(ByVal value As Integer)
            m_intTmp = value
        End Set
    End Property

    Public Property intTmp2() As Integer
        Get
            Return m_intTmp2
        End Get
        Set(ByVal value As Integer)
            m_intTmp2 = value
        End Set
    End Property

    Public Property datetimeTmp() As Date
        Get
            Return m_datetimeTmp
        End Get
        Set(ByVal value As Date)
            m_datetimeTmp = value
        End Set
    End Property

    ' Command parameter   ***************************************************
    Public ReadOnly Property Point() As StructureCommandResponse22
        Get
            Return m_Point
        End Get
    End Property

    Public ReadOnly Property SensorType() As StructureCommandResponse26
        Get
            Return m_SensorType
        End Get
    End Property

    Public ReadOnly Property Ratio() As StructureCommandResponse27
        Get
            Return m_Ratio
        End Get
    End Property

    Public ReadOnly Property FullScale() As StructureCommandResponse27
        Get
            Return m_FullScale
        End Get
    End Property
    Public ReadOnly Property Digit() As StructureCommandResponse27
        Get
            Return m_digit
        End Get
    End Property

    Public ReadOnly Property Unit() As StructureCommandResponse28
        Get
            Return m_unit
        End Get
    End Property

    Public ReadOnly Property Name() As StructureCommandResponse28
        Get
            Return m_name
        End Get
    End Property


    Public ReadOnly Property ZeroCalibration() As StructureCommandResponse1
        Get
            Return m_ZeroCalibration
        End Get
    End Property

    Public ReadOnly Property GasCalibration() As StructureCommandResponse1
        Get
            Return m_GasCalibration
        End Get
    End Property

    ''' <summary>
    ''' Unlike most response properties this one can be replaced whole; the SerialNo setter also
    ''' writes its Read member.
    ''' </summary>
    Public Property SerialNumber() As StructureCommandResponse3
        Get
            Return m_SerialNumber
        End Get
        Set(ByVal value As StructureCommandResponse3)
            m_SerialNumber = value
        End Set
    End Property

    Public ReadOnly Property ManufactureNumber() As StructureCommandResponse3
        Get
            Return m_ManufactureNumber
        End Get
    End Property

    Public ReadOnly Property StationID() As StructureCommandResponse23
        Get
            Return m_StationID
        End Get
    End Property


    Public ReadOnly Property UserID() As StructureCommandResponse25
        Get
            Return m_UserID
        End Get
    End Property

    Public ReadOnly Property PortChannel() As StructureCommandResponse7
        Get
            Return m_PortChannel
        End Get
    End Property

    Public ReadOnly Property [DateTime]() As StructureCommandResponse6
        Get
            Return m_DateTime
        End Get
    End Property

    Public ReadOnly Property FirstAlarm() As StructureCommandResponse2 ' 第1警報
        Get
            Return m_FirstAlarm
        End Get
    End Property

    Public ReadOnly Property SecondAlarm() As StructureCommandResponse2 ' 第2警報
        Get
            Return m_SecondAlarm
        End Get
    End Property

    Public ReadOnly Property STELAlarm() As StructureCommandResponse2 ' STEL警報
        Get
            Return m_STELAlarm
        End Get
    End Property

    Public ReadOnly Property TWAAlarm() As StructureCommandResponse2 ' TWA警報
        Get
            Return m_TWAAlarm
        End Get
    End Property

    Public ReadOnly Property AutoCALDensity() As StructureCommandResponse2 ' 自動校正濃度
        Get
            Return m_AutoCALDensity
        End Get
    End Property

    Public ReadOnly Property AlarmPattern() As StructureCommandResponse4 ' 警報パターン
        Get
            Return m_AlarmPattern
        End Get
    End Property

    Public ReadOnly Property CalibrationInterval() As StructureCommandResponse4 ' 校正間隔
        Get
            Return m_CalibrationInterval
        End Get
    End Property

    Public ReadOnly Property IntervalTrendCycle() As StructureCommandResponse4 ' インターバルトレンドサイクル
        Get
            Return m_IntervalTrendCycle
        End Get
    End Property

    Public ReadOnly Property IDVisibleOnOff() As StructureCommandResponse4 ' ID表示スイッチ
        Get
            Return m_IDVisibleOnOff
        End Get
    End Property

    Public ReadOnly Property CalibrationReminder() As StructureCommandResponse4 ' 校正リマインダーと校正間隔
        Get
            Return m_CalibrationReminder
        End Get
    End Property

    Public ReadOnly Property CalibrationPeriodCheckMethod() As StructureCommandResponse4 ' 校正期間チェック手法
        Get
            Return m_CalibrationPeriodCheckMethod
        End Get
    End Property

    Public ReadOnly Property LaunchBreakOnOff() As StructureCommandResponse4 ' スタート/ストップスイッチ
        Get
            Return m_LaunchBreakOnOff
        End Get
    End Property
    Public ReadOnly Property AlarmSilenceOnOff() As StructureCommandResponse4 ' 警報消音スイッチ
        Get
            Return m_AlarmSilenceOnOff
        End Get
    End Property

    Public ReadOnly Property ConfirmationBeep() As StructureCommandResponse4 ' 確認ビープ
        Get
            Return m_ConfirmationBeep
        End Get
    End Property

    Public ReadOnly Property DataLogOverwriteOnOff() As StructureCommandResponse4 ' データログ上書きスイッチ
        Get
            Return m_DataLogOverwriteOnOff
        End Get
    End Property

    Public ReadOnly Property LCDBacklightTime() As StructureCommandResponse4 ' LCD機能
        Get
            Return m_LCDBacklightTime
        End Get
    End Property

    Public ReadOnly Property NowDensityValue() As StructureCommandResponse8 ' 現在の各ガス値
        Get
            Return m_NowDensityValue
        End Get
    End Property

    Public ReadOnly Property RomNumber() As StructureCommandResponse9
        Get
            Return m_RomNumber
        End Get
    End Property

    Public ReadOnly Property SUMValue() As StructureCommandResponse9
        Get
            Return m_SUMValue
        End Get
    End Property

    Public ReadOnly Property ADValue() As StructureCommandResponse10
        Get
            Return m_ADValue
        End Get
    End Property

    Public ReadOnly Property DataLogClear() As StructureCommandResponse11
        Get
            Return m_DataLogClear
        End Get
    End Property

    Public ReadOnly Property PowerOff() As StructureCommandResponse11
        Get
            Return m_PowerOff
        End Get
    End Property

    Public ReadOnly Property DefaultSet() As StructureCommandResponse11
        Get
            Return m_DefaultSet
        End Get
    End Property

    Public ReadOnly Property LCDContrast() As StructureCommandResponse4
        Get
            Return m_LCDContrast
        End Get
    End Property

    Public ReadOnly Property LastCalibration() As StructureCommandResponse19
        Get
            Return m_LastCalibration
        End Get
    End Property

    ''' <summary>
    ''' Settable, unlike LastCalibration, so a caller can replace the stored bump response as a
    ''' whole.
    ''' </summary>
    Public Property LastBump() As StructureCommandResponse19
        Get
            Return m_LastBump
        End Get
        Set(ByVal value As StructureCommandResponse19)
            m_LastBump = value
        End Set
    End Property

    Public ReadOnly Property AllGasData() As StructureCommandResponse15
        Get
            Return m_AllGasData
        End Get
    End Property

    Public ReadOnly Property ZeroSuppress() As StructureCommandResponse31
        Get
            Return m_ZeroSuppress
        End Get
    End Property

    Public ReadOnly Property ZeroFollower() As StructureCommandResponse7
        Get
            Return m_ZeroFollower
        End Get
    End Property

    ''' <summary>
    ''' Returns m_Complete, the response kept for CheckComplete, under the name Check.
    ''' </summary>
    Public ReadOnly Property Check() As StructureCommandResponse18
        Get
            Return m_Complete
        End Get
    End Property

    Public ReadOnly Property BalvePomp() As StructureCommandResponse4
        Get
            Return m_BalvePomp
        End Get
    End Property
    Public ReadOnly Property OxyAlarmType() As StructureCommandResponse4
        Get
            Return m_OxyAlarmType
        End Get
    End Property
    Public ReadOnly Property Destination() As StructureCommandResponse4
        Get
            Return m_destination
        End Get
    End Property
    Public ReadOnly Property AutoZero() As StructureCommandResponse4
        Get
            Return m_AutoZero
        End Get
    End Property
    Public ReadOnly Property DemandZero() As StructureCommandResponse29
        Get
            Return m_DemandZero
        End Get
    End Property
    Public ReadOnly Property LBMode() As StructureCommandResponse32
        Get
            Return m_LBMode
        End Get
    End Property

    Public ReadOnly Property PasswordOnOff() As StructureCommandResponse4
        Get
            Return m_PasswordOnOff
        End Get
    End Property
    Public ReadOnly Property Password() As StructureCommandResponse9
        Get
            Return m_Password
        End Get
    End Property
    Public ReadOnly Property UserPasswordOnOff() As StructureCommandResponse4
        Get
            Return m_UserPasswordOnOff
        End Get
    End Property
    Public ReadOnly Property UserPassword() As StructureCommandResponse9
        Get
            Return m_UserPassword
        End Get
    End Property
    Public ReadOnly Property PasswordProtection() As StructureCommandResponse4
        Get
            Return m_PasswordProtection
        End Get
    End Property

    Public ReadOnly Property CalLimitChekALL() As Short
        Get
            Return m_CalLimitChekALL
        End Get
    End Property

    Public ReadOnly Property BumpLimitChekALL() As Short
        Get
            Return m_BumpLimitChekALL
        End Get
    End Property

    Public ReadOnly Property PumpOffDisplay() As Short
        Get
            Return m_PumpOffDisplay
        End Get
    End Property

    Public ReadOnly Property BumpInterval() As StructureCommandResponse4
        Get
            Return m_BumpInterval
        End Get
    End Property
    Public ReadOnly Property BumpPeriodCheckMethod() As StructureCommandResponse4
        Get
            Return m_BumpPeriodCheckMethod
        End Get
    End Property
    Public ReadOnly Property IRAutoRange() As StructureCommandResponse4
        Get
            Return m_IRAutoRange
        End Get
    End Property
    Public ReadOnly Property LogaRemainDisp() As StructureCommandResponse4
        Get
            Return m_LogaRemainDisp
        End Get
    End Property
    Public ReadOnly Property AlarmPointDisp() As StructureCommandResponse4
        Get
            Return m_AlarmPointDisp
        End Get
    End Property
    Public ReadOnly Property DateFormat() As StructureCommandResponse4
        Get
            Return m_DateFormat
        End Get
    End Property
    Public ReadOnly Property PressureOffset() As StructureCommandResponse12
        Get
            Return m_PressureOffset
        End Get
    End Property
    Public ReadOnly Property FlowValueThreshold() As StructureCommandResponse21
        Get
            Return m_FlowValueThreshold
        End Get
    End Property
    Public ReadOnly Property BumpCond() As StructureCommandResponse40
        Get
            Return m_BumpCond
        End Get
    End Property
    Public ReadOnly Property BumpReminder() As StructureCommandResponse4
        Get
            Return m_BumpReminder
        End Get
    End Property
    Public ReadOnly Property BumpFunc() As StructureCommandResponse4
        Get
            Return m_BumpFunc
        End Get
    End Property
    Public ReadOnly Property BumpResult() As StructureCommandResponse41
        Get
            Return m_BumpResult
        End Get
    End Property

    Public ReadOnly Property AlarmFunction() As StructureCommandResponse4
        Get
            Return m_AlarmFunction
        End Get
    End Property

    Public ReadOnly Property SPENo() As StructureCommandResponse9
        Get
            Return m_SPENo
        End Get
    End Property

    Public ReadOnly Property SensorDate() As StructureCommandResponse44
        Get
            Return m_SensorDate
        End Get
    End Property

    Public ReadOnly Property Inert1st() As Single
        Get
            Return m_Inert1st
        End Get
    End Property
    Public ReadOnly Property Inert2nd() As Single
        Get
            Return m_Inert2nd
        End Get
    End Property
    Public ReadOnly Property LCDInverse() As StructureCommandResponse4
        Get
            Return m_LCDInverse
        End Get
    End Property
    Public ReadOnly Property KeySound() As StructureCommandResponse4
        Get
            Return m_KeySound
        End Get
    End Property
    Public ReadOnly Property Mandown() As StructureCommandResponse45
        Get
            Return m_Mandown
        End Get
    End Property
    Public ReadOnly Property Language() As StructureCommandResponse4
        Get
            Return m_Language
        End Get
    End Property
    Public ReadOnly Property LeakCo() As StructureCommandResponse4
        Get
            Return m_LeakCo
        End Get
    End Property
    Public ReadOnly Property CSA() As StructureCommandResponse4
        Get
            Return m_CSA
        End Get
    End Property

    Public ReadOnly Property PID() As StructureCommandResponse46
        Get
            Return m_PID
        End Get
    End Property
    ''' <summary>
    ''' No bounds guard: an index outside m_factor, or an unsized array, throws.
    ''' </summary>
    Public ReadOnly Property Factor(ByVal idx As Integer) As Single
        Get
            Return m_factor(idx)
        End Get
    End Property

#End Region

#Region "=== Interval events (shared by GX6000 and CX5) ==="
    ''' <summary>
    ''' One row of INTERVAL_EVENT: a time, one event code per gas slot 1 to 6, a base date and a
    ''' common text field. AddEvents fills it and InsertIntervalEvents writes every field except
    ''' SeqNo, which gets a fresh number at insert time instead.
    ''' </summary>
    Protected Structure GasIntervalEventType
        Dim SeqNo As Long                   'int64 SeqNo

        Dim Dates As Date                   'double Date
        ''' <summary>
        ''' A value of -101 marks a gas slot with no event yet; AddEvents sets all six slots to -101
        ''' in a new row and only fills a slot that still holds it.
        ''' </summary>
        Dim Gas1Event As Integer            'int8 Gas1Event
        Dim Gas2Event As Integer            'int8 Gas2Event
        Dim Gas3Event As Integer            'int8 Gas3Event
        Dim Gas4Event As Integer            'int8 Gas4Event
        Dim Gas5Event As Integer            'int8 Gas5Event
        Dim Gas6Event As Integer            'int8 Gas6Event

        ''' <summary>
        ''' Replaced by each AddEvents call that lands on the row, so the last event merged into a
        ''' row decides it.
        ''' </summary>
        Dim BaseDate As Date                'double BaseDate
        Dim CommonData As String
    End Structure

    ' Event rows of the interval being read, and how many of them are used.
    Protected GasEvents(2048) As GasIntervalEventType
    ''' <summary>
    ''' Number of GasEvents rows in use; AddEvents appends at this index and InsertIntervalEvents
    ''' writes rows 0 to mEventCount - 1. Neither method resets it, so it has to be set back to 0
    ''' before a new interval is collected. GasEvents has 2049 entries (0 to 2048), so a 2050th row
    ''' makes AddEvents throw.
    ''' </summary>
    Protected mEventCount As Long      'GX-6000の総ﾚｺｰﾄﾞ数

    ''' <summary>
    ''' Merges one gas event into the row table and returns the row index used. A row with the same
    ''' Dates is reused only if this gas's slot there still holds -101, so events of different gases
    ''' at one time share a row while a second event of the same gas at that time opens a new row.
    ''' Example: gas 0 event 5 and gas 2 event 7 at one time give one row with Gas1Event 5 and
    ''' Gas3Event 7; another gas 0 event at that time goes to a new row whose other five slots stay
    ''' -101.
    ''' </summary>
    Protected Function AddEvents(ByVal GasNo As Integer, _
                                     ByVal Dates As Date, _
                                     ByVal EventNo As Long, _
                                     ByVal BaseDate As Date, _
                                     ByVal CommonDat As String) As Integer

        Dim i As Integer
        ' -1 means no reusable row has been found yet.
        Dim pos As Integer = -1

        ' The scan starts at row 0, so the earliest matching row with a free slot wins. A GasNo
        ' outside 0 to 5 matches no case: the search is skipped, a new row is appended with all
        ' six slots at -101, and only its dates and common data are set.
        Select Case GasNo
            Case 0
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas1Event = -101 Then
                            pos = i
                            Exit For
                        End If
                    End If
                Next

            Case 1
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas2Event = -101 Then
                            pos = i
                            Exit For
                        End If
                    End If
                Next

            Case 2
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas3Event = -101 Then
                            pos = i
                            Exit For
                        End If
                    End If
                Next

            Case 3
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas4Event = -101 Then
                            pos = i
                            Exit For
                        End If
                    End If
                Next

            Case 4
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas5Event = -101 Then
                            pos = i
                            Exit For
                        End If
                    End If
                Next

            Case 5
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas6Event = -101 Then
                            pos = i
                            Exit For
                        End If
                    End If
                Next

        End Select

        ' No row took the event: append one at mEventCount and mark every gas slot empty first,
        ' because the array entry may still hold values left from an earlier interval.
        If pos < 0 Then
            pos = CInt(mEventCount)

            GasEvents(pos).Gas1Event = -101
            GasEvents(pos).Gas2Event = -101
            GasEvents(pos).Gas3Event = -101
            GasEvents(pos).Gas4Event = -101
            GasEvents(pos).Gas5Event = -101
            GasEvents(pos).Gas6Event = -101

            mEventCount = mEventCount + 1
        End If

        Select Case GasNo
            Case 0
                ' CInt throws an OverflowException if EventNo is outside the Integer range.
                GasEvents(pos).Gas1Event = CInt(EventNo)
            Case 1
                GasEvents(pos).Gas2Event = CInt(EventNo)
            Case 2
                GasEvents(pos).Gas3Event = CInt(EventNo)
            Case 3
                GasEvents(pos).Gas4Event = CInt(EventNo)
            Case 4
                GasEvents(pos).Gas5Event = CInt(EventNo)
            Case 5
                GasEvents(pos).Gas6Event = CInt(EventNo)
        End Select

        ' Dates is rewritten even on a reused row, where it already matches; BaseDate and
        ' CommonData take this call's arguments.
        GasEvents(pos).Dates = Dates

        GasEvents(pos).BaseDate = BaseDate
        GasEvents(pos).CommonData = CommonDat

        Return pos

    End Function
    ''' <summary>
    ''' Finds the LOG_HEAD row of this header (serial, user and station, plus the date and Types the
    ''' header type selects). Returns its SEQNO, or -1 when there is none. trendError is set when the
    ''' header's .Das trend file cannot be opened.
    ''' </summary>
	Protected Function CheckDuplicateHead(ByVal logOleDB As General.OleDbCon, ByVal typ As HeaderTypeEnums, ByVal serialNo As String, ByVal userID As String, ByVal stationID As String, ByVal dates As Date, ByVal sampling As Integer, ByVal names As String, ByVal folderID As String, ByRef trendError As Boolean) As Long
		
		Dim Reader As System.Data.Common.DbDataReader
		Dim FN As Integer
		Dim TrendFilePath As String
		
		
		' Cleared first so trendError is only True when the file check below runs and fails; the 0
		' assigned next is always replaced by a SEQNO or by -1.
		trendError = False
		CheckDuplicateHead = 0
		
		
		' Every header type filters on serial number, user and station; the Select below adds the
		' date and Types conditions.
		Dim strSQL As String = "Select SEQNO From Log_Head Where "
		strSQL = strSQL & " SerialNo='" & g_ClsOther.ChkNullsQuotes(serialNo, 20) & "'"
		strSQL = strSQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(userID, 16) & "'"
		strSQL = strSQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(stationID, 16) & "'"
		
		' VB cases do not fall through, so enumHeadBump, enumHeadManual_Bump, enumHeadAlarm and
		' enumHeadEvent add nothing and match any row for the serial, user and station;
		' enumHeadManual, enumHeadTwa, enumHeadBump_Auto, enumHeadMultiGas, enumHeadCylinder and
		' enumHeadResposeTest filter on Types only, without a date. A type not listed also adds
		' nothing.
		Select Case typ
			
			Case HeaderTypeEnums.enumHeadBump
			Case HeaderTypeEnums.enumHeadInterval
				' Dates must match exactly, written as a #...# literal through LocaleDateFormat.
				strSQL = strSQL & " And Dates=#" & Format(dates, LocaleDateFormat) & "#"
				' A sampling of 0 selects Types 1; any other value, negative included, selects
				' Types 9.
				If sampling = 0 Then
					strSQL = strSQL & " And Types=" & 1 & ";"
				Else
					strSQL = strSQL & " And Types=" & 9 & ";"
				End If
			Case HeaderTypeEnums.enumHeadInstant 'Instant Cal
				strSQL = strSQL & " And Dates=#" & Format(dates, LocaleDateFormat) & "#"
				strSQL = strSQL & " And Types=" & 2 & ";"
			Case HeaderTypeEnums.enumHeadManual
				strSQL = strSQL & " And Types=" & 3 & ";"
			Case HeaderTypeEnums.enumHeadTwa 'TWA
				strSQL = strSQL & " And Types=" & 10 & ";"
			Case HeaderTypeEnums.enumHeadManual_Bump 'On Demand Bump
			Case HeaderTypeEnums.enumHeadBump_Auto
				strSQL = strSQL & " And Types=" & 5 & ";"
			Case HeaderTypeEnums.enumHeadMultiGas 'On Demand Multible Gas
				strSQL = strSQL & " And Types=" & 6 & ";"
			Case HeaderTypeEnums.enumHeadCylinder 'Cylinder
				strSQL = strSQL & " And Types=" & 7 & ";"
			Case HeaderTypeEnums.enumHeadResposeTest 'Auto Reponse Test
				strSQL = strSQL & " And Types=" & 14 & ";"
			Case HeaderTypeEnums.enumHeadAlarmCount
				strSQL = strSQL & " And Dates=#" & Format(dates, LocaleDateFormat) & "#"
				strSQL = strSQL & " And Types=" & 11 & ";"
			Case HeaderTypeEnums.enumHeadTWAData
				strSQL = strSQL & " And Dates=#" & Format(dates, LocaleDateFormat) & "#"
				strSQL = strSQL & " And Types=" & 16 & ";"
			Case HeaderTypeEnums.enumHeadCRV_Data
				strSQL = strSQL & " And Dates=#" & Format(dates, LocaleDateFormat) & "#"
				strSQL = strSQL & " And Types=" & 13 & ";"
			Case HeaderTypeEnums.enumHeadAlarm
			Case HeaderTypeEnums.enumHeadEvent ' Event Data
		End Select
		
		
		' Only the first row read counts; the query has no ORDER BY, so with several matches the
		' database's own order decides which SEQNO comes back.
		Reader = logOleDB.SelectSql(strSQL)
		If Reader.Read Then
			CheckDuplicateHead = Reader.GetValue(0)
		Else
			CheckDuplicateHead = -1
		End If
		Reader.Close()
		
		' The trend file check runs whenever names is not empty, whether or not a LOG_HEAD row was
		' found, and does not change the returned SEQNO.
		If names <> "" Then
			Try
				' The path is the data location's main file name plus _Trend, then the trimmed
				' serial number, the folder ID passed through SwitchRL, and names with a .Das
				' extension.
				TrendFilePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(serialNo)) & "\" & g_ClsOther.SwitchRL(folderID) & "\" & ValideName(names) & ".Das"
				FN = FreeFile
				' The file is opened for read and write and closed at once only to prove it can be
				' opened; any exception from building the path or opening the file sets
				' trendError.
				FileOpen(FN, TrendFilePath, OpenMode.Binary, OpenAccess.ReadWrite)
				FileClose(FN)
				trendError = False
			Catch ex As Exception
				trendError = True
			End Try
		End If
		
	End Function

    ''' <summary>
    ''' Writes the event rows of the interval (GasEvents up to mEventCount) under the LOG_HEAD row
    ''' m_LogHeadSeq.
    ''' </summary>
	Protected Sub InsertIntervalEvents(ByVal logOleDB As General.OleDbCon, ByVal m_LogHeadSeq As Long)
		Dim i As Integer
		Dim mEventSeq As Long
		Dim strSQL, mySQL As String
		Dim varRst As Object

		' Next free SEQNO; an empty INTERVAL_EVENT table gives NULL, so numbering starts at 1, and
		' a table whose maximum is 40 gives 41 for the first row.
		mySQL = "SELECT MAX(SEQNO)+1"
		mySQL = mySQL & " FROM INTERVAL_EVENT"
		varRst = logOleDB.SelectSqlScalar(mySQL)
		If varRst Is System.DBNull.Value Then
			mEventSeq = 1
		Else
			mEventSeq = varRst
		End If
		
		' One INSERT per row, numbered consecutively from mEventSeq; every row gets m_LogHeadSeq
		' as RelNo, and with mEventCount 0 nothing is written.
		For i = 0 To mEventCount - 1
			strSQL = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
			strSQL = strSQL & "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
			strSQL = strSQL & mEventSeq & "," & m_LogHeadSeq & ","
			strSQL = strSQL & "#" & Format(GasEvents(i).Dates, LocaleDateFormat) & "#,"
			strSQL = strSQL & "#" & Format(GasEvents(i).BaseDate, LocaleDateFormat) & "#,"
			strSQL = strSQL & GasEvents(i).Gas1Event & ","
			strSQL = strSQL & GasEvents(i).Gas2Event & ","
			strSQL = strSQL & GasEvents(i).Gas3Event & ","
			strSQL = strSQL & GasEvents(i).Gas4Event & ","
			strSQL = strSQL & GasEvents(i).Gas5Event & ","
			strSQL = strSQL & GasEvents(i).Gas6Event & ","
			' Single quotes inside CommonData are doubled so an apostrophe stays inside the SQL
			' string literal.
			strSQL = strSQL & "'" & Strings.Replace(GasEvents(i).CommonData, "'", "''") & "');"
			logOleDB.ExecuteSql(strSQL)
			mEventSeq = mEventSeq + 1
		Next 
	End Sub

#End Region

#Region "=== FILE ==="
    '/*　　yyMMddHHmmss文字列をDatetime型へ変換
    Function yyMMddHHmmss2DateTime(ByVal dateTimeStr As String) As Date
        ' Takes characters 0 and 1 as the year within 2000 to 2099, then month, day, hour, minute
        ' and second two characters each, so at least 12 characters are needed. A shorter string,
        ' a Nothing value, non-digits or an impossible value such as month 13 ends in the Catch
        ' and returns the fixed fallback date.
        Try
            Dim year, month, day, hour, min, sec As String
            year = "20" & dateTimeStr.Substring(0, 2)
            month = dateTimeStr.Substring(2, 2)
            day = dateTimeStr.Substring(4, 2)
            hour = dateTimeStr.Substring(6, 2)
            min = dateTimeStr.Substring(8, 2)
            sec = dateTimeStr.Substring(10, 2)
            Return New Date(CInt(year), CInt(month), CInt(day), CInt(hour), CInt(min), CInt(sec))
        Catch ex As Exception
            Return New Date(1900, 1, 1, 0, 0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Reads six bytes from st as year, month, day, hour, minute and second, each taken as the
    ''' byte's plain number. The year byte is padded and cut to two digits, so 7 becomes 07 and 123
    ''' becomes 23, before 20 is put in front. An index past the array end or an impossible value
    ''' makes the indexing or CDate throw, and the same fallback date as in yyMMddHHmmss2DateTime is
    ''' returned.
    ''' </summary>
    Public Function logDate(ByVal vData() As Byte, ByVal st As Integer) As Date
        Dim mm As String
        Dim dd As String
        Dim HH As String
        Dim nn As String
        Dim ss As String
        Dim yyyy As String
        Try
            yyyy = "20" & Right("0" & CInt(vData(st)), 2)
            mm = CInt(vData(st + 1))
            dd = CInt(vData(st + 2))
            HH = CInt(vData(st + 3))
            nn = CInt(vData(st + 4))
            ss = CInt(vData(st + 5))
            Return CDate(yyyy & "/" & mm & "/" & dd & " " & HH & ":" & nn & ":" & ss)
        Catch ex As Exception
            Return New Date(1900, 1, 1, 0, 0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Turns ln bytes from st into text, one character per byte, with zero bytes shown as spaces so
    ''' fixed-width fields keep their length; ln 0 gives an empty string, and a range past the array
    ''' end throws.
    ''' </summary>
    Public Function logStr(ByVal vData() As Byte, ByVal st As Integer, ByVal ln As Integer) As String
        Dim sStr As String, i As Integer

        sStr = ""
        For i = st To st + ln - 1
            If vData(i) = 0 Then
                sStr = sStr & " "
            Else
                sStr = sStr & Chr(vData(i))
            End If
        Next
        logStr = sStr
    End Function

    ''' <summary>
    ''' Returns a code only when both bytes are the same marker: DD DD gives -121, FE FE gives -118
    ''' and FF FF gives -101; any other pair, mixed ones such as FF 00 included, gives 0. -101 is
    ''' also the value AddEvents uses for an empty gas slot.
    ''' </summary>
    Public Function isConcentration(ByVal v1 As Byte, ByVal v2 As Byte) As Integer
        Dim rtn As Integer = 0
        If v1 = &HDD And v2 = &HDD Then
            rtn = -121
        ElseIf v1 = &HFE And v2 = &HFE Then
            rtn = -118
        ElseIf v1 = &HFF And v2 = &HFF Then
            rtn = -101
        End If
        Return rtn
    End Function
    ''' <summary>
    ''' FileMode.Create makes a new file or truncates an old one, which is then filled with FileSize
    ''' copies of BLANK, so a fresh dump reads as unwritten in every blank-sector test; FileSize 0
    ''' gives an empty file. Closing the BinaryWriter also closes the FileStream.
    ''' </summary>
    Sub InitializeBinary(ByVal FilePath As String, ByVal FileSize As Integer)
        Dim fs As New FileStream(FilePath, FileMode.Create)
        Dim binWriter As New BinaryWriter(fs, ASCII)
        Dim blankBuf(FileSize - 1) As Byte
        Dim i As Integer

        For i = 0 To FileSize - 1
            blankBuf(i) = BLANK
        Next

        binWriter.Write(blankBuf)
        binWriter.Close()
    End Sub

    '/*　　警報関連アドレス取り出し
    Sub getAlarmSp(ByVal fpath As String, ByRef sp As Long, ByRef eSec As Long, ByRef rec_type As Integer)
        Dim bf1() As Byte
        Dim ef1() As Byte
        Dim len_sp As Integer = 4
        Dim rt1 As Byte
        Dim fNo As Integer

        fNo = FreeFile()
        FileOpen(fNo, fpath, OpenMode.Binary, OpenAccess.Read)
        ' getFlashDump offsets are zero-based, so these two calls read the first four bytes of the
        ' first and last alarm head sectors.
        bf1 = getFlashDump(fNo, AlarmHeadSectorSp, len_sp)
        ef1 = getFlashDump(fNo, AlarmHeadSectorEp, len_sp)

        FileClose(fNo)

        ' rt1 becomes a two-bit code: 1 when the first sector starts with EE EE, 2 when the sector
        ' at AlarmHeadSectorEp does, so 3 means both.
        rt1 = 0

        If bf1(0) = &HEE And bf1(1) = &HEE Then rt1 = rt1 + CType(1, Byte)
        If ef1(0) = &HEE And ef1(1) = &HEE Then rt1 = rt1 + CType(2, Byte)
        Select Case rt1
            Case 0
                ' Neither sector is marked: sp and eSec both stay at the first sector, with
                ' rec_type 0.
                sp = AlarmHeadSectorSp
                eSec = AlarmHeadSectorSp
                rec_type = 0
            Case 1
                ' Only the first sector is marked: reading starts there and eSec is found by the
                ' scan below.
                sp = AlarmHeadSectorSp
                eSec = AlarmHeadSectorSp

                'OPEN
                fNo = FreeFile()
                FileOpen(fNo, fpath, OpenMode.Binary, OpenAccess.Read)

                ' Steps one sector at a time from the first sector and stops at the first sector
                ' whose first four bytes are all FF, or at AlarmHeadSectorEp. eSec is left on that
                ' blank sector, not on the last written one.
                Do
                    ' The Do body runs before the While test, so even when Sp equals Ep the first
                    ' step moves eSec one sector past Ep.
                    eSec = eSec + AlarmHeadSectorSz
                    ef1 = getFlashDump(fNo, eSec, len_sp)
                    If ef1(0) = &HFF And ef1(1) = &HFF And ef1(2) = &HFF And ef1(3) = &HFF Then Exit Do
                Loop While eSec < AlarmHeadSectorEp

                FileClose(fNo)

                ' Set after the scan, giving rec_type 1 for this case.
                rec_type = 1
            Case 2
                ' Only the last sector is marked: reading starts one sector after the first and
                ' runs to AlarmHeadSectorEp; with Sp 0x2000 and Sz 0x100, sp is 0x2100.
                sp = AlarmHeadSectorSp + AlarmHeadSectorSz
                eSec = AlarmHeadSectorEp
                rec_type = 2
            Case 3
                ' Both sectors are marked: the same positions as case 0, told apart only by
                ' rec_type 3.
                sp = AlarmHeadSectorSp
                eSec = AlarmHeadSectorSp
                rec_type = 3
        End Select

    End Sub

    '/*　　積算関連アドレス取り出し
    Sub getAdderss(ByVal fpath As String, ByRef sp As Integer, ByRef eSec As Integer, ByRef rec_type As Integer)
        Dim bf1 As Integer
        Dim ef1 As Integer
        Dim len_sp As Integer = 4
        Dim wkSec As Integer
        Dim fNo As Integer

        Dim buf() As Byte

        ' Sets sp (start of the records), eSec (last sector to read) and rec_type: 0 when the
        ' first sector is blank with no start mark after it, 1 for one pass from sp to eSec, 2
        ' when the first sector is blank with a start mark later, 3 for a blank in the middle with
        ' a start mark after it. With no blank sector at all, sp is -1 and eSec and rec_type keep
        ' the caller's values.
        fNo = FreeFile()
        FileOpen(fNo, fpath, OpenMode.Binary, OpenAccess.Read)
        'if user replace log files
        For bf1 = CInt(IntervalSectorEp) To CInt(IntervalSectorSp) Step CInt(-1 * IntervalSectorSz)
            ' Example with Sp 0, Sz 0x1000, Ep 0x7000: sectors 0 to 2 written and 3 to 7 blank
            ' give wkSec 0x2000 here and ef1 0x3000 below; the search range 0x4000 to 0x2FFF is
            ' empty, so sp comes from sector 0 or defaults to it, eSec is 0x2000 and rec_type is
            ' 1.
            buf = getFlashDump(fNo, bf1, len_sp)
            'if sector contain is blank
            If Not (buf(0) = &HFF And buf(1) = &HFF And buf(2) = &HFF And buf(3) = &HFF) Then Exit For
        Next
        ' wkSec is the last non-blank sector found from the end; if every sector is blank the loop
        ' runs out and leaves it one step below IntervalSectorSp.
        wkSec = bf1


        ' Finds the first blank sector from the start; a full pass without one leaves ef1 at
        ' IntervalSectorEp + IntervalSectorSz.
        For ef1 = CInt(IntervalSectorSp) To CInt(IntervalSectorEp) Step CInt(IntervalSectorSz)
            buf = getFlashDump(fNo, ef1, len_sp)
            'if sector contain is blank
            If (buf(0) = &HFF And buf(1) = &HFF And buf(2) = &HFF And buf(3) = &HFF) Then Exit For
        Next
        ' No blank sector anywhere: only sp is set, to -1.
        If ef1 > IntervalSectorEp Then
            sp = CInt(-1)
        Else
            ' The first blank sector is before the last one: look for a start mark from the sector
            ' after the blank up to the last byte of the last written sector.
            If ef1 <> IntervalSectorEp Then
                '/* ブランク以降にデータがある */
                sp = search_EEEE(fNo, ef1 + IntervalSectorSz, wkSec + IntervalSectorSz - 1)
                ' The search found no start mark after the blank sector.
                If sp = CInt(-1) Then   '/* sp->ep間にスタート座標なし */
                    If Not ef1 = IntervalSectorSp Then  '/* ブランクはSECTOR TOP以外 */
                        '/*ブランク位置から後ろにスタート座標があるか */
                        sp = search_EEEE(fNo, CInt(IntervalSectorSp), CInt(IntervalSectorSp + IntervalSectorSz - 1))
                        ' No start mark in the first sector either: start at the first sector's
                        ' top.
                        If sp = CInt(-1) Then
                            sp = CInt(IntervalSectorSp)
                        End If
                        '/*ブランク位置から再度WRITE */
                        eSec = ef1 - IntervalSectorSz
                        ' eSec is the sector just before the blank one.
                        rec_type = 1
                    Else
                        ' The first sector is blank and nothing marked follows: rec_type 0 with sp
                        ' and eSec both at the first sector.
                        sp = CInt(IntervalSectorSp)
                        eSec = CInt(IntervalSectorSp)
                        rec_type = 0
                    End If
                Else    '/* sp->ep間にスタート座標あり
                    If ef1 = IntervalSectorSp Then '/*　先頭SECTORがブランク */
                        '1周してしまっている
                        rec_type = 2
                        ' eSec becomes the last byte of the area rather than a sector top: with Ep
                        ' 0x7000 and Sz 0x1000 it is 0x7FFF.
                        eSec = CInt(IntervalSectorEp + IntervalSectorSz - 1)
                    Else
                        ' A blank in the middle with a start mark after it: rec_type 3, eSec the
                        ' sector before the blank, and NextOne wraps from IntervalSectorEp back to
                        ' IntervalSectorSp for this type.
                        rec_type = 3
                        eSec = ef1 - IntervalSectorSz
                    End If
                End If
            Else    '/*　最終セクタがブランク */
                ' Only the last sector is blank: search from the first sector to the end of the
                ' last written one, falling back to offset 0 when no mark is found.
                sp = search_EEEE(fNo, CInt(IntervalSectorSp), wkSec + IntervalSectorSz - 1)
                If sp = CInt(-1) Then sp = 0
                ' eSec is IntervalSectorEp - IntervalSectorSz, the sector before the blank last
                ' one.
                eSec = ef1 - IntervalSectorSz
                rec_type = 1
            End If
        End If

        FileClose(fNo)
    End Sub


    '/*　　START POINTERサーチ（START POINTER FF FF でなくて）
    Function search_EEEE(ByVal fno As Integer, ByVal address As Integer, ByVal ed As Integer) As Integer
        Dim iLoop As Integer
        Dim tmp As Byte
        Dim st As Integer
        Dim j As Integer
        Dim tp(3) As Byte
        ' FileGet positions are one-based, so iLoop = address + 1 reads zero-based offset address,
        ' and the scan covers address through ed. When ed is below address the loop never runs and
        ' -1 comes back.
        For iLoop = address + 1 To ed + 1
            FileGet(fno, tmp, iLoop)
            ' st counts consecutive EE bytes: the first sets 1 and the second triggers the check
            ' below, while any other byte resets it.
            If tmp = &HEE Then
                If st = 0 Then
                    st = 1
                Else
                    ' Reads four bytes starting at the second EE; the last of them may lie up to
                    ' three bytes past ed.
                    For j = 0 To 3
                        FileGet(fno, tp(j), iLoop + j)
                    Next
                    ' The mark counts only if the byte three after the second EE, the fifth byte
                    ' counted from the first EE, is 00 or 40.
                    If tp(3) = 0 Then
                        st = 2
                        Exit For
                    ElseIf tp(3) = &H40 Then
                        st = 2
                        Exit For
                    Else
                        ' Any other value rejects this pair and restarts the count, so in a longer
                        ' run of EE bytes the next one starts a new pair.
                        st = 0
                    End If

                End If
            Else
                st = 0
            End If
        Next
        If st = 2 Then
            ' iLoop still sits on the second EE, one-based, so minus 2 gives the zero-based offset
            ' of the first EE: with EE EE at offsets 0x104 and 0x105, the match is found at iLoop
            ' 0x106 and 0x104 is returned.
            search_EEEE = iLoop - 2
        Else
            search_EEEE = -1
        End If
    End Function

    '/*　FLASH MEMORY DUMP　*/
    Function getFlashDump(ByVal fno As Integer, ByVal address As Long, ByVal bytes As Integer) As Byte()

        Dim iLoop As Integer
        ' A new zero-filled array of the requested length; bytes 0 gives an empty array.
        Dim bt() As Byte = New Byte(bytes - 1) {}
        Try
            ' Copies bytes from zero-based offset address, FileGet being one-based; any exception
            ' ends the loop quietly, so the bytes not read stay 0 in the returned array.
            For iLoop = 1 To bytes
                FileGet(fno, bt(iLoop - 1), address + iLoop)
            Next
        Catch ex As Exception
        End Try

        Return bt
    End Function

    Function NextOne(ByRef rec_type As Integer, ByVal fno As Integer, ByVal eSec As Long, ByRef adr As Long, ByRef st As Integer, ByRef stp As Integer, ByRef bt() As Byte) As Boolean

        ' Moves adr to the next interval sector, resets st, reads stp bytes there into bt, and
        ' returns False when the walk is over or the sector starts with FF FF; stp must be at
        ' least 2 because bt(1) is tested.
        NextOne = True

        ' For every rec_type except 3 the walk is bounded by eSec: with eSec 0x2000 and Sz 0x1000,
        ' a call at 0x2000 still moves to 0x3000, and the next call returns False while reading
        ' again at the unchanged address.
        If Not rec_type = 3 Then
            If adr <= eSec Then
                adr = adr + IntervalSectorSz
            Else
                NextOne = False
            End If
        Else
            ' rec_type 3 runs up to IntervalSectorEp, then wraps to IntervalSectorSp and becomes
            ' -1 so later calls follow the eSec bound; an adr already beyond Ep moves in neither
            ' branch.
            If adr < IntervalSectorEp Then
                adr = adr + IntervalSectorSz
            ElseIf adr = IntervalSectorEp Then
                adr = IntervalSectorSp
                rec_type = -1
            End If
        End If

        st = 0
        bt = getFlashDump(fno, adr, stp)

        ' The blank test runs even when the bound above already set False, and only ever lowers
        ' the result to False.
        If bt(0) = &HFF And bt(1) = &HFF Then
            NextOne = False
        Else

        End If

    End Function
#End Region
    ' #017
    ' 前回最後にダウンロードしたデータ時間を取得
    ' ARGV.  SerialNo: シリアル番号
    '        StationID：ステーションID
    '        UserID : ユーザーID
    ' RET. DateTime型：ダウンロードデータ時間
    '      ※データベース関連でエラーが発生した場合、nullを返す
    ' DateTime型はNothingを持つことが出來ないので
    ' Nothingを返す代わりに、DateTime.minValue(01/01/0001 00:00:00)を返す
    Friend Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As DateTime
        ' Starts as Nothing so the Finally block can tell whether a connection was opened before
        ' an exception.
        Dim logOleDB As General.OleDbCon = Nothing
        ' Assigning Nothing to a DateTime gives DateTime.MinValue.
        Dim lastDownload As DateTime = Nothing
        Dim msg As String
        Try
            ' Opens a connection of its own to the database at g_Setting.DataLocation rather than
            ' taking one from the caller.
            logOleDB = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Dim sql As String
            Dim obj As Object

            ' Latest LAST value over the LOG_HEAD rows for this serial number, station and user;
            ' Val2SqlStr turns each value into its SQL literal.
            sql = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            sql += " FROM LOG_HEAD"
            sql += " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
            sql += " AND STATIONID = " & logOleDB.Val2SqlStr(StationID)
            sql += " AND USERID = " & logOleDB.Val2SqlStr(UserID)

            obj = logOleDB.SelectSqlScalar(sql)
            ' NULL comes back both when no row matches and when every matching LAST is NULL.
            If obj Is DBNull.Value Then
                'If MAX([LAST]) is NULL
                lastDownload = Nothing
            Else
                lastDownload = CType(obj, DateTime)
            End If
            Return lastDownload
        Catch ex As Exception
            ' A database error is written to the application log with its stack trace and
            ' Message000 is shown in the main form's log list; execution then falls through the
            ' Finally to the final Return Nothing.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message() & vbNewLine & ex.StackTrace())
            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)
        Finally
            ' Finally also runs after the Return inside Try, so the connection is closed on the
            ' success path as well.
            If Not logOleDB Is Nothing Then
                logOleDB.Disconnect()
                logOleDB = Nothing
            End If
        End Try
        Return Nothing
    End Function

End Class
