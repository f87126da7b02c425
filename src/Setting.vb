' Keeps one station's configuration in fields that are filled from three sources and written back
' to two. ReadSetting reads rights and dialog flags from the M_RIGHTUSE table first. It then reads
' the INI file named at construction, the cylinder list, the optional adsorbed-gas file and the
' two notice values from Current.bravania, all found in the INI file's folder; when the INI file
' is missing it is first created with defaults and then read back through the same path.
' WriteSetting commits the rights in one database transaction and only then rewrites the INI file,
' while UpdateBRAVANIACurrentFile mirrors the first cradle's values into Current.bravania. The
' properties expose the values to a PropertyGrid with localized categories and descriptions, clamp
' some inputs and raise ValueChanged on most edits, and several members read or write the global
' g_Setting rather than the instance they are called on.
Imports System.IO
Imports DockingPC2.General

''' <summary>
''' Holds the station's settings: timeouts, display, automation and log options from the INI file,
''' and user rights from the M_RIGHTUSE table. It also creates the default cylinder list and
''' Current.bravania files and supplies gas correction factors.
''' </summary>
Public Class Setting

#Region " Definition "

    ''' <summary>
    ''' Raised after a field is stored by most setters, whether or not the value actually changed.
    ''' ReadSetting and MakeIniFile assign the fields directly and so raise nothing, and the
    ''' pass-through setters (Password, the notice values, the frmLog, frmNetwork and LogList
    ''' members, IniFileName, IsModify) do not raise it either.
    ''' </summary>
    Public Event ValueChanged()

    ''' <summary>
    ''' Description attribute whose constructor argument is a message key, not display text; the key
    ''' is resolved through g_ClsAppMessage each time Description is read, so the grid shows text
    ''' from the current message set.
    ''' </summary>
    Private Class LocalDescriptionAttribute
        Inherits System.ComponentModel.DescriptionAttribute
        Sub New(ByVal value As String)
            MyBase.New(value)
        End Sub

        Public Overrides ReadOnly Property Description() As String
            Get
                ' DescriptionValue still holds the raw key passed to the constructor, such as
                ' Message506 for TimeOutA; the looked-up text is returned without caching.
                Dim strResourceText As String = g_ClsAppMessage.GetMessage(Me.DescriptionValue)
                Return strResourceText
            End Get
        End Property

        ''' <summary>
        ''' The base check compares this attribute against the empty default description; forcing
        ''' False keeps it from ever being treated as that default, whatever the key resolves to.
        ''' </summary>
        Public Overrides Function IsDefaultAttribute() As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Category attribute that takes a message key such as String501; the base CategoryAttribute
    ''' calls GetLocalizedString with that key to get the heading shown in the grid, so properties
    ''' sharing one key are grouped under one translated heading.
    ''' </summary>
    Private Class LocalCategoryAttribute
        Inherits System.ComponentModel.CategoryAttribute
        Sub New(ByVal value As String)
            MyBase.New(value)
        End Sub

        Protected Overrides Function GetLocalizedString(ByVal value As String) As String
            Dim strResourceText As String = g_ClsAppMessage.GetMessage(value)
            Return strResourceText
        End Function
    End Class

    ''' <summary>
    ''' Turns the Printer property into a drop-down of the printers installed on this machine. The
    ''' grid offers only these names, but the property itself still accepts any string set from code
    ''' or read from the INI file.
    ''' </summary>
    Private Class PrinterConverter
        Inherits System.ComponentModel.StringConverter

        Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim aryItems() As String
            Dim i As Integer
            ' InstalledPrinters is read each time the list is requested, so printers added while
            ' the program runs appear in the next drop-down. With no printers installed, ReDim to
            ' index -1 gives an empty array and the loop body never runs.
            ReDim aryItems(Printing.PrinterSettings.InstalledPrinters.Count - 1)
            For i = 0 To aryItems.GetUpperBound(0)
                aryItems(i) = Printing.PrinterSettings.InstalledPrinters(i)
            Next

            Return New StandardValuesCollection(aryItems)

        End Function

        ''' <summary>
        ''' True keeps grid input to the listed printer names, with no free text entry.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Full path of the main INI file. Its folder, everything up to and including the last
    ''' backslash, is also where CylinderList.ini, Current.bravania and AdsorbedGas.tsv are looked
    ''' up.
    ''' </summary>
    Protected m_IniFileName As String
    Protected m_IsModify As Boolean
    ''' <summary>
    ''' These file names carry no folder; every use prefixes the INI file's folder. Being Friend,
    ''' they let other code in the assembly build the same paths.
    ''' </summary>
    Friend Const CYLINDER_LIST_FILENAME = "CylinderList.ini"
    Friend Const BRAVANIA_CURRENT_FILENAME = "Current.bravania"
    Private Const ADSORBED_GAS_FILENAME = "AdsorbedGas.tsv"
    ''' <summary>
    ''' Thirty correction slots, indices 0..29. ReadSetting, UpdateBRAVANIACurrentFile and
    ''' AdsorbedGasCount all assume this size.
    ''' </summary>
    Friend m_AdsorbedGas(29) As CorrectType

#End Region

#Region " Communication Setting "
    ''' <summary>
    ''' TimeOutA is a Single and TimeOutB a 16-bit count; ReadSetting treats -1 in either as a
    ''' missing key and fails, and their setters keep A above zero and B at least 1.
    ''' </summary>
    Protected m_TimeOutA As Single
    Protected m_TimeOutB As Int16
    Private Const DEFAULT_TIMEOUT_A As Single = 20
    Private Const DEFAULT_TIMEOUT_B As Int16 = 3

#End Region

#Region " DatabaseLocation "
    ''' <summary>
    ''' Must end in .mdb when set through DataLocation; ReadSetting only requires it to be non-empty
    ''' and stores it unchecked.
    ''' </summary>
    Protected m_DataLocation As String
#End Region

#Region " Last "
    ''' <summary>
    ''' Certificate text kept under the Last section of the INI file; an empty or missing value
    ''' falls back to DEFAULT_LAST_CERTIFICATE when read.
    ''' </summary>
    Protected m_Certificate As String
#End Region

#Region " IntervalSetting "
    ''' <summary>
    ''' Clamped to 1..30 by its setter, but ReadSetting stores whatever the INI file holds, so a
    ''' hand-edited 45 stays 45 until the property is set again.
    ''' </summary>
    Protected m_BumpTestInterval As Int16
    Private Const DEFAULT_BUMP_TEST_INTERVAL As Int16 = 30
#End Region

#Region " ParameterSetting "
    ''' <summary>
    ''' Automation flags and the wait before an automatic process. MakeIniFile writes every flag as
    ''' False, but ReadSetting reads a missing AutoCalAllGas or AutoBumpAllGas key as True.
    ''' </summary>
    Protected m_AutoCalibrationEveryTime As Boolean
    Protected m_AutoCalibration As Boolean
    Protected m_AutoBumpTest As Boolean
    Protected m_AutoCalAllGas As Boolean
    Protected m_AutoBumpAllGas As Boolean
    Protected m_WaitingTimeForAutoProcess As Int16
    Protected m_ClearLogAfterStored As Boolean
    Private Const DEFAULT_CLEAR_LOG_AFTER_STORED As Boolean = False
    Private Const DEFAULT_AUTO_CALIBRATION_EVERY_TIME As Boolean = False
    Private Const DEFAULT_AUTO_CALIBRATION As Boolean = False
    Private Const DEFAULT_AUTO_BUMP_TEST As Boolean = False
    Private Const DEFAULT_AUTO_CAL_ALL_GAS As Boolean = False
    Private Const DEFAULT_AUTO_BUMP_ALL_GAS As Boolean = False
    Private Const DEFAULT_WAITING_TIME_FOR_AUTO_PROCESS As Int16 = 60
#End Region

#Region " Display Setting "

    ''' <summary>
    ''' Built from the FontName and FontSize keys; MakeIniFile seeds it from the system menu font's
    ''' name at DEFAULT_FONT_SIZE, and WriteIniFile dereferences its Name and Size, so it must be
    ''' set before any write.
    ''' </summary>
    Protected m_Font As Drawing.Font

    ''' <summary>
    ''' These two notice counts come from the etc section of Current.bravania, not from the main INI
    ''' file, and WriteIniFile does not write them.
    ''' </summary>
    Protected m_CylinderWillExpireNotice As Int16
    Protected m_ReCalibrationNotice As Int16
    Protected m_CylinderExpiration As DateTime
    ''' <summary>
    ''' Trend colours persist as signed ARGB integers; ReadSetting reserves 0 to mean missing, so a
    ''' colour whose ARGB value is 0 cannot round-trip through the INI file.
    ''' </summary>
    Protected m_TrendColor1 As Drawing.Color
    Protected m_TrendColor2 As Drawing.Color
    Protected m_TrendColor3 As Drawing.Color
    Protected m_TrendColor4 As Drawing.Color
    Protected m_TrendColor5 As Drawing.Color
    Protected m_TrendColor6 As Drawing.Color
    Protected m_Printer As String

    ''' <summary>
    ''' Named colours resolved with Color.FromName for first-run defaults and reused as the grid
    ''' DefaultValue strings of the TrendColor properties.
    ''' </summary>
    Private Const DEFAULT_TRENDCOLOR1_STRING As String = "Lime"
    Private Const DEFAULT_TRENDCOLOR2_STRING As String = "Blue"
    Private Const DEFAULT_TRENDCOLOR3_STRING As String = "Orange"
    Private Const DEFAULT_TRENDCOLOR4_STRING As String = "Red"
    Private Const DEFAULT_TRENDCOLOR5_STRING As String = "Violet"
    Private Const DEFAULT_TRENDCOLOR6_STRING As String = "Yellow"

    Private Const DEFAULT_LAST_CERTIFICATE As String = "pt-BR"

#End Region

#Region " ParameterSetting "

    ''' <summary>
    ''' MaxRetry must be present in the INI file, and CSALimit and VisibleManagementCode must read
    ''' True or False in any letter case, or ReadSetting fails with -2.
    ''' </summary>
    Protected m_MaxRetry As Int16
    Protected m_CSA_Limit As Boolean
    Protected m_VisibleManagementCode As Boolean

    ''' <summary>
    ''' Font size in points, the unit Font's two-argument constructor uses.
    ''' </summary>
    Private Const DEFAULT_FONT_SIZE As Single = 11.25
    Private Const DEFAULT_MAX_RETRY As Int16 = 5
    Private Const DEFAULT_CSA_LIMIT As Boolean = False
    Private Const DEFAULT_VIEW_EVENT_IN_ALARAM_TREND As Boolean = False
    Private Const DEFAULT_VISIBLE_MANAGEMENT_CODE As Boolean = False
#End Region

#Region " Right "
    ''' <summary>
    ''' Rights and display flags mirrored from M_RIGHTUSE. These fields have no initializer, so a
    ''' right whose row is missing from the table keeps its previous value after ReadSetting, False
    ''' on a new instance.
    ''' </summary>
    Protected m_Password As String
    Protected m_CanDeviceParameterSetting As Boolean
    Protected m_CanDeviceSensorSetting As Boolean
    Protected m_CanCalibration As Boolean
    Protected m_CanBumpTest As Boolean
    Protected m_VisiblePowerEvent As Boolean
    Protected m_CanDeviceSensorChoice As Boolean
    Protected m_VisibleSettingChangeEvent As Boolean
    ''' <summary>
    ''' Used only by the DefaultValue attributes on the rights properties; ReadSetting never falls
    ''' back to them when a row is missing.
    ''' </summary>
    Private Const DEFAULT_CAN_DEVICE_PARAMETER_SETTING As Boolean = True
    Private Const DEFAULT_CAN_DEVICE_SENSOR_SETTING As Boolean = True
    Private Const DEFAULT_CAN_CALIBRATION As Boolean = True
    Private Const DEFAULT_CAN_BUMP_TEST As Boolean = True
    Private Const DEFAULT_VISIBLE_POWER_EVENT As Boolean = False
    Private Const DEFAULT_VISIBLE_SETTING_CHANGE_EVENT As Boolean = False
    Private Const DEFAULT_CAN_DEVICE_SENSOR_CHOICE As Boolean = False
