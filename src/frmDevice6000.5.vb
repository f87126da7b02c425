' Pushes the configuration edited on this form into a GX6000 instrument, then records the session
' in the device log database. The instrument's serial number is read first and must match the
' serial the device object already holds; otherwise the function returns -2 without touching the
' device. Each setting is compared with what the device reports and written only when it differs.
' Any call returning nonzero aborts with -1 before the EEPROM write, cradle refresh and log
' insert. On success it consumes one ID from the shared g_deviceID counter, may move the cradle
' out of setup status and refreshes the main form's device list.
Imports DockingPC2.General
Partial Public Class frmDevice6000
    Inherits System.Windows.Forms.Form

#Region "Fucntion"

    '''<summary>
    ''' <對應設定數好後插入DeviceLog >
    '''</summary>
    Private Function SettingDeviceAndInsertDeviceLog(ByRef dev As GX6000) As Integer
        Dim SendData As Boolean
        Dim i As Integer
        ' Five values from CheckMainteValue indexes 29 to 33, compared one by one with dev.Mandown
        ' and sent together in a single MandownWrite.
        Dim AlarmTemp(4) As Integer

        ' Set when any channel's gas name, full scale, digit or unit differs from the device. It
        ' forces the channel map, the gas data and every per-sensor alarm and auto-cal table to be
        ' rewritten, not only the ones whose own values changed.
        Dim ChangedValue As Boolean = False

        '==DeviceLog Variables==
        Dim objOleDbConn As OleDbCon = Nothing
        ' Every device call returns 0 on success. Any other code ends the function with -1 at
        ' once, so settings already written stay on the device while all later steps, including
        ' the EEPROM write and the log insert, are skipped.
        Dim intReturnCode As Integer

        Dim intArrayAlarm() As Integer
        ' Scratch per-channel levels shared by the warning, alarm, STEL, TWA and auto-cal
        ' sections. Each section overwrites every element before comparing, so no value leaks from
        ' one table into the next.
        Dim IntWarning As Single()
        ' Per-channel L/H direction flags for the alarm tables, later reused to hold each sensor's
        ' start date text.
        Dim StrWarning As String()

        '==Date Variables==

        Dim NewDateValue As String()

        '==Mandown Variables==
        Dim MandownValue As Single
        ' All per-channel arrays are sized from SensorCmdCount. The sensor grid must have at least
        ' that many rows, or the grid lookups below throw and the Catch returns -1.
        ReDim IntWarning(dev.SensorCmdCount - 1)
        ReDim intArrayAlarm(dev.SensorCmdCount - 1)
        ReDim StrWarning(dev.SensorCmdCount - 1)

        Dim LowAlarm As String = ""
        '=======讀取儀器內設定資料===================================================

        intReturnCode = dev.SerialNumberRead()
        ' The serial read fills dev.SerialNumber.Read, which the guard below compares with
        ' dev.SerialNo. A failed read returns -1 before any write is attempted.
        If intReturnCode <> 0 Then
            Return -1
        End If

        '==================如果Serial No 相同時 開始設Device =


        If dev.SerialNo = dev.SerialNumber.Read Then
            SendData = False
            If txtSerialNo.Text <> dev.SerialNo Then
                SendData = True
            End If


            ' Everything from here runs inside Try, so an exception from the device, the grids or
            ' an implicit type conversion is logged and reported as -1. Finally still closes the
            ' log database connection if it was opened.
            Try
                '==========================Write User ID=====================
                g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " start")

                ' The array is sized to the grid's row count, so a grid with zero or one row gives
                ' Length 0 or 1 and the whole user ID section is skipped.
                ReDim NewDateValue(Me.dgvUser.Rows.Count - 1)
                If NewDateValue.Length > 1 Then
                    ' The selected user ID goes through the single-string UserIDWrite, separately
                    ' from the list write below, and only when it differs from dev.User.
                    If dev.User <> cmbUserID.Text Then
                        intReturnCode = dev.UserIDWrite(cmbUserID.Text)
                        If intReturnCode <> 0 Then
                            Return -1
                        End If
                    End If
                    ' i works as a changed flag here. Any row whose column 1 differs from the
                    ' device's list entry at the same index sets it, and the full list is then
                    ' written once.
                    i = 0
                    For loop1 As Integer = 0 To Me.dgvUser.Rows.Count - 1
                        NewDateValue(loop1) = dgvUser(1, loop1).Value

                        ' Rows are compared by index, so reordering the same IDs in the grid still
                        ' counts as a change and triggers a full list write.
                        If dev.UserID.Read.List(loop1) <> NewDateValue(loop1) Then
                            i = 1
                        End If
                    Next
                    If i = 1 Then
                        intReturnCode = dev.UserIDWrite(NewDateValue)
                        If intReturnCode <> 0 Then
                            Return -1
                        End If
                    End If
                End If
                '==========================Write Station ID==========
                ReDim NewDateValue(Me.dgvStation.Rows.Count - 1)
                ' Same scheme as the user IDs. Fewer than two station rows skip this section, and
                ' the selected station and the full station list are compared and written
                ' separately.
                If NewDateValue.Length > 1 Then
                    If dev.Station <> cmbStationID.Text Then
                        intReturnCode = dev.StationIDWrite(cmbStationID.Text)
                        If intReturnCode <> 0 Then
                            Return -1
                        End If
                    End If
                    i = 0
                    For loop1 As Integer = 0 To Me.dgvStation.Rows.Count - 1
                        NewDateValue(loop1) = dgvStation(1, loop1).Value

                        If dev.StationID.Read.List(loop1) <> NewDateValue(loop1) Then
                            i = 1
                        End If
                    Next
                    ' One StationIDWrite sends the whole list whenever any single row differs.
                    If i = 1 Then
                        intReturnCode = dev.StationIDWrite(NewDateValue)
                        If intReturnCode <> 0 Then
                            Return -1
                        End If
                    End If
                End If
                '==========================Sensor=========================================================================================================================
                Dim StrU(1) As String
                ' Second-range fields used only for channels 4 and 5. StrU gets the gas name, and
                ' the others get the lower unit, full scale and digit, indexed by channel number
                ' minus 4.
                Dim StrUCurrent(1) As String
                Dim StrFstrUscale_MIN(1) As String
                Dim StrFQUCurrent(1) As String
                ' Channel map for up to six channels, sent as a whole by PortChannelWrite.
                Dim DigitU(5) As Integer

                '============do blank value===================
                Dim StrN(dev.SensorCmdCount - 1) As String
                ' Fixed-width asterisk strings mark a channel with no sensor: 10 characters for
                ' the name, 4 for the unit and 5 each for full scale and digit. The change tests
                ' below recognise an empty form channel by comparing against exactly these widths.
                Dim StrUnit(dev.SensorCmdCount - 1) As String
                Dim StrFullScale(dev.SensorCmdCount - 1) As String
                Dim StrDigit(dev.SensorCmdCount - 1) As String
                For loop1 As Integer = 0 To StrN.GetUpperBound(0)
                    StrN(loop1) = "".PadRight(10, "*")
                    StrUnit(loop1) = "".PadRight(4, "*")
                    StrFullScale(loop1) = "".PadRight(5, "*")
                    StrDigit(loop1) = "".PadRight(5, "*")
                Next
                '=========================================== do Oxy value=================================
                For loop1 As Integer = 0 To StrU.GetUpperBound(0)
                    ' The two second-range slots also start as asterisks, so a channel without a
                    ' lower range sends placeholders rather than leftover values.
                    StrU(loop1) = "".PadRight(10, "*")
                    StrUCurrent(loop1) = "".PadRight(4, "*")
                    StrFstrUscale_MIN(loop1) = "".PadRight(5, "*")
                    StrFQUCurrent(loop1) = "".PadRight(5, "*")
                Next
                ' From here to the map write, i flags a difference in the channel map.
                i = 0
                '==================================================================讀取寫入==========
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1

                    '========================== EI HI Integer For N_full_Unit and Digit =======================

                    If dgvSensor("SensorFullName", loop1).Value <> "---(---)" Then
                        ' Rows whose full name shows "---(---)" keep their asterisk placeholders.
                        ' Other rows fill the name, the unit converted by CodeUnitStr, and the
                        ' full scale and digit formatted by DigitToFormat with the row's DIGIT
                        ' value.
                        StrN(loop1) = dgvSensor("GASNAME", loop1).Value
                        StrUnit(loop1) = g_ClsOther.CodeUnitStr(dgvSensor("UNIT", loop1).Value)
                        StrFullScale(loop1) = g_ClsOther.DigitToFormat(dgvSensor("FULL_SCALE", loop1).Value, dgvSensor("DIGIT", loop1).Value, True)
                        StrDigit(loop1) = g_ClsOther.DigitToFormat(dgvSensor("DIGIT", loop1).Value, dgvSensor("DIGIT", loop1).Value, True)
                        ' Channels 4 and upward also carry a second range; channel 4 fills slot 0
                        ' and channel 5 fills slot 1.
                        If loop1 >= 4 Then
                            ' A lower full scale of -101 records only the gas name for the slot.
                            ' The lower unit, scale and digit stay as asterisks.
                            If dgvSensor("FULL_SCALE_l", loop1).Value = -101 Then

                                StrU(loop1 - 4) = dgvSensor("GASNAME", loop1).Value

                            Else
                                StrU(loop1 - 4) = dgvSensor("GASNAME", loop1).Value

                                StrUCurrent(loop1 - 4) = g_ClsOther.CodeUnitStr(dgvSensor("UNIT_l", loop1).Value)
                                StrFstrUscale_MIN(loop1 - 4) = g_ClsOther.DigitToFormat(dgvSensor("FULL_SCALE_l", loop1).Value, dgvSensor("DIGIT_l", loop1).Value, True)
                                StrFQUCurrent(loop1 - 4) = g_ClsOther.DigitToFormat(dgvSensor("DIGIT_l", loop1).Value, dgvSensor("DIGIT_l", loop1).Value, True)

                            End If
                        End If
                    End If
                    '========================================= Sensor CHANNEL_MAP ======================================
                    DigitU(loop1) = dgvSensor("CHANNEL_MAP", loop1).Value - 1
                    ' The grid's CHANNEL_MAP value is reduced by one before it is compared and
                    ' stored. For example, a grid value of 3 is compared with the device and
                    ' written as 2.
                    If dev.PortChannel.Read.Sensor(loop1) <> DigitU(loop1) Then
                        i = 1
                    End If
                    '===如果所有資料有變化的話 要寫或者每一個序列都沒有寫資料轉態 AND使其子母都為"---"===             
                    If dev.AllGasData.Read.GasName(loop1) <> "---" Then
                        If StrN(loop1) <> "".PadRight(10, "*") Then

                            ' Only the form's name is trimmed before the comparison; the device's
                            ' name is compared as read.
                            If dev.AllGasData.Read.GasName(loop1) <> StrN(loop1).Trim() Then
                                ChangedValue = True
                            End If
                        Else
                            ChangedValue = True
                        End If
                    Else
                        If StrN(loop1) <> "".PadRight(10, "*") Then
                            ChangedValue = True
                        End If
                    End If
                    If dev.AllGasData.Read.FullScale(loop1) <> -101 Then
                        If StrFullScale(loop1) <> "".PadRight(5, "*") Then

                            ' CSng parses the formatted text, so "10.0" on the form and 10 on the
                            ' device compare equal and do not count as a change.
                            If dev.AllGasData.Read.FullScale(loop1) <> CSng(StrFullScale(loop1)) Then
                                ChangedValue = True
                            End If
                        Else
                            ChangedValue = True
                        End If
                    Else
                        If StrFullScale(loop1) <> "".PadRight(5, "*") Then
                            ChangedValue = True
                        End If
                    End If
                    If dev.AllGasData.Read.Digit(loop1) <> -101 Then
                        If StrDigit(loop1) <> "".PadRight(5, "*") Then

                            If dev.AllGasData.Read.Digit(loop1) <> CSng(StrDigit(loop1)) Then
                                ChangedValue = True
                            End If
                        Else
                            ChangedValue = True
                        End If
                    Else
                        If StrDigit(loop1) <> "".PadRight(5, "*") Then
                            ChangedValue = True
                        End If
                    End If
                    ' The unit's empty marker is the empty string on the device side and four
                    ' asterisks on the form side.
                    If dev.AllGasData.Read.Unit(loop1) <> "" Then
                        If StrUnit(loop1) <> "".PadRight(4, "*") Then

                            If dev.AllGasData.Read.Unit(loop1) <> StrUnit(loop1) Then
                                ChangedValue = True
                            End If
                        Else
                            ChangedValue = True
                        End If
                    Else
                        If StrUnit(loop1) <> "".PadRight(4, "*") Then
                            ChangedValue = True
                        End If
                    End If
                Next
                '=============================================================================================================================================================
                If ChangedValue = True Or i = 1 Then
                    intReturnCode = dev.PortChannelWrite(DigitU)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If ChangedValue = True Then
                    ' All eight arrays go in one call: the four per-channel primary fields plus
                    ' the four two-slot second-range fields.
                    intReturnCode = dev.AllGasDataWrite(StrN, StrUnit, StrFullScale, StrDigit, StrU, StrUCurrent, StrFstrUscale_MIN, StrFQUCurrent)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                ' Oxygen alarm type is taken from CheckFactoryValue(3) and checked only after the
                ' gas data write has succeeded.
                If CheckFactoryValue(3) <> dev.OxyAlarmType.Read Then
                    intReturnCode = dev.OxyAlarmTypeWrite(CheckFactoryValue(3))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If


                '=============================================================================================================================================================

                '==========================以下是在各個Sensor數量可以改變時作的動作==========
                i = 0
                ' A non-numeric Warning cell is sent as -121. It then differs from any device
                ' level other than -121 and triggers a write.
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    If IsNumeric(dgvSensor("Warning", loop1).Value) = True Then
                        IntWarning(loop1) = dgvSensor("Warning", loop1).Value
                    Else
                        IntWarning(loop1) = -121
                    End If
                    ' The isL column picks the direction: True sends "L" and anything else sends
                    ' "H".
                    If dgvSensor("WARNINGisL", loop1).Value Then
                        StrWarning(loop1) = "L"
                    Else
                        StrWarning(loop1) = "H"
                    End If
                    ' Only the numeric level is compared here. The L/H flag is sent with a write,
                    ' but a flag change alone starts one only when ChangedValue is set.
                    If dev.FirstAlarm.Read.SensorValue(loop1) <> IntWarning(loop1) Then
                        i = 1
                    End If
                Next
                ' ChangedValue forces this table to be rewritten after the gas data write, even
                ' when every level already matches.
                If ChangedValue = True Or i = 1 Then
                    intReturnCode = dev.FirstAlarmWrite(IntWarning, StrWarning)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' Same pattern for the second alarm level, using the Alarm and ALARMisL columns
                ' against dev.SecondAlarm.
                i = 0
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    If IsNumeric(dgvSensor("Alarm", loop1).Value) = True Then
                        IntWarning(loop1) = dgvSensor("Alarm", loop1).Value
                    Else
                        IntWarning(loop1) = -121
                    End If
                    If dgvSensor("ALARMisL", loop1).Value Then
                        StrWarning(loop1) = "L"
                    Else
                        StrWarning(loop1) = "H"
                    End If
                    If dev.SecondAlarm.Read.SensorValue(loop1) <> IntWarning(loop1) Then
                        i = 1
                    End If
                Next
                If ChangedValue = True Or i = 1 Then
                    intReturnCode = dev.SecondAlarmWrite(IntWarning, StrWarning)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' Same pattern for STEL levels, using the STEL and STELisL columns.
                i = 0
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    If IsNumeric(dgvSensor("STEL", loop1).Value) = True Then
                        IntWarning(loop1) = dgvSensor("STEL", loop1).Value
                    Else
                        IntWarning(loop1) = -121

                    End If
                    If dgvSensor("STELisL", loop1).Value Then
                        StrWarning(loop1) = "L"
                    Else
                        StrWarning(loop1) = "H"
                    End If
                    If dev.STELAlarm.Read.SensorValue(loop1) <> IntWarning(loop1) Then
                        i = 1
                    End If
                Next
                If ChangedValue = True Or i = 1 Then
                    intReturnCode = dev.STELAlarmWrite(IntWarning, StrWarning)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' Same pattern for TWA levels, using the TWA and TWAisL columns.
                i = 0
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    If IsNumeric(dgvSensor("TWA", loop1).Value) = True Then
                        IntWarning(loop1) = dgvSensor("TWA", loop1).Value
                    Else
                        IntWarning(loop1) = -121
                    End If
                    If dgvSensor("TWAisL", loop1).Value Then
                        StrWarning(loop1) = "L"
                    Else
                        StrWarning(loop1) = "H"
                    End If
                    If dev.TWAAlarm.Read.SensorValue(loop1) <> IntWarning(loop1) Then
                        i = 1
                    End If
                Next
                If ChangedValue = True Or i = 1 Then
                    intReturnCode = dev.TWAAlarmWrite(IntWarning, StrWarning)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                i = 0
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    If IsNumeric(dgvSensor("AUTO_CAL", loop1).Value) = True Then
                        IntWarning(loop1) = dgvSensor("AUTO_CAL", loop1).Value
                    Else
                        IntWarning(loop1) = -121
                    End If
                    If dgvSensor("AUTO_CALisL", loop1).Value Then
                        StrWarning(loop1) = "L"
                    Else
                        StrWarning(loop1) = "H"
                    End If
                    ' Unlike the alarm tables, this test also compares the device's low flag with
                    ' the grid's AUTO_CALisL cell, so a direction change alone triggers a write.
                    If dev.AutoCALDensity.Read.SensorValue(loop1) <> IntWarning(loop1) OrElse dev.AutoCALDensity.Read.SensorIsLo(loop1) <> dgvSensor("AUTO_CALisL", loop1).Value Then
                        i = 1
                    End If
                Next
                If ChangedValue = True Or i = 1 Then
                    intReturnCode = dev.AutoCALDensityWrite(IntWarning, StrWarning)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=========================================================================================================================================================================
                If CheckMainteValue(13) <> dev.AlarmPattern.Read Then
                    intReturnCode = dev.AlarmPatternWrite(CheckMainteValue(13))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' i is reused to hold the numeric-up-down value. CInt rounds the Decimal half to
                ' even, so 2.5 becomes 2 and 3.5 becomes 4.
                i = CInt(nudCalInterval.Value)
                If i <> dev.CalibrationInterval.Read Then
                    intReturnCode = dev.CalibrationIntervalWrite(i)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                i = CInt(nudSamInterval.Value)
                If i <> dev.IntervalTrendCycle.Read Then
                    intReturnCode = dev.IntervalTrendCycleWrite(i)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(0) <> dev.CalibrationReminder.Read Then
                    intReturnCode = dev.CalibrationReminderWrite(CheckMainteValue(0))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(2) <> dev.CalibrationPeriodCheckMethod.Read Then
                    intReturnCode = dev.CalibrationPeriodCheckMethodWrite(CheckMainteValue(2))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(43) <> dev.DataLogOverwriteOnOff.Read Then
                    intReturnCode = dev.DataLogOverwriteOnOffWrite(CheckMainteValue(43))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                i = CInt(nudBacklight.Value)
                If i <> dev.LCDBacklightTime.Read Then
                    intReturnCode = dev.LCDBacklightTimeWrite(i)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                If CheckMainteValue(16) <> dev.AutoZero.Read Then
                    intReturnCode = dev.AutoZeroWrite(CheckMainteValue(16))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' DemandZero is compared through its Data1 field rather than a Read property.
                If CheckMainteValue(17) <> dev.DemandZero.Data1 Then
                    intReturnCode = dev.DemandZeroWrite(CheckMainteValue(17))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '===================================================================================================
                If CheckMainteValue(49) <> dev.PasswordOnOff.Read OrElse txtMaintePasswd.Text <> dev.Password.Read Then
                    intReturnCode = dev.PasswordSetWrite(CheckMainteValue(49), txtMaintePasswd.Text)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                If CheckFactoryValue(7) <> dev.PasswordProtection.Read Then
                    intReturnCode = dev.PasswordProtectionWrite(CheckFactoryValue(7))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckFactoryValue(1) <> dev.Destination.Read Then
                    intReturnCode = dev.DestinationWrite(CheckFactoryValue(1))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(9) <> dev.BumpReminder.Read Then
                    intReturnCode = dev.BumpReminderWrite(CheckMainteValue(9))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' The bump interval is rounded with CInt like the other numeric-up-down values
                ' before it is compared.
                i = CInt(nudBumpInterval.Value)
                If i <> dev.BumpInterval.Read Then
                    intReturnCode = dev.BumpIntervalWrite(i)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(11) <> dev.BumpPeriodCheckMethod.Read Then
                    intReturnCode = dev.BumpPeriodCheckMethodWrite(CheckMainteValue(11))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' The four bump conditions are compared individually but written in one call. The
                ' check box becomes 1 or 0 on both sides of the comparison.
                If dev.BumpCond.BumpTime <> nudBumpTime.Value OrElse dev.BumpCond.threshold <> nudBumpThreshold.Value OrElse _
                dev.BumpCond.BumpFailCalTime <> nudCalAfterBump.Value OrElse dev.BumpCond.BumpFailCal <> IIf(chkCalAfterBump.Checked, 1, 0) Then

                    intReturnCode = dev.BumpCondWrite(CInt(nudBumpTime.Value), CInt(nudBumpThreshold.Value), CInt(nudCalAfterBump.Value), IIf(chkCalAfterBump.Checked, 1, 0))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(4) <> dev.BumpFunc.Read Then
                    intReturnCode = dev.BumpFuncWrite(CheckMainteValue(4))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(44) <> dev.ConfirmationBeep.Read Then
                    intReturnCode = dev.ConfirmationBeepWrite(CheckMainteValue(44))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================================================================================
                i = 0
                ' StrWarning now holds each channel's Start Date text. Any mismatch rewrites the
                ' dates of all channels.
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    StrWarning(loop1) = dgvSensor("Start Date", loop1).Value

                    If dev.SensorDate.Read.StartDate(loop1) <> StrWarning(loop1) Then
                        i = 1
                    End If
                Next
                If i = 1 Then
                    intReturnCode = dev.SensorDateWrite(StrWarning)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================

                If CheckFactoryValue(4) <> dev.AlarmFunction.Read Then
                    intReturnCode = dev.AlarmFunctionWrite(CheckFactoryValue(4))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================================================================================
                If CheckMainteValue(15) <> dev.LaunchBreakOnOff.Read Then
                    intReturnCode = dev.LaunchBreakOnOffWrite(CheckMainteValue(15))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================================================================================
                If CheckMainteValue(28) <> dev.PumpOffDisplay Then
                    intReturnCode = dev.PumpOffDisplayWrite(CheckMainteValue(28))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                If CheckMainteValue(46) <> dev.IDVisibleOnOff.Read Then
                    intReturnCode = dev.IDVisibleOnOffWrite(CheckMainteValue(46))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================================================================================
                If CheckMainteValue(14) <> dev.AlarmSilenceOnOff.Read Then
                    intReturnCode = dev.AlarmSilenceOnOffWrite(CheckMainteValue(14))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================================================================================
                If CheckUserValue(4) <> dev.DispPeakBar.Read Then
                    intReturnCode = dev.DispPeakBarWrite(CheckUserValue(4))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================================================================================
                If dev.BumpLimitChekALL <> -1 Then
                    If CheckMainteValue(12) <> dev.BumpLimitChekALL Then
                        intReturnCode = dev.BumpLimitChekALLWrite(CheckMainteValue(12))
                        If intReturnCode <> 0 Then
                            Return -1
                        End If
                    End If
                End If
                '=============================================================================================================================================================
                If dev.CalLimitChekALL <> -1 Then
                    If CheckMainteValue(3) <> dev.CalLimitChekALL Then
                        intReturnCode = dev.CalLimitChekALLWrite(CheckMainteValue(3))
                        If intReturnCode <> 0 Then
                            Return -1
                        End If
                    End If
                End If
                ' The four LB mode values come from indexes 34, 38, 39 and 40. They are written
                ' together whenever any one of them differs from the matching Data field.
                Dim LBMode1 As Integer = CheckMainteValue(34)
                Dim LBMode2 As Integer = CheckMainteValue(38)
                Dim LBMode3 As Integer = CheckMainteValue(39)
                Dim LBMode4 As Integer = CheckMainteValue(40)


                If dev.LBMode.Data1 <> LBMode1 OrElse dev.LBMode.Data2 <> LBMode2 OrElse _
                dev.LBMode.Data3 <> LBMode3 OrElse dev.LBMode.Data4 <> LBMode4 Then
                    intReturnCode = dev.LBModeWrite(LBMode1, LBMode2, LBMode3, LBMode4)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                ' The contrast value is rounded with CInt and compared with the device's current
                ' LCD contrast.
                i = CInt(nudContrast.Value)
                If i <> dev.LCDContrast.Read Then
                    intReturnCode = dev.LCDContrastWrite(i)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                i = 0
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    ' Zero Follower cells are matched case-insensitively: "on" or "ON" gives 1,
                    ' and any other text gives 0.
                    If UCase(dgvSensor("Zero Follower", loop1).Value) = "ON" Then
                        intArrayAlarm(loop1) = 1
                    Else
                        intArrayAlarm(loop1) = 0
                    End If


                    If dev.ZeroFollower.Read.Sensor(loop1) <> intArrayAlarm(loop1) Then
                        i = 1
                    End If
                Next
                If i = 1 Then
                    ' One write sends the on/off state of every channel when any channel differs.
                    intReturnCode = dev.ZeroFollowerWrite(intArrayAlarm)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================


                i = 0
                For loop1 As Integer = 0 To dev.SensorCmdCount - 1
                    ' The Zero Suppress cell text is uppercased and then implicitly converted to
                    ' Integer. A non-numeric cell throws and ends in the Catch with -1.
                    intArrayAlarm(loop1) = UCase(dgvSensor("Zero Suppress", loop1).Value)
                    If dev.ZeroSuppress.Data(loop1) <> intArrayAlarm(loop1) Then
                        i = 1
                    End If
                Next
                If i = 1 Then
                    intReturnCode = dev.ZeroSuppressWrite(intArrayAlarm)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================

                If CheckMainteValue(37) <> dev.IRAutoRange.Read Then
                    intReturnCode = dev.IRAutoRangeWrite(CheckMainteValue(37))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' The text box value is implicitly converted to Single. Text that is not a number
                ' throws and is reported as -1 by the Catch.
                MandownValue = txtInertWarning.Text

                If MandownValue <> dev.Inert1st Then
                    intReturnCode = dev.Inert1stWrite(MandownValue)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' The second threshold follows the same conversion and comparison as the first.
                MandownValue = txtInertAlarm.Text

                If MandownValue <> dev.Inert2nd Then
                    intReturnCode = dev.Inert2ndWrite(MandownValue)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================================================================================
                If CheckUserValue(2) <> dev.UserPasswordOnOff.Read OrElse dev.UserPassword.Read <> txtUserPasswd.Text Then
                    ' The user password switch and text are compared separately but always written
                    ' as a pair.
                    intReturnCode = dev.UserPasswordSetWrite(CheckUserValue(2), txtUserPasswd.Text)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================================================================================
                If CheckUserValue(5) <> dev.LCDInverse.Read Then
                    intReturnCode = dev.LCDInverseWrite(CheckUserValue(5))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================================================================================
                If CheckFactoryValue(6) <> dev.LogaRemainDisp.Read Then
                    intReturnCode = dev.LogaRemainDispWrite(CheckFactoryValue(6))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================================================================================
                If CheckMainteValue(48) <> dev.KeySound.Read Then
                    intReturnCode = dev.KeySoundWrite(CheckMainteValue(48))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================================================================================
                AlarmTemp(0) = CheckMainteValue(29)
                AlarmTemp(1) = CheckMainteValue(30)
                AlarmTemp(2) = CheckMainteValue(31)
                AlarmTemp(3) = CheckMainteValue(32)
                AlarmTemp(4) = CheckMainteValue(33)
                ' All five values are compared against separate fields of dev.Mandown and sent in
                ' one MandownWrite when any of them differs.
                If AlarmTemp(0) <> dev.Mandown.Mandown OrElse AlarmTemp(1) <> dev.Mandown.Panic OrElse _
                AlarmTemp(2) <> dev.Mandown.Mandown1 OrElse AlarmTemp(3) <> dev.Mandown.Mandown2 OrElse AlarmTemp(4) <> dev.Mandown.Mandown3 Then
                    intReturnCode = dev.MandownWrite(AlarmTemp)
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '=============================================================================================================================================================
                If CheckMainteValue(42) <> dev.DataLogClear.Read Then
                    intReturnCode = dev.DataLogClearWrite(CheckMainteValue(42))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' The date format comes from CheckUserValue(0) and is written only on a
                ' difference.
                If CheckUserValue(0) <> dev.DateFormat.Read Then
                    intReturnCode = dev.DateFormatWrite(CheckUserValue(0))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                '=============================================================================================================================================================
                If CheckFactoryValue(15) <> dev.CSA.Read Then
                    intReturnCode = dev.CSAWrite(CheckFactoryValue(15))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                '================================本機是否需要開/關機1 配置(N/A)=====================================================================
                If dev.InitialGo(0) <> -1 Then
                    If dev.InitialGo(0) <> IIf(chkBumpInitialGo.Checked, 1, 0) OrElse dev.InitialGo(1) <> IIf(chkCalInitialGo.Checked, 1, 0) Then
                        intReturnCode = dev.InitialGoWrite(IIf(chkBumpInitialGo.Checked, 1, 0), IIf(chkCalInitialGo.Checked, 1, 0))
                        If intReturnCode <> 0 Then
                            Return -1
                        End If
                    End If
                End If



                If CheckUserValue(1) <> dev.Language.Read Then
                    intReturnCode = dev.LanguageWrite(CheckUserValue(1))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If

                If CheckMainteValue(41) <> dev.LeakCo.Read Then
                    intReturnCode = dev.LeakCoWrite(CheckMainteValue(41))
                    If intReturnCode <> 0 Then
                        Return -1
                    End If
                End If
                ' A device read of -1 skips this setting. Otherwise the check box is compared and
                ' written as 1 or 0.
                If dev.SensorLifeWarning.Read <> -1 Then
                    If dev.SensorLifeWarning.Read <> IIf(chkSensorLifeWarning.Checked, 1, 0) Then
                        intReturnCode = dev.SensorLifeWarningWrite(IIf(chkSensorLifeWarning.Checked, 1, 0))
                        If intReturnCode <> 0 Then
                            Return -1
                        End If

                    End If
                End If

                '=======================================================================================================================================
                If txtSerialNo.Text <> dev.SerialNumber.Read Then
                    intReturnCode = dev.SerialNumberWrite(txtSerialNo.Text)
                    If intReturnCode <> 0 Then
                        Return -1
                    Else
                        dev.SerialNo = dev.SerialNumber.Read
                    End If
                End If
                '=======================================================================================================================================
                intReturnCode = dev.EEPROMWrite()
                If intReturnCode <> 0 Then
                    Return -1
                End If
                '=======================================================================================================================================
                intReturnCode = dev.Cradle.RefreshSetting()
                If intReturnCode <> 0 Then
                    Return -1
                End If
                '=================================做好後插入DeviceLog===================================================================================
                objOleDbConn = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
                ' The current counter value becomes this log's record ID, and the shared counter
                ' then advances. For example, g_deviceID 41 logs record 41 and leaves 42 for the
                ' next insert.
                Dim recordID As Long = g_deviceID
                g_deviceID += 1
                dev.InsertDeviceLog(1, recordID, objOleDbConn, Now)

                '====================================================================================================================================
                If dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.DeviceSetup Then
                    dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.NoDevice
                    g_MainForm.RefreshDeviceList()
                End If

                g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " end")
                Return 0
            Catch objEx As Exception
                ' Any exception is logged with its stack trace and reported as -1. Finally still
                ' runs afterwards.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, objEx.Message & vbNewLine & objEx.StackTrace)
                Return -1
            Finally
                If objOleDbConn IsNot Nothing Then objOleDbConn.Disconnect()
            End Try
        Else
            ' -2 separates a serial number mismatch from a failed step, which returns -1; success
            ' returns 0.
            Return -2
        End If
    End Function


#End Region

End Class
