' Saves and restores this configuration form's controls to a .bravania settings file, and handles
' several of the form's control events. SDMfileRead reads each key through IniFile, using a
' default string when the key is absent, and pushes the value into a control. SDMfileWrite writes
' the same sections and key names back, so a setting added or renamed on one side must be matched
' on the other. The import and export buttons pick a file, call one of these, and turn any
' exception into a log entry plus a generic error box. The other handlers filter and zero-pad
' address text, enable dependent controls and set m_IsModify unless m_DoNotExec is True.
Option Strict Off
Option Explicit On

Imports DockingPC2.General

Partial Public Class frmBRAVANIAConfig
    Inherits System.Windows.Forms.Form


    '------------------------------------------------------------------------------
    'ファイルの読込み（BRAVANIA file)
    '------------------------------------------------------------------------------
    Private Sub SDMfileRead(ByVal filename As String)
        ' One IniFile instance serves every read, and each call names the file itself, so no
        ' open-file state is kept between calls.
        Dim ini As New IniFile
        Dim result As String
        Dim str() As String

        ' CShort throws on non-numeric text, and a NumericUpDown throws when given a value outside
        ' its Minimum and Maximum. Controls set before the failing key stay loaded and later ones
        ' keep their old values, because the import handler catches the exception.
        nudBumpAirFlush.Value = CShort(ini.ReadValueFromIniFile("Bump", "BumpAirFlush", "15", filename))
        nudBumpGas.Value = CShort(ini.ReadValueFromIniFile("Bump", "BumpGas", "20", filename))
        nudBumpAirPurge.Value = CShort(ini.ReadValueFromIniFile("Bump", "BumpAirPurge", "5", filename))

        nudTolerance.Value = CShort(ini.ReadValueFromIniFile("Bump", "Tolerance", "50", filename))
        ' CBool accepts the "True"/"False" text that SDMfileWrite produces with CStr on a Boolean,
        ' so these flags round-trip unchanged.
        chkBump2cal.Checked = CBool(ini.ReadValueFromIniFile("Bump", "Bump2cal", "False", filename))
        chkBump2AlarmCheck.Checked = CBool(ini.ReadValueFromIniFile("Bump", "Bump2AlarmCheck", "True", filename))
        chkBumpPrint.Checked = CBool(ini.ReadValueFromIniFile("Bump", "BumpPrint", "False", filename))

        chkAutoBump.Checked = CBool(ini.ReadValueFromIniFile("Bump", "AutoBump", "False", filename))
        chkFastBump.Checked = CBool(ini.ReadValueFromIniFile("Bump", "FastBump", "True", filename))
        chkAutoBumpPast.Checked = CBool(ini.ReadValueFromIniFile("Bump", "AutoBumpPastDue", "False", filename))
        '
        nudCalAirFlush.Value = CShort(ini.ReadValueFromIniFile("Calibration", "CalAirFlush", "30", filename))
        nudCalGas.Value = CShort(ini.ReadValueFromIniFile("Calibration", "CalGas", "90", filename))
        nudCalAirPurge.Value = CShort(ini.ReadValueFromIniFile("Calibration", "CalAirPurge", "30", filename))

        chkCal2AlarmCheck.Checked = CBool(ini.ReadValueFromIniFile("Calibration", "Cal2AlarmCheck", "True", filename))
        chkCalprint.Checked = CBool(ini.ReadValueFromIniFile("Calibration", "Calprint", "False", filename))
        ' The key must be spelled "ManulaCal" on both sides; SDMfileWrite uses the same spelling.
        ' Because Bump2cal was loaded earlier, a False value here fires
        ' chkManualCal_CheckedChanged, which clears Bump2cal even if the file stored True.
        chkManualCal.Checked = CBool(ini.ReadValueFromIniFile("Calibration", "ManulaCal", "True", filename))

        ' H2Disp is read only for an BRAVANIA-5 first cradle. For other models the checkbox keeps its
        ' current state.
        If g_Cradles(0).Model = "BRAVANIA-5" Then
            chkH2Disp.Checked = CBool(ini.ReadValueFromIniFile("Calibration", "H2Disp", "False", filename))
        End If
        chkAutoCalPast.Checked = CBool(ini.ReadValueFromIniFile("Calibration", "AutoCalPastDue", "False", filename))

        'Network
        chkDHCP.Checked = CBool(ini.ReadValueFromIniFile("Network", "DHCP", "True", filename))
        txtIP.Text = ini.ReadValueFromIniFile("Network", "IP", "000.000.000.000", filename)
        txtSubnet.Text = ini.ReadValueFromIniFile("Network", "Subnet", "255.255.255.000", filename)
        txtDGateway.Text = ini.ReadValueFromIniFile("Network", "DGateway", "000.000.000.000", filename)    'Dgatewayにdefault設定

        'Power SaveingLCD outage(分)
        nudPoff.Value = CShort(ini.ReadValueFromIniFile("PowerSaving", "Poff", "600", filename))
        nudPoffPASS.Value = CShort(ini.ReadValueFromIniFile("PowerSaving", "PoffPASS", "15", filename))


        '"Calibration Data Download mode
        cmbAutoDownload.SelectedIndex = CShort(ini.ReadValueFromIniFile("Download", "AutoDownload", "0", filename))
        nudDownLoadInterval.Value = CShort(ini.ReadValueFromIniFile("Download", "DownLoadInterval", "1", filename))
        chkClearLog.Checked = CBool(ini.ReadValueFromIniFile("Download", "ClearLog", "False", filename))
        ' Only one Boolean is stored for the radio pair. SDMfileWrite saves rdoON.Checked, and
        ' False here selects rdoOff.
        If CBool(ini.ReadValueFromIniFile("Download", "ManualDownload", "False", filename)) = True Then
            rdoON.Checked = True
        Else
            rdoOff.Checked = True
        End If

        'Language, Date, Expiration, Password
        cmbLanguage.SelectedIndex = CShort(ini.ReadValueFromIniFile("etc", "Language", "0", filename))
        ' The value has two tab-separated fields, the date-format index and the time flag. The
        ' default "2<Tab>True" selects index 2 and checks chkTime. A stored value without a tab
        ' leaves str with one element, so str(1) throws.
        result = "" : result = ini.ReadValueFromIniFile("etc", "Date", "2" & vbTab & "True", filename)
        str = Split(result, vbTab)
        cmbDate.SelectedIndex = CInt(str(0)) : chkTime.Checked = CBool(str(1))
        'For UnA
        nudCalExpiration.Value = CShort(ini.ReadValueFromIniFile("etc", "CalExpiration", "10", filename))
        nudCylinderExpiration.Value = CShort(ini.ReadValueFromIniFile("etc", "CylinderExpiration", "10", filename))
        '
        chkPassword.Checked = CBool(ini.ReadValueFromIniFile("etc", "PasswordON", "True", filename))
        result = ini.ReadValueFromIniFile("etc", "Password", "", filename)
        ' The stored text is whatever EncryptString produced in SDMfileWrite. Both sides must pass
        ' the same key argument for the password to read back.
        txtPassword.Text = DecryptString(result, "PASSWORD_KEY_PLACEHOLDER")

        'Automatic
        'Execution、Execution Date
        cmbAutomatic.Text = ini.ReadValueFromIniFile("Automatic", "Execution", "", filename)
        'ExecTimeの設定を行う
        dtpExecTime.Text = ini.ReadValueFromIniFile("Automatic", "ExecTime", "00:00", filename)
        'Day of Week(0:off 1:on)
        result = ini.ReadValueFromIniFile("Automatic", "DayOfWeek", "0,0,0,0,0,0,0", filename)
        ' There are seven comma-separated flags, Sunday first. With Option Strict Off each element
        ' is compared numerically with 1, so "1" checks a box and "0" clears it.
        str = Split(result, ",")
        chkSun.Checked = IIf(str(0) = 1, True, False)
        chkMon.Checked = IIf(str(1) = 1, True, False)
        chkTue.Checked = IIf(str(2) = 1, True, False)
        chkWed.Checked = IIf(str(3) = 1, True, False)
        chkThu.Checked = IIf(str(4) = 1, True, False)
        chkFri.Checked = IIf(str(5) = 1, True, False)
        chkSat.Checked = IIf(str(6) = 1, True, False)

        'Date
        dgvDates.Rows.Clear()
        ' Exactly 30 rows are built from keys Date1 to Date30, whatever the file holds. A missing
        ' key yields a row of False, 00, 00, 00.
        For row As Integer = 0 To 29
            result = ini.ReadValueFromIniFile("Automatic", "Date" & CStr(row + 1), "False" & vbTab & "00" & vbTab & "00" & vbTab & "00", filename)
            ' The row index goes first to fill grid column 0. SDMfileWrite skips that column and
            ' numbers keys by row position instead. Rows already in the grid are cleared before
            ' loading.
            result = CStr(row) & vbTab & result
            ' For row 0 with the default value this gives five cells: "0", "False", "00", "00",
            ' "00".
            str = Split(result, vbTab)
            dgvDates.Rows.Add(str)
        Next

        'TouchPanel　Offset
        result = ini.ReadValueFromIniFile("TouchPanel", "Offset", "0" & vbTab & "0", filename)
        ' Offset and rate stay text; nothing here parses them. A value with no tab makes str(1)
        ' fail.
        str = Split(result, vbTab)
        txtXOffset.Text = str(0)
        txtYOffset.Text = str(1)
        'TouchPanel　Rate
        result = ini.ReadValueFromIniFile("TouchPanel", "Rate", "0" & vbTab & "0", filename)
        str = Split(result, vbTab)
        txtXrate.Text = str(0)
        txtYrate.Text = str(1)
        'Alarm motor
        result = ini.ReadValueFromIniFile("AlamCheck", "Threshold", "0" & vbTab & "0" & vbTab & "0", filename)
        str = Split(result, vbTab)
        nudVibrator.Value = CDec(str(0))
        nudAlarm.Value = CDec(str(1))
        nudBuzzer.Value = CDec(str(2))
    End Sub

    '------------------------------------------------------------------------------
    'ファイルの書き込み（BRAVANIA file)
    '------------------------------------------------------------------------------
    Private Sub SDMfileWrite(ByVal filename As String)
        Dim result As String
        Dim ini As New IniFile
        ' Each call writes one key. CStr on a Decimal gives the plain number that SDMfileRead's
        ' CShort expects.
        ini.WriteValueToIniFile("Bump", "BumpAirFlush", CStr(nudBumpAirFlush.Value), filename)
        ini.WriteValueToIniFile("Bump", "BumpGas", CStr(nudBumpGas.Value), filename)
        ini.WriteValueToIniFile("Bump", "BumpAirPurge", CStr(nudBumpAirPurge.Value), filename)
        ini.WriteValueToIniFile("Bump", "Tolerance", CStr(nudTolerance.Value), filename)
        ini.WriteValueToIniFile("Bump", "Bump2cal", CStr(chkBump2cal.Checked), filename)
        ini.WriteValueToIniFile("Bump", "Bump2AlarmCheck", CStr(chkBump2AlarmCheck.Checked), filename)
        ini.WriteValueToIniFile("Bump", "BumpPrint", CStr(chkBumpPrint.Checked), filename)
        ini.WriteValueToIniFile("Bump", "AutoBump", CStr(chkAutoBump.Checked), filename)
        ini.WriteValueToIniFile("Bump", "FastBump", CStr(chkFastBump.Checked), filename)
        ini.WriteValueToIniFile("Bump", "AutoBumpPastDue", CStr(chkAutoBumpPast.Checked), filename)
        '
        ini.WriteValueToIniFile("Calibration", "CalAirFlush", CStr(nudCalAirFlush.Value), filename)
        ini.WriteValueToIniFile("Calibration", "CalGas", CStr(nudCalGas.Value), filename)
        ini.WriteValueToIniFile("Calibration", "CalAirPurge", CStr(nudCalAirPurge.Value), filename)
        ini.WriteValueToIniFile("Calibration", "Cal2AlarmCheck", CStr(chkCal2AlarmCheck.Checked), filename)
        ini.WriteValueToIniFile("Calibration", "Calprint", CStr(chkCalprint.Checked), filename)
        ini.WriteValueToIniFile("Calibration", "ManulaCal", CStr(chkManualCal.Checked), filename)
        ' Written only for an BRAVANIA-5 first cradle, matching the read side.
        If g_Cradles(0).Model = "BRAVANIA-5" Then
            ini.WriteValueToIniFile("Calibration", "H2Disp", CStr(chkH2Disp.Checked), filename)
        End If
        ini.WriteValueToIniFile("Calibration", "AutoCalPastDue", CStr(chkAutoCalPast.Checked), filename)

        'Network応答
        ini.WriteValueToIniFile("Network", "DHCP", CStr(chkDHCP.Checked), filename)
        ini.WriteValueToIniFile("Network", "IP", txtIP.Text, filename)
        ini.WriteValueToIniFile("Network", "Subnet", txtSubnet.Text, filename)
        ini.WriteValueToIniFile("Network", "DGateway", txtDGateway.Text, filename)

        'Power Saveing応答
        ini.WriteValueToIniFile("PowerSaving", "Poff", CStr(nudPoff.Value), filename)
        ini.WriteValueToIniFile("PowerSaving", "PoffPASS", CStr(nudPoffPASS.Value), filename)

        'Download mode応答
        ini.WriteValueToIniFile("Download", "AutoDownload", CStr(cmbAutoDownload.SelectedIndex), filename)
        ini.WriteValueToIniFile("Download", "DownLoadInterval", CStr(nudDownLoadInterval.Value), filename)
        ini.WriteValueToIniFile("Download", "ClearLog", CStr(chkClearLog.Checked), filename)
        ' rdoOff has no key of its own; False here is read back as rdoOff being selected.
        ini.WriteValueToIniFile("Download", "ManualDownload", CStr(rdoON.Checked), filename)

        'Language, Date, Expiration, Password
        ini.WriteValueToIniFile("etc", "Language", CStr(cmbLanguage.SelectedIndex), filename)
        ' Joined in the same two-field, tab-separated form that SDMfileRead splits.
        ini.WriteValueToIniFile("etc", "Date", CStr(cmbDate.SelectedIndex) & vbTab & CStr(chkTime.Checked), filename)
        '
        ini.WriteValueToIniFile("etc", "CalExpiration", CStr(nudCalExpiration.Value), filename)
        ini.WriteValueToIniFile("etc", "CylinderExpiration", CStr(nudCylinderExpiration.Value), filename)
        '
        ini.WriteValueToIniFile("etc", "PasswordON", CStr(chkPassword.Checked), filename)
        result = EncryptString(txtPassword.Text, "PASSWORD_KEY_PLACEHOLDER")
        ini.WriteValueToIniFile("etc", "Password", result, filename)

        'Automatic（一時保存）
        'Execution、Execution Date
        ini.WriteValueToIniFile("Automatic", "Execution", cmbAutomatic.Text, filename)
        ' Uses the picker's Value rather than its Text, so the stored form is always HH:mm
        ' whatever the display format; 9:05 becomes "09:05".
        ini.WriteValueToIniFile("Automatic", "ExecTime", CStr(dtpExecTime.Value.Hour).PadLeft(2, "0"c) & ":" & CStr(dtpExecTime.Value.Minute).PadLeft(2, "0"c), filename)
        'Day of Week(0:off 1:on)
        result = ""
        ' IIf yields 1 or 0 and concatenation turns it into text. Sunday and Saturday checked
        ' gives "1,0,0,0,0,0,1".
        result = result & IIf(chkSun.Checked = True, 1, 0) & ","
        result = result & IIf(chkMon.Checked = True, 1, 0) & ","
        result = result & IIf(chkTue.Checked = True, 1, 0) & ","
        result = result & IIf(chkWed.Checked = True, 1, 0) & ","
        result = result & IIf(chkThu.Checked = True, 1, 0) & ","
        result = result & IIf(chkFri.Checked = True, 1, 0) & ","
        result = result & IIf(chkSat.Checked = True, 1, 0)
        ini.WriteValueToIniFile("Automatic", "DayOfWeek", result, filename)
        'Date
        Dim i As Integer
        ' One Date key is written per grid row, numbered by row position from Date1. Column 0, the
        ' row index added on load, is not saved.
        For i = 0 To dgvDates.RowCount - 1
            result = CStr(dgvDates.Rows(i).Cells(1).Value)
            ' A cell whose Value is Nothing becomes an empty string under &, so the key still gets
            ' four tab-separated fields.
            result &= vbTab & dgvDates.Rows(i).Cells(2).Value & vbTab & dgvDates.Rows(i).Cells(3).Value & vbTab & dgvDates.Rows(i).Cells(4).Value
            ini.WriteValueToIniFile("Automatic", "Date" & CStr(i + 1), result, filename)
        Next

        'TouchPanel　Offset
        result = txtXOffset.Text & vbTab & txtYOffset.Text
        ini.WriteValueToIniFile("TouchPanel", "Offset", result, filename)
        'TouchPanel　Rate
        result = txtXrate.Text & vbTab & txtYrate.Text
        ini.WriteValueToIniFile("TouchPanel", "Rate", result, filename)
        'Alarm motor
        ini.WriteValueToIniFile("AlamCheck", "Threshold", CStr(nudVibrator.Value) & vbTab & CStr(nudAlarm.Value) & vbTab & CStr(nudBuzzer.Value), filename)

    End Sub
    '
    '   Import bravania file
    '
    Private Sub btnImportBRAVANIAFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImportBRAVANIAFile.Click
        Dim errMDS As String

        Try
            'ファイルの読込み
            Dim openFileSelector As New OpenFileDialog()

            openFileSelector.FileName = "" 'ファイルに名前を指定
            openFileSelector.CheckFileExists = True '存在するパス，ファイルしか指定しない
            openFileSelector.Multiselect = False    '単一選択のみ
            openFileSelector.Filter = "BRAVANIA files (*.bravania)|*.bravania"
            Dim stRslt As DialogResult = openFileSelector.ShowDialog()
            ' Only Cancel aborts; any other dialog result loads the chosen file.
            If stRslt = DialogResult.Cancel Then
                Exit Sub
            Else
                '読込み実行
                SDMfileRead(openFileSelector.FileName)
                ' Reached only when SDMfileRead finished without throwing, so a failed import does
                ' not mark the form modified, even though some controls may already have changed.
                m_IsModify = True
            End If

        Catch ex As Exception
            ' The message and stack trace go to the log; the user sees only the Message000 text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            errMDS = g_ClsAppMessage.GetMessage("Message000") 'Error found  
            MessageBox.Show(errMDS, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub
    '
    '   Export bravania file
    '
    Private Sub btnExportBRAVANIAFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportBRAVANIAFile.Click
        Dim errMDS As String
        Try
            'saveファイルの設定
            Dim saveFileSelector As New SaveFileDialog()
            saveFileSelector.FileName = ""   'ファイルに名前を指定
            saveFileSelector.OverwritePrompt = True '上書き警告
            saveFileSelector.Filter = "BRAVANIA files (*.bravania)|*.bravania"
            Dim stRslt As DialogResult = saveFileSelector.ShowDialog()
            If stRslt = DialogResult.Cancel Then Exit Sub

            '書込み実行
            SDMfileWrite(saveFileSelector.FileName)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            errMDS = g_ClsAppMessage.GetMessage("Message000") 'Error found  
            MessageBox.Show(errMDS, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    Private Sub frmBRAVANIAConfig_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        'OperationLog消去確認フラグの設定
        g_ConfirmExist = True

    End Sub

    '--------------------------------------------------------
    'ネットワーク設定のチェック
    '--------------------------------------------------------
    Private Sub txtIP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP.KeyPress, txtSubnet.KeyPress, txtDGateway.KeyPress
        ' Shared by the three address boxes. Digits, Backspace and "." pass through unchanged; any
        ' other key is replaced with NullChar, so it is not entered.
        If (e.KeyChar = vbBack) OrElse (e.KeyChar >= "0" And e.KeyChar <= "9") Then
        ElseIf e.KeyChar = "." Then
        Else
            e.KeyChar = ControlChars.NullChar
        End If

    End Sub

    ''' <summary>
    ''' Requires exactly four dot-separated parts of at most three characters each; otherwise Cancel
    ''' keeps focus in the box. "192.168.1" has three parts and is refused. "..." has four empty
    ''' parts and passes.
    ''' </summary>
    Private Sub txtIP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtIP.Validating, txtSubnet.Validating, txtDGateway.Validating
        Dim wstrArr As Array

        Dim index As Integer

        '4要素かどうかを確認
        wstrArr = Split(sender.text, ".")
        If (wstrArr.Length <> 4) Then
            e.Cancel = True
            Exit Sub
        End If

        For index = 0 To 3
            If (Len(wstrArr(index)) > 3) Then
                e.Cancel = True
                Exit Sub
            End If
        Next index

    End Sub

    Private Sub txtIP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP.Validated, txtSubnet.Validated, txtDGateway.Validated
        Dim wstrArr As Array

        wstrArr = Split(sender.text, ".")
        '単位経数ゼロフィル

        sender.Text = wstrArr(0).ToString.PadLeft(3, "0"c) & "." _
                    & wstrArr(1).ToString.PadLeft(3, "0"c) & "." _
                    & wstrArr(2).ToString.PadLeft(3, "0"c) & "." _
                    & wstrArr(3).ToString.PadLeft(3, "0"c)

    End Sub
    Private Sub cmbAutoDownload_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAutoDownload.SelectedIndexChanged
        ' Index 2 enables the interval panel and every other index disables it. This runs before
        ' the m_DoNotExec check, so it also happens when a load sets the index.
        If cmbAutoDownload.SelectedIndex = 2 Then
            pnlDownloadInterval.Enabled = True
        Else
            pnlDownloadInterval.Enabled = False
        End If
        ' While m_DoNotExec is True, only the panel state changes and the form is not marked
        ' modified.
        If m_DoNotExec Then
            Exit Sub
        End If
        m_IsModify = True
    End Sub

    Private Sub cmbAutomatic_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAutomatic.SelectedIndexChanged
        If m_DoNotExec Then
            Exit Sub
        End If
        m_IsModify = True
    End Sub

    Private Sub btnMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMail.Click
        Dim stRslt As System.Windows.Forms.DialogResult
        ' MailDispSetting runs before m_mailForm is shown modally. MailEditSetting and the
        ' modified flag follow only on OK; any other result leaves m_IsModify unchanged.
        MailDispSetting()
        stRslt = m_mailForm.ShowDialog()

        If stRslt = Windows.Forms.DialogResult.OK Then
            'データの保存
            MailEditSetting()
            m_IsModify = True
        End If

    End Sub


    Private Sub chkManualCal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkManualCal.CheckedChanged
        ' Checking re-enables Bump2cal but does not restore its earlier checked state. Unchecking
        ' both clears and disables it, so Bump2cal can only be True while manual calibration is
        ' on.
        If chkManualCal.Checked Then
            chkBump2cal.Enabled = True
        Else
            chkBump2cal.Checked = False
            chkBump2cal.Enabled = False
        End If

    End Sub



End Class
