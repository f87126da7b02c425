' Reads a CX5 device's settings through a fixed chain of read calls, then records the device in
' the IDS table and its child tables and logs a notice when its calibration is due or nearly due.
' Prepare_read drives this sequence. Its database step, PreInserDeviceLog, runs inside its own
' transaction, while InsertDeviceLog writes the same tables through a connection the caller
' supplies. A separate pair of methods works on a binary flash dump file. getLOGA_POINTERS loads
' one of two pointer areas into the shared fData array, and getPntAds indexes that array to
' compute a log record address and a wrap flag.
Option Strict Off
Option Explicit On

Partial Public Class CX5
	Inherits BaseDevice

	Friend Overrides Sub Prepare_read()

		' Set to False here and never changed in this method, so the read block below runs on
		' every call.
		Dim isReadSerialno As Boolean = False
        Dim tmpStr As String
        Dim ret As Integer
		Dim i As Integer
		Dim tmpDate As Date
		Dim calDate As Date

		If Not isReadSerialno Then
            ' Message068 is filled with the trimmed serial number and the cradle slave number and
            ' written to the log list before the device list is refreshed. The device therefore
            ' appears before the slower reads that follow.
            tmpStr = g_ClsStringHandler.FormatMessage( _
             g_ClsAppMessage.GetMessage("Message068"), _
             Trim(SerialNumber.Read), _
             Cradle.SlaveNo)
            g_MainForm.WriteLogList(1, tmpStr)
			g_MainForm.RefreshDeviceList()

            ' Each read returns a status, and nonzero counts as failure. A failure never stops the
            ' sequence, so every later read is still attempted.
            ret = RomNumberRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = SerialNumberRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = StationIDRead(True)
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = UserIDRead(True)
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = ManufactureNumberRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ' AllGasDataRead must run before the loop below, which builds the sensor labels from
            ' its names and units.
            ret = AllGasDataRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

			' Builds one label per sensor slot as "Name(Unit)". For example, the name CO with the
			' unit ppm gives "CO(ppm)". A slot whose name is "---" gets an empty label, and the
			' next loop keys on that empty label.
			For i = 0 To SensorCount - 1
                If AllGasData.Read.GasName(i) <> "---" Then
                    Sensor(i) = AllGasData.Read.GasName(i) & "(" & _
                                AllGasData.Read.Unit(i) & ")"
                Else
                    Sensor(i) = ""
                End If
			Next

            ' The alarm and auto-calibration reads must come before the next loop; otherwise they
            ' would overwrite the values it sets for empty slots.
            ret = FirstAlarmRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = SecondAlarmRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = STELAlarmRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = TWAAlarmRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = AutoCALDensityRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

			' For every slot with an empty label, the auto-calibration density and all four alarm
			' values are forced to -101.0F. Any value read from the device for that slot is
			' replaced.
			For i = 0 To SensorCount - 1
                If Sensor(i) = "" Then
                    m_AutoCALDensity.Read.SensorValue(i) = -101.0F
                    m_FirstAlarm.Read.SensorValue(i) = -101.0F
                    m_SecondAlarm.Read.SensorValue(i) = -101.0F
                    m_STELAlarm.Read.SensorValue(i) = -101.0F
                    m_TWAAlarm.Read.SensorValue(i) = -101.0F
                End If
			Next

            ret = SensorDateRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = CalibrationIntervalRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = CalDateDayRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = BumpDateDayRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = BumpFuncRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = BumpIntervalRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = LastCalibrationRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If

            ret = LastBumpRead
            If ret <> 0 Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                                                           g_ClsAppMessage.GetMessage("Message573"), _
                                                           Cradle.SlaveNo)
            End If
        End If

        ' Stamps the time at which the reads finished into the datetimeTmp field.
        datetimeTmp = Now

        ' PreInserDeviceLog returns -10 on failure. A nonzero result only prints a debug line, and
        ' the method carries on to reset the cradle error count and refresh the list.
        ret = PreInserDeviceLog(Me)
		If ret <> 0 Then
			Debug.WriteLine("???")
		End If
		Cradle.CradleErrorCount = 0

        g_MainForm.RefreshDeviceList()

        ' LeastCalDate returning the sentinel date on the next line skips the check. Otherwise the
        ' due date is the last calibration plus CalibrationInterval days. For example, with the
        ' last calibration on day 0, an interval of 180 and CalNoticeBefore of 30, the String518
        ' notice is logged from day 180 on. From day 150 through day 179, the String517 notice is
        ' logged instead.
        tmpDate = g_MainForm.LeastCalDate(SerialNo)
        If tmpDate <> #1/1/1900# Then
            calDate = tmpDate.AddDays(CalibrationInterval.Read)
            If calDate <= Today Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                 g_ClsAppMessage.GetMessage("Message647"), _
                 Cradle.SlaveNo, _
                 g_ClsAppMessage.GetMessage("String518"))
                g_MainForm.WriteLogList(1, tmpStr)
            ElseIf calDate.AddDays(0 - Cradle.CalNoticeBefore) <= Today Then
                tmpStr = g_ClsStringHandler.FormatMessage( _
                 g_ClsAppMessage.GetMessage("Message647"), _
                 Cradle.SlaveNo, _
                 g_ClsAppMessage.GetMessage("String517"))
                g_MainForm.WriteLogList(1, tmpStr)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reads two side bytes from the dump file and chooses the pointer area at LOGA_POINTER_SP1 or
    ''' LOGA_POINTER_SP2. It then loads LOGA_POINTER_SIZE bytes from the chosen area into the fData
    ''' field, which getPntAds reads afterwards.
    ''' </summary>
    Public Sub getLOGA_POINTERS(ByVal fpath As String)
        Dim LOGA_POINTER_ADDRESSie As Long
        Dim iFilee As Integer
        Dim LogA_Pointer_Side, LogA_Pointer_Side2 As Byte
        ' Sizing fData first makes the byte-array FileGet below read exactly LOGA_POINTER_SIZE
        ' bytes.
        ReDim fData(LOGA_POINTER_SIZE - 1)

        Try
            ' FreeFile supplies an unused file number, and the Finally block closes it even when a
            ' read throws.
            iFilee = FreeFile()
            FileOpen(iFilee, fpath, OpenMode.Binary, OpenAccess.Read)
            ' Binary-mode FileGet positions start at 1, so each offset is passed with 1 added.
            FileGet(iFilee, LogA_Pointer_Side, POINTER_SIDE + 1)
            FileGet(iFilee, LogA_Pointer_Side2, POINTER_SIDE2 + 1)
        Finally
            FileClose(iFilee)
        End Try

        ' The larger side byte selects its area, and a tie selects SP1. For example, side bytes of
        ' 5 and 4 select SP1, while 4 and 5 select SP2.
        If LogA_Pointer_Side >= LogA_Pointer_Side2 Then
            LOGA_POINTER_ADDRESSie = LOGA_POINTER_SP1
        Else
            LOGA_POINTER_ADDRESSie = LOGA_POINTER_SP2
        End If

        ' Without this override, 255 against 0 would select SP1 under the comparison above; this
        ' pair is forced to SP2.
        If LogA_Pointer_Side = 255 And LogA_Pointer_Side2 = 0 Then
            LOGA_POINTER_ADDRESSie = LOGA_POINTER_SP2
        End If

        Try
            iFilee = FreeFile()
            FileOpen(iFilee, fpath, OpenMode.Binary, OpenAccess.Read)
            ' Reads from the chosen area's offset, with 1 added for the same reason as the earlier
            ' FileGet calls.
            FileGet(iFilee, fData, LOGA_POINTER_ADDRESSie + 1)
        Finally
            FileClose(iFilee)
        End Try
    End Sub


    ''' <summary>
    ''' Calls getLOGA_POINTERS first so that fData is current for this file. Only idx values 7, 8,
    ''' 9, 10 and 12 are handled. Any other idx leaves pntAddress untouched and warpFlag False. The
    ''' address is the sector start plus the pointer byte times the record size. For example, a
    ''' pointer byte of 3 with a 16-byte record gives the sector start plus 48.
    ''' </summary>
    Public Sub getPntAds(ByVal fpath As String, ByVal idx As Integer, ByRef pntAddress As Long, ByRef warpFlag As Boolean)
        Dim flash_data() As Byte
        Dim iFilee As Integer
        ' Four bytes of the sector's last record slot are compared below.
        Dim numofBytes As Integer = 4
        ' Cleared first so that unhandled idx values and unwritten last slots both report False.
        warpFlag = False
        getLOGA_POINTERS(fpath)
        Try
            iFilee = FreeFile()
            FileOpen(iFilee, fpath, OpenMode.Binary, OpenAccess.Read)

            Select Case idx
                Case 7
                    pntAddress = PowerSectorSp + fData(idx) * LG_POWER_SZ
                    ' The last record slot starts one record size before the sector end, at sector
                    ' start plus sector size minus record size.
                    flash_data = getFlashDump(iFilee, PowerSectorSp + PowerSectorSz - LG_POWER_SZ, numofBytes)
                    ' Erased flash reads 0xFF. Four 0xFF bytes leave warpFlag False, and any other
                    ' byte sets it True, marking that the last slot holds data.
                    If (flash_data(0) = &HFF) And (flash_data(1) = &HFF) And (flash_data(2) = &HFF) And (flash_data(3) = &HFF) Then
                    Else
                        warpFlag = True
                    End If
                Case 8
                    pntAddress = CalibrationSectorSp + fData(idx) * LG_CALIBRATION_SZ
                    flash_data = getFlashDump(iFilee, CalibrationSectorSp + CalibrationSectorSz - LG_CALIBRATION_SZ, numofBytes)
                    If (flash_data(0) = &HFF) And (flash_data(1) = &HFF) And (flash_data(2) = &HFF) And (flash_data(3) = &HFF) Then
                    Else
                        warpFlag = True
                    End If
                Case 9
                    pntAddress = EventAlarmSectorSp + fData(idx) * LG_ALARM_EVENT_SZ
                    flash_data = getFlashDump(iFilee, EventAlarmSectorSp + EventAlarmSectorSz - LG_ALARM_EVENT_SZ, numofBytes)
                    If (flash_data(0) = &HFF) And (flash_data(1) = &HFF) And (flash_data(2) = &HFF) And (flash_data(3) = &HFF) Then
                    Else
                        warpFlag = True
                    End If
                Case 10
                    pntAddress = EventTroubleSectorSp + fData(idx) * LG_TROUBLE_EVENT_SZ
                    flash_data = getFlashDump(iFilee, EventTroubleSectorSp + EventTroubleSectorSz - LG_TROUBLE_EVENT_SZ, numofBytes)
                    If (flash_data(0) = &HFF) And (flash_data(1) = &HFF) And (flash_data(2) = &HFF) And (flash_data(3) = &HFF) Then
                    Else
                        warpFlag = True
                    End If
                Case 12
                    pntAddress = SettingSectorSp + fData(idx) * LG_SETTING_SZ
                    flash_data = getFlashDump(iFilee, SettingSectorSp + SettingSectorSz - LG_SETTING_SZ, numofBytes)
                    If (flash_data(0) = &HFF) And (flash_data(1) = &HFF) And (flash_data(2) = &HFF) And (flash_data(3) = &HFF) Then
                    Else
                        warpFlag = True
                    End If
            End Select

        Finally
            ' Runs whether or not a read above throws, so the file number is always released.
            FileClose(iFilee)
        End Try

    End Sub

    ''' <summary>
    ''' Opens its own connection, begins a transaction and takes the next number from g_deviceID as
    ''' the row ID. It then inserts the IDS row and the child rows and commits. On any exception
    ''' other than a thread abort, it logs the error and returns -10; otherwise the function's
    ''' result stays at the Integer default of 0.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim tmpStr As String
        Dim OleCon As General.OleDbCon = Nothing

        Try
            OleCon = New General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            OleCon.BeginTrans()
            Try
                ' newID takes the counter's value before the increment, so a counter at 41 yields
                ' row 41 and leaves 42. The increment stays in place even if a later insert fails.
                Dim newID As Integer = g_deviceID
                g_deviceID += 1
                Dim sqlTmp As String
                sqlTmp _
                    = "INSERT INTO IDS"
                sqlTmp _
                    &= " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                sqlTmp _
                    &= " VALUES ("
                sqlTmp _
                    = sqlTmp & " " & CStr(newID) & ""
                ' TYPE, STATIONID and USERID are written as -1 in this preliminary row. DATE_TIME
                ' and LOAD_DATE both take the current time.
                sqlTmp _
                    &= " ,-1 "
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(dev.Model)
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(dev.SerialNo)
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(-1)
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(-1)
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(dev.Station)
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(dev.User)
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(Now)
                sqlTmp _
                    = sqlTmp & " ," & OleCon.Val2SqlStr(Now)
                sqlTmp _
                    &= ")"
                OleCon.ExecuteSql(sqlTmp)

                ' Every child insert uses the same newID and connection, so all of them belong to
                ' the transaction begun above.
                Insert_port(newID, OleCon)
                Insert_table_data(newID, OleCon)
                Insert_param(newID, OleCon)
                Insert_param_CX5(newID, OleCon)
                InsertLastCalHist(OleCon)
                InsertLastBumpHist(OleCon)
                ' CommitTrans is reached only when every insert above completed without throwing.
                OleCon.CommitTrans()

                ' dev.ID is set only after a successful commit, so a failed run leaves the
                ' device's ID unchanged.
                dev.ID = newID

            Finally
                ' Disconnects on success and on failure alike. Clearing OleCon afterwards prevents
                ' a second disconnect.
                If Not (OleCon Is Nothing) Then
                    OleCon.Disconnect()
                    OleCon = Nothing
                End If
            End Try

        Catch ex1 As System.Threading.ThreadAbortException
            ' Do nothing

        Catch ex As Exception
            ' Writes the message and stack trace to the application log and shows Message000 in
            ' the log list before returning -10.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            tmpStr = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, tmpStr)
            Return -10
        End Try

    End Function

	''' <summary>
	''' Writes the IDS row first, then the port, calibration and bump history, parameter and table
	''' rows, all on the caller's connection. No transaction is begun here, so that is left to the
	''' caller. Returns 0 on success or -1 after logging any exception. m_ID is updated only when
	''' every insert succeeds.
	''' </summary>
	Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As Date) As Integer

        Dim nRet As Integer

		nRet = 0
		Try
			' Insert_ids must run first, because it creates the IDS row with this newID that the
			' later inserts share.
			Insert_ids(typ, newID, logOleDB, GetTime)
			Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            InsertLastBumpHist(logOleDB)
            Insert_param(newID, logOleDB)
			Insert_param_CX5(newID, logOleDB)
			Insert_table_data(newID, logOleDB)
			m_ID = newID

        Catch exp As Exception
            nRet = -1
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
        End Try

        Return nRet
    End Function

    ''' <summary>
    ''' Copies NOTE and OPERATOR from the IDS row with the latest LOAD_DATE for this serial number
    ''' into the new row. When no such row exists or a column is DBNull, each becomes an empty
    ''' string. DATE_TIME takes the device's own clock, and LOAD_DATE takes GetTime, both formatted
    ''' with LocaleDateFormat.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As Date)
        Dim oleDR As System.Data.Common.DbDataReader

        Dim note As String = ""
        Dim ope As String = ""
        Dim sqlTmp As String

		sqlTmp = "SELECT ID, NOTE, OPERATOR"
		sqlTmp = sqlTmp & " FROM IDS "
		sqlTmp = sqlTmp & " WHERE SERIALNO = " & logOleDB.Val2SqlStr(Me.SerialNo)
		sqlTmp = sqlTmp & " ORDER BY LOAD_DATE DESC "

		'もしシリアル番号を使用している場合は直前の値を読む
		oleDR = logOleDB.SelectSql(sqlTmp)
		' Only the first row is read, which the descending LOAD_DATE order makes the most recent.
		If oleDR.Read Then
			If Not oleDR.GetValue(1) Is System.DBNull.Value Then
				note = CStr(oleDR.GetValue(1))
			Else
				note = ""
			End If
			If Not oleDR.GetValue(2) Is System.DBNull.Value Then
				ope = CStr(oleDR.GetValue(2))
			Else
				ope = ""
			End If
		End If
		' The reader is closed before the insert runs on the same connection.
		oleDR.Close()

		sqlTmp = "INSERT INTO IDS ("
		sqlTmp = sqlTmp & "ID, "
		sqlTmp = sqlTmp & "TYPE, "
		sqlTmp = sqlTmp & "MODEL, "
		sqlTmp = sqlTmp & "SERIALNO, "
		sqlTmp = sqlTmp & "STATIONID, "
		sqlTmp = sqlTmp & "USERID, "
		sqlTmp = sqlTmp & "STATION, "
		sqlTmp = sqlTmp & "[USER], "
		sqlTmp = sqlTmp & "DATE_TIME, "
		sqlTmp = sqlTmp & "LOAD_DATE, "
		sqlTmp = sqlTmp & "OPERATOR, "
		sqlTmp = sqlTmp & "[NOTE], "
		sqlTmp = sqlTmp & "TREND_CYCLE, "
        sqlTmp = sqlTmp & "ROMNO, "
        sqlTmp = sqlTmp & "[SUM],"
        sqlTmp = sqlTmp & "F_SERIALNO,"

        sqlTmp = sqlTmp & "CRADLE_ROMNO, "
        sqlTmp = sqlTmp & "CRADLE_FSERIALNO,"
        sqlTmp = sqlTmp & "CRADLE_SUM, "
        sqlTmp = sqlTmp & "CRADLE_SERIALNO"

        sqlTmp = sqlTmp & ") VALUES ("
		' newID and typ are appended as bare numbers, while every other value passes through
		' Val2SqlStr.
		sqlTmp = sqlTmp & " " & newID & ""
		sqlTmp = sqlTmp & " , " & typ
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Me.Model)
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(SerialNumber.Read)    'シリアル番号
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(-1)    'ステーションＩＤ
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(-1)    'ユーザーＩＤ
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Me.Station)    '校正ステーション
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Me.User)    '操作者
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Format(DateTime.Read, LocaleDateFormat))     '日時
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Format(GetTime, LocaleDateFormat))     '日時
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(ope)
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(note)
		sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
        ' ROMNO, SUM and F_SERIALNO take the handheld device's values; the four columns after them
        ' take the cradle's equivalents.
        sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(RomNumber.Read)
        sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(SUMValue.Read)
        sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(ManufactureNumber.Read)

        ' The cradle's ROM number, manufacture number, sum value and serial number fill the
        ' CRADLE_ columns in the same order they were listed.
        sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Cradle.RomNumber.Read)
        sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Cradle.ManufactureNumber.Read)
        sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Cradle.SUMValue.Read)
        sqlTmp = sqlTmp & " ," & logOleDB.Val2SqlStr(Cradle.SerialNumber.Read)

        sqlTmp = sqlTmp & ")"
		logOleDB.ExecuteSql(sqlTmp)

	End Sub

End Class
