' Validates and normalises input on a device settings form, and reads device values when
' Ctrl+Shift key combinations are pressed. Numeric fields and password boxes are checked on
' Validating, and the sampling interval is snapped to a fixed set of steps. Sensor grid edits pass
' through three handlers in order: EditingControlShowing saves the cell's old value and hooks the
' editing text box, dgvSensor_Validating checks the typed text and then either commits a formatted
' value or restores the old one, and CellEndEdit runs AlarmCheck. Column 0 of the grid is not
' typed into; cmbSensor is laid over that cell instead. The Check*Value functions turn a row
' number into a setting code read from check boxes and radio buttons.
Option Explicit On 

Imports DockingPC2.General.frmMain
Imports DockingPC2.General.Form
Imports System.ComponentModel

Partial Public Class frmDeviceCX5
    Inherits System.Windows.Forms.Form

    '**********************************************************************
    '   コントロール
    '**********************************************************************
    Friend WithEvents lblSpaceCount As System.Windows.Forms.Label

    '**********************************************************************
    '   クラス変数
    '**********************************************************************
    ''' <summary>
    ''' Guards dgvSensor_Validating against re-entry. That handler writes cell values itself, so the
    ''' flag is set before those writes and cleared afterwards.
    ''' </summary>
    Private m_DoNotExec As Boolean
    ''' <summary>
    ''' Holds the cell value saved by dgvSensor_EditingControlShowing before typing starts, so that
    ''' dgvSensor_Validating can write it back when it cancels. It has no declared type, so it is an
    ''' Object and keeps the cell value as it is.
    ''' </summary>
    Private m_dgvSensorOrgStr
    ''' <summary>
    ''' mCol and mRow hold the address of the column-0 cell that cmbSensor was last placed over, set
    ''' in dgvSensor_CurrentCellChanged.
    ''' </summary>
    Private mCol As Integer
    Private mRow As Integer

    '**********************************************************************
    '   ユーザコントロールイベントプロシージャ群
    '**********************************************************************

    Private Sub nudCalInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalInterval.Validating
        Dim wMessage As String

        ' If this check fails, the control is reset to its Minimum and e.Cancel keeps focus here.
        ' Otherwise the value is only clamped and focus moves on, so an entry above Maximum
        ' quietly becomes Maximum.
        If g_ClsOther.IsAlphaNumeric(nudCalInterval.Text, 4) = False Then
            wMessage = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalInterval.Text = Me.nudCalInterval.Minimum
            e.Cancel = True
            Exit Sub
        End If
        If CInt(nudCalInterval.Text) < Me.nudCalInterval.Minimum Then
            nudCalInterval.Text = Me.nudCalInterval.Minimum
        ElseIf CInt(nudCalInterval.Text) > Me.nudCalInterval.Maximum Then
            nudCalInterval.Text = Me.nudCalInterval.Maximum
        End If
    End Sub

    Private Sub nudSamInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudSamInterval.Validating
        Dim wMessage As String

        If g_ClsOther.IsAlphaNumeric(Me.nudSamInterval.Text, 4) = False Then
            wMessage = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' After rejected text the field is reset to 10, the lowest interval step below.
            nudSamInterval.Text = 10
            e.Cancel = True
            Exit Sub
        End If

        Dim wCount As Integer = CInt(Me.nudSamInterval.Text)

        ' Snaps to the nearest allowed step (10, 20, 30, 60, 180, 300, 600). A value exactly
        ' halfway goes to the lower step. For example, 100 is at most 120 and becomes 60, 16
        ' becomes 20, 15 stays 10, 500 becomes 600, and zero or negative becomes 10.
        If wCount <= 15 Then
            wCount = 10
        ElseIf wCount <= 25 Then
            wCount = 20
        ElseIf wCount <= 45 Then
            wCount = 30
        ElseIf wCount <= 120 Then
            wCount = 60
        ElseIf wCount <= 240 Then
            wCount = 180
        ElseIf wCount <= 450 Then
            wCount = 300
        Else
            wCount = 600
        End If
        Me.nudSamInterval.Text = CStr(wCount)
    End Sub


    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim wDevice As BaseDevice
        ' Every key combination needs a device whose serial number matches the header text box;
        ' with no match, every key is ignored.
        wDevice = g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text)
        If wDevice Is Nothing Then Exit Sub

        '///// センサ値読込 /////
        If e.Shift = True And e.Control = True _
        And e.KeyCode = System.Windows.Forms.Keys.S Then
            ' Ctrl+Shift+S and Ctrl+Shift+N both read the current density and log sensor values at
            ' indexes 0 to 4. For S, N and T the read result is stored, but the log is written
            ' whatever it is.
            Dim wResult As Integer
            wResult = wDevice.NowDensityValueRead()
            For wCount As Integer = 1 To 5
                g_MainForm.WriteLogList(2, wDevice.NowDensityValue.Read.SensorValue(wCount - 1))
            Next
            Exit Sub
        End If

        '///// DateTimeを読む、表示する /////
        If e.Shift = True And e.Control = True _
        And e.KeyCode = System.Windows.Forms.Keys.T Then
            Dim wResult As Integer
            wResult = wDevice.DateTimeRead
            g_MainForm.WriteLogList(2, CStr(wDevice.DateTime.Read))
            Exit Sub
        End If

        '///// 測定ガス濃度読込 /////
        If e.Shift = True And e.Control = True _
        And e.KeyCode = System.Windows.Forms.Keys.N Then
            Dim wResult As Integer
            wResult = wDevice.NowDensityValueRead()
            For wCount As Integer = 1 To 5
                g_MainForm.WriteLogList(2, CStr(wDevice.NowDensityValue.Read.SensorValue(wCount - 1)))
            Next
            Exit Sub
        End If

        '///// パスワードを読み取る /////
        If e.Shift = True And e.Control = True _
        And e.KeyCode = System.Windows.Forms.Keys.P Then
            ' For P and O, a non-zero result from the device call logs Message061.
            Dim wResult As Integer
            wResult = wDevice.UserPasswdRead()
            If wResult <> 0 Then
                g_MainForm.WriteLogList(2, g_ClsAppMessage.GetMessage("Message061"))
            End If
            Exit Sub
        End If

        If e.Shift = True And e.Control = True _
        And e.KeyCode = System.Windows.Forms.Keys.O Then
            Dim wResult As Integer
            wResult = wDevice.AlarmLatching2ndRead()
            If wResult <> 0 Then
                g_MainForm.WriteLogList(2, g_ClsAppMessage.GetMessage("Message061"))
            End If
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Shared by both password boxes, so sender is late-bound. The first failing rule wins: text
    ''' that fails IsAlphaNumeric gets Message073, otherwise a length other than 4 gets Message600.
    ''' The Trim at the end runs whether or not the input was cancelled.
    ''' </summary>
    Private Sub txtUserPasswd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserPasswd.Validating, txtMaintenancePassword.Validating
        Dim wMessage As String
        If g_ClsOther.IsAlphaNumeric(sender.Text, 4) = False Then
            wMessage = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        ElseIf Len(sender.text) <> 4 Then
            wMessage = g_ClsAppMessage.GetMessage("Message600")
            MessageBox.Show(wMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
        sender.text = Trim(sender.text)
    End Sub

    ''' <summary>
    ''' Has the EventHandler signature and no Handles clause, so it takes effect only when attached
    ''' with AddHandler.
    ''' </summary>
    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As System.EventArgs)
        lblSpaceCount.Text = ""
    End Sub

    ''' <summary>
    ''' Counts leading spaces. InStr finds the 1-based position of the trimmed text inside the
    ''' original, and minus 1 gives the count. For example, "  ab " trims to "ab", InStr gives 3,
    ''' and the label shows 2. Text made only of spaces reports its full length, and empty text
    ''' reports 0.
    ''' </summary>
    Private Sub lblSpaceCountUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender.text <> "" Then
            If Trim(sender.text) <> "" Then
                lblSpaceCount.Text = "(Left space " & CStr(InStr(sender.text, Trim(sender.text)) - 1) & ")"
            Else
                lblSpaceCount.Text = "(Left space " & CStr(Len(sender.text)) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Same leading-space count as lblSpaceCountUpdate, applied to the grid's current cell
        ' value through late binding.
        If sender.CurrentCell.Value <> "" Then
            If Trim(sender.CurrentCell.Value) <> "" Then
                lblSpaceCount.Text = "(Left space " & CStr(InStr(sender.CurrentCell.Value, Trim(sender.CurrentCell.Value)) - 1) & ")"
            Else
                lblSpaceCount.Text = "(Left space " & CStr(Len(sender.CurrentCell.Value)) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    Private Sub dgv_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Blanks the label when the grid has no current cell.
        If sender.CurrentCell Is Nothing Then
            lblSpaceCount.Text = ""
        End If
    End Sub

    '**********************************************************************
    '   ユーザコントロールイベントプロシージャ群
    '**********************************************************************
    Private Sub dgvSensor_Validating(ByVal sender As Object, _
                                 ByVal e As CancelEventArgs)
        ' Returns at once while this handler's own cell writes are in progress.
        If m_DoNotExec = True Then Exit Sub

        Dim wColNo As Short
        Dim wRowno As Short
        wColNo = CShort(dgvSensor.CurrentCellAddress.X)
        wRowno = CShort(dgvSensor.CurrentCellAddress.Y)

        '空行の場合、処理しない。
        If dgvSensor(0, wRowno).Value = "---(---)" Then
            ' A row whose column 0 reads "---(---)" has no sensor. Whatever was typed becomes
            ' "*****" and the edit is accepted without any further check.
            m_DoNotExec = True
            dgvSensor(wColNo, wRowno).Value = "*****"
            m_DoNotExec = False
            Exit Sub
        End If

        ' Set before any cell write below, so those writes do not run this handler again; it is
        ' cleared on the last line.
        m_DoNotExec = True

        Dim wText As String
        Dim wDenst As Single
        Dim wResult As Boolean

        ' sender is the grid's editing TextBox hooked in EditingControlShowing, so this is the
        ' typed text, not yet committed to the cell.
        wText = sender.text

        '空文字でない場合
        If Len(Trim(wText)) > 0 Then
            '数字かどうかチェック
            If IsNumeric(wText) = True Then
                ' Columns 1 and 2 need a value from 0 to the row's FULL_SCALE and then a passing
                ' CheckMaxMin. Columns 3 and 4 skip the range test and depend on CheckMaxMin
                ' alone. Column 5 checks the range and then calls CheckAutoCalRange with the raw
                ' entry before conversion. Any other column matches no case, and its numeric text
                ' is accepted as typed.
                Select Case wColNo
                    Case 1  '0(0.0)
                        If CSng(wText) >= 0 And CSng(wText) <= dgvSensor.Item("FULL_SCALE", wRowno).Value Then
                            wDenst = g_ClsOther.CreateDenstSend(CSng(wText), _
                                                                CSng(dgvSensor.Item("DIGIT", wRowno).Value))
                            If CheckMaxMin(wRowno, wDenst, wColNo) = False Then
                                e.Cancel = True
                            Else
                                ' An accepted value is shown again through GasValueAtFormat with
                                ' the row's POINT value, so the cell holds the converted and
                                ' formatted figure, not the raw entry.
                                sender.text = g_ClsOther.GasValueAtFormat(wDenst, CInt(dgvSensor.Item("POINT", wRowno).Value))
                            End If
                        Else
                            e.Cancel = True
                        End If

                    Case 2  '500(50.0)
                        If CSng(wText) >= 0 And CSng(wText) <= dgvSensor.Item("FULL_SCALE", wRowno).Value Then
                            wDenst = g_ClsOther.CreateDenstSend(CSng(wText), _
                                                                CSng(dgvSensor.Item("DIGIT", wRowno).Value))
                            If CheckMaxMin(wRowno, wDenst, wColNo) = False Then
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat(wDenst, CInt(dgvSensor.Item("POINT", wRowno).Value))
                            End If
                        Else
                            e.Cancel = True
                        End If

                    Case 3  'Warning制限
                        wDenst = g_ClsOther.CreateDenstSend(CSng(wText), _
                                                            CSng(dgvSensor.Item("DIGIT", wRowno).Value))
                        If CheckMaxMin(wRowno, wDenst, wColNo) = True Then
                            sender.text = g_ClsOther.GasValueAtFormat(wDenst, CInt(dgvSensor.Item("POINT", wRowno).Value))
                        Else
                            e.Cancel = True
                        End If

                    Case 4  'Alarm制限
                        wDenst = g_ClsOther.CreateDenstSend(CSng(wText), _
                                                            CSng(dgvSensor.Item("DIGIT", wRowno).Value))
                        If CheckMaxMin(wRowno, wDenst, wColNo) = True Then
                            sender.text = g_ClsOther.GasValueAtFormat(wDenst, CInt(dgvSensor.Item("POINT", wRowno).Value))
                        Else
                            e.Cancel = True
                        End If

                    Case 5  'Auto Cal gas 1
                        If CSng(wText) >= 0 And CSng(wText) <= dgvSensor.Item("FULL_SCALE", wRowno).Value Then
                            wResult = CheckAutoCalRange(wRowno, CSng(wText))
                            If wResult = True Then
                                wDenst = g_ClsOther.CreateDenstSend(CSng(wText), _
                                                                    CSng(dgvSensor.Item("DIGIT", wRowno).Value))
                                sender.text = g_ClsOther.GasValueAtFormat(wDenst, CInt(dgvSensor.Item("POINT", wRowno).Value))
                            Else
                                e.Cancel = True
                            End If
                        Else
                            e.Cancel = True
                        End If


                End Select
            Else
                ' Non-numeric text containing "*****" is normalised to exactly "*****"; for
                ' example, "*****x" becomes "*****".
                If InStr(wText, "*****") <> 0 Then
                    sender.text = "*****"
                Else
                    e.Cancel = True '数字でないものが入っていればもとの値に戻す。
                End If
            End If

        Else
            ' Blank or space-only input is stored as "*****".
            sender.text = "*****"
        End If

        ' Applies the outcome to the cell. An accepted value is written and marks the form
        ' modified. A cancelled edit restores the saved original while e.Cancel keeps the editor
        ' focused.
        If e.Cancel = False Then
            dgvSensor(wColNo, wRowno).Value = sender.text
            m_IsModify = True
        Else
            dgvSensor(wColNo, wRowno).Value = m_dgvSensorOrgStr
        End If

        m_DoNotExec = False
    End Sub

    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit
        ' Cells painted in the row header back colour count as read-only, so editing them is
        ' refused. The same colour test decides whether cmbSensor is shown.
        If dgvSensor(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        End If
    End Sub

    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit
        ' Runs after each cell edit ends, re-running AlarmCheck and marking the form modified.
        AlarmCheck()
        m_IsModify = True
    End Sub

    'd20101006G_2 ADD START
    Private Sub dgvSensor_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSensor.CurrentCellChanged
        ' Column 0 is edited through cmbSensor, laid over the current cell. Its choices depend on
        ' the row: row 0 offers CO and row 1 offers O2. Any other row gets an empty list.
        ' Mono's grid clears its current cell when its handle is created (the tab first shown), where Windows keeps it.
        If sender.CurrentCell Is Nothing Then Exit Sub
        If sender.CurrentCell.ColumnIndex = 0 Then 'col = 0
            mCol = dgvSensor.CurrentCell.ColumnIndex
            mRow = dgvSensor.CurrentCell.RowIndex

            ' GetCellDisplayRectangle is relative to the grid's client area. Adding the grid's
            ' Left and Top below places the combo in the coordinates of the grid's parent.
            Dim pp As Rectangle = dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)
            '描画するコンテロールのサイズをセルに合わせ、表示する。
            With Me.cmbSensor
                ' The combo is hidden while it is resized and refilled, and shown again only at
                ' the end if the cell is editable.
                .Visible = False
                .Width = pp.Width
                .Height = pp.Height
                .Left = sender.left + pp.Left
                .Top = sender.top + pp.Top
                .Items.Clear()
                Select Case mRow
                    Case 0
                        .Items.Add("---(---)")
                        .Items.Add("CO(2000ppm)")
                    Case 1
                        .Items.Add("---(---)")
                        .Items.Add("O2(40.0vol%)")
                End Select
                ' ResetText clears the previous selection before the cell's current value is
                ' loaded as the combo text.
                .ResetText()
                .Text = sender.CurrentCell.Value
                .BringToFront()
                If dgvSensor.Rows(mRow).Cells(0).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                    .Visible = True
                End If
            End With
        Else
            ' Moving to any column other than 0 hides the overlay combo.
            If cmbSensor.Visible = True Then
                cmbSensor.Visible = False
            End If

        End If
    End Sub
    'd20101006G_2 ADD END

    Private Sub dgvSensor_EditingControlShowing(ByVal sender As Object, _
                                            ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing
        If Not e.Control Is Nothing Then
            Dim wColNo As Short
            Dim wRowno As Short
            wColNo = CShort(dgvSensor.CurrentCellAddress.X)
            wRowno = CShort(dgvSensor.CurrentCellAddress.Y)
            ' Saves the value before editing so that dgvSensor_Validating can restore it when it
            ' cancels.
            m_dgvSensorOrgStr = dgvSensor(wColNo, wRowno).Value
            ' Casts the editing control to TextBox, which assumes every editable column uses a
            ' text box editor.
            With CType(e.Control, TextBox)
                ' イベントハンドラを追加する
                RemoveHandler .Validating, AddressOf dgvSensor_Validating
                AddHandler .Validating, AddressOf dgvSensor_Validating
            End With
        End If
    End Sub

    '**********************************************************************
    '   プライベート関数群
    '**********************************************************************
    Private Function CheckSetupValue(ByVal Row As Integer) As Integer
        ' Check boxes give 1 when checked and 0 when not. The radio groups give 0 for Enable, 1
        ' for Disable and 2 for None. A row not listed is logged at DEBUG level and returns -1.
        Select Case Row
            Case 1
                Return CInt(IIf(chkBumpRemainder.Checked = True, 1, 0))
            Case 2
                If rdoBumpLimitTypeEnable.Checked = True Then
                    Return 0
                ElseIf rdoBumpLimitTypeDisable.Checked = True Then
                    Return 1
                ElseIf rdoBumpLimitTypeNone.Checked = True Then
                    Return 2
                End If
            Case 8
                Return CInt(IIf(chkLogOverwirte.Checked = True, 1, 0))
            Case 10
                Return CInt(IIf(chkCalLimitDisp.Checked = True, 1, 0))
            Case 11
                If rdoCalLimitTypeEnable.Checked = True Then
                    Return 0
                ElseIf rdoCalLimitTypeDisable.Checked = True Then
                    Return 1
                ElseIf rdoCalLimitTypeNone.Checked = True Then
                    Return 2
                End If
            Case 14
                Return CInt(IIf(chkAutoZero.Checked = True, 1, 0))
            Case 15
                Return CInt(IIf(chkDemanZero.Checked = True, 1, 0))
            Case 16
                Return CInt(IIf(chkUserPasswd.Checked = True, 1, 0))
            Case 18
                Return CInt(IIf(chkMaintenancePassword.Checked = True, 1, 0))
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, _
                "CheckSetupValue not found " & CStr(Row))
                Return CInt(-1)
        End Select
    End Function

    ''' <summary>
    ''' Only factory rows 1 and 2 are mapped, each to a check box as 1 or 0; any other row logs and
    ''' returns -1.
    ''' </summary>
    Private Function CheckFactoryValue(ByVal Row As Integer) As Integer
        Select Case Row
            Case 1
                Return CInt(IIf(chkAlarmLatching.Checked = True, 1, 0))
            Case 2
                Return CInt(IIf(chkAlarmLatching2nd.Checked = True, 1, 0))
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, _
                "CheckFactoryValue not found " & CStr(Row))
                Return CInt(-1)
        End Select
    End Function

    Private Function CheckOtherValue(ByVal Row As Integer) As Integer
        Select Case Row
            Case 4
                Return CInt(IIf(chkBumpFunction.Checked = True, 1, 0))
            Case 5
                If rdoL_H.Checked = True Then
                    Return 0
                ElseIf rdoL_LL.Checked = True Then
                    Return 1
                ElseIf rdoH_HH.Checked = True Then
                    Return 2
                End If
            Case 8
                ' Returns the destination combo's SelectedIndex directly. With nothing selected
                ' this is -1, the same value returned for an unknown row.
                Return cmbDestination.SelectedIndex
            Case Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, _
                "CheckOtherValue not found " & CStr(Row))
                Return CInt(-1)
        End Select
    End Function

    '**********************************************************************
    '   プライベート関数群
    '**********************************************************************

    Private Sub txtUserPasswd_Validating1(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        ' Has no Handles clause and checks length only: anything other than exactly 4 characters
        ' cancels validation.
        If txtUserPasswd.TextLength <> 4 Then
            e.Cancel = True
        End If
    End Sub

End Class
