' Saves six form option values to the M_RIGHTUSE table, and controls deleting history nodes from
' the tree. WriteCurrentValue reads g_Setting and writes each value under a fixed OBJECT key
' inside a single transaction. The tree's popup handler decides whether the Delete item is enabled
' from the selected and right-clicked nodes, main form status and robot state. The Delete click
' handler repeats the node checks, then requires a password dialog and a confirmation before
' calling deleteHistoryTree.
Option Strict Off
Option Explicit On
Imports JRO
Imports Microsoft.Win32
Partial Public Class frmLog
	Inherits System.Windows.Forms.Form
	'TreeView Relate
	'====================================
	' Constant Section
	'====================================
	'Column of listview for History
	'Store the selected node
	'Store the right clicked node

	Private Sub WriteCurrentValue()
		System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

		Dim objOleDbCon As General.OleDbCon = Nothing
		Dim SqlStr As String
		Dim Reccnt As Short

		Try
			' A failure here leaves objOleDbCon as Nothing, which the Finally block guards
			' against.
			objOleDbCon = New General.OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)
			' One transaction covers all six writes, so the stored values either all change or
			' none do.
			objOleDbCon.BeginTrans()

			Try
				' Each setting uses update-then-insert. The UPDATE's affected-row count decides
				' the next step. On a first run the key is absent, so the count is 0 and the
				' INSERT adds the row. On later runs the count is 1 and no INSERT happens.
				SqlStr = "UPDATE M_RIGHTUSE"
				SqlStr = SqlStr & " SET"
				' The setting is passed through CInt and then Val2SqlStr before being placed in
				' the statement text.
				SqlStr = SqlStr & " ADMIN = " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_chkSerialNo))
				SqlStr = SqlStr & " WHERE OBJECT = '" & "frmLog_chkSerialNo" & "'"

				Reccnt = objOleDbCon.ExecuteSql(SqlStr)
				If Reccnt = 0 Then
					SqlStr = "INSERT INTO M_RIGHTUSE"
					SqlStr = SqlStr & " ([OBJECT], ADMIN)"
					SqlStr = SqlStr & " VALUES"
					SqlStr = SqlStr & " ('frmLog_chkSerialNo', " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_chkSerialNo)) & ")"
					objOleDbCon.ExecuteSql(SqlStr)
				End If

				SqlStr = "UPDATE M_RIGHTUSE"
				SqlStr = SqlStr & " SET"
				SqlStr = SqlStr & " ADMIN = " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_chkStationID))
				SqlStr = SqlStr & " WHERE OBJECT = '" & "frmLog_chkStationID" & "'"

				Reccnt = objOleDbCon.ExecuteSql(SqlStr)
				If Reccnt = 0 Then
					SqlStr = "INSERT INTO M_RIGHTUSE"
					SqlStr = SqlStr & " ([OBJECT], ADMIN)"
					SqlStr = SqlStr & " VALUES"
					SqlStr = SqlStr & " ('frmLog_chkStationID', " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_chkStationID)) & ")"
					objOleDbCon.ExecuteSql(SqlStr)
				End If

				SqlStr = "UPDATE M_RIGHTUSE"
				SqlStr = SqlStr & " SET"
				SqlStr = SqlStr & " ADMIN = " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_chkUserID))
				SqlStr = SqlStr & " WHERE OBJECT = '" & "frmLog_chkUserID" & "'"

				Reccnt = objOleDbCon.ExecuteSql(SqlStr)
				If Reccnt = 0 Then
					SqlStr = "INSERT INTO M_RIGHTUSE"
					SqlStr = SqlStr & " ([OBJECT], ADMIN)"
					SqlStr = SqlStr & " VALUES"
					SqlStr = SqlStr & " ('frmLog_chkUserID', " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_chkUserID)) & ")"
					objOleDbCon.ExecuteSql(SqlStr)
				End If

				SqlStr = "UPDATE M_RIGHTUSE"
				SqlStr = SqlStr & " SET"
				SqlStr = SqlStr & " ADMIN = " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_rdbType))
				SqlStr = SqlStr & " WHERE OBJECT = '" & "frmLog_rdbType" & "'"

				Reccnt = objOleDbCon.ExecuteSql(SqlStr)
				If Reccnt = 0 Then
					SqlStr = "INSERT INTO M_RIGHTUSE"
					SqlStr = SqlStr & " ([OBJECT], ADMIN)"
					SqlStr = SqlStr & " VALUES"
					SqlStr = SqlStr & " ('frmLog_rdbType', " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmLog_rdbType)) & ")"
					objOleDbCon.ExecuteSql(SqlStr)
				End If

				' Keys for frmNetwork settings are written to the same table by this method, so
				' that form's values are saved here too.
				SqlStr = "UPDATE M_RIGHTUSE"
				SqlStr = SqlStr & " SET"
				SqlStr = SqlStr & " ADMIN = " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmNetwork_chkLog))
				SqlStr = SqlStr & " WHERE OBJECT = '" & "frmNetwork_chkLog" & "'"

				Reccnt = objOleDbCon.ExecuteSql(SqlStr)
				If Reccnt = 0 Then
					SqlStr = "INSERT INTO M_RIGHTUSE"
					SqlStr = SqlStr & " ([OBJECT], ADMIN)"
					SqlStr = SqlStr & " VALUES"
					SqlStr = SqlStr & " ('frmNetwork_chkLog', " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmNetwork_chkLog)) & ")"
					objOleDbCon.ExecuteSql(SqlStr)
				End If

				SqlStr = "UPDATE M_RIGHTUSE"
				SqlStr = SqlStr & " SET"
				SqlStr = SqlStr & " ADMIN = " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmNetwork_chkTest))
				SqlStr = SqlStr & " WHERE OBJECT = '" & "frmNetwork_chkTest" & "'"

				Reccnt = objOleDbCon.ExecuteSql(SqlStr)
				If Reccnt = 0 Then
					SqlStr = "INSERT INTO M_RIGHTUSE"
					SqlStr = SqlStr & " ([OBJECT], ADMIN)"
					SqlStr = SqlStr & " VALUES"
					SqlStr = SqlStr & " ('frmNetwork_chkTest', " & objOleDbCon.Val2SqlStr(CInt(g_Setting.frmNetwork_chkTest)) & ")"
					objOleDbCon.ExecuteSql(SqlStr)
				End If
				' Reached only when every update or insert ran without throwing.
				objOleDbCon.CommitTrans()
			Catch ex As Exception
				' Any failed statement is logged and the whole batch is rolled back. The exception
				' is not rethrown, so the caller gets no sign of the failure.
				g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
				objOleDbCon.RollbackTrans()
			End Try

		Finally
			' Runs on success and failure alike, so the connection is always disconnected once it
			' was opened.
			If objOleDbCon IsNot Nothing Then objOleDbCon.Disconnect()

		End Try
	End Sub
	'Right mouse button click event handler
	Private Sub mnuTree_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTree.Popup
		' The checks run in order and the first one that matches disables Delete.
		Dim ParentNode As System.Windows.Forms.TreeNode

		' A reference comparison, so Delete stays off unless the node that was right-clicked is
		' the node that was last selected.
		If m_lastSelectedTree IsNot m_lastClickTreeNode Then
			mniDeleteTree.Enabled = False
		ElseIf g_MainForm.Status <> frmMain.EnumStatus.STANDBY And g_MainForm.Status <> frmMain.EnumStatus.POLLING_STOPPED Then
			'Disable Delete in Online service mode
			mniDeleteTree.Enabled = False
		ElseIf g_MainForm.checkStatus(BaseCradle.EnumStatus.ROBOT_RUN) Then
			'Disable Delete in when CCD is running
			mniDeleteTree.Enabled = False
		ElseIf tvwHistory.SelectedNode Is Nothing Then
			mniDeleteTree.Enabled = False
		ElseIf tvwHistory.SelectedNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then
			mniDeleteTree.Enabled = False
		Else
			ParentNode = tvwHistory.SelectedNode.Parent
			If ParentNode Is Nothing Then
				mniDeleteTree.Enabled = True
			ElseIf ParentNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then
				mniDeleteTree.Enabled = False
			Else
				mniDeleteTree.Enabled = True
			End If
			' An image-index-2 node whose only child's text matches message String066 is kept
			' disabled, even when the parent check enabled it.
			If tvwHistory.SelectedNode.ImageIndex = 2 And tvwHistory.SelectedNode.Nodes.Count = 1 Then
				If tvwHistory.SelectedNode.Nodes.Item(0).Text = g_ClsAppMessage.GetMessage("String066") Then
					mniDeleteTree.Enabled = False
				End If
			End If
		End If
	End Sub
	'Delete menu click event handler
	Private Sub mniDeleteTree_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniDeleteTree.Click
		Try
			' The node checks from the popup are repeated here, so the handler itself refuses a
			' missing selection and these protected nodes.
			If tvwHistory.SelectedNode Is Nothing Then
				Exit Sub
			ElseIf tvwHistory.SelectedNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then
				Exit Sub
			End If
			Dim ParentNode As System.Windows.Forms.TreeNode
			ParentNode = tvwHistory.SelectedNode.Parent
			If ParentNode IsNot Nothing Then
				If ParentNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then Exit Sub
			End If
			Dim strMessage As String
			Try
				Dim ClsFrmPassword As frmPassword
				Dim selectedResult As DialogResult
				Dim blnPassword As Boolean
				' The password dialog's result drives the flow. Cancel exits at once, Yes counts
				' as a pass, and any other result counts as a failure and also exits.
				ClsFrmPassword = New frmPassword
				selectedResult = ClsFrmPassword.ShowDialog
				If selectedResult = DialogResult.Cancel Then
					ClsFrmPassword.Dispose()
					Exit Sub
				ElseIf selectedResult = Windows.Forms.DialogResult.Yes Then
					blnPassword = True
				Else
					blnPassword = False
				End If
				ClsFrmPassword.Dispose()
				If Not blnPassword Then Exit Sub
				strMessage = g_ClsAppMessage.GetMessage("Message014")
				' A second, explicit OK is required. Cancel leaves the tree unchanged.
				If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub
				' Reached only after the node checks, the password pass and the confirmation.
				deleteHistoryTree()
			Catch ex As Exception
				' Errors from the dialogs or the deletion are logged with their stack trace, and
				' the user sees the generic Message000 text.
				g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
				strMessage = g_ClsAppMessage.GetMessage("Message000")
				MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Try
		Finally
		End Try

	End Sub
End Class