#End Region

#Region " frmLog "
    ''' <summary>
    ''' Dialog check-box states loaded from M_RIGHTUSE by ReadSetting; WriteSetting does not write
    ''' these four back.
    ''' </summary>
    Protected m_frmLog_chkSerialNo As Boolean
    Protected m_frmLog_chkStationID As Boolean
    Protected m_frmLog_chkUserID As Boolean
    Protected m_frmLog_rdbType As Boolean
    Private Const DEFAULT_FRMLOG_CHKSERIALNO As Boolean = True
    Private Const DEFAULT_FRMLOG_CHKSTATIONID As Boolean = False
    Private Const DEFAULT_FRMLOG_CHKUSERID As Boolean = False
    Private Const DEFAULT_FRMLOG_RDBTYPE As Boolean = False
#End Region

#Region " frmNetwork "
    ''' <summary>
    ''' Start as True, True and empty, and keep those values when M_RIGHTUSE has no matching row;
    ''' AddGroup alone comes from the Network section of the INI file.
    ''' </summary>
    Protected m_frmNetwork_chkTest As Boolean = True
    Protected m_frmNetwork_chkLog As Boolean = True
    Protected m_frmNetwork_AddGrourp As String = ""
    Private Const DEFAULT_FRMNETWORK_CHKTEST As Boolean = True
    Private Const DEFAULT_FRMNETWORK_CHKLOG As Boolean = True
#End Region

#Region " LogList "
    ''' <summary>
    ''' LogListMode and LogListRows are required INI keys; both pass through CShort when read, so
    ''' values above 32767 throw there even though the fields are Integer.
    ''' </summary>
    Protected m_LogListMode As Integer
    Protected m_LogListRows As Integer
    Protected m_LogListSaveFile As Boolean
    Private Const DEFAULT_LOGLISTMODE As Integer = 1
    Private Const DEFAULT_LOGLISTROWS_SETTING As Integer = 1000
    Private Const DEFAULT_LOGLISTSAVEFILE As Boolean = True
