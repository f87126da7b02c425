Partial Public Class CradleCX5
    Inherits BaseCradle


#Region "Method"

    ''' <summary>
    ''' Every method here follows one pattern: clear the cached field, send the command, then parse
    ''' the cradle's reply into that field. The field is cleared first, so a failed call leaves the
    ''' reset value instead of the last good one. The return is 0 on success, any nonzero status
    ''' from MakeCmdStrAndSendCmdStr, or -9 for any exception, including a reply too short to parse.
    ''' </summary>
    Friend Overrides Function DateTimeRead() As Integer
        Try
            m_DateTime = Nothing

            ' Set on every call, so this command uses TimeOutA whatever an earlier call left in
            ' m_CommTimeOut.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "HC" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            ' Every command here passes the same argument order: two-letter code, R or W, data
            ' text, Chr(4), then lResponse. The reply is read from lResponse only after a zero
            ' status.
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            ' Returning here skips the parse, so m_DateTime keeps the reset value from the line
            ' above, not anything from a partial reply.
            If lRet <> 0 Then Return lRet

            ' Reply data starts at index 10. The clock field is 12 digits in yyMMddHHmmss form. A
            ' reply under 22 characters throws here and the method returns -9.
            Dim lValue As String = lResponse.Substring(10, 12)
            ' The 12-character slice goes to yyMMddHHmmss2DateTime inside the Try, so any
            ' exception it raises also ends in the Catch and a return of -9.
            m_DateTime = yyMMddHHmmss2DateTime(lValue)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Shares command HC with DateTimeRead. Only the operator and the data differ, and the reply is
    ''' sliced at the same offset and length.
    ''' </summary>
    Friend Overrides Function DateTimeWrite(ByVal data As Date) As Integer
        Try
            m_DateTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            ' Two-digit year and 24-hour clock, matching the 12-digit field parsed from the reply.
            Dim lCmd As String = "HC" : Dim lOperator As String = "W" : Dim lData As String = Format(data, "yyMMddHHmmss") : Dim lResponse As String = ""
            ' The format has no fractional part, so any fraction of a second in data is dropped
            ' before sending.
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' The cached time comes from the cradle's echo, not from data, so it shows what the
            ' cradle accepted.
            Dim lValue As String = lResponse.Substring(10, 12)
            m_DateTime = yyMMddHHmmss2DateTime(lValue)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Reads the three-digit KL setting. After a failed call m_CalNoticeBefore is 0, which looks
    ''' the same as a stored zero, so callers must check the return code.
    ''' </summary>
    Friend Overrides Function CalNoticeBeforeRead() As Integer
        Try
            m_CalNoticeBefore = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "KL" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' Three-digit field, so "007" gives 7. Non-numeric text throws and the method returns
            ' -9.
            m_CalNoticeBefore = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' m_CalNoticeBefore is refilled from the reply, not from data, so it reflects the value the
    ''' cradle echoed back.
    ''' </summary>
    Friend Overrides Function CalNoticeBeforeWrite(ByVal data As Integer) As Integer
        Try
            m_CalNoticeBefore = 0

            m_CommTimeOut = g_Setting.TimeOutA
            ' Padded to the three-digit field, so 7 is sent as "007". Values above 999 are not cut
            ' and give four or more characters.
            Dim lCmd As String = "KL" : Dim lOperator As String = "W" : Dim lData As String = CType(data, String).PadLeft(3, "0"c) : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' A reply field such as "12a" fails the Integer conversion and returns -9, even though
            ' the send itself reported success.
            m_CalNoticeBefore = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command CF follows the same three-digit pattern as KL. The field is reset to 0 before
    ''' sending.
    ''' </summary>
    Friend Overrides Function CalibrationAirTime1Read() As Integer
        Try
            m_CalibrationAirTime1 = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CF" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationAirTime1 = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Example: data 45 is sent as "045", and an echoed "045" is stored as 45.
    ''' </summary>
    Friend Overrides Function CalibrationAirTime1Write(ByVal data As Integer) As Integer
        Try
            m_CalibrationAirTime1 = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CF" : Dim lOperator As String = "W" : Dim lData As String = CType(data, String).PadLeft(3, "0"c) : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationAirTime1 = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command CG uses the same three-digit read as CF and CP.
    ''' </summary>
    Friend Overrides Function CalibrationGasTimeRead() As Integer
        Try
            m_CalibrationGasTime = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CG" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationGasTime = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Only the parsed echo updates m_CalibrationGasTime. The data argument itself is never stored.
    ''' </summary>
    Friend Overrides Function CalibrationGasTimeWrite(ByVal data As Integer) As Integer
        Try
            m_CalibrationGasTime = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CG" : Dim lOperator As String = "W" : Dim lData As String = CType(data, String).PadLeft(3, "0"c) : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationGasTime = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command CP works the same way as CalibrationAirTime1Read, with its own field.
    ''' </summary>
    Friend Overrides Function CalibrationAirTime2Read() As Integer
        Try
            m_CalibrationAirTime2 = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CP" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationAirTime2 = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same three-digit padding as the other timing writes, so 120 is sent as "120" and 5 as "005".
    ''' </summary>
    Friend Overrides Function CalibrationAirTime2Write(ByVal data As Integer) As Integer
        Try
            m_CalibrationAirTime2 = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CP" : Dim lOperator As String = "W" : Dim lData As String = CType(data, String).PadLeft(3, "0"c) : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationAirTime2 = CType(lResponse.Substring(10, 3), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' The one character is converted to Integer and stored in a field reset with False. Under
    ''' Visual Basic's Integer-to-Boolean conversion, "0" gives False and any other digit gives
    ''' True.
    ''' </summary>
    Friend Overrides Function CheckAlarmAfterCalibrationRead() As Integer
        Try
            m_CheckAlarmAfterCalibration = False

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CB" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' One-character field. A non-digit throws and the method returns -9, unlike
            ' H2DispRead, which turns anything but "1" into False.
            m_CheckAlarmAfterCalibration = CType(lResponse.Substring(10, 1), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Takes an Integer rather than a Boolean. Sending 2 gives "2", which the conversion on the
    ''' read side also treats as True if echoed back.
    ''' </summary>
    Friend Overrides Function CheckAlarmAfterCalibrationWrite(ByVal data As Integer) As Integer
        Try
            m_CheckAlarmAfterCalibration = False

            m_CommTimeOut = g_Setting.TimeOutA
            ' Sent without padding, so only 0 to 9 fill the one-character field the read side
            ' parses.
            Dim lCmd As String = "CB" : Dim lOperator As String = "W" : Dim lData As String = CType(data, String) : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CheckAlarmAfterCalibration = CType(lResponse.Substring(10, 1), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command CO follows the CB pattern exactly: one digit, converted to Integer, stored in a
    ''' field reset to False.
    ''' </summary>
    Friend Overrides Function CalibrationPrintRead() As Integer
        Try
            m_CalibrationPrint = False

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CO" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationPrint = CType(lResponse.Substring(10, 1), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same unpadded one-digit write as CheckAlarmAfterCalibrationWrite, under command CO.
    ''' </summary>
    Friend Overrides Function CalibrationPrintWrite(ByVal data As Integer) As Integer
        Try
            m_CalibrationPrint = False

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CO" : Dim lOperator As String = "W" : Dim lData As String = CType(data, String) : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_CalibrationPrint = CType(lResponse.Substring(10, 1), Integer)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command HD compares the reply character as text instead of converting it. Only a reply
    ''' shorter than 11 characters can make this parse throw.
    ''' </summary>
    Friend Overrides Function H2DispRead() As Integer
        Try
            m_H2Disp = False

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "HD" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' Only "1" counts as on. Any other character gives False without an error.
            m_H2Disp = IIf(lResponse.Substring(10, 1) = "1", True, False)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' data goes out as its decimal text. If the cradle echoes it unchanged, 1 comes back as True
    ''' and 0 or 2 come back as False.
    ''' </summary>
    Friend Overrides Function H2DispWrite(ByVal data As Integer) As Integer
        Try
            m_H2Disp = False

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "HD" : Dim lOperator As String = "W" : Dim lData As String = CType(data, String) : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_H2Disp = IIf(lResponse.Substring(10, 1) = "1", True, False)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command CX maps the cradle's flag onto m_ManualCal with the meaning swapped in both
    ''' directions.
    ''' </summary>
    Friend Overrides Function ManualCalRead() As Integer
        Try
            ' -1 marks "not read". After a successful call the value is 0 or 1.
            m_ManualCal = -1

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "CX" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' The cradle's flag is inverted: "0" on the wire means ManualCal 1.
            m_ManualCal = IIf(lResponse.Substring(10, 1) = "0", 1, 0)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' In a round trip, data 1 sends "0". If the cradle echoes "0", m_ManualCal becomes 1 again.
    ''' </summary>
    Friend Overrides Function ManualCalWrite(ByVal data As Integer) As Integer
        Try
            m_ManualCal = -1

            m_CommTimeOut = g_Setting.TimeOutA
            ' Inverted on the way out too: 1 sends "0", and every other value, not only 0, sends
            ' "1".
            Dim lCmd As String = "CX" : Dim lOperator As String = "W" : Dim lData As String = IIf(data = 1, "0", "1") : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' Any echoed character other than "0" gives 0, which mirrors how the write sends "1"
            ' for every value except 1.
            m_ManualCal = IIf(lResponse.Substring(10, 1) = "0", 1, 0)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Sends no data and does not parse the reply. Only the status from the send is checked, and no
    ''' field is cached.
    ''' </summary>
    Friend Overrides Function DefaultGasWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "UT" : Dim lOperator As String = "W" : Dim lData As String = "" : Dim lResponse As String = ""
            ' lResponse is filled but never read, so a short or odd reply cannot produce -9 here.
            ' Only an exception during the send can.
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Command TS returns two one-digit values split by a single character.
    ''' </summary>
    Friend Overrides Function DispTimeRead() As Integer
        Try
            m_DispTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "TS" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' The reply holds "d1,d2" from index 10: one digit, a separator at index 11, then one
            ' digit at index 12.
            m_DispTime.Data1 = CInt(lResponse.Substring(10, 1))
            ' The character at index 11 is skipped without a check, so any separator is accepted.
            m_DispTime.Data2 = CInt(lResponse.Substring(12, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function DispTimeWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            m_DispTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            ' Written as "data1,data2", so 3 and 5 give "3,5". A value of 10 or more shifts the
            ' second field, because the read side takes one character for each.
            Dim lCmd As String = "TS" : Dim lOperator As String = "W" : Dim lData As String = CType(data1, String) & "," & CType(data2, String) : Dim lResponse As String = ""
            ' The comma-joined text is sent as one data string. The echo is parsed with the same
            ' fixed offsets as DispTimeRead.
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            m_DispTime.Data1 = CInt(lResponse.Substring(10, 1))
            m_DispTime.Data2 = CInt(lResponse.Substring(12, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Private Function Cmd2Ip(ByVal data As String) As String
        Dim lData As String = ""
        Try
            Dim lSplit As Array = Split(data, ",")
            lData = lSplit(0).ToString.PadLeft(3, "0"c) & "." & lSplit(1).ToString.PadLeft(3, "0"c) & "." & lSplit(2).ToString.PadLeft(3, "0"c) & "." & lSplit(3).ToString.PadLeft(3, "0"c)
        Catch ex As Exception
            ' The error is logged at RELEASE level and not rethrown, so control falls through and
            ' returns lData unchanged.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return lData
    End Function
    Private Function Ip2Cmd(ByVal data As String) As String
        Dim lData As String = ""
        Try
            Dim lSplit As Array = Split(data, ".")
            lData = CType(lSplit(0), String).PadLeft(3, "0"c) & "," & CType(lSplit(1), String).PadLeft(3, "0"c) & "," & CType(lSplit(2), String).PadLeft(3, "0"c) & "," & CType(lSplit(3), String).PadLeft(3, "0"c)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' The rethrow lets the calling write method reach its own Catch and return -9.
            Throw
        End Try
        Return lData
    End Function
    ''' <summary>
    ''' Command IP sends the address in the cradle's comma form and caches it in dotted form.
    ''' </summary>
    Friend Overrides Function IPaddressRead() As Integer
        Try
            m_IPaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "IP" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            ' Mid is 1-based, so start 11 drops the first 10 characters, the same offset as
            ' Substring(10) elsewhere.
            lResponse = Mid(lResponse, 11)
            ' Drops the last 4 characters after the address. A 29-character reply leaves 19 and
            ' then 15, e.g. "192,168,001,010". If fewer than 4 are left, the length goes negative,
            ' Mid throws and the method returns -9.
            lResponse = Mid(lResponse, 1, Len(lResponse) - 4)
            ' Cmd2Ip does not throw on a malformed field, so this path can return 0 with
            ' m_IPaddress left as the empty string.
            m_IPaddress = Cmd2Ip(lResponse)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same IP command as IPaddressRead, with the address converted to comma form for sending.
    ''' </summary>
    Friend Overrides Function IPaddressWrite(ByVal data As String) As Integer
        Try
            m_IPaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "IP" : Dim lOperator As String = "W" : Dim lResponse As String = ""
            ' Ip2Cmd runs as an argument before the send starts. An address with fewer than four
            ' dot-separated parts therefore returns -9 without any command being sent.
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, Ip2Cmd(data), Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            lResponse = Mid(lResponse, 11)
            lResponse = Mid(lResponse, 1, Len(lResponse) - 4)
            m_IPaddress = Cmd2Ip(lResponse)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command SN is parsed exactly like IP: drop 10 leading characters, drop 4 trailing
    ''' characters, then change commas to dots.
    ''' </summary>
    Friend Overrides Function SubnetmuskRead() As Integer
        Try
            m_Subnetmusk = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "SN" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            lResponse = Mid(lResponse, 11)
            lResponse = Mid(lResponse, 1, Len(lResponse) - 4)
            m_Subnetmusk = Cmd2Ip(lResponse)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' The mask is converted with Ip2Cmd before sending, so it follows the same four-part,
    ''' three-digit padding rules as an address.
    ''' </summary>
    Friend Overrides Function SubnetmuskWrite(ByVal data As String) As Integer
        Try
            m_Subnetmusk = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "SN" : Dim lOperator As String = "W" : Dim lResponse As String = ""
            ' As with IPaddressWrite, a mask that Ip2Cmd cannot split into four parts returns -9
            ' before anything is sent.
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, Ip2Cmd(data), Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            lResponse = Mid(lResponse, 11)
            lResponse = Mid(lResponse, 1, Len(lResponse) - 4)
            m_Subnetmusk = Cmd2Ip(lResponse)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Command GW uses the same address handling as IP and SN, caching the dotted form in
    ''' m_DefaultGateway.
    ''' </summary>
    Friend Overrides Function DefaultGatewayRead() As Integer
        Try
            m_DefaultGateway = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "GW" : Dim lOperator As String = "R" : Dim lData As String = "" : Dim lResponse As String = ""
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, lData, Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            lResponse = Mid(lResponse, 11)
            lResponse = Mid(lResponse, 1, Len(lResponse) - 4)
            m_DefaultGateway = Cmd2Ip(lResponse)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' The gateway is cleared first, converted to comma form, sent, and then refilled from the
    ''' cradle's echo.
    ''' </summary>
    Friend Overrides Function DefaultGatewayWrite(ByVal data As String) As Integer
        Try
            m_DefaultGateway = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim lCmd As String = "GW" : Dim lOperator As String = "W" : Dim lResponse As String = ""
            ' A malformed gateway string makes Ip2Cmd throw before the send, so the result is -9
            ' with m_DefaultGateway still cleared.
            Dim lRet As Integer = MakeCmdStrAndSendCmdStr(lCmd, lOperator, Ip2Cmd(data), Chr(4), lResponse)
            If lRet <> 0 Then Return lRet

            lResponse = Mid(lResponse, 11)
            lResponse = Mid(lResponse, 1, Len(lResponse) - 4)
            ' m_DefaultGateway is refilled from the echo, not from data. If the echo is malformed,
            ' Cmd2Ip yields the empty string and the method still returns 0.
            m_DefaultGateway = Cmd2Ip(lResponse)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

End Class
