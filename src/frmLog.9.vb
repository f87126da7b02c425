' Fills the log detail header panel for the history entry selected in the tree and the history
' list. It first finds a log category by matching a tree node name against localized message
' texts, then reads one summary row to fill the header fields, then rebuilds a per-sensor list
' from a second query that unions up to six gas slots. The category number chosen at the start
' drives every later branch: which table is read, which header panels and buttons show, which list
' columns are created, which column ordinals are looked up and how each row is formatted. Trend
' logs also read one value per sensor from a trend data file whose path comes from the summary
' row. One database connection serves the whole refresh and is disconnected in the Finally block
' whenever it was created.
Option Strict Off
Option Explicit On
Partial Public Class frmLog
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Needs a selected node in tvwHistory and at least one selected row in lvwHistory. Without
	''' them the NodePath initializer or the SelectedItems(0) reads throw before any query runs. The
	''' category number LogType is the only state carried from the path parsing into the database
	''' and list-building stages.
	''' </summary>
	Private Sub RefreshHistoryDetail()
		Dim i As Integer
		Dim LogType As Integer
		Dim TmpStr As String
		Dim ID As Integer
		Dim FolderID As String
		Dim LogNo As String
		Dim Dsamp As Date
		Dim Model As String
		Dim objConDb As DockingPC2.General.OleDbCon
		Dim Found As Boolean = False
		' Evaluated at declaration, so a tree with no selected node fails here, before the header
		' is reset.
		Dim NodePath As String = Me.tvwHistory.SelectedNode.FullPath
		Dim adoRcv As System.Data.Common.DbDataReader
		Dim Destination As String
		Dim twaMode As Integer
		Dim sql As String
		Dim s As String
		Dim itmX As System.Windows.Forms.ListViewItem
		Dim FdIDCol, nameCol As Integer
		Dim LogFolderID, LogName, sSerial As String

		' Reader column ordinals for the sensor query. Each category looks up only the aliases its
		' own query returns, and any ordinal it does not set stays 0.
		Dim SENSORCOL, FULL_SCALECOL, DILIT_COL, UNITCOL, MINCOL, MAXCOL, FULL_LCOL, DILIT_LCOL, UNIT_LCOL, POINTCOL, POINTLCOL, CONCENTRATIONCOL, TEST_RESULTCOL, AVRCOL As Integer
		Dim BEFORE_CALCOL, AFTER_CALCOL As Integer
		Dim CHANGECOL, FACTORCOL As Integer
		Dim WARNINGCOL, ALARMCOL, MINUTESTELECOL, MINUTESTWACOL, MINCOLDATE, MAXCOLDATE, ALARM_LOFLAGCOL As Integer
		Dim LOFLAGCOL As Integer
		Dim GASNOCOL, JUDGECOL, LIFEWARNINGCOL As Integer
		Dim LUNCHBREAKCOL As Integer
		Dim StsCOL, ModeCOL As Integer
		Dim SAMPLECOUNT As Integer
		Dim INTERVAL As Integer
		Dim Line0 As String
		Dim BORDER_PIXEL As Integer
		Dim FileNo As Integer
		Dim DataSts As Integer

		' Holds the ordinal of the VALD column for categories 8, 9 and 15, stored as a Single and
		' turned back into an index with CInt where the row is read.
		Dim Val_Renamed As Single
		' After the GetData call in the category 1 branch, SnapVal supplies the reading and
		' bRead_Sensor_Detail_Snapshot supplies the flag passed on to RangeFormat.
		Dim SnapVal As Single
		Dim bRead_Sensor_Detail_Snapshot As Boolean
		Dim Pass As String
		Dim LOFLAG As Integer
		Dim FULL_L As Single
		Dim UNIT_L As String
		Dim POINT_L As Single
		Dim iCol As Short

		' Blanks the header's seven default-indexed entries and seven Alarm entries so nothing
		' from a previously shown log survives.
		For i = 0 To 6
			lhdHeader(i) = ""
			lhdHeader.Alarm(i) = ""
		Next i
		' Resets print buttons and BravaniaUsb before the category branches below may change them
		' again.
		lhdHeader.btnPrintDetail.Visible = False
		lhdHeader.btnPrint.Visible = True
		lhdHeader.BravaniaUsb = 0

		If rdbType.Checked = True Then 'the title must be retrieved from folder name because the caption bar only supports title up to 128 characters
			' The category name is the parent node here. For NodePath "A\B\C", InStrRev gives 4,
			' Substring(0, 3) gives "A\B", and Mid from the position after its last backslash
			' gives "B". A path with no backslash makes InStrRev return 0, and Substring(0, -1)
			' throws.
			TmpStr = NodePath.Substring(0, InStrRev(NodePath, "\") - 1)
			TmpStr = Mid(TmpStr, InStrRev(TmpStr, "\") + 1)
		Else
			' Uses the last path segment instead. For "A\B\C", InStrRev returns the 1-based
			' position 4, which as a 0-based Substring start points just past the backslash and
			' yields "C". With no backslash, the start is 0 and the whole path is kept.
			TmpStr = NodePath.Substring(InStrRev(NodePath, "\"))
		End If

		' Each Case calls GetMessage and compares in order, and the first match wins. A name
		' matching none of them leaves LogType at 0, so no query text is built for it below.
		Select Case TmpStr
			Case g_ClsAppMessage.GetMessage("String061")
				LogType = 4
			Case g_ClsAppMessage.GetMessage("String062")
				LogType = 1
			Case g_ClsAppMessage.GetMessage("String063")
				LogType = 2
			Case g_ClsAppMessage.GetMessage("String064")
				LogType = 6
			Case g_ClsAppMessage.GetMessage("String065") 'This type no longer existed, kept for passing if statement
				' These entries leave before any connection is opened, with the header already
				' reset above.
				Exit Sub
			Case g_ClsAppMessage.GetMessage("String233") 'This type no longer existed, kept for passing if statement
				Exit Sub
			Case g_ClsAppMessage.GetMessage("String234") 'This type no longer existed, kept for passing if statement
				Exit Sub
			Case g_ClsAppMessage.GetMessage("String066")
				LogType = 5
			Case g_ClsAppMessage.GetMessage("String069")
				LogType = 7
			Case g_ClsAppMessage.GetMessage("String070")
				LogType = 8
			Case g_ClsAppMessage.GetMessage("String080")
				LogType = 9
			Case g_ClsAppMessage.GetMessage("String238")
				LogType = 15
		End Select

		' get the selected log's ID to identify the selected log
		ID = CInt(lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text)
		' ID, FolderID, LogNo, Dsamp and Model all come from fixed column positions of the
		' selected history row, so reordering that list's columns changes what is read here.
		FolderID = lvwHistory.SelectedItems(0).SubItems(1).Text
		LogNo = lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_LOGNO_COL).Text
		Dsamp = CDate(lvwHistory.SelectedItems(0).SubItems(5).Text) ' get datetime from listview not table (faster)
		Model = lvwHistory.SelectedItems(0).SubItems(4).Text ' get model from listview not table (faster)

		' Cleared before the Try so the Finally block can tell whether the constructor succeeded
		' before calling Disconnect.
		objConDb = Nothing
		Try
			' The connection targets g_Setting.DataLocation and stays open for both the summary
			' query and the sensor query.
			objConDb = New DockingPC2.General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
			sql = ""

			' Builds the summary query for the category. Every branch aliases its date column as
			' LOG_DATE, and category 5 renames STATION and USER, so the name-based reads below
			' work for every table. ID is an Integer and is appended as its digits.
			Select Case LogType
				Case 1, 4, 7, 8, 9, 15
					sql = "SELECT"
					sql = sql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE,"
					sql = sql & " DCOUNT, [INTERVAL], FOLDERID, [NAMES], [LAST], TWATYPE"
					sql = sql & " FROM LOG_HEAD"
					sql = sql & " WHERE SEQNO = " & ID
				Case 2
					sql = "SELECT"
					sql = sql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE, RELNO"
					sql = sql & " FROM CHISTORY"
					sql = sql & " WHERE SEQNO = " & ID
				Case 12
					sql = "SELECT"
					sql = sql & " SERIALNO, STATIONID, USERID, TIMEDATE AS LOG_DATE, -1"
					sql = sql & " FROM USB"
					sql = sql & " WHERE SEQNO = " & ID
				Case 6
					sql = "SELECT"
					sql = sql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE"
					sql = sql & " FROM BUMP"
					sql = sql & " WHERE SEQNO = " & ID
				Case 13
					sql = "SELECT"
					sql = sql & " SERIALNO, STATIONID, USERID, TIMEDATE AS LOG_DATE, -1"
					sql = sql & " FROM USB"
					sql = sql & " WHERE SEQNO = " & ID
				Case 5
					sql = "SELECT"
					sql = sql & " SERIALNO, STATION AS STATIONID, USER AS USERID, LOAD_DATE AS LOG_DATE, [NOTE], OPERATOR"
					sql = sql & " FROM IDS "
					sql = sql & " WHERE ID = " & ID
			End Select

			' Chooses the caption of the date field by category. Categories 4 and 7 share one text
			' because they show a start-to-end range below.
			If LogType = 1 Then
				lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String106")
			ElseIf LogType = 4 Or LogType = 7 Then
				lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String107")
			ElseIf LogType = LVM_HISTORY_LOGNO_COL Or LogType = 13 Or LogType = 2 Or LogType = 6 Or LogType = 8 Or LogType = 9 Or LogType = 15 Then
				lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String108")
			Else
				lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String068")
			End If

			' Runs the summary query; the reader stays open until the category branches below have
			' taken what they need.
			adoRcv = objConDb.SelectSql(sql)

			twaMode = 0
			' Moves to the summary row that every GetValue call below reads from.
			adoRcv.Read()
			Destination = ""
			' Only category 1 needs the trend file path, and it is used per sensor in the list
			' loop further down.
			If LogType = 1 Then
				' get FolderID from Data file
				FdIDCol = adoRcv.GetOrdinal("FOLDERID")
				nameCol = adoRcv.GetOrdinal("NAMES")
				LogFolderID = adoRcv.GetValue(FdIDCol)
				LogName = adoRcv.GetValue(nameCol)
				sSerial = adoRcv.GetValue(adoRcv.GetOrdinal("SERIALNO"))
				' The path is the result of GetMainFileName on the data location, followed by
				' "_Trend\", the trimmed and ValideName-processed serial, the SwitchRL result of
				' FOLDERID, and the ValideName-processed NAMES value with ".Das" added. For serial
				' S, folder F and name N this gives <main>_Trend\S\<SwitchRL(F)>\N.Das.
				Destination = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(sSerial)) & "\" & g_ClsOther.SwitchRL(LogFolderID) & "\" & ValideName(LogName) & ".Das"
			End If

			lhdHeader.txtSerialNo.Text = adoRcv.GetValue(adoRcv.GetOrdinal("SERIALNO"))
			' Station and user pass through DBNull2NullStr, so a database null still yields text
			' for the boxes.
			lhdHeader.txtStationID.Text = g_ClsStringHandler.DBNull2NullStr(adoRcv.GetValue(adoRcv.GetOrdinal("STATIONID")))
			lhdHeader.txtUserID.Text = g_ClsStringHandler.DBNull2NullStr(adoRcv.GetValue(adoRcv.GetOrdinal("USERID")))

			' Categories 4 and 7 select the LAST column, so only they can show a range. Other
			' categories show the single LOG_DATE in general date format.
			If LogType = 4 Or LogType = 7 Then
				' LAST equal to the sentinel date literal means no end time was stored, and the
				' range is left open after " to ".
				If adoRcv.GetValue(adoRcv.GetOrdinal("LAST")) <> #1/1/1900# Then
					lhdHeader.txtDateTime.Text = Format(adoRcv.GetValue(adoRcv.GetOrdinal("LOG_DATE")), "G") & " to " & Format(adoRcv.GetValue(adoRcv.GetOrdinal("LAST")), "G")
				Else
					lhdHeader.txtDateTime.Text = Format(adoRcv.GetValue(adoRcv.GetOrdinal("LOG_DATE")), "G") & " to "
				End If
			Else
				lhdHeader.txtDateTime.Text = Format(adoRcv.GetValue(adoRcv.GetOrdinal("LOG_DATE")), "G")
			End If

			' Sets which header panels, buttons and list or memo are visible per category. The
			' header's own LogType is set to 2, 3, 5, 4, 0 and 1 for categories 7, 8, 15, 9, 2 and
			' 6; categories 1, 4 and 5 leave it unchanged.
			Select Case LogType
				Case 1, 4
					lhdHeader.pnlOperator.Visible = False
					lhdHeader.pnlPrint.Visible = False
					lhdHeader.pnlHistoryDetailTrend.Visible = True

					lhdHeader.lblSampleInterval.Text = g_ClsAppMessage.GetMessage("String113")
					' DCOUNT and INTERVAL are stored as text here, and the category 1 sensor
					' branch reads them back from these boxes with CInt. They must be filled
					' first.
					lhdHeader.txtSampleCount.Text = CStr(adoRcv.GetValue(adoRcv.GetOrdinal("DCOUNT"))) 'their default value is 0
					lhdHeader.lblSampleCount.Visible = True
					lhdHeader.txtSampleCount.Visible = True
					lhdHeader.txtSampleInterval.Text = CStr(adoRcv.GetValue(adoRcv.GetOrdinal("INTERVAL"))) 'their default value is 0
					lhdHeader.txtMemo.Visible = False
					lhdHeader.lvwSensor.Visible = True
					' A null TWATYPE becomes 0. Only the value 1 switches the last list column
					' caption to String024 in categories 1 and 4; any other value uses String044.
					twaMode = g_ClsStringHandler.DBNull2Zero(adoRcv.GetValue(adoRcv.GetOrdinal("TWATYPE")))

				Case 7
					lhdHeader.pnlOperator.Visible = False
					lhdHeader.pnlPrint.Visible = True
					lhdHeader.btnPrint.Enabled = True
					lhdHeader.btnCertificate.Visible = False

					' Category 7 keeps the trend panel but hides the sample count, showing only
					' the interval under the String110 caption.
					lhdHeader.LogType = 2

					lhdHeader.pnlHistoryDetailTrend.Visible = True

					lhdHeader.lblSampleCount.Visible = False
					lhdHeader.txtSampleCount.Visible = False
					lhdHeader.lblSampleInterval.Text = g_ClsAppMessage.GetMessage("String110")
					lhdHeader.txtSampleInterval.Text = CStr(adoRcv.GetValue(adoRcv.GetOrdinal("INTERVAL"))) 'their default value is 0
					lhdHeader.txtMemo.Visible = False
					lhdHeader.lvwSensor.Visible = True

				Case 8
					lhdHeader.pnlOperator.Visible = False
					lhdHeader.pnlPrint.Visible = True
					lhdHeader.btnPrint.Enabled = True

					lhdHeader.btnCertificate.Visible = False
					lhdHeader.LogType = 3
					' Categories 8, 9 and 15 share this layout and differ only in the header
					' LogType value and in the list columns built later.
					lhdHeader.pnlHistoryDetailTrend.Visible = False
					lhdHeader.txtMemo.Visible = False
					lhdHeader.lvwSensor.Visible = True

				Case 15
					lhdHeader.pnlOperator.Visible = False
					lhdHeader.pnlPrint.Visible = True
					lhdHeader.btnPrint.Enabled = True

					lhdHeader.btnCertificate.Visible = False
					lhdHeader.LogType = 5
					lhdHeader.pnlHistoryDetailTrend.Visible = False
					lhdHeader.txtMemo.Visible = False
					lhdHeader.lvwSensor.Visible = True

				Case 9
					lhdHeader.pnlOperator.Visible = False
					lhdHeader.pnlPrint.Visible = True
					lhdHeader.btnPrint.Enabled = True

					lhdHeader.btnCertificate.Visible = False
					lhdHeader.LogType = 4
					lhdHeader.pnlHistoryDetailTrend.Visible = False
					lhdHeader.txtMemo.Visible = False
					lhdHeader.lvwSensor.Visible = True

				Case 2
					lhdHeader.pnlOperator.Visible = False

					lhdHeader.pnlHistoryDetailTrend.Visible = False
					lhdHeader.pnlPrint.Visible = True
					lhdHeader.btnPrint.Enabled = True
					' The certificate button is shown but disabled here. It is enabled only after
					' the sensor loop finds no failed rows.
					lhdHeader.btnCertificate.Visible = True
					lhdHeader.LogType = 0
					lhdHeader.txtMemo.Visible = False
					lhdHeader.lvwSensor.Visible = True
					lhdHeader.btnCertificate.Enabled = False
					' RELNO comes from the CHISTORY summary row, and SEQNO is the selected ID.
					' Both are handed to the header together.
					lhdHeader.RELNO = CInt(adoRcv.GetValue(adoRcv.GetOrdinal("RELNO")))
					lhdHeader.SEQNO = ID

				Case 6
					lhdHeader.pnlOperator.Visible = False

					lhdHeader.pnlHistoryDetailTrend.Visible = False
					lhdHeader.pnlPrint.Visible = True
					lhdHeader.btnPrint.Enabled = True

					lhdHeader.btnCertificate.Visible = False
					lhdHeader.LogType = 1
					lhdHeader.txtMemo.Visible = False
					lhdHeader.lvwSensor.Visible = True

				Case 5
					' Category 5 shows the operator panel and a memo instead of the sensor list,
					' and it never reaches the sensor query.
					lhdHeader.pnlPrint.Visible = False

					lhdHeader.pnlHistoryDetailTrend.Visible = False
					lhdHeader.pnlOperator.Visible = True

					lhdHeader.txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(adoRcv.GetValue(adoRcv.GetOrdinal("OPERATOR")))

					s = g_ClsStringHandler.DBNull2NullStr(adoRcv.GetValue(adoRcv.GetOrdinal("NOTE")))
					' The reader is closed here, after OPERATOR and NOTE are read and before the
					' list is rebuilt. The shared Close after End Select then runs on the already
					' closed reader.
					adoRcv.Close()

					lhdHeader.lvwSensor.Clear()
					' Gives the hidden list a single column so it is not left with another
					' category's columns.
					lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String067"), 500, HorizontalAlignment.Center)

					lhdHeader.txtMemo.Visible = True
					lhdHeader.lvwSensor.Visible = False

					lhdHeader.txtMemo.Text = s

			End Select

			' Ends the summary reader before the same connection runs the sensor query.
			adoRcv.Close()

			' Every category except 5 builds a sensor list. A category with no branch in the
			' Select below keeps the previous query text in sql.
			If LogType <> 5 Then
				Select Case LogType

					' One SELECT per gas slot 1 to 6 is joined with UNION ALL. Each part returns a
					' row only if that slot's ENABLE column is nonzero, and the literal slot
					' number is returned as GASNO. For example, with slots 1 and 3 enabled the
					' result has two rows, GASNO 1 then 3.
					Case 4, 7
						Line0 = "" : sql = ""
						For i = 1 To 6
							' Line0 is empty for the first part and " UNION ALL " afterwards, so
							' the separator appears only between parts.
							sql = sql & Line0
							sql = sql & "SELECT"
							sql = sql & " GAS" & i & "NAME AS SENSOR ,"
							sql = sql & " GAS" & i & "FULL AS FULLSCALE ,"
							sql = sql & " GAS" & i & "DESIT AS DIGIT ,"
							sql = sql & " GAS" & i & "POINT AS POINT ,"
							sql = sql & " GAS" & i & "UNIT AS UNIT ,"
							sql = sql & " GAS" & i & "AVR AS AVR ,"
							sql = sql & " GAS" & i & "MAX AS MAXVAL ,"
							sql = sql & " GAS" & i & "MIN AS MINVAL ,"
							sql = sql & " GAS" & i & "WARNING AS WARNING ,"
							sql = sql & " GAS" & i & "ALARM AS ALARM ,"
							sql = sql & " GAS" & i & "TWA AS TWA ,"
							sql = sql & " GAS" & i & "STEL AS STEL ,"
							sql = sql & " GAS" & i & "MAXDATE AS MAXDATE ,"
							sql = sql & " GAS" & i & "MINDATE AS MINDATE ,"
							sql = sql & " GAS" & i & "RATIO AS RATIO ,"
							sql = sql & " GAS" & i & "LOFLAG AS LOFLAG ,"
							sql = sql & " GAS" & i & "FULL_L AS FULL_L ,"
							sql = sql & " GAS" & i & "DESIT_L AS DESIT_L ,"
							sql = sql & " GAS" & i & "POINT_L AS POINT_L ,"
							sql = sql & " GAS" & i & "UNIT_L AS UNIT_L ,"
							sql = sql & " GAS" & i & "CHANGE AS CHANGE ,"
							sql = sql & " GAS" & i & "FACTOR AS FACTOR ,"
							sql = sql & i & " AS GASNO"
							sql = sql & " FROM LOG_HEAD"
							' The trailing space after "<> 0" is what separates the last WHERE
							' from the ORDER BY appended after the loop.
							sql = sql & " WHERE SEQNO = " & ID & " AND GAS" & i & "ENABLE <> 0 "
							Line0 = " UNION ALL "
						Next i
						' ORDER BY on the GASNO alias keeps the list rows in slot order no matter
						' how the union returns them.
						sql = sql & "ORDER BY GASNO"
					' Category 8 reads the sensor readings and STS from SNAPSHOT and the low-range
					' settings from the LOG_HEAD row the snapshot points to through RELNO.
					Case 8
						Line0 = "" : sql = ""
						For i = 1 To 6
							sql = sql & Line0
							sql = sql & "SELECT"
							sql = sql & " s.GAS" & i & "NAME AS SENSOR ,"
							sql = sql & " s.GAS" & i & "FULL AS FULLSCALE ,"
							sql = sql & " s.GAS" & i & "DESIT AS DIGIT ,"
							sql = sql & " s.GAS" & i & "POINT AS POINT ,"
							sql = sql & " s.GAS" & i & "UNIT AS UNIT ,"
							sql = sql & " s.GAS" & i & "ENABLE AS ENABLE ,"
							sql = sql & " s.GAS" & i & "VAL AS VALD ,"
							sql = sql & " s.GAS" & i & "STS AS STS ,"
							sql = sql & " h.GAS" & i & "FULL_L AS FULL_L ,"
							sql = sql & " h.GAS" & i & "DESIT_L AS DESIT_L ,"
							sql = sql & " h.GAS" & i & "POINT_L AS POINT_L ,"
							sql = sql & " h.GAS" & i & "UNIT_L AS UNIT_L ,"
							sql = sql & " h.GAS" & i & "CHANGE AS CHANGE ,"
							sql = sql & " h.GAS" & i & "FACTOR AS FACTOR ,"
							sql = sql & i & " AS GASNO"
							sql = sql & " FROM SNAPSHOT s, LOG_HEAD h"
							' Here the selected ID is matched against the snapshot's RELNO, so
							' every snapshot row linked to that log head is returned.
							sql = sql & " WHERE s.RELNO = h.SEQNO AND s.RELNO = " & ID & " AND s.GAS" & i & "ENABLE <> 0 "
							Line0 = " UNION ALL "
						Next i
						sql = sql & "ORDER BY GASNO"
					' Category 15 builds exactly the same SNAPSHOT query as category 8; the two
					' differ only in the columns and formatting below.
					Case 15
						Line0 = "" : sql = ""
						For i = 1 To 6
							sql = sql & Line0
							sql = sql & "SELECT"
							sql = sql & " s.GAS" & i & "NAME AS SENSOR ,"
							sql = sql & " s.GAS" & i & "FULL AS FULLSCALE ,"
							sql = sql & " s.GAS" & i & "DESIT AS DIGIT ,"
							sql = sql & " s.GAS" & i & "POINT AS POINT ,"
							sql = sql & " s.GAS" & i & "UNIT AS UNIT ,"
							sql = sql & " s.GAS" & i & "ENABLE AS ENABLE ,"
							sql = sql & " s.GAS" & i & "VAL AS VALD ,"
							sql = sql & " s.GAS" & i & "STS AS STS ,"
							sql = sql & " h.GAS" & i & "FULL_L AS FULL_L ,"
							sql = sql & " h.GAS" & i & "DESIT_L AS DESIT_L ,"
							sql = sql & " h.GAS" & i & "POINT_L AS POINT_L ,"
							sql = sql & " h.GAS" & i & "UNIT_L AS UNIT_L ,"
							sql = sql & " h.GAS" & i & "CHANGE AS CHANGE ,"
							sql = sql & " h.GAS" & i & "FACTOR AS FACTOR ,"
							sql = sql & i & " AS GASNO"
							sql = sql & " FROM SNAPSHOT s, LOG_HEAD h"
							sql = sql & " WHERE s.RELNO = h.SEQNO AND s.RELNO = " & ID & " AND s.GAS" & i & "ENABLE <> 0 "
							Line0 = " UNION ALL "
						Next i
						sql = sql & "ORDER BY GASNO"
					' Category 9 reads from LEAK and also returns its MODE column, which is shown
					' as the third list column.
					Case 9
						Line0 = "" : sql = ""
						For i = 1 To 6
							sql = sql & Line0
							sql = sql & "SELECT"
							sql = sql & " s.GAS" & i & "NAME AS SENSOR ,"
							sql = sql & " s.GAS" & i & "FULL AS FULLSCALE ,"
							sql = sql & " s.GAS" & i & "DESIT AS DIGIT ,"
							sql = sql & " s.GAS" & i & "POINT AS POINT ,"
							sql = sql & " s.GAS" & i & "UNIT AS UNIT ,"
							sql = sql & " s.GAS" & i & "ENABLE AS ENABLE ,"
							sql = sql & " s.GAS" & i & "VAL AS VALD ,"
							sql = sql & " s.GAS" & i & "STS AS STS ,"
							sql = sql & " h.GAS" & i & "FULL_L AS FULL_L ,"
							sql = sql & " h.GAS" & i & "DESIT_L AS DESIT_L ,"
							sql = sql & " h.GAS" & i & "POINT_L AS POINT_L ,"
							sql = sql & " h.GAS" & i & "UNIT_L AS UNIT_L ,"
							sql = sql & " h.GAS" & i & "CHANGE AS CHANGE ,"
							sql = sql & " h.GAS" & i & "FACTOR AS FACTOR ,"
							sql = sql & " s.MODE ,"
							sql = sql & i & " AS GASNO"
							sql = sql & " FROM LEAK s, LOG_HEAD h"
							sql = sql & " WHERE s.RELNO = h.SEQNO AND s.RELNO = " & ID & " AND s.GAS" & i & "ENABLE <> 0 "
							Line0 = " UNION ALL "
						Next i
						sql = sql & "ORDER BY GASNO"

					' Reads back the texts filled from DCOUNT and INTERVAL in the summary step.
					' CInt throws if those boxes do not hold numbers.
					Case 1
						SAMPLECOUNT = CInt(lhdHeader.txtSampleCount.Text)
						INTERVAL = CInt(lhdHeader.txtSampleInterval.Text)
						Line0 = "" : sql = ""
						For i = 1 To 6
							sql = sql & Line0
							sql = sql & "SELECT"
							sql = sql & " GAS" & i & "NAME AS SENSOR ,"
							sql = sql & " GAS" & i & "FULL AS FULLSCALE ,"
							sql = sql & " GAS" & i & "DESIT AS DIGIT ,"
							sql = sql & " GAS" & i & "POINT AS POINT ,"
							sql = sql & " GAS" & i & "UNIT AS UNIT ,"
							sql = sql & " GAS" & i & "WARNING AS WARNING ,"
							sql = sql & " GAS" & i & "ALARM AS ALARM ,"
							sql = sql & " GAS" & i & "TWA AS TWA ,"
							sql = sql & " GAS" & i & "STEL AS STEL ,"
							sql = sql & " GAS" & i & "RATIO AS RATIO ,"
							sql = sql & " GAS" & i & "LOFLAG AS LOFLAG ,"
							sql = sql & " GAS" & i & "FULL_L AS FULL_L ,"
							sql = sql & " GAS" & i & "DESIT_L AS DESIT_L ,"
							sql = sql & " GAS" & i & "POINT_L AS POINT_L ,"
							sql = sql & " GAS" & i & "UNIT_L AS UNIT_L ,"
							sql = sql & " GAS" & i & "CHANGE AS CHANGE ,"
							sql = sql & " GAS" & i & "FACTOR AS FACTOR ,"
							sql = sql & i & " AS GASNO"
							sql = sql & " FROM LOG_HEAD"
							sql = sql & " WHERE SEQNO = " & ID & " AND GAS" & i & "ENABLE <> 0 "
							Line0 = " UNION ALL "
						Next i
						sql = sql & "ORDER BY GASNO"
					' Category 2 joins each CHISTORY row to its LOG_HEAD row. Warning, alarm and
					' the alarm low-range flag come from LOG_HEAD, and readings, judge and life
					' warning come from CHISTORY.
					Case 2
						Line0 = "" : sql = ""
						For i = 1 To 6
							sql = sql & Line0
							sql = sql & "SELECT"
							sql = sql & " c.GAS" & i & "NAME AS SENSOR ,"
							sql = sql & " c.GAS" & i & "FULL AS FULLSCALE ,"
							sql = sql & " c.GAS" & i & "DESIT AS DIGIT ,"
							sql = sql & " c.GAS" & i & "POINT AS POINT ,"
							sql = sql & " c.GAS" & i & "UNIT AS UNIT ,"
							sql = sql & " c.GAS" & i & "RATIO AS RATIO ,"
							sql = sql & " c.GAS" & i & "BEFORE AS BEFORE_CAL ,"
							sql = sql & " c.GAS" & i & "AFTER AS AFTER_CAL ,"
							sql = sql & i & " AS GASNO ,"
							sql = sql & " c.GAS" & i & "LOFLAG AS LOFLAG ,"
							sql = sql & " c.GAS" & i & "FULL_L AS FULL_L ,"
							sql = sql & " c.GAS" & i & "DESIT_L AS DESIT_L ,"
							sql = sql & " c.GAS" & i & "POINT_L AS POINT_L ,"
							sql = sql & " c.GAS" & i & "UNIT_L AS UNIT_L ,"
							sql = sql & " c.GAS" & i & "CHANGE AS CHANGE ,"
							sql = sql & " c.GAS" & i & "FACTOR AS FACTOR ,"
							sql = sql & " c.LUNCHBREAK,"
							sql = sql & " c.PROCESS_ERR,"
							sql = sql & " h.GAS" & i & "LOFLAG AS ALARM_LOFLAG ,"
							sql = sql & " h.GAS" & i & "WARNING AS WARNING ,"
							sql = sql & " h.GAS" & i & "ALARM AS ALARM, "
							sql = sql & " c.GAS" & i & "JUDGE AS JUDGE, "
							sql = sql & " c.GAS" & i & "LIFEWARNING AS LIFEWARNING "
							sql = sql & " FROM CHISTORY c, LOG_HEAD h"
							' Slots whose BEFORE value is -101 are dropped, and gas rows appear
							' only when PROCESS_ERR is 0.
							sql = sql & " WHERE c.RELNO = h.SEQNO AND c.SEQNO = " & ID & " AND c.GAS" & i & "ENABLE <> 0 AND GAS" & i & "BEFORE <>" & -101 & " AND PROCESS_ERR = 0 "
							Line0 = " UNION ALL "
						Next i
						' A separator is added because one extra part follows the slot parts.
						sql = sql & Line0

						' The extra part returns a single row only when PROCESS_ERR is negative.
						' That error code is carried in the FULLSCALE alias and GASNO is 0, so
						' ORDER BY puts it first. Since gas rows need PROCESS_ERR = 0, a record
						' yields either gas rows or this row, and a positive PROCESS_ERR yields
						' neither.
						sql = sql & "SELECT"
						sql = sql & " '' AS SENSOR,"
						'cal failed error code as full scale
						sql = sql & " PROCESS_ERR AS FULLSCALE,"
						sql = sql & " '' AS DIGIT ,"
						sql = sql & " '' AS POINT ,"
						sql = sql & " '' AS UNIT ,"
						sql = sql & " '' AS RATIO ,"
						sql = sql & " '' AS BEFORE_CAL ,"
						sql = sql & " '' AS AFTER_CAL ,"
						' Every alias and column position must match the slot parts above, because
						' UNION ALL matches columns by position.
						sql = sql & " 0 AS GASNO,"
						sql = sql & " 0 AS  LOFLAG ,"
						sql = sql & " 0 AS  FULL_L ,"
						sql = sql & " 0 AS  DESIT_L ,"
						sql = sql & " 0 AS  POINT_L ,"
						sql = sql & " 0 AS  UNIT_L ,"
						sql = sql & " 0 AS  CHANGE ,"
						sql = sql & " 0 AS  FACTOR ,"
						sql = sql & " LUNCHBREAK,"
						sql = sql & " 0 AS PROCESS_ERR,"
						sql = sql & " 0 AS ALARM_LOFLAG ,"
						sql = sql & " 0 AS WARNING ,"
						sql = sql & " 0 AS ALARM, "
						sql = sql & " '' AS JUDGE, "
						sql = sql & " -1 AS LIFEWARNING "
						sql = sql & " FROM CHISTORY"
						sql = sql & " WHERE SEQNO = " & ID & " AND PROCESS_ERR < 0 "
						sql = sql & "ORDER BY GASNO"
					' Bump logs follow the same pattern as category 2 but read only BUMP.
					' GASiBEFORE is exposed as CONCENTRATION and GASiAFTER as TEST_RESULT.
					Case 6
						Line0 = "" : sql = ""
						For i = 1 To 6
							sql = sql & Line0
							sql = sql & "SELECT"
							sql = sql & " GAS" & i & "NAME AS SENSOR ,"
							sql = sql & " GAS" & i & "FULL AS FULLSCALE ,"
							sql = sql & " GAS" & i & "DESIT AS DIGIT ,"
							sql = sql & " GAS" & i & "POINT AS POINT ,"
							sql = sql & " GAS" & i & "UNIT AS UNIT ,"
							sql = sql & " GAS" & i & "RATIO AS RATIO ,"
							sql = sql & " GAS" & i & "BEFORE AS CONCENTRATION ,"
							sql = sql & " GAS" & i & "AFTER AS TEST_RESULT ,"
							sql = sql & i & " AS GASNO ,"
							sql = sql & " GAS" & i & "LOFLAG AS LOFLAG ,"
							sql = sql & " GAS" & i & "FULL_L AS FULL_L ,"
							sql = sql & " GAS" & i & "DESIT_L AS DESIT_L ,"
							sql = sql & " GAS" & i & "POINT_L AS POINT_L ,"
							sql = sql & " GAS" & i & "UNIT_L AS UNIT_L ,"
							sql = sql & " GAS" & i & "CHANGE AS CHANGE ,"
							sql = sql & " GAS" & i & "FACTOR AS FACTOR ,"
							sql = sql & " GAS" & i & "JUDGE AS JUDGE "

							sql = sql & " FROM BUMP"
							sql = sql & " WHERE SEQNO = " & ID & " AND GAS" & i & "ENABLE <> 0 AND GAS" & i & "BEFORE <>" & -101 & " AND PROCESS_ERR = 0 "
							Line0 = " UNION ALL "
						Next i
						' Same error-row scheme as category 2: a negative PROCESS_ERR gives one
						' row with GASNO 0, and that code is carried in FULLSCALE.
						sql = sql & Line0

						sql = sql & "SELECT"
						sql = sql & " '' AS SENSOR,"
						'cal failed error code as full scale
						sql = sql & " PROCESS_ERR AS FULLSCALE,"
						sql = sql & " '' AS DIGIT ,"
						sql = sql & " '' AS POINT ,"
						sql = sql & " '' AS UNIT ,"
						sql = sql & " '' AS RATIO ,"
						sql = sql & " '' AS CONCENTRATION ,"
						sql = sql & " '' AS TEST_RESULT ,"
						sql = sql & " 0 AS GASNO,"
						sql = sql & " 0 AS  LOFLAG ,"
						sql = sql & " 0 AS  FULL_L ,"
						sql = sql & " 0 AS  DESIT_L ,"
						sql = sql & " 0 AS  POINT_L ,"
						sql = sql & " 0 AS  UNIT_L ,"
						sql = sql & " 0 AS  CHANGE ,"
						sql = sql & " 0 AS  FACTOR ,"
						sql = sql & " '' AS JUDGE "
						sql = sql & " FROM BUMP"
						sql = sql & " WHERE SEQNO = " & ID & " AND PROCESS_ERR < 0 "
						sql = sql & "ORDER BY GASNO"

				End Select

				' Runs the sensor query on the still-open connection; the summary reader has
				' already been closed.
				adoRcv = objConDb.SelectSql(sql)

				' Clear removes both the columns and the items, so each category builds its own
				' header row from scratch.
				lhdHeader.lvwSensor.Clear()
				' These four aliases exist in every sensor query, so their ordinals are taken
				' before the category split.
				SENSORCOL = adoRcv.GetOrdinal("SENSOR")
				UNITCOL = adoRcv.GetOrdinal("UNIT")
				DILIT_COL = adoRcv.GetOrdinal("DIGIT")
				POINTCOL = adoRcv.GetOrdinal("POINT")
				Dim intListView_Width_ColSens As Short
				Dim intListView_Width_ColBumpCal As Short
				Dim intListView_Width_ColCheck As Short
				Dim intListView_Width_ColLeek As Short
				Select Case LogType
					Case 4, 7
						' Provisional width of one sixth of the header control. For a width of
						' 1210 this is 1210 / 6.05 = 200. The autosize pass at the end replaces
						' every width.
						intListView_Width_ColSens = CShort(lhdHeader.Width / 6.05)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String081"), intListView_Width_ColSens, HorizontalAlignment.Left)
						' Only category 4 has the average column. Its list runs name, average,
						' min, max, min date, max date, warning, alarm, STEL, TWA, while category
						' 7 gets only name, min, max and the two dates.
						If LogType = 4 Then
							lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String082"), intListView_Width_ColSens, HorizontalAlignment.Center)
						End If
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String083"), intListView_Width_ColSens, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String084"), intListView_Width_ColSens, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String085"), intListView_Width_ColSens, HorizontalAlignment.Left)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String086"), intListView_Width_ColSens, HorizontalAlignment.Left)

						If LogType = 4 Then
							lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String183"), intListView_Width_ColSens, HorizontalAlignment.Center)
							lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String184"), intListView_Width_ColSens, HorizontalAlignment.Center)
							lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String045"), intListView_Width_ColSens, HorizontalAlignment.Center)
							' The caption of the last column follows the TWATYPE read from the
							' summary row.
							If twaMode = 1 Then
								lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String024"), intListView_Width_ColSens, HorizontalAlignment.Center)
							Else
								lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String044"), intListView_Width_ColSens, HorizontalAlignment.Center)
							End If

						End If

						' Categories 4 and 7 share one query shape, so the same ordinals serve
						' both.
						AVRCOL = adoRcv.GetOrdinal("AVR")
						MINCOL = adoRcv.GetOrdinal("MINVAL")
						MAXCOL = adoRcv.GetOrdinal("MAXVAL")
						MINCOLDATE = adoRcv.GetOrdinal("MINDATE")
						MAXCOLDATE = adoRcv.GetOrdinal("MAXDATE")
						WARNINGCOL = adoRcv.GetOrdinal("WARNING")
						ALARMCOL = adoRcv.GetOrdinal("ALARM")
						MINUTESTELECOL = adoRcv.GetOrdinal("STEL")
						MINUTESTWACOL = adoRcv.GetOrdinal("TWA")
						FULL_SCALECOL = adoRcv.GetOrdinal("FULLSCALE")
						LOFLAGCOL = adoRcv.GetOrdinal("LOFLAG")
						FULL_LCOL = adoRcv.GetOrdinal("FULL_L")
						DILIT_LCOL = adoRcv.GetOrdinal("DESIT_L")
						POINTLCOL = adoRcv.GetOrdinal("POINT_L")
						UNIT_LCOL = adoRcv.GetOrdinal("UNIT_L")
						CHANGECOL = adoRcv.GetOrdinal("CHANGE")
						FACTORCOL = adoRcv.GetOrdinal("FACTOR")
						GASNOCOL = adoRcv.GetOrdinal("GASNO")

					' Category 1 columns: sensor, the value read from the trend file, warning,
					' alarm, STEL and TWA.
					Case 1
						intListView_Width_ColCheck = CShort(lhdHeader.Width / 6.05)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String181"), intListView_Width_ColCheck, HorizontalAlignment.Left)

						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String185"), intListView_Width_ColCheck, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String183"), intListView_Width_ColCheck, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String184"), intListView_Width_ColCheck, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String045"), intListView_Width_ColCheck, HorizontalAlignment.Center)
						If twaMode = 1 Then
							lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String024"), intListView_Width_ColCheck, HorizontalAlignment.Center)
						Else
							lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String044"), intListView_Width_ColCheck, HorizontalAlignment.Center)
						End If
						FULL_SCALECOL = adoRcv.GetOrdinal("FULLSCALE")
						WARNINGCOL = adoRcv.GetOrdinal("WARNING")
						ALARMCOL = adoRcv.GetOrdinal("ALARM")
						MINUTESTELECOL = adoRcv.GetOrdinal("STEL")
						MINUTESTWACOL = adoRcv.GetOrdinal("TWA")
						LOFLAGCOL = adoRcv.GetOrdinal("LOFLAG")
						FULL_LCOL = adoRcv.GetOrdinal("FULL_L")
						DILIT_LCOL = adoRcv.GetOrdinal("DESIT_L")
						POINTLCOL = adoRcv.GetOrdinal("POINT_L")
						UNIT_LCOL = adoRcv.GetOrdinal("UNIT_L")
						CHANGECOL = adoRcv.GetOrdinal("CHANGE")
						FACTORCOL = adoRcv.GetOrdinal("FACTOR")
						GASNOCOL = adoRcv.GetOrdinal("GASNO")

					' Category 2 shows sensor, before-calibration value, after-calibration value
					' and result. The loop also appends warning and alarm subitems after these
					' four.
					Case 2
						intListView_Width_ColBumpCal = CShort(lhdHeader.Width / 4.05)

						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String091"), intListView_Width_ColBumpCal, HorizontalAlignment.Left)

						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String092"), intListView_Width_ColBumpCal, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String093"), intListView_Width_ColBumpCal, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String098"), intListView_Width_ColBumpCal, HorizontalAlignment.Center)
						FULL_SCALECOL = adoRcv.GetOrdinal("FULLSCALE")
						BEFORE_CALCOL = adoRcv.GetOrdinal("BEFORE_CAL")
						AFTER_CALCOL = adoRcv.GetOrdinal("AFTER_CAL")
						LUNCHBREAKCOL = adoRcv.GetOrdinal("LUNCHBREAK")
						GASNOCOL = adoRcv.GetOrdinal("GASNO")
						JUDGECOL = adoRcv.GetOrdinal("JUDGE")
						LIFEWARNINGCOL = adoRcv.GetOrdinal("LIFEWARNING")
						LOFLAGCOL = adoRcv.GetOrdinal("LOFLAG")
						FULL_LCOL = adoRcv.GetOrdinal("FULL_L")
						DILIT_LCOL = adoRcv.GetOrdinal("DESIT_L")
						POINTLCOL = adoRcv.GetOrdinal("POINT_L")
						UNIT_LCOL = adoRcv.GetOrdinal("UNIT_L")
						CHANGECOL = adoRcv.GetOrdinal("CHANGE")
						FACTORCOL = adoRcv.GetOrdinal("FACTOR")
						WARNINGCOL = adoRcv.GetOrdinal("WARNING")
						ALARMCOL = adoRcv.GetOrdinal("ALARM")
						ALARM_LOFLAGCOL = adoRcv.GetOrdinal("ALARM_LOFLAG")

					' Category 6 columns: sensor, test result, concentration and judgement.
					Case 6
						intListView_Width_ColBumpCal = CShort(lhdHeader.Width / 4.05)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), intListView_Width_ColBumpCal, HorizontalAlignment.Left)

						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String103"), intListView_Width_ColBumpCal, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String104"), intListView_Width_ColBumpCal, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String105"), intListView_Width_ColBumpCal, HorizontalAlignment.Center)
						FULL_SCALECOL = adoRcv.GetOrdinal("FULLSCALE")
						TEST_RESULTCOL = adoRcv.GetOrdinal("TEST_RESULT")
						CONCENTRATIONCOL = adoRcv.GetOrdinal("CONCENTRATION")
						JUDGECOL = adoRcv.GetOrdinal("JUDGE")
						LOFLAGCOL = adoRcv.GetOrdinal("LOFLAG")
						FULL_LCOL = adoRcv.GetOrdinal("FULL_L")
						DILIT_LCOL = adoRcv.GetOrdinal("DESIT_L")
						POINTLCOL = adoRcv.GetOrdinal("POINT_L")
						UNIT_LCOL = adoRcv.GetOrdinal("UNIT_L")
						CHANGECOL = adoRcv.GetOrdinal("CHANGE")
						FACTORCOL = adoRcv.GetOrdinal("FACTOR")

					' Category 8 shows sensor, value and a colored status column. Category 15
					' below drops the status column, and category 9 replaces it with an untitled
					' MODE column.
					Case 8
						intListView_Width_ColLeek = CShort(lhdHeader.Width / 3.05)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), intListView_Width_ColLeek, HorizontalAlignment.Left)

						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String116"), intListView_Width_ColLeek, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String117"), intListView_Width_ColLeek, HorizontalAlignment.Center)
						FULL_SCALECOL = adoRcv.GetOrdinal("FULLSCALE")
						Val_Renamed = adoRcv.GetOrdinal("VALD")
						StsCOL = adoRcv.GetOrdinal("STS")
						FULL_LCOL = adoRcv.GetOrdinal("FULL_L")
						DILIT_LCOL = adoRcv.GetOrdinal("DESIT_L")
						POINTLCOL = adoRcv.GetOrdinal("POINT_L")
						UNIT_LCOL = adoRcv.GetOrdinal("UNIT_L")
						CHANGECOL = adoRcv.GetOrdinal("CHANGE")
						FACTORCOL = adoRcv.GetOrdinal("FACTOR")

					Case 15
						intListView_Width_ColLeek = CShort(lhdHeader.Width / 3.05)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), intListView_Width_ColLeek, HorizontalAlignment.Left)

						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String116"), intListView_Width_ColLeek, HorizontalAlignment.Center)
						FULL_SCALECOL = adoRcv.GetOrdinal("FULLSCALE")
						Val_Renamed = adoRcv.GetOrdinal("VALD")
						StsCOL = adoRcv.GetOrdinal("STS")
						FULL_LCOL = adoRcv.GetOrdinal("FULL_L")
						DILIT_LCOL = adoRcv.GetOrdinal("DESIT_L")
						POINTLCOL = adoRcv.GetOrdinal("POINT_L")
						UNIT_LCOL = adoRcv.GetOrdinal("UNIT_L")
						CHANGECOL = adoRcv.GetOrdinal("CHANGE")
						FACTORCOL = adoRcv.GetOrdinal("FACTOR")

					Case 9
						intListView_Width_ColLeek = CShort(lhdHeader.Width / 3.05)
						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), intListView_Width_ColLeek, HorizontalAlignment.Left)

						lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String116"), intListView_Width_ColLeek, HorizontalAlignment.Center)
						lhdHeader.lvwSensor.Columns.Add("", intListView_Width_ColLeek, HorizontalAlignment.Center)
						FULL_SCALECOL = adoRcv.GetOrdinal("FULLSCALE")
						Val_Renamed = adoRcv.GetOrdinal("VALD")
						StsCOL = adoRcv.GetOrdinal("STS")
						ModeCOL = adoRcv.GetOrdinal("MODE")
						FULL_LCOL = adoRcv.GetOrdinal("FULL_L")
						DILIT_LCOL = adoRcv.GetOrdinal("DESIT_L")
						POINTLCOL = adoRcv.GetOrdinal("POINT_L")
						UNIT_LCOL = adoRcv.GetOrdinal("UNIT_L")
						CHANGECOL = adoRcv.GetOrdinal("CHANGE")
						FACTORCOL = adoRcv.GetOrdinal("FACTOR")

				End Select

				' Incremented for each error row and each failed sensor in category 2. Only a
				' final value of 0 enables the certificate button.
				Dim i2 As Integer = 0 ' counts failed sensors
				' One pass per enabled gas slot, plus the possible error row with GASNO 0 for
				' categories 2 and 6.
				Do While adoRcv.Read

					If LogType <> 8 Then
						BORDER_PIXEL = 0
					End If
					Select Case LogType
						Case 4, 7
							' The item text is the sensor name, then FULLSCALE formatted with the
							' pattern GasValueFormat returns for POINT, then UNIT in parentheses.
							' For SENSOR "CO" and UNIT "ppm" this gives "CO(" plus the formatted
							' full scale plus "ppm)".
							itmX = lhdHeader.lvwSensor.Items.Add(adoRcv.GetValue(SENSORCOL) & "(" & Format(adoRcv.GetValue(FULL_SCALECOL), g_ClsOther.GasValueFormat(CInt(adoRcv.GetValue(POINTCOL)))) & adoRcv.GetValue(UNITCOL) & ")") 'Sensor Name
							' A null CHANGE sends zeros and empty strings for the low-range
							' arguments of RangeFormat. Otherwise the POINT_L, FULL_L, UNIT_L
							' values and a masked LOFLAG bit are passed.
							If adoRcv.GetValue(CHANGECOL) Is System.DBNull.Value Then
								If LogType = 4 Then
									itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(AVRCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								End If

								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								'max
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MAXCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								' Date cells show "---" for null and "*****" for the sentinel date
								' literal. Any other value is shown in general date format.
								If adoRcv.GetValue(MINCOLDATE) Is System.DBNull.Value Then
									itmX.SubItems.Add("---")
								ElseIf adoRcv.GetValue(MINCOLDATE) = #1/1/1900# Then
									itmX.SubItems.Add("*****")
								Else
									itmX.SubItems.Add(Format(adoRcv.GetValue(MINCOLDATE), "G"))
								End If
								If adoRcv.GetValue(MAXCOLDATE) Is System.DBNull.Value Then
									itmX.SubItems.Add("---")
								ElseIf adoRcv.GetValue(MAXCOLDATE) = #1/1/1900# Then
									itmX.SubItems.Add("*****")
								Else
									itmX.SubItems.Add(Format(adoRcv.GetValue(MAXCOLDATE), "G"))
								End If

								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(WARNINGCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(ALARMCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTELECOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTWACOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))

							Else
								' Each value gets its own LOFLAG bit: 16 average, 64 min, 32 max,
								' 1 warning, 2 alarm, 4 STEL, 8 TWA. The masked value itself is
								' passed, not 0 or 1. For example, LOFLAG 66 passes 64 for min, 2
								' for alarm and 0 for the others.
								If LogType = 4 Then
									itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(AVRCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 16), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								End If

								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 64), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								'max
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MAXCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 32), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								If adoRcv.GetValue(MINCOLDATE) Is System.DBNull.Value Then
									itmX.SubItems.Add("---")
								ElseIf adoRcv.GetValue(MINCOLDATE) = #1/1/1900# Then
									itmX.SubItems.Add("*****")
								Else
									itmX.SubItems.Add(Format(adoRcv.GetValue(MINCOLDATE), "G"))
								End If
								If adoRcv.GetValue(MAXCOLDATE) Is System.DBNull.Value Then
									itmX.SubItems.Add("---")
								ElseIf adoRcv.GetValue(MAXCOLDATE) = #1/1/1900# Then
									itmX.SubItems.Add("*****")
								Else
									itmX.SubItems.Add(Format(adoRcv.GetValue(MAXCOLDATE), "G"))
								End If

								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(WARNINGCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 1), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(ALARMCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 2), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTELECOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 4), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTWACOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 8), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
							End If

						Case 8
							itmX = lhdHeader.lvwSensor.Items.Add(adoRcv.GetValue(SENSORCOL) & "(" & Format(adoRcv.GetValue(FULL_SCALECOL), g_ClsOther.GasValueFormat(CInt(adoRcv.GetValue(POINTCOL)))) & adoRcv.GetValue(UNITCOL) & ")") 'Sensor Name
							' Turned off so the status subitem can take its own BackColor instead
							' of the item's style.
							itmX.UseItemStyleForSubItems = False
							itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(CInt(Val_Renamed))), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(StsCOL) And 64), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
							' SnapDataSts turns the raw STS value into a status code that selects
							' both the text from GasValueAtFormat and the cell color from
							' EventColor.
							DataSts = g_ClsOther.SnapDataSts(CInt(adoRcv.GetValue(StsCOL)))
							Dim p1 As System.Windows.Forms.ListViewItem.ListViewSubItem = itmX.SubItems.Add(g_ClsOther.GasValueAtFormat(DataSts, CInt(adoRcv.GetValue(POINTCOL))))
							p1.BackColor = g_ClsOther.EventColor(DataSts)

						Case 15
							itmX = lhdHeader.lvwSensor.Items.Add(adoRcv.GetValue(SENSORCOL) & "(" & Format(adoRcv.GetValue(FULL_SCALECOL), g_ClsOther.GasValueFormat(CInt(adoRcv.GetValue(POINTCOL)))) & adoRcv.GetValue(UNITCOL) & ")") 'Sensor Name
							itmX.UseItemStyleForSubItems = False
							itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(CInt(Val_Renamed))), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(StsCOL) And 64), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))

						Case 9
							itmX = lhdHeader.lvwSensor.Items.Add(adoRcv.GetValue(SENSORCOL) & "(" & Format(adoRcv.GetValue(FULL_SCALECOL), g_ClsOther.GasValueFormat(CInt(adoRcv.GetValue(POINTCOL)))) & adoRcv.GetValue(UNITCOL) & ")") 'Sensor Name
							itmX.UseItemStyleForSubItems = False
							itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(CInt(Val_Renamed))), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(StsCOL) And 64), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
							' The MODE value from LEAK fills the untitled third column.
							Dim p2 As System.Windows.Forms.ListViewItem.ListViewSubItem = itmX.SubItems.Add(adoRcv.GetValue(ModeCOL))

						Case 1
							itmX = lhdHeader.lvwSensor.Items.Add(adoRcv.GetValue(SENSORCOL) & "(" & Format(adoRcv.GetValue(FULL_SCALECOL), g_ClsOther.GasValueFormat(CInt(adoRcv.GetValue(POINTCOL)))) & adoRcv.GetValue(UNITCOL) & ")") 'Sensor Name
							' The trend file is opened and closed once per sensor row, with a
							' fresh FreeFile number each time. It is read in binary read-only mode
							' from the Destination built in the summary step.
							FileNo = FreeFile()
							FileOpen(FileNo, Destination, OpenMode.Binary, OpenAccess.Read)
							' Passes the row's GASNO slot to GetData; afterwards SnapVal and the
							' flag hold the reading for that slot.
							GetData(361, FileNo, CInt(adoRcv.GetValue(GASNOCOL)), SnapVal, bRead_Sensor_Detail_Snapshot)
							FileClose(FileNo)
							If adoRcv.GetValue(CHANGECOL) Is System.DBNull.Value Then
								itmX.SubItems.Add(g_ClsOther.RangeFormat(SnapVal, CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(WARNINGCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(ALARMCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTELECOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTWACOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), 0, 0, 0, CStr(adoRcv.GetValue(UNITCOL)), "", ""))
							Else
								' CInt of a Boolean yields -1 for True and 0 for False, and that
								' is the flag handed to RangeFormat here.
								itmX.SubItems.Add(g_ClsOther.RangeFormat(SnapVal, CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(bRead_Sensor_Detail_Snapshot), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(WARNINGCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 1), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(ALARMCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 2), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTELECOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 4), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(MINUTESTWACOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 8), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))

							End If
						Case 2
							' A negative FULLSCALE marks the error row from the union query. It
							' fills three "---" cells, puts the error text in the result column
							' and counts as a failure.
							If adoRcv.GetValue(FULL_SCALECOL) < 0 Then
								i2 = i2 + 1

								itmX = lhdHeader.lvwSensor.Items.Add("---")
								itmX.SubItems.Add("---")
								itmX.SubItems.Add("---")
								' Error codes -4 to -7 each have their own text; any other
								' negative code shows "SYSTEM ERROR".
								Select Case CInt(adoRcv.GetValue(FULL_SCALECOL))
									Case -4
										itmX.SubItems.Add("INSUFFICIENT FLOW")
									Case -5
										itmX.SubItems.Add("COMMUNICATION ERROR")
									Case -6
										itmX.SubItems.Add("ZERO CALIBRATION FAIL")
									Case -7
										itmX.SubItems.Add("CAP ERROR")
									Case Else
										itmX.SubItems.Add("SYSTEM ERROR")
								End Select

							Else
								' Low-range settings start from the CHISTORY columns and may be
								' replaced below.
								LOFLAG = CInt(adoRcv.GetValue(LOFLAGCOL))

								FULL_L = CSng(adoRcv.GetValue(FULL_LCOL))
								UNIT_L = CStr(adoRcv.GetValue(UNIT_LCOL))
								POINT_L = CSng(adoRcv.GetValue(POINTLCOL))

								' A positive LOFLAG overrides the low-range settings for four
								' specific FULLSCALE values. For example, FULLSCALE 6000 gives
								' FULL_L 600, unit "ppm" and POINT_L 1. Other full scales keep the
								' values read from the row.
								If LOFLAG > 0 Then
									If CSng(adoRcv.GetValue(FULL_SCALECOL)) = 6000 Then
										FULL_L = CSng(600)
										UNIT_L = CStr("ppm")
										POINT_L = 1
									ElseIf CSng(adoRcv.GetValue(FULL_SCALECOL)) = 50000 Then
										FULL_L = CSng(5000)
										UNIT_L = CStr("ppb")
										POINT_L = 0
									ElseIf CSng(adoRcv.GetValue(FULL_SCALECOL)) = 30 Then
										FULL_L = CSng(100)
										UNIT_L = CStr("%LEL")
										POINT_L = 0
									ElseIf CSng(adoRcv.GetValue(FULL_SCALECOL)) = 100 Then
										FULL_L = CSng(100)
										UNIT_L = CStr("%LEL")
										POINT_L = 0
									End If
								End If
								Pass = ""
								' A null LIFEWARNING or the value -101 adds nothing. Only the
								' value 1 appends " !" to the sensor name.
								If Not adoRcv.GetValue(LIFEWARNINGCOL) Is System.DBNull.Value AndAlso adoRcv.GetValue(LIFEWARNINGCOL) <> -101 Then
									If adoRcv.GetValue(LIFEWARNINGCOL) = 1 Then
										Pass = " !"
									End If
								End If
								itmX = lhdHeader.lvwSensor.Items.Add(adoRcv.GetValue(SENSORCOL) & "(" & Format(adoRcv.GetValue(FULL_SCALECOL), g_ClsOther.GasValueFormat(CInt(adoRcv.GetValue(POINTCOL)))) & adoRcv.GetValue(UNITCOL) & ")" & Pass) 'Sensor Name

								'Before Cal Actual Value
								itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(BEFORE_CALCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(POINT_L), FULL_L, CInt(adoRcv.GetValue(LOFLAGCOL) And 1), CStr(adoRcv.GetValue(UNITCOL)), UNIT_L, ""))
								' A nonzero JUDGE decides the result. 2 shows the after value and
								' PASS, and 1 shows "---", FAIL and counts a failure. Any other
								' nonzero value adds neither cell, so the warning and alarm cells
								' move left.
								If Not adoRcv.GetValue(JUDGECOL) Is System.DBNull.Value AndAlso adoRcv.GetValue(JUDGECOL) <> 0 Then
									If adoRcv.GetValue(JUDGECOL) = 2 Then
										'After Cal Value
										itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(AFTER_CALCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(POINT_L), FULL_L, CInt(adoRcv.GetValue(LOFLAGCOL) And 2), CStr(adoRcv.GetValue(UNITCOL)), UNIT_L, ""))
										itmX.SubItems.Add("PASS")
									ElseIf adoRcv.GetValue(JUDGECOL) = 1 Then
										itmX.SubItems.Add("---")
										itmX.SubItems.Add("FAIL")
										i2 = i2 + 1
									End If
								Else

									' With no judge, the AFTER value itself carries the outcome.
									' -118 and -121 count as failures, and anything else is shown
									' as a reading with PASS.
									If adoRcv.GetValue(AFTER_CALCOL) = -118 Then ' Processing Err
										itmX.SubItems.Add("---")
										itmX.SubItems.Add("FAIL")
										i2 = i2 + 1
									ElseIf adoRcv.GetValue(AFTER_CALCOL) = -121 Then ' Processing Err
										itmX.SubItems.Add("---")
										itmX.SubItems.Add("ZERO CALIBRATION FAIL")
										i2 = i2 + 1
									Else
										'After Cal Value
										itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(AFTER_CALCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(POINT_L), FULL_L, CInt(adoRcv.GetValue(LOFLAGCOL) And 2), CStr(adoRcv.GetValue(UNITCOL)), UNIT_L, ""))
										itmX.SubItems.Add("PASS")
									End If
								End If

								' Warning and alarm use the LOG_HEAD flag instead. FULL_L, UNIT_L
								' and POINT_L are not reset first, so when this flag is not
								' positive they keep whatever the calibration flag chose above.
								LOFLAG = CInt(adoRcv.GetValue(ALARM_LOFLAGCOL))

								If LOFLAG > 0 Then
									If CSng(adoRcv.GetValue(FULL_SCALECOL)) = 6000 Then
										FULL_L = CSng(600)
										UNIT_L = CStr("ppm")
										POINT_L = 1
									ElseIf CSng(adoRcv.GetValue(FULL_SCALECOL)) = 50000 Then
										FULL_L = CSng(5000)
										UNIT_L = CStr("ppb")
										POINT_L = 0
									ElseIf CSng(adoRcv.GetValue(FULL_SCALECOL)) = 30 Then
										FULL_L = CSng(100)
										UNIT_L = CStr("%LEL")
										POINT_L = 0
									ElseIf CSng(adoRcv.GetValue(FULL_SCALECOL)) = 100 Then
										FULL_L = CSng(100)
										UNIT_L = CStr("%LEL")
										POINT_L = 0
									End If
								End If
								' An alarm low-range flag of -101 shows "*" for both warning and
								' alarm in place of a formatted value.
								If LOFLAG = -101 Then
									s = "*"
								Else
									s = g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(WARNINGCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(POINT_L), FULL_L, LOFLAG And 1, CStr(adoRcv.GetValue(UNITCOL)), UNIT_L, "")
								End If
								itmX.SubItems.Add(s)

								If LOFLAG = -101 Then
									s = "*"
								Else
									s = g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(ALARMCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(POINT_L), FULL_L, LOFLAG And 2, CStr(adoRcv.GetValue(UNITCOL)), UNIT_L, "")
								End If

								itmX.SubItems.Add(s)
								' Set on every sensor row of a calibration log, so the header ends
								' with the Model read from the selected history row.
								lhdHeader.Model = Model

							End If
						Case 6
							' Same error-row display as category 2, but bump logs do not count
							' failures because they have no certificate button.
							If adoRcv.GetValue(FULL_SCALECOL) < 0 Then
								itmX = lhdHeader.lvwSensor.Items.Add("---")
								itmX.SubItems.Add("---")
								itmX.SubItems.Add("---")
								Select Case CInt(adoRcv.GetValue(FULL_SCALECOL))
									Case -4
										itmX.SubItems.Add("INSUFFICIENT FLOW")
									Case -5
										itmX.SubItems.Add("COMMUNICATION ERROR")
									Case -6
										itmX.SubItems.Add("ZERO CALIBRATION FAIL")
									Case -7
										itmX.SubItems.Add("CAP ERROR")
									Case Else
										itmX.SubItems.Add("SYSTEM ERROR")
								End Select

							Else
								itmX = lhdHeader.lvwSensor.Items.Add(adoRcv.GetValue(SENSORCOL) & "(" & Format(adoRcv.GetValue(FULL_SCALECOL), g_ClsOther.GasValueFormat(CInt(adoRcv.GetValue(POINTCOL)))) & adoRcv.GetValue(UNITCOL) & ")")
								' Values at or below -101 are shown as "---" instead of a
								' formatted reading. The test result uses LOFLAG bit 1 and the
								' concentration uses bit 2.
								If adoRcv.GetValue(TEST_RESULTCOL) <= -101 Then
									itmX.SubItems.Add("---")
								Else
									itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(TEST_RESULTCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 1), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
								End If
								If adoRcv.GetValue(CONCENTRATIONCOL) <= -101 Then
									itmX.SubItems.Add("---")
								Else
									itmX.SubItems.Add(g_ClsOther.RangeFormat(CSng(adoRcv.GetValue(CONCENTRATIONCOL)), CInt(adoRcv.GetValue(POINTCOL)), CSng(adoRcv.GetValue(FULL_SCALECOL)), CInt(adoRcv.GetValue(POINTLCOL)), CSng(adoRcv.GetValue(FULL_LCOL)), CInt(adoRcv.GetValue(LOFLAGCOL) And 2), CStr(adoRcv.GetValue(UNITCOL)), CStr(adoRcv.GetValue(UNIT_LCOL)), ""))
									' The judgement cell is added only when the concentration is
									' shown. 2 means PASS, 1 FAIL, and -6 zero calibration
									' failure; any other value shows "???".
									If adoRcv.GetValue(JUDGECOL) = 2 Then
										itmX.SubItems.Add("PASS")
									ElseIf adoRcv.GetValue(JUDGECOL) = 1 Then
										itmX.SubItems.Add("FAIL")
									ElseIf adoRcv.GetValue(JUDGECOL) = -6 Then
										itmX.SubItems.Add("ZERO CALIBRATION FAIL")
									Else
										itmX.SubItems.Add("???")
									End If
								End If
							End If
					End Select
				Loop
				' Reading is done, and the Finally block below only disconnects the connection.
				adoRcv.Close()

				' The button was disabled when the summary was shown, so a single error row or
				' FAIL keeps it disabled.
				If LogType = 2 Then
					If i2 = 0 Then
						lhdHeader.btnCertificate.Enabled = True
					End If
				End If
				' If the list is empty, Count - 1 is -1 and Item throws; the empty Catch then
				' skips this whole adjustment silently, as it does for any other failure inside
				' it.
				Try
					'Bug when log have 2 TOAX0, remove last > 0 element
					Dim pItm1 As System.Windows.Forms.ListViewItem = CType((lhdHeader.lvwSensor.Items.Item(lhdHeader.lvwSensor.Items.Count - 1).Clone), System.Windows.Forms.ListViewItem)
					' Acts only when the last row's text is one of two exact sensor captions, so
					' any change to the caption format above disables this step.
					If pItm1.Text = "CH4(100vol%)" Or pItm1.Text = "i-C4H10(100vol%)" Then
						Dim pStrTxt As String
						pStrTxt = lhdHeader.lvwSensor.Items(0).Text
						' If the first row is not one of the three listed captions, a clone of the
						' last row is placed at the top. Either way, the original last row is
						' removed afterwards.
						If Not (pStrTxt = "CH4(5.00vol%)" Or pStrTxt = "CH4(100%LEL)" Or pStrTxt = "i-C4H10(100%LEL)") Then
							lhdHeader.lvwSensor.Items.Insert(0, pItm1)
						ElseIf LogType = 4 Or LogType = 7 Then
							Dim pStrTmp As String
							Dim pStrTmp1 As String
							' Index of the max column: 3 in category 4 (after the average) and 2
							' in category 7. pIdx + 2 is the max date column in both, so the max
							' reading and its time are copied together.
							Dim pIdx As Integer = If(LogType = 7, 2, 3)
							pStrTmp = lhdHeader.lvwSensor.Items(0).SubItems(pIdx).Text
							pStrTmp1 = lhdHeader.lvwSensor.Items(lhdHeader.lvwSensor.Items.Count - 1).SubItems(pIdx).Text
							Dim pSngVal As Single
							' Val reads the leading number of the formatted text, so "---" or a
							' value of zero gives 0 and leaves the first row unchanged.
							pSngVal = CSng(Val(pStrTmp1))
							If pSngVal <> 0 Then
								lhdHeader.lvwSensor.Items(0).SubItems(pIdx).Text = pStrTmp1
								lhdHeader.lvwSensor.Items(0).SubItems(pIdx + 2).Text = lhdHeader.lvwSensor.Items(lhdHeader.lvwSensor.Items.Count - 1).SubItems(pIdx + 2).Text
							End If
						End If
						' The clone was inserted at index 0, so the last index still points at the
						' original row being dropped.
						lhdHeader.lvwSensor.Items.RemoveAt((lhdHeader.lvwSensor.Items.Count - 1))
					End If
				Catch pEx As Exception
				End Try
			End If
			' A width of -2 makes the ListView size each column to its header text, replacing the
			' provisional widths set above for every category, including the memo case.
			For iCol = 0 To lhdHeader.lvwSensor.Columns.Count - 1
				lhdHeader.lvwSensor.Columns.Item(iCol).Width = -2
			Next

		Finally

			' Runs whether the refresh finished or threw. Exceptions are not caught in this
			' method, so they still reach the caller after the disconnect.
			If Not objConDb Is Nothing Then
				objConDb.Disconnect()
			End If
		End Try

	End Sub
End Class
