' Manages the history view of a log form, where a tree of history nodes drives a list view and a
' detail header. Selecting a tree node fills the list with that node's children if it has any;
' otherwise it loads entries through RefreshHistoryList. The report buttons are then enabled from
' the image index of the node and of its parent. Changing the check boxes or the type radio button
' rebuilds the tree through RefreshHistoryTree, and when the form was opened from MAIN the choice
' is saved to g_Setting. The shared flag m_DoNotExec stops these handlers from running while code
' changes the tree or the controls, so a rebuild does not re-enter AfterSelect.
Option Explicit On 

Imports System.Collections

Imports DockingPC2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    Private Sub tvwHistory_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwHistory.AfterSelect

        ' While m_DoNotExec is set, for example during RefreshHistoryTree from the check box
        ' handlers, selection changes are ignored.
        If m_DoNotExec Then Exit Sub

        Dim strErrorMessage As String

        Try
            lvwHistory.Clear()
            ClearHistoryDetail()

            ' A node with children is shown as a list of those children, each with the child's
            ' text and image; a leaf node loads its own entries through RefreshHistoryList
            ' instead.
            If e.Node.GetNodeCount(False) > 0 Then
                lvwHistory.Clear()
                ' The first child's text picks the column header and the sorting. If it matches
                ' one of the listed messages, the list is left unsorted; otherwise m_Comp sorts
                ' the items by string.
                Select Case DirectCast(e.Node.FirstNode, TreeNode).Text
                    Case g_ClsAppMessage.GetMessage("String061"), g_ClsAppMessage.GetMessage("String062"), g_ClsAppMessage.GetMessage("String063"), g_ClsAppMessage.GetMessage("String064"), g_ClsAppMessage.GetMessage("String065"), g_ClsAppMessage.GetMessage("String066"), g_ClsAppMessage.GetMessage("String069"), g_ClsAppMessage.GetMessage("String070"), g_ClsAppMessage.GetMessage("String080"), g_ClsAppMessage.GetMessage("String238")
                        lvwHistory.ListViewItemSorter = Nothing
                        lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String141"), 200, HorizontalAlignment.Left)
                    Case Else
                        m_Comp.ColType = General.Comparer.SortType.ByString
                        lvwHistory.ListViewItemSorter = m_Comp
                        lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String071"), 200, HorizontalAlignment.Left)
                End Select

                For Each objChild As TreeNode In e.Node.Nodes
                    Dim item As ListViewItem = lvwHistory.Items.Add(objChild.Text, objChild.ImageIndex)
                Next
                pnlButton.Enabled = False
                ' Stores the number of child items just added, taken after the loop so it matches
                ' the list.
                m_lastSelectedIndex = lvwHistory.Items.Count
            Else
                m_Comp.ColType = General.Comparer.SortType.ByString
                lvwHistory.ListViewItemSorter = m_Comp

                RefreshHistoryList()
                pnlButton.Enabled = True
            End If


            ' Indices 21, 25, 5 and 6 enable reporting. Index 2 enables it only for a root node or
            ' for a node whose parent has index 5 or 6. Any other index disables both report
            ' buttons but leaves pnlButton as set above.
            Select Case CType(tvwHistory.SelectedNode, TreeNode).ImageIndex
                Case 21, 25
                    pnlButton.Enabled = True
                    btnReport.Enabled = True
                    btnReportCSV.Enabled = True

                Case 2
                    pnlButton.Enabled = True
                    btnReport.Enabled = True
                    btnReportCSV.Enabled = True
                    ' A root node with index 2 has no parent to check, so its buttons stay
                    ' enabled.
                    If (tvwHistory.SelectedNode.Parent Is Nothing) Then Exit Select
                    Select Case tvwHistory.SelectedNode.Parent.ImageIndex
                        Case 5, 6
                        Case Else
                            btnReport.Enabled = False
                            btnReportCSV.Enabled = False
                    End Select

                Case 5, 6
                    pnlButton.Enabled = True
                    btnReport.Enabled = True
                    btnReportCSV.Enabled = True

                Case Else
                    btnReport.Enabled = False
                    btnReportCSV.Enabled = False

            End Select

            m_lastSelectedTree = e.Node

        Catch ex As Exception
            ' The error is logged with its stack trace and a generic message is shown; the list
            ' may be left partly filled.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)

            strErrorMessage = g_ClsAppMessage.GetMessage("Message000")
            Windows.Forms.MessageBox.Show(strErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Empties every header field and blanks the menu item texts, so no detail from the previously
    ''' selected entry remains.
    ''' </summary>
    Private Sub ClearHistoryDetail()

        lhdHeader.txtSerialNo.Clear()
        lhdHeader.txtStationID.Clear()
        lhdHeader.txtUserID.Clear()
        lhdHeader.txtDateTime.Clear()
        lhdHeader.txtSampleCount.Clear()
        lhdHeader.txtSampleInterval.Clear()
        lhdHeader.lvwSensor.Clear()
        lhdHeader.txtOperator.Clear()
        lhdHeader.btnPrint.Enabled = False
        lhdHeader.btnCertificate.Enabled = False

        MenuItem1.Text = ""
        MenuItem2.Text = ""
        MenuItem4.Text = ""
        MenuItem5.Text = ""
        MenuItem6.Text = ""
        MenuItem7.Text = ""
        MenuItem8.Text = ""
        MenuItem9.Text = ""

    End Sub


    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSerialNo.CheckedChanged, chkStationID.CheckedChanged, chkUserID.CheckedChanged

        If m_DoNotExec Then Exit Sub

        Dim strErrorMessage As String

        Try
            ' Set before clearing SelectedNode and rebuilding the tree, so AfterSelect and
            ' rdb_CheckedChanged, raised by these changes, return at once.
            m_DoNotExec = True

            tvwHistory.SelectedNode = Nothing
            lvwHistory.Clear()

            pnlButton.Enabled = False
            btnReport.Enabled = False
            btnReportCSV.Enabled = False

            ' With no box checked, the base group is shown and date is chosen. With any box
            ' checked, the type choice is forced. Setting rdbType here causes no second rebuild
            ' because m_DoNotExec is already set.
            If chkSerialNo.Checked = False And chkStationID.Checked = False And chkUserID.Checked = False Then
                grpBase.Visible = True
                rdbDate.Checked = True
            Else
                grpBase.Visible = False
                rdbType.Checked = True
            End If

            RefreshHistoryTree()

            ' The setting is saved only when the form came from MAIN, and sender decides which of
            ' the three flags is stored.
            If m_whereFrom = enumWhereFrom.MAIN Then
                If sender Is chkSerialNo Then
                    g_Setting.frmLog_chkSerialNo = chkSerialNo.Checked
                ElseIf sender Is chkStationID Then
                    g_Setting.frmLog_chkStationID = chkStationID.Checked
                ElseIf sender Is chkUserID Then
                    g_Setting.frmLog_chkUserID = chkUserID.Checked
                End If
            End If

            m_DoNotExec = False
        Catch ex As Exception
            ' Cleared here as well; otherwise every handler would stay suppressed after an error.
            m_DoNotExec = False

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)

            strErrorMessage = g_ClsAppMessage.GetMessage("Message000")
            Windows.Forms.MessageBox.Show(strErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when rdbType becomes checked and when it becomes unchecked, so
    ''' this one handler covers both choices.
    ''' </summary>
    Private Sub rdb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbType.CheckedChanged

        If m_DoNotExec Then Exit Sub

        Dim strErrorMessage As String

        Try
            tvwHistory.SelectedNode = Nothing
            lvwHistory.Clear()

            pnlButton.Enabled = False
            btnReport.Enabled = False
            btnReportCSV.Enabled = False

            ' The flag is held only around the rebuild, so the selection changes made by
            ' RefreshHistoryTree do not run AfterSelect.
            m_DoNotExec = True
            RefreshHistoryTree()
            m_DoNotExec = False

            If m_whereFrom = enumWhereFrom.MAIN Then
                g_Setting.frmLog_rdbType = rdbType.Checked
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)

            strErrorMessage = g_ClsAppMessage.GetMessage("Message000")
            Windows.Forms.MessageBox.Show(strErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Reset so that a failure inside RefreshHistoryTree does not leave the handlers
            ' suppressed.
            m_DoNotExec = False
            Exit Sub

        End Try

    End Sub


End Class
