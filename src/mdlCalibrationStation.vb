Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports DockingPC2.General

''' <summary>
''' The program's start (Sub Main), its globals and the small helpers every form and device class
''' shares. The members are reached bare or as mdlCalibrationStation.X.
''' </summary>
Public Module mdlCalibrationStation

#Region "Globals"
	Public g_Setting As Setting
	Public g_Cradles As Cradles
	Public g_ClsAppMessage As General.AppMessage
	Public g_ClsOther As General.Other
	Public g_ClsStringHandler As General.StringHandler
	Public g_AppLog As General.AppLog
	Public g_MainForm As frmMain

	' Folder of the exe, without a trailing "\"
	Public StartupDirectory As String
	' Name of the UI culture at start, e.g. "en-US"
	Public curCul As String
	' System database (rights, cylinders) and the default log database
	Public g_SysDataLocation As String
	Public g_DefLogDataLocation As String

	' Development environment: shows detailed fail codes
	Public g_DevEnv As Boolean = False
	' Characters per printed certificate row
	Public g_MaxCharByRow As Integer = 40
	' Prefix of the certificate numbers
	Public g_CertificateGUID As String = ""
	' "No date": no cylinder expiry, no auto process scheduled
	Public g_MaxDate As Date = #12/31/9999#
	Public g_AutoProcessIn As Boolean = False
	Public g_AutoProcessTime As Date = #12/31/9999#
	' False while a command exchange is going on
	Public g_comm_ok As Boolean = True
	' Next free IDS.ID, set when the main window loads
	Public g_deviceID As Integer
	' Set when the mouse moves on a window
	Public g_ConfirmExist As Boolean = False
	' Start date of the last interval log read
	Public g_LastDates As Date
	Public dtbGasGroup As DataTable

	' Date and time text used in SQL date literals and stored texts; "\/" and "\:" keep the
	' separators whatever the culture.
	Public Const LocaleDateFormat As String = "yyyy\/MM\/dd HH\:mm\:ss"
#End Region

