' Exchanges command frames with a device to read and write its settings. Each setting has a Read
' function and usually a Write function, and both go through MakeCmdStrAndSendCmdStr with a
' two-letter command code plus "R" or "W". Replies are parsed starting at character offset 10, and
' the results go into class fields such as m_SerialNumber, m_wakeup and m_Password, which the
' read-only properties and callers then read. Each Read and Write function returns 0 on success,
' passes through any nonzero code from the send helper, and returns -9 on any exception. Writes
' that check the device's echo return -5 when it still differs after the allowed retries.
' PasswordProtectionWrite sends the cached m_Password.Read, so a password read or write should
' come before it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class CX5
	Inherits BaseDevice
	
	''' <summary>
	''' Reads the serial number with command "IN". The field is cleared first, so any failure leaves
	''' it Nothing. A reply that is blank from offset 10 onward is stored as sixteen dashes rather
	''' than spaces.
	''' </summary>
	Public Overrides Function SerialNumberRead() As Integer
		Dim strCmd, strValue As String
		Dim RetVal As Integer
        Dim SendStr, RecvStr As String
        Try
            m_SerialNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "IN"
            strValue = ""
            SendStr = "R"
            RecvStr = ""
            ' RecvStr is filled by the send helper and is parsed only when RetVal is 0.
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                SerialNumberRead = RetVal
                Exit Function
            End If
            ' Substring(10, 20) throws when the reply holds fewer than 30 characters, and the
            ' Catch turns that into -9 with the field still Nothing.
            If RecvStr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "----------------"
            Else
                ' Only the first 16 payload characters are kept as the serial number.
                m_SerialNumber.Read = RecvStr.Substring(10, 16)
            End If
            SerialNumberRead = 0
        Catch ex As Exception
            ' Any exception, including a reply too short for the Substring calls, maps to -9 and
            ' is not rethrown.
            SerialNumberRead = -9
        End Try
    End Function
	
	''' <summary>
	''' Writes a serial number and confirms it by comparing the device's echo with what was sent,
	''' resending on a mismatch.
	''' </summary>
	Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
		Dim strCmd, SendStr, RecvStr As String
		Dim strValue As String
		Dim nTryCnt As Integer
		Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "IN"
            SendStr = "W"
            ' Pads to 20 characters so the echo check covers a fixed width. For example, "AB12" is
            ' sent as "AB12" plus 16 spaces, and all 20 characters must come back unchanged. A
            ' longer value is sent as is.
            strValue = sno.PadRight(20)
            RecvStr = ""

            nTryCnt = 1

            ' nTryCnt counts sends, and the limit test runs only after a mismatch. With MaxRetry
            ' 2, sends 1 and 2 mismatch and loop, then the third mismatch finds 3 > 2 and returns
            ' -5, so MaxRetry + 1 sends happen in all. A send error exits at once without
            ' retrying.
            Do
                RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
                If (RetVal <> 0) Then
                    SerialNumberWrite = RetVal
                    Exit Function
                End If
                ' The reply characters starting at offset 10, as many as were sent, must equal the
                ' sent value.
                If (strValue = RecvStr.Substring(10, strValue.Length)) Then
                    '一致
                    Exit Do
                End If
                '不一致
                If nTryCnt > g_Setting.MaxRetry Then
                    SerialNumberWrite = -5
                    Exit Function
                End If
                nTryCnt = nTryCnt + 1
            Loop
            ' Caches the confirmed value in the same field SerialNumberRead fills, so callers see
            ' the written number without a separate read.
            m_SerialNumber.Read = RecvStr.Substring(10, 16)
            SerialNumberWrite = 0
        Catch ex As Exception
            SerialNumberWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Returns the string last parsed by WakeupDateTimeRead or WakeupDateTimeWrite; it is Nothing
    ''' after a failed read.
    ''' </summary>
    Public ReadOnly Property WakeupDateTime() As String
        Get
            WakeupDateTime = m_WakeupDateTime
        End Get
    End Property

	''' <summary>
	''' Reads the wake-up date and time with command "JH" as the 10 characters from offset 10,
	''' clearing the cached value first.
	''' </summary>
	Public Function WakeupDateTimeRead() As Integer
		Dim strCmd As String
		Dim RetVal As Integer
		Dim SendStr, RecvStr, strValue As String
        Try
            m_WakeupDateTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "JH"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                WakeupDateTimeRead = RetVal
                Exit Function
            End If
            m_WakeupDateTime = RecvStr.Substring(10, 10)
            WakeupDateTimeRead = 0
        Catch ex As Exception
            WakeupDateTimeRead = -9
        End Try
    End Function
	
	''' <summary>
	''' Sends sno without padding, so the echo check compares exactly sno.Length characters.
	''' </summary>
	Public Function WakeupDateTimeWrite(ByVal sno As String) As Integer
		Dim strCmd, SendStr, RecvStr As String
		Dim strValue As String
		Dim nTryCnt As Integer
		Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "JH"
            SendStr = "W"
            strValue = sno
            RecvStr = ""

            nTryCnt = 1

            Do
                RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
                If (RetVal <> 0) Then
                    WakeupDateTimeWrite = RetVal
                    Exit Function
                End If
                If (strValue = RecvStr.Substring(10, strValue.Length)) Then
                    '一致
                    Exit Do
                End If
                '不一致
                If nTryCnt > g_Setting.MaxRetry Then
                    WakeupDateTimeWrite = -5
                    Exit Function
                End If
                nTryCnt = nTryCnt + 1
            Loop
            ' The cached value is the first 10 reply characters, whatever the length of the sent
            ' string.
            m_WakeupDateTime = RecvStr.Substring(10, 10)
            WakeupDateTimeWrite = 0
        Catch ex As Exception
            WakeupDateTimeWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Holds the digit parsed by WakeupRead or confirmed by WakeupWrite; it is 0 after a failed
    ''' read or a non-digit reply.
    ''' </summary>
    Public ReadOnly Property Wakeup() As Integer
        Get
            Wakeup = m_wakeup
        End Get
    End Property

    ''' <summary>
    ''' Reads one character at offset 10 with command "JW". Only a digit replaces the 0 set at the
    ''' start, so a non-digit reply still returns success with 0.
    ''' </summary>
    Public Function WakeupRead() As Integer
		Dim strCmd As String
		Dim RetVal As Integer
		Dim SendStr, RecvStr, strValue As String
        Try
            m_wakeup = 0

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "JW"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                WakeupRead = RetVal
                Exit Function
            End If
            If IsNumeric(RecvStr.Substring(10, 1)) Then
                ' With Option Strict Off, the one-character string converts implicitly to Integer,
                ' so "1" becomes 1.
                m_wakeup = RecvStr.Substring(10, 1)
            End If
            WakeupRead = 0

        Catch ex As Exception
            WakeupRead = -9
        End Try
    End Function

    Public Function WakeupWrite(ByVal onoff As Integer) As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim nTryCnt As Integer
        Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "JW"
            SendStr = "W"
            ' Implicit Integer-to-String conversion turns onoff 1 into "1", so the echo check
            ' compares one character. A negative or multi-digit value produces a longer string,
            ' which is compared at that length.
            strValue = onoff
            RecvStr = ""

            nTryCnt = 1

            Do
                RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
                If (RetVal <> 0) Then
                    WakeupWrite = RetVal
                    Exit Function
                End If
                If (strValue = RecvStr.Substring(10, strValue.Length)) Then
                    '一致
                    Exit Do
                End If
                '不一致
                If nTryCnt > g_Setting.MaxRetry Then
                    WakeupWrite = -5
                    Exit Function
                End If
                nTryCnt = nTryCnt + 1
            Loop
            m_wakeup = RecvStr.Substring(10, 1)
            WakeupWrite = 0
        Catch ex As Exception
            WakeupWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Reads with "MP" an on/off character at offset 10 and a four-character password at offsets 12
    ''' to 15. Unlike several other reads, it does not clear the cached fields first, so a failure
    ''' keeps the earlier values.
    ''' </summary>
    Public Function PasswordSetRead() As Integer
        Dim strCmd As String
        Dim RetVal As Integer
        Dim SendStr, RecvStr, strValue As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MP"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                PasswordSetRead = RetVal
                Exit Function
            End If
            m_PasswordOnOff.Read = RecvStr.Substring(10, 1)
            ' The reply needs at least 16 characters. A shorter one throws here and returns -9
            ' after the on/off field has already been updated.
            m_Password.Read = RecvStr.Substring(12, 4)
            PasswordSetRead = 0

        Catch ex As Exception
            PasswordSetRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Joins the flag and password with a comma (isOn 1 and "1234" give "1,1234") and sends once
    ''' with no echo comparison. The reply is parsed as in PasswordSetRead, so the cached fields
    ''' reflect what the device reports.
    ''' </summary>
    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim nTryCnt As Integer
        Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MP"
            SendStr = "W"
            strValue = isOn & "," & dat
            RecvStr = ""

            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                PasswordSetWrite = RetVal
                Exit Function
            End If
            m_PasswordOnOff.Read = RecvStr.Substring(10, 1)
            m_Password.Read = RecvStr.Substring(12, 4)
            PasswordSetWrite = 0
        Catch ex As Exception
            PasswordSetWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Uses the same reply layout as PasswordSetRead, but with command "MO" and the user-password
    ''' fields.
    ''' </summary>
    Public Function UserPasswordSetRead() As Integer
        Dim strCmd As String
        Dim RetVal As Integer
        Dim SendStr, RecvStr, strValue As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MO"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                UserPasswordSetRead = RetVal
                Exit Function
            End If
            m_UserPasswordOnOff.Read = RecvStr.Substring(10, 1)
            m_UserPassword.Read = RecvStr.Substring(12, 4)
            UserPasswordSetRead = 0

        Catch ex As Exception
            UserPasswordSetRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Mirrors PasswordSetWrite for the user password: one send of "flag,password", with the reply
    ''' parsed back into the user-password fields.
    ''' </summary>
    Public Function UserPasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim nTryCnt As Integer
        Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MO"
            SendStr = "W"
            strValue = isOn & "," & dat
            RecvStr = ""

            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                UserPasswordSetWrite = RetVal
                Exit Function
            End If
            m_UserPasswordOnOff.Read = RecvStr.Substring(10, 1)
            m_UserPassword.Read = RecvStr.Substring(12, 4)
            UserPasswordSetWrite = 0
        Catch ex As Exception
            UserPasswordSetWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the protection flag with "PG" as the single character at offset 10.
    ''' </summary>
    Public Overrides Function PasswordProtectionRead() As Integer
        Dim strCmd As String
        Dim RetVal As Integer
        Dim SendStr, RecvStr, strValue As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "PG"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                PasswordProtectionRead = RetVal
                Exit Function
            End If
            m_PasswordProtection.Read = RecvStr.Substring(10, 1)
            PasswordProtectionRead = 0
        Catch ex As Exception
            PasswordProtectionRead = -9
        End Try
    End Function

    Public Overrides Function PasswordProtectionWrite(ByVal isOn As Integer) As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim nTryCnt As Integer
        Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "PG"
            SendStr = "W"
            ' Pairs the flag with the cached m_Password.Read, so isOn 0 with a cached "1234" sends
            ' "0,1234". Until a password read or write has filled that field, whatever it holds is
            ' sent.
            strValue = isOn & "," & m_Password.Read
            RecvStr = ""

            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                PasswordProtectionWrite = RetVal
                Exit Function
            End If
            m_PasswordProtection.Read = RecvStr.Substring(10, 1)
            PasswordProtectionWrite = 0
        Catch ex As Exception
            PasswordProtectionWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Holds the digit parsed by BumpFailActRead or confirmed by BumpFailActWrite.
    ''' </summary>
    Public ReadOnly Property BumpFailAct() As Integer
        Get
            BumpFailAct = m_BumpFailAct
        End Get
    End Property

    ''' <summary>
    ''' Follows the WakeupRead pattern with command "PM": reset to 0, then accept the reply
    ''' character only when it is numeric.
    ''' </summary>
    Public Function BumpFailActRead() As Integer
        Dim strCmd As String
        Dim RetVal As Integer
        Dim SendStr, RecvStr, strValue As String
        Try
            m_BumpFailAct = 0
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "PM"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                BumpFailActRead = RetVal
                Exit Function
            End If
            If IsNumeric(RecvStr.Substring(10, 1)) Then
                m_BumpFailAct = RecvStr.Substring(10, 1)
            End If
            BumpFailActRead = 0

        Catch ex As Exception
            BumpFailActRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the "PM" setting with the same echo-and-retry loop as WakeupWrite, then caches the
    ''' confirmed first reply character.
    ''' </summary>
    Public Function BumpFailActWrite(ByVal onoff As Integer) As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim nTryCnt As Integer
        Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "PM"
            SendStr = "W"
            strValue = onoff
            RecvStr = ""

            nTryCnt = 1

            Do
                RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
                If (RetVal <> 0) Then
                    BumpFailActWrite = RetVal
                    Exit Function
                End If
                If (strValue = RecvStr.Substring(10, strValue.Length)) Then
                    '一致
                    Exit Do
                End If
                '不一致
                If nTryCnt > g_Setting.MaxRetry Then
                    BumpFailActWrite = -5
                    Exit Function
                End If
                nTryCnt = nTryCnt + 1
            Loop
            m_BumpFailAct = RecvStr.Substring(10, 1)
            BumpFailActWrite = 0
        Catch ex As Exception
            BumpFailActWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Holds the digit parsed by DispSpanMarginRead or confirmed by DispSpanMarginWrite; it is 0
    ''' after a failed read.
    ''' </summary>
    Public ReadOnly Property DispSpanMargin() As Integer
        Get
            DispSpanMargin = m_span_margin
        End Get
    End Property

    ''' <summary>
    ''' Uses the single-digit read pattern with command "PN". A non-numeric reply character leaves 0
    ''' but still returns success.
    ''' </summary>
    Public Function DispSpanMarginRead() As Integer
        Dim strCmd As String
        Dim RetVal As Integer
        Dim SendStr, RecvStr, strValue As String
        Try
            m_span_margin = 0

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "PN"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                DispSpanMarginRead = RetVal
                Exit Function
            End If
            If IsNumeric(RecvStr.Substring(10, 1)) Then
                m_span_margin = RecvStr.Substring(10, 1)
            End If
            DispSpanMarginRead = 0

        Catch ex As Exception
            DispSpanMarginRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the "PN" setting with the echo-and-retry loop; -5 means the echo never matched within
    ''' MaxRetry + 1 sends.
    ''' </summary>
    Public Function DispSpanMarginWrite(ByVal onoff As Integer) As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim nTryCnt As Integer
        Dim RetVal As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "PN"
            SendStr = "W"
            strValue = onoff
            RecvStr = ""

            nTryCnt = 1

            Do
                RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
                If (RetVal <> 0) Then
                    DispSpanMarginWrite = RetVal
                    Exit Function
                End If
                If (strValue = RecvStr.Substring(10, strValue.Length)) Then
                    '一致
                    Exit Do
                End If
                '不一致
                If nTryCnt > g_Setting.MaxRetry Then
                    DispSpanMarginWrite = -5
                    Exit Function
                End If
                nTryCnt = nTryCnt + 1
            Loop
            m_span_margin = RecvStr.Substring(10, 1)
            DispSpanMarginWrite = 0
        Catch ex As Exception
            DispSpanMarginWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Reads a comma-separated list with "PS" into m_SensorDate.Read.StartDate, one entry per
    ''' sensor index from 0 to SensorCmdCount - 1.
    ''' </summary>
    Public Overrides Function SensorDateRead() As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim RecvArray() As String
        Dim RetVal, i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "PS"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                SensorDateRead = RetVal
                Exit Function
            End If
            ' Mid is 1-based, so position 11 is the same offset 10 the Substring calls use.
            RecvStr = Mid(RecvStr, 11)
            ' Drops the last four characters so they don't join the final field. For example, 10
            ' leading characters, then "A,B", then 4 more leave "A,B". A payload shorter than four
            ' characters makes the length negative, Mid throws, and -9 is returned.
            RecvStr = Mid(RecvStr, 1, Len(RecvStr) - 4)

            ' Fewer than SensorCmdCount fields makes the loop index past the array end and returns
            ' -9, with the earlier entries already overwritten. Extra fields are ignored.
            RecvArray = RecvStr.Split(",")
            For i = 0 To SensorCmdCount - 1
                m_SensorDate.Read.StartDate(i) = RecvArray(i)
            Next i

            SensorDateRead = 0

        Catch ex As Exception
            SensorDateRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Joins the first SensorCmdCount entries of sensorValue with commas and sends once without an
    ''' echo check, then refreshes StartDate from the reply exactly as SensorDateRead does.
    ''' </summary>
    Public Overrides Function SensorDateWrite(ByVal sensorValue() As String) As Integer
        Dim strCmd, SendStr, strValue, RecvStr As String
        Dim RecvArray() As String
        Dim RetVal, i, nTryCnt As Integer
        Dim splstr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "PS"
            SendStr = "W"
            strValue = ""
            splstr = ""

            For i = 0 To SensorCmdCount - 1
                strValue = strValue & splstr & sensorValue(i)
                ' The separator is empty before the first item and a comma afterwards, so
                ' "a","b","c" becomes "a,b,c" with no leading comma.
                splstr = ","
            Next

            RecvStr = ""

            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                SensorDateWrite = RetVal
                Exit Function
            End If
            RecvStr = Mid(RecvStr, 11)
            RecvStr = Mid(RecvStr, 1, Len(RecvStr) - 4)

            RecvArray = RecvStr.Split(",")
            For i = 0 To SensorCmdCount - 1
                m_SensorDate.Read.StartDate(i) = RecvArray(i)
            Next i

            SensorDateWrite = 0
        Catch ex As Exception
            SensorDateWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Sends dat padded with spaces to seven characters using "RC". The reply content is not
    ''' examined, so success means only that the send helper returned 0.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Dim strCmd, SendStr, RecvStr, strValue As String
        Dim RecvArray() As String
        Dim RetVal, i As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "RC"
            SendStr = "R"
            strValue = dat.PadRight(7, " ")
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                DeviceConnectionConfirmRead = RetVal
                Exit Function
            End If

            DeviceConnectionConfirmRead = 0

        Catch ex As Exception
            DeviceConnectionConfirmRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Sends "RO" with no value. m_PowerOff.Write is cleared first and set only when the first
    ''' payload character is the ACK character, so a 0 return with the flag still False means the
    ''' device answered with something else.
    ''' </summary>
    Public Overrides Function PowerOffWrite() As Integer
        Dim strCmd, SendStr, RecvStr, strValue As String
        Dim RetVal As Integer
        Try
            m_PowerOff.Write = False
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "RO"

            SendStr = "W"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                PowerOffWrite = RetVal
                Exit Function
            End If

            If RecvStr.Substring(10, 1) = Chr(_ACK) Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If

            PowerOffWrite = 0
        Catch ex As Exception
            PowerOffWrite = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads per-sensor calibration values with "S1". A reply whose first payload character is ACK
    ''' carries no values: the cached values stay unchanged and the function still returns 0.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer
        Dim strCmd As String
        Dim RetVal As Integer
        Dim SendStr, RecvStr, strValue, backstr As String
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "S1"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                GasCalibrationRead = RetVal
                Exit Function
            End If
            If RecvStr.Substring(10, 1) <> Chr(_ACK) Then
                For i = 1 To SensorCmdCount
                    ' Each value is an 8-character field on a 9-character stride: sensor 1 at
                    ' offset 10, sensor 2 at 19, sensor 3 at 28. The ninth character after each
                    ' field is skipped.
                    backstr = RecvStr.Substring(10 + (i - 1) * 9, 8).Trim()
                    ' A field of eight "D" characters is stored as -1 without conversion; any
                    ' other field goes through Hex2Single.
                    If backstr = "DDDDDDDD" Then
                        m_GasCalibration.Read.SensorValue(i - 1) = -1
                    Else
                        m_GasCalibration.Read.SensorValue(i - 1) = Hex2Single(backstr)
                    End If

                Next
            End If

            GasCalibrationRead = 0

        Catch ex As Exception
            GasCalibrationRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Sends dat unchanged with "S1" in a single attempt. It then reads one result character per
    ''' sensor at offsets 10, 12, 14 and so on.
    ''' </summary>
    Public Function GasCalibrationWrite(ByVal dat As String) As Integer
        Dim strCmd, SendStr, RecvStr, strValue As String
        Dim RetVal As Integer
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "S1"
            SendStr = "W"
            strValue = dat
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                GasCalibrationWrite = RetVal
                Exit Function
            End If
            For i = 1 To SensorCmdCount
                ' A "1" sets SensorIsOK to 0 and a "0" sets it to 1. Any other character leaves
                ' that sensor's earlier value in place.
                If RecvStr.Substring(10 + (i - 1) * 2, 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf RecvStr.Substring(10 + (i - 1) * 2, 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next

            GasCalibrationWrite = 0

        Catch ex As Exception
            GasCalibrationWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Reads SensorCmdCount + 1 comma-separated values with "SA". Each is converted by
    ''' CheckToGasValuePoint using the matching m_Point.Read.Point entry, so the point data must
    ''' already hold that many entries.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Dim WKstr, strCmd As String
        Dim ArrbackStr() As String
        Dim vsfunKEY As Integer
        Dim RetVal As Integer
        Dim SendStr, RecvStr, strValue, backstr As String
        Dim count As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "SA"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                AutoCALDensityRead = RetVal
                Exit Function
            End If
            RecvStr = Mid(RecvStr, 11)
            RecvStr = Mid(RecvStr, 1, Len(RecvStr) - 4)
            ArrbackStr = Split(RecvStr, ",")
            ' The loop runs one past the sensor count: with SensorCmdCount 4 it reads fields 0 to
            ' 4, five in all. A reply with fewer fields returns -9.
            For count = 1 To SensorCmdCount + 1
                backstr = ArrbackStr(count - 1)
                m_AutoCALDensity.Read.SensorValue(count - 1) = g_ClsOther.CheckToGasValuePoint(True, backstr, m_Point.Read.Point(count - 1))

            Next
            AutoCALDensityRead = 0

        Catch ex As Exception
            AutoCALDensityRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Formats SensorCmdCount + 1 values with GasValueAtFormatSendPoint and joins them with commas,
    ''' then sends them through the echo-and-retry loop.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer
        Dim WKstr, strCmd, SendStr, strValue, RecvStr As String
        Dim ArrbackStr() As String
        Dim RetVal As Integer
        Dim count As Integer
        Dim tempcnt As Integer
        Dim nTryCnt As Integer
        Dim backstr As String
        Dim splstr As String
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "SA"
            SendStr = "W"

            strValue = ""
            splstr = ""
            For count = 0 To SensorCmdCount - 1 + 1
                backstr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(count), m_Point.Read.Point(count))
                ' Right-aligns each value to five characters, so "12" becomes "   12". PadLeft
                ' never truncates, so a longer value widens its field, and the echo check still
                ' compares the whole string.
                strValue = strValue & splstr & backstr.PadLeft(5, " ")
                splstr = ","
            Next

            RecvStr = ""
            nTryCnt = 1
            Do
                RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
                If (RetVal <> 0) Then
                    AutoCALDensityWrite = RetVal
                    Exit Function
                End If
                If (strValue = RecvStr.Substring(10, strValue.Length)) Then
                    '一致
                    Exit Do
                End If
                '不一致
                If nTryCnt > g_Setting.MaxRetry Then
                    AutoCALDensityWrite = -5
                    Exit Function
                End If
                nTryCnt = nTryCnt + 1
            Loop

            ' Once the echo matches, the reply is parsed exactly as in AutoCALDensityRead, so the
            ' cached read values come from the device's echo.
            RecvStr = Mid(RecvStr, 11)
            RecvStr = Mid(RecvStr, 1, Len(RecvStr) - 4)
            ArrbackStr = Split(RecvStr, ",")
            For count = 1 To SensorCmdCount + 1
                backstr = ArrbackStr(count - 1)
                m_AutoCALDensity.Read.SensorValue(count - 1) = g_ClsOther.CheckToGasValuePoint(True, backstr, m_Point.Read.Point(count - 1))
            Next

            AutoCALDensityWrite = 0
        Catch ex As Exception
            AutoCALDensityWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the interval with "SC". It is reset to 0 first, and an ACK as the first payload
    ''' character leaves it at 0.
    ''' </summary>
    Public Overrides Function CalibrationIntervalRead() As Integer
        Dim strCmd, SendStr, RecvStr, strValue As String
        Dim RetVal As Integer
        Try
            m_CalibrationInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "SC"
            SendStr = "R"
            strValue = ""
            RecvStr = ""
            RetVal = MakeCmdStrAndSendCmdStr(strCmd, SendStr, strValue, Chr(4), RecvStr, 19)
            If (RetVal <> 0) Then
                CalibrationIntervalRead = RetVal
                Exit Function
            End If
            If RecvStr.Substring(10, 1) <> Chr(_ACK) Then

                ' The four payload characters are parsed as hexadecimal through the "&H" prefix,
                ' so "001E" gives 30. Non-hex characters make CInt throw, which returns -9.
                m_CalibrationInterval.Read = CInt("&H" & RecvStr.Substring(10, 4))
            End If
            CalibrationIntervalRead = 0
        Catch ex As Exception
            CalibrationIntervalRead = -9
        End Try

    End Function
End Class
