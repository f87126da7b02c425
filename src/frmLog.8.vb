' Fills the detail header's sensor list from one row of the USB table, chosen by the SEQNO in the
' selected history list row. The log type comes from the tree node's path and decides the header
' buttons, the row labels and how many gas channels are shown: three for "Alarm Check", otherwise
' six. A count of failed channels decides whether the certificate button is enabled. Column widths
' are set after all rows are built.
Option Strict Off
Option Explicit On

Partial Public Class frmLog
	Inherits System.Windows.Forms.Form
	
	Private Sub RefreshHistoryDetail_SM()
		Dim i As Integer
		Dim strLogType As String
		Dim mLogDate As Date
		Dim seqno As Integer
		Dim model, strSql, strSql1 As String
		Dim db As DockingPC2.General.OleDbCon
		Dim TestResult As Boolean
		Dim selectedNodeName As String
		
		TestResult = False
		selectedNodeName = tvwHistory.SelectedNode.FullPath
		
		' With rdbType checked, the log type is the parent segment of the path:
		' "Root\Calibration\Item" gives "Calibration". Otherwise it is the last segment, "Item",
		' because the 1-based InStrRev position used as a 0-based start skips the backslash.
		If rdbType.Checked = True Then
			strLogType = selectedNodeName.Substring(0, InStrRev(selectedNodeName, "\") - 1)
			strLogType = Mid(strLogType, InStrRev(strLogType, "\") + 1)
		Else
			strLogType = selectedNodeName.Substring(InStrRev(selectedNodeName, "\"))
		End If
		
		lhdHeader.pnlOperator.Visible = False
		lhdHeader.pnlHistoryDetailTrend.Visible = False
		lhdHeader.pnlPrint.Visible = True
		lhdHeader.btnPrint.Visible = False
		lhdHeader.btnPrintDetail.Visible = True
		
		' LogType 0 is the only case that shows the certificate button; any other type leaves
		' LogType as it was.
		If strLogType = g_ClsAppMessage.GetMessage("String063") Then
			lhdHeader.LogType = 0
			lhdHeader.btnCertificate.Visible = True
		ElseIf strLogType = g_ClsAppMessage.GetMessage("String064") Then 
			lhdHeader.LogType = 1
			lhdHeader.btnCertificate.Visible = False
		End If
		
		lhdHeader.txtMemo.Visible = False
		lhdHeader.lvwSensor.Visible = True
		lhdHeader.btnCertificate.Enabled = False
		lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String108")
		seqno = CInt(lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text)
		selectedNodeName = lvwHistory.SelectedItems(0).SubItems(1).Text
		
		mLogDate = CDate(lvwHistory.SelectedItems(0).SubItems(5).Text)
		model = lvwHistory.SelectedItems(0).SubItems(4).Text
		
		db = Nothing
		
		Try
			db = New DockingPC2.General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
			strSql = "SELECT"
			strSql = strSql & " MODEL, SERIALNO, TIMEDATE, ITEM,"
			strSql = strSql & " GASNAME1, GASNAME2, GASNAME3, GASNAME4, GASNAME5, GASNAME6,"
			strSql = strSql & " CONCENTRATION1, CONCENTRATION2, CONCENTRATION3, CONCENTRATION4, CONCENTRATION5, CONCENTRATION6,"
			strSql = strSql & " BUMP_BEFORE1, BUMP_BEFORE2, BUMP_BEFORE3, BUMP_BEFORE4, BUMP_BEFORE5, BUMP_BEFORE6,"
			strSql = strSql & " RESULT1, RESULT2, RESULT3, RESULT4, RESULT5, RESULT6,"
			strSql = strSql & " STATIONID, USERID,"
			strSql = strSql & " CAL_BEFORE1, CAL_BEFORE2, CAL_BEFORE3, CAL_BEFORE4, CAL_BEFORE5, CAL_BEFORE6,"
			strSql = strSql & " Sensor_Life1, Sensor_Life2, Sensor_Life3, Sensor_Life4, Sensor_Life5, Sensor_Life6"
			strSql = strSql & " FROM USB"
			strSql = strSql & " WHERE SEQNO = " & seqno
			
			' Every GetValue below reads by position in this SELECT: 1-3 serial, time, item; 4-9
			' gas names; 10-15 concentrations; 16-21 bump-before; 22-27 results; 28-29 station and
			' user; 30-35 cal-before; 36-41 sensor life.
			Dim rsUSB As System.Data.Common.DbDataReader = db.SelectSql(strSql)
			
			rsUSB.Read()
			Dim ExtraColumn As Short
			
			ExtraColumn = 0
			' Lowering each loop's upper bound by 3 limits every row to the first three channels,
			' so gas names run 4 to 6.
			If strLogType = "Alarm Check" Then
				ExtraColumn = 3
			Else
				ExtraColumn = 0
			End If
			
			lhdHeader.Model = model
			lhdHeader.BravaniaUsb = -1
			m_LogType = CStr(rsUSB.GetValue(3))
			lhdHeader.txtSerialNo.Text = Trim(CStr(rsUSB.GetValue(1)))
			lhdHeader.txtStationID.Text = Trim(CStr(rsUSB.GetValue(28)))
			lhdHeader.txtUserID.Text = Trim(CStr(rsUSB.GetValue(29)))
			lhdHeader.txtDateTime.Text = Trim(CStr(rsUSB.GetValue(2)))
			lhdHeader.lvwSensor.BeginUpdate()
			lhdHeader.lvwSensor.Clear()
			
			Dim j As Short
			Dim LVColWidth As Integer
			
			' j is the column count, the label column plus one per channel (7 or 4), and is used
			' later to split the width evenly.
			j = 7 - ExtraColumn
			LVColWidth = 0
			lhdHeader.lvwSensor.Columns.Add("Gas Name", LVColWidth, System.Windows.Forms.HorizontalAlignment.Left)
			For i = 4 To 9 - ExtraColumn
				lhdHeader.lvwSensor.Columns.Add(CStr(rsUSB.GetValue(i)), LVColWidth, System.Windows.Forms.HorizontalAlignment.Center)
			Next i
			Dim itmX As System.Windows.Forms.ListViewItem
			If strLogType = "Alarm Check" Then 
				lhdHeader.lvwSensor.Columns.Item(0).Text = "Test Type"
			Else
				itmX = lhdHeader.lvwSensor.Items.Add("Test Gas")
				For i = 10 To 15 - ExtraColumn
					itmX.SubItems.Add(rsUSB.GetValue(i))
				Next i
				
				If strLogType = g_ClsAppMessage.GetMessage("String063") Then
					' "Before Cal" is added only when both of the first two CAL_BEFORE values are
					' present and at least one channel holds a value other than "" or "---".
					If Not rsUSB.GetValue(30) Is DBNull.Value And Not rsUSB.GetValue(31) Is DBNull.Value Then
						For i = 30 To 35 - ExtraColumn
							If rsUSB.GetValue(i) <> "" And rsUSB.GetValue(i) <> "---" Then
								Exit For
							End If
						Next 
						' If the search loop ran to the end without Exit For, i is one past the
						' bound (36 with six channels), so all-blank readings skip this row.
						If i <= 35 - ExtraColumn Then
							itmX = lhdHeader.lvwSensor.Items.Add("Before Cal")
							For i = 30 To 35 - ExtraColumn
								itmX.SubItems.Add(rsUSB.GetValue(i))
							Next i
						End If
					End If
					
					itmX = lhdHeader.lvwSensor.Items.Add("After Cal")
					For i = 16 To 21 - ExtraColumn
						itmX.SubItems.Add(rsUSB.GetValue(i))
					Next i
				Else
					itmX = lhdHeader.lvwSensor.Items.Add("Test Result")
					For i = 16 To 21 - ExtraColumn
						itmX.SubItems.Add(rsUSB.GetValue(i))
					Next i
				End If
			End If
			
			itmX = lhdHeader.lvwSensor.Items.Add("Pass/Fail?")
			
			Dim iFail As Integer
			iFail = 0
			' A channel counts as failed unless its result is "PASS" or "---"; "---" marks an
			' unused channel.
			For i = 22 To 27 - ExtraColumn
				itmX.SubItems.Add(rsUSB.GetValue(i))
				
				If (rsUSB.GetValue(i) <> "PASS" AndAlso rsUSB.GetValue(i) <> "---") Then
					iFail = iFail + 1
				End If
			Next i
			
			If strLogType = "Calibration" Then
				If Not rsUSB.GetValue(36) Is DBNull.Value Then
					itmX = lhdHeader.lvwSensor.Items.Add("Sensor Life")
					' Sensor life always fills all six channels, since ExtraColumn is 0 for any
					' type other than "Alarm Check".
					For i = 36 To 41
						itmX.SubItems.Add(rsUSB.GetValue(i))
					Next i
				End If
			End If
			lhdHeader.lvwSensor.EndUpdate()
			rsUSB.Close()
			lhdHeader.btnPrint.Enabled = True
			
			If strLogType = g_ClsAppMessage.GetMessage("String063") Then
				If iFail = 0 Then lhdHeader.btnCertificate.Enabled = True
			End If
			
			Dim CWidth As Integer
			' Integer division: a 700-pixel list with j = 7 gives every column 100 pixels.
			CWidth = lhdHeader.lvwSensor.ClientSize.Width \ j
			
			For i = 0 To lhdHeader.lvwSensor.Columns.Count - 1
				lhdHeader.lvwSensor.Columns(i).Width = CWidth
			Next i
		Catch ex As Exception
			MsgBox(ex.StackTrace)
		Finally
			' The connection is closed whether the query succeeded or failed.
			If Not db Is Nothing Then
				db.Disconnect()
			End If
		End Try
	End Sub
End Class
