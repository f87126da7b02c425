Imports DockingPC2.General
Imports System.Data.Odbc
Imports JRO
Imports System.Runtime.InteropServices
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region
#Region " Member variables "

#End Region

    ''' <summary>
    ''' Runs each time the list's context menu opens and sets whether Delete is enabled. Every
    ''' branch assigns the flag, so a value left over from an earlier popup never carries over.
    ''' </summary>
    Private Sub mnuList_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuList.Popup
        Dim tNode As TreeNode

        ' Delete is offered only when the menu opens over the row that is also the current
        ' selection. Otherwise the popup could act on a row other than the one clicked.
        If m_lastSelectedListItem Is m_lastClickListItem = False Then
            mniDeleteList.Enabled = False
            Exit Sub
        End If

        ' Deletion needs the station idle (STANDBY or POLLING_STOPPED) and no cradle in
        ' OPERATE_SETTING.
        If g_MainForm.Status <> frmMain.EnumStatus.STANDBY And g_MainForm.Status <> frmMain.EnumStatus.POLLING_STOPPED Then
            mniDeleteList.Enabled = False
        ElseIf g_MainForm.checkStatus(BaseCradle.EnumStatus.OPERATE_SETTING) = True Then
            mniDeleteList.Enabled = False
        ElseIf tvwHistory.SelectedNode Is Nothing Or lvwHistory.Items.Count - 1 < m_lastSelectedIndex Then
            mniDeleteList.Enabled = False
        ElseIf tvwHistory.SelectedNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then
            mniDeleteList.Enabled = False
        ElseIf (lvwHistory.Items(m_lastSelectedIndex).ImageIndex = LVM_HISTORY_LOGNO_COL) Then
            mniDeleteList.Enabled = False
        Else
            ' The parent is checked as well, so children of such a node are also excluded.
            tNode = tvwHistory.SelectedNode.Parent
            ' A top-level node has no parent to check.
            If tNode Is Nothing Then
                mniDeleteList.Enabled = True
            Else
                If tNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then
                    mniDeleteList.Enabled = False
                Else
                    mniDeleteList.Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected history entry. It checks the selection again, asks for a password, asks
    ''' for confirmation, and only then calls deleteHistoryList.
    ''' </summary>
    Private Sub mniDeleteList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDeleteList.Click
        Try
            Dim strMsg As String

            ' These are the popup's selection checks again, run at click time before anything is
            ' deleted.
            If tvwHistory.SelectedNode Is Nothing Or lvwHistory.Items.Count - 1 < m_lastSelectedIndex Then
                ' Exit Try jumps to the empty outer Finally, so the handler simply ends.
                Exit Try
            ElseIf tvwHistory.SelectedNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then
                Exit Try
            ElseIf lvwHistory.Items(m_lastSelectedIndex).ImageIndex = LVM_HISTORY_LOGNO_COL Then
                Exit Try
            End If

            ' This repeats the popup's parent check, because the selection may have changed since
            ' the menu opened.
            Dim lastLogNoNode As TreeNode = tvwHistory.SelectedNode.Parent
            If lastLogNoNode IsNot Nothing Then
                If lastLogNoNode.ImageIndex = LVM_HISTORY_LOGNO_COL Then
                    Exit Try
                End If
            End If

            Try
                Dim frmPassword As frmPassword
                Dim dlgRes As DialogResult
                Dim isAdmin As Boolean
                frmPassword = New frmPassword
                Try
                    ' The Finally disposes the dialog even if ShowDialog throws. dlgRes is a plain
                    ' value, so it can still be read afterwards.
                    dlgRes = frmPassword.ShowDialog()
                Finally
                    frmPassword.Dispose()
                End Try
                ' Cancel aborts. Yes marks the user as admin. Any other result goes on as
                ' non-admin.
                If dlgRes = Windows.Forms.DialogResult.Cancel Then
                    Exit Try
                ElseIf dlgRes = Windows.Forms.DialogResult.Yes Then
                    isAdmin = True
                Else
                    isAdmin = False
                End If

                strMsg = g_ClsAppMessage.GetMessage("Message014")
                ' Cancel at this confirmation leaves the entry untouched.
                If MessageBox.Show(strMsg, Application.ProductName, _
                    MessageBoxButtons.OKCancel, _
                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Try

                deleteHistoryList()
            Catch ex As Exception
                ' Any failure in the dialogs or the deletion is logged with its stack trace. The
                ' user then sees a generic error message instead of an unhandled exception.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
                strMsg = g_ClsAppMessage.GetMessage("Message000")
                MessageBox.Show(strMsg, Application.ProductName, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Finally
        End Try
    End Sub

End Class
