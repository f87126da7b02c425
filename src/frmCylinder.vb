' Shows the cylinder records of T_CYLINDER in a list view and lets the user edit, clear or sort
' them, marking unsaved work in m_IsModify. OK (Yes) pauses the COM check, shows a waiting form
' and starts tmrSave. Its tick writes the records and their R_GAS gases to the first cradle,
' resumes the COM check and closes the form. Cancel with unsaved work instead reads every gas data
' base entry and inlet back from the cradle between the same pause and resume. Closing asks for
' confirmation while m_IsModify is True, so each path that closes on purpose clears the flag
' first.
Imports System.Data.OleDb
Imports DockingPC2.General

Partial Public Class frmCylinder
#Region "*** variables ***"
    Private Const LVM_CYLINDER_NO_COL As Integer = 0
    Private Const LVM_CYLINDER_NAME_COL As Integer = 1
    Private Const LVM_CYLINDER_LOT_NO_COL As Integer = 2
    Private Const LVM_CYLINDER_EXCEPTION_COL As Integer = 3
    Private Const LVM_CYLINDER_SOLENOID_COL As Integer = 4

    ''' <summary>
    ''' Sort comparer shared with the list view; the column-click handler reads the current order
    ''' from it and installs the comparer that Sorter returns.
    ''' </summary>
    Private m_Comp As General.Comparer
    ''' <summary>
    ''' True after an edit, a clear or a change of chkReset. Closing, OK and Cancel use it to decide
    ''' whether to prompt, and every deliberate close sets it back to False first.
    ''' </summary>
    Private m_IsModify As Boolean = False
    ''' <summary>
    ''' Waiting form created by btnOK or btnCancel and disposed once the cradle work ends, either in
    ''' tmrSave_Tick or in btnCancel.
    ''' </summary>
    Private m_fmWaiting As frmWaiting
#End Region

