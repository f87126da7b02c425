' Event handlers for the device settings form. They track edits, snap numeric inputs to fixed sets
' of values, limit serial and password text, import and export the station and user grids as
' two-column CSV, and save the memo and operator fields to the IDS table. The form keeps two
' flags: m_IsModify is raised by the settings controls and by the grid imports, and
' m_IsModifyComment is raised only by the memo and operator boxes. The Validating handlers run
' when a control loses focus. When the text fails the helper's check, each shows Message073 and
' cancels so focus stays on the control. CloseByDeviceEject clears both flags before it closes the
' form.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.IO
Imports DockingPC2.General

Partial Public Class frmDevice6000
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below can bind to these controls' events.
    ''' </summary>
    Friend WithEvents nudSamInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCalInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtOperator As System.Windows.Forms.TextBox
    Friend WithEvents dgvUser As System.Windows.Forms.DataGridView
    Friend WithEvents Station As System.Windows.Forms.DataGridViewTextBoxColumn

    ''' <summary>
    ''' Writes txtMemo and txtOperator into the NOTE and OPERATOR columns of the IDS row keyed by
    ''' m_ID, inside one transaction. Returns 0 on commit, or -1 after logging the exception and
    ''' rolling back.
    ''' </summary>
    Private Function InsertCommentLog() As Integer
        Dim l_Op As OleDbCon = Nothing
        Dim l_SQL As String
        Dim l_Device As BaseDevice
        Try
            ' If this constructor throws, no Catch applies at this level: l_Op stays Nothing, the
            ' Finally skips Disconnect, and the exception reaches the caller.
            l_Op = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            'Start transaction:
            l_Op.BeginTrans()

            Try
                l_SQL = "UPDATE IDS "
                l_SQL = l_SQL & " SET "
                ' Every value goes through Val2SqlStr instead of being placed raw in the SQL text.
                l_SQL = l_SQL & " [NOTE] = " & l_Op.Val2SqlStr(txtMemo.Text) & " , OPERATOR = " & l_Op.Val2SqlStr(txtOperator.Text)
                l_SQL = l_SQL & " WHERE ID = " & l_Op.Val2SqlStr(m_ID)

                l_Op.ExecuteSql(l_SQL)
                ' The commit comes only after ExecuteSql returns. A failed update therefore jumps
                ' to the Catch and is rolled back, leaving NOTE and OPERATOR unchanged.
                l_Op.CommitTrans()

                l_Device = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

                Return 0

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                l_Op.RollbackTrans()
                Return -1
            End Try
        Finally
            ' Runs on success, on the -1 path and on a propagated exception, so the connection is
            ' released whenever it was created.
            If l_Op IsNot Nothing Then l_Op.Disconnect()
        End Try

    End Function

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Assumes the form was shown with an owner; Owner being Nothing here would raise a
        ' NullReferenceException.
        Me.Owner.RemoveOwnedForm(Me)
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Brings the form to the front, locks it, and shows a modal countdown dialog for ten seconds.
    ''' It then clears both modification flags and closes, so the closing path sees no pending
    ''' edits.
    ''' </summary>
    Public Sub CloseByDeviceEject()

        Dim l_Form As frmTimingDialog
        Dim l_Message2 As String

        Me.Visible = True
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.Activate()
        End If
        ' Disabling the form keeps the user from editing settings while the countdown dialog is
        ' up.
        Me.Enabled = False
        ' The "10" put into Message042 matches CloseSecond below, so the text shows the same
        ' number of seconds as the dialog's countdown.
        l_Message2 = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")

        l_Form = New frmTimingDialog
        l_Form.Message1 = g_ClsAppMessage.GetMessage("Message041")
        l_Form.Message2 = l_Message2
        l_Form.CloseSecond = 10
        ' ShowDialog blocks here until the timing dialog closes, so the flags are cleared and
        ' Close runs only after the countdown.
        l_Form.ShowDialog(Me)

        m_IsModify = False
        m_IsModifyComment = False
        Me.Close()
        ' Under Mono, Close validates every child control and the sensor grid refuses its unedited
        ' text, so a form that Close left open is disposed here.
        If Not Me.IsDisposed Then Me.Dispose()
    End Sub

    ''' <summary>
    ''' One handler for all radio buttons. Any click counts as a settings change, even re-clicking
    ''' the option that is already selected.
    ''' </summary>
    Private Sub rdoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoBumpLimitTypeEnable.Click, rdoBumpLimitTypeDisable.Click, rdoBumpLimitTypeNone.Click, rdoH_HH.Click, rdoL_H.Click, rdoCalLimitTypeEnable.Click, rdoCalLimitTypeDisable.Click, rdoCalLimitTypeNone.Click
        m_IsModify = True
    End Sub

    Private Sub CheckBoxModify_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCSA.CheckedChanged, chkBumpFunction.CheckedChanged, chkPanic.CheckedChanged, chkBumpInitialGo.CheckedChanged, chkAutoZero.CheckedChanged, chkKeySound.CheckedChanged, chkInverse.CheckedChanged, chkInert.CheckedChanged, chkLeakCO.CheckedChanged, chkCalAfterBump.CheckedChanged, chkBumpRemainder.CheckedChanged, chkAlarmSilence.CheckedChanged, chkAlarmLatching.CheckedChanged, chkCalInitialGo.CheckedChanged, chkCalLimitDisp.CheckedChanged, chkDispSpace.CheckedChanged, chkDemanZero.CheckedChanged, chkBeep.CheckedChanged, chkPumpDisp.CheckedChanged, chkEnablePasswd.CheckedChanged, chkPeakBar.CheckedChanged, chkEnableMaintePasswd.CheckedChanged, chkPasswdProtection.CheckedChanged, chkMandown.CheckedChanged, chkLeakBuzzer.CheckedChanged, chkLogOverwirte.CheckedChanged, chkLogaClear.CheckedChanged, chkSensorLifeWarning.CheckedChanged, chkDESAuto.CheckedChanged
        m_IsModify = True
    End Sub
    ''' <summary>
    ''' Remaps the value reached by the spin buttons onto the allowed list 10, 20, 30, 60, 180, 300,
    ''' 600. For example 40 or 170 become 60, and 590 becomes 300. Assigning sender.Value raises
    ''' ValueChanged again. Of the targets, 10 hits a no-op case and the rest match no case, so the
    ''' second pass leaves them alone. With Option Strict Off, sender.Value is late-bound.
    ''' </summary>
    Private Sub nudSamInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudSamInterval.ValueChanged

        Select Case CInt(sender.Value)
            Case 10
            Case 15 : sender.Value = 10
            Case 20
            Case 50 : sender.Value = 30
            Case 40, 170 : sender.Value = 60
            Case 70, 290 : sender.Value = 180
            Case 190, 590 : sender.Value = 300
            Case 310 : sender.Value = 600
        End Select
        m_IsModify = True
    End Sub

    Private Sub nudBacklight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBacklight.Validating
        Dim l_Message As String

        ' Rejected text is replaced by Minimum and focus is held. Accepted text is clamped into
        ' Minimum..Maximum, so 0 with Minimum 1 becomes 1.
        If g_ClsOther.IsAlphaNumeric(nudBacklight.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBacklight.Text = nudBacklight.Minimum
            e.Cancel = True
            Exit Sub
        End If
        If CInt(nudBacklight.Text) < nudBacklight.Minimum Then
            nudBacklight.Text = nudBacklight.Minimum
        ElseIf CInt(nudBacklight.Text) > nudBacklight.Maximum Then
            nudBacklight.Text = nudBacklight.Maximum
        End If

    End Sub
    ''' <summary>
    ''' Snaps any accepted entry to 30, 45 or 60: up to 37 gives 30, 38 to 52 gives 45, and anything
    ''' above gives 60. For example 40 becomes 45.
    ''' </summary>
    Private Sub nudBhTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBhTime.Validating
        Dim l_Message As String
        Dim l_Value As Integer

        If g_ClsOther.IsAlphaNumeric(nudBhTime.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBhTime.Text = nudBhTime.Minimum
            e.Cancel = True
            Exit Sub
        End If

        l_Value = CInt(nudBhTime.Text)
        Select Case l_Value
            Case Is <= 37
                l_Value = 30
            Case Is <= 52
                l_Value = 45
            Case Else
                l_Value = 60
        End Select
        nudBhTime.Text = l_Value
    End Sub
    ''' <summary>
    ''' Same reject-then-clamp pattern as the backlight handler, bounded by this control's Minimum
    ''' and Maximum.
    ''' </summary>
    Private Sub nudBumpInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpInterval.Validating
        Dim l_Message As String

        If g_ClsOther.IsAlphaNumeric(nudBumpInterval.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpInterval.Text = nudBumpInterval.Minimum
            e.Cancel = True
            Exit Sub
        End If
        If CInt(nudBumpInterval.Text) < nudBumpInterval.Minimum Then
            nudBumpInterval.Text = nudBumpInterval.Minimum
        ElseIf CInt(nudBumpInterval.Text) > nudBumpInterval.Maximum Then
            nudBumpInterval.Text = nudBumpInterval.Maximum
        End If

    End Sub
    ''' <summary>
    ''' Rounds to the nearest multiple of 10 between 10 and 50, with halves going up. For example 14
    ''' becomes 10, 15 becomes 20, and 99 becomes 50.
    ''' </summary>
    Private Sub nudBumpThreshold_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpThreshold.Validating
        Dim l_Message As String
        Dim l_Value As Integer

        If g_ClsOther.IsAlphaNumeric(nudBumpThreshold.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpThreshold.Text = nudBumpThreshold.Minimum
            e.Cancel = True
            Exit Sub
        End If

        l_Value = CInt(nudBumpThreshold.Text)

        Select Case l_Value
            Case Is < 15
                l_Value = 10
            Case Is < 25
                l_Value = 20
            Case Is < 35
                l_Value = 30
            Case Is < 45
                l_Value = 40
            Case Else
                l_Value = 50
        End Select
        nudBumpThreshold.Text = l_Value
    End Sub
    ''' <summary>
    ''' Snaps to 30, 45, 60 or 90 with the cut points at 37, 52 and 75. For example 53 becomes 60
    ''' and 76 becomes 90.
    ''' </summary>
    Private Sub nudBumpTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpTime.Validating
        Dim l_Message As String
        Dim l_Value As Integer

        If g_ClsOther.IsAlphaNumeric(nudBumpTime.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpTime.Text = nudBumpTime.Minimum
            e.Cancel = True
            Exit Sub
        End If

        l_Value = CInt(nudBumpTime.Text)
        Select Case l_Value
            Case Is <= 37
                l_Value = 30
            Case Is <= 52
                l_Value = 45
            Case Is <= 75
                l_Value = 60
            Case Else
                l_Value = 90
        End Select
        nudBumpTime.Text = l_Value
    End Sub
    ''' <summary>
    ''' Only two values survive: anything below 105 becomes 90, and 105 or more becomes 120.
    ''' </summary>
    Private Sub nudCalAfterBump_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalAfterBump.Validating
        Dim l_Message As String
        Dim l_Value As Integer

        If g_ClsOther.IsAlphaNumeric(nudCalAfterBump.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalAfterBump.Text = nudCalAfterBump.Minimum
            e.Cancel = True
            Exit Sub
        End If
        l_Value = CInt(nudCalAfterBump.Text)
        Select Case l_Value
            Case Is < 105
                l_Value = 90
            Case Else
                l_Value = 120
        End Select
        nudCalAfterBump.Text = l_Value
    End Sub
    ''' <summary>
    ''' Any change to these spin boxes counts as a settings change, including changes made by the
    ''' snapping code in the Validating handlers.
    ''' </summary>
    Private Sub NumericUDModify_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudBacklight.ValueChanged, nudBhTime.ValueChanged, nudCalAfterBump.ValueChanged, nudBumpThreshold.ValueChanged, nudBumpInterval.ValueChanged, nudBumpTime.ValueChanged, nudContrast.ValueChanged, nudConfirmation.ValueChanged
        m_IsModify = True
    End Sub
    ''' <summary>
    ''' The leading-space hint is shown only while the serial box has focus, and the LostFocus
    ''' handler clears it.
    ''' </summary>
    Private Sub txtSerialNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.GotFocus
        lblSpaceCountUpdate(sender, e)
    End Sub
    Private Sub txtSerialNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSerialNo.KeyPress
        Dim l_Key As Integer

        l_Key = Asc(e.KeyChar)
        ' Characters the helper rejects are swallowed with a beep. Accepted characters are also
        ' swallowed once the text holds 20 characters, but backspace (code 8) always passes so the
        ' text can still be shortened.
        If g_ClsOther.CheckE2Chr(l_Key, False, False) Then
            If (Len(sender.text) > 19) And (Asc(e.KeyChar) <> 8) Then
                e.KeyChar = Chr(0)
                e.Handled = True
                Beep()
            Else
                ' Writes back the same character, so an accepted keystroke is unchanged.
                e.KeyChar = Chr(l_Key)
            End If
        Else
            e.KeyChar = Chr(0)
            e.Handled = True
            Beep()
        End If
    End Sub
    Private Sub txtSerialNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.LostFocus
        lblSpaceCountClear(sender, e)
    End Sub

    ' The same leading-space counter as frmDeviceCX5, shown in lblSpaceCount.
    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As System.EventArgs)
        lblSpaceCount.Text = ""
    End Sub

    ''' <summary>
    ''' Counts leading spaces from where the trimmed text first appears. For "  AB " the trimmed
    ''' text is "AB", InStr gives 3, and 3 - 1 = 2. Text that is all spaces reports its whole
    ''' length, and empty text reports 0.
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
    ''' <summary>
    ''' Besides marking the settings as changed, edits to the serial box refresh the leading-space
    ''' hint as the user types.
    ''' </summary>
    Private Sub TextBoxModify1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInertAlarm.TextChanged, txtInertWarning.TextChanged, txtMaintePasswd.TextChanged, txtUserPasswd.TextChanged, txtSerialNo.TextChanged
        If sender Is txtSerialNo Then
            lblSpaceCountUpdate(sender, e)
        End If
        m_IsModify = True
    End Sub
    ''' <summary>
    ''' The memo and operator boxes have their own flag, m_IsModifyComment, because they are saved
    ''' apart from the device settings by InsertCommentLog.
    ''' </summary>
    Private Sub TextBoxModify2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemo.TextChanged, txtOperator.TextChanged
        m_IsModifyComment = True
    End Sub
    ''' <summary>
    ''' Same reject-then-clamp pattern as the backlight handler, applied to the calibration
    ''' interval.
    ''' </summary>
    Private Sub nudCalInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalInterval.Validating
        Dim l_Message As String

        If g_ClsOther.IsAlphaNumeric(nudCalInterval.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalInterval.Text = nudCalInterval.Minimum
            e.Cancel = True
            Exit Sub
        End If
        If CInt(nudCalInterval.Text) < nudCalInterval.Minimum Then
            nudCalInterval.Text = nudCalInterval.Minimum
        ElseIf CInt(nudCalInterval.Text) > nudCalInterval.Maximum Then
            nudCalInterval.Text = nudCalInterval.Maximum
        End If

    End Sub
    ''' <summary>
    ''' Snaps typed text to the same value list the spin handler uses: up to 15 gives 10, up to 25
    ''' gives 20, up to 45 gives 30, up to 120 gives 60, up to 240 gives 180, up to 450 gives 300,
    ''' and anything above gives 600. For example 100 becomes 60. Rejected text resets to 10 rather
    ''' than Minimum.
    ''' </summary>
    Private Sub nudSamInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudSamInterval.Validating
        Dim l_Message As String
        Dim l_Value As Integer

        If g_ClsOther.IsAlphaNumeric(nudSamInterval.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudSamInterval.Text = 10
            e.Cancel = True
            Exit Sub
        End If
        l_Value = CInt(nudSamInterval.Text)
        Select Case l_Value
            Case Is <= 15
                l_Value = 10
            Case Is <= 25
                l_Value = 20
            Case Is <= 45
                l_Value = 30
            Case Is <= 120
                l_Value = 60
            Case Is <= 240
                l_Value = 180
            Case Is <= 450
                l_Value = 300
            Case Else
                l_Value = 600
        End Select
        nudSamInterval.Text = l_Value
    End Sub

    ''' <summary>
    ''' Debug shortcuts that work only when a docked device matches the header serial number.
    ''' Shift+Ctrl+T reads the device clock and logs it. Shift+Ctrl+N reads the current density
    ''' values and logs sensors 0 to 4.
    ''' </summary>
    Private Sub frm_KeyDown(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim l_Value As Integer
        Dim l_Device As BaseDevice
        Dim i As Integer

        l_Device = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
        If l_Device Is Nothing Then Exit Sub
        If e.Shift And e.Control And (e.KeyCode = Keys.T) Then
            ' The value is read from the device first, and the logged text is then taken from
            ' l_Device.DateTime.Read.
            l_Value = l_Device.DateTimeRead
            g_MainForm.WriteLogList(EnumLogType.DEBUG, l_Device.DateTime.Read)
        ElseIf e.Shift And e.Control And (e.KeyCode = Keys.N) Then

            l_Value = l_Device.NowDensityValueRead
            ' Loops i from 1 to 5 but indexes SensorValue with i - 1, so the entries logged are 0
            ' through 4.
            For i = 1 To 5
                g_MainForm.WriteLogList(EnumLogType.DEBUG, _
                            l_Device.NowDensityValue.Read.SensorValue(i - 1))
            Next

        End If

    End Sub

    ''' <summary>
    ''' Shared by both password boxes. The text must pass the helper's check and be exactly 4
    ''' characters long, otherwise Message600 is shown.
    ''' </summary>
    Private Sub txtUserPasswd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserPasswd.Validating, txtMaintePasswd.Validating
        Dim l_Message As String

        If g_ClsOther.IsAlphaNumeric(sender.Text, 4) = False Then
            l_Message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        ElseIf Len(sender.text) <> 4 Then
            l_Message = g_ClsAppMessage.GetMessage("Message600")
            MessageBox.Show(l_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
        ' The trim happens after the length check, so "1234 " (5 characters) is rejected even
        ' though it would be 4 once trimmed.
        sender.text = Trim(sender.text)

    End Sub


    ''' <summary>
    ''' A new selection in any of these lists counts as a settings change.
    ''' </summary>
    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLBmode.SelectedIndexChanged, cmbCalChk.SelectedIndexChanged, cmbBmpChk.SelectedIndexChanged, cmbDateForm.SelectedIndexChanged, cmbLangauge.SelectedIndexChanged, cmbDestination.SelectedIndexChanged
        m_IsModify = True
    End Sub



    ''' <summary>
    ''' Writes the first two cells of each station row as "cell0,cell1" with CRLF line ends. There
    ''' is no header, no quoting, and the system default ANSI encoding is used.
    ''' </summary>
    Private Sub btnStationExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStationExport.Click

        Dim l_Aline As String

        Dim mySaveFileDialog As New SaveFileDialog

        mySaveFileDialog.InitialDirectory = StartupDirectory
        mySaveFileDialog.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        mySaveFileDialog.FilterIndex = 2
        mySaveFileDialog.RestoreDirectory = True
        mySaveFileDialog.FileName = "Station.csv"

        If mySaveFileDialog.ShowDialog() = DialogResult.OK Then

            Dim Fs As FileStream
            ' FileMode.Create replaces an existing file of the same name rather than appending to
            ' it.
            Fs = New FileStream(mySaveFileDialog.FileName, FileMode.Create)
            Dim SW As New StreamWriter(Fs, System.Text.Encoding.Default)

            Dim i As Integer


            For i = 0 To dgvStation.Rows.Count - 1
                l_Aline = dgvStation.Rows(i).Cells(0).Value & "," & _
                          dgvStation.Rows(i).Cells(1).Value & vbCrLf
                SW.Write(l_Aline)
            Next
            ' Closing the writer also closes the FileStream under it, which flushes the rows to
            ' disk.
            SW.Close()
            MsgBox("Export Complete")

        End If

    End Sub

    ''' <summary>
    ''' Reads the CSV back line by line into column 1 of existing station rows, stopping at end of
    ''' file or after 128 lines. It then colours each name cell red or white by validity and marks
    ''' the settings as changed.
    ''' </summary>
    Private Sub btnStationImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStationImport.Click

        Dim l_Line As String
        Dim l_Array() As String
        Dim l_Vals As Integer

        Dim myAryFilename As System.IO.StreamReader
        Dim OpenFileDialog1 As New OpenFileDialog

        OpenFileDialog1.InitialDirectory = StartupDirectory
        OpenFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            myAryFilename = System.IO.File.OpenText(OpenFileDialog1.FileName)

            Dim Counter As Integer
            Counter = 0
            Try
                Do
                    l_Line = myAryFilename.ReadLine
                    If l_Line Is Nothing Then
                        Exit Do
                    End If

                    ' A line without a comma leaves column 1 of its row empty. The file's first
                    ' field is ignored, and the grid row comes from the line's position in the
                    ' file. Fields after the first are rejoined with commas, so an unquoted comma
                    ' written by export in column 1 survives the round trip.
                    l_Array = l_Line.Split(","c)
                    dgvStation.Item(1, Counter).Value = If(l_Array.Length > 1, l_Array(1), "")
                    For l_Vals = 2 To l_Array.Length - 1
                        dgvStation.Item(1, Counter).Value = dgvStation.Item(1, Counter).Value & "," & l_Array(l_Vals)
                    Next
                    Counter = Counter + 1
                    ' Counter is tested after the increment, so the loop exits once 128 lines
                    ' (rows 0 to 127) have been filled.
                    If Counter > 127 Then
                        Exit Do
                    End If

                Loop
            Finally
                myAryFilename.Close()
            End Try

            Dim l_Row As Integer

            For l_Row = 0 To dgvStation.Rows.Count - 1
                ' A cell turns red when the helper rejects it or it is longer than 16 characters.
                ' Or, unlike OrElse, evaluates both tests, so Len is computed even when the helper
                ' fails. The check runs over every grid row, including rows the file did not
                ' reach.
                If g_ClsOther.checkE2string(dgvStation.Item(1, l_Row).Value, True, True) = False Or Len(dgvStation.Item(1, l_Row).Value) > 16 Then
                    dgvStation.Item(1, l_Row).Style.BackColor = Color.Red
                Else
                    dgvStation.Item(1, l_Row).Style.BackColor = Color.White
                End If
            Next l_Row
            m_IsModify = True
        End If


    End Sub

    ''' <summary>
    ''' Same two-column CSV export as the station grid, taken from dgvUser and suggested as
    ''' User.csv.
    ''' </summary>
    Private Sub btnUserExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserExport.Click

        Dim l_Aline As String

        Dim mySaveFileDialog As New SaveFileDialog

        mySaveFileDialog.InitialDirectory = StartupDirectory
        mySaveFileDialog.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        mySaveFileDialog.FilterIndex = 2
        mySaveFileDialog.RestoreDirectory = True
        mySaveFileDialog.FileName = "User.csv"

        If mySaveFileDialog.ShowDialog() = DialogResult.OK Then

            Dim Fs As FileStream
            Fs = New FileStream(mySaveFileDialog.FileName, FileMode.Create)
            Dim SW As New StreamWriter(Fs, System.Text.Encoding.Default)

            Dim i As Integer


            For i = 0 To dgvUser.Rows.Count - 1
                l_Aline = dgvUser.Rows(i).Cells(0).Value & "," & dgvUser.Rows(i).Cells(1).Value & vbCrLf
                SW.Write(l_Aline)
            Next
            SW.Close()
            MsgBox("Export Complete")

        End If

    End Sub

    ''' <summary>
    ''' Same import and validation as the station grid, but for dgvUser and capped at 32 lines.
    ''' </summary>
    Private Sub btnUserImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserImport.Click

        Dim l_Line As String
        Dim l_Array() As String
        Dim l_Vals As Integer

        Dim myAryFilename As System.IO.StreamReader
        Dim OpenFileDialog1 As New OpenFileDialog

        OpenFileDialog1.InitialDirectory = StartupDirectory
        OpenFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            myAryFilename = System.IO.File.OpenText(OpenFileDialog1.FileName)

            Dim Counter As Integer
            Counter = 0
            Try
                Do
                    l_Line = myAryFilename.ReadLine
                    If l_Line Is Nothing Then
                        Exit Do
                    End If

                    ' The first field is ignored and the row is chosen by line order. Fields after
                    ' the first are rejoined with commas, so a name that contained a comma when
                    ' exported comes back whole.
                    l_Array = l_Line.Split(","c)
                    dgvUser.Item(1, Counter).Value = If(l_Array.Length > 1, l_Array(1), "")
                    For l_Vals = 2 To l_Array.Length - 1
                        dgvUser.Item(1, Counter).Value = dgvUser.Item(1, Counter).Value & "," & l_Array(l_Vals)
                    Next

                    Counter = Counter + 1
                    ' Tested after the increment, so the loop exits after the 32nd line has filled
                    ' row 31.
                    If Counter > 31 Then
                        Exit Do
                    End If
                Loop
            Finally
                myAryFilename.Close()
            End Try

            Dim l_Row As Integer

            For l_Row = 0 To dgvUser.Rows.Count - 1
                ' Same red or white marking as the station import: the helper's check plus a
                ' 16-character length limit.
                If g_ClsOther.checkE2string(dgvUser.Item(1, l_Row).Value, True, True) = False Or Len(dgvUser.Item(1, l_Row).Value) > 16 Then
                    dgvUser.Item(1, l_Row).Style.BackColor = Color.Red
                Else
                    dgvUser.Item(1, l_Row).Style.BackColor = Color.White
                End If
            Next l_Row
            m_IsModify = True
        End If
    End Sub


End Class
