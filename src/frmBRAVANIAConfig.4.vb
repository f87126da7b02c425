Imports DockingPC2.General

Partial Public Class frmBRAVANIAConfig
    Inherits System.Windows.Forms.Form

    Private m_IsModify As Boolean           ' Set when the user changed a setting
    Private m_DoNotExec As Boolean          ' Set while code fills the controls, so handlers do not mark changes
    Private m_mailWrite As BaseCommunication.StructureCommandResponse51     ' Mail server settings written to a BRAVANIA-5
    Private m_FromToWrite As BaseCommunication.StructureCommandResponse52   ' Mail sender and recipient written to a BRAVANIA-5
    Private m_mailForm As frmMail

    ''' <summary>
    ''' Fills the controls with the values held by the first cradle, g_Cradles(0).
    ''' </summary>
    Private Sub frmBRAVANIAConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim msg As String
        Dim aryValue() As String

        Try
            m_DoNotExec = True

            cmbAutomatic.Items.AddRange(New Object() {"Bump test", "Calibration", "Alarm check"})
            cmbAutoDownload.Items.AddRange(New Object() {"Off", "Every docking", "Interval"})
            cmbLanguage.Items.AddRange(New Object() {"ENGLISH", "JAPANESE", "ITALIAN", "SPANISH", "GERMAN", "FRENCH", "PORTUGUESE", "RUSSIAN", "KOREAN"})
            cmbDate.Items.AddRange(New Object() {"DD/MM/YYYY", "MM/DD/YYYY", "YYYY/MM/DD"})

            With g_Cradles(0)
                '--- Bump test
                ' An AutoBump value of -1 marks a cradle whose flag is byte 42 of the master EEPROM.
                If .AutoBump = -1 Then
                    If .MasterEEPROM IsNot Nothing AndAlso .MasterEEPROM.Length > 42 Then
                        chkAutoBump.Checked = (.MasterEEPROM(42) = 1)
                    End If
                Else
                    chkAutoBump.Checked = (.AutoBump = 1)
                End If
                SetNud(nudBumpAirFlush, .BumpTestAirTime1)
                SetNud(nudBumpGas, .BumpTestGasTime)
                SetNud(nudBumpAirPurge, .BumpTestAirTime2)
                SetNud(nudTolerance, .BumpTestThreshold)
                chkBump2AlarmCheck.Checked = CBool(.CheckAlarmAfterBumpTest)
                chkBumpPrint.Checked = CBool(.BumpTestPrint)
                chkAutoBumpPast.Checked = CBool(.AutoBumpPastDue)
                ' A FastBump value of -1 marks a model without this setting.
                chkFastBump.Checked = (.FastBump = 1)
                chkFastBump.Enabled = (.FastBump <> -1)

                '--- Calibration
                SetNud(nudCalAirFlush, .CalibrationAirTime1)
                SetNud(nudCalGas, .CalibrationGasTime)
                SetNud(nudCalAirPurge, .CalibrationAirTime2)
                SetNud(nudCalExpiration, .CalNoticeBefore)
                chkCal2AlarmCheck.Checked = CBool(.CheckAlarmAfterCalibration)
                chkCalprint.Checked = CBool(.CalibrationPrint)
                chkAutoCalPast.Checked = CBool(.AutoCalPastDue)
                chkManualCal.Checked = CBool(.ManualCal)
                chkBump2cal.Checked = CBool(.BumpTestFail2Cal)
                chkManualCal_CheckedChanged(chkManualCal, EventArgs.Empty)
                ' The H2 display option exists only on BRAVANIA-5.
                chkH2Disp.Checked = CBool(.H2Disp)
                chkH2Disp.Enabled = (.Model = "BRAVANIA-5")

                '--- Station
                SetIndex(cmbLanguage, .Language)
                SetIndex(cmbDate, .DispTime.Data1)
                chkTime.Checked = (.DispTime.Data2 = 1)
                chkDHCP.Checked = CBool(.DHCP)
                txtIP.Text = .IPaddress
                txtSubnet.Text = .Subnetmusk
                txtDGateway.Text = .DefaultGateway
                SetNud(nudPoff, .AutoPowerOffTime)
                SetNud(nudPoffPASS, .PassPowerOffTime)
                SetNud(nudCylinderExpiration, .ExpiredNoticeDay)
                chkPassword.Checked = (.PasswordOnOff = 1)
                txtPassword.Text = .Password
                txtXOffset.Text = CStr(.TatchOffset.Data1)
                txtYOffset.Text = CStr(.TatchOffset.Data2)
                txtXrate.Text = CStr(.TatchCorrect.Data1)
                txtYrate.Text = CStr(.TatchCorrect.Data2)
                SetNud(nudVibrator, .AlarmCheckThreshold.Data1)
                SetNud(nudAlarm, .AlarmCheckThreshold.Data2)
                SetNud(nudBuzzer, .AlarmCheckThreshold.Data3)

                '--- Download
                SetIndex(cmbAutoDownload, .AutoDownload)
                SetNud(nudDownLoadInterval, .DownloadCycle)
                chkClearLog.Checked = CBool(.ClearAfterDownload)
                rdoON.Checked = CBool(.ManualDownload)
                rdoOff.Checked = Not rdoON.Checked

                '--- Automatic operation
                SetIndex(cmbAutomatic, .AutoType)
                dtpExecTime.Value = Today.AddHours(.AutoTime.Data1).AddMinutes(.AutoTime.Data2)
                ' AutoWeekly is "Sun,Mon,...,Sat" with 1 for a day that runs.
                aryValue = Split(.AutoWeekly & ",,,,,,", ",")
                chkSun.Checked = (aryValue(0) = "1")
                chkMon.Checked = (aryValue(1) = "1")
                chkTue.Checked = (aryValue(2) = "1")
                chkWed.Checked = (aryValue(3) = "1")
                chkThu.Checked = (aryValue(4) = "1")
                chkFri.Checked = (aryValue(5) = "1")
                chkSat.Checked = (aryValue(6) = "1")
                ' One row per date slot: index, on/off text, then the three date parts of "a/b/c".
                dgvDates.Rows.Clear()
                For i As Integer = 0 To 29
                    aryValue = Split(.AutoDate(i) & "//", "/")
                    dgvDates.Rows.Add(CStr(i), mdlCalibrationStation.AutoType(.AutoDateOnOff(i)), aryValue(0), aryValue(1), aryValue(2))
                Next

                '--- Mail (BRAVANIA-5 only)
                btnMail.Enabled = (.Model = "BRAVANIA-5")
                If .Model = "BRAVANIA-5" Then
                    m_mailWrite = CType(g_Cradles(0), CradleCX5).MailSetting
                    m_FromToWrite = CType(g_Cradles(0), CradleCX5).MailFromTo
                End If
            End With

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            m_DoNotExec = False
            m_IsModify = False
        End Try
    End Sub

    ' Sets an up-down control, keeping the value inside its range.
    Private Sub SetNud(ByVal nud As NumericUpDown, ByVal value As Decimal)
        nud.Value = Math.Max(nud.Minimum, Math.Min(nud.Maximum, value))
    End Sub

    ' Selects an item by index; an index the list does not hold leaves nothing selected.
    Private Sub SetIndex(ByVal cmb As ComboBox, ByVal index As Integer)
        If index >= 0 AndAlso index < cmb.Items.Count Then
            cmb.SelectedIndex = index
        Else
            cmb.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Writes the settings to the cradle and closes the form with OK, so the main form refreshes
    ''' its automatic schedule and calibration button.
    ''' </summary>
    Private Sub btnUpdateBRAVANIA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateBRAVANIA.Click
        Dim msg As String

        Try
            Cursor.Current = Cursors.WaitCursor

            ' The COM poll is paused while the settings are written.
            If g_MainForm.COMCheckControl(False) = False Then
                msg = g_ClsAppMessage.GetMessage("Message576")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                ' A pause that was not granted is withdrawn, so the COM check does not stay stopped.
                g_MainForm.COMCheckControl(True)
                Exit Sub
            End If
            Try
                UpdateBRAVANIA()
            Finally
                If g_MainForm.COMCheckControl(True) = False Then
                    msg = g_ClsAppMessage.GetMessage("Message576")
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try

            m_IsModify = False
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

End Class