#Region "*** イベント処理 ***"
    Private Sub frmCylinder_Load(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        '最小サイズの設定
        Dim ismSize As New Size
        ' The size at load, as set in the designer, becomes the minimum, so the form can grow but
        ' never shrink below its first layout.
        ismSize.Width = Me.Width
        ismSize.Height = Me.Height
        MinimumSize = ismSize
        ' The icon is read from the bmp folder beside the executable, so a missing file makes the
        ' load fail here.
        Icon = New Icon(System.Windows.Forms.Application.StartupPath & "\bmp\Cylinder.ico")
        Font = g_Setting.Font

        ' ソート用クラス
        m_Comp = New General.Comparer
        ' カラムクリック時の並び替えに使うクラスを指定
        lvwCylinder.ListViewItemSorter = m_Comp

        ' Without the actual-gas function the sixth column is dropped. Rows still get that
        ' sub-item, but a sub-item with no column is not displayed.
        If g_Cradles(0).ActualGasOnOffFunc = False Then
            lvwCylinder.Columns.RemoveAt(5)
        End If

        ' シリンダの現在登録状況を反映させる
        RefreshCylinderList()
    End Sub

    Private Sub frmCylinder_Closing(ByVal sender As System.Object, _
                                    ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim msg As String, res As DialogResult

        ' Only unsaved work triggers the prompt; Cancel keeps the form open with the changes kept.
        If m_IsModify = True Then
            msg = g_ClsAppMessage.GetMessage("Message056")
            res = MessageBox.Show(msg, Application.ProductName, _
                                  MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If res = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from T_CYLINDER and restores the previous selection by cylinder number.
    ''' The list is cleared before the query, so a failed query leaves it empty and the exception
    ''' goes to the caller.
    ''' </summary>
    Public Sub RefreshCylinderList()
        Dim lvi As ListViewItem
        Dim intSelectedCyl As Integer
        Dim blnExist As Boolean
        Dim strWhere As String
        Dim dbObj As OleDbCon = Nothing
        Dim pDbReader As System.Data.Common.DbDataReader

        If lvwCylinder.SelectedIndices.Count > 0 Then
            ' The cylinder number is remembered as an integer (the item text "03" gives 3), so the
            ' same row can be selected again after the reload.
            intSelectedCyl = CInt(lvwCylinder.SelectedItems(0).SubItems(0).Text)
        Else
            intSelectedCyl = -1
        End If
        ' BeginUpdate stops the control from redrawing for each added row; EndUpdate below
        ' repaints it once.
        lvwCylinder.BeginUpdate()
        lvwCylinder.Items.Clear()

        Try
            dbObj = New OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)

            strWhere = "SELECT"
            strWhere = strWhere & " CYLINDERNO, NAME,"
            strWhere = strWhere & " LOTNO, EXPIRATION, ACTIVE, ACTUALGAS "
            strWhere = strWhere & " FROM T_CYLINDER "
            strWhere = strWhere & " ORDER BY CYLINDERNO"

            pDbReader = dbObj.SelectSql(strWhere)
            Do Until pDbReader.Read = False
                ' The number is padded to two digits, so cylinder 3 appears as "03".
                lvi = lvwCylinder.Items.Add(CStr(pDbReader.GetValue(0)).PadLeft(2, "0"c))

                lvi.SubItems.Add(g_ClsStringHandler.DBNull2NullStr(pDbReader.GetValue(1)))
                lvi.SubItems.Add(g_ClsStringHandler.DBNull2NullStr(pDbReader.GetValue(2)))
                ' An expiration of 2099-12-31 is shown as "---" instead of a date; a null
                ' expiration becomes an empty string and goes through the Format branch.
                If IsDate(g_ClsStringHandler.DBNull2NullStr(pDbReader.GetValue(3))) AndAlso _
                   CDate(g_ClsStringHandler.DBNull2NullStr(pDbReader.GetValue(3))) = #12/31/2099# Then
                    lvi.SubItems.Add("---")
                Else
                    lvi.SubItems.Add(Format(g_ClsStringHandler.DBNull2NullStr _
                        (pDbReader.GetValue(3)), "Long Date"))
                End If
                ' A null ACTIVE counts as False; a set flag shows "*" in the solenoid column.
                blnExist = CBool(IIf(pDbReader.GetValue(4) Is DBNull.Value, False, _
                                     pDbReader.GetValue(4)))
                If blnExist = True Then
                    lvi.SubItems.Add("*")
                Else
                    lvi.SubItems.Add("")
                End If
                blnExist = CBool(IIf(pDbReader.GetValue(5) Is DBNull.Value, False, _
                                     pDbReader.GetValue(5)))
                If blnExist = True Then
                    lvi.SubItems.Add("*")
                Else
                    lvi.SubItems.Add("")
                End If

                ' Row colour from the expiration: red when already past, orange when within
                ' CylinderWillExpireNotice days. With a notice of 30, a date 10 days ahead is
                ' orange and one 40 days ahead stays uncoloured.
                If pDbReader.GetValue(3) IsNot DBNull.Value Then
                    If pDbReader.GetValue(3) < Now Then
                        lvi.BackColor = Color.Red
                    ElseIf pDbReader.GetValue(3) < Now.AddDays(g_Setting.CylinderWillExpireNotice) Then
                        lvi.BackColor = Color.Orange
                    End If
                End If
            Loop
            ' Only the reader is closed here; the Finally block disconnects even when a read
            ' throws.
            pDbReader.Close()
        Finally
            If dbObj IsNot Nothing Then dbObj.Disconnect()
        End Try

        For Each lviItem As ListViewItem In lvwCylinder.Items
            ' The padded text is compared with the integer, so "03" matches 3 under numeric
            ' conversion.
            If lviItem.SubItems(0).Text = intSelectedCyl Then
                lviItem.Selected = True
                Exit For
            End If
        Next

        lvwCylinder.EndUpdate()
        'Column幅の自動調節
        For i As Short = 0 To lvwCylinder.Columns.Count - 1
            ' A width of -2 sizes each column to fit both its header and its contents.
            lvwCylinder.Columns(i).Width = -2
        Next
    End Sub

    ''' <summary>
    ''' Runs the save that btnOK starts. The write happens on this tick after the OK handler has
    ''' returned, while the waiting form is showing.
    ''' </summary>
    Private Sub tmrSave_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrSave.Tick
        Dim msg As String, blnRet As Boolean

        Try
            '2重起動を防ぐ
            tmrSave.Enabled = False

            ' Logs the start of the save to the main form's log list.
            msg = g_ClsAppMessage.GetMessage("Message658")
            g_MainForm.WriteLogList(1, msg)

            Dim rtn_code As Integer
            rtn_code = UpdateBRAVANIA()
            ' The expiration write runs even when the inlet writes failed. Its code is used only
            ' if UpdateBRAVANIA returned 0, so the first failure wins.
            Dim rtn_exp As Integer = g_Cradles(0).ExpiredDateWrite(g_Setting.CylinderExpiration)
            If rtn_code = 0 Then rtn_code = rtn_exp
            If rtn_code <> 0 Then 'エラーチェック
                msg = g_ClsStringHandler.FormatMessage( _
                        g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                g_MainForm.WriteLogList(1, msg)
            End If

            ' The waiting form is disposed before any message box, so the box is not shown behind
            ' it.
            m_fmWaiting.Dispose()
            If rtn_code <> 0 Then
                ' Only -1 and -3 have their own text. Any other code, such as -9 from
                ' UpdateBRAVANIA, shows the Message573 text built above.
                Select Case rtn_code
                    Case -1        'RS422 リトライオーバーエラー
                        msg = g_ClsAppMessage.GetMessage("Message061")
                    Case -3 'busy 解消不能エラー
                        msg = g_ClsAppMessage.GetMessage("Message660")
                End Select
                MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Else
                msg = g_ClsAppMessage.GetMessage("Message659")
                g_MainForm.WriteLogList(1, msg)
            End If
            ' The flag is cleared even after a failed write, so the close does not prompt; the
            ' failure has already been reported.
            m_IsModify = False
            Me.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Hand)

        Finally
            ' Resumes the COM check that btnOK paused, on every path through this handler,
            ' including after an exception.
            blnRet = g_MainForm.COMCheckControl(True)
            If blnRet = False Then
                msg = g_ClsAppMessage.GetMessage("Message576")
                MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Also handles a double click on the list, so either opens the detail dialog for the first
    ''' selected cylinder.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles btnEdit.Click, lvwCylinder.DoubleClick
        Dim msg As String
        Dim intCylinderNo As Integer
        Dim fmCylDtl As frmCylinderDetail

        Try
            If g_MainForm.CylindersEnabled = False Then
                msg = g_ClsAppMessage.GetMessage("Message670")
                MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' With no selection the handler returns silently, still with the wait cursor set.
            If lvwCylinder.SelectedItems.Count < 1 Then Exit Sub

            intCylinderNo = CInt(lvwCylinder.SelectedItems(0).SubItems(0).Text)
            fmCylDtl = New frmCylinderDetail(intCylinderNo)
            ' Any result other than Cancel counts as a change: the list is reloaded and the
            ' unsaved flag is set.
            If fmCylDtl.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                m_IsModify = True
                RefreshCylinderList()
            End If
            fmCylDtl.Dispose()

            System.Windows.Forms.Cursor.Current = Cursors.Default

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Hand)

        End Try

    End Sub

    ''' <summary>
    ''' Resets one cylinder after confirmation and marks the form modified. Nothing is sent to the
    ''' cradle until OK is saved.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btnClear.Click
        Dim msg As String
        Dim intCylinderNo As Integer
        Dim dbObj As OleDbCon = Nothing
        Dim udpStr As String

        Try

            If g_MainForm.CylindersEnabled = False Then
                msg = g_ClsAppMessage.GetMessage("Message670")
                MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If lvwCylinder.SelectedItems.Count < 1 Then
                Exit Sub
            End If

            msg = g_ClsAppMessage.GetMessage("Message665")
            If MessageBox.Show(msg, Application.ProductName, _
                            MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = _
                            Windows.Forms.DialogResult.Cancel Then Exit Sub

            intCylinderNo = CInt(lvwCylinder.SelectedItems(0).SubItems(0).Text)

            Try
                dbObj = New OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)

                ' シリンダを初期化
                udpStr = "UPDATE T_CYLINDER SET LOTNO=NULL, EXPIRATION=NULL, NAME=NULL, ACTIVE=0, ACTUALGAS=0"
                udpStr = udpStr & " WHERE CYLINDERNO = " & CStr(intCylinderNo)
                dbObj.ExecuteSql(udpStr)

                ' The cylinder's gases are removed from R_GAS as well, so a later save writes an
                ' empty inlet for it.
                udpStr = "DELETE FROM R_GAS"
                udpStr = udpStr & " WHERE CYLINDERNO = " & CStr(intCylinderNo)
                dbObj.ExecuteSql(udpStr)

                ' Set only after both statements ran; an exception skips it and the reload, and
                ' the outer Catch reports it.
                m_IsModify = True
            Finally
                If dbObj IsNot Nothing Then dbObj.Disconnect()
            End Try

            ' 一覧更新
            RefreshCylinderList()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Hand)

        End Try
    End Sub

    ''' <summary>
    ''' Without unsaved work it just closes. With unsaved work it asks first, then, if cylinders are
    ''' enabled, reloads the cradle state so the station is resynchronised with the cradle.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim msg As String, blnRet As Boolean

        If m_IsModify Then
            msg = g_ClsAppMessage.GetMessage("Message056")
            If MessageBox.Show(msg, Application.ProductName, _
                               MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = _
                               DialogResult.Cancel Then
                Exit Sub
            End If

            ' When cylinders are disabled the warning is shown but the form still closes, without
            ' reading the cradle.
            If g_MainForm.CylindersEnabled = False Then
                msg = g_ClsAppMessage.GetMessage("Message670")
                MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            If g_MainForm.CylindersEnabled Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                m_fmWaiting = New frmWaiting
                Me.AddOwnedForm(m_fmWaiting)
                m_fmWaiting.Show()

                ' COMCheckControl(False) pauses the periodic COM check so the reads below have the
                ' line to themselves.
                blnRet = g_MainForm.COMCheckControl(False)
                If blnRet = False Then
                    msg = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(msg, Application.ProductName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    ' A pause that was not granted is withdrawn, so the COM check does not stay stopped.
                    g_MainForm.COMCheckControl(True)
                    Exit Sub
                End If
                ' Read failures are only logged by RecoverBRAVANIA; its result is not checked
                ' here.
                blnRet = RecoverBRAVANIA()
                blnRet = g_MainForm.COMCheckControl(True)
                If blnRet = False Then
                    msg = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(msg, Application.ProductName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    ' A failed resume leaves the form open and the waiting form shown.
                    Exit Sub
                End If
                m_fmWaiting.Dispose()
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
            ' Cleared before Close so the Closing handler does not ask a second time.
            m_IsModify = False
            Close()
        Else

            m_IsModify = False
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Each click on a column header flips that column's sort order and re-sorts the list.
    ''' </summary>
    Private Sub lvwCylinder_ColumnClick(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwCylinder.ColumnClick
        Dim msg As String

        Try
            sender.BeginUpdate()

            ' The order the current comparer holds for the clicked column is inverted with Not and
            ' passed to Sorter, and the returned comparer becomes the list's sorter. Sender is
            ' late-bound as the list view.
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, CType(Not CType _
                                          (sender.ListViewItemSorter, General.Comparer)(e.Column), General.Comparer.SortOrder))
            sender.Sort()

            sender.EndUpdate()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Hand)

        End Try
    End Sub

    Private Sub lvwCylinder_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvwCylinder.ItemDrag
        ' ドラッグ可能にする
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A left-button drag carries the item's text, that is, the padded cylinder number, as
            ' a move operation.
            sender.DoDragDrop(e.Item.Text, Windows.Forms.DragDropEffects.Move)
        End If
    End Sub

    Private Sub frmCylinder_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Unhooks the form from its owner before any disposal.
        Me.Owner.RemoveOwnedForm(Me)
        ' Shown modally, the form is disposed by the caller after ShowDialog. Under Mono a modal form
        ' disposed in its own Closed event leaves ShowDialog waiting for ever.
        If Not Me.Modal Then Me.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the cylinders of T_CYLINDER / R_GAS to the first cradle, the reverse of
    ''' RecoverBRAVANIA: each inlet's gases (GI, by the station's gas data base index; a gas the
    ''' data base lacks is added first), then the on/off and actual-gas flags. A failed write is
    ''' logged and the rest still run; the last nonzero code is returned.
    ''' </summary>
    Private Function UpdateBRAVANIA() As Integer
        ' Each cylinder's write chain stops at its first failing step; UpdateBRAVANIA ends with
        ' InletSync on the cradle and returns -9 when an exception escapes.
        Dim dbObj As OleDbCon = Nothing
        Dim pDbReader As System.Data.Common.DbDataReader
        Dim intNo As Integer
        Dim intRet As Integer
        Dim intResult As Integer = 0

        Try
            dbObj = New OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)

            ' Only the number and the two flags are needed here; the gases come from R_GAS in
            ' WriteInletGas.
            pDbReader = dbObj.SelectSql("SELECT CYLINDERNO, ACTIVE, ACTUALGAS FROM T_CYLINDER ORDER BY CYLINDERNO")
            Do Until pDbReader.Read = False
                intNo = CInt(pDbReader.GetValue(0))
                ' The cradle has inlets 1 to 6 only.
                If intNo >= 1 And intNo <= 6 Then
                    intRet = WriteInletGas(dbObj, intNo)
                    ' The on/off write runs only if the gas write succeeded, and a null ACTIVE is
                    ' written as off.
                    If intRet = 0 Then intRet = g_Cradles(0).InletOnOffWrite(CBool(IIf(IsDBNull(pDbReader.GetValue(1)), False, pDbReader.GetValue(1))), intNo)
                    ' The actual-gas flag is written only when the cradle supports the function
                    ' and the previous writes succeeded; a null value is written as off.
                    If intRet = 0 AndAlso g_Cradles(0).ActualGasOnOffFunc = True Then
                        intRet = g_Cradles(0).ActualGasOnOffWrite(CBool(IIf(IsDBNull(pDbReader.GetValue(2)), False, pDbReader.GetValue(2))), intNo)
                    End If
                    If intRet <> 0 Then
                        intResult = intRet
                        ' The log message always names cradle "1", the cradle written to here.
                        g_MainForm.WriteLogList(1, g_ClsStringHandler.FormatMessage( _
                                g_ClsAppMessage.GetMessage("Message573"), "1", "", ""))
                    End If
                End If
            Loop
            pDbReader.Close()
            ' InletSync runs once after all inlets are written. It is skipped when an exception
            ' ends the loop early.
            g_Cradles(0).InletSync()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' -9 marks an exception rather than a cradle return code.
            intResult = -9
        Finally
            If dbObj IsNot Nothing Then dbObj.Disconnect()
        End Try

        Return intResult
    End Function

    ''' <summary>
    ''' Writes the R_GAS gases of cylinder intNo to inlet intNo of the station (InletWrite), each
    ''' as its index in the station's gas data base, then reads the inlet back.
    ''' </summary>
    Private Function WriteInletGas(ByVal dbObj As OleDbCon, ByVal intNo As Integer) As Integer
        ' Holds the six gas slots of one inlet.
        Dim inlet As BaseCommunication.StructureCommandResponse48
        Dim pDbReader As System.Data.Common.DbDataReader
        Dim i As Integer = 0
        Dim intRet As Integer

        ' Six slots, indices 0 to 5. Names start empty so unused slots are skipped below and
        ' written as empty.
        ReDim inlet.GI(5)
        For k As Integer = 0 To 5
            inlet.GI(k).Name = ""
        Next
        ' The query is parameterised by the cylinder number, and rows come in NO order so slot 0
        ' gets the first gas.
        pDbReader = dbObj.SelectSql("SELECT SYMBOL, CONCENTRATION, UNIT FROM R_GAS WHERE CYLINDERNO = ? ORDER BY NO", intNo)
        ' Read is called before the count is checked, so a seventh row is read but ignored; at
        ' most six gases are kept.
        Do While pDbReader.Read() AndAlso i <= 5
            inlet.GI(i).Name = Trim(g_ClsStringHandler.DBNull2NullStr(pDbReader.GetValue(0)))
            inlet.GI(i).Concentration = g_ClsStringHandler.DBNull2NullStr(pDbReader.GetValue(1))
            inlet.GI(i).UnitStr = Trim(g_ClsStringHandler.DBNull2NullStr(pDbReader.GetValue(2)))
            i += 1
        Loop
        pDbReader.Close()

        For k As Integer = 0 To 5
            If inlet.GI(k).Name = "" Then Continue For
            ' A return of 0 means the symbol is not in the station's gas data base cache.
            inlet.GI(k).DBidx = GasDBIndex(inlet.GI(k).Name)
            If inlet.GI(k).DBidx = 0 Then
                ' Not in the station's gas data base yet: add it, then read the data base again.
                Dim gas As New BaseCommunication.StructureCommandResponse49
                gas.Name = inlet.GI(k).Name
                gas.LongName = inlet.GI(k).Name
                ' The new entry takes its short and long name from the symbol and its calibration
                ' value from the concentration.
                gas.CalValue = inlet.GI(k).Concentration
                gas.UnitStr = inlet.GI(k).UnitStr
                intRet = g_Cradles(0).GasDBWrite(gas)
                ' A failed add stops the whole inlet: nothing is written and the caller gets the
                ' code.
                If intRet <> 0 Then Return intRet
                ' All 34 entries are read again so GasDBIndex can see the new one; the codes of
                ' these reads are ignored.
                For j As Integer = 1 To 34
                    g_Cradles(0).GasDBRead(j)
                Next
                inlet.GI(k).DBidx = GasDBIndex(inlet.GI(k).Name)
                ' If the entry still cannot be found, the slot is blanked and the inlet is written
                ' without that gas.
                If inlet.GI(k).DBidx = 0 Then inlet.GI(k).Name = ""
            End If
        Next

        ' The inlet read-back runs only after a successful write, and its code becomes the result.
        intRet = g_Cradles(0).InletWrite(intNo, inlet)
        If intRet <> 0 Then Return intRet
        Return g_Cradles(0).InletRead(intNo)
    End Function

    ''' <summary>Index (1..34) of the gas named symbol in the station's gas data base, 0 when none.</summary>
    Private Function GasDBIndex(ByVal symbol As String) As Integer
        For j As Integer = 1 To 34
            ' Case-insensitive and trimmed on the station side, and "" & turns a Nothing name into
            ' an empty string. " co " matches "CO" here, and the first matching index wins.
            If String.Compare(Trim("" & g_Cradles(0).GasDB(j).Name), symbol, True) = 0 Then Return j
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Reads the station state back from the first cradle: all 34 gas data base entries, then for
    ''' inlets 1 to 6 the gases, the on/off flag and, where supported, the actual-gas flag. Every
    ''' read runs even after a failure; each failure is logged, the last nonzero code is returned,
    ''' and UpdateCylinder is called in every case.
    ''' </summary>
    Private Function RecoverBRAVANIA() As Integer
        Dim strMsg As String
        Dim intRet As Integer
        Dim intResult As Integer = 0
        Dim blnRet As Boolean
        Dim i As Integer

        ' ガスDB情報を読み込む
        For i = 1 To 34
            ' Entries are read before the inlets, so they are cached before the inlet gases that
            ' point to them.
            intRet = g_Cradles(0).GasDBRead(i)
            If intRet <> 0 Then
                strMsg = g_ClsStringHandler.FormatMessage( _
                        g_ClsAppMessage.GetMessage("Message573"), "1", "", "")
                g_MainForm.WriteLogList(1, strMsg)
                intResult = intRet
            End If
        Next

        For i = 1 To 6
            intRet = g_Cradles(0).InletRead(i)
            If intRet <> 0 Then
                strMsg = g_ClsStringHandler.FormatMessage( _
                        g_ClsAppMessage.GetMessage("Message573"), "1", "", "")
                g_MainForm.WriteLogList(1, strMsg)
                intResult = intRet
            End If
            ' Solenoid情報のリード
            intRet = g_Cradles(0).InletOnOffRead(i)
            If intRet <> 0 Then
                strMsg = g_ClsStringHandler.FormatMessage( _
                        g_ClsAppMessage.GetMessage("Message573"), "1", "", "")
                g_MainForm.WriteLogList(1, strMsg)
                intResult = intRet
            End If

            ' Actual Gas ON/OFF情報のリード
            If g_Cradles(0).ActualGasOnOffFunc = True Then
                intRet = g_Cradles(0).ActualGasOnOffRead(i)
                If intRet <> 0 Then
                    strMsg = g_ClsStringHandler.FormatMessage( _
                            g_ClsAppMessage.GetMessage("Message573"), "1", "", "")
                    g_MainForm.WriteLogList(1, strMsg)
                    intResult = intRet

                End If
            End If
        Next
        ' Runs after all reads, whether or not any of them failed.
        UpdateCylinder()

        Return intResult
    End Function


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim msg As String

        ' Nothing to save, so the form closes without a prompt.
        If m_IsModify = False Then
            Me.Close()
            Exit Sub
        End If

        ' With cylinders disabled the form stays open and keeps the changes.
        If g_MainForm.CylindersEnabled = False Then
            msg = g_ClsAppMessage.GetMessage("Message670")
            MessageBox.Show(msg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        msg = g_ClsAppMessage.GetMessage("Message005")
        Select Case MessageBox.Show(msg, Application.ProductName, _
                                    MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

            Case Windows.Forms.DialogResult.Cancel
                Exit Sub

            ' No discards the changes: the flag is cleared so Closing does not ask again.
            Case Windows.Forms.DialogResult.No
                m_IsModify = False
                Me.Close()

            Case Windows.Forms.DialogResult.Yes
                Dim blnRet As Boolean

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                ' Check Expiration
                g_MainForm.checkExpiration()

                ' Pauses the COM check for the write. If the pause is refused, it is resumed at
                ' once and the form stays open with its changes.
                blnRet = g_MainForm.COMCheckControl(False)
                If blnRet = False Then
                    msg = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(msg, Application.ProductName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    g_MainForm.COMCheckControl(True)
                    Return
                End If

                m_fmWaiting = New frmWaiting
                Me.AddOwnedForm(m_fmWaiting)
                m_fmWaiting.Show()
                ' The save continues in tmrSave_Tick, which disposes the waiting form, resumes the
                ' COM check and closes the form.
                tmrSave.Enabled = True

        End Select
    End Sub

    Private Sub frmCylinder_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' For kipChek.
        g_ConfirmExist = True
    End Sub

    Private Sub chkReset_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReset.CheckedChanged
        ' Any change to the check box, on or off, counts as unsaved work, so OK offers to save and
        ' closing asks first.
        m_IsModify = True
    End Sub

#End Region

End Class
