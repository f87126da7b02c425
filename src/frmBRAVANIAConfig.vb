' Pushes the settings shown on this form to the first cradle, g_Cradles(0). For most settings it
' compares the control's value with the cradle's current property and calls the matching ...Write
' method only when they differ. A few writes run on every save: the clock, SlaveSync, the password
' and, for certain models, the mail settings or adsorbed-gas table. A failed write does not stop
' the sequence; its message is kept in strErr and reported once at the end. After all writes,
' g_Setting.UpdateBRAVANIACurrentFile runs, and the result is 0 or -1.
Imports DockingPC2.General
Imports DockingPC2.BaseCommunication
Imports DockingPC2.CradleCX3
Imports DockingPC2.CradleCX5
Imports DockingPC2.CradleGX6000
Imports DockingPC2.CradleAirsanesQTH
Imports DockingPC2.CradleQTHR
Imports DockingPC2.ClassZone

Partial Public Class frmBRAVANIAConfig
    Inherits System.Windows.Forms.Form

#Region "A.Update Data"

    ''' <summary>
    ''' Returns 0 when every write reports success and -1 when any write reports a nonzero code or
    ''' an exception is thrown. On -1 from failed writes, the message goes to the main form's log
    ''' list. On an exception, only the application log gets the message and stack trace, and every
    ''' write after the throwing line is skipped.
    ''' </summary>
    Private Function UpdateBRAVANIA() As Integer

        ' Stays Nothing until a write fails. Each failure overwrites it with the same formatted
        ' message carrying the slave number, so it holds one message however many writes fail.
        Dim strErr As String
        Dim strTemp As String
        Dim iRet, iCnt As Integer
        Dim bTemp As Boolean
        Dim Rw, Cl As Integer
        Dim abValue() As Byte


        Try

            Dim iValue1 As Integer
            Dim iValue2 As Integer
            Dim iValue3 As Integer

            ' When AutoBump reads -1, the auto-bump flag is not read or written through
            ' AutoBump/AutoBumpWrite. Instead it lives in byte 42 of the master EEPROM image,
            ' which is read, patched and written back whole.
            If g_Cradles(0).AutoBump = -1 Then '"CX-5"
                '------	Update EEPROM memory	----------------------------
                iRet = g_Cradles(0).MasterEEPROMRead
                ' Any nonzero read code prepares the error text, but only -9 raises. The raise
                ' jumps to the Catch, so nothing else is written. Other codes fall through, and
                ' the comparison below uses whatever MasterEEPROM already holds.
                If iRet <> 0 Then
                    strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                    If iRet = -9 Then Err.Raise(ENUM_GP_ERROR.ENUM_CHANNEL_NOT_FOUND, , strErr)
                End If

                ' The checkbox maps to 1 when checked and 0 when clear. The EEPROM is rewritten
                ' only if byte 42 disagrees with that value.
                If g_Cradles(0).MasterEEPROM(42) <> IIf(chkAutoBump.Checked, 1, 0) Then
                    '--- Modify the buffer
                    ReDim abValue(g_Cradles(0).MasterEEPROM.Length - 1)
                    ' The cached image is copied rather than edited in place, so MasterEEPROM
                    ' changes only after the write succeeds. Example: byte 42 is 0 and the box is
                    ' checked. abValue(42) becomes 1 and is written. The cache then becomes 1 on
                    ' success, or stays 0 on failure, so the next save tries the write again.
                    For iCnt = 0 To g_Cradles(0).MasterEEPROM.Length - 1
                        abValue(iCnt) = g_Cradles(0).MasterEEPROM(iCnt)
                    Next
                    abValue(42) = IIf(chkAutoBump.Checked, 1, 0)
                    '--- Write data
                    iRet = g_Cradles(0).MasterEEPROMWrite(abValue)
                    If iRet <> 0 Then
                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                    Else
                        '--- Update
                        g_Cradles(0).MasterEEPROM(42) = abValue(42)
                    End If
                End If

            Else
                ' On other cradles, AutoBump holds the flag directly as 0 or 1, so one field write
                ' is enough.
                If g_Cradles(0).AutoBump <> IIf(chkAutoBump.Checked, 1, 0) Then
                    '--- Write data
                    iRet = g_Cradles(0).AutoBumpWrite(IIf(chkAutoBump.Checked, 1, 0))
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If
            End If

            '------	Update bump test functions	---------------------------
            bTemp = chkAutoBumpPast.Checked
            ' The checkbox Boolean is compared with the property directly. It is converted to 1 or
            ' 0 only for the write call.
            If bTemp <> g_Cradles(0).AutoBumpPastDue Then
                iRet = g_Cradles(0).AutoBumpPastDueWrite(IIf(bTemp, 1, 0))
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If
            bTemp = chkAutoCalPast.Checked
            If bTemp <> g_Cradles(0).AutoCalPastDue Then
                iRet = g_Cradles(0).AutoCalPastDueWrite(IIf(bTemp, 1, 0))
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' NumericUpDown.Value is a Decimal, and assigning it to an Integer rounds it.
            ' Whole-number spinners pass through unchanged. The same pattern of reading, comparing
            ' and writing on change repeats for each numeric setting below.
            iValue1 = nudBumpAirFlush.Value
            If iValue1 <> g_Cradles(0).BumpTestAirTime1 Then
                iRet = g_Cradles(0).BumpTestAirTime1Write(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            iValue1 = nudBumpGas.Value
            If iValue1 <> g_Cradles(0).BumpTestGasTime Then
                iRet = g_Cradles(0).BumpTestGasTimeWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            iValue1 = nudBumpAirPurge.Value
            If iValue1 <> g_Cradles(0).BumpTestAirTime2 Then
                iRet = g_Cradles(0).BumpTestAirTime2Write(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            iValue1 = nudTolerance.Value
            If iValue1 <> g_Cradles(0).BumpTestThreshold Then
                iRet = g_Cradles(0).BumpTestThresholdWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' Flag settings are sent as 1 or 0. The compare and write happen only when the
            ' cradle's current value differs.
            iValue1 = IIf(chkBump2cal.Checked, 1, 0)
            If iValue1 <> g_Cradles(0).BumpTestFail2Cal Then
                iRet = g_Cradles(0).BumpTestFail2CalWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            If chkBump2AlarmCheck.Checked <> g_Cradles(0).CheckAlarmAfterBumpTest Then
                iValue1 = IIf(chkBump2AlarmCheck.Checked, 1, 0)
                iRet = g_Cradles(0).CheckAlarmAfterBumpTestWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            If chkBumpPrint.Checked <> g_Cradles(0).BumpTestPrint Then
                iValue1 = IIf(chkBumpPrint.Checked, 1, 0)
                iRet = g_Cradles(0).BumpTestPrintWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' The language is stored as the combo box's index, so the item order in cmbLanguage
            ' must match the order the cradle uses. An empty selection gives -1, which is compared
            ' and written like any other index.
            iValue1 = cmbLanguage.SelectedIndex
            If iValue1 <> g_Cradles(0).Language Then
                iRet = g_Cradles(0).LanguageWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '---------	Update Display time	--------------------
            iRet = g_Cradles(0).DateTimeWrite(Now)
            ' The cradle clock is set to the PC's current time on every save, whether or not
            ' anything else changed.
            If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            '---------	Update calibration expiration day	--------------------
            iValue1 = nudCalExpiration.Value
            If iValue1 <> g_Cradles(0).CalNoticeBefore Then
                iRet = g_Cradles(0).CalNoticeBeforeWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '---------	Update AirFlush #1 --------------------
            iValue1 = nudCalAirFlush.Value
            If iValue1 <> g_Cradles(0).CalibrationAirTime1 Then
                iRet = g_Cradles(0).CalibrationAirTime1Write(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '---------	Update Calibration --------------------
            iValue1 = nudCalGas.Value
            If iValue1 <> g_Cradles(0).CalibrationGasTime Then
                iRet = g_Cradles(0).CalibrationGasTimeWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '---------	Update AirFlush #2 --------------------
            iValue1 = nudCalAirPurge.Value
            If iValue1 <> g_Cradles(0).CalibrationAirTime2 Then
                iRet = g_Cradles(0).CalibrationAirTime2Write(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            If chkCal2AlarmCheck.Checked <> g_Cradles(0).CheckAlarmAfterCalibration Then
                iValue1 = IIf(chkCal2AlarmCheck.Checked, 1, 0)
                iRet = g_Cradles(0).CheckAlarmAfterCalibrationWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            If chkCalprint.Checked <> g_Cradles(0).CalibrationPrint Then
                iValue1 = IIf(chkCalprint.Checked, 1, 0)
                iRet = g_Cradles(0).CalibrationPrintWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '---------	Update Manual Cal --------------------
            If chkManualCal.Checked <> g_Cradles(0).ManualCal Then
                iValue1 = IIf(chkManualCal.Checked, 1, 0)
                iRet = g_Cradles(0).ManualCalWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' The H2 display option exists only on BRAVANIA-5.
            If g_Cradles(0).Model = "BRAVANIA-5" Then   'BRAVANIA-5
                '---------	Update Disp H2 Concentration: CX-5's option items --------------------
                If chkH2Disp.Checked <> g_Cradles(0).H2Disp Then
                    iValue1 = IIf(chkH2Disp.Checked, 1, 0)
                    iRet = g_Cradles(0).H2DispWrite(iValue1)
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If
            End If

            '---------	Update  Day of Display --------------------
            iValue1 = cmbDate.SelectedIndex
            iValue2 = IIf(chkTime.Checked, 1, 0)
            ' The date format index and the time flag are stored as one pair, so both are
            ' rewritten if either differs. Example: index 2 with the box checked sends (2, 1) even
            ' when only the flag changed.
            If iValue1 <> g_Cradles(0).DispTime.Data1 Or iValue2 <> g_Cradles(0).DispTime.Data2 Then
                iRet = g_Cradles(0).DispTimeWrite(iValue1, iValue2)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '-----	Update DHCP		-------
            iValue1 = IIf(chkDHCP.Checked, 1, 0)
            ' The DHCP flag is written first. iValue1 still holds it for the test below.
            If iValue1 <> g_Cradles(0).DHCP Then
                iRet = g_Cradles(0).DHCPWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' The static address fields are sent only when DHCP is off. With DHCP on, txtIP,
            ' txtSubnet and txtDGateway are ignored and the cradle keeps its stored values. The
            ' three strings are compared as text, so different spellings of the same address count
            ' as a change.
            If iValue1 = 0 Then ' Not Use
                '-----	Update IPaddress		-------
                strTemp = txtIP.Text
                If strTemp <> g_Cradles(0).IPaddress Then
                    iRet = g_Cradles(0).IPaddressWrite(strTemp)
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If
                ' ---- update Subnetmusk-----
                strTemp = txtSubnet.Text
                If strTemp <> g_Cradles(0).Subnetmusk Then
                    iRet = g_Cradles(0).SubnetmuskWrite(strTemp)
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If
                '------	Update Default Gateway		-------
                strTemp = txtDGateway.Text
                If strTemp <> g_Cradles(0).DefaultGateway Then
                    iRet = g_Cradles(0).DefaultGatewayWrite(strTemp)
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If

            End If

            '---------	Update Power off time ---------------
            iValue1 = nudPoff.Value
            If iValue1 <> g_Cradles(0).AutoPowerOffTime Then
                iRet = g_Cradles(0).AutoPowerOffTimeWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If
            iValue1 = nudPoffPASS.Value
            If iValue1 <> g_Cradles(0).PassPowerOffTime Then
                iRet = g_Cradles(0).PassPowerOffTimeWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '---------	Update Down load information	--------------------	
            iValue1 = cmbAutoDownload.SelectedIndex
            If iValue1 <> g_Cradles(0).AutoDownload Then
                iRet = g_Cradles(0).AutoDownloadWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If
            iValue1 = nudDownLoadInterval.Value
            If iValue1 <> g_Cradles(0).DownloadCycle Then
                iRet = g_Cradles(0).DownloadCycleWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If
            iValue1 = IIf(chkClearLog.Checked, 1, 0)
            ' ClearAfterDownload is turned into 1 or 0 before the comparison, so it matches the
            ' checkbox's numeric form.
            If iValue1 <> IIf(g_Cradles(0).ClearAfterDownload, 1, 0) Then
                iRet = g_Cradles(0).ClearAfterDownloadWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '---- Update Manual Download ----
            bTemp = rdoON.Checked
            ' Manual download is decided by the ON radio button alone and is passed to the cradle
            ' as a Boolean, not as 1 or 0.
            If bTemp <> g_Cradles(0).ManualDownload Then
                iRet = g_Cradles(0).ManualDownloadWrite(bTemp)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '-----	Update Cylinder Exp	----------
            iValue1 = nudCylinderExpiration.Value
            If iValue1 <> g_Cradles(0).ExpiredNoticeDay Then
                iRet = g_Cradles(0).ExpiredNoticeDayWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            '----  Update automatic	Operation mode --------
            iValue1 = cmbAutomatic.SelectedIndex
            If iValue1 <> g_Cradles(0).AutoType Then
                iRet = g_Cradles(0).AutoTypeWrite(iValue1)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' Only the hour and minute of the picker are used. Its date part and seconds are
            ' discarded.
            iValue1 = dtpExecTime.Value.Hour
            iValue2 = dtpExecTime.Value.Minute
            If iValue1 <> g_Cradles(0).AutoTime.Data1 Or iValue2 <> g_Cradles(0).AutoTime.Data2 Then
                iRet = g_Cradles(0).AutoTimeWrite(iValue1, iValue2)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            strTemp = ""
            ' Builds seven comma-separated 0/1 flags from Sunday to Saturday and compares them as
            ' text with AutoWeekly. Example: Monday and Friday checked gives "0,1,0,0,0,1,0".
            strTemp = strTemp & CStr(IIf(chkSun.Checked, 1, 0)) & ","
            strTemp = strTemp & CStr(IIf(chkMon.Checked, 1, 0)) & ","
            strTemp = strTemp & CStr(IIf(chkTue.Checked, 1, 0)) & ","
            strTemp = strTemp & CStr(IIf(chkWed.Checked, 1, 0)) & ","
            strTemp = strTemp & CStr(IIf(chkThu.Checked, 1, 0)) & ","
            strTemp = strTemp & CStr(IIf(chkFri.Checked, 1, 0)) & ","
            strTemp = strTemp & CStr(IIf(chkSat.Checked, 1, 0))
            If strTemp <> g_Cradles(0).AutoWeekly Then
                iRet = g_Cradles(0).AutoWeeklyWrite(strTemp)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' Grid row Rw maps to cradle slot Rw. The on/off value is worked out from the text in
            ' column 1 by mdlCalibrationStation.AutoTypeValue, and only differing slots are
            ' written.
            For Rw = 0 To dgvDates.RowCount - 1
                iValue1 = mdlCalibrationStation.AutoTypeValue(CStr(dgvDates.Rows(Rw).Cells(1).Value))
                If g_Cradles(0).AutoDateOnOff(Rw) <> iValue1 Then
                    iRet = g_Cradles(0).AutoDateOnOffWrite(iValue1, Rw)
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If
            Next

            For Cl = 0 To dgvDates.RowCount - 1
                ' Columns 2, 3 and 4 are joined with "/" into the text stored per slot. Example:
                ' cells "12", "25", "3" give "12/25/3", which is compared with AutoDate(Cl) as a
                ' plain string.
                strTemp = CStr(dgvDates.Rows(Cl).Cells(2).Value & "/" & dgvDates.Rows(Cl).Cells(3).Value & "/" & dgvDates.Rows(Cl).Cells(4).Value)
                If g_Cradles(0).AutoDate(Cl) <> strTemp Then
                    iRet = g_Cradles(0).AutoDateWrite(strTemp, Cl)
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If
            Next

            ' CInt throws on empty or non-numeric text. The Catch then returns -1, and the touch
            ' correction, alarm thresholds, mail, SlaveSync and password writes that follow are
            ' never sent.
            iValue1 = CInt(txtXOffset.Text)
            iValue2 = CInt(txtYOffset.Text)

            ' The X and Y offsets are written together when either one differs from the stored
            ' pair.
            If iValue1 <> g_Cradles(0).TatchOffset.Data1 Or iValue2 <> g_Cradles(0).TatchOffset.Data2 Then
                iRet = g_Cradles(0).TatchOffsetWrite(iValue1, iValue2)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' The rates are parsed with CSng using the current culture's decimal separator, and
            ' bad text throws into the Catch as above. The comparison is exact single-precision
            ' equality, and both rates are written if either differs.
            If CSng(txtXrate.Text) <> g_Cradles(0).TatchCorrect.Data1 Or CSng(txtYrate.Text) <> g_Cradles(0).TatchCorrect.Data2 Then
                iRet = g_Cradles(0).TatchCorrectWrite(CSng(CSng(txtXrate.Text)), CSng(CSng(txtYrate.Text)))
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' The vibrator, alarm and buzzer values form one three-part threshold and are written
            ' as one unit.
            iValue1 = nudVibrator.Value
            iValue2 = nudAlarm.Value
            iValue3 = nudBuzzer.Value

            ' A change in any one of the three values rewrites all three.
            If iValue1 <> g_Cradles(0).AlarmCheckThreshold.Data1 _
                    Or iValue2 <> g_Cradles(0).AlarmCheckThreshold.Data2 _
                    Or iValue3 <> g_Cradles(0).AlarmCheckThreshold.Data3 Then
                iRet = g_Cradles(0).AlarmCheckThresholdWrite(iValue1, iValue2, iValue3)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            End If

            ' FastBump reading -1 marks a cradle without this setting, so the checkbox is ignored.
            ' Otherwise it is sent as 1 or 0 when it differs.
            If g_Cradles(0).FastBump <> -1 Then   ' BRAVANIA other model
                iValue1 = IIf(chkFastBump.Checked, 1, 0)
                If iValue1 <> g_Cradles(0).FastBump Then
                    iRet = g_Cradles(0).FastBumpWrite(iValue1)
                    If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                End If
            End If

            If g_Cradles(0).Model = "BRAVANIA-5" Then '"BRAVANIA-5"
                ' The cast assumes that an "BRAVANIA-5" cradle object is a CradleCX5. If it is not, the
                ' cast throws and the remaining writes are skipped.
                Dim poBRAVANIA5 As CradleCX5 = g_Cradles(0)

                ' The mail settings are written on every save for this model, without comparing
                ' them first. Sender and recipient go through the same call: False selects the
                ' sender and True the recipient, and both addresses are trimmed first.
                iRet = poBRAVANIA5.MailSettingWrite(m_mailWrite)
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                iRet = poBRAVANIA5.MailFromToWrite(False, Trim$(m_FromToWrite.SendFrom))
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
                iRet = poBRAVANIA5.MailFromToWrite(True, Trim$(m_FromToWrite.SendTo))
                If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")

            End If

            '------	Update time	---------------------------
            iRet = g_Cradles(0).SlaveSync()
            ' Called once after all the individual setting writes, and its return code is folded
            ' into strErr like the others.
            If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")
            '-------------------password-----------------

            iRet = g_Cradles(0).PasswordSetWrite(IIf(chkPassword.Checked, 1, 0), txtPassword.Text)
            ' The password enable flag and text are sent on every save without comparison, so a
            ' blank txtPassword is written as it stands.
            If iRet <> 0 Then strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(g_Cradles(0).SlaveNo), "", "")

            If g_Cradles(0).Model = "BRAVANIA-6000" Then
                ' Entries 0 to 29 of g_Setting are copied into a 30-element CorrectType array,
                ' which is sent as one table. The return code of this write is not folded into
                ' strErr.
                Dim cmodel(29) As CorrectType
                For i As Integer = 0 To 29
                    cmodel(i) = g_Setting(i)
                Next
                ' The cast assumes that an "BRAVANIA-6000" cradle object is a CradleGX6000.
                iRet = CType(g_Cradles(0), CradleGX6000).AdsorbedGasWrite(cmodel)

            End If
            ' Runs after the writes whether or not any of them failed, but not when an exception
            ' has already jumped to the Catch.
            g_Setting.UpdateBRAVANIACurrentFile()

            ' The function returns 0 only when no individual write reported an error, which is
            ' written to the log list.
            If Not String.IsNullOrEmpty(strErr) Then
                ' The last stored failure message is written to the main form's log list with the
                ' first argument 1, and the caller receives -1.
                g_MainForm.WriteLogList(1, strErr)
                Return -1
            End If
            Return 0

        Catch ex As Exception
            ' Exceptions, including the raise for code -9 and failed text parsing, are written
            ' only to the application log in RELEASE mode. The user-facing log list receives
            ' nothing on this path.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return -1
        Finally
        End Try


    End Function

#End Region


End Class