#Region "Types"
	''' <summary>
	''' Which kind of log header CheckDuplicate looks for: the LOG_HEAD.Types number it stands for.
	''' </summary>
	Public Enum HeaderTypeEnums
		enumHeadAlarm = 2
		enumHeadAlarmCheck = 15
		enumHeadAlarmCount = 11
		enumHeadAlarmEvent = 5
		enumHeadBenzene = 16
		enumHeadBump = 101
		enumHeadBumpTest = 10
		enumHeadBump_Auto = 5
		enumHeadCRV_Data = 13
		enumHeadCylinder = 7
		enumHeadEvent = 103
		enumHeadHistory = 3
		enumHeadInstant = 2
		enumHeadInterval = 1
		enumHeadLeakSnapShot = 13
		enumHeadManual = 3
		enumHeadManual_Bump = 102
		enumHeadMultiGas = 6
		enumHeadPower = 7
		enumHeadResposeTest = 14
		enumHeadSetting = 14
		enumHeadSnapShot = 11
		enumHeadTWAData = 16
		enumHeadTrouble = 6
		enumHeadTwa = 10
	End Enum

	''' <summary>
	''' One adsorbed gas correction: a line of AdsorbedGas.tsv (name, unit, low factor in %,
	''' boundary, high factor).
	''' </summary>
	Public Structure CorrectType
		Public GasName As String
		Public GasUnit As String
		Public LowFc As String
		Public Boundary As String
		Public HighFc As String
	End Structure

	' SENSOR_TYPE column values
	Public Enum SensorTypeEnum
		enumSensorCAT = 0
		enumSensorOXY = 1
		enumSensorTOX = 2
		enumSensorTC = 3
	End Enum

	' LogHeader's log type; LOG_TYPE_INFORMATION and DEBUG are WriteLogList's modes 1 and 2
	Public Enum EnumLogType
		SYS_WARNING = 0
		SYS_MESSEGE = 1
		SAMPLING = 2
		MARK = 3
		KEYDATAS = 4
		LOG_TYPE_INFORMATION = 1
		DEBUG = 2
	End Enum

	' GX-6000 sensor types as the detector reports them
	Public Enum EnumTYPE
		H2S = 0
		O2 = 1
		IR = 2
		VOC = 6
		NONE = 16
	End Enum

	' Process errors of a calibration or bump (PROCESS_ERR)
	Public Enum CommErrType
		INSUFFICIENT_FLOW_ERROR = -4
		COMMUNICATION_ERROR = -5
		ZERO_CALIBRATION_ERROR = -6
		CAP_FAIL_SELFTEST_ERROR = -7
	End Enum

	' PARAM.BUMP_FUNC
	Public Enum EnumONOFFAUTO
		ITEM_VAL_OFF = 0
		ITEM_VAL_ON = 1
	End Enum

	' What frmInletDeviceMap maps gases for
	Public Enum TypeColection
		BUMPTEST_MODE = 0
		CALIBRATION_MODE = 1
	End Enum

	Public Enum ErrReturn
		NoError = 0
		Err_Log_Insert = -1
	End Enum

	Public Enum Err_No
		NoError = 0
		SettingEventFileReadError = -1
	End Enum

	' Return codes of the GX-6000 exchanges
	Public Enum g_enmError
		ComErrorMismatch_5 = -5
		ComError_9 = -9
	End Enum

	Public Enum ENUM_GP_ERROR
		ENUM_CHANNEL_NOT_FOUND = 1001
	End Enum

	' CX-5 gas slots: 0 and 1 the sensors, 2 the fixed H2 entry; 15 is the body (not a gas)
	Public Enum EnumGasList
		e_H2Gas_No = 2
		e_BodyGas_No = 15
	End Enum

	' CX-5 event gas byte: channel 1 is &H71, so subtracting this gives index 0
	Public Enum GasValueEnum
		g_CH1Gas_Val = &H71
	End Enum

	' frmMain.CommandEnable argument
	Public Enum CmdID
		Done = 0
	End Enum
#End Region

#Region "Start"
	'---------------------------------------------------
	' Purpose: Start of the program: make the globals, read the settings and show the main window
	'
	' Accepts: None
	'
	' Returns: None
	'---------------------------------------------------
	<STAThread()> _
	Public Sub Main()
		Application.EnableVisualStyles()
		Application.SetCompatibleTextRenderingDefault(False)

		StartupDirectory = Application.StartupPath
		curCul = CultureInfo.CurrentUICulture.Name

		' The log folder must exist before anything writes a log line.
		If Not Directory.Exists(StartupDirectory & "\log") Then
			Directory.CreateDirectory(StartupDirectory & "\log")
		End If
		g_AppLog = New General.AppLog
		g_ClsAppMessage = New General.AppMessage()
		g_ClsOther = New General.Other
		g_ClsStringHandler = New General.StringHandler

		g_DefLogDataLocation = StartupDirectory & "\DB\Log.mdb"
		g_SysDataLocation = StartupDirectory & "\DB\System.mdb"

		Try
			'--- create the databases from the scripts on the first start ---
			OleDbCon.CreateDatabase(g_DefLogDataLocation, StartupDirectory & "\DB\Log.sql")
			OleDbCon.CreateDatabase(g_SysDataLocation, StartupDirectory & "\DB\System.sql")

			' g_Setting is assigned before ReadSetting, which writes to the global itself.
			g_Setting = New Setting(StartupDirectory & "\Setting.ini")
			If g_Setting.ReadSetting() <> 0 Then
				g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReadSetting failed: " & g_Setting.IniFileName)
				MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End If
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
			MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End Try

		' The certificate prefix stays the same from start to start: it is kept in the INI.
		Dim ini As New IniFile
		g_CertificateGUID = ini.ReadValueFromIniFile("Last", "CertificateGUID", "", g_Setting.IniFileName)
		If g_CertificateGUID = "" Then
			g_CertificateGUID = Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
			ini.WriteValueToIniFile("Last", "CertificateGUID", g_CertificateGUID, g_Setting.IniFileName)
		End If

		g_Cradles = New Cradles

		g_MainForm = New frmMain
		Application.Run(g_MainForm)
	End Sub
#End Region

#Region "Helpers"
	'---------------------------------------------------
	' Purpose: Field delimiter of the saved .csv files
	'
	' Returns: the list separator of the current culture ("," or ";")
	'---------------------------------------------------
	Public Function separater() As String
		Return CultureInfo.CurrentCulture.TextInfo.ListSeparator
	End Function

	' Texts of the station's date entry switch (Current.bravania [Automatic] DateN); the index
	' is the value the station holds.
	Private ReadOnly m_AutoTypeNames() As String = {"Off", "Bump test", "Calibration", "Alarm check"}

	'---------------------------------------------------
	' Purpose: Value of a scheduled date entry to its text
	'
	' Accepts: value: 0 off, 1 bump test, 2 calibration, 3 alarm check
	'
	' Returns: the text; "Off" for an unknown value
	'---------------------------------------------------
	Public Function AutoType(ByVal value As Integer) As String
		If value >= 0 And value < m_AutoTypeNames.Length Then
			Return m_AutoTypeNames(value)
		End If
		Return m_AutoTypeNames(0)
	End Function

	'---------------------------------------------------
	' Purpose: Text of a scheduled date entry to its value (inverse of AutoType)
	'
	' Accepts: text: the text of the entry
	'
	' Returns: its value; 0 (off) for an unknown text
	'---------------------------------------------------
	Public Function AutoTypeValue(ByVal text As String) As Integer
		For i As Integer = 0 To m_AutoTypeNames.Length - 1
			If String.Equals(Trim(text), m_AutoTypeNames(i), StringComparison.OrdinalIgnoreCase) Then
				Return i
			End If
		Next
		Return 0
	End Function

	'---------------------------------------------------
	' Purpose: Encrypt a text with a key (Triple DES, key from the MD5 of the key text)
	'
	' Accepts: plain: the text
	'          key: the key text
	'
	' Returns: the encrypted text in Base64; "" for an empty text or on error
	'---------------------------------------------------
	Public Function EncryptString(ByVal plain As String, ByVal key As String) As String
		If plain Is Nothing OrElse plain = "" Then Return ""
		Try
			Using des As TripleDES = MakeCipher(key)
				Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(plain)
				Dim enc() As Byte = des.CreateEncryptor().TransformFinalBlock(data, 0, data.Length)
				Return Convert.ToBase64String(enc)
			End Using
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
			Return ""
		End Try
	End Function

	'---------------------------------------------------
	' Purpose: Decrypt a text made by EncryptString with the same key
	'
	' Accepts: cipher: the Base64 text
	'          key: the key text
	'
	' Returns: the plain text; "" for an empty text, a wrong key or a damaged text
	'---------------------------------------------------
	Public Function DecryptString(ByVal cipher As String, ByVal key As String) As String
		If cipher Is Nothing OrElse cipher = "" Then Return ""
		Try
			Using des As TripleDES = MakeCipher(key)
				Dim data() As Byte = Convert.FromBase64String(cipher)
				Dim dec() As Byte = des.CreateDecryptor().TransformFinalBlock(data, 0, data.Length)
				Return System.Text.Encoding.UTF8.GetString(dec)
			End Using
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
			Return ""
		End Try
	End Function

	Private Function MakeCipher(ByVal key As String) As TripleDES
		Dim des As TripleDES = TripleDES.Create()
		Using hash As MD5 = MD5.Create()
			des.Key = hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
		End Using
		des.Mode = CipherMode.ECB
		des.Padding = PaddingMode.PKCS7
		Return des
	End Function

	'---------------------------------------------------
	' Purpose: Whether a sensor's gas ("Name(FSunit)" of GasNameAndUnitStr) is the gas of a gas
	'          group column
	'
	' Accepts: gas: the sensor's gas text
	'          columnName: the column name
	'
	' Returns: True when both name the same gas (case and blanks ignored)
	'---------------------------------------------------
	Public Function IsSameGas(ByVal gas As String, ByVal columnName As String) As Boolean
		If gas Is Nothing Or columnName Is Nothing Then Return False
		Return String.Equals(Replace(gas, " ", ""), Replace(columnName, " ", ""), StringComparison.OrdinalIgnoreCase)
	End Function

	'---------------------------------------------------
	' Purpose: Whether the current culture writes decimals with a comma
	'---------------------------------------------------
	Public Function DecimalComma() As Boolean
		Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = ","
	End Function

	'---------------------------------------------------
	' Purpose: Text to Single, taking "." or "," as the decimal mark whatever the culture
	'          (devices always send ".")
	'---------------------------------------------------
	Public Function CSngComma(ByVal text As String) As Single
		Return Single.Parse(Replace(Trim(text), ",", "."), NumberStyles.Float, CultureInfo.InvariantCulture)
	End Function

	'---------------------------------------------------
	' Purpose: IsNumeric that takes "." or "," as the decimal mark whatever the culture
	'---------------------------------------------------
	Public Function IsNumericComma(ByVal text As String) As Boolean
		Dim value As Single
		If text Is Nothing Then Return False
		Return Single.TryParse(Replace(Trim(text), ",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, value)
	End Function
#End Region

	'--- database helpers (getTrendFolder, delKari, UpdateCylinder, PonPoff) ---

	''' <summary>
	''' Adds to paths the trend files (.Das) of the LOG_HEAD rows a "DELETE FROM LOG_HEAD WHERE ..."
	''' statement will delete. Call it before the DELETE runs; the caller removes the files after
	''' the commit. The files lie in &lt;DataLocation without extension&gt;_Trend\&lt;serial&gt;\&lt;folder&gt;\&lt;name&gt;.Das.
	''' </summary>
	Public Sub getTrendFolder(ByVal con As OleDbCon, ByVal deleteSql As String, ByRef paths() As String)
		Dim pos As Integer = deleteSql.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase)
		If pos < 0 Then Exit Sub
		' The same FROM / WHERE as the DELETE selects the rows it will remove.
		Dim dr As System.Data.Common.DbDataReader = con.SelectSql("SELECT SERIALNO, FOLDERID, [NAMES]" & deleteSql.Substring(pos))
		Dim n As Integer
		While dr.Read()
			If dr.IsDBNull(2) OrElse dr.IsDBNull(1) OrElse CStr(dr.GetValue(2)) = "" Then Continue While
			If paths Is Nothing Then n = 0 Else n = paths.Length
			ReDim Preserve paths(n)
			paths(n) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(0)))) _
				& "\" & g_ClsOther.SwitchRL(CStr(dr.GetValue(1))) & "\" & ValideName(CStr(dr.GetValue(2))) & ".Das"
		End While
		dr.Close()
	End Sub

	''' <summary>
	''' Deletes the provisional device log (IDS TYPE = -1, written when the device was docked)
	''' with this id and its PORT, PARAM, PARAM_CX5 and TABLE_DATA rows. Runs in the caller's
	''' transaction. A device log that is not provisional is left alone, and the docked device
	''' that holds its id takes the next one from g_deviceID, so that the record the caller then
	''' writes under the device's id gets an id of its own.
	''' </summary>
	Public Sub delKari(ByVal con As OleDbCon, ByVal id As Integer)
		If con.ExecuteSql("DELETE FROM IDS WHERE ID = ? AND TYPE = -1", id) = 0 Then
			If CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM IDS WHERE ID = ?", id)) = 0 Then Exit Sub
			For i As Integer = 0 To g_Cradles.Count - 1
				If g_Cradles(i).Device IsNot Nothing AndAlso g_Cradles(i).Device.ID = id Then
					g_Cradles(i).Device.ID = g_deviceID
					g_deviceID += 1
				End If
			Next
			Exit Sub
		End If
		con.ExecuteSql("DELETE FROM PORT WHERE ID = ?", id)
		con.ExecuteSql("DELETE FROM PARAM WHERE ID = ?", id)
		con.ExecuteSql("DELETE FROM PARAM_CX5 WHERE ID = ?", id)
		con.ExecuteSql("DELETE FROM TABLE_DATA WHERE ID = ?", id)
	End Sub

	''' <summary>
	''' Refreshes the cylinders (T_CYLINDER, R_GAS; system database) from the gas, inlet and
	''' actual-gas data last read from the station (GasDBRead, InletRead, InletOnOffRead,
	''' ActualGasOnOffRead). Lot number and expiration are kept.
	''' </summary>
	Public Sub UpdateCylinder()
		If g_Cradles Is Nothing OrElse g_Cradles.Count < 1 Then Exit Sub
		Dim cradle As BaseCradle = g_Cradles(0)
		Dim con As OleDbCon = Nothing
		Try
			con = New OleDbCon(g_SysDataLocation, "", 1000, 10)
			con.BeginTrans()
			For i As Integer = 1 To 6
				Dim inlet As BaseCommunication.StructureCommandResponse48 = cradle.InletData(i)
				Dim name As String = ""
				con.ExecuteSql("DELETE FROM R_GAS WHERE CYLINDERNO = ?", i)
				If Not inlet.GI Is Nothing Then
					Dim no As Integer = 0
					For Each gi As BaseCommunication.StructureCommandResponse48.StructureRead In inlet.GI
						If Trim(gi.Name) = "" Then Continue For
						no += 1
						If name <> "" Then name &= "/"
						name &= Trim(gi.Name) & "(" & Trim(gi.Concentration) & Trim(gi.UnitStr) & ")"
						con.ExecuteSql("INSERT INTO R_GAS (CYLINDERNO, NO, SYMBOL, CONCENTRATION, UNIT) VALUES (?, ?, ?, ?, ?)", _
							i, no, Trim(gi.Name), Val(gi.Concentration), Trim(gi.UnitStr))
					Next
				End If
				Dim active As Boolean = cradle.InletIsOn(i)
				Dim actual As Boolean = cradle.ActualGasOnOffFunc AndAlso cradle.ActualGasIsOn(i)
				Dim nameValue As Object = If(name = "", CObj(DBNull.Value), name)
				If con.ExecuteSql("UPDATE T_CYLINDER SET NAME = ?, ACTIVE = ?, ACTUALGAS = ? WHERE CYLINDERNO = ?", nameValue, active, actual, i) = 0 Then
					con.ExecuteSql("INSERT INTO T_CYLINDER (CYLINDERNO, NAME, ACTIVE, ACTUALGAS) VALUES (?, ?, ?, ?)", i, nameValue, active, actual)
				End If
			Next
			con.CommitTrans()
		Catch ex As Exception
			If Not con Is Nothing Then con.RollbackTrans()
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
		Finally
			If Not con Is Nothing Then con.Disconnect()
		End Try
	End Sub

	''' <summary>
	''' Stores one entry of the cylinder list (CylinderList.ini: "name,part number,gas,concentration,
	''' unit,gas,...") in M_CYLINDER under cylinderNo, with its gases in R_GAS.
	''' </summary>
	Public Sub UpdateCylinder(ByVal cylinderNo As Integer, ByVal entry As String, ByVal expiration As Object, ByVal active As Boolean, ByVal actualGas As Boolean)
		Dim con As OleDbCon = Nothing
		Dim items() As String = Split(entry, ",")
		Dim partNo As String = If(items.Length > 1, Trim(items(1)), "")
		Dim expValue As Object = If(expiration Is Nothing, CObj(DBNull.Value), expiration)
		Try
			con = New OleDbCon(g_SysDataLocation, "", 1000, 10)
			con.BeginTrans()
			If con.ExecuteSql("UPDATE M_CYLINDER SET NAME = ?, PARTNO = ?, EXPIRATION = ?, ACTIVE = ?, ACTUALGAS = ? WHERE CYLINDERNO = ?", _
					Trim(items(0)), partNo, expValue, active, actualGas, cylinderNo) = 0 Then
				con.ExecuteSql("INSERT INTO M_CYLINDER (CYLINDERNO, NAME, PARTNO, EXPIRATION, ACTIVE, ACTUALGAS) VALUES (?, ?, ?, ?, ?, ?)", _
					cylinderNo, Trim(items(0)), partNo, expValue, active, actualGas)
			End If
			con.ExecuteSql("DELETE FROM R_GAS WHERE CYLINDERNO = ?", cylinderNo)
			Dim no As Integer = 0
			For k As Integer = 2 To items.Length - 3 Step 3
				If Trim(items(k)) = "" Then Continue For
				no += 1
				con.ExecuteSql("INSERT INTO R_GAS (CYLINDERNO, NO, SYMBOL, CONCENTRATION, UNIT) VALUES (?, ?, ?, ?, ?)", _
					cylinderNo, no, Trim(items(k)), Val(items(k + 1)), Trim(items(k + 2)))
			Next
			con.CommitTrans()
		Catch ex As Exception
			If Not con Is Nothing Then con.RollbackTrans()
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
		Finally
			If Not con Is Nothing Then con.Disconnect()
		End Try
	End Sub

	''' <summary>
	''' The power-on period of the instrument that holds logDate: startDate is the last power-on
	''' event (POWER_TYPE &lt;&gt; 0) before logDate, endDate the first power-off event (POWER_TYPE = 0)
	''' after it. Without a power-on event both are logDate; without a power-off event endDate is.
	''' </summary>
	Public Sub PonPoff(ByVal model As String, ByVal serial As String, ByVal logDate As Date, ByRef startDate As Date, ByRef endDate As Date)
		Dim con As OleDbCon = Nothing
		Dim sql As String = "SELECT p.DATES FROM LOG_HEAD h, POWER_EVENT p WHERE h.SEQNO = p.RELNO" _
			& " AND h.SERIALNO = ? AND h.TYPES = 7 AND h.MODEL = ?"
		Try
			con = New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
			Dim v As Object = con.SelectSqlScalar(sql & " AND p.DATES < ? AND p.POWER_TYPE <> 0 ORDER BY p.DATES DESC", serial, model, logDate)
			If v Is Nothing OrElse v Is DBNull.Value Then
				startDate = logDate
				endDate = logDate
				Exit Sub
			End If
			startDate = CDate(v)
			v = con.SelectSqlScalar(sql & " AND p.DATES > ? AND p.POWER_TYPE = 0 ORDER BY p.DATES", serial, model, logDate)
			If v Is Nothing OrElse v Is DBNull.Value Then endDate = logDate Else endDate = CDate(v)
		Finally
			If Not con Is Nothing Then con.Disconnect()
		End Try
	End Sub

	'--- end of database helpers ---

End Module
