' Refreshes the frmLog history list from the database for the node selected in tvwHistory. The
' node's path supplies a month, an event type and, depending on the serial, station and user check
' boxes, leading filter values. The event-type text is matched against localized messages to pick
' a numeric log type. That type decides the SQL built against LOG_HEAD and the per-event tables
' (often a UNION ALL of device-dated, PC-dated and USB rows), the sort order, the extra ListView
' columns, the row images and the row colours. Rows are read once through a data reader into
' lvwHistory, columns are then auto-sized or hidden, and the connection is released in a Finally
' block.
Option Strict Off
Option Explicit On
Imports DockingPC2.General
Partial Public Class frmLog
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Needs tvwHistory.SelectedNode to be set, with a FullPath deep enough for every segment read
	''' below. Besides refilling lvwHistory, it rebuilds the list's columns and changes
	''' pnlDetail.Height, m_lastSelectedIndex and lhdHeader.Visible.
	''' </summary>
	Private Sub RefreshHistoryList()
		
		Dim lngLogType As Integer
        Dim strEventType As String
		Dim strModel As String
		Dim strTemp As String
		Dim dbConnection As DockingPC2.General.OleDbCon
		Dim lngDir As Integer
		Dim lngCount As Integer
		Dim intIdx As Integer
		
		Dim dteLogDate As Date
        Dim dteCurrentDate As Date
		
		Dim objRST As System.Data.Common.DbDataReader
		
		Dim tmpDate As Boolean
		
		Dim intSensorType As Integer
		Dim objListViewItem As System.Windows.Forms.ListViewItem
		
		Dim intGasID As Integer
		
		Dim intPCdateColumn As Integer
		Dim intJudgeColumn As Integer
		Dim intLogNoColumn As Integer
		Dim dteCalDate As Date
		Dim dteReplaceDate As Date
		
		Dim intValF As Integer
		Dim intValS As Integer
		Dim intMisc As Integer
		Dim intSettingColumn As Integer
		
		Dim strTempV As String
		Dim intBackColor As Integer
		
		Dim intTargetColumn As Integer
		
		Dim intGasNum As Integer
		
		Dim intSubIdx As Integer
		Dim intUserColumn As Integer
		Dim intModelColumn As Integer
		Dim intDateColumn As Integer
		Dim intBuzzer As Integer
		Dim intVibration As Integer
		Dim intLight As Integer
		Dim intBuzVal As Integer
		
		Dim arSplitData() As String
		
		Dim strList As String
		Dim strOldSerial As String
		Dim strOldModel As String
		
        Dim strChangeData As String
		Dim idx As Integer
		Dim lngMax As Integer
		Dim intColIdx As Short
		
		Dim strPath As String
		
		Dim strType As String
		
		' 選択されている種類を取得する
		strPath = tvwHistory.SelectedNode.FullPath
		' The tree can be arranged month-above-event or event-above-month, and rdbType tells
		' which. Example for path "P\E\T": InStrRev gives 4, so strType is "T"; Substring(0, 3) is
		' "P\E", and its last segment "E" becomes the event type.
		If rdbType.Checked = True Then
			strType = Mid(strPath, InStrRev(strPath, "\") + 1) '種類を取得
			strEventType = strPath.Substring(0, InStrRev(strPath, "\") - 1) 'イベントタイプを取得
			strEventType = Mid(strEventType, InStrRev(strEventType, "\") + 1) 'イベントタイプを取得
		Else
			' Reversed layout. For the same path "P\E\T", Mid(strPath, 1, 3) is "P\E", whose last
			' segment "E" becomes strType, and Substring(4) gives "T" as the event type.
			strType = Mid(strPath, 1, InStrRev(strPath, "\") - 1) '種類を取得
            strType = Mid(strType, InStrRev(strType, "\") + 1) '種類を取得
			strEventType = strPath.Substring(InStrRev(strPath, "\")) 'イベントタイプを取得
		End If
		
		' Default detail panel height. Only the event types handled as log type 3, 10 or the
		' alarm-check constant shrink it to 25 below.
		Me.pnlDetail.Height = 294
		
		' Maps the localized event-type text to the internal log type used by every later Select.
		' If no message matches, lngLogType stays 0, no query branch fires, and sql ends up
		' holding only the filter text.
		Select Case strEventType
			Case g_ClsAppMessage.GetMessage("String061")
				lngLogType = 4
			Case g_ClsAppMessage.GetMessage("String062")
				lngLogType = 1
			Case g_ClsAppMessage.GetMessage("String063")
				lngLogType = 2
			Case g_ClsAppMessage.GetMessage("String064")
				lngLogType = 6
			Case g_ClsAppMessage.GetMessage("String065")
                lngLogType = 3
                Me.pnlDetail.Height = 25
            Case g_ClsAppMessage.GetMessage("String066")
                lngLogType = 5
            Case g_ClsAppMessage.GetMessage("String069")
                lngLogType = 7
            Case g_ClsAppMessage.GetMessage("String070")
                lngLogType = 8
            Case g_ClsAppMessage.GetMessage("String080")
                lngLogType = 9

            Case g_ClsAppMessage.GetMessage("String233")
                lngLogType = 10
                Me.pnlDetail.Height = 25
            Case g_ClsAppMessage.GetMessage("String234")
                ' Alarm-check data is chosen through this constant here and in the If branches
                ' below. The Select Case blocks for query, sort, ordinals and columns test it as
                ' the literal Case 11, so both spellings have to denote the same value for those
                ' rows to be handled.
                lngLogType = LVM_HISTORY_ID_COL
                Me.pnlDetail.Height = 25

            Case g_ClsAppMessage.GetMessage("String238")
                lngLogType = 15


		End Select
		
		Dim sql As String
		
		' Cleared before the Try so the Finally block can tell whether the constructor succeeded
		' before calling Disconnect.
		dbConnection = Nothing
		Try
            dbConnection = New DockingPC2.General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
			
			sql = ""
			'以下、検索対象テーブルの設定です。
			Select Case lngLogType
                ' The LOG_HEAD-only types (4, 7, 8, 15, 9, 1) share one column list and differ
                ' only in the TYPES code: 4 reads code 1, 7 reads 9, 8 reads the constant, 15
                ' reads 16, 9 reads 13 and 1 reads 2. Keeping the same aliases lets the shared
                ' ordinal lookups and the reading loop work for all of them.
                Case 4
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    ' strType must look like a four-digit year, one separator character, then a
                    ' two-digit month. The range starts on the first day of that month and stops
                    ' before the first day of the next, so the filter is half-open. AddMonths(1)
                    ' rolls month 12 into month 1 of the next year. Format "s" gives the sortable
                    ' yyyy-MM-ddTHH:mm:ss form, and Substring(0, 10) keeps only yyyy-MM-dd for the
                    ' #...# date literal.
                    sql &= " WHERE DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND TYPES =" & 1
                Case 7
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND TYPES =" & 9
                Case 8
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND TYPES =" & LVM_HISTORY_ID_COL
                Case 15
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND TYPES =" & 16
                Case 9
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND TYPES =" & 13
                Case 1
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND TYPES =" & 2
                ' First part of the calibration history: CHISTORY rows dated by the device in
                ' DATES, joined to LOG_HEAD for the model, with PC fixed at 0. The PC-dated and
                ' USB parts are appended after the filters.
                Case 2
                    'CH情報には２種類あります。まずは履歴テーブルからです。
                    sql = "SELECT DISTINCT"
                    sql &= " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, 0 AS JUDGE, 0 AS PC, CH.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM CHISTORY AS CH, LOG_HEAD AS LH"
                    sql &= " WHERE CH.DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                    ' #12/31/1899# serves as the "no PC date" value. Rows with it belong to this
                    ' device-dated part; rows with any other CAL_DATE_PC are picked up by the
                    ' second UNION part, filtered by that PC date instead.
                    sql &= " AND CH.CAL_DATE_PC = #12/31/1899#"
                    sql &= " AND CH.RELNO = LH.SEQNO "
                ' Same three-part layout as the calibration history, using BUMP and its DATE_PC
                ' column.
                Case 6
                    'スパンテスト情報です。
                    sql = "SELECT DISTINCT"
                    sql &= " B.SERIALNO, B.STATIONID, B.USERID, LH.MODEL, B.DATES AS LOGDATE, 0 AS JUDGE, 0 AS PC, B.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM BUMP AS B, LOG_HEAD AS LH"
                    sql &= " WHERE B.DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND B.DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                    sql &= " AND B.DATE_PC = #12/31/1899#"
                    sql &= " AND B.RELNO = LH.SEQNO "
                ' Alarm checks return VIBRATION, LIGHT and BUZZER instead of one JUDGE column.
                ' Only the device-dated rows are selected here; the PC-dated and USB parts are
                ' unioned later.
                Case 11
                    'アラームチェック情報です。
                    sql = "SELECT DISTINCT"
                    sql &= " AC.SERIALNO, AC.STATIONID, AC.USERID, LH.MODEL, AC.DATES AS LOGDATE, VIBRATION, LIGHT, BUZZER, 0 AS PC, AC.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM ALARM_CHECK AS AC, LOG_HEAD AS LH"
                    sql &= " WHERE AC.DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND AC.DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                    sql &= " AND AC.DATE_PC = #12/31/1899#"
                    sql &= " AND AC.RELNO = LH.SEQNO "
                ' Alarm events are joined to LOG_HEAD rows of TYPES 5. Trouble events, and
                ' optionally power events, are unioned after the filters with the same ten-column
                ' shape, so one reading loop serves all of them.
                Case 3
                    'TE Event情報です。
                    sql = "SELECT"
                    sql &= " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, AE.DATES AS LOGDATE, AE.GASNAME, AE.ALARM_TYPE, AE.SEQNO AS ID, 0 AS LOGNO, AE.GASNO"
                    sql &= " FROM ALARM_EVENT AS AE, LOG_HEAD AS LH"
                    sql &= " WHERE AE.DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND AE.DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                    sql = sql & " AND LH.TYPES =" & 5

                    sql &= " AND AE.RELNO = LH.SEQNO "
				' The IDS table has its own column names, aliased to STATIONID, USERID and LOGDATE
				' so the common ordinal lookups still resolve. Rows with an empty NOTE are
				' excluded, and the ORDER BY uses DATE_TIME.
				Case 5
                    'IDS情報の場合にはIDSテーブルを使用します。
                    sql = "SELECT "
                    sql &= " SERIALNO, STATION AS STATIONID, USER AS USERID, MODEL, DATE_TIME AS LOGDATE, NOTE, ID, 0 AS LOGNO"
                    sql &= " FROM IDS"
                    sql &= " WHERE DATE_TIME >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_TIME < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

					sql = sql & " AND NOTE <> '' "
				' Setting changes come from SETTING_EVENT joined to LOG_HEAD rows of TYPES 14.
				' Each record's SETTINGDATA is later expanded into one list row per changed
				' setting.
				Case 10
                    'Other情報です。
                    'パラメータ変更情報です。
                    sql = "SELECT"
                    sql &= " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, SE.CHANGE_DATE AS LOGDATE, SE.SETTINGDATA, SE.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM SETTING_EVENT AS SE, LOG_HEAD AS LH"
                    sql &= " WHERE SE.CHANGE_DATE >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND SE.CHANGE_DATE < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND LH.TYPES =" & 14
                    sql &= " AND SE.RELNO = LH.SEQNO "

			End Select
			
			' strList collects the serial, station and user filters once so they can be appended
			' to every SELECT of a UNION, because each part has its own WHERE clause.
			strList = ""
			
            ' Each checked box consumes the leading path segment, so the tree is expected to nest
            ' serial, then station, then user above the month and event levels. A checked box
            ' whose segment has no following "\" makes InStr return 0 and Substring throw.
            If lngLogType = 2 Then
                If chkSerialNo.Checked Then
                    ' The column is qualified with the CH alias because the query joins LOG_HEAD,
                    ' which has columns of the same names. Single quotes are doubled so the value
                    ' stays inside its SQL string literal.
                    strList = strList & " AND CH.SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkStationID.Checked Then
                    strList = strList & " AND CH.STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkUserID.Checked Then
                    strList = strList & " AND CH.USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If
            ElseIf lngLogType = 6 Then
                ' Same peeling as above, with the B alias used by the BUMP queries and the USB
                ' part aliased to match.
                If chkSerialNo.Checked Then
                    strList = strList & " AND B.SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkStationID.Checked Then
                    strList = strList & " AND B.STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkUserID.Checked Then
                    strList = strList & " AND B.USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

            ElseIf lngLogType = LVM_HISTORY_ID_COL Then
                ' Same peeling as above, with the AC alias used by the alarm-check queries and the
                ' USB part aliased to match.
                If chkSerialNo.Checked Then
                    strList = strList & " AND AC.SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkStationID.Checked Then
                    strList = strList & " AND AC.STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkUserID.Checked Then
                    strList = strList & " AND AC.USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

            Else
                ' Unqualified names are used for the remaining types, including the joined queries
                ' for log types 3 and 10.
                If chkSerialNo.Checked Then
                    strList = strList & " AND SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkStationID.Checked Then
                    strList = strList & " AND STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If

                If chkUserID.Checked Then
                    strList = strList & " AND USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If
            End If

            ' Attaches the filters to the first (or only) SELECT. The UNION parts below append
            ' strList again for their own WHERE clauses.
            sql = sql & strList

            ' The PC column tags each row's source: 0 for device-dated CHISTORY rows, 1 for
            ' PC-dated ones and 2 for USB rows. The reading loop uses it to choose the row image
            ' and the judgement source.
            If lngLogType = 2 Then
                '部分生成したSQL文にUNION ALLを行ない、USBテーブルの情報を追加します。
                sql = sql & " UNION ALL"
                sql = sql & " SELECT DISTINCT"
                sql = sql & " CH.SERIALNO, CH.STATIONID, CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, 0 AS JUDGE, 1 AS PC, CH.SEQNO AS ID, 0 AS LOGNO"
                sql = sql & " FROM CHISTORY AS CH, LOG_HEAD AS LH"
                ' PC-dated rows are filtered by the month of CAL_DATE_PC rather than DATES, so a
                ' record appears under the month of its PC date.
                sql = sql & " WHERE CH.CAL_DATE_PC >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.CAL_DATE_PC < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql = sql & " AND CH.CAL_DATE_PC <> #12/31/1899#"
                sql = sql & " AND CH.RELNO = LH.SEQNO "

                sql = sql & strList

                'さらに、USB経由の情報も追加します。

                sql = sql & " UNION ALL"
                sql = sql & " SELECT DISTINCT"
                sql = sql & " CH.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, JUDGE, 2 AS PC, SEQNO AS ID, 0 AS LOGNO"
                ' Aliasing USB as CH lets the CH-prefixed filters in strList resolve against this
                ' table. JUDGE here is the stored USB result text, while the other parts return 0.
                sql = sql & " FROM USB CH"
                sql = sql & " WHERE TIMEDATE >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql = sql & " AND ITEM = 'CALIBRATION'"

                sql = sql & strList

            ElseIf lngLogType = 6 Then
                ' Bump test counterpart of the calibration union: PC-dated BUMP rows as PC 1, then
                ' USB rows as PC 2.
                sql = sql & " UNION ALL"
                sql = sql & " SELECT DISTINCT"
                sql = sql & " B.SERIALNO, B.STATIONID, B.USERID, LH.MODEL, B.DATES AS LOGDATE, 0 AS JUDGE, 1 AS PC, B.SEQNO AS ID, 0 AS LOGNO"
                sql = sql & " FROM BUMP AS B, LOG_HEAD AS LH"
                sql = sql & " WHERE B.DATE_PC >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND B.DATE_PC < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql = sql & " AND B.DATE_PC <> #12/31/1899#"
                sql = sql & " AND B.RELNO = LH.SEQNO "

                sql = sql & strList

                sql = sql & " UNION ALL"
                sql = sql & " SELECT DISTINCT"
                sql = sql & " B.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, JUDGE, 2 AS PC, SEQNO AS ID, 0 AS LOGNO"
                ' USB is aliased as B so strList's B-prefixed filters apply, and only ITEM 'BUMP
                ' TEST' rows are taken.
                sql = sql & " FROM USB B"
                sql = sql & " WHERE TIMEDATE >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                sql = sql & " AND ITEM = 'BUMP TEST'"
                sql = sql & strList
            ElseIf lngLogType = LVM_HISTORY_ID_COL Then
                ' Alarm-check counterpart, filtered on the month of AC.DATE_PC for PC-dated rows.
                sql = sql & " UNION ALL"
                sql = sql & " SELECT DISTINCT"
                sql = sql & " AC.SERIALNO, AC.STATIONID, AC.USERID, LH.MODEL, AC.DATES AS LOGDATE, VIBRATION, LIGHT, BUZZER, 1 AS PC, AC.SEQNO AS ID, 0 AS LOGNO"
                sql = sql & " FROM ALARM_CHECK AS AC, LOG_HEAD AS LH"
                sql = sql & " WHERE AC.DATE_PC >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND AC.DATE_PC < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql = sql & " AND AC.DATE_PC <> #12/31/1899#"
                sql = sql & " AND AC.RELNO = LH.SEQNO "

                sql = sql & strList

                'さらに、USB経由の情報も追加します。

                sql = sql & " UNION ALL"
                sql = sql & " SELECT DISTINCT"
                ' RESULT1 to RESULT3 are renamed to VIBRATION, LIGHT and BUZZER, so the ordinals
                ' looked up from the first part also read the USB rows.
                sql = sql & " AC.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, RESULT1 AS VIBRATION, RESULT2 AS LIGHT, RESULT3 AS BUZZER, 2 AS PC, SEQNO AS ID, 0 AS LOGNO"
                sql = sql & " FROM USB AC"
                sql = sql & " WHERE TIMEDATE >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql = sql & " AND ITEM = 'ALARM CHECK'"
                sql = sql & strList
            ElseIf lngLogType = 3 Then
                ' Trouble events have the same column order as the alarm-event part, so they merge
                ' into one list. They are taken from LOG_HEAD rows of TYPES 6.
                sql = sql & " UNION ALL"
                sql = sql & " SELECT"
                sql = sql & " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, TE.DATES AS LOGDATE, TE.GASNAME, TE.ALARM_TYPE, TE.SEQNO AS ID, 0 AS LOGNO, TE.GASNO"
                sql = sql & " FROM TROUBLE_EVENT AS TE, LOG_HEAD AS LH"

                sql = sql & " WHERE TE.DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TE.DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql = sql & " AND LH.TYPES =" & 6
                sql = sql & " AND TE.RELNO = LH.SEQNO "

                sql = sql & strList
                
                '電源投入・切りもここに表示する
                If g_Setting.VisiblePowerEvent Then
                    ' Power on/off rows are marked with GASNAME 'Body', LOGNO -1 and GASNO 15. The
                    ' reading loop recognises these markers to print "-" for the gas number and
                    ' POWER ON/OFF instead of a gas value.
                    sql = sql & " UNION ALL"
                    sql = sql & " SELECT"
                    sql = sql & " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, PE.DATES AS LOGDATE , 'Body' AS GASNAME, POWER_TYPE AS ALARM_TYPE, PE.SEQNO AS ID, -1 AS LOGNO, 15 AS GASNO"
                    sql = sql & " FROM POWER_EVENT AS PE, LOG_HEAD AS LH"
                    sql = sql & " WHERE PE.DATES >= #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND PE.DATES < #" & Format(New Date(CInt(strType.Substring(0, 4)), CInt(strType.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql = sql & " AND LH.TYPES =" & 7
                    sql = sql & " AND PE.RELNO = LH.SEQNO "

                    sql = sql & strList

                End If

            End If
			
			'以下、ListView上の一覧を表示する際の並び順の設定です。
			'シリアルNo.順になります。
			Select Case lngLogType
                ' The sort keys follow each query's first SELECT. Union queries sort on the
                ' LOGDATE alias, and the IDS and setting queries use their own date column names.
                Case 1, 4, 7, 8, 9, 15
                    sql = sql & " ORDER BY SERIALNO, DATES"
                Case 2
                    sql = sql & " ORDER BY CH.SERIALNO, LOGDATE"
                Case 6
                    sql = sql & " ORDER BY B.SERIALNO, LOGDATE"
                Case 11
                    sql = sql & " ORDER BY AC.SERIALNO, LOGDATE"
                Case 3
                    sql = sql & " ORDER BY SERIALNO, LOGDATE"
                Case 5
                    sql = sql & " ORDER BY SERIALNO, DATE_TIME"
                Case 10
                    sql = sql & " ORDER BY SERIALNO, CHANGE_DATE"

            End Select
			
			
			' Executes the assembled statement and returns a forward-only reader, which is
			' consumed exactly once in the branches below.
			objRST = dbConnection.SelectSql(sql)

            ' BeginUpdate suspends repainting while columns and rows are rebuilt. EndUpdate near
            ' the end resumes it.
            lvwHistory.BeginUpdate()

            ' Clear removes columns as well as items, so the headers are added again on every
            ' refresh.
            lvwHistory.Clear()

            ' Columns 0 to 5 are shared by every log type: the item text (the running row number)
            ' and the subitems for serial, station, user, model and log date, added in that order.
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String072"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String075"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left)
            ' Type-specific headers start at column 6. The alarm-check and event types get three
            ' columns, types 8, 9, 15 and 10 get two, and the others get one.
            Select Case lngLogType
                Case 1, 4
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String180"), 200, HorizontalAlignment.Right)
                Case 2, 6
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String105"), 200, HorizontalAlignment.Center)
                Case 11

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String235"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String236"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String237"), 200, HorizontalAlignment.Left)

                Case 3
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String079"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String077"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String078"), 200, HorizontalAlignment.Left)
                Case 5
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String067"), 200, HorizontalAlignment.Left)
                Case 8, 9, 15
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String118"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String119"), 200, HorizontalAlignment.Left)
                Case 10

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String141"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String142"), 200, HorizontalAlignment.Left)

            End Select
            objListViewItem = Nothing

            Dim objSubItem As System.Windows.Forms.ListViewItem.ListViewSubItem
            objSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
            objSubItem.Text = "PASS & FAIL"

            ' Ordinals are resolved once, before the loop, so each row reads by index. Every query
            ' aliases these five columns identically.
            lngCount = 0
            strModel = ""
            intSubIdx = objRST.GetOrdinal("SERIALNO")
            intIdx = objRST.GetOrdinal("STATIONID")
            intUserColumn = objRST.GetOrdinal("USERID")
            intModelColumn = objRST.GetOrdinal("MODEL")
            intDateColumn = objRST.GetOrdinal("LOGDATE")

            strOldSerial = vbNullString
            dteLogDate = Nothing
            tmpDate = False
            strOldModel = vbNullString
            arSplitData = New String() {""}
            ' Baseline passed to getChangeData for the first setting record of the first model
            ' string. After each record it is replaced by that record's data.
            strChangeData = "".PadLeft(512, "F"c)
            ' Only the ordinals needed by the current type are looked up. The others keep their
            ' default of 0 and are not read for that type.
            Select Case lngLogType
                Case 1, 4, 7, 8
                    intMisc = objRST.GetOrdinal("DCOUNT")
                Case 2
                    intPCdateColumn = objRST.GetOrdinal("PC")
                    intJudgeColumn = objRST.GetOrdinal("JUDGE")
                Case 6
                    intPCdateColumn = objRST.GetOrdinal("PC")
                    intJudgeColumn = objRST.GetOrdinal("JUDGE")
                Case 11
                    intPCdateColumn = objRST.GetOrdinal("PC")
                    intVibration = objRST.GetOrdinal("VIBRATION")
                    intLight = objRST.GetOrdinal("LIGHT")
                    intBuzzer = objRST.GetOrdinal("BUZZER")
                Case 3
                    intGasNum = objRST.GetOrdinal("GASNO")
                    intGasID = objRST.GetOrdinal("GASNAME")
                    intSensorType = objRST.GetOrdinal("ALARM_TYPE")
                Case 5
                    intBackColor = objRST.GetOrdinal("NOTE")
                Case 10
                    intSettingColumn = objRST.GetOrdinal("SETTINGDATA")
            End Select
            intTargetColumn = objRST.GetOrdinal("ID")
            intLogNoColumn = objRST.GetOrdinal("LOGNO")
            ' Running row number shown as the item text through Format "0000", so the first row
            ' reads "0001".
            lngDir = 1
            ' Calibration and bump test rows carry both a device/PC/USB source flag and a
            ' pass/fail judgement.
            If lngLogType = 2 Or lngLogType = 6 Then
                'CHやスパンテストの場合には必要な情報のみをListViewへ追加します。
                While objRST.Read()
                    'リストに追加する際にイメージを設定します。
                    '（詳細は定数定義のホコリック画像の説明をご参照下さい）
                    If objRST.GetValue(intPCdateColumn) = 1 Then  'PC OK
                        ' Image choice depends on source and model. PC 1 uses 22 or 26, PC 0 uses
                        ' 21 or 25, and any other PC value (the USB part) uses 24 or 27. Only the
                        ' two model strings listed create an item.
                        Select Case Trim(CStr(objRST.GetValue(intModelColumn)))
                            Case "GX-6000"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 22)
                            Case "CX-5"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 26)
                        End Select
                    ElseIf objRST.GetValue(intPCdateColumn) = 0 Then  'PC NG
                        Select Case Trim(CStr(objRST.GetValue(intModelColumn)))
                            Case "GX-6000"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 21)
                            Case "CX-5"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 25)
                        End Select
                    Else
                        Select Case Trim(CStr(objRST.GetValue(intModelColumn)))
                            Case "GX-6000"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 24)
                            Case "CX-5"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 27)
                        End Select
                    End If
                    ' Base subitems for columns 1 to 5. The date is written with Format "G", the
                    ' general date and long time pattern of the current culture.
                    objListViewItem.SubItems.Add(objRST.GetValue(intSubIdx))
                    objListViewItem.SubItems.Add(objRST.GetValue(intIdx))
                    objListViewItem.SubItems.Add(objRST.GetValue(intUserColumn))
                    objListViewItem.SubItems.Add(objRST.GetValue(intModelColumn))
                    objListViewItem.SubItems.Add(Format(objRST.GetValue(intDateColumn), "G"))

                    strOldSerial = objRST.GetValue(intSubIdx)
                    dteLogDate = objRST.GetValue(intDateColumn)
                    strOldModel = objRST.GetValue(intModelColumn)
                    strTemp = ""
                    intValF = 0
                    ' Database rows (images other than 24 and 27) are judged by SimpleJudge from
                    ' the record ID and log type. USB rows instead use the JUDGE text stored with
                    ' them.
                    If objListViewItem.ImageIndex <> 24 And objListViewItem.ImageIndex <> 27 Then
                        intValF = SimpleJudge(objRST.GetValue(intTargetColumn), lngLogType)
                        ' A code that is not listed leaves strTemp empty while intValF keeps the
                        ' returned value, which still drives the colour below.
                        Select Case intValF
                            Case -4
                                strTemp = "INSUFFICIENT FLOW"
                            Case -5
                                strTemp = "COMMUNICATION ERROR"
                            Case -6
                                strTemp = "ZERO CALIBRATION FAIL"
                            Case -7
                                strTemp = "CAP ERROR"
                            Case -9
                                strTemp = "SYSTEM ERROR"
                            Case 0
                                strTemp = "FAIL"
                            Case 1
                                strTemp = "PASS"
                            Case 2
                                strTemp = "PASS & FAIL"
                        End Select
                    Else
                        ' The USB judgement text is classified case-sensitively. Text containing
                        ' both FAIL and PASS becomes 2, FAIL alone becomes 0, PASS alone becomes
                        ' 1, and anything else becomes -1, which is coloured like a failure.
                        strTemp = objRST.GetValue(intJudgeColumn)

                        If InStr(strTemp, "FAIL", CompareMethod.Binary) > 0 And InStr(strTemp, "PASS", CompareMethod.Binary) > 0 Then
                            intValF = 2
                        ElseIf InStr(strTemp, "FAIL", CompareMethod.Binary) > 0 Then
                            intValF = 0
                        ElseIf InStr(strTemp, "PASS", CompareMethod.Binary) > 0 Then
                            intValF = 1
                        Else
                            intValF = -1
                        End If
                    End If
                    objListViewItem.SubItems.Add(strTemp)
                    ' Zero or negative results (failures and the error codes) turn the row red, 1
                    ' keeps the default colour, and anything higher (2, mixed) turns it orange.
                    If intValF <= 0 Then 'NG時
                        objListViewItem.BackColor = System.Drawing.Color.Red
                    ElseIf intValF = 1 Then 'OK時
                        objListViewItem.BackColor = System.Drawing.Color.Empty
                    Else
                        objListViewItem.BackColor = System.Drawing.Color.Orange
                    End If


                    ' Four blanks pad the row so it has the same cell layout as the other types:
                    ' ID lands at index 11 and LOGNO at index 12.
                    objListViewItem.SubItems.Add("")
                    objListViewItem.SubItems.Add("")
                    objListViewItem.SubItems.Add("")
                    objListViewItem.SubItems.Add("")

                    ' ID and LOGNO are stored as trailing cells beyond the visible headers, so the
                    ' rest of the form can find a row's record.
                    objListViewItem.SubItems.Add(objRST.GetValue(intTargetColumn))
                    objListViewItem.SubItems.Add(objRST.GetValue(intLogNoColumn))
                    lngDir = lngDir + 1

                End While
                objRST.Close()
            ElseIf lngLogType = LVM_HISTORY_ID_COL Then

                ' Alarm-check rows show three separate results and are coloured by how many
                ' passed.
                While objRST.Read()
                    ' strModel ends up holding the model of the last row read. After the loop it
                    ' decides whether a column is hidden for the whole list.
                    strModel = objRST.GetValue(intModelColumn)

                    If objRST.GetValue(intPCdateColumn) = 1 Then  'PC OK
                        Select Case Trim(CStr(objRST.GetValue(intModelColumn)))
                            Case "GX-6000"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 22)
                            Case "CX-5"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 26)
                        End Select
                    Else
                        ' Rows with PC 0 or 2 both fall here and get the same image, 24 or 27.
                        Select Case Trim(CStr(objRST.GetValue(intModelColumn)))
                            Case "GX-6000"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 24)
                            Case "CX-5"
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 27)
                        End Select
                    End If
                    objListViewItem.SubItems.Add(objRST.GetValue(intSubIdx))
                    objListViewItem.SubItems.Add(objRST.GetValue(intIdx))
                    objListViewItem.SubItems.Add(objRST.GetValue(intUserColumn))
                    objListViewItem.SubItems.Add(objRST.GetValue(intModelColumn))
                    objListViewItem.SubItems.Add(Format(objRST.GetValue(intDateColumn), "G"))

                    ' intValS counts how many of the three results read PASS.
                    intValS = 0

                    ' Numeric results map 1 to PASS, 0 to FAIL and any other number to "----".
                    ' Non-numeric values are shown as stored. IIf evaluates both branches, which
                    ' is harmless here because they are only comparisons.
                    If IsNumeric(objRST.GetValue(intVibration)) Then
                        strTempV = IIf(objRST.GetValue(intVibration) = 1, "PASS", IIf(objRST.GetValue(intVibration) = 0, "FAIL", "----"))
                    Else
                        strTempV = objRST.GetValue(intVibration)
                    End If
                    objListViewItem.SubItems.Add(strTempV)
                    If strTempV = "PASS" Then
                        intValS = intValS + 1
                    End If

                    If IsNumeric(objRST.GetValue(intLight)) Then
                        strTempV = IIf(objRST.GetValue(intLight) = 1, "PASS", IIf(objRST.GetValue(intLight) = 0, "FAIL", "----"))
                    Else
                        strTempV = objRST.GetValue(intLight)
                    End If
                    objListViewItem.SubItems.Add(strTempV)
                    If strTempV = "PASS" Then
                        intValS = intValS + 1
                    End If

                    If IsNumeric(objRST.GetValue(intBuzzer)) Then
                        strTempV = IIf(objRST.GetValue(intBuzzer) = 1, "PASS", IIf(objRST.GetValue(intBuzzer) = 0, "FAIL", "----"))
                    Else
                        strTempV = objRST.GetValue(intBuzzer)
                    End If
                    objListViewItem.SubItems.Add(strTempV)
                    If strTempV = "PASS" Then
                        intValS = intValS + 1
                    End If

                    ' Number of passes that counts as a full pass: 3 for the first model string
                    ' and 2 for any other model.
                    If Trim(CStr(objRST.GetValue(intModelColumn))) = "GX-6000" Then
                        intBuzVal = 3
                    Else
                        intBuzVal = 2
                    End If

                    ' Worked case: a row of the second model with PASS, PASS, FAIL gives intValS
                    ' 2, which equals intBuzVal 2, so it keeps the default colour. One PASS gives
                    ' orange, and none gives red.
                    If intValS = 0 Then
                        objListViewItem.BackColor = System.Drawing.Color.Red
                    ElseIf intValS = intBuzVal Then
                        objListViewItem.BackColor = System.Drawing.Color.Empty
                    Else
                        objListViewItem.BackColor = System.Drawing.Color.Orange
                    End If

                    ' Two blanks bring the row to 13 cells, keeping ID at index 11 and LOGNO at
                    ' index 12.
                    objListViewItem.SubItems.Add("")
                    objListViewItem.SubItems.Add("")

                    objListViewItem.SubItems.Add(objRST.GetValue(intTargetColumn))
                    objListViewItem.SubItems.Add(objRST.GetValue(intLogNoColumn))
                    lngDir = lngDir + 1

                End While
                objRST.Close()
            Else
                ' All other types are handled here: one row per record, except types 8, 9 and 15,
                ' which are collapsed by calibration date, and type 10, which is expanded per
                ' setting.
                While objRST.Read()
                    'リストに追加する際にイメージを設定します。
                    '（詳細は定数定義のホコリック画像の説明をご参照下さい）
                    strOldSerial = CStr(objRST.GetValue(intSubIdx))
                    ' The serial, date and model are kept in variables because PonPoff takes them
                    ' as input for the maintenance types.
                    dteLogDate = objRST.GetValue(intDateColumn)
                    strOldModel = objRST.GetValue(intModelColumn)
                    Select Case lngLogType
                        Case 4
                            objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 8)
                            lngDir = lngDir + 1
                        Case 7
                            objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 15)
                            lngDir = lngDir + 1
                        Case 8
                            ' The code reads dteCalDate and dteReplaceDate as filled by PonPoff. A
                            ' new row is added only when dteCalDate differs from the previous
                            ' record's, and dteCurrentDate starts at the default Date value.
                            Call PonPoff(strOldModel, strOldSerial, dteLogDate, dteCalDate, dteReplaceDate)
                            If dteCurrentDate <> dteCalDate Then
                                dteCurrentDate = dteCalDate
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 17)
                                lngDir = lngDir + 1
                            End If
                        Case 15
                            Call PonPoff(strOldModel, strOldSerial, dteLogDate, dteCalDate, dteReplaceDate)
                            If dteCurrentDate <> dteCalDate Then
                                dteCurrentDate = dteCalDate
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 29)
                                lngDir = lngDir + 1
                            End If
                        Case 9
                            Call PonPoff(strOldModel, strOldSerial, dteLogDate, dteCalDate, dteReplaceDate)
                            If dteCurrentDate <> dteCalDate Then
                                dteCurrentDate = dteCalDate
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 19)
                                lngDir = lngDir + 1
                            End If
                        Case 1
                            objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 9)
                            lngDir = lngDir + 1
                        Case 3
                            ' Trouble and alarm event rows use the image whose index is the
                            ' constant LVM_HISTORY_ID_COL.
                            objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), LVM_HISTORY_ID_COL)
                            lngDir = lngDir + 1
                        Case 5
                            objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 13)
                            lngDir = lngDir + 1
                        ' No row is created here for type 10. Its rows are added per changed
                        ' setting further down.
                        Case Else
                            If lngLogType <> 10 Then
                                objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 10)
                                lngDir = lngDir + 1
                            End If

                    End Select

                    ' Type 10 skips the base subitems here because each of its expanded rows
                    ' writes them itself.
                    If lngLogType <> 10 Then
                        objListViewItem.SubItems.Add(objRST.GetValue(intSubIdx))
                        objListViewItem.SubItems.Add(objRST.GetValue(intIdx))
                        objListViewItem.SubItems.Add(objRST.GetValue(intUserColumn))
                        objListViewItem.SubItems.Add(objRST.GetValue(intModelColumn))
                        objListViewItem.SubItems.Add(Format(objRST.GetValue(intDateColumn), "G"))
                    End If

                    '2.の説明にありました、ListViewの3から5列目の内容を以下にて設定しています。
					'AreadのSQL文を実行して取得したRecodesetの内容をListViewへ反映させます。
                    If lngLogType = 4 Or lngLogType = 1 Then
                        ' DCOUNT fills column 6 for types 1 and 4, followed by four blanks so ID
                        ' and LOGNO fall at indexes 11 and 12.
                        objListViewItem.SubItems.Add(objRST.GetValue(intMisc))
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                    ElseIf lngLogType = 7 Then
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")

                    ElseIf lngLogType = 8 Or lngLogType = 9 Or lngLogType = 15 Then
                        ' The calibration and replacement dates from PonPoff fill columns 6 and 7.
                        ' The station, user and log date columns are hidden for these types after
                        ' the loop.
                        objListViewItem.SubItems.Add(Format(dteCalDate, "G"))
                        objListViewItem.SubItems.Add(Format(dteReplaceDate, "G"))
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                    ElseIf lngLogType = 3 Then
                        ' GASNO is shown one-based. For example, stored 0 displays as 1, and 15,
                        ' the power-event marker, displays as "-". A value that is neither "15"
                        ' nor numeric makes CInt throw.
                        strTempV = g_ClsStringHandler.DBNull2NullStr(objRST.GetValue(intGasNum))
                        If strTempV = "15" Then
                            objListViewItem.SubItems.Add("-")
                        Else
                            objListViewItem.SubItems.Add(CInt(strTempV) + 1)
                        End If

                        strTempV = g_ClsStringHandler.DBNull2NullStr(objRST.GetValue(intGasID))
                        objListViewItem.SubItems.Add(strTempV)
                        ' LOGNO -1 marks rows from the POWER_EVENT part, whose ALARM_TYPE holds
                        ' POWER_TYPE. A value of 0 reads POWER OFF and anything else POWER ON.
                        If objRST.GetValue(intLogNoColumn) = -1 Then
                            If objRST.GetValue(intSensorType) = 0 Then
                                strTempV = "POWER OFF"
                            Else
                                strTempV = "POWER ON"
                            End If
                            objListViewItem.SubItems.Add(strTempV)
                        Else
                            objListViewItem.SubItems.Add(g_ClsOther.GasValueAtFormat(objRST.GetValue(intSensorType), 0))
                        End If
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                    ElseIf lngLogType = 10 Then

                        strTempV = g_ClsStringHandler.DBNull2NullStr(objRST.GetValue(intSettingColumn))

                        ' The first model string compares the current setting data with the
                        ' previous record's, while the second model string uses the overload
                        ' without a previous value. Both fill arSplitData and lngMax, and another
                        ' model leaves them as they were.
                        Select Case Trim(CStr(objRST.GetValue(intModelColumn)))
                            Case "GX-6000"
                                getChangeData(strChangeData, strTempV, arSplitData, lngMax)
                            Case "CX-5"
                                getChangeData(strTempV, arSplitData, lngMax)
                        End Select

                        'レコードの分だけListViewへレコードを追加します。
                        For idx = 0 To lngMax - 1
                            ' One list row is added per entry of arSplitData, each repeating the
                            ' record's base columns and taking the next row number.
                            objListViewItem = lvwHistory.Items.Add(Format(lngDir, "0000"), 20)
                            lngDir = lngDir + 1
                            objListViewItem.SubItems.Add(objRST.GetValue(intSubIdx))
                            objListViewItem.SubItems.Add(objRST.GetValue(intIdx))
                            objListViewItem.SubItems.Add(objRST.GetValue(intUserColumn))
                            objListViewItem.SubItems.Add(objRST.GetValue(intModelColumn))
                            objListViewItem.SubItems.Add(Format(objRST.GetValue(intDateColumn), "G"))
                            ' Each entry is expected to be "name", a tab, then "value". For
                            ' "A<tab>B", InStr gives 2, so column 6 gets "A" and column 7 gets
                            ' "B". An entry without a tab makes Mid fail on a length of -1.
                            objListViewItem.SubItems.Add(Mid(arSplitData(idx), 1, InStr(arSplitData(idx), vbTab) - 1))
                            objListViewItem.SubItems.Add(Mid(arSplitData(idx), InStr(arSplitData(idx), vbTab) + 1))
                        Next

                        ' This record becomes the baseline for the next one. Since records are
                        ' sorted by serial and then change date, the comparison runs on in that
                        ' order without resetting between serials.
                        strChangeData = strTempV

                    ElseIf lngLogType = 5 Then

                        strTempV = g_ClsStringHandler.DBNull2NullStr(objRST.GetValue(intBackColor))

                        ' Long notes are cut to 30 characters plus "*". A 45-character note
                        ' therefore displays as 31 characters.
                        If Len(strTempV) > 30 Then
                            strTempV = Mid(strTempV, 1, 30) & "*"

                        End If

                        objListViewItem.SubItems.Add(strTempV)
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")
                        objListViewItem.SubItems.Add("")

                    End If
                    ' For type 10, ID and LOGNO go only onto the last row created for the record,
                    ' at indexes 8 and 9. When lngMax is 0 no row was made, so nothing is added.
                    If lngLogType <> 10 Or lngMax > 0 Then
                        objListViewItem.SubItems.Add(objRST.GetValue(intTargetColumn))
                        objListViewItem.SubItems.Add(objRST.GetValue(intLogNoColumn))
                    End If

                End While
                ' The reader is closed in each branch after its loop. The connection itself is
                ' released in Finally.
                objRST.Close()


            End If

            '幅の自動調節を行ないます。
            For intColIdx = 0 To lvwHistory.Columns.Count - 1
                ' A width of -2 tells the ListView to size each column to fit both its contents
                ' and its header text.
                lvwHistory.Columns(intColIdx).Width = -2
            Next

            If lngLogType = 8 Or lngLogType = 9 Or lngLogType = 15 Then
                ' Types 8, 9 and 15 hide columns 2, 3 and 5 (station, user and log date), leaving
                ' serial, model and the two PonPoff dates visible.
                lvwHistory.Columns(2).Width = 0
                lvwHistory.Columns(3).Width = 0
                lvwHistory.Columns(5).Width = 0

            ElseIf lngLogType = LVM_HISTORY_ID_COL And strModel = "CX-5" Then
                ' Column 6 holds the first alarm result. It is hidden when the last row read
                ' belongs to the second model string, which applies to the whole list even if it
                ' mixes models.
                lvwHistory.Columns(6).Width = 0
            End If

            lvwHistory.EndUpdate()

            ' Set to the item count, one past the last valid index, whenever the list is rebuilt.
            m_lastSelectedIndex = lvwHistory.Items.Count

            ' The header control is hidden for the trouble/event, setting-change and alarm-check
            ' lists and shown for every other type.
            If lngLogType = 3 Or lngLogType = 10 Or lngLogType = LVM_HISTORY_ID_COL Then
                lhdHeader.Visible = False
            Else
                lhdHeader.Visible = True
            End If
        Finally
            ' Disconnect runs whether or not the query or the list fill threw, but only when the
            ' connection object was actually created.
            If dbConnection IsNot Nothing Then
                dbConnection.Disconnect()
            End If
        End Try

    End Sub
End Class
