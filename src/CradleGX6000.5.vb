' Reads and writes a cradle's stored settings through short two-letter commands, and keeps the
' device's answer in member fields that callers read afterwards. Each method takes its timeout
' from the global setting's TimeOutA and builds a request from a command code, an "R" or "W"
' operation and a data string. MakeCmdStrAndSendCmdStr sends the request and fills a response
' string, and the method then cuts fixed-position fields out of that response, starting at
' character index 10. Most methods clear their field before sending, so after a failure the field
' holds the cleared value rather than an earlier reading. A non-zero result from the send is
' passed back unchanged, and any exception, such as a response too short to cut or a field that
' will not convert, returns -9.
Partial Public Class CradleGX6000
    Inherits BaseCradle

    Friend Overrides Function ExpiredNoticeDayWrite(ByVal data As Integer) As Integer
        Try
            ' Cleared first so a failed exchange does not leave an earlier value behind; it is
            ' only refilled from the device's reply.
            m_ExpiredNoticeDay = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "CL"
            Dim strOpr As String = "W"
            ' The day count is zero-padded to three digits, e.g. 7 becomes "007" and 45 becomes
            ' "045"; a value of 1000 or more stays four digits long, because PadLeft never
            ' shortens.
            Dim strData As String = CStr(data).PadLeft(3, "0"c)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' Reads back the three-digit value the device echoes, not the argument, so the field
            ' shows what the device actually stored.
            m_ExpiredNoticeDay = CInt(strRes.Substring(10, 3))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoTypeRead() As Integer
        Try
            m_AutoType = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AS"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' Takes a single digit at index 10, so only values 0 to 9 can be shown; a non-digit
            ' makes CInt throw, which returns -9.
            m_AutoType = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoTypeWrite(ByVal data As Integer) As Integer
        Try
            m_AutoType = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AS"
            Dim strOpr As String = "W"
            ' Sent without padding, so the device is expected to take a single digit here.
            Dim strData As String = CStr(data)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_AutoType = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoTimeRead() As Integer
        Try
            m_AutoTime = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AT"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' The reply holds two two-digit fields at indexes 10-11 and 13-14, with the separator
            ' at 12, e.g. "08,30" gives Data1 = 8 and Data2 = 30.
            m_AutoTime.Data1 = CInt(strRes.Substring(10, 2))
            m_AutoTime.Data2 = CInt(strRes.Substring(13, 2))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoTimeWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            m_AutoTime = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AT"
            Dim strOpr As String = "W"
            ' Each part is padded to two digits and joined by a comma, so 8 and 5 are sent as
            ' "08,05", which matches the layout the read parses.
            Dim strData As String = CStr(data1).PadLeft(2, "0"c) & "," & CStr(data2).PadLeft(2, "0"c)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_AutoTime.Data1 = CInt(strRes.Substring(10, 2))
            m_AutoTime.Data2 = CInt(strRes.Substring(13, 2))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoWeeklyRead() As Integer
        Try
            m_AutoWeekly = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AW"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' Keeps the 13 characters that follow the header as a raw string, without interpreting
            ' them.
            m_AutoWeekly = strRes.Substring(10, 13)

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoWeeklyWrite(ByVal data As String) As Integer
        Try
            m_AutoWeekly = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AW"
            Dim strOpr As String = "W"
            Dim strRes As String = ""
            ' The caller's string is sent exactly as given, so it must already be in the
            ' 13-character form the read returns.
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, data, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_AutoWeekly = strRes.Substring(10, 13)

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoDateRead(ByVal idx As Integer) As Integer
        Dim strRes() As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AD"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes1 As String = ""
            Dim lngRtn As Integer

            ' The slot index is sent as two digits, e.g. 3 becomes "03"; m_AutoDate is indexed by
            ' the same idx below, so idx must lie within that array's bounds or the method returns
            ' -9.
            strData = CStr(idx).PadLeft(2, "0"c)
            lngRtn = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes1)
            If lngRtn <> 0 Then Return lngRtn

            ' Mid is 1-based, so starting at 11 keeps everything from index 10 onward, the same
            ' position the Substring calls use; the next line then drops the last four characters
            ' of the reply.
            strRes1 = Mid(strRes1, 11)
            strRes1 = Mid(strRes1, 1, Len(strRes1) - 4)
            ' Element 0 of the split is the echoed slot index and elements 1 to 3 are the date
            ' parts, so a payload "03,A,B,C" is stored as "A/B/C"; fewer than four parts throws
            ' and returns -9.
            strRes = Split(strRes1, ",")
            m_AutoDate(idx) = strRes(1) & "/" & strRes(2) & "/" & strRes(3)

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoDateWrite(ByVal data As String, ByVal idx As Integer) As Integer
        Dim strRes() As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AD"
            Dim strOpr As String = "W"
            Dim strData As String = ""
            Dim strRes1 As String = ""
            Dim lngRtn As Integer

            ' Turns a slash-separated date into comma-separated fields after the slot index, e.g.
            ' idx 3 and "A/B/C" give "03,A,B,C", the same layout AutoDateRead parses.
            strData = CStr(idx).PadLeft(2, "0"c) & "," & Replace(data, "/", ",")
            lngRtn = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes1)
            If lngRtn <> 0 Then Return lngRtn

            ' Parsed the same way as in AutoDateRead, so the cached date comes from the device's
            ' echo.
            strRes1 = Mid(strRes1, 11)
            strRes1 = Mid(strRes1, 1, Len(strRes1) - 4)
            strRes = Split(strRes1, ",")
            m_AutoDate(idx) = strRes(1) & "/" & strRes(2) & "/" & strRes(3)

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoDateOnOffRead(ByVal idx As Integer) As Integer
        Try

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AE"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""

            strData = CStr(idx).PadLeft(2, "0"c)
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' The reply starts with the two-digit slot and a comma, e.g. "03,1", so the one-digit
            ' on/off flag sits at index 13.
            m_AutoDateOnOff(idx) = CInt(strRes.Substring(13, 1))

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoDateOnOffWrite(ByVal data As Integer, ByVal idx As Integer) As Integer
        Try

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AE"
            Dim strOpr As String = "W"
            Dim strData As String = ""
            Dim strRes As String = ""

            ' Sends the slot and the flag as "idx,flag", e.g. slot 2 and flag 1 give "02,1"; the
            ' flag is not padded, so it is expected to be one digit.
            strData = CStr(idx).PadLeft(2, "0"c) & "," & CStr(data)
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_AutoDateOnOff(idx) = CInt(strRes.Substring(13, 1))

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function TatchOffsetRead() As Integer
        Try
            m_TatchOffset = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "TO"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' Each value is four hex digits read as a number through the "&H" prefix, e.g. "012C"
            ' becomes 300; the second field starts at index 15, after the comma at 14.
            m_TatchOffset.Data1 = CInt("&H" & strRes.Substring(10, 4))
            m_TatchOffset.Data2 = CInt("&H" & strRes.Substring(15, 4))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function TatchOffsetWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            m_TatchOffset = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "TO"
            Dim strOpr As String = "W"
            ' Hex gives uppercase digits that are padded to four, e.g. 300 becomes "012C" and 5
            ' becomes "0005", so the pair matches the read layout.
            Dim strData As String = Hex(data1).PadLeft(4, "0"c) & "," & Hex(data2).PadLeft(4, "0"c)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_TatchOffset.Data1 = CInt("&H" & strRes.Substring(10, 4))
            m_TatchOffset.Data2 = CInt("&H" & strRes.Substring(15, 4))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function TatchCorrectRead() As Integer
        Try
            m_TatchCorrect = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "TB"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' Each value arrives as eight hex characters that Hex2Single turns into a Single; the
            ' fields sit at indexes 10-17 and 19-26, with a comma at 18.
            m_TatchCorrect.Data1 = Hex2Single(strRes.Substring(10, 8))
            m_TatchCorrect.Data2 = Hex2Single(strRes.Substring(19, 8))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function TatchCorrectWrite(ByVal data1 As Single, ByVal data2 As Single) As Integer
        Try
            m_TatchCorrect = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "TB"
            Dim strOpr As String = "W"
            ' Single2Hex encodes each value the way Hex2Single decodes it, and the two are joined
            ' by a comma to fit the 8+1+8 layout read back below.
            Dim strData As String = Single2Hex(data1) & "," & Single2Hex(data2)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_TatchCorrect.Data1 = Hex2Single(strRes.Substring(10, 8))
            m_TatchCorrect.Data2 = Hex2Single(strRes.Substring(19, 8))

            Return 0
        Catch ex As Exception

            Return -9
        End Try

    End Function

    Friend Overrides Function AlarmCheckThresholdRead() As Integer
        Try
            m_AlarmCheckThreshold = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AL"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' Three four-digit hex fields at indexes 10, 15 and 20, each five characters apart
            ' because of the comma.
            m_AlarmCheckThreshold.Data1 = CInt("&H" & strRes.Substring(10, 4))
            m_AlarmCheckThreshold.Data2 = CInt("&H" & strRes.Substring(15, 4))
            m_AlarmCheckThreshold.Data3 = CInt("&H" & strRes.Substring(20, 4))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AlarmCheckThresholdWrite(ByVal data1 As Integer, ByVal data2 As Integer, ByVal data3 As Integer) As Integer
        Try
            m_AlarmCheckThreshold = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "AL"
            Dim strOpr As String = "W"
            ' Builds "XXXX,XXXX,XXXX" from the three thresholds, e.g. 16, 255 and 4096 give
            ' "0010,00FF,1000".
            Dim strData As String = Hex(data1).PadLeft(4, "0"c) & "," & Hex(data2).PadLeft(4, "0"c) & "," & Hex(data3).PadLeft(4, "0"c)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_AlarmCheckThreshold.Data1 = CInt("&H" & strRes.Substring(10, 4))
            m_AlarmCheckThreshold.Data2 = CInt("&H" & strRes.Substring(15, 4))
            m_AlarmCheckThreshold.Data3 = CInt("&H" & strRes.Substring(20, 4))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AlarmCheckValueRead(ByVal dat As Integer) As Integer
        Try
            ' The table is created on first use with 100 rows (0 to 99) of 9 values (0 to 8), and
            ' the row for dat is zeroed before the request; a dat outside 0 to 99 throws and
            ' returns -9.
            If m_AlarmCheckValue Is Nothing Then ReDim m_AlarmCheckValue(99, 8)
            For i As Integer = 0 To m_AlarmCheckValue.GetUpperBound(1)
                m_AlarmCheckValue(dat, i) = 0
            Next
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "DA"
            Dim strOpr As String = "R"
            ' Selects the row by a two-digit number, e.g. 7 becomes "07".
            Dim strData As String = CStr(dat).PadLeft(2, "0"c)
            Dim strRes1 As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes1)
            If lngRtn <> 0 Then Return lngRtn

            strRes1 = Mid(strRes1, 11)
            strRes1 = Mid(strRes1, 1, Len(strRes1) - 4)
            ' The reply body, without its last four characters, splits on commas into hex strings.
            Dim strRes() As String = Split(strRes1, ",")

            ' Exactly nine fields are expected; if there are fewer, strRes(i) throws, so the row
            ' stays zeroed from the point it stopped and the method returns -9.
            For i As Integer = 0 To 8
                m_AlarmCheckValue(dat, i) = CInt("&H" & strRes(i))
            Next

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AlarmCheckValueWrite(ByVal dat As Integer, ByVal data(,) As Integer) As Integer
        Try
            ' Allocates and zeroes the row in the same way as AlarmCheckValueRead, so the cache
            ' reflects only what this exchange returns.
            If m_AlarmCheckValue Is Nothing Then ReDim m_AlarmCheckValue(99, 8)
            For i As Integer = 0 To m_AlarmCheckValue.GetUpperBound(1)
                m_AlarmCheckValue(dat, i) = 0
            Next
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "DA"
            Dim strOpr As String = "W"
            Dim strData As String = ""
            Dim strSep As String = ""
            Dim strRes1 As String = ""
            Dim lngRtn As Integer
            ' Joins row dat of the caller's table as four-digit hex values with commas between
            ' them, using every column of its second dimension, e.g. {1, 300} gives "0001,012C".
            For i As Integer = 0 To data.GetUpperBound(1)
                strData &= strSep & Hex(data(dat, i)).PadLeft(4, "0"c)
                strSep = ","
            Next

            strRes1 = ""
            lngRtn = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes1)
            If lngRtn <> 0 Then Return lngRtn

            strRes1 = Mid(strRes1, 11)
            strRes1 = Mid(strRes1, 1, Len(strRes1) - 4)
            Dim strRes() As String = Split(strRes1, ",")

            ' The cache is refilled from the nine hex fields the device echoes, not from the
            ' caller's table.
            For i As Integer = 0 To 8
                m_AlarmCheckValue(dat, i) = CInt("&H" & strRes(i))
            Next

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function DHCPRead() As Integer
        Try
            m_DHCP = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "DH"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' One digit at index 10 holds the setting; the field stays 0 if the exchange fails.
            m_DHCP = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function DHCPWrite(ByVal data As Integer) As Integer
        Try
            m_DHCP = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "DH"
            Dim strOpr As String = "W"
            ' Sent unpadded as one digit, matching the one-character field read back below.
            Dim strData As String = CStr(data)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_DHCP = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Only the send result matters here: the reply is not parsed and no field is updated.
    ''' </summary>
    Friend Overrides Function SolenoidWrite(ByVal data As Integer) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "SV"
            Dim strOpr As String = "W"
            Dim strData As String = CStr(data)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function SV3SolenoidWrite(ByVal data As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "SW"
            Dim strOpr As String = "W"
            Dim strData As String = data
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then
                ' A -3 from the send is taken to mean a three-solenoid cradle, while success means
                ' six; any other failure leaves m_SolenoidCount as it was.
                If lngRtn = -3 Then m_SolenoidCount = 3
                Return lngRtn
            End If
            ' Set only after the exchange succeeds, so this is the only path that records six.
            m_SolenoidCount = 6
            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function RefreshSetting() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "RS"
            Dim strOpr As String = "W"
            Dim strData As String = ""
            Dim strRes As String = ""
            ' Sends a write with no data and only checks the reply for an acknowledgement.
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' The character at index 10 is compared with Chr(6), the ASCII ACK control character;
            ' any other character returns 1, which tells a rejected request apart from a failed
            ' exchange (non-zero from the send, or -9).
            If strRes.Substring(10, 1) = Chr(6) Then
                Return 0
            Else
                Return 1
            End If
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function FastBumpRead() As Integer
        Try
            ' -1 marks "not read yet" here, unlike the 0 used by the DHCP and type fields, so a
            ' caller can tell a failed read from a device value of 0.
            m_FastBump = -1
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "FB"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            ' One digit at index 10; the device's echo replaces the -1 marker only when the
            ' exchange and the conversion both succeed.
            m_FastBump = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function FastBumpWrite(ByVal data As Integer) As Integer
        Try
            m_FastBump = -1
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "FB"
            Dim strOpr As String = "W"
            Dim strData As String = CStr(data)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_FastBump = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoCalPastDueRead() As Integer
        Try
            ' Uses -1 as its marker, as the fast bump methods do, so a failed exchange cannot be
            ' mistaken for a stored 0.
            m_EC = -1
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "EC"
            Dim strOpr As String = "R"
            Dim strData As String = ""
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_EC = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function

    Friend Overrides Function AutoCalPastDueWrite(ByVal data As Integer) As Integer
        Try
            m_EC = -1
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim strCmd As String = "EC"
            Dim strOpr As String = "W"
            ' Sent as a single unpadded digit, and the echoed digit at index 10 is what ends up in
            ' m_EC.
            Dim strData As String = CStr(data)
            Dim strRes As String = ""
            Dim lngRtn As Integer = MakeCmdStrAndSendCmdStr(strCmd, strOpr, strData, Chr(4), strRes)
            If lngRtn <> 0 Then Return lngRtn

            m_EC = CInt(strRes.Substring(10, 1))

            Return 0
        Catch ex As Exception

            Return -9
        End Try
    End Function


End Class