#End Region

    '---------------------------------------------------
    ' Purpose: Initialize an instance of Setting class.
    '
    ' Accepts: inifileName: file name of Ini file file
    '
    ' Returns: None
    '---------------------------------------------------
    Public Sub New(ByVal iniFileName As String)

        ' Only the path is kept; every field stays at its initializer or type default until
        ' ReadSetting runs, so that must come before WriteSetting or WriteIniFile, which read
        ' m_Font.Name.
        m_IniFileName = iniFileName
    End Sub

    '---------------------------------------------------
    ' Purpose: Read Ini file containing device parameter
    '
    ' Accepts: None
    '
    ' Returns: 
    '   0 Success
    '   -2 Param in Ini File is out of range or is illegal.
    '---------------------------------------------------
    Public Function ReadSetting() As Int32

        ' Database work comes first and has no Catch, so a failure to open or query M_RIGHTUSE
        ' escapes as an exception instead of returning -2. Each INI check returns at the first
        ' missing or invalid value, leaving fields read before it already updated. Non-numeric
        ' text in a numeric key makes CSng or CShort throw, and that also escapes, since those
        ' reads sit outside the Try blocks.
        Dim CylinderListFilename As String
        Dim strPath As String
        Dim iniFile As IniFile

        Dim objOleDb As OleDbCon = Nothing
        Dim fileAdsorbed As String = Nothing
        Dim idxCylinderList As Int32 = 1
        Dim idxAdsorbedGas As Int32 = 1
        Dim strCylinder As String
        Dim strSQL As String
        Dim strValue As String

        Try
            ' Connection to the system database at g_SysDataLocation; the Finally below
            ' disconnects it whether or not the query succeeds.
            objOleDb = New OleDbCon(g_SysDataLocation, "<SECRET_KEY>", 1000, 10)
            strSQL = "SELECT MR.OBJECT, MR.ADMIN"
            strSQL &= " FROM M_RIGHTUSE AS MR"

            Dim dataReader As System.Data.Common.DbDataReader = objOleDb.SelectSql(strSQL)
            ' Each row is matched by its OBJECT name; unknown names are skipped, and if a name
            ' appeared twice the later row would win.
            While (dataReader.Read())
                Select Case CStr(dataReader.GetValue(0))
                    Case "Password"
                        ' The password is kept as the stored text, with DBNull turned into a
                        ' string by DBNull2NullStr.
                        m_Password = g_ClsStringHandler.DBNull2NullStr(dataReader.GetValue(1))
                    Case "CanDeviceParameterSetting"
                        ' ADMIN holds what WriteSetting stores from CInt of a Boolean, -1 for True
                        ' and 0 for False, so only -1 reads as True here and any other value reads
                        ' as False.
                        m_CanDeviceParameterSetting = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "CanDeviceSensorChoice"
                        m_CanDeviceSensorChoice = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "CanDeviceSensorSetting"
                        m_CanDeviceSensorSetting = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "CanCalibration"
                        m_CanCalibration = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "CanBumpTest"
                        m_CanBumpTest = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "VisiblePowerEvent"
                        m_VisiblePowerEvent = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "VisibleSettingChangeEvent"
                        m_VisibleSettingChangeEvent = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "frmLog_chkSerialNo"
                        m_frmLog_chkSerialNo = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "frmLog_chkStationID"
                        m_frmLog_chkStationID = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "frmLog_chkUserID"
                        m_frmLog_chkUserID = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "frmLog_rdbType"
                        m_frmLog_rdbType = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "frmNetwork_chkTest"
                        m_frmNetwork_chkTest = IIf(dataReader.GetValue(1) = "-1", True, False)
                    Case "frmNetwork_chkLog"
                        m_frmNetwork_chkLog = IIf(dataReader.GetValue(1) = "-1", True, False)
                End Select
            End While
            ' Closed only on the normal path; the Finally releases the connection either way.
            dataReader.Close()

        Finally
            If Not objOleDb Is Nothing Then
                objOleDb.Disconnect()
                objOleDb = Nothing
            End If
        End Try

        CylinderListFilename = Mid(m_IniFileName, 1, InStrRev(m_IniFileName, "\")) & CYLINDER_LIST_FILENAME
        strPath = Mid(m_IniFileName, 1, InStrRev(m_IniFileName, "\")) & BRAVANIA_CURRENT_FILENAME

        'If ini file does not exist then create Ini file
        If File.Exists(m_IniFileName) = False Then
            ' On first run the defaults are set and written, then read back as on any later start.
            MakeIniFile()
            If File.Exists(CylinderListFilename) = False Then MakeCylinderListFile()
            If File.Exists(strPath) = False Then MakeBRAVANIACurrentFile(strPath)

            ' The recursive call rereads the database and takes the Else branch because
            ' MakeIniFile has just written every required key; its result, 0 or -2, is returned
            ' unchanged.
            Return ReadSetting()
        Else
            iniFile = New IniFile

            '-----------------------------------
            'Actually reading value
            '-----------------------------------
            m_TimeOutA = CSng(iniFile.ReadValueFromIniFile("Communication", "TimeOutA", "-1", m_IniFileName))
            ' A missing key comes back as the sentinel default given here, -1, which counts as
            ' invalid; a stored value of exactly -1 is treated the same way.
            If m_TimeOutA = -1 Then
                Return -2
            End If

            m_TimeOutB = CShort(iniFile.ReadValueFromIniFile("Communication", "TimeOutB", "-1", m_IniFileName))
            If m_TimeOutB = -1 Then
                Return -2
            End If

            ' An empty location fails the read, but the .mdb check the DataLocation setter applies
            ' is not made here.
            m_DataLocation = iniFile.ReadValueFromIniFile("DatabaseLocation", "DataLocation", "", m_IniFileName)
            If m_DataLocation = "" Then
                Return -2
            End If

            m_Certificate = iniFile.ReadValueFromIniFile("Last", "Certificate", "", m_IniFileName)
            ' Unlike the other keys in these sections, a missing Certificate is tolerated and
            ' replaced by the default.
            If m_Certificate = "" Then m_Certificate = DEFAULT_LAST_CERTIFICATE

            '-----------------------------------------------------------------------------------------------------------------
            'DISPLAY SETTING
            '-----------------------------------------------------------------------------------------------------------------
            Dim intRGB As Int32
            Dim strName As String
            Dim intSize As Single

            ' Both font keys are required; the read fails on an empty name or a size of -1.
            strName = iniFile.ReadValueFromIniFile("DisplaySetting", "FontName", "", m_IniFileName)
            If strName = "" Then
                Return -2
            End If
            intSize = CSng(iniFile.ReadValueFromIniFile("DisplaySetting", "FontSize", "-1", m_IniFileName))
            If intSize = -1 Then
                Return -2
            Else
                m_Font = New Drawing.Font(strName, intSize)
            End If

            ' The INI value is a string converted implicitly to Int32; 0, the default for a
            ' missing key, fails the read. Color.FromArgb then restores the exact colour
            ' WriteIniFile saved, e.g. Lime is stored as -16711936, which is FF00FF00 in hex.
            intRGB = iniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor1", "0", m_IniFileName)
            If intRGB = 0 Then
                Return -2
            Else
                m_TrendColor1 = Drawing.Color.FromArgb(intRGB)
            End If

            intRGB = iniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor2", "0", m_IniFileName)
            If intRGB = 0 Then
                Return -2
            Else
                m_TrendColor2 = Drawing.Color.FromArgb(intRGB)
            End If

            intRGB = iniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor3", "0", m_IniFileName)
            If intRGB = 0 Then
                Return -2
            Else
                m_TrendColor3 = Drawing.Color.FromArgb(intRGB)
            End If

            intRGB = iniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor4", "0", m_IniFileName)
            If intRGB = 0 Then
                Return -2
            Else
                m_TrendColor4 = Drawing.Color.FromArgb(intRGB)
            End If

            intRGB = iniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor5", "0", m_IniFileName)
            If intRGB = 0 Then
                Return -2
            Else
                m_TrendColor5 = Drawing.Color.FromArgb(intRGB)
            End If

            intRGB = iniFile.ReadValueFromIniFile("DisplaySetting", "TrendColor6", "0", m_IniFileName)
            If intRGB = 0 Then
                Return -2
            Else
                m_TrendColor6 = Drawing.Color.FromArgb(intRGB)
            End If

            ' Printer is optional; an empty string is kept as is.
            m_Printer = iniFile.ReadValueFromIniFile("DisplaySetting", "Printer", "", m_IniFileName)

            '-----------------------------------------------------------------------------------------------------------------
            'INTERVAL SETTING
            '-----------------------------------------------------------------------------------------------------------------

            '★Modify 2011.11.10
            m_BumpTestInterval = CShort(iniFile.ReadValueFromIniFile("IntervalSetting", "BumpTestInterval", "-1", m_IniFileName))
            ' A missing interval falls back to the default instead of failing the read.
            If m_BumpTestInterval = -1 Then
                m_BumpTestInterval = DEFAULT_BUMP_TEST_INTERVAL
            End If

            '-----------------------------------------------------------------------------------------------------------------
            'PARAMETER SETTING
            '-----------------------------------------------------------------------------------------------------------------
            Dim value As String
            ' Boolean keys are compared after ToUpper, so True, TRUE and true all match the text
            ' Boolean.ToString wrote; for this flag and the next two, any other text, including a
            ' missing key, means False.
            value = iniFile.ReadValueFromIniFile("ParameterSetting", "AutoCalibration", "", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_AutoCalibration = True
            ElseIf value.ToUpper = "FALSE" Then
                m_AutoCalibration = False
            Else
                m_AutoCalibration = False
            End If

            value = iniFile.ReadValueFromIniFile("ParameterSetting", "AutoCalibrationEveryTime", "", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_AutoCalibrationEveryTime = True
            ElseIf value.ToUpper = "FALSE" Then
                m_AutoCalibrationEveryTime = False
            Else
                m_AutoCalibrationEveryTime = False
            End If

            value = iniFile.ReadValueFromIniFile("ParameterSetting", "AutoBumpTest", "", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_AutoBumpTest = True
            ElseIf value.ToUpper = "FALSE" Then
                m_AutoBumpTest = False
            Else
                m_AutoBumpTest = False
            End If

            ' The default passed here is TRUE, so a missing AutoCalAllGas reads as True even
            ' though MakeIniFile writes DEFAULT_AUTO_CAL_ALL_GAS, which is False; AutoBumpAllGas
            ' below behaves the same way.
            value = iniFile.ReadValueFromIniFile("ParameterSetting", "AutoCalAllGas", "TRUE", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_AutoCalAllGas = True
            ElseIf value.ToUpper = "FALSE" Then
                m_AutoCalAllGas = False
            Else
                m_AutoCalAllGas = False
            End If

            value = iniFile.ReadValueFromIniFile("ParameterSetting", "AutoBumpAllGas", "TRUE", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_AutoBumpAllGas = True
            ElseIf value.ToUpper = "FALSE" Then
                m_AutoBumpAllGas = False
            Else
                m_AutoBumpAllGas = False
            End If

            ' A missing wait time falls back to the default; other values are stored without the
            ' Abs that the property setter applies.
            m_WaitingTimeForAutoProcess = CShort(iniFile.ReadValueFromIniFile("ParameterSetting", "WaitingTimeForAutoProcess", "-1", m_IniFileName))
            If m_WaitingTimeForAutoProcess = -1 Then
                m_WaitingTimeForAutoProcess = DEFAULT_WAITING_TIME_FOR_AUTO_PROCESS
            End If

            ' Only TRUE is checked, so anything else, a missing key included, reads as False.
            value = iniFile.ReadValueFromIniFile("ParameterSetting", "ClearLogAfterStored", "", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_ClearLogAfterStored = True
            Else
                m_ClearLogAfterStored = False
            End If

            ' MaxRetry is required; 0 or negative values are stored as read, whereas the setter
            ' would raise them to 1.
            m_MaxRetry = CShort(iniFile.ReadValueFromIniFile("ParameterSetting", "MaxRetry", "-1", m_IniFileName))
            If m_MaxRetry = -1 Then
                Return -2
            End If

            ' Strict flag: text other than True or False in any letter case fails the whole read.
            value = iniFile.ReadValueFromIniFile("ParameterSetting", "CSALimit", "", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_CSA_Limit = True
            ElseIf value.ToUpper = "FALSE" Then
                m_CSA_Limit = False
            Else
                Return -2
            End If

            value = iniFile.ReadValueFromIniFile("ParameterSetting", "VisibleManagementCode", "", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_VisibleManagementCode = True
            ElseIf value.ToUpper = "FALSE" Then
                m_VisibleManagementCode = False
            Else
                Return -2
            End If

            '-----------------------------------------------------------------------------------------------------------------
            'LOGLIST SETTING
            '-----------------------------------------------------------------------------------------------------------------
            m_LogListMode = CShort(iniFile.ReadValueFromIniFile("LogList", "LogListMode", "-1", m_IniFileName))
            ' LogListMode is required; the -1 returned for a missing key fails the read.
            If m_LogListMode = -1 Then
                Return -2
            End If

            ' LogListRows is required as well; MakeIniFile writes 1000.
            m_LogListRows = CShort(iniFile.ReadValueFromIniFile("LogList", "LogListRows", "-1", m_IniFileName))
            If m_LogListRows = -1 Then
                Return -2
            End If

            ' LogListSaveFile must read True or False, like CSALimit.
            value = iniFile.ReadValueFromIniFile("LogList", "LogListSaveFile", "", m_IniFileName)
            If value.ToUpper = "TRUE" Then
                m_LogListSaveFile = True
            ElseIf value.ToUpper = "FALSE" Then
                m_LogListSaveFile = False
            Else
                Return -2
            End If

            '-----------------------------------------------------------------------------------------------------------------
            'NetWork SETTING
            '-----------------------------------------------------------------------------------------------------------------
            m_frmNetwork_AddGrourp = iniFile.ReadValueFromIniFile("Network", "AddGroup", "", m_IniFileName)

            '-----------------------------------------------------------------------------------------------------------------
            'CYLINDER LIST
            '-----------------------------------------------------------------------------------------------------------------

            Try
                ' Created on demand on later starts too, so deleting CylinderList.ini brings back
                ' the built-in list at the next read.
                If Not File.Exists(CylinderListFilename) Then
                    MakeCylinderListFile()
                End If

                '----------------------------------------------------------------------------------DELETE CYLINDERLIST---------------------------------------------------------------
                Try
                    ' Rows with a negative CYLINDERNO are cleared before the list is reloaded with
                    ' negated indices below, so the reload starts with no negative-numbered rows.
                    ' Errors here are swallowed by the empty Catch and loading continues.
                    objOleDb = New OleDbCon(g_SysDataLocation, "<SECRET_KEY>", 1000, 10)
                    strSQL = "DELETE FROM M_CYLINDER"
                    strSQL &= " WHERE CYLINDERNO < 0 "
                    objOleDb.ExecuteSql(strSQL)

                Catch ex As Exception

                Finally
                    If Not objOleDb Is Nothing Then
                        objOleDb.Disconnect()
                        objOleDb = Nothing
                    End If
                End Try
                '-----------------------------------------------------------------------------------------------------------------------ADD CYLINDERLIST------------------------------------------------------------
                'Actually reading contents of Cylinder List Ini file
                Do
                    ' Keys are read as 1, 2, 3 and so on, and the loop stops at the first empty or
                    ' missing key, so a file with keys 1, 2 and 4 loads only the first two.
                    strCylinder = iniFile.ReadValueFromIniFile("Cylinder List", idxCylinderList, "", CylinderListFilename)
                    If strCylinder = "" Then
                        Exit Do
                    End If

                    ' The cylinder number passed is the negated key, e.g. key 3 becomes -3, so
                    ' file entries stay in the negative range that the DELETE above clears.
                    UpdateCylinder(-idxCylinderList, strCylinder, Nothing, False, False)
                    idxCylinderList += 1

                Loop

            Catch ex As Exception
                ' Any failure while creating or reading the list is logged and fails the read with
                ' -2, even if some negative rows have already been reloaded.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Return -2
            End Try

            '-----------------------------------------
            'Reading Adsorbed gas
            '-----------------------------------------
            Try
                ' AdsorbedGas.tsv is optional; when it is absent, m_AdsorbedGas keeps whatever it
                ' held before.
                fileAdsorbed = Mid(m_IniFileName, 1, InStrRev(m_IniFileName, "\")) & ADSORBED_GAS_FILENAME
                If File.Exists(fileAdsorbed) Then
                    Do
                        ' Keys 1 to 30 under AdsorbedGas map to slots 0 to 29; reading stops at
                        ' the first empty key, and slots beyond it are left unchanged rather than
                        ' cleared.
                        strValue = iniFile.ReadValueFromIniFile("AdsorbedGas", idxAdsorbedGas, "", fileAdsorbed)
                        If strValue = "" Then
                            Exit Do
                        End If
                        ' Each value must hold at least five tab-separated fields: name, unit, low
                        ' factor, boundary, high factor. Fewer fields throw
                        ' IndexOutOfRangeException, which the Catch below turns into -2; extra
                        ' fields are ignored.
                        Dim values() As String = Split(strValue, vbTab)
                        m_AdsorbedGas(idxAdsorbedGas - 1).GasName = values(0)
                        m_AdsorbedGas(idxAdsorbedGas - 1).GasUnit = values(1)
                        m_AdsorbedGas(idxAdsorbedGas - 1).LowFc = values(2)
                        m_AdsorbedGas(idxAdsorbedGas - 1).Boundary = values(3)
                        m_AdsorbedGas(idxAdsorbedGas - 1).HighFc = values(4)
                        idxAdsorbedGas += 1
                        ' Stops once slot 29 is filled, so the 30-element array is never overrun
                        ' even if the file has more keys.
                        If idxAdsorbedGas > 30 Then
                            Exit Do
                        End If
                    Loop
                End If


            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Return -2
            End Try


            '----------------------------------Reading Expire and Calibration interval ALARM-------------------------------
            Try

                ' Current.bravania is created with defaults if missing, which supplies 10 for both
                ' notice keys read below.
                If Not File.Exists(strPath) Then
                    MakeBRAVANIACurrentFile(strPath)
                End If

                ' These values go to the global g_Setting, not to this instance;
                ' ReCalibrationNotice passes through Math.Abs in its setter, while
                ' CylinderWillExpireNotice is stored as given. Missing keys default to 10.
                g_Setting.ReCalibrationNotice = CShort(iniFile.ReadValueFromIniFile("etc", "CalExpiration", "10", strPath))
                g_Setting.CylinderWillExpireNotice = CShort(iniFile.ReadValueFromIniFile("etc", "CylinderExpiration", "10", strPath))
                ' The only path in this method that returns success.
                Return 0

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Return -2
            End Try

        End If

    End Function

    '---------------------------------------------------
    ' Purpose: Make default Ini file file
    '
    ' Accepts: None
    '
    ' Returns: None
    '---------------------------------------------------
    Private Sub MakeIniFile()

        '----------------------------------------
        'Default Values: COMMUNICATION
        '----------------------------------------
        m_TimeOutA = DEFAULT_TIMEOUT_A 'Sec
        ' Sets every field that WriteIniFile writes except ClearLogAfterStored and the Network
        ' AddGroup text, which keep their current values, then writes the file. The defaults let
        ' the follow-up ReadSetting pass its required checks: a font name, nonzero colours,
        ' MaxRetry 5 rather than -1, and True or False text for the strict flags; DataLocation
        ' comes from g_DefLogDataLocation and must be non-empty for that read. Rights are not
        ' touched here, since they come only from the database.
        m_TimeOutB = DEFAULT_TIMEOUT_B
        '----------------------------------------
        'Default Value: DATABASE LOCATION
        '----------------------------------------
        m_DataLocation = g_DefLogDataLocation
        '----------------------------------------
        'Default Value: LAST CERTIFICATE
        '----------------------------------------
        m_Certificate = DEFAULT_LAST_CERTIFICATE
        '----------------------------------------
        'Default Value: DISPLAY SETTING
        '----------------------------------------
        m_Font = New Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont.Name, DEFAULT_FONT_SIZE)
        ' FromName gives these named colours full alpha, so their ARGB values are never 0 and pass
        ' ReadSetting's check.
        m_TrendColor1 = Drawing.Color.FromName(DEFAULT_TRENDCOLOR1_STRING)
        m_TrendColor2 = Drawing.Color.FromName(DEFAULT_TRENDCOLOR2_STRING)
        m_TrendColor3 = Drawing.Color.FromName(DEFAULT_TRENDCOLOR3_STRING)
        m_TrendColor4 = Drawing.Color.FromName(DEFAULT_TRENDCOLOR4_STRING)
        m_TrendColor5 = Drawing.Color.FromName(DEFAULT_TRENDCOLOR5_STRING)
        m_TrendColor6 = Drawing.Color.FromName(DEFAULT_TRENDCOLOR6_STRING)
        ' An empty printer is a valid stored value; ReadSetting does not require one.
        m_Printer = ""

        '----------------------------------------
        'Default Values:PARAMETER SETTING
        '----------------------------------------
        m_MaxRetry = DEFAULT_MAX_RETRY
        m_CSA_Limit = DEFAULT_CSA_LIMIT
        m_VisibleManagementCode = DEFAULT_VISIBLE_MANAGEMENT_CODE
        m_AutoCalibrationEveryTime = DEFAULT_AUTO_CALIBRATION_EVERY_TIME
        m_AutoCalibration = DEFAULT_AUTO_CALIBRATION
        m_AutoBumpTest = DEFAULT_AUTO_BUMP_TEST
        m_AutoCalAllGas = DEFAULT_AUTO_CAL_ALL_GAS
        m_AutoBumpAllGas = DEFAULT_AUTO_BUMP_ALL_GAS
        m_WaitingTimeForAutoProcess = DEFAULT_WAITING_TIME_FOR_AUTO_PROCESS

        '----------------------------------------
        'Default Values: INTERVAL SETTING
        '----------------------------------------
        m_BumpTestInterval = DEFAULT_BUMP_TEST_INTERVAL

        '----------------------------------------
        'Default Values: LOG LIST
        '----------------------------------------
        m_LogListMode = DEFAULT_LOGLISTMODE
        ' These three log-list defaults supply the LogList keys that ReadSetting requires.
        m_LogListRows = DEFAULT_LOGLISTROWS_SETTING
        m_LogListSaveFile = DEFAULT_LOGLISTSAVEFILE

        ' Writing happens once, after every field above is set, because WriteIniFile reads all of
        ' them, m_Font included.
        WriteIniFile()
    End Sub

    ''' <summary>
    ''' Writes the device settings file with defaults. Its section and key names must match what
    ''' UpdateBRAVANIACurrentFile writes and what ReadSetting reads from the "etc" section.
    ''' </summary>
    Private Sub MakeBRAVANIACurrentFile(ByVal filename As String)
        ' The sections and keys mirror those UpdateBRAVANIACurrentFile writes, except that the
        ' DateTime section, ManualDownload and the AdsorbedGas entries are written only there, and
        ' SD Card only here.
        Dim iniFile As New IniFile
        Dim strValue As String

        'Bump
        iniFile.WriteValueToIniFile("Bump", "BumpAirFlush", 15, filename)
        iniFile.WriteValueToIniFile("Bump", "BumpGas", 20, filename)
        iniFile.WriteValueToIniFile("Bump", "BumpAirPurge", 5, filename)
        iniFile.WriteValueToIniFile("Bump", "Tolerance", 50, filename)
        iniFile.WriteValueToIniFile("Bump", "Bump2cal", False, filename)
        iniFile.WriteValueToIniFile("Bump", "Bump2AlarmCheck", True, filename)
        iniFile.WriteValueToIniFile("Bump", "BumpPrint", False, filename)

        ' AutoBump 0 and FastBump 1 are plain numbers here; UpdateBRAVANIACurrentFile later
        ' replaces them with the cradle's values.
        iniFile.WriteValueToIniFile("Bump", "AutoBump", 0, filename)

        iniFile.WriteValueToIniFile("Bump", "FastBump", 1, filename)

        'Calibration
        iniFile.WriteValueToIniFile("Calibration", "CalAirFlush", 30, filename)
        iniFile.WriteValueToIniFile("Calibration", "CalGas", 90, filename)
        iniFile.WriteValueToIniFile("Calibration", "CalAirPurge", 30, filename)
        iniFile.WriteValueToIniFile("Calibration", "Cal2AlarmCheck", True, filename)
        iniFile.WriteValueToIniFile("Calibration", "Calprint", False, filename)

        'Network
        iniFile.WriteValueToIniFile("Network", "DHCP", True, filename)
        ' Network defaults are dotted address strings with zero-padded octets.
        iniFile.WriteValueToIniFile("Network", "IP", "000.000.000.000", filename)
        iniFile.WriteValueToIniFile("Network", "Subnet", "255.255.255.000", filename)
        iniFile.WriteValueToIniFile("Network", "DGateway", "000.000.000.000", filename)

        'PowerSaving
        iniFile.WriteValueToIniFile("PowerSaving", "Poff", 600, filename)
        iniFile.WriteValueToIniFile("PowerSaving", "PoffPASS", 15, filename)

        'Download
        iniFile.WriteValueToIniFile("Download", "AutoDownload", 0, filename)

        iniFile.WriteValueToIniFile("Download", "DownLoadInterval", 1, filename)
        iniFile.WriteValueToIniFile("Download", "ClearLog", False, filename)


        'etc
        iniFile.WriteValueToIniFile("etc", "Language", 0, filename)
        ' The Date value is a number and a Boolean separated by a tab, the same shape
        ' UpdateBRAVANIACurrentFile builds from DispTime.
        iniFile.WriteValueToIniFile("etc", "Date", 2 & vbTab & "True", filename)
        ' 10 for both expiration notices matches the fallback ReadSetting uses when these keys are
        ' missing, so a fresh file and an absent key give the same notice values.
        iniFile.WriteValueToIniFile("etc", "CalExpiration", 10, filename)
        iniFile.WriteValueToIniFile("etc", "CylinderExpiration", 10, filename)
        iniFile.WriteValueToIniFile("etc", "PasswordON", "Off", filename)
        ' The default password goes through EncryptString with the same key UpdateBRAVANIACurrentFile
        ' uses, so both writers store it in one format.
        strValue = EncryptString("9999", "<SECRET_KEY>")
        iniFile.WriteValueToIniFile("etc", "Password", strValue, filename)
        ' SD Card is written as the text 0, and only by this method.
        iniFile.WriteValueToIniFile("etc", "SD Card", "0", filename)

        'Auto
        iniFile.WriteValueToIniFile("Automatic", "Execution", "Bump test", filename)
        ' ExecTime uses the two-digit HH:MM form that UpdateBRAVANIACurrentFile builds with
        ' PadLeft; the default DayOfWeek holds seven comma-separated zeros.
        iniFile.WriteValueToIniFile("Automatic", "ExecTime", "00:00", filename)
        iniFile.WriteValueToIniFile("Automatic", "DayOfWeek", "0,0,0,0,0,0,0", filename)

        ' Creates exactly 30 entries, Date1..Date30, each an on/off word followed by three
        ' tab-separated fields, matching the 30-entry loop in UpdateBRAVANIACurrentFile.
        For count As Integer = 0 To 29
            strValue = "Off" & vbTab & "00" & vbTab & "00" & vbTab & "00"
            ' Key names are Date1 to Date30, built from count + 1 so the 0-based loop gives
            ' 1-based keys.
            iniFile.WriteValueToIniFile("Automatic", "Date" & (count + 1), strValue, filename)
        Next count

        'TatchPanel
        iniFile.WriteValueToIniFile("TouchPanel", "Offset", "0" & vbTab & "0", filename)
        ' Offset and Rate each hold two tab-separated numbers, the same pairs
        ' UpdateBRAVANIACurrentFile writes from the cradle's TatchOffset and TatchCorrect Data1
        ' and Data2.
        iniFile.WriteValueToIniFile("TouchPanel", "Rate", "1.0" & vbTab & "1.0", filename)

        'AlamCheck
        iniFile.WriteValueToIniFile("AlamCheck", "Threshold", "0" & vbTab & "0" & vbTab & "0", filename)

    End Sub

    ''' <summary>
    ''' Overwrites Current.bravania with the values held by the first cradle, g_Cradles(0). The path
    ''' comes from g_Setting.IniFileName, not from this instance.
    ''' </summary>
    Public Sub UpdateBRAVANIACurrentFile()
        ' Every value comes from g_Cradles(0), so a cradle must be loaded at index 0 before this
        ' runs. Nothing here catches exceptions, so a failure part-way, such as a malformed
        ' AutoDate entry, leaves the keys already written in place and skips the rest.
        Dim selectFilename As String
        Dim Current As IniFile
        Dim strValue As String

        Dim result As Integer
        Dim filename As String = ""

        ' The folder prefix is derived as in ReadSetting: everything up to and including the last
        ' backslash.
        selectFilename = Mid(g_Setting.IniFileName, 1, InStrRev(g_Setting.IniFileName, "\")) & BRAVANIA_CURRENT_FILENAME
        'ALL
        Current = New IniFile

        'DATETIME
        Current.WriteValueToIniFile("DateTime", "DateTime", g_Cradles(0).DateTime, selectFilename)

        'Bump
        Current.WriteValueToIniFile("Bump", "BumpAirFlush", g_Cradles(0).BumpTestAirTime1, selectFilename)
        Current.WriteValueToIniFile("Bump", "BumpGas", g_Cradles(0).BumpTestGasTime, selectFilename)
        Current.WriteValueToIniFile("Bump", "BumpAirPurge", g_Cradles(0).BumpTestAirTime2, selectFilename)
        Current.WriteValueToIniFile("Bump", "Tolerance", g_Cradles(0).BumpTestThreshold, selectFilename)
        Current.WriteValueToIniFile("Bump", "Bump2cal", g_Cradles(0).BumpTestFail2Cal, selectFilename)
        Current.WriteValueToIniFile("Bump", "Bump2AlarmCheck", g_Cradles(0).CheckAlarmAfterBumpTest, selectFilename)
        Current.WriteValueToIniFile("Bump", "BumpPrint", g_Cradles(0).BumpTestPrint, selectFilename)


        '★Modify 2011.11.10
        'GX6000 の場合、データ不正が有るため固定で設定
        If g_Cradles(0).AutoBump = -1 Then
            ' An AutoBump of -1 is not written as is; the value is taken from the cradle's
            ' MasterEEPROM at index eEepAutoBump instead, converted with CInt.
            Current.WriteValueToIniFile("Bump", "AutoBump", CInt(g_Cradles(0).MasterEEPROM(BaseCradle.CRADLE_GX6000.eEepAutoBump)), selectFilename)
        Else
            Current.WriteValueToIniFile("Bump", "AutoBump", g_Cradles(0).AutoBump, selectFilename)
        End If
        Current.WriteValueToIniFile("Bump", "FastBump", g_Cradles(0).FastBump, selectFilename)

        'Calibration
        Current.WriteValueToIniFile("Calibration", "CalAirFlush", g_Cradles(0).CalibrationAirTime1, selectFilename)
        Current.WriteValueToIniFile("Calibration", "CalGas", g_Cradles(0).CalibrationGasTime, selectFilename)
        Current.WriteValueToIniFile("Calibration", "CalAirPurge", g_Cradles(0).CalibrationAirTime2, selectFilename)
        Current.WriteValueToIniFile("Calibration", "Cal2AlarmCheck", g_Cradles(0).CheckAlarmAfterCalibration, selectFilename)
        Current.WriteValueToIniFile("Calibration", "Calprint", g_Cradles(0).CalibrationPrint, selectFilename)

        'Network
        Current.WriteValueToIniFile("Network", "DHCP", g_Cradles(0).DHCP, selectFilename)
        Current.WriteValueToIniFile("Network", "IP", g_Cradles(0).IPaddress, selectFilename)
        Current.WriteValueToIniFile("Network", "Subnet", g_Cradles(0).Subnetmusk, selectFilename)
        Current.WriteValueToIniFile("Network", "DGateway", g_Cradles(0).DefaultGateway, selectFilename)

        'PowerSaving
        Current.WriteValueToIniFile("PowerSaving", "Poff", g_Cradles(0).AutoPowerOffTime, selectFilename)
        Current.WriteValueToIniFile("PowerSaving", "PoffPASS", g_Cradles(0).PassPowerOffTime, selectFilename)

        'Download
        Current.WriteValueToIniFile("Download", "AutoDownload", g_Cradles(0).AutoDownload, selectFilename)
        Current.WriteValueToIniFile("Download", "DownLoadInterval", g_Cradles(0).DownloadCycle, selectFilename)
        Current.WriteValueToIniFile("Download", "ClearLog", g_Cradles(0).ClearAfterDownload, selectFilename)
        Current.WriteValueToIniFile("Download", "ManualDownload", g_Cradles(0).ManualDownload, selectFilename)

        'etc
        Current.WriteValueToIniFile("etc", "Language", g_Cradles(0).Language, selectFilename)
        ' Date is Data1, a tab, then True only when Data2 equals 1: Data1 2 and Data2 1 give 2, a
        ' tab and True; any other Data2 gives False.
        Current.WriteValueToIniFile("etc", "Date", g_Cradles(0).DispTime.Data1 & vbTab & IIf(g_Cradles(0).DispTime.Data2 = 1, True, False), selectFilename)
        Current.WriteValueToIniFile("etc", "CalExpiration", g_Cradles(0).CalNoticeBefore, selectFilename)
        Current.WriteValueToIniFile("etc", "CylinderExpiration", g_Cradles(0).ExpiredNoticeDay, selectFilename)
        Current.WriteValueToIniFile("etc", "PasswordON", g_Cradles(0).PasswordOnOff, selectFilename)
        strValue = EncryptString(g_Cradles(0).Password, "<SECRET_KEY>")
        Current.WriteValueToIniFile("etc", "Password", strValue, selectFilename)

        'Auto
        strValue = Current.ReadValueFromIniFile("Automatic", "Execution", "", selectFilename)
        ' The current Execution text was read first, so an AutoType other than 0, 1 or 2 writes
        ' that text back unchanged, or an empty string when the key is missing.
        Select Case g_Cradles(0).AutoType
            Case 0
                strValue = "Bump test"
            Case 1
                strValue = "Calibration"
            Case 2
                strValue = "Alarm check"
        End Select
        Current.WriteValueToIniFile("Automatic", "Execution", strValue, selectFilename)
        ' Hour and minute are padded to two digits, e.g. 7 and 5 give 07:05.
        Current.WriteValueToIniFile("Automatic", "ExecTime", g_Cradles(0).AutoTime.Data1.ToString.PadLeft(2, "0") & ":" & g_Cradles(0).AutoTime.Data2.ToString.PadLeft(2, "0"), selectFilename)
        Current.WriteValueToIniFile("Automatic", "DayOfWeek", g_Cradles(0).AutoWeekly, selectFilename)

        Dim aryDate() As String
        For count As Integer = 0 To 29
            ' Each AutoDate entry must split on a slash into at least three parts; a shorter entry
            ' throws IndexOutOfRangeException, leaving the Date keys before it written and
            ' TouchPanel, AlamCheck and AdsorbedGas unwritten.
            aryDate = Split(g_Cradles(0).AutoDate(count), "/")
            ' The row starts with the text AutoType returns for the AutoDateOnOff flag, followed
            ' by the three date parts, all tab-separated.
            strValue = AutoType(g_Cradles(0).AutoDateOnOff(count)) & vbTab
            strValue &= aryDate(0) & vbTab
            strValue &= aryDate(1) & vbTab
            strValue &= aryDate(2)
            Current.WriteValueToIniFile("Automatic", "Date" & (count + 1), strValue, selectFilename)
        Next count

        'TatchPanel
        Current.WriteValueToIniFile("TouchPanel", "Offset", g_Cradles(0).TatchOffset.Data1 & vbTab & g_Cradles(0).TatchOffset.Data2, selectFilename)
        Current.WriteValueToIniFile("TouchPanel", "Rate", g_Cradles(0).TatchCorrect.Data1 & vbTab & g_Cradles(0).TatchCorrect.Data2, selectFilename)

        'AlamCheck
        Current.WriteValueToIniFile("AlamCheck", "Threshold", g_Cradles(0).AlarmCheckThreshold.Data1 & vbTab & g_Cradles(0).AlarmCheckThreshold.Data2 & vbTab & g_Cradles(0).AlarmCheckThreshold.Data3, selectFilename)


        ' Only a BRAVANIA-6000 master (CradleGX6000) holds adsorbed gases.
        For result = 1 To IIf(TypeOf g_Cradles(0) Is CradleGX6000, 30, 0)
            ' IIf yields 30 only for a CradleGX6000, and a For loop from 1 to 0 runs no
            ' iterations, so this CType cast is reached only for that type.
            With CType(g_Cradles(0), CradleGX6000)
                ' These entries carry four fields without the unit and go to Current.bravania, while
                ' ReadSetting parses five fields from AdsorbedGas.tsv.
                filename = .AdsorbedGas(result - 1).GasName & vbTab & .AdsorbedGas(result - 1).LowFc & vbTab & .AdsorbedGas(result - 1).Boundary & vbTab & .AdsorbedGas(result - 1).HighFc
            End With
            ' Here filename holds the row text and result the 1-based key; keys 1 to 30 carry
            ' slots 0 to 29 of the cradle's AdsorbedGas.
            Current.WriteValueToIniFile("AdsorbedGas", result, filename, selectFilename)

        Next
    End Sub

    '---------------------------------------------------
    ' Purpose: Make cylinderList Ini file
    '
    ' Accepts: None
    '
    ' Returns: None
    '---------------------------------------------------
    Private Sub MakeCylinderListFile()
        ' Writes 22 entries under Cylinder List with keys 1 to 22 and no gaps, which ReadSetting
        ' needs because it stops at the first missing key. Each value is comma-separated: a
        ' display name, a second field, then one gas, value and unit triple per component, such as
        ' CH4,50,%LEL.
        Dim iniFile As New IniFile
        Dim strCylinder As String
        Dim CylinderListFilename As String

        ' Path built like ReadSetting's, from the folder of m_IniFileName.
        CylinderListFilename = Mid(m_IniFileName, 1, InStrRev(m_IniFileName, "\")) & CYLINDER_LIST_FILENAME

        strCylinder = "CH4(50%LEL)/O2(12%)/H2S(25ppm)/CO(50ppm),81-0154RK-02,CH4,50,%LEL,O2,12,%,H2S,25,ppm,CO,50,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "1", strCylinder, CylinderListFilename)

        strCylinder = "Isobutane(50%LEL)/O2(12%)/H2S(25ppm)/CO(50ppm),81-0158RK-02,HC,50,%LEL,O2,12,%,H2S,25,ppm,CO,50,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "2", strCylinder, CylinderListFilename)

        strCylinder = "Hexane(15%LEL)/O2(12%)/H2S(25ppm)/CO(50ppm),81-0155RK-02,HEX,15,%LEL,O2,12,%,H2S,25,ppm,CO,50,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "3", strCylinder, CylinderListFilename)

        strCylinder = "CH4(50%LEL)/O2(12%)CO(50ppm),81-0090RK-03,CH4,50,%LEL,O2,12,%,CO,50,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "4", strCylinder, CylinderListFilename)

        strCylinder = "Hexane(15%LEL)/O2(12%)/CO(50ppm),81-0089RK-03,HEX,15,%LEL,O2,12,%,CO,50,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "5", strCylinder, CylinderListFilename)

        strCylinder = "Propane(50%LEL)/O2(12%)CO(50ppm),81-0092RK-03,PRO,50,%LEL,O2,12,%,CO,50,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "6", strCylinder, CylinderListFilename)

        strCylinder = "Pentane(25%LEL)/O2(12%)CO(50ppm),81-0093RK-03,PEN,25,%LEL,O2,12,%,CO,50,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "7", strCylinder, CylinderListFilename)

        ' Single-gas entries carry one triple and the largest, key 20 or 21, carry five, so
        ' entries range from 5 to 17 comma-separated fields.
        strCylinder = "CO2(5000ppm),81-0071RK-03,CO2,5000,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "8", strCylinder, CylinderListFilename)

        strCylinder = "CO2(2.5vol%),81-0072RK-03,CO2,2.5,vol%"
        iniFile.WriteValueToIniFile("Cylinder List", "9", strCylinder, CylinderListFilename)

        strCylinder = "CO2(15vol%),81-0073RK-03,CO2,15,vol%"
        iniFile.WriteValueToIniFile("Cylinder List", "10", strCylinder, CylinderListFilename)

        strCylinder = "CH4(100vol%),81-0016RK-05,CH4,100,vol%"
        iniFile.WriteValueToIniFile("Cylinder List", "11", strCylinder, CylinderListFilename)

        strCylinder = "H2(50%LEL),81-0002RK-03,H2,50,%LEL"
        iniFile.WriteValueToIniFile("Cylinder List", "12", strCylinder, CylinderListFilename)

        strCylinder = "SO2(5ppm),81-0170RK-02,SO2,5,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "13", strCylinder, CylinderListFilename)

        strCylinder = "NH3(25 ppm),81-0176RK-02,NH3,25,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "14", strCylinder, CylinderListFilename)

        strCylinder = "PH3(0.55ppm),81-0185RK-02,PH3,0.55,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "15", strCylinder, CylinderListFilename)

        strCylinder = "Cl2(5 ppm),81-0190RK-02,Cl2,5,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "16", strCylinder, CylinderListFilename)

        strCylinder = "HCN(10ppm),81-0196RK-02,HCN,10,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "17", strCylinder, CylinderListFilename)

        strCylinder = "Isobutylene(100ppm),81-0103RK-03,VOC,100,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "18", strCylinder, CylinderListFilename)

        strCylinder = "Isobutylene(10ppm),81-0104RK-03,VOC,10,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "19", strCylinder, CylinderListFilename)

        strCylinder = "CH4(50%LEL)/O2(12%)/H2S(25ppm)/CO(50ppm)/SO2(5ppm),81-0142RK-02,CH4,50,%LEL,O2,12,%,H2S,25,ppm,CO,50,ppm,SO2,5,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "20", strCylinder, CylinderListFilename)

        strCylinder = "CH4(50%LEL)/O2(12%)/H2S(25ppm)/CO(50ppm)/IBL(100ppm),81-0143RK-02,CH4,50,%LEL,O2,12,%,H2S,25,ppm,CO,50,ppm,VOC,100,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "21", strCylinder, CylinderListFilename)

        strCylinder = "NO2(5 ppm),81-0182RK-02,NO2,5,ppm"
        iniFile.WriteValueToIniFile("Cylinder List", "22", strCylinder, CylinderListFilename)
    End Sub


    '---------------------------------------------------
    ' Purpose: Write setting to g_Setting.file
    '
    ' Accepts: None
    '
    ' Returns: 
    '   0: Success
    '   -1: Failed
    '---------------------------------------------------
    Public Function WriteSetting() As Int32
        ' Shows the wait cursor, then saves the rights in one transaction before touching the INI
        ' file, so a database failure returns -1 with the INI file unchanged. Errors while opening
        ' the connection or starting the transaction are not caught here and escape after the
        ' Finally runs.
        Cursor.Current = Cursors.WaitCursor

        Dim objOleDb As OleDbCon = Nothing
        Dim strSQL As String
        Dim rowCount As Int32

        Try
            objOleDb = New OleDbCon(g_SysDataLocation, "<SECRET_KEY>", 1000, 10)
            ' Every update and insert below runs in this transaction and is committed together.
            objOleDb.BeginTrans()

            rowCount = 0
            Try
                'Password
                strSQL = "UPDATE M_RIGHTUSE"
                ' The first five rights are updated only: if their row is missing nothing is
                ' inserted, and ReadSetting then leaves that field at its previous value.
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(m_Password)
                strSQL &= " WHERE OBJECT = 'Password'"
                objOleDb.ExecuteSql(strSQL)
                'CanDeviceParameterSetting
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                ' CInt of a Boolean gives -1 for True and 0 for False, the values ReadSetting
                ' tests against -1.
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_CanDeviceParameterSetting))
                strSQL &= " WHERE OBJECT = 'CanDeviceParameterSetting'"
                objOleDb.ExecuteSql(strSQL)
                'CanDeviceSensorSetting
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_CanDeviceSensorSetting))
                strSQL &= " WHERE OBJECT = 'CanDeviceSensorSetting'"
                objOleDb.ExecuteSql(strSQL)
                'CanCalibration
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_CanCalibration))
                strSQL &= " WHERE OBJECT = 'CanCalibration'"
                objOleDb.ExecuteSql(strSQL)
                'CanBumpTest
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_CanBumpTest))
                strSQL &= " WHERE OBJECT = 'CanBumpTest'"
                objOleDb.ExecuteSql(strSQL)
                'VisiblePowerEvent
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_VisiblePowerEvent))
                strSQL &= " WHERE OBJECT = 'VisiblePowerEvent'"
                objOleDb.ExecuteSql(strSQL)
                'VisibleSettingChangeEvent
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_VisibleSettingChangeEvent))
                strSQL &= " WHERE OBJECT = 'VisibleSettingChangeEvent'"
                ' From here on each right uses update-then-insert: the row count returned by
                ' ExecuteSql tells whether the row exists, so these four objects are created on
                ' their first save.
                rowCount = objOleDb.ExecuteSql(strSQL)
                If rowCount = 0 Then
                    strSQL = "INSERT INTO M_RIGHTUSE (ADMIN, [OBJECT]) VALUES "
                    strSQL &= "(" & objOleDb.Val2SqlStr(CInt(m_VisibleSettingChangeEvent))
                    strSQL &= " , 'VisibleSettingChangeEvent')"
                    objOleDb.ExecuteSql(strSQL)
                End If
                'CanDeviceSensorChoice
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_CanDeviceSensorChoice))
                strSQL &= " WHERE OBJECT = 'CanDeviceSensorChoice'"
                rowCount = objOleDb.ExecuteSql(strSQL)
                If rowCount = 0 Then
                    strSQL = "INSERT INTO M_RIGHTUSE (ADMIN, [OBJECT]) VALUES "
                    strSQL &= "(" & objOleDb.Val2SqlStr(CInt(m_CanDeviceSensorChoice))
                    strSQL &= " , 'CanDeviceSensorChoice')"
                    objOleDb.ExecuteSql(strSQL)
                End If
                'frmNetwork_chkTest
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_frmNetwork_chkTest))
                strSQL &= " WHERE OBJECT = 'frmNetwork_chkTest'"
                rowCount = objOleDb.ExecuteSql(strSQL)
                If rowCount = 0 Then
                    strSQL = "INSERT INTO M_RIGHTUSE (ADMIN, [OBJECT]) VALUES "
                    strSQL &= "(" & objOleDb.Val2SqlStr(CInt(m_frmNetwork_chkTest))
                    strSQL &= " , 'frmNetwork_chkTest')"
                    objOleDb.ExecuteSql(strSQL)
                End If
                'frmNetwork_chkLog
                strSQL = "UPDATE M_RIGHTUSE"
                strSQL &= " SET"
                strSQL &= " ADMIN = " & objOleDb.Val2SqlStr(CInt(m_frmNetwork_chkLog))
                strSQL &= " WHERE OBJECT = 'frmNetwork_chkLog'"
                rowCount = objOleDb.ExecuteSql(strSQL)
                If rowCount = 0 Then
                    strSQL = "INSERT INTO M_RIGHTUSE (ADMIN, [OBJECT]) VALUES "
                    strSQL &= "(" & objOleDb.Val2SqlStr(CInt(m_frmNetwork_chkLog))
                    strSQL &= " , 'frmNetwork_chkLog')"
                    objOleDb.ExecuteSql(strSQL)
                End If

                ' Reached only when every statement above succeeded.
                objOleDb.CommitTrans()

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                ' Any failure inside rolls back every statement of the transaction, logs the error
                ' and returns -1 before the INI file is written.
                objOleDb.RollbackTrans()
                Return -1
            End Try

        Finally
            ' Disconnect runs on every path, including the early return from the Catch.
            If Not objOleDb Is Nothing Then objOleDb.Disconnect()
        End Try

        ' The INI file is rewritten only after the commit; its own errors are not caught here and
        ' would escape with the database change already saved.
        WriteIniFile()


        Return 0
    End Function

    '---------------------------------------------------
    ' Purpose: Write setting to the Ini file
    '
    ' Accepts: None
    '
    ' Returns: None
    '---------------------------------------------------
    Private Sub WriteIniFile()
        ' Writes every INI key ReadSetting reads, under the same section and key names, so the two
        ' stay in step; m_Font must be set first, because its Name and Size are dereferenced.
        Dim iniFile As New IniFile
        Dim strTemp As String

        'Communication
        iniFile.WriteValueToIniFile("Communication", "TimeOutA", m_TimeOutA, m_IniFileName)
        iniFile.WriteValueToIniFile("Communication", "TimeOutB", m_TimeOutB, m_IniFileName)

        'DatatbaseLocation
        iniFile.WriteValueToIniFile("DatabaseLocation", "DataLocation", m_DataLocation, m_IniFileName)

        'DisplaySetting
        iniFile.WriteValueToIniFile("DisplaySetting", "FontName", m_Font.Name, m_IniFileName)
        ' FontSize is a Single written through its text form and read back with CSng, both under
        ' the current culture, e.g. 11.25 round-trips as 11.25 where the decimal separator is a
        ' point.
        iniFile.WriteValueToIniFile("DisplaySetting", "FontSize", m_Font.Size, m_IniFileName)

        ' ToArgb gives a signed Int32 that becomes text on assignment, e.g. Blue is stored as
        ' -16776961, which ReadSetting turns back into the same colour.
        strTemp = m_TrendColor1.ToArgb
        iniFile.WriteValueToIniFile("DisplaySetting", "TrendColor1", strTemp, m_IniFileName)

        strTemp = m_TrendColor2.ToArgb
        iniFile.WriteValueToIniFile("DisplaySetting", "TrendColor2", strTemp, m_IniFileName)

        strTemp = m_TrendColor3.ToArgb
        iniFile.WriteValueToIniFile("DisplaySetting", "TrendColor3", strTemp, m_IniFileName)

        strTemp = m_TrendColor4.ToArgb
        iniFile.WriteValueToIniFile("DisplaySetting", "TrendColor4", strTemp, m_IniFileName)

        strTemp = m_TrendColor5.ToArgb
        iniFile.WriteValueToIniFile("DisplaySetting", "TrendColor5", strTemp, m_IniFileName)

        strTemp = m_TrendColor6.ToArgb
        iniFile.WriteValueToIniFile("DisplaySetting", "TrendColor6", strTemp, m_IniFileName)

        iniFile.WriteValueToIniFile("DisplaySetting", "Printer", m_Printer, m_IniFileName)

        'Parameter
        iniFile.WriteValueToIniFile("ParameterSetting", "MaxRetry", m_MaxRetry, m_IniFileName)
        ' Booleans are written with ToString as True or False, the text that ReadSetting's
        ' case-insensitive checks accept.
        iniFile.WriteValueToIniFile("ParameterSetting", "CSALimit", m_CSA_Limit.ToString, m_IniFileName)
        iniFile.WriteValueToIniFile("ParameterSetting", "VisibleManagementCode", m_VisibleManagementCode.ToString, m_IniFileName)
        iniFile.WriteValueToIniFile("ParameterSetting", "AutoCalibrationEveryTime", m_AutoCalibrationEveryTime.ToString, m_IniFileName)
        iniFile.WriteValueToIniFile("ParameterSetting", "AutoCalibration", m_AutoCalibration.ToString, m_IniFileName)
        iniFile.WriteValueToIniFile("ParameterSetting", "AutoBumpTest", m_AutoBumpTest.ToString, m_IniFileName)
        iniFile.WriteValueToIniFile("ParameterSetting", "AutoCalAllGas", m_AutoCalAllGas.ToString, m_IniFileName)
        iniFile.WriteValueToIniFile("ParameterSetting", "AutoBumpAllGas", m_AutoBumpAllGas.ToString, m_IniFileName)

        iniFile.WriteValueToIniFile("ParameterSetting", "WaitingTimeForAutoProcess", m_WaitingTimeForAutoProcess, m_IniFileName)
        iniFile.WriteValueToIniFile("ParameterSetting", "ClearLogAfterStored", m_ClearLogAfterStored.ToString, m_IniFileName)


        'Interval
        '★Modify 2011.11.10
        iniFile.WriteValueToIniFile("IntervalSetting", "BumpTestInterval", m_BumpTestInterval, m_IniFileName)

        'LogList
        iniFile.WriteValueToIniFile("LogList", "LogListMode", m_LogListMode, m_IniFileName)
        iniFile.WriteValueToIniFile("LogList", "LogListRows", m_LogListRows, m_IniFileName)
        iniFile.WriteValueToIniFile("LogList", "LogListSaveFile", m_LogListSaveFile.ToString, m_IniFileName)

        ' Certificate and AddGroup go to the Last and Network sections; ReadSetting reads both
        ' without requiring them.
        iniFile.WriteValueToIniFile("Last", "Certificate", m_Certificate, m_IniFileName)
        iniFile.WriteValueToIniFile("Network", "AddGroup", m_frmNetwork_AddGrourp, m_IniFileName)

    End Sub

    '---------------------------------------------------
    ' Purpose: Make a copy.
    '
    ' Accepts: None
    '
    ' Returns: Copy of object
    '---------------------------------------------------
    Public Function Clone() As Setting
        ' Copies the global g_Setting, not this instance, through the public setters, so clamping
        ' and the .mdb check run again: a DataLocation not ending in .mdb makes Clone raise an
        ' error. The adsorbed-gas slots, both notice values, CylinderExpiration, the Network
        ' AddGroup text and IsModify are not copied and keep their initial values in the copy.
        Dim newSetting As Setting = New Setting(g_Setting.IniFileName)
        newSetting.TimeOutA = g_Setting.TimeOutA
        newSetting.TimeOutB = g_Setting.TimeOutB
        newSetting.DataLocation = g_Setting.DataLocation

        ' Font.Clone gives the copy its own Font object, separate from g_Setting's; colours are
        ' structures and are copied by the assignments below.
        newSetting.Font = g_Setting.Font.Clone
        newSetting.TrendColor1 = g_Setting.TrendColor1
        newSetting.TrendColor2 = g_Setting.TrendColor2
        newSetting.TrendColor3 = g_Setting.TrendColor3
        newSetting.TrendColor4 = g_Setting.TrendColor4
        newSetting.TrendColor5 = g_Setting.TrendColor5
        newSetting.TrendColor6 = g_Setting.TrendColor6
        newSetting.Printer = g_Setting.Printer

        newSetting.MaxRetry = g_Setting.MaxRetry
        newSetting.CSA_Limit = g_Setting.CSA_Limit
        newSetting.VisibleManagementCode = g_Setting.VisibleManagementCode
        newSetting.AutoCalibration = g_Setting.AutoCalibration
        newSetting.AutoCalibrationEveryTime = g_Setting.AutoCalibrationEveryTime
        newSetting.AutoBumpTest = g_Setting.AutoBumpTest
        newSetting.AutoCalAllGas = g_Setting.AutoCalAllGas

        newSetting.AutoBumpAllGas = g_Setting.AutoBumpAllGas
        newSetting.WaitingTimeForAutoProcess = g_Setting.WaitingTimeForAutoProcess

        newSetting.ClearLogAfterStored = g_Setting.ClearLogAfterStored

        newSetting.BumpTestInterval = g_Setting.BumpTestInterval
        newSetting.Password = g_Setting.Password
        ' These two setters each assign both rights, so the second call wins: with
        ' CanDeviceParameterSetting True and CanDeviceSensorSetting False on g_Setting, the copy
        ' ends with both False.
        newSetting.CanDeviceParameterSetting = g_Setting.CanDeviceParameterSetting
        newSetting.CanDeviceSensorSetting = g_Setting.CanDeviceSensorSetting
        newSetting.CanCalibration = g_Setting.CanCalibration
        newSetting.CanBumpTest = g_Setting.CanBumpTest
        newSetting.VisiblePowerEvent = g_Setting.VisiblePowerEvent
        newSetting.VisibleSettingChangeEvent = g_Setting.VisibleSettingChangeEvent
        newSetting.CanDeviceSensorChoice = g_Setting.CanDeviceSensorChoice
        newSetting.frmLog_chkSerialNo = g_Setting.frmLog_chkSerialNo
        newSetting.frmLog_chkStationID = g_Setting.frmLog_chkStationID
        newSetting.frmLog_chkUserID = g_Setting.frmLog_chkUserID
        newSetting.frmLog_rdbType = g_Setting.frmLog_rdbType
        newSetting.frmNetwork_chkLog = g_Setting.frmNetwork_chkLog
        newSetting.frmNetwork_chkTest = g_Setting.frmNetwork_chkTest
        newSetting.LogListMode = g_Setting.LogListMode
        newSetting.LogListRows = g_Setting.LogListRows
        newSetting.LogListSaveFile = g_Setting.LogListSaveFile
        ' LastCertificateType carries m_Certificate into the copy.
        newSetting.LastCertificateType = g_Setting.LastCertificateType

        Return newSetting
    End Function

#Region " global property "

    ''' <summary>
    ''' Hidden from the grid; changing it moves where this instance's ReadSetting, WriteIniFile and
    ''' MakeCylinderListFile read and write, along with the sibling files in that folder.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property IniFileName() As String
        Get
            Return m_IniFileName
        End Get
        Set(ByVal value As String)
            m_IniFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Hidden plain flag; setting it has no side effect and raises no ValueChanged.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property IsModify() As Boolean
        Get
            Return m_IsModify
        End Get
        Set(ByVal value As Boolean)
            m_IsModify = value
        End Set
    End Property
#End Region

#Region " Communication property "

    ''' <summary>
    ''' The category and description arguments are message keys resolved by the local attribute
    ''' classes; DefaultValue lets the grid show a changed value in bold and offer Reset.
    ''' </summary>
    <Setting.LocalCategoryAttribute("String501"), _
        Setting.LocalDescriptionAttribute("Message506"), _
        System.ComponentModel.DefaultValue(DEFAULT_TIMEOUT_A)> _
    Public Property TimeOutA() As Single
        Get
            Return m_TimeOutA
        End Get
        Set(ByVal value As Single)
            ' Values of zero or below become 0.1, e.g. -5 is stored as 0.1, so the Abs that
            ' follows only ever sees a positive value.
            If value <= 0 Then value = 0.1
            m_TimeOutA = Math.Abs(value)

            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String501"), _
    Setting.LocalDescriptionAttribute("Message507"), _
    System.ComponentModel.DefaultValue(DEFAULT_TIMEOUT_B)> _
    Public Property TimeOutB() As Int16
        Get
            Return m_TimeOutB
        End Get
        Set(ByVal value As Int16)
            ' Values below 1 become 1, so 0 or -3 are both stored as 1.
            If value < 1 Then value = 1

            m_TimeOutB = Math.Abs(value)

            RaiseEvent ValueChanged()
        End Set
    End Property

#End Region

#Region " DatabaseLocation property "
    ''' <summary>
    ''' Hidden from the grid, so this location is changed only from code.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <Setting.LocalCategoryAttribute("String502"), _
        Setting.LocalDescriptionAttribute("Message511"), _
        System.ComponentModel.Editor( _
            GetType(System.Windows.Forms.Design.ComponentEditorForm), _
            GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property DataLocation() As String
        Get
            Return m_DataLocation
        End Get
        Set(ByVal value As String)
            ' Only the last four characters are checked, in any letter case: C:\Log\data.MDB
            ' passes, while data.accdb raises error vbObjectError + 513 with the Message000 text
            ' and leaves the stored location unchanged.
            If Right(value, 4).ToUpper <> ".MDB" Then
                Dim message As String
                message = g_ClsAppMessage.GetMessage("Message000")
                Err.Raise(vbObjectError + 513, , message)

            End If

            m_DataLocation = value
            RaiseEvent ValueChanged()
        End Set
    End Property
#End Region

#Region " Last "
    ''' <summary>
    ''' Always 30, the fixed length of m_AdsorbedGas, whether or not the slots were filled from
    ''' AdsorbedGas.tsv.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Friend ReadOnly Property AdsorbedGasCount() As Int32
        Get
            Return m_AdsorbedGas.Length
        End Get
    End Property

    ''' <summary>
    ''' Default indexer over the 0-based slots; an index outside 0..29 throws
    ''' IndexOutOfRangeException, and setting a slot replaces the stored CorrectType without raising
    ''' an event.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Default Friend Property AdsorbedGas(ByVal index As Integer) As CorrectType
        Get
            Return m_AdsorbedGas(index)
        End Get
        Set(ByVal value As CorrectType)
            m_AdsorbedGas(index) = value
        End Set
    End Property
#End Region

#Region " DisplaySettings "


    ''' <summary>
    ''' Filled from Current.bravania by ReadSetting; the setter applies no range check and raises no
    ''' event.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property CylinderWillExpireNotice() As Int16

        Get
            Return m_CylinderWillExpireNotice
        End Get
        Set(ByVal value As Int16)
            m_CylinderWillExpireNotice = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property CylinderExpiration() As System.DateTime
        Get
            Return m_CylinderExpiration
        End Get
        Set(ByVal value As System.DateTime)
            m_CylinderExpiration = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property ReCalibrationNotice() As Int16

        Get
            Return m_ReCalibrationNotice
        End Get
        Set(ByVal value As Int16)
            ' Math.Abs turns a negative count positive, e.g. -7 becomes 7; Int16.MinValue makes
            ' Abs throw OverflowException.
            m_ReCalibrationNotice = Math.Abs(value)
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String504"), _
    Setting.LocalDescriptionAttribute("Message531")> _
    Public Property Font() As System.Drawing.Font
        Get
            Return m_Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' Nothing is ignored without raising ValueChanged, so m_Font stays usable for
            ' WriteIniFile.
            If value IsNot Nothing Then
                m_Font = value
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' PrinterConverter limits grid edits to installed printers; code can still set any name,
    ''' including one that is no longer installed.
    ''' </summary>
    <Setting.LocalCategoryAttribute("String504"), _
    System.ComponentModel.TypeConverterAttribute(GetType(PrinterConverter)), _
    Setting.LocalDescriptionAttribute("Message534")> _
    Public Property Printer() As String
        Get
            Return m_Printer
        End Get
        Set(ByVal Value As String)
            m_Printer = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' The DefaultValue string is converted to a Color through the Color type converter, so the
    ''' grid compares the current colour with the named default.
    ''' </summary>
    <Setting.LocalCategoryAttribute("String504"), _
    System.ComponentModel.DefaultValue(GetType(Drawing.Color), DEFAULT_TRENDCOLOR1_STRING), _
    Setting.LocalDescriptionAttribute("Message535")> _
    Public Property TrendColor1() As Drawing.Color
        Get
            Return m_TrendColor1
        End Get
        Set(ByVal Value As Drawing.Color)
            m_TrendColor1 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String504"), _
    System.ComponentModel.DefaultValue(GetType(Drawing.Color), DEFAULT_TRENDCOLOR2_STRING), _
    Setting.LocalDescriptionAttribute("Message536")> _
    Public Property TrendColor2() As Drawing.Color
        Get
            Return m_TrendColor2
        End Get
        Set(ByVal Value As Drawing.Color)
            m_TrendColor2 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String504"), _
    System.ComponentModel.DefaultValue(GetType(Drawing.Color), DEFAULT_TRENDCOLOR3_STRING), _
    Setting.LocalDescriptionAttribute("Message537")> _
    Public Property TrendColor3() As Drawing.Color
        Get
            Return m_TrendColor3
        End Get
        Set(ByVal Value As Drawing.Color)
            m_TrendColor3 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String504"), _
    System.ComponentModel.DefaultValue(GetType(Drawing.Color), DEFAULT_TRENDCOLOR4_STRING), _
    Setting.LocalDescriptionAttribute("Message538")> _
    Public Property TrendColor4() As Drawing.Color
        Get
            Return m_TrendColor4
        End Get
        Set(ByVal Value As Drawing.Color)
            m_TrendColor4 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String504"), _
    System.ComponentModel.DefaultValue(GetType(Drawing.Color), DEFAULT_TRENDCOLOR5_STRING), _
    Setting.LocalDescriptionAttribute("Message539")> _
    Public Property TrendColor5() As Drawing.Color
        Get
            Return m_TrendColor5
        End Get
        Set(ByVal Value As Drawing.Color)
            m_TrendColor5 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String504"), _
    System.ComponentModel.DefaultValue(GetType(Drawing.Color), DEFAULT_TRENDCOLOR6_STRING), _
    Setting.LocalDescriptionAttribute("Message540")> _
    Public Property TrendColor6() As Drawing.Color
        Get
            Return m_TrendColor6
        End Get
        Set(ByVal Value As Drawing.Color)
            m_TrendColor6 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

#End Region

#Region " IntervalSettings "
    '★Modify 2011.11.10
    <Setting.LocalCategoryAttribute("String503"), _
        Setting.LocalDescriptionAttribute("Message522"), _
        System.ComponentModel.DefaultValue(DEFAULT_BUMP_TEST_INTERVAL)> _
     Public Property BumpTestInterval() As Int16
        Get
            Return m_BumpTestInterval
        End Get
        Set(ByVal Value As Int16)
            ' Clamped to 1..30: 0 becomes 1 and 45 becomes 30.
            If Value < 1 Then
                Value = 1
            ElseIf Value > 30 Then
                Value = 30
            End If
            m_BumpTestInterval = Value

            RaiseEvent ValueChanged()
        End Set
    End Property
#End Region

#Region " ParameterSettings "

    <Setting.LocalCategoryAttribute("String505"), _
    Setting.LocalDescriptionAttribute("Message676"), _
     System.ComponentModel.DefaultValue(DEFAULT_AUTO_CALIBRATION_EVERY_TIME)> _
    Public Property AutoCalibrationEveryTime() As Boolean
        Get
            Return m_AutoCalibrationEveryTime
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalibrationEveryTime = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String505"), _
        Setting.LocalDescriptionAttribute("Message541"), _
         System.ComponentModel.DefaultValue(DEFAULT_AUTO_CALIBRATION)> _
    Public Property AutoCalibration() As Boolean
        Get
            Return m_AutoCalibration
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalibration = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String505"), _
        Setting.LocalDescriptionAttribute("Message542"), _
         System.ComponentModel.DefaultValue(DEFAULT_AUTO_BUMP_TEST)> _
    Public Property AutoBumpTest() As Boolean
        Get
            Return m_AutoBumpTest
        End Get
        Set(ByVal Value As Boolean)
            m_AutoBumpTest = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String505"), _
        Setting.LocalDescriptionAttribute("Message642"), _
         System.ComponentModel.DefaultValue(DEFAULT_AUTO_CAL_ALL_GAS)> _
    Public Property AutoCalAllGas() As Boolean
        Get
            Return m_AutoCalAllGas
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalAllGas = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String505"), _
        Setting.LocalDescriptionAttribute("Message643"), _
         System.ComponentModel.DefaultValue(DEFAULT_AUTO_BUMP_ALL_GAS)> _
    Public Property AutoBumpAllGas() As Boolean
        Get
            Return m_AutoBumpAllGas
        End Get
        Set(ByVal Value As Boolean)
            m_AutoBumpAllGas = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' The only Overridable property in the class; an override that does not call this setter skips
    ''' the ValueChanged raised here.
    ''' </summary>
    <Setting.LocalCategoryAttribute("String505"), _
    Setting.LocalDescriptionAttribute("Message613"), _
     System.ComponentModel.DefaultValue(DEFAULT_CLEAR_LOG_AFTER_STORED)> _
     Public Overridable Property ClearLogAfterStored() As Boolean
        Get
            Return m_ClearLogAfterStored
        End Get
        Set(ByVal Value As Boolean)
            m_ClearLogAfterStored = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String505"), _
        Setting.LocalDescriptionAttribute("Message544"), _
          System.ComponentModel.DefaultValue(DEFAULT_WAITING_TIME_FOR_AUTO_PROCESS)> _
     Public Property WaitingTimeForAutoProcess() As Int16
        Get
            Return m_WaitingTimeForAutoProcess
        End Get
        Set(ByVal Value As Int16)
            ' Math.Abs stores negatives as positive, e.g. -60 becomes 60; Int16.MinValue makes Abs
            ' throw OverflowException.
            m_WaitingTimeForAutoProcess = Math.Abs(Value)
            RaiseEvent ValueChanged()
        End Set
    End Property


    <Setting.LocalCategoryAttribute("String505"), _
    Setting.LocalDescriptionAttribute("Message547"), _
    System.ComponentModel.DefaultValue(DEFAULT_MAX_RETRY)> _
    Public Property MaxRetry() As Int16
        Get
            Return m_MaxRetry
        End Get
        Set(ByVal Value As Int16)
            ' Values below 1 become 1 before Abs, so the stored retry count is at least 1.
            If Value < 1 Then Value = 1

            m_MaxRetry = Math.Abs(Value)

            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String505"), _
    Setting.LocalDescriptionAttribute("Message623"), _
     System.ComponentModel.DefaultValue(DEFAULT_CSA_LIMIT)> _
    Public Property CSA_Limit() As Boolean
        Get
            Return m_CSA_Limit
        End Get
        Set(ByVal Value As Boolean)
            m_CSA_Limit = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String505"), _
    Setting.LocalDescriptionAttribute("Message550"), _
     System.ComponentModel.DefaultValue(DEFAULT_VISIBLE_MANAGEMENT_CODE)> _
    Public Property VisibleManagementCode() As Boolean
        Get
            Return m_VisibleManagementCode
        End Get
        Set(ByVal Value As Boolean)
            m_VisibleManagementCode = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

#End Region

#Region "Right "
    ''' <summary>
    ''' Hidden and raises no event; holds the M_RIGHTUSE text that WriteSetting stores back as is.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes m_Certificate, the Certificate value under the Last section of the INI file.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property LastCertificateType() As String
        Get
            Return m_Certificate
        End Get
        Set(ByVal value As String)
            m_Certificate = value
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String506"), _
    Setting.LocalDescriptionAttribute("Message597"), _
    System.ComponentModel.DefaultValue(DEFAULT_CAN_DEVICE_SENSOR_CHOICE)> _
    Public Property CanDeviceSensorChoice() As Boolean
        Get
            Return m_CanDeviceSensorChoice
        End Get
        Set(ByVal Value As Boolean)
            m_CanDeviceSensorChoice = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    ''' <summary>
    ''' Assigns both the parameter and the sensor right, so the two hold the same value after either
    ''' setter runs; only this one of the pair appears in the grid.
    ''' </summary>
    <Setting.LocalCategoryAttribute("String506"), _
        Setting.LocalDescriptionAttribute("Message553"), _
    System.ComponentModel.DefaultValue(DEFAULT_CAN_DEVICE_PARAMETER_SETTING)> _
    Public Property CanDeviceParameterSetting() As Boolean
        Get
            Return m_CanDeviceParameterSetting
        End Get
        Set(ByVal Value As Boolean)
            m_CanDeviceParameterSetting = Value
            m_CanDeviceSensorSetting = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    ''' <summary>
    ''' Hidden partner of CanDeviceParameterSetting; its setter assigns the same two fields.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <Setting.LocalCategoryAttribute("String506"), _
        Setting.LocalDescriptionAttribute("Message554"), _
    System.ComponentModel.DefaultValue(DEFAULT_CAN_DEVICE_SENSOR_SETTING)> _
    Public Property CanDeviceSensorSetting() As Boolean
        Get
            Return m_CanDeviceSensorSetting
        End Get
        Set(ByVal Value As Boolean)
            m_CanDeviceSensorSetting = Value
            m_CanDeviceParameterSetting = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String506"), _
    Setting.LocalDescriptionAttribute("Message555"), _
    System.ComponentModel.DefaultValue(DEFAULT_CAN_CALIBRATION)> _
    Public Property CanCalibration() As Boolean
        Get
            Return m_CanCalibration
        End Get
        Set(ByVal Value As Boolean)
            m_CanCalibration = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String506"), _
    Setting.LocalDescriptionAttribute("Message556"), _
        System.ComponentModel.DefaultValue(DEFAULT_CAN_BUMP_TEST)> _
    Public Property CanBumpTest() As Boolean
        Get
            Return m_CanBumpTest
        End Get
        Set(ByVal Value As Boolean)
            m_CanBumpTest = Value
            RaiseEvent ValueChanged()
        End Set
    End Property
    <Setting.LocalCategoryAttribute("String506"), _
    Setting.LocalDescriptionAttribute("Message557"), _
    System.ComponentModel.DefaultValue(DEFAULT_VISIBLE_POWER_EVENT)> _
    Public Property VisiblePowerEvent() As Boolean
        Get
            Return m_VisiblePowerEvent
        End Get
        Set(ByVal Value As Boolean)
            m_VisiblePowerEvent = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    <Setting.LocalCategoryAttribute("String506"), _
        Setting.LocalDescriptionAttribute("Message656"), _
         System.ComponentModel.DefaultValue(DEFAULT_VISIBLE_SETTING_CHANGE_EVENT)> _
     Public Property VisibleSettingChangeEvent() As Boolean
        Get
            Return m_VisibleSettingChangeEvent
        End Get
        Set(ByVal Value As Boolean)
            m_VisibleSettingChangeEvent = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

#End Region

#Region "frmNetwork"
    ''' <summary>
    ''' Hidden dialog state with no event; WriteSetting saves it to M_RIGHTUSE and inserts the row
    ''' on its first save.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property frmNetwork_chkTest() As Boolean
        Get
            Return m_frmNetwork_chkTest
        End Get
        Set(ByVal value As Boolean)
            m_frmNetwork_chkTest = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property frmNetwork_chkLog() As Boolean
        Get
            Return m_frmNetwork_chkLog
        End Get
        Set(ByVal value As Boolean)
            m_frmNetwork_chkLog = value
        End Set
    End Property

    ''' <summary>
    ''' Stored under AddGroup in the Network section of the INI file, not in the database.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property frmNetwork_AddGrourp() As String
        Get
            Return m_frmNetwork_AddGrourp
        End Get
        Set(ByVal value As String)
            m_frmNetwork_AddGrourp = value
        End Set
    End Property

#End Region

#Region "frmLog"
    ''' <summary>
    ''' Loaded from M_RIGHTUSE by ReadSetting; WriteSetting does not write the frmLog flags.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property frmLog_chkSerialNo() As Boolean
        Get
            Return m_frmLog_chkSerialNo
        End Get
        Set(ByVal value As Boolean)
            m_frmLog_chkSerialNo = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property frmLog_chkStationID() As Boolean
        Get
            Return m_frmLog_chkStationID
        End Get
        Set(ByVal value As Boolean)
            m_frmLog_chkStationID = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property frmLog_chkUserID() As Boolean
        Get
            Return m_frmLog_chkUserID
        End Get
        Set(ByVal value As Boolean)
            m_frmLog_chkUserID = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property frmLog_rdbType() As Boolean
        Get
            Return m_frmLog_rdbType
        End Get
        Set(ByVal value As Boolean)
            m_frmLog_rdbType = value
        End Set
    End Property

#End Region

#Region "LogList"
    ''' <summary>
    ''' Hidden; stored under LogList in the INI file, where ReadSetting requires it.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property LogListMode() As Integer
        Get
            Return m_LogListMode
        End Get
        Set(ByVal value As Integer)
            m_LogListMode = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property LogListRows() As Integer
        Get
            Return m_LogListRows
        End Get
        Set(ByVal value As Integer)
            m_LogListRows = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property LogListSaveFile() As Boolean
        Get
            Return m_LogListSaveFile
        End Get
        Set(ByVal value As Boolean)
            m_LogListSaveFile = value
        End Set
    End Property
#End Region

#Region "DatabaseSetting"
    ''' <summary>
    ''' Looks up the first adsorbed-gas slot whose name and unit both equal the arguments and
    ''' derives a factor from it. Concentrations at or below Boundary use LowFc, higher ones HighFc,
    ''' each taken as a whole percentage and divided by 100: with Boundary 50, LowFc 90 and HighFc
    ''' 110, a concentration of 30 or 50 gives 0.9 and 60 gives 1.1. With no match the factor stays
    ''' 1.
    ''' </summary>
    Friend Function getRangeFc(ByVal Gasname As String, ByVal GasUnit As String, ByVal concentration As Single) As Single
        Dim fc As Single
        Dim index As Int32

        fc = 1

        For index = 0 To m_AdsorbedGas.Length - 1
            If Gasname = m_AdsorbedGas(index).GasName AndAlso GasUnit = m_AdsorbedGas(index).GasUnit Then Exit For
        Next
        ' After a full loop without Exit For, index equals the array length, which is how the
        ' no-match case is detected.
        If index < m_AdsorbedGas.Length Then
            If CSng(m_AdsorbedGas(index).Boundary) >= concentration Then
                ' CInt rounds a fractional percentage to a whole number before the division,
                ' rounding halves to even, e.g. 90.5 becomes 90 and the factor 0.9.
                fc = CInt(m_AdsorbedGas(index).LowFc) / 100
            Else
                fc = CInt(m_AdsorbedGas(index).HighFc) / 100
            End If
        End If

        Return fc
    End Function
#End Region

End Class
