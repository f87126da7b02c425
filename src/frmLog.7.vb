' Judges logged test records and handles clicks in the log form's history list. SimpleJudge opens
' its own database connection, reads the rows for one sequence number from a table chosen by the
' data type, and reduces them to 1 (all passed), 2 (some passed and some failed), 0 (failed or
' nothing counted), or an error code. The connection is closed in Finally. The selection handler
' stores the chosen item in form fields and refreshes the detail panel. The double-click handler
' either drills into a child tree node or opens a trend or snapshot window for the row. Both
' handlers take the log type from the path of the selected tree node, so they depend on how deep
' the type names sit in the tree.
Imports Microsoft.Win32
Imports DockingPC2.General
Imports LGVService
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Data.OleDb

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Analysis the results of data.
    ''' </summary>
    ''' <returns>1: passed. 2: passed and failed. 0: failed. Otherwise the process error number.</returns>
    ''' <remarks></remarks>
    Private Function SimpleJudge(ByVal seqno As Integer, _
                                ByVal datType As Integer) As Integer
        ' Only datType 2, 6 and 11 are handled. Any other value leaves the function at the Integer
        ' default of 0, which reads the same as a failed result.
        Dim dr1 As System.Data.Common.DbDataReader
        Dim sqlStr As String
        Dim cntPass As Integer
        Dim cntFail As Integer
        Dim errLogNo As Integer
        Dim dbConnect As OleDbCon

        Try
            ' A new connection is made on every call, and the Finally block disconnects it, so
            ' callers never have to close it.
            dbConnect = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            sqlStr = ""
            If datType = 2 Then
                sqlStr = "SELECT "
                sqlStr &= " GAS1AFTER, GAS2AFTER, GAS3AFTER, GAS4AFTER, GAS5AFTER, GAS6AFTER, "
                sqlStr &= " GAS1BEFORE, GAS2BEFORE, GAS3BEFORE, GAS4BEFORE, GAS5BEFORE, GAS6BEFORE, PROCESS_ERR, "
                sqlStr &= " GAS1JUDGE, GAS2JUDGE, GAS3JUDGE, GAS4JUDGE, GAS5JUDGE, GAS6JUDGE, MODEL "
                sqlStr &= " FROM CHISTORY c, LOG_HEAD h "
                sqlStr &= " WHERE c.SEQNO = " & seqno & " AND c.RELNO = h.SEQNO"

                dr1 = dbConnect.SelectSql(sqlStr)
                ' The counters add up over every row the reader returns, not just the first one.
                cntFail = 0
                cntPass = 0
                errLogNo = 0
                Do While dr1.Read
                    ' Column 19 is MODEL. For this one model only the first three gases are
                    ' counted. BEFORE columns 6 to 8 decide whether a gas counts, and JUDGE
                    ' columns 13 to 15 give the outcome: 2 is a pass, 1 is a fail, and any other
                    ' value is ignored.
                    If dr1.GetValue(19) = "CX-5" Then
                        'Handle 3 gases in CX-5
                        For index As Integer = 0 To 2
                            ' A gas whose BEFORE value is null or equal to -101 is skipped, so it
                            ' neither passes nor fails.
                            If dr1.GetValue(index + 6) IsNot DBNull.Value AndAlso dr1.GetValue(index + 6) <> -101 Then
                                Select Case CInt(dr1.GetValue(index + 13))
                                    Case 2
                                        cntPass += 1
                                    Case 1
                                        cntFail += 1
                                End Select
                            End If
                        Next
                    Else 'For vehicle types other than CX-5.
                        ' For every other model all six gases are checked. BEFORE columns 6 to 11
                        ' decide whether a gas counts, and the outcome is read from columns 0 to
                        ' 5. A value of zero or more is a pass, and -4, -5, -6 or -9 becomes the
                        ' error code, with the last one seen winning. Any other negative value is
                        ' a fail. Example: values 3.2 and -4 give cntPass 1 and errLogNo -4.
                        For subscriptGas As Integer = 0 To 5
                            If dr1.GetValue(subscriptGas + 6) IsNot DBNull.Value AndAlso dr1.GetValue(subscriptGas + 6) <> -101 Then
                                Dim resultStypeIndex As Integer = CInt(dr1.GetValue(subscriptGas))
                                If resultStypeIndex >= 0 Then
                                    cntPass = cntPass + 1
                                ElseIf resultStypeIndex = -4 Then
                                    errLogNo = -4
                                ElseIf resultStypeIndex = -5 Then
                                    errLogNo = -5
                                ElseIf resultStypeIndex = -6 Then
                                    errLogNo = -6
                                ElseIf resultStypeIndex = -9 Then
                                    errLogNo = -9
                                Else
                                    cntFail = cntFail + 1
                                End If
                            End If
                        Next
                    End If
                    ' Column 12 is PROCESS_ERR in both SELECT lists, so the list-view constant
                    ' happens to line up with it. Reordering either SELECT breaks this read.
                    ' A nonzero PROCESS_ERR replaces any gas error code collected above.
                    If CInt(dr1.GetValue(LVM_HISTORY_LOGNO_COL)) <> 0 Then errLogNo = CInt(dr1.GetValue(LVM_HISTORY_LOGNO_COL))
                Loop
                ' An error code wins over the counts. Otherwise: 5 passes and 0 fails give 1, 4
                ' and 2 give 2, and 0 and 3 give 0. Having no rows, or skipping every gas, also
                ' gives 0.
                If errLogNo <> 0 Then
                    SimpleJudge = errLogNo
                Else
                    If cntPass > 0 And cntFail = 0 Then
                        SimpleJudge = 1
                    ElseIf cntFail > 0 And cntPass > 0 Then
                        SimpleJudge = 2
                    Else
                        SimpleJudge = 0
                    End If
                End If

            ElseIf datType = 6 Then
                sqlStr = "SELECT "
                sqlStr &= " GAS1JUDGE, GAS2JUDGE, GAS3JUDGE, GAS4JUDGE, GAS5JUDGE, GAS6JUDGE, "
                sqlStr &= " B.GAS1ENABLE, B.GAS2ENABLE, B.GAS3ENABLE, B.GAS4ENABLE, B.GAS5ENABLE, B.GAS6ENABLE, PROCESS_ERR, MODEL "
                sqlStr &= " FROM BUMP B, LOG_HEAD H"
                ' The BUMP query lists the judges in columns 0 to 5, the enable flags in 6 to 11,
                ' PROCESS_ERR in 12 and MODEL in 13. This keeps the shared PROCESS_ERR column
                ' index valid here too.
                sqlStr &= " WHERE B.SEQNO = " & seqno & " AND B.RELNO = H.SEQNO"
                dr1 = dbConnect.SelectSql(sqlStr)
                cntFail = 0
                cntPass = 0
                errLogNo = 0
                Do While dr1.Read
                    For i As Integer = 0 To 5
                        ' Only gases whose enable flag is True are judged. Disabled gases add
                        ' nothing to either count.
                        If dr1.GetValue(i + 6) = True Then
                            ' The fifth gas (index 4) is left out whenever the judge values of gas
                            ' 1 (column 0) and gas 5 (column 4) are both nonzero.
                            If ((i = 4) _
                                    AndAlso (dr1.GetValue(0) <> 0 _
                                             And dr1.GetValue(4) <> 0)) Then
                                Continue For
                            End If

                            ' Unlike the datType 2 path, 0 and any value not listed here are
                            ' ignored rather than counted as failures.
                            Select Case CInt(dr1.GetValue(i))
                                Case 2
                                    cntPass = cntPass + 1
                                Case -4
                                    errLogNo = -4
                                Case -5
                                    errLogNo = -5
                                Case -6
                                    errLogNo = -6
                                Case -9
                                    errLogNo = -9
                                Case 1
                                    cntFail = cntFail + 1
                            End Select
                        End If
                    Next
                    If CInt(dr1.GetValue(LVM_HISTORY_LOGNO_COL)) <> 0 Then errLogNo = CInt(dr1.GetValue(LVM_HISTORY_LOGNO_COL))
                Loop
                If errLogNo <> 0 Then
                    SimpleJudge = errLogNo
                Else
                    If cntPass > 0 And cntFail = 0 Then
                        SimpleJudge = 1
                    ElseIf cntFail > 0 And cntPass > 0 Then
                        SimpleJudge = 2
                    Else
                        SimpleJudge = 0
                    End If
                End If
            ElseIf datType = 11 Then
                ' The alarm check reads one row with three flags: LIGHT, BUZZER and VIBRATION.
                sqlStr = "SELECT "
                sqlStr &= " LIGHT,"
                sqlStr &= " BUZZER,"
                sqlStr &= " VIBRATION"
                sqlStr &= " FROM ALARM_CHECK"
                sqlStr &= " WHERE SEQNO = " & seqno
                Dim drAlarm As System.Data.Common.DbDataReader = dbConnect.SelectSql(sqlStr)
                ' The result of Read is not checked. If no row matches, GetValue throws, and the
                ' Catch returns -1.
                drAlarm.Read()
                ' If any flag is 0, the result is 0, unless another flag is 1, which makes it 2.
                ' If all flags are nonzero, the result is 1. Examples: 1,0,1 gives 2; 0,0,0 gives
                ' 0; 2,0,2 gives 0; 1,1,1 gives 1.
                If drAlarm.GetValue(0) = 0 OrElse drAlarm.GetValue(1) = 0 OrElse drAlarm.GetValue(2) = 0 Then
                    SimpleJudge = 0
                    If drAlarm.GetValue(0) = 1 OrElse drAlarm.GetValue(1) = 1 OrElse drAlarm.GetValue(2) = 1 Then
                        SimpleJudge = 2
                    End If
                Else
                    SimpleJudge = 1
                End If
            End If

        Catch excep As Exception
            ' -1 is no result, as for an unrecognised judge text.
            SimpleJudge = -1
            ' The message and stack trace are written to the application log. The caller only sees
            ' -1.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, excep.Message & vbCrLf & excep.StackTrace)
        Finally
            ' dbConnect stays Nothing if the OleDbCon constructor threw, so Disconnect is only
            ' called on a connection that was created.
            If Not dbConnect Is Nothing Then
                dbConnect.Disconnect()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Double-clicking a row either moves down one tree level or opens a detail window. sender is
    ''' used late-bound as the history ListView.
    ''' </summary>
    Private Sub lvwHistory_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwHistory.DoubleClick
        Dim frmTrend As frmTrend
        Dim frmSnap As frmSnap
        Dim msg As String
        Dim idx As Integer
        Dim t_Node As TreeNode
        Dim [type] As String
        Dim num As Integer
        Dim ostype As String

        Try
            t_Node = Me.tvwHistory.SelectedNode

            ' When the selected tree node has children, the list shows them by name. The child
            ' whose Text matches the clicked row is selected and expanded, which refills the list
            ' one level lower.
            If t_Node.GetNodeCount(False) > 0 Then
                For idx = 0 To t_Node.Nodes.Count - 1
                    If t_Node.Nodes(idx).Text = sender.selecteditems(0).text Then
                        Exit For
                    End If
                Next
                t_Node = t_Node.Nodes(idx)
                Me.tvwHistory.SelectedNode = t_Node
                t_Node.Expand()
                Return
            Else
                If Me.rdbType.Checked Then
                    ' In type mode the log type is the second-to-last path segment; otherwise it
                    ' is the last. Example: for path "A\B\C", type mode cuts at the last backslash
                    ' to get "A\B" and then keeps "B", while the other mode keeps "C".
                    [type] = t_Node.FullPath.Substring(0, InStrRev(t_Node.FullPath, "\") - 1)
                    [type] = Mid([type], InStrRev([type], "\") + 1)
                Else
                    [type] = t_Node.FullPath.Substring(InStrRev(t_Node.FullPath, "\"))
                End If

                ' The localized type text maps to a number. If nothing matches, num keeps its
                ' default of 0.
                Select Case [type]
                    Case g_ClsAppMessage.GetMessage("String061")
                        num = 4
                    Case g_ClsAppMessage.GetMessage("String062")
                        num = 1
                    Case g_ClsAppMessage.GetMessage("String063")
                        num = 2
                    Case g_ClsAppMessage.GetMessage("String064")
                        num = 6
                    Case g_ClsAppMessage.GetMessage("String065")
                        num = 3
                    Case g_ClsAppMessage.GetMessage("String066")
                        num = 5
                    Case g_ClsAppMessage.GetMessage("String080")
                        num = 9
                    Case g_ClsAppMessage.GetMessage("String070")
                        num = 8
                    Case g_ClsAppMessage.GetMessage("String238")
                        num = 15
                End Select

                ' Only types 4, 1, 8, 9 and 15 open a window. Every other value, including 0,
                ' returns without doing anything.
                If num <> 4 And num <> 1 And num <> 8 And num <> 9 And num <> 15 Then
                    Return
                End If

                ' Types 8, 9 and 15 open a snapshot window with LogType 0, 1 and 2 respectively.
                If num = 8 Or num = 9 Or num = 15 Then
                    frmSnap = New frmSnap
                    ostype = ""
                    ' The snapshot form becomes owned by the main form only when g_ClsOther.getOs
                    ' returns True. It is shown either way.
                    If g_ClsOther.getOs(ostype) Then
                        g_MainForm.AddOwnedForm(frmSnap)
                    End If
                    If num = 9 Then
                        frmSnap.LogType = 1
                    ElseIf num = 8 Then
                        frmSnap.LogType = 0
                    Else
                        frmSnap.LogType = 2
                    End If
                    ' The row's sub-items supply the ID column, the serial number (1), the
                    ' log-number column, the model (4) and the date (5).
                    frmSnap.LogID = CInt(sender.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text)
                    frmSnap.LogSerialNo = sender.SelectedItems(0).SubItems(1).Text
                    frmSnap.LogSamID = sender.SelectedItems(0).SubItems(LVM_HISTORY_LOGNO_COL).Text
                    frmSnap.LogModel = sender.SelectedItems(0).SubItems(4).Text
                    frmSnap.LogSamDate = sender.SelectedItems(0).SubItems(5).Text
                    frmSnap.Show()
                Else
                    ' A trend needs at least one sample. A sample count that is not numeric makes
                    ' CInt throw, which ends in the general error message.
                    If CInt(Me.lhdHeader.txtSampleCount.Text) = 0 Then
                        msg = g_ClsAppMessage.GetMessage("Message035")
                        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If

                    Cursor.Current = Cursors.WaitCursor

                    frmTrend = New frmTrend
                    ostype = ""
                    If g_ClsOther.getOs(ostype) Then
                        g_MainForm.AddOwnedForm(frmTrend)
                    End If
                    frmTrend.LogID = CInt(sender.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text)
                    frmTrend.LogSerialNo = sender.SelectedItems(0).SubItems(1).Text
                    frmTrend.LogSamID = sender.SelectedItems(0).SubItems(LVM_HISTORY_LOGNO_COL).Text
                    frmTrend.LogModel = sender.SelectedItems(0).SubItems(4).Text
                    ' Type 4 opens the trend with LogType 0, and type 1 opens it with LogType 1.
                    If num = 4 Then
                        frmTrend.LogType = 0
                    Else
                        frmTrend.LogType = 1
                    End If

                    frmTrend.LogSamDate = sender.SelectedItems(0).SubItems(5).Text

                    ' The trend window's header is filled from this form's header rather than set
                    ' separately.
                    frmTrend.lhdHeader.txtSerialNo.Text = Me.lhdHeader.txtSerialNo.Text
                    frmTrend.lhdHeader.txtStationID.Text = Me.lhdHeader.txtStationID.Text
                    frmTrend.lhdHeader.txtUserID.Text = Me.lhdHeader.txtUserID.Text
                    frmTrend.lhdHeader.lblDateTime.Text = Me.lhdHeader.lblDateTime.Text
                    frmTrend.lhdHeader.txtDateTime.Text = Me.lhdHeader.txtDateTime.Text
                    frmTrend.lhdHeader.txtSampleCount.Text = Me.lhdHeader.txtSampleCount.Text
                    frmTrend.lhdHeader.txtSampleInterval.Text = Me.lhdHeader.txtSampleInterval.Text
                    frmTrend.lhdHeader.pnlHistoryDetailTrend.Visible = Me.lhdHeader.pnlHistoryDetailTrend.Visible

                    ' Columns and items are cloned because a ColumnHeader or ListViewItem can
                    ' belong to only one ListView. Adding the same instance to a second list would
                    ' throw.
                    For Each col As ColumnHeader In Me.lhdHeader.lvwSensor.Columns
                        frmTrend.lhdHeader.lvwSensor.Columns.Add(col.Clone)
                    Next
                    For Each item As ListViewItem In Me.lhdHeader.lvwSensor.Items
                        frmTrend.lhdHeader.lvwSensor.Items.Add(item.Clone)
                    Next
                    ' The trend window's menu captions are copied from this form's menu captions.
                    frmTrend.MenuItem1.Text = Me.MenuItem1.Text
                    frmTrend.MenuItem2.Text = Me.MenuItem2.Text
                    frmTrend.MenuItem4.Text = Me.MenuItem4.Text
                    frmTrend.MenuItem5.Text = Me.MenuItem5.Text
                    frmTrend.MenuItem6.Text = Me.MenuItem6.Text
                    frmTrend.MenuItem7.Text = Me.MenuItem7.Text
                    frmTrend.MenuItem8.Text = Me.MenuItem8.Text
                    frmTrend.MenuItem9.Text = Me.MenuItem9.Text
                    frmTrend.Show()
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each time the list selection changes, the selected item is stored in form fields, and for
    ''' leaf nodes the detail panel is refreshed.
    ''' </summary>
    Private Sub lvwHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwHistory.SelectedIndexChanged
        Dim msg As String
        Dim t_Node As TreeNode
        Dim [type] As String
        Dim ostype1 As String

        Try
            t_Node = Me.tvwHistory.SelectedNode

            ' When the tree node has children, the list rows are child names, so the selection is
            ' only remembered and no detail is loaded.
            If t_Node.GetNodeCount(False) > 0 Then
                If sender.SelectedItems.Count > 0 Then
                    m_lastSelectedIndex = Me.lvwHistory.SelectedItems(0).Index
                    m_lastSelectedListItem = Me.lvwHistory.SelectedItems(0)
                End If
            Else
                If sender.SelectedItems.Count > 0 Then
                    m_lastSelectedIndex = Me.lvwHistory.SelectedItems(0).Index
                    m_lastSelectedListItem = Me.lvwHistory.SelectedItems(0)

                    ' Image index 24 or 27 picks the _SM detail refresh. Any other image uses the
                    ' standard refresh.
                    If m_lastSelectedListItem.ImageIndex = 24 Or m_lastSelectedListItem.ImageIndex = 27 Then
                        RefreshHistoryDetail_SM()
                    Else
                        RefreshHistoryDetail()
                    End If
                    ostype1 = Me.tvwHistory.SelectedNode.FullPath
                    If Me.rdbType.Checked Then
                        [type] = ostype1.Substring(0, InStrRev(ostype1, "\") - 1)
                        [type] = Mid([type], InStrRev([type], "\") + 1)
                    Else
                        [type] = ostype1.Substring(InStrRev(ostype1, "\"))
                    End If
                    ' For these two types the detail stays loaded but the row is deselected.
                    ' Deselecting raises this event again, and with no selected items that second
                    ' call does nothing.
                    If [type] = g_ClsAppMessage.GetMessage("String063") Or [type] = g_ClsAppMessage.GetMessage("String064") Then
                        Me.lvwHistory.SelectedItems(0).Selected = False
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception, including one from a missing selected tree node, is logged and shown
            ' as the general error message.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
