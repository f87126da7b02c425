Option Explicit On

Imports DockingPC2.General

''' <summary>
''' Base class of the docking station cradles (CradleGX6000 and CradleCX5). It holds the station
''' state the callers read through g_Cradles(i), the command set both cradles implement, and the
''' station operations only the base knows (status of the master controller, start and cancel of
''' bump, calibration, alarm check and download, log transfer). Every frame goes out through the
''' first cradle's port, as in the subclasses.
''' </summary>
Public MustInherit Class BaseCradle
    Inherits BaseCommunication

#Region "Enums"
    ''' <summary>
    ''' Station status of a slot. The master reports it as two hex digits (LocalStatus), so the
    ''' station codes are 0 to &HFF; Standby, AutoCalibration, FAIL and NG are set by the PC only.
    ''' </summary>
    Public Enum EnumBRAVANIAStatus
        ''' <summary>
        ''' Station codes run from 0 to &amp;HFF, so the two negative PC-only values can never equal
        ''' a code read from the master. SimpleLocalStatus masks them with &amp;HFF to &amp;HFE and
        ''' &amp;HFF, and both fall to Standby. ISDM_STATUS_CAL has the same value (&amp;H40) as
        ''' CalStandby, and ISDM_STATUS_PC the same value (&amp;HFF) as PCcontrol, so each pair
        ''' compares equal and either name matches that code.
        ''' </summary>
        AutoCalibration = -2
        Standby = -1
        NoDevice = &H0
        DeviceSetup = &H10
        MessureMode = &H20
        BumpStandby = &H30
        CalStandby = &H40
        ISDM_STATUS_CAL = &H40
        ''' <summary>
        ''' SimpleLocalStatus folds every code from &amp;H41 to &amp;H5C to Calibration. That covers
        ''' the gas steps, their failures, the sub-calibration failures and CalAirLast.
        ''' </summary>
        Cal_Gas1 = &H41
        Cal_Gas2 = &H42
        Cal_Gas3 = &H43
        Cal_Gas4 = &H44
        Cal_Gas5 = &H45
        Cal_Gas6 = &H46
        Fail_Cal_Gas1 = &H47
        Fail_Cal_Gas2 = &H48
        Fail_Cal_Gas3 = &H49
        Fail_Cal_Gas4 = &H4A
        Fail_Cal_Gas5 = &H4B
        Fail_Cal_Gas6 = &H4C
        InstantCalOffsetOutRange = &H4D
        InstantCalSensitivityOutRange = &H4E
        Fail_SubCal_Gas1 = &H51
        Fail_SubCal_Gas2 = &H52
        Fail_SubCal_Gas3 = &H53
        Fail_SubCal_Gas4 = &H54
        Fail_SubCal_Gas5 = &H55
        Fail_SubCal_Gas6 = &H56
        CalAirLast = &H5C
        Download = &H60
        ''' <summary>
        ''' SimpleLocalStatus folds every code from &amp;H70 to &amp;H7E to BumpTest, including the
        ''' failure codes &amp;H7A and &amp;H7B.
        ''' </summary>
        Gas1_Test = &H70
        Gas1 = &H71
        BumpTestAirLast = &H79
        Fail_Gas1 = &H7A
        Fail_SubGas1 = &H7B
        GetParameter = &H80
        AlarmCheckStandby = &H90
        AlarmCheck = &H91
        ''' <summary>
        ''' QuickResult turns only these two codes into 1 and 2. SimpleLocalStatus folds both of
        ''' them to Standby.
        ''' </summary>
        ResultPass = &HA0
        ResultFail = &HA1
        BumpTestCancel = &HB0
        CalCancel = &HB1
        AlarmCheckCancel = &HB2
        FailBattery = &HC0
        SystemError = &HD0
        FAIL = &HE0
        NG = &HE1
        PCcontrol = &HFF
        ISDM_STATUS_PC = &HFF
    End Enum

    ''' <summary>Status of a slot folded to the operation it belongs to.</summary>
    Public Enum EnumBRAVANIASimpleStatus
        ''' <summary>
        ''' The members take the values 0 to 7 in declaration order. SimpleLocalStatus returns
        ''' Standby for every code it does not list.
        ''' </summary>
        Standby
        BumpStandby
        BumpTest
        CalStandby
        Calibration
        AlarmCheckStandby
        AlarmCheck
        Download
    End Enum

    ''' <summary>Sub status bits of a slot (SubStatus from the master, two hex digits).</summary>
    Public Enum EnumBRAVANIASubStatus
        ''' <summary>
        ''' Each member is one bit, so a sub status value can carry several at once: &amp;H0A is
        ''' Warm_up together with MasterClose. Tests must therefore use And rather than equality.
        ''' </summary>
        None = &H0
        Screw_Remove = &H1
        Warm_up = &H2
        PressurMannul = &H4
        MasterClose = &H8
        MasterOpen = &H10
        Detect_Alarm = &H20
        CapError = &H40
    End Enum

    ''' <summary>Station states looked for by checkStatus.</summary>
    Public Enum EnumStatus
        ''' <summary>
        ''' UPLOAD_DATA_6000 has the same value as the Download station code &amp;H60. The other
        ''' four are single bits at &amp;H100 and above, outside the 8-bit station code range.
        ''' </summary>
        UPLOAD_DATA_6000 = &H60
        BUMP = &H100
        CALIBRATION = &H200
        OPERATE_SETTING = &H400
        ROBOT_RUN = &H800
    End Enum

    Public Enum EnumErrString
        IDLE
        UP_DOWN
    End Enum

    ''' <summary>Same order as BaseDevice.EnumControl.</summary>
    Public Enum EnumControl
        ''' <summary>
        ''' The members are 0 to 5 by position, so any value cast between this enum and the device
        ''' enum depends on both keeping this order.
        ''' </summary>
        Standby
        Download
        BumpStandby
        CalibrationStandby
        ClearLogs
        GoOff
    End Enum

    ''' <summary>Byte positions in the master EEPROM image of a BRAVANIA-6000.</summary>
    Public Enum CRADLE_GX6000
        ''' <summary>
        ''' This is a byte position, not a value: after MasterEEPROMRead the byte is
        ''' m_MasterEEPROM(42), one of the 256 bytes at offsets 0 to 255.
        ''' </summary>
        eEepAutoBump = 42
    End Enum
#End Region

#Region "Constants"
    ''' <summary>
    ''' STX opens every frame, and ETX ends the part the checksum covers. Every command here passes
    ''' EOT as the frame end.
    ''' </summary>
    Protected Const vbStx As String = ChrW(&H2)
    Protected Const vbEtx As String = ChrW(&H3)
    Protected Const vbEot As String = ChrW(&H4)
    ''' <summary>
    ''' ACK, NAK and SUB are looked for at character offset 10 of a reply. ACK means the command was
    ''' accepted, NAK makes SendStationCmd return -3, and SUB makes it return -5.
    ''' </summary>
    Protected Const vbAck As String = ChrW(&H6)
    Protected Const vbNak As String = ChrW(&H15)
    Protected Const vbSub As String = ChrW(&H1A)

    ' Error codes, returned negated: -1 timeout, -2 checksum, -3 NAK, -4 header, -5 SUB.
    Protected Const rtnErrRcvTimeOut As Integer = 1
    Protected Const rtnErrRcvCheckSum As Integer = 2
    Protected Const rtnErrRcvResponseError As Integer = 3
    Protected Const rtnErrRcvHeader As Integer = 4
    Protected Const rtnErrCancelDownload As Integer = 5

    ' Log images are read in blocks of this size (EA command).
    Protected Const DOWNLOAD_BLOCK As Integer = &H1000
    ' The empty-slot mark of the master's serial number list.
    Protected Const NO_SERIAL As String = "********************"
#End Region

#Region "Fields"
    ' Station state
    Protected m_SlaveNo As Short = 1
    ''' <summary>
    ''' The detector docked in this cradle. Delete_object clears it, together with the device's
    ''' Cradle link, when that detector's serial number leaves.
    ''' </summary>
    Protected m_Device As BaseDevice
    Protected m_DeviceID As String = ""
    Protected m_Confirm As Boolean = False
    Protected m_Changed As Boolean = False
    Protected m_Control As EnumControl = EnumControl.Standby
    Protected m_CradleErrorCount As Short = 0
    ''' <summary>
    ''' Starts as NoDevice until a status is stored through CradleStatus. SimpleStatus and
    ''' QuickResult are both derived from it.
    ''' </summary>
    Protected m_CradleStatus As EnumBRAVANIAStatus = EnumBRAVANIAStatus.NoDevice
    Protected m_SubStatusValue As Integer = 0
    Protected m_CapErrorSerialNO As String = ""
    ''' <summary>
    ''' ReadCradle fills these four numbers together from the N1 reply. The constructor sets each
    ''' Read to an empty string, so none is Nothing before that read.
    ''' </summary>
    Protected m_SerialNumber As StructureCommandResponse9
    Protected m_RomNumber As StructureCommandResponse9
    Protected m_SUMValue As StructureCommandResponse9
    Protected m_ManufactureNumber As StructureCommandResponse9
    ''' <summary>
    ''' MasterControlerStatusRead replaces this as a whole, and its three arrays always have at
    ''' least ten entries.
    ''' </summary>
    Protected m_MasterControler As StructureCommandResponse42
    ''' <summary>
    ''' Number of status pairs in the last Y0 reply. It stays 0 until the first successful read.
    ''' </summary>
    Protected m_SlaveCount As Integer = 0

    ' Settings and results the cradles read and write
    Protected m_Model As String = ""
    Protected m_SolenoidCount As Integer
    ''' <summary>
    ''' -1 means not read yet. AutoBumpPastDue and AutoCalPastDue are True only for exactly 1, so an
    ''' unread -1 counts as False.
    ''' </summary>
    Protected m_EB As Integer = -1
    Protected m_EC As Integer = -1
    Protected m_AutoBump As Integer = -1
    Protected m_ManualCal As Integer = -1
    Protected m_H2Disp As Boolean
    Protected m_PasswordOnOff As Integer
    Protected m_Password As String = ""
    Protected m_SDcardSts As Integer
    ''' <summary>
    ''' Sized to 256 from the start, so MasterEEPROM and positions such as eEepAutoBump are valid
    ''' before any read.
    ''' </summary>
    Protected m_MasterEEPROM As Byte() = New Byte(255) {}
    Protected m_PCDisp As Boolean = False
    Protected m_AlarmCheckResult As StructureCommandResponse29
    ''' <summary>
    ''' Friend rather than Protected because GetResult(No) writes it into the cradle object of
    ''' another slot. 0 means no flag was read, and every result read resets it to 0 before asking.
    ''' </summary>
    Friend m_BumpCal As Integer = 0
    Protected m_BravaniaResult As StructureCommandResponse43
    Protected m_BumpTestAirTime1 As Integer
    Protected m_BumpTestGasTime As Integer
    Protected m_BumpTestAirTime2 As Integer
    Protected m_BumpTestThreshold As Integer
    Protected m_BumpTestFail2Cal As Integer
    Protected m_CheckAlarmAfterBumpTest As Boolean
    Protected m_BumpTestPrint As Boolean
    Protected m_Language As Integer
    ''' <summary>
    ''' Six entries, one per inlet (index = inlet - 1), allocated in the constructor. Each entry's
    ''' GI array is sized by the subclass or, if the subclass did not, by InletRead.
    ''' </summary>
    Protected m_Inlet() As StructureCommandResponse48
    ''' <summary>
    ''' Six flags, index = inlet - 1, as read by InletOnOffRead. m_ActualGasOnOff below uses the
    ''' same indexing.
    ''' </summary>
    Protected m_InletOnOff(5) As Boolean
    Protected m_ActualGasOnOff(5) As Boolean
    ''' <summary>
    ''' While False, ReadCradle skips ActualGasOnOffRead for the inlets, so ActualGasIsOn keeps its
    ''' previous values (False from the start).
    ''' </summary>
    Protected m_ActualGasOnOffFunc As Boolean = False
    Protected m_DateTime As Date
    Protected m_CalNoticeBefore As Integer
    Protected m_CalibrationAirTime1 As Integer
    Protected m_CalibrationGasTime As Integer
    Protected m_CalibrationAirTime2 As Integer
    Protected m_CheckAlarmAfterCalibration As Boolean
    Protected m_CalibrationPrint As Boolean
    Protected m_DispTime As StructureCommandResponse29
    Protected m_IPaddress As String = ""
    Protected m_Subnetmusk As String = ""
    Protected m_DefaultGateway As String = ""
    Protected m_MACaddress As String = ""
    ''' <summary>
    ''' 34 entries, index = data base number - 1. InletRead takes gas names from here, so the data
    ''' base must be read before the inlets.
    ''' </summary>
    Protected m_GasDB(33) As StructureCommandResponse49
    Protected m_AutoPowerOffTime As Integer
    Protected m_PassPowerOffTime As Integer
    Protected m_AutoDownload As Integer
    Protected m_ManualDownload As Boolean
    Protected m_DownloadCycle As Integer
    Protected m_ClearAfterDownload As Boolean
    Protected m_ExpiredDate As StructureCommandResponse29
    Protected m_ExpiredNoticeDay As Integer
    Protected m_AutoType As Integer
    Protected m_AutoTime As StructureCommandResponse29
    Protected m_AutoWeekly As String = ""
    ''' <summary>
    ''' 30 schedule entries each, indexed 0 to 29 directly, unlike the inlet arrays.
    ''' </summary>
    Protected m_AutoDate(29) As String
    Protected m_AutoDateOnOff(29) As Integer
    Protected m_TatchOffset As StructureCommandResponse29
    Protected m_TatchCorrect As StructureCommandResponse47
    Protected m_AlarmCheckThreshold As StructureCommandResponse29
    Protected m_AlarmCheckValue(,) As Integer
    Protected m_DHCP As Integer
    Protected m_FastBump As Integer = -1
    ''' <summary>
    ''' CancelDownload sets this flag, and only StartDownload clears it. ReadLogImages checks it
    ''' before every request, so while it stays True a new transfer ends at once with -8.
    ''' </summary>
    Protected m_CancelDownload As Boolean = False
    ''' <summary>
    ''' Ten-character slave mask of the last started operation. StartStation and StartDownload store
    ''' only the mask part.
    ''' </summary>
    Friend m_Slaves As String = "0000000000"
#End Region

#Region "Construct function"
    ''' <summary>
    ''' Only a cradle built with a port name opens the port. The six inlets are allocated here so
    ''' the subclass constructors can size their GI entries.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        ' The base constructor runs first, so this array exists before any subclass constructor
        ' body runs and sizes the GI entries.
        ReDim m_Inlet(5)
        m_SerialNumber.Read = ""
        m_RomNumber.Read = ""
        m_SUMValue.Read = ""
        m_ManufactureNumber.Read = ""
        m_MasterControler.GlobalStatus = "00"
        ' Ten slots (index 0 to 9) are preset so MasterControler can be read by slot before the
        ' first Y0 reply. Empty slots carry NO_SERIAL, just as after a real read.
        ReDim m_MasterControler.Status.LocalStatus(9)
        ReDim m_MasterControler.Status.SubStatus(9)
        ReDim m_MasterControler.Status.SerialNo(9)
        For i As Integer = 0 To 9
            m_MasterControler.Status.LocalStatus(i) = ""
            m_MasterControler.Status.SubStatus(i) = ""
            m_MasterControler.Status.SerialNo(i) = NO_SERIAL
        Next
        ' -1 is the same "no result" value PassFail gives for an unknown field, so a check that
        ' was never read looks like one that could not be read.
        m_AlarmCheckResult.Data1 = -1
        m_AlarmCheckResult.Data2 = -1
        m_AlarmCheckResult.Data3 = -1
    End Sub
#End Region

#Region "Command functions of the cradles"
    Friend MustOverride Function ActualGasOnOffRead(ByVal idx As Integer) As Integer
    Friend MustOverride Function ActualGasOnOffWrite(ByVal data As Boolean, ByVal idx As Integer) As Integer
    Friend MustOverride Function AlarmCheckThresholdRead() As Integer
    Friend MustOverride Function AlarmCheckThresholdWrite(ByVal data1 As Integer, ByVal data2 As Integer, ByVal data3 As Integer) As Integer
    Friend MustOverride Function AlarmCheckValueRead(ByVal dat As Integer) As Integer
    Friend MustOverride Function AlarmCheckValueWrite(ByVal dat As Integer, ByVal data As Integer(,)) As Integer
    Friend MustOverride Function AutoBumpPastDueRead() As Integer
    Friend MustOverride Function AutoBumpPastDueWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function AutoBumpRead() As Integer
    Friend MustOverride Function AutoBumpWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function AutoCalPastDueRead() As Integer
    Friend MustOverride Function AutoCalPastDueWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function AutoDateOnOffRead(ByVal idx As Integer) As Integer
    Friend MustOverride Function AutoDateOnOffWrite(ByVal data As Integer, ByVal idx As Integer) As Integer
    Friend MustOverride Function AutoDateRead(ByVal idx As Integer) As Integer
    Friend MustOverride Function AutoDateWrite(ByVal data As String, ByVal idx As Integer) As Integer
    Friend MustOverride Function AutoDownloadRead() As Integer
    Friend MustOverride Function AutoDownloadWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function AutoPowerOffTimeRead() As Integer
    Friend MustOverride Function AutoPowerOffTimeWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function AutoTimeRead() As Integer
    Friend MustOverride Function AutoTimeWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
    Friend MustOverride Function AutoTypeRead() As Integer
    Friend MustOverride Function AutoTypeWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function AutoWeeklyRead() As Integer
    Friend MustOverride Function AutoWeeklyWrite(ByVal data As String) As Integer
    Friend MustOverride Function BumpTestAirTime1Read() As Integer
    Friend MustOverride Function BumpTestAirTime1Write(ByVal data As Integer) As Integer
    Friend MustOverride Function BumpTestAirTime2Read() As Integer
    Friend MustOverride Function BumpTestAirTime2Write(ByVal data As Integer) As Integer
    Friend MustOverride Function BumpTestFail2CalRead() As Integer
    Friend MustOverride Function BumpTestFail2CalWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function BumpTestGasTimeRead() As Integer
    Friend MustOverride Function BumpTestGasTimeWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function BumpTestPrintRead() As Integer
    Friend MustOverride Function BumpTestPrintWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function BumpTestThresholdRead() As Integer
    Friend MustOverride Function BumpTestThresholdWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function CalNoticeBeforeRead() As Integer
    Friend MustOverride Function CalNoticeBeforeWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function CalibrationAirTime1Read() As Integer
    Friend MustOverride Function CalibrationAirTime1Write(ByVal data As Integer) As Integer
    Friend MustOverride Function CalibrationAirTime2Read() As Integer
    Friend MustOverride Function CalibrationAirTime2Write(ByVal data As Integer) As Integer
    Friend MustOverride Function CalibrationGasTimeRead() As Integer
    Friend MustOverride Function CalibrationGasTimeWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function CalibrationPrintRead() As Integer
    Friend MustOverride Function CalibrationPrintWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function CheckAlarmAfterBumpTestRead() As Integer
    Friend MustOverride Function CheckAlarmAfterBumpTestWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function CheckAlarmAfterCalibrationRead() As Integer
    Friend MustOverride Function CheckAlarmAfterCalibrationWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function ClearAfterDownloadRead() As Integer
    Friend MustOverride Function ClearAfterDownloadWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function CradlePowerOff() As Integer
    Friend MustOverride Function DHCPRead() As Integer
    Friend MustOverride Function DHCPWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function DateTimeRead() As Integer
    Friend MustOverride Function DateTimeWrite(ByVal data As Date) As Integer
    Friend MustOverride Function DefaultGasWrite() As Integer
    Friend MustOverride Function DefaultGatewayRead() As Integer
    Friend MustOverride Function DefaultGatewayWrite(ByVal data As String) As Integer
    Friend MustOverride Function DispTimeRead() As Integer
    Friend MustOverride Function DispTimeWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
    Friend MustOverride Function DownloadCycleRead() As Integer
    Friend MustOverride Function DownloadCycleWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function ExpiredDateRead() As Integer
    Friend MustOverride Function ExpiredDateWrite(ByVal dates As Date) As Integer
    Friend MustOverride Function ExpiredNoticeDayRead() As Integer
    Friend MustOverride Function ExpiredNoticeDayWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function FastBumpRead() As Integer
    Friend MustOverride Function FastBumpWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function GasDBRead(ByVal idx As Integer) As Integer
    Friend MustOverride Function GasDBWrite(ByVal data As StructureCommandResponse49) As Integer
    Friend MustOverride Function GetDetaileResult(ByVal gasno As Short) As Integer
    Friend MustOverride Function GetDetaileResult(ByVal no As Integer, ByVal gasno As Short) As Integer
    Friend MustOverride Function H2DispRead() As Integer
    Friend MustOverride Function H2DispWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function IPaddressRead() As Integer
    Friend MustOverride Function IPaddressWrite(ByVal data As String) As Integer
    Friend MustOverride Function InletOnOffRead(ByVal idx As Integer) As Integer
    Friend MustOverride Function InletOnOffWrite(ByVal data As Boolean, ByVal idx As Integer) As Integer
    Friend MustOverride Function InletSync() As Integer
    Friend MustOverride Function InletWrite(ByVal idx As Integer, ByVal data As StructureCommandResponse48) As Integer
    Friend MustOverride Function LanguageRead() As Integer
    Friend MustOverride Function LanguageWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function MACaddressRead() As Integer
    Friend MustOverride Function MACaddressWrite(ByVal data As String) As Integer
    Friend MustOverride Function ManualCalRead() As Integer
    Friend MustOverride Function ManualCalWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function ManualDownloadRead() As Integer
    Friend MustOverride Function ManualDownloadWrite(ByVal data As Boolean) As Integer
    Friend MustOverride Function PassPowerOffTimeRead() As Integer
    Friend MustOverride Function PassPowerOffTimeWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function PasswordSetRead() As Integer
    Friend MustOverride Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
    Friend MustOverride Function RefreshSetting() As Integer
    Friend MustOverride Function SDcardStsRead() As Integer
    Friend MustOverride Function SV3SolenoidWrite(ByVal data As String) As Integer
    Friend MustOverride Function SlaveSync() As Integer
    Friend MustOverride Function SolenoidWrite(ByVal data As Integer) As Integer
    Friend MustOverride Function SubnetmuskRead() As Integer
    Friend MustOverride Function SubnetmuskWrite(ByVal data As String) As Integer
    Friend MustOverride Function TatchCorrectRead() As Integer
    Friend MustOverride Function TatchCorrectWrite(ByVal data1 As Single, ByVal data2 As Single) As Integer
    Friend MustOverride Function TatchOffsetRead() As Integer
    Friend MustOverride Function TatchOffsetWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
#End Region

#Region "Command functions one cradle overrides"
    ''' <summary>
    ''' Master-EEPROM read (Y1,R): 270 bytes back, the 256 EEPROM bytes from offset 10. A failed
    ''' read keeps the previous image.
    ''' </summary>
    Public Overridable Function MasterEEPROMRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' 270 bytes: 10 header bytes, 256 EEPROM bytes, then ETX, two checksum characters and
            ' EOT. This is the bytelen + 14 shape that SendStationCmdReceiveBin checks.
            Dim dat As Byte() = New Byte(269) {}
            Dim ret As Integer = SendStationCmdReceiveBin("Y1", "R", "", Chr(4), dat, 256)
            If ret <> 0 Then Return ret
            ' The old image is replaced only here, after the transfer returned 0.
            ReDim m_MasterEEPROM(255)
            For i As Integer = 0 To 255
                ' Offset 10 skips the reply header: dat(10) becomes m_MasterEEPROM(0) and dat(265)
                ' becomes m_MasterEEPROM(255).
                m_MasterEEPROM(i) = dat(i + 10)
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>Master-EEPROM write (Y1,W) of the 256-byte image.</summary>
    Public Overridable Function MasterEEPROMWrite(ByVal dat As Byte()) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim data As String = ""
            ' Each byte becomes one character of the data field, so dat needs at least 256
            ' entries. A shorter array throws before anything is sent, and the catch returns -9.
            For i As Integer = 0 To 255
                data &= Chr(dat(i))
            Next
            ' The reply is expected in the same 270-byte shape as a read. Its contents are not
            ' used; only the status is returned.
            Dim binData As Byte() = New Byte(269) {}
            Return SendStationCmdReceiveBin("Y1", "W", data, Chr(4), binData, 256)
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' PC display on the station: PC,S (on) or PC,E (off). 0 and m_PCDisp = mode after an ACK,
    ''' -5 for any other answer.
    ''' </summary>
    Friend Overridable Function PCDisp(ByVal mode As Boolean) As Integer
        Try
            ' Cleared before sending, so any failure, including a -9 from the catch, leaves the
            ' flag False rather than at the old mode.
            m_PCDisp = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            ' IIf picks the subcommand: True sends S and False sends E.
            Dim ret As Integer = SendStationCmd("PC", IIf(mode, "S", "E"), "", Chr(4), retStr)
            If ret <> 0 Then Return ret
            ' PC goes straight to the master, so the reply is not trimmed and offset 10 is the
            ' first character after the 10-character header. A SUB reply has already come back
            ' from SendStationCmd as -5.
            If retStr.Substring(10, 1) = vbAck Then
                m_PCDisp = mode
                Return 0
            End If
            Return -5
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Alarm check result of one slot (AY,R,ss): fields 1 to 3 are PASS, FAIL or anything else,
    ''' stored as 1, 0 or -1 in AlarmCheckResult.
    ''' </summary>
    Friend Overridable Function getAlarmCheckResult(ByVal ch As String) As Integer
        Try
            ' Reset before sending, so a failed or unreadable reply leaves BumpCal at 0 and all
            ' three results at -1.
            m_BumpCal = 0
            m_AlarmCheckResult.Data1 = -1
            m_AlarmCheckResult.Data2 = -1
            m_AlarmCheckResult.Data3 = -1
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            ' ch is passed through unchanged as the slot field of the frame.
            Dim ret As Integer = SendStationCmd("AY", "R", ch, Chr(4), retStr)
            If ret <> 0 Then Return ret
            ' Field 0 of the payload is not used. A reply with fewer than four fields throws,
            ' which is logged and returns -9 with the -1 defaults kept.
            Dim fld() As String = Split(PayloadOf(retStr), ",")
            ' Fields PASS, FAIL and any other text in positions 1 to 3 give Data1 = 1, Data2 = 0
            ' and Data3 = -1.
            m_AlarmCheckResult.Data1 = PassFail(fld(1))
            m_AlarmCheckResult.Data2 = PassFail(fld(2))
            m_AlarmCheckResult.Data3 = PassFail(fld(3))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Result flags of slot No (SX,R,NN). The flag (BumpCal) is the character at position 67 of
    ''' the payload and is written into g_Cradles(No - 1).
    ''' </summary>
    Friend Overridable Function GetResult(ByVal No As Integer) As Integer
        Try
            ' The flag goes to the cradle object of slot No, not to this one. No must be at least
            ' 1 and inside g_Cradles, or the catch returns -9.
            g_Cradles(No - 1).m_BumpCal = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            ' The slot is sent as two decimal digits (3 becomes "03", 10 becomes "10"), unlike
            ' ReadLogImages, which sends the slot number in hex.
            Dim ret As Integer = SendStationCmd("SX", "R", CStr(No).PadLeft(2, "0"c), Chr(4), retStr)
            If ret <> 0 Then Return ret
            ' Mid is 1-based, so this is the 67th payload character. A non-digit there makes CInt
            ' throw, which leaves the flag at 0 and returns -9.
            g_Cradles(No - 1).m_BumpCal = CInt(Mid(PayloadOf(retStr), 67, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>Result flags of this cradle (SX,R without a slot); the flag is at position 64.</summary>
    Friend Overridable Function GetResult() As Integer
        Try
            m_BumpCal = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            Dim ret As Integer = SendStationCmd("SX", "R", "", Chr(4), retStr)
            If ret <> 0 Then Return ret
            ' Works like the slot form, but the flag is the 64th payload character and is stored
            ' on this cradle.
            m_BumpCal = CInt(Mid(PayloadOf(retStr), 64, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Starts the station download of the slaves in the mask (QD,S). 0 on ACK, 1 for any other
    ''' answer, the send code on failure.
    ''' </summary>
    Friend Overridable Function StartDownload(ByVal Slaves As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            Dim ret As Integer = SendStationCmd("QD", "S", Slaves, Chr(4), retStr)
            If ret <> 0 Then Return ret
            ' As in PCDisp, the ACK sits at offset 10 of the untrimmed reply. Only an ACK records
            ' the mask.
            If retStr.Substring(10, 1) = vbAck Then
                m_Slaves = Slaves
                ' Clearing the cancel flag here is what lets a later GetDownloadData run after an
                ' earlier CancelDownload.
                m_CancelDownload = False
                Return 0
            End If
            Return 1
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Station operations"
    ''' <summary>
    ''' Reads the cradle: its numbers (N1,R: serial, ROM, SUM, manufacture number) and then every
    ''' setting the configuration and the current-settings file show. Returns the first error.
    ''' </summary>
    Friend Function ReadCradle() As Integer
        ' rtn keeps the N1 result. A failure there does not stop the setting reads below, but it
        ' becomes the return value.
        Dim rtn As Integer = 0
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            rtn = SendStationCmd("N1", "R", "", Chr(4), retStr)
            If rtn = 0 Then
                ' The payload must carry at least four comma fields in this order. With fewer, the
                ' index throws, which is logged and gives -9 while the setting reads still run.
                Dim fld() As String = Split(PayloadOf(retStr), ",")
                m_SerialNumber.Read = fld(0)
                m_RomNumber.Read = fld(1)
                m_SUMValue.Read = fld(2)
                m_ManufactureNumber.Read = fld(3)
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            rtn = -9
        End Try

        ' One slot per setting read, 0 to 44. r(45) is never set and stays 0, so it cannot affect
        ' the result.
        Dim r(45) As Integer
        r(0) = DateTimeRead()
        r(1) = BumpTestAirTime1Read()
        r(2) = BumpTestGasTimeRead()
        r(3) = BumpTestAirTime2Read()
        r(4) = BumpTestThresholdRead()
        r(5) = BumpTestFail2CalRead()
        r(6) = CheckAlarmAfterBumpTestRead()
        r(7) = BumpTestPrintRead()
        r(8) = AutoBumpRead()
        r(9) = AutoBumpPastDueRead()
        r(10) = AutoCalPastDueRead()
        r(11) = FastBumpRead()
        r(12) = CalibrationAirTime1Read()
        r(13) = CalibrationGasTimeRead()
        r(14) = CalibrationAirTime2Read()
        r(15) = CheckAlarmAfterCalibrationRead()
        r(16) = CalibrationPrintRead()
        r(17) = ManualCalRead()
        r(18) = H2DispRead()
        r(19) = DHCPRead()
        r(20) = IPaddressRead()
        r(21) = SubnetmuskRead()
        r(22) = DefaultGatewayRead()
        r(23) = MACaddressRead()
        r(24) = AutoPowerOffTimeRead()
        r(25) = PassPowerOffTimeRead()
        r(26) = AutoDownloadRead()
        r(27) = ManualDownloadRead()
        r(28) = DownloadCycleRead()
        r(29) = ClearAfterDownloadRead()
        r(30) = LanguageRead()
        r(31) = DispTimeRead()
        r(32) = CalNoticeBeforeRead()
        r(33) = ExpiredNoticeDayRead()
        r(34) = ExpiredDateRead()
        r(35) = PasswordSetRead()
        r(36) = AutoTypeRead()
        r(37) = AutoTimeRead()
        r(38) = AutoWeeklyRead()
        ' All 30 schedule entries are read. r(39) and r(40) each keep the first nonzero code of
        ' their kind: entry results 0, 0, -1, -3 leave -1.
        For i As Integer = 0 To 29
            Dim r1 As Integer = AutoDateRead(i)
            Dim r2 As Integer = AutoDateOnOffRead(i)
            If r(39) = 0 Then r(39) = r1
            If r(40) = 0 Then r(40) = r2
        Next
        r(41) = TatchOffsetRead()
        r(42) = TatchCorrectRead()
        r(43) = AlarmCheckThresholdRead()
        r(44) = SDcardStsRead()
        ' The master holds the gas data base and the inlets (cylinders); UpdateCylinder mirrors them
        ' after this read, as frmCylinder's RecoverBRAVANIA does.
        If m_SlaveNo = 1 Then
            For i As Integer = 1 To 34
                GasDBRead(i)
            Next
            For i As Integer = 1 To 6
                InletRead(i)
                InletOnOffRead(i)
                If m_ActualGasOnOffFunc Then ActualGasOnOffRead(i)
            Next
        End If
        ' The first nonzero code wins: rtn is checked before each assignment, so once it holds an
        ' error the loop stops. With N1 at 0, r(0) = 0, r(1) = -1 and r(2) = -3, the result is -1.
        For i As Integer = 0 To r.Length - 1
            If rtn <> 0 Then Exit For
            rtn = r(i)
        Next
        Return rtn
    End Function

    ''' <summary>
    ''' Reads the master controller (Y0,R). Payload: global status (2 hex), then one pair of fields
    ''' per slot: local status and sub status (hex, "LLSS"), and the serial number of the
    ''' docked detector ("********************" when the slot is empty). The pair count is the
    ''' slave count, as in the probe of frmMain.
    ''' </summary>
    Friend Function MasterControlerStatusRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            Dim ret As Integer = SendStationCmd("Y0", "R", "", Chr(4), retStr)
            If ret <> 0 Then Return ret
            Dim fld() As String = Split(PayloadOf(retStr), ",")
            ' The payload "00,3000,S1,4100,S2" has five fields, so cnt = 2. A trailing odd field
            ' is dropped by the integer division.
            Dim cnt As Integer = (fld.Length - 1) \ 2
            ' Built in a local copy and stored only at the end, so an exception partway through
            ' the parse keeps the previous MasterControler and SlaveCount.
            Dim mc As StructureCommandResponse42
            mc.GlobalStatus = fld(0)
            ' At least ten entries, and more when the station reports more pairs, so slot indexes
            ' 0 to 9 are always valid.
            Dim n As Integer = Math.Max(cnt, 10) - 1
            ReDim mc.Status.LocalStatus(n)
            ReDim mc.Status.SubStatus(n)
            ReDim mc.Status.SerialNo(n)
            For i As Integer = 0 To n
                If i < cnt Then
                    ' The sub status is the last two digits; the local status is the rest (three
                    ' digits when it carries the priority offset).
                    Dim sts As String = fld(1 + i * 2)
                    ' "3000" gives local status "30" and sub status "00"; "14100" gives "141" and
                    ' "00". A field shorter than two characters throws, and the read returns -9.
                    mc.Status.LocalStatus(i) = sts.Substring(0, sts.Length - 2)
                    mc.Status.SubStatus(i) = sts.Substring(sts.Length - 2, 2)
                    mc.Status.SerialNo(i) = fld(2 + i * 2)
                Else
                    mc.Status.LocalStatus(i) = ""
                    mc.Status.SubStatus(i) = ""
                    mc.Status.SerialNo(i) = NO_SERIAL
                End If
            Next
            m_MasterControler = mc
            ' SlaveCount is the reported pair count, not the padded length of the arrays.
            m_SlaveCount = cnt
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Starts a calibration of the slaves in the mask (QB,S,mask,mode); mode 0 manual, 1 auto,
    ''' 2 auto with all gases. 0 on ACK, 1 for any other answer.
    ''' </summary>
    Friend Function StartCalibration(ByVal slaves As String, ByVal mode As Integer) As Integer
        ' The mask and the mode go out as one data field, for example "1100000000,1". StartStation
        ' stores only the part before the comma in m_Slaves.
        Return StartStation("QB", slaves & "," & CStr(mode))
    End Function

    ''' <summary>
    ''' Starts a bump test of the slaves in the mask (QA,S,mask,type); type 0 manual, 1 auto,
    ''' 2 auto with all gases.
    ''' </summary>
    Friend Function StartBump(ByVal slaves As String, ByVal autoType As Integer) As Integer
        Return StartStation("QA", slaves & "," & CStr(autoType))
    End Function

    ''' <summary>Starts an alarm check of the slaves in the mask (QC,S,mask).</summary>
    Friend Function StartAlarmCheck(ByVal slaves As String) As Integer
        ' There is no mode here, so the whole data string is the mask that StartStation stores.
        Return StartStation("QC", slaves)
    End Function

    ''' <summary>Cancels the running bump test on every slave (QA,E).</summary>
    Friend Function CancelBump() As Integer
        ' The data is empty, so this E frame carries no mask, unlike CancelDownload. No cancel
        ' changes m_Slaves.
        Return CancelStation("QA", "")
    End Function

    ''' <summary>Cancels the running calibration on every slave (QB,E).</summary>
    Friend Function CancelCalibration() As Integer
        Return CancelStation("QB", "")
    End Function

    ''' <summary>Cancels the running alarm check on every slave (QC,E).</summary>
    Friend Function CancelAlarmCheck() As Integer
        Return CancelStation("QC", "")
    End Function

    ''' <summary>
    ''' Ends the download of the slaves in the mask (QD,E,mask). A transfer still running in
    ''' GetDownloadData stops with -8.
    ''' </summary>
    Friend Function CancelDownload(ByVal slaves As String) As Integer
        ' Set before sending, so a running transfer stops at its next check even if the QD,E frame
        ' fails. Only StartDownload clears it again.
        m_CancelDownload = True
        Return CancelStation("QD", slaves)
    End Function

    ''' <summary>
    ''' Reads the log image of each slot that has a file name (index = slot - 1) into that file,
    ''' through EA. Returns 0, -8 when the download was cancelled, or the first error.
    ''' </summary>
    Friend Function GetDownloadData(ByVal fileNames() As String) As Integer
        ' Blocks of DOWNLOAD_BLOCK (4096) bytes, numbered from 0.
        Return ReadLogImages("EA", fileNames, DOWNLOAD_BLOCK)
    End Function

    ''' <summary>Clears the result display of the station (SX,E).</summary>
    Friend Function ClearResultDisp() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            ' Only the status of SendStationCmd is returned: -3 for a NAK, -5 for SUB, and 0 for
            ' any other valid reply.
            Return SendStationCmd("SX", "E", "", Chr(4), retStr)
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the six gas entries of inlet idx (1 to 6) with LI,R,idx,i. Payload:
    ''' idx,i,DB index (2 hex),concentration,unit. Names come from the gas data base already read.
    ''' </summary>
    Friend Function InletRead(ByVal idx As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' The six GI entries are sized only when no subclass did it, so an existing array and
            ' its contents are kept.
            If m_Inlet(idx - 1).GI Is Nothing Then ReDim m_Inlet(idx - 1).GI(5)
            For i As Integer = 1 To 6
                Dim retStr As String = ""
                ' The inlet and entry numbers go out as decimal numbers, for example "4,2" for
                ' entry 2 of inlet 4.
                Dim ret As Integer = SendStationCmd("LI", "R", CStr(idx) & "," & CStr(i), Chr(4), retStr)
                ' Inlets above 3 that answer NAK do not exist on this station.
                If idx > 3 And ret = -3 Then Return 0
                ' For inlets 1 to 3 a NAK is a real error. Entries filled before the failure are
                ' kept.
                If ret <> 0 Then Return ret
                Dim fld() As String = Split(PayloadOf(retStr), ",")
                With m_Inlet(idx - 1).GI(i - 1)
                    ' The data base index is two hex digits: "0A" gives 10, which takes the names
                    ' of m_GasDB(9).
                    .DBidx = CInt("&H" & fld(2))
                    .Concentration = fld(3)
                    .UnitStr = fld(4)
                    .Name = ""
                    .LongName = ""
                    ' An index of 0 or above 34 leaves both names empty instead of throwing.
                    If .DBidx >= 1 And .DBidx <= m_GasDB.Length Then
                        .Name = m_GasDB(.DBidx - 1).Name
                        .LongName = m_GasDB(.DBidx - 1).LongName
                    End If
                End With
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>The detector with this serial number left the cradle: the links are cut.</summary>
    Friend Sub Delete_object(ByVal serialNo As String)
        Try
            ' Only the detector whose serial number matches is unlinked. For any other serial
            ' number, or an empty cradle, nothing changes.
            If m_Device Is Nothing Then Exit Sub
            If m_Device.SerialNo <> serialNo Then Exit Sub
            ' A device form still open for it closes with the countdown dialog (CloseByDeviceEject).
            g_MainForm.CheckDeviceWin(serialNo, m_Device.Model)
            ' Both directions of the link are cleared, so neither object keeps a reference to the
            ' other.
            m_Device.Cradle = Nothing
            m_Device = Nothing
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Folds a station status code to the operation it belongs to; the priority offset above the
    ''' 8-bit code is ignored.
    ''' </summary>
    Friend Function SimpleLocalStatus(ByVal status As Integer) As EnumBRAVANIASimpleStatus
        ' Masking with &HFF drops the priority offset: &H141 becomes &H41 and folds to
        ' Calibration. The negative PC-only codes become &HFE or &HFF and fold to Standby.
        Select Case status And &HFF
            Case &H30
                Return EnumBRAVANIASimpleStatus.BumpStandby
            Case &H40
                Return EnumBRAVANIASimpleStatus.CalStandby
            Case &H41 To &H5C
                Return EnumBRAVANIASimpleStatus.Calibration
            Case &H60
                Return EnumBRAVANIASimpleStatus.Download
            Case &H70 To &H7E
                Return EnumBRAVANIASimpleStatus.BumpTest
            Case &H90
                Return EnumBRAVANIASimpleStatus.AlarmCheckStandby
            Case &H91 To &H93
                Return EnumBRAVANIASimpleStatus.AlarmCheck
            Case Else
                Return EnumBRAVANIASimpleStatus.Standby
        End Select
    End Function

    ''' <summary>yyMMddHHmmss to a date; the 1900 date when the text is not a date.</summary>
    Protected Function yyMMddHHmmss2DateTime(ByVal dateTimeStr As String) As Date
        Try
            ' The two-digit year is prefixed with "20". The text needs at least 12 digits; a
            ' shorter or non-numeric text, or an impossible month or day, throws and gives the
            ' fallback date.
            Return New Date(CInt("20" & dateTimeStr.Substring(0, 2)), CInt(dateTimeStr.Substring(2, 2)), _
                            CInt(dateTimeStr.Substring(4, 2)), CInt(dateTimeStr.Substring(6, 2)), _
                            CInt(dateTimeStr.Substring(8, 2)), CInt(dateTimeStr.Substring(10, 2)))
        Catch ex As Exception
            Return New Date(1900, 1, 1, 0, 0, 0)
        End Try
    End Function
#End Region

#Region "Helpers of the station operations"
    Private Function StartStation(ByVal cmd As String, ByVal data As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            Dim ret As Integer = SendStationCmd(cmd, "S", data, Chr(4), retStr)
            If ret <> 0 Then Return ret
            If retStr.Substring(10, 1) = vbAck Then
                ' Only the part of the data before the first comma is kept as the mask.
                m_Slaves = Split(data, ",")(0)
                Return 0
            End If
            Return 1
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Private Function CancelStation(ByVal cmd As String, ByVal data As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retStr As String = ""
            Dim ret As Integer = SendStationCmd(cmd, "E", data, Chr(4), retStr)
            If ret <> 0 Then Return ret
            ' A cancel reports 0 only on an ACK and touches neither m_Slaves nor the cancel flag.
            If retStr.Substring(10, 1) = vbAck Then Return 0
            Return 1
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Log image transfer for GetDownloadData (EA) and the fast one (E0). For each slot with a
    ''' file name it asks cmd,R,ss until the station has the image ("1,size in 8 hex"; "0" while
    ''' it still reads the detector, SUB when the slave cancelled), then reads the image in blocks
    ''' with cmd,R,ss,block (4 hex): 10 header bytes, the block, ETX, checksum and EOT.
    ''' </summary>
    Protected Function ReadLogImages(ByVal cmd As String, ByVal fileNames() As String, ByVal blockSize As Integer) As Integer
        Try
            For z As Integer = 0 To fileNames.Length - 1
                ' A missing or empty name skips that slot, so the caller passes one array entry
                ' per slot and leaves the unwanted ones empty.
                If fileNames(z) Is Nothing OrElse fileNames(z) = "" Then Continue For
                ' Index z is slot z + 1 in two hex digits: z = 0 sends "01" and z = 9 sends "0A".
                Dim ss As String = Hex(z + 1).PadLeft(2, "0"c)
                Dim size As Integer = -1
                Dim retStr As String = ""
                Dim ret As Integer
                ' Up to 10 minutes for the station to read the detector.
                For wait As Integer = 1 To 600
                    ' The cancel flag is checked before every poll. A SUB answer comes back as -5,
                    ' and SendStationCmd does not retry EA or E0, so any error ends the whole
                    ' transfer at once.
                    If m_CancelDownload Then Return -8
                    m_CommTimeOut = g_Setting.TimeOutA
                    ret = SendStationCmd(cmd, "R", ss, Chr(4), retStr)
                    If ret <> 0 Then Return ret
                    Dim fld() As String = Split(PayloadOf(retStr), ",")
                    If fld(0) = "1" Then
                        ' The size is given in hex: "1,00002800" gives 10240 bytes.
                        size = CInt("&H" & fld(1))
                        Exit For
                    End If
                    Threading.Thread.Sleep(1000)
                Next
                ' A size still at -1 means the station never reported the image ready within the
                ' 600 polls.
                If size < 0 Then Return -1

                ' FileMode.Create truncates an existing file. An error or a cancel partway returns
                ' with the bytes written so far left in the file.
                Using fs As New IO.FileStream(fileNames(z), IO.FileMode.Create, IO.FileAccess.Write)
                    Dim block As Integer = 0
                    Dim pos As Integer = 0
                    While pos < size
                        If m_CancelDownload Then Return -8
                        ' The last block is the remainder: 10240 bytes in 4096-byte blocks are
                        ' read as 4096, 4096 and 2048 bytes, blocks 0000, 0001 and 0002.
                        Dim n As Integer = Math.Min(blockSize, size - pos)
                        ' n + 14 bytes: 10 header bytes, n data bytes, ETX, two checksum
                        ' characters and EOT.
                        Dim bin As Byte() = New Byte(n + 13) {}
                        ret = SendStationCmdReceiveBin(cmd, "R", ss & "," & Hex(block).PadLeft(4, "0"c), Chr(4), bin, n)
                        If ret <> 0 Then Return ret
                        ' Offset 10 skips the header, so only the n data bytes reach the file.
                        fs.Write(bin, 10, n)
                        pos += n
                        block += 1
                    End While
                End Using
            Next
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>The payload of a reply: from offset 10 up to ETX, checksum and EOT.</summary>
    Protected Function PayloadOf(ByVal retStr As String) As String
        ' Mid is 1-based, so start 11 drops the 10 header characters, and the last four (ETX, two
        ' checksum characters, EOT) are cut next. A reply with fewer than four characters after
        ' the header makes Mid throw, and every caller catches that.
        Dim s As String = Mid(retStr, 11)
        Return Mid(s, 1, Len(s) - 4)
    End Function

    Private Function PassFail(ByVal s As String) As Integer
        ' The match is exact and case-sensitive; anything else, including an empty field, gives
        ' -1.
        If s = "PASS" Then Return 1
        If s = "FAIL" Then Return 0
        Return -1
    End Function

    ''' <summary>
    ''' Frames a text command the same way as the cradles do and sends it with retries: STX,
    ''' optional "0000RQ,W," prefix, "01", slave (2 hex), cmd, subcmd, data, ETX, checksum, endStr.
    ''' Returns 0, -5 (SUB at offset 10, handed back like a success) or the last error: -1 timeout,
    ''' -2 checksum, -3 NAK, -4 header.
    ''' </summary>
    Private Function SendStationCmd(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, _
                                    ByVal endStr As String, ByRef retStr As String) As Integer
        ' False while the exchange runs. Every return path sets it True again, whatever the
        ' status.
        g_comm_ok = False
        Dim strCom As String = "01"
        ' The slave number in two hex digits: 1 gives "01" and 10 gives "0A".
        Dim strSlave As String = Hex(SlaveNo).PadLeft(2, "0"c)
        Dim sub_cmd As String = ""
        ' Commands not on the master list are wrapped with this relay prefix. The prefix also
        ' changes how the reply is header-checked and trimmed below.
        If Not isStationMasterCmd(cmd) Then sub_cmd = "0000RQ,W,"
        ' For Y0,R with slave 1 the frame is STX, "0101Y0,R,", ETX, two checksum characters and
        ' EOT.
        Dim sndCmd As String = vbStx & sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & data & vbEtx
        sndCmd = sndCmd & CalculateSum(sndCmd) & endStr
        Dim looptime As Integer = 1
        Dim ret_status As Integer
        While True
            ' After MaxRetry attempts the last status is logged as text and returned.
            If looptime > g_Setting.MaxRetry Then
                Dim errStr As String = "Command " & cmd & " "
                Select Case ret_status
                    Case -1 : errStr = errStr & "Timeout error"
                    Case -2 : errStr = errStr & "Check sum error"
                    Case -3 : errStr = errStr & "Response error"
                    Case -4 : errStr = errStr & "Header error"
                    Case Else : errStr = errStr & "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errStr)
                g_comm_ok = True
                Return ret_status
            End If
            ' Retries appear in the main form's log list with their attempt number.
            If looptime > 1 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & looptime & ") ]")
            End If
            ' Emptied before each attempt, so a failed try leaves no old reply behind.
            retStr = ""
            g_MainForm.SetPortSignal = True
            ret_status = g_Cradles(0).SendCommand(sndCmd, retStr)
            g_MainForm.SetPortSignal = False
            If ret_status = -1 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Command " & cmd & " Timeout error")
            End If
            If ret_status = 0 Then
                ' A reply shorter than 10 characters is a header error. Otherwise its first 8
                ' characters must match the frame sent: for a master command that is STX, "01",
                ' the slave, the command and its comma; for a relayed one, STX and "0000RQ,".
                If retStr.Length < 10 Then
                    ret_status = -4
                Else
                    If retStr.Substring(0, 1) <> vbStx Then ret_status = -4
                    If retStr.Substring(0, 8) <> sndCmd.Substring(0, 8) Then ret_status = -4
                End If
            End If
            If ret_status = 0 Then
                ' The checksum is tested only after the header has passed.
                If Not StationCheckSum(retStr) Then ret_status = -2
            End If
            If ret_status = 0 Then
                ' Offset 10, right after the header, carries ACK, NAK or SUB. A NAK becomes -3;
                ' SUB becomes -5, which is handed back like a success.
                If retStr.Substring(10, 1) = vbNak Then ret_status = -3
                If retStr.Substring(10, 1) = vbSub Then ret_status = -5
            End If
            If (looptime > 1) Or (ret_status <> 0) Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & looptime & ") -> " & ret_status & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.WARN, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & looptime & ") -> " & ret_status & " ]")
            End If
            If (ret_status = 0) Or (ret_status = -5) Then
                ' Relayed replies lose their first nine characters (Mid from the tenth) before
                ' they are returned. Master replies are returned whole.
                If Not isStationMasterCmd(cmd) Then retStr = Mid(retStr, 10)
                g_comm_ok = True
                Return ret_status
            ElseIf cmd = "E0" Or cmd = "EA" Then
                g_comm_ok = True
                Return ret_status
            ElseIf (ret_status < 0) And (ret_status <> -1) And (ret_status <> -3) And (ret_status <> -4) Then
                ' After a checksum error the station is asked to repeat its answer.
                sndCmd = vbStx & sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & vbNak & vbEtx
                sndCmd = sndCmd & CalculateSum(sndCmd) & endStr
            Else
                ' Timeouts, NAKs, header errors and any positive status resend the original frame,
                ' even after an earlier NAK request.
                sndCmd = vbStx & sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & data & vbEtx
                sndCmd = sndCmd & CalculateSum(sndCmd) & endStr
            End If
            looptime += 1
        End While
        Return ret_status
    End Function

    ''' <summary>
    ''' Binary variant: sends a text command and expects bytelen + 14 bytes back (10 header bytes,
    ''' bytelen data bytes, ETX, checksum, EOT). The same frame is resent on any nonzero status.
    ''' </summary>
    Private Function SendStationCmdReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, _
                                              ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        g_comm_ok = False
        ' Same framing as SendStationCmd, including the relay prefix for commands not on the
        ' master list.
        Dim strSlave As String = Hex(SlaveNo).PadLeft(2, "0"c)
        Dim sub_cmd As String = ""
        If Not isStationMasterCmd(cmd) Then sub_cmd = "0000RQ,W,"
        Dim sndCmd As String = vbStx & sub_cmd & "01" & strSlave & cmd & "," & subcmd & "," & data & vbEtx
        sndCmd = sndCmd & CalculateSum(sndCmd) & endStr
        Dim looptime As Integer = 1
        Dim ret_status As Integer
        While True
            ' After MaxRetry attempts the last status is logged and returned, with g_comm_ok set
            ' True again.
            If looptime > g_Setting.MaxRetry Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Command " & cmd & " error " & ret_status)
                g_comm_ok = True
                Return ret_status
            End If
            If looptime > 1 Then
                g_MainForm.WriteLogList(2, "#" & strSlave & " [ " & cmd & " " & subcmd & " (" & looptime & ") ]")
            End If
            g_MainForm.SetPortSignal = True
            ' bl starts at the expected length. A different length after the call is what turns a
            ' status of 0 into -3 below.
            Dim bl As Integer = bytelen + 14
            ret_status = g_Cradles(0).SendCommand(sndCmd, retBin, bl)
            g_MainForm.SetPortSignal = False
            ' A 24-byte status frame instead of the data is a refusal.
            If ret_status = 0 And bl <> bytelen + 14 Then ret_status = -3
            If ret_status = -1 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Command " & cmd & " Timeout error")
            End If
            ' Unlike the text variant, this binary reply gets no header, checksum or offset-10
            ' test here.
            If ret_status = 0 Then
                g_comm_ok = True
                Return ret_status
            End If
            looptime += 1
        End While
        Return ret_status
    End Function

    ''' <summary>Commands sent straight to the master (no relay prefix): both cradles' lists.</summary>
    Private Function isStationMasterCmd(ByVal cmd As String) As Boolean
        ' A command missing from this list gets the relay prefix, and its reply is header-checked
        ' against that prefix and trimmed. A new master command must be added here for both send
        ' functions.
        Select Case cmd
            Case "LA", "GL", "EB", "EC", "Y0", "Y1", "PC", "QA", "QB", "QC", "QD", "Q0", "N1", "EA", "E0", _
                 "BF", "BG", "BP", "BL", "BC", "BB", "BO", "EJ", "HC", "KL", "CF", "CG", "CP", "CB", "CO", _
                 "TS", "IP", "SN", "GW", "MA", "LC", "PO", "DF", "DC", "DE", "CD", "CL", "AS", "AT", "AW", _
                 "AD", "AE", "TO", "TB", "AL", "DA", "DH", "AY", "SX", "SY", "GI", "LI", "LU", "LF", "DB", _
                 "SV", "SW", "UT", "AB", "FB", "MP", "SQ", "MD", "L0", "CX", "R0", "HD", "XR", "X1"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>The sum runs through the last ETX and is compared with the two characters before the last.</summary>
    Private Function StationCheckSum(ByVal cmdStr As String) As Boolean
        ' InStrRev is 1-based, so its result is the length up to and including the last ETX. The
        ' sum string is the two characters just before the final end character. Without an ETX the
        ' sum is taken over an empty string.
        Dim AskCalcStr As String = cmdStr.Substring(0, InStrRev(cmdStr, vbEtx))
        Dim SumStr As String = cmdStr.Substring(cmdStr.Length - 3, 2)
        Return CalculateSum(AskCalcStr) = SumStr
    End Function
#End Region

#Region "Properties: station"
    ''' <summary>
    ''' Goes into every frame as two hex digits. Only slave number 1 reads the gas data base and
    ''' inlets in ReadCradle.
    ''' </summary>
    Public Property SlaveNo() As Short
        Get
            Return m_SlaveNo
        End Get
        Set(ByVal value As Short)
            m_SlaveNo = value
        End Set
    End Property

    ''' <summary>Port of the cradle; empty for the slave cradles.</summary>
    Public ReadOnly Property CommPort() As String
        Get
            ' Returns the base class's PortName.
            Return PortName
        End Get
    End Property

    Public Property Device() As BaseDevice
        Get
            Return m_Device
        End Get
        Set(ByVal value As BaseDevice)
            m_Device = value
        End Set
    End Property

    Public Property DeviceID() As String
        Get
            Return m_DeviceID
        End Get
        Set(ByVal value As String)
            m_DeviceID = value
        End Set
    End Property

    Public Property Confirm() As Boolean
        Get
            Return m_Confirm
        End Get
        Set(ByVal value As Boolean)
            m_Confirm = value
        End Set
    End Property

    Public Property Changed() As Boolean
        Get
            Return m_Changed
        End Get
        Set(ByVal value As Boolean)
            m_Changed = value
        End Set
    End Property

    Public Property Control() As EnumControl
        Get
            Return m_Control
        End Get
        Set(ByVal value As EnumControl)
            m_Control = value
        End Set
    End Property

    Public Property CradleErrorCount() As Short
        Get
            Return m_CradleErrorCount
        End Get
        Set(ByVal value As Short)
            m_CradleErrorCount = value
        End Set
    End Property

    Public Property CradleStatus() As EnumBRAVANIAStatus
        Get
            Return m_CradleStatus
        End Get
        Set(ByVal value As EnumBRAVANIAStatus)
            m_CradleStatus = value
        End Set
    End Property

    Public Property SubStatusValue() As Integer
        Get
            Return m_SubStatusValue
        End Get
        Set(ByVal value As Integer)
            m_SubStatusValue = value
        End Set
    End Property

    Public ReadOnly Property SubStatus() As EnumBRAVANIASubStatus
        Get
            ' Only a cast: bits not named in the enum pass through unchanged.
            Return CType(m_SubStatusValue, EnumBRAVANIASubStatus)
        End Get
    End Property

    Public ReadOnly Property SimpleStatus() As EnumBRAVANIASimpleStatus
        Get
            ' The enum value is passed straight in, so the negative PC-only codes fold to Standby.
            Return SimpleLocalStatus(m_CradleStatus)
        End Get
    End Property

    ''' <summary>Result of the last test from the station status: 1 pass, 2 fail, 0 none.</summary>
    Public ReadOnly Property QuickResult() As Short
        Get
            ' Only the two result codes count. Every other status, including FAIL and NG, gives 0.
            If m_CradleStatus = EnumBRAVANIAStatus.ResultPass Then Return 1
            If m_CradleStatus = EnumBRAVANIAStatus.ResultFail Then Return 2
            Return 0
        End Get
    End Property

    Public Property CapErrorSerialNO() As String
        Get
            Return m_CapErrorSerialNO
        End Get
        Set(ByVal value As String)
            m_CapErrorSerialNO = value
        End Set
    End Property

    Public ReadOnly Property SerialNumber() As StructureCommandResponse9
        Get
            Return m_SerialNumber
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

    Public ReadOnly Property ManufactureNumber() As StructureCommandResponse9
        Get
            Return m_ManufactureNumber
        End Get
    End Property

    Public ReadOnly Property MasterControler() As StructureCommandResponse42
        Get
            Return m_MasterControler
        End Get
    End Property

    ''' <summary>
    ''' The pair count of the last Y0 reply, not the padded length of MasterControler's arrays,
    ''' which is never below ten.
    ''' </summary>
    Public ReadOnly Property SlaveCount() As Integer
        Get
            Return m_SlaveCount
        End Get
    End Property
#End Region

#Region "Properties: settings and results"
    Public ReadOnly Property Model() As String
        Get
            Return m_Model
        End Get
    End Property

    Public ReadOnly Property SolenoidCount() As Integer
        Get
            Return m_SolenoidCount
        End Get
    End Property

    Public ReadOnly Property AutoBumpPastDue() As Boolean
        Get
            ' True only for exactly 1; the unread -1 and any other value give False.
            Return m_EB = 1
        End Get
    End Property

    Public ReadOnly Property AutoCalPastDue() As Boolean
        Get
            Return m_EC = 1
        End Get
    End Property

    Public ReadOnly Property AutoBump() As Integer
        Get
            Return m_AutoBump
        End Get
    End Property

    ''' <summary>True when manual calibration is allowed (1, or -1 before the first read).</summary>
    Public ReadOnly Property ManualCal() As Boolean
        Get
            Return m_ManualCal <> 0
        End Get
    End Property

    Public ReadOnly Property H2Disp() As Boolean
        Get
            Return m_H2Disp
        End Get
    End Property

    Public ReadOnly Property PasswordOnOff() As Integer
        Get
            Return m_PasswordOnOff
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return m_Password
        End Get
    End Property

    Public ReadOnly Property SDcardSts() As Integer
        Get
            Return m_SDcardSts
        End Get
    End Property

    Public ReadOnly Property MasterEEPROM() As Byte()
        Get
            ' Returns the array itself, so a caller's changes alter the cached image until the
            ' next successful read replaces it.
            Return m_MasterEEPROM
        End Get
    End Property

    Public ReadOnly Property isPCDisp() As Boolean
        Get
            Return m_PCDisp
        End Get
    End Property

    Public ReadOnly Property AlarmCheckResult() As StructureCommandResponse29
        Get
            Return m_AlarmCheckResult
        End Get
    End Property

    Public ReadOnly Property BumpCal() As Integer
        Get
            ' 0 until a result read sets it; every result read resets it before asking.
            Return m_BumpCal
        End Get
    End Property

    Public ReadOnly Property BravaniaResult() As StructureCommandResponse43
        Get
            Return m_BravaniaResult
        End Get
    End Property

    Public ReadOnly Property BumpTestAirTime1() As Integer
        Get
            Return m_BumpTestAirTime1
        End Get
    End Property

    Public ReadOnly Property BumpTestGasTime() As Integer
        Get
            Return m_BumpTestGasTime
        End Get
    End Property

    Public ReadOnly Property BumpTestAirTime2() As Integer
        Get
            Return m_BumpTestAirTime2
        End Get
    End Property

    Public ReadOnly Property BumpTestThreshold() As Integer
        Get
            Return m_BumpTestThreshold
        End Get
    End Property

    Public ReadOnly Property BumpTestFail2Cal() As Integer
        Get
            Return m_BumpTestFail2Cal
        End Get
    End Property

    Public ReadOnly Property CheckAlarmAfterBumpTest() As Boolean
        Get
            Return m_CheckAlarmAfterBumpTest
        End Get
    End Property

    Public ReadOnly Property BumpTestPrint() As Boolean
        Get
            Return m_BumpTestPrint
        End Get
    End Property

    Public ReadOnly Property Language() As Integer
        Get
            Return m_Language
        End Get
    End Property

    Public ReadOnly Property ActualGasOnOffFunc() As Boolean
        Get
            Return m_ActualGasOnOffFunc
        End Get
    End Property

    ''' <summary>
    ''' DateTime is bracketed because it is also a type name.
    ''' </summary>
    Public ReadOnly Property [DateTime]() As Date
        Get
            Return m_DateTime
        End Get
    End Property

    Public ReadOnly Property CalNoticeBefore() As Integer
        Get
            Return m_CalNoticeBefore
        End Get
    End Property

    Public ReadOnly Property CalibrationAirTime1() As Integer
        Get
            Return m_CalibrationAirTime1
        End Get
    End Property

    Public ReadOnly Property CalibrationGasTime() As Integer
        Get
            Return m_CalibrationGasTime
        End Get
    End Property

    Public ReadOnly Property CalibrationAirTime2() As Integer
        Get
            Return m_CalibrationAirTime2
        End Get
    End Property

    Public ReadOnly Property CheckAlarmAfterCalibration() As Boolean
        Get
            Return m_CheckAlarmAfterCalibration
        End Get
    End Property

    Public ReadOnly Property CalibrationPrint() As Boolean
        Get
            Return m_CalibrationPrint
        End Get
    End Property

    Public ReadOnly Property DispTime() As StructureCommandResponse29
        Get
            Return m_DispTime
        End Get
    End Property

    Public ReadOnly Property IPaddress() As String
        Get
            Return m_IPaddress
        End Get
    End Property

    Public ReadOnly Property Subnetmusk() As String
        Get
            Return m_Subnetmusk
        End Get
    End Property

    Public ReadOnly Property DefaultGateway() As String
        Get
            Return m_DefaultGateway
        End Get
    End Property

    Public ReadOnly Property MACaddress() As String
        Get
            Return m_MACaddress
        End Get
    End Property

    Public ReadOnly Property AutoPowerOffTime() As Integer
        Get
            Return m_AutoPowerOffTime
        End Get
    End Property

    Public ReadOnly Property PassPowerOffTime() As Integer
        Get
            Return m_PassPowerOffTime
        End Get
    End Property

    Public ReadOnly Property AutoDownload() As Integer
        Get
            Return m_AutoDownload
        End Get
    End Property

    Public ReadOnly Property ManualDownload() As Boolean
        Get
            Return m_ManualDownload
        End Get
    End Property

    Public ReadOnly Property DownloadCycle() As Integer
        Get
            Return m_DownloadCycle
        End Get
    End Property

    Public ReadOnly Property ClearAfterDownload() As Boolean
        Get
            Return m_ClearAfterDownload
        End Get
    End Property

    Public ReadOnly Property ExpiredNoticeDay() As Integer
        Get
            Return m_ExpiredNoticeDay
        End Get
    End Property

    Public ReadOnly Property AutoType() As Integer
        Get
            Return m_AutoType
        End Get
    End Property

    Public ReadOnly Property AutoTime() As StructureCommandResponse29
        Get
            Return m_AutoTime
        End Get
    End Property

    Public ReadOnly Property AutoWeekly() As String
        Get
            Return m_AutoWeekly
        End Get
    End Property

    Public ReadOnly Property AutoDate(ByVal idx As Integer) As String
        Get
            ' idx runs from 0 to 29 and is the array index itself, not a schedule number counted
            ' from 1.
            Return m_AutoDate(idx)
        End Get
    End Property

    Public ReadOnly Property AutoDateOnOff(ByVal idx As Integer) As Integer
        Get
            Return m_AutoDateOnOff(idx)
        End Get
    End Property

    Public ReadOnly Property TatchOffset() As StructureCommandResponse29
        Get
            Return m_TatchOffset
        End Get
    End Property

    Public ReadOnly Property TatchCorrect() As StructureCommandResponse47
        Get
            Return m_TatchCorrect
        End Get
    End Property

    Public ReadOnly Property AlarmCheckThreshold() As StructureCommandResponse29
        Get
            Return m_AlarmCheckThreshold
        End Get
    End Property

    Public ReadOnly Property DHCP() As Integer
        Get
            Return m_DHCP
        End Get
    End Property

    Public ReadOnly Property FastBump() As Integer
        Get
            Return m_FastBump
        End Get
    End Property
#End Region

End Class
