' Reads and writes cradle settings over a fixed text command protocol, one Read/Write pair per
' setting. Each method resets its cached field, refreshes m_CommTimeOut from g_Setting.TimeOutA,
' and sends a two-letter command with control letter R, W or E through MakeCmdStrAndSendCmdStr,
' which returns the reply in value. Replies are parsed by position, with the payload starting at
' zero-based offset 10. Write methods refresh the cache from the device's reply rather than from
' their argument. A nonzero helper code is passed back unchanged, 0 means success, and any
' exception, including a reply too short for its Substring, becomes -9.
Partial Public Class CradleCX5
    Inherits BaseCradle

#Region "Uni-Direction Function"

    ''' <summary>
    ''' Reads the MAC address text into m_MACaddress; the field stays Nothing unless a long enough
    ''' reply arrives.
    ''' </summary>
    Friend Overrides Function MACaddressRead() As Integer
        Try
            '0x02MAR0215570115
            m_MACaddress = Nothing

            ' The timeout is copied from g_Setting on every call rather than once, so a changed
            ' setting applies from the next command; every method below repeats this step.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MA"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            ' ChrW(4) is the EOT control character that the sample replies in this file end with.
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            ' Returning early leaves m_MACaddress at Nothing, so callers cannot mistake a stale
            ' address for a fresh one.
            If res <> 0 Then
                Return res
            End If

            ' Takes 17 characters starting after the 10-character reply prefix; a reply shorter
            ' than 27 characters throws and ends as -9.
            m_MACaddress = value.Substring(10, 17)
            Return 0
        Catch ex As Exception
            ' Every method here maps any exception to -9, which the helper's own nonzero codes can
            ' be told apart from only if those codes differ.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends data exactly as given, with no padding or length check, so the caller must supply the
    ''' format the device expects.
    ''' </summary>
    Friend Overrides Function MACaddressWrite(ByVal data As String) As Integer
        Try
            '0x02MAW0215570115
            m_MACaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MA"
            Dim res As Integer

            Dim ctrl As String = "W"
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' The cache is filled from the device's reply, not from data, so it holds what the
            ' cradle accepted.
            m_MACaddress = value.Substring(10, 17)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Sends Y1 with control E and no data; the reply content is never examined.
    ''' </summary>
    Friend Overrides Function SlaveSync() As Integer
        Try
            '0x02Y1E;0x0d
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "Y1"
            Dim res As Integer

            Dim ctrl As String = "E"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' Success here means only that the helper returned 0.
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' idx is 1-based; entry idx-1 of m_GasDB receives the parsed record.
    ''' </summary>
    Friend Overrides Function GasDBRead(ByVal idx As Integer) As Integer

        'LOCAL VARIABLES
        Dim parsed As Array

        Try
            ' idx of 0 or past the end of m_GasDB throws here, before anything is sent, and
            ' returns -9.
            m_GasDB(idx - 1) = Nothing

            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmd As String = "DB"
            Dim res As Integer

            Dim ctrl As String = "R"
            ' The index goes out as two hexadecimal digits: idx 9 gives "09", idx 10 gives "0A",
            ' idx 16 gives "10".
            Dim data As String = Hex(idx).PadLeft(2, "0")
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If



            '02DBR00ITM1,Item 1,7<EOT>

            value = Mid(value, 11)
            ' After Mid drops the 10-character prefix, this drops the last 4 characters; a
            ' 40-character reply leaves 26 characters to split. A reply of 14 characters or fewer
            ' makes the length negative and throws.
            value = Mid(value, 1, Len(value) - 4)
            parsed = Split(value, ",")

            ' Only a reply with exactly six comma fields fills the entry; any other count leaves
            ' it cleared while still returning 0.
            If parsed.Length = 6 Then
                m_GasDB(idx - 1).Name = Trim(parsed(0))
                m_GasDB(idx - 1).LongName = Trim(parsed(1))
                ' CSng and CInt throw on non-numeric text, giving -9 after Name and LongName have
                ' already been stored.
                m_GasDB(idx - 1).CalValue = CSng(parsed(2))
                m_GasDB(idx - 1).UnitStr = Trim(parsed(3))
                m_GasDB(idx - 1).UseOrder = CInt(parsed(4))
                m_GasDB(idx - 1).Base = CInt(parsed(5))
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Writes one gas record. Name, LongName, CalValue and UnitStr are sent; UseOrder and Base are
    ''' not.
    ''' </summary>
    Friend Overrides Function GasDBWrite(ByVal data As StructureCommandResponse49) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmd As String = "DB"
            Dim res As Integer

            Dim ctrl As String = "W"
            Dim request As String = ""
            Dim value As String = ""
            ' Fields are right-padded to fixed widths 10, 48, 5 and 4 with commas between, so the
            ' request is at least 70 characters. Name "CO" goes out as "CO" plus 8 spaces.
            ' PadRight never truncates, so longer values widen their field.
            request = data.Name.PadRight(10) + ","
            request += data.LongName.PadRight(48) + ","
            request += data.CalValue.PadRight(5) + ","
            ' The last field has no trailing comma.
            request += data.UnitStr.PadRight(4)
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, request, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' The reply is ignored and m_GasDB is not updated; GasDBRead must be called to see
            ' what the cradle stored.
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads a five-digit field at offset 10 as an integer; a non-numeric field throws and returns
    ''' -9.
    ''' </summary>
    Friend Overrides Function AutoPowerOffTimeRead() As Integer
        Try
            m_AutoPowerOffTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "LC"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoPowerOffTime = CInt(value.Substring(10, 5))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function AutoPowerOffTimeWrite(ByVal data As Integer) As Integer
        Try
            '0x02LCW00060
            m_AutoPowerOffTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "LC"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Zero-padded to five digits, so 60 becomes "00060"; values above 99999 produce six
            ' digits, which are not truncated.
            Dim str_data As String = CStr(data).PadLeft(5, "0")
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' Re-parsed from the reply, so the cache holds the echoed value rather than data.
            m_AutoPowerOffTime = CInt(value.Substring(10, 5))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Same five-digit layout as the LC pair, but under command PO.
    ''' </summary>
    Friend Overrides Function PassPowerOffTimeRead() As Integer

        Try
            m_PassPowerOffTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "PO"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_PassPowerOffTime = CInt(value.Substring(10, 5))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function PassPowerOffTimeWrite(ByVal data As Integer) As Integer
        Try
            m_PassPowerOffTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "PO"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Padded the same way as AutoPowerOffTimeWrite, so 120 becomes "00120".
            Dim str_data As String = CStr(data).PadLeft(5, "0")
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_PassPowerOffTime = CInt(value.Substring(10, 5))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Only the single character at offset 10 is read, so values are limited to one digit.
    ''' </summary>
    Friend Overrides Function AutoDownloadRead() As Integer

        Try
            '0x02DFR0110<EOT>

            m_AutoDownload = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "DF"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoDownload = CInt(value.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function AutoDownloadWrite(ByVal data As Integer) As Integer
        Try
            '0x02DFW01
            m_AutoDownload = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "DF"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Sent without padding; a value of 10 or more sends two characters, but only one is
            ' read back.
            Dim str_data As String = CStr(data)
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoDownload = CInt(value.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function ManualDownloadRead() As Integer
        Try
            '0x02MDR0
            m_ManualDownload = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MD"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' A reply digit of 1 gives True, any other digit gives False, and a non-digit makes
            ' CInt throw, returning -9.
            m_ManualDownload = IIf(CInt(value.Substring(10, 1)) = 1, True, False)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Friend Overrides Function ManualDownloadWrite(ByVal data As Boolean) As Integer
        Try
            m_ManualDownload = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MD"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' IIf returns an Object holding 1 or 0, which converts to "1" or "0" when assigned to
            ' the String.
            Dim str_data As String = IIf(data, 1, 0)
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_ManualDownload = IIf(CInt(value.Substring(10, 1)) = 1, True, False)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Reads a two-digit field at offset 10.
    ''' </summary>
    Friend Overrides Function DownloadCycleRead() As Integer
        Try
            '0x02DCR0120<CR><LF>
            m_DownloadCycle = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "DC"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_DownloadCycle = CInt(value.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Friend Overrides Function DownloadCycleWrite(ByVal data As Integer) As Integer
        Try
            '0x02DCW120<CR><LF>
            m_DownloadCycle = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "DC"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Zero-padded to two digits, so 5 becomes "05"; 100 or more produces three digits
            ' while the reply read takes only two.
            Dim str_data As String = CStr(data).PadLeft(2, "0")
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_DownloadCycle = CInt(value.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' The flag is sent and read as a single digit.
    ''' </summary>
    Friend Overrides Function ClearAfterDownloadRead() As Integer
        Try
            '002DER0<CR><LF>
            m_ClearAfterDownload = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "DE"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' Any nonzero digit counts as True, so 2 reads the same as 1.
            m_ClearAfterDownload = CInt(value.Substring(10, 1)) <> 0
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Friend Overrides Function ClearAfterDownloadWrite(ByVal data As Integer) As Integer
        Try
            '002DEW0<CR><LF>
            m_ClearAfterDownload = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "DE"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Sent unpadded, so the caller must pass a single digit to match the one-character
            ' reply read.
            Dim str_data As String = CStr(data)
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_ClearAfterDownload = CInt(value.Substring(10, 1)) <> 0
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Reads three two-character fields at offsets 10, 13 and 16, each separated by one character.
    ''' </summary>
    Friend Overrides Function ExpiredDateRead() As Integer
        Try
            '0x02CDR05,01,19,20
            m_ExpiredDate = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CD"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' Data1, Data2 and Data3 take the first, second and third fields, the same order in
            ' which ExpiredDateWrite sends year, month and day.
            m_ExpiredDate.Data1 = CInt(value.Substring(10, 2))
            m_ExpiredDate.Data2 = CInt(value.Substring(13, 2))
            m_ExpiredDate.Data3 = CInt(value.Substring(16, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Friend Overrides Function ExpiredDateWrite(ByVal dates As Date) As Integer
        Try
            m_ExpiredDate = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CD"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Sends the last two digits of the year, then month and day zero-padded,
            ' comma-separated; month 3 and day 9 become "03" and "09". This gives the 8-character
            ' layout the reader's offsets assume.
            Dim str_data As String = Right(CStr(dates.Year), 2) + "," + CStr(dates.Month).PadLeft(2, "0") + "," + CStr(dates.Day).PadLeft(2, "0")
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_ExpiredDate.Data1 = CInt(value.Substring(10, 2))
            m_ExpiredDate.Data2 = CInt(value.Substring(13, 2))
            m_ExpiredDate.Data3 = CInt(value.Substring(16, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads a three-digit field at offset 10.
    ''' </summary>
    Friend Overrides Function ExpiredNoticeDayRead() As Integer
        Try
            '0x02CLR010
            m_ExpiredNoticeDay = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CL"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_ExpiredNoticeDay = CInt(value.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function ExpiredNoticeDayWrite(ByVal data As Integer) As Integer
        Try
            m_ExpiredNoticeDay = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CL"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Zero-padded to three digits, so 7 becomes "007"; values over 999 gain a digit that
            ' is not read back.
            Dim str_data As String = CStr(data).PadLeft(3, "0")
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_ExpiredNoticeDay = CInt(value.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' The type is a single digit at offset 10.
    ''' </summary>
    Friend Overrides Function AutoTypeRead() As Integer
        Try
            '0x02ASR0130
            m_AutoType = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AS"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoType = CInt(value.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Friend Overrides Function AutoTypeWrite(ByVal data As Integer) As Integer
        Try
            '0x02ASW06
            m_AutoType = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AS"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Sent unpadded, so only a single-digit value matches the one-character reply read.
            Dim str_data As String = CStr(data)
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoType = CInt(value.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Reads two two-digit fields at offsets 10 and 13, separated by one character.
    ''' </summary>
    Friend Overrides Function AutoTimeRead() As Integer
        Try
            '0x02ATR0120,01
            m_AutoTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AT"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoTime.Data1 = CInt(value.Substring(10, 2))
            m_AutoTime.Data2 = CInt(value.Substring(13, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function AutoTimeWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            '0x02ATW12,12
            m_AutoTime = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AT"
            Dim res As Integer

            Dim ctrl As String = "W"
            ' Each part is zero-padded and joined with a comma, so 5 and 30 become "05,30", which
            ' matches the read offsets.
            Dim str_data As String = CStr(data1).PadLeft(2, "0") + "," + CStr(data2).PadLeft(2, "0")
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, str_data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoTime.Data1 = CInt(value.Substring(10, 2))
            m_AutoTime.Data2 = CInt(value.Substring(13, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Keeps 13 raw characters from offset 10 as a string; the caller must split them.
    ''' </summary>
    Friend Overrides Function AutoWeeklyRead() As Integer
        '0x02AWR0130,0,0,0,1,1,1,1,1,1,1,1,1
        Try
            m_AutoWeekly = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AW"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            m_AutoWeekly = CStr(value.Substring(10, 13))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Sends data verbatim, so its format must already match what AutoWeeklyRead parses back.
    ''' </summary>
    Friend Overrides Function AutoWeeklyWrite(ByVal data As String) As Integer
        '0x02AWW10010001000
        Try
            m_AutoWeekly = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AW"
            Dim res As Integer

            Dim ctrl As String = "W"
            Dim value As String = ""
            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            ' The cache comes from the reply, so a wrongly formatted data shows up here as
            ' whatever the cradle returns.
            m_AutoWeekly = CStr(value.Substring(10, 13))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Unlike the other readers, nothing is cleared first, so a failed exchange leaves the earlier
    ''' m_AutoDate(idx) in place.
    ''' </summary>
    Friend Overrides Function AutoDateRead(ByVal idx As Integer) As Integer
        Dim parsed() As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AD"
            Dim res As Integer

            Dim ctrl As String = "R"
            Dim data As String = ""
            Dim value As String = ""
            ' The index is padded as decimal, unlike GasDBRead's hex: idx 10 gives "10" here.
            data = CStr(idx).PadLeft(2, "0")

            res = MakeCmdStrAndSendCmdStr(cmd, ctrl, data, ChrW(4), value)
            If res <> 0 Then
                Return res
            End If

            '12,31,2010 (12/31/2010)
            value = Mid(value, 11)
            ' Trimmed the same way as in GasDBRead: the 10-character prefix and the last 4
            ' characters are dropped.
            value = Mid(value, 1, Len(value) - 4)
            parsed = Split(value, ",")

            ' Field 0 is skipped, and fields 1 to 3 are joined with "/". A reply with fewer than
            ' four fields throws and returns -9. The array is indexed by idx itself, not idx-1 as
            ' for m_GasDB.
            m_AutoDate(idx) = parsed(1) + "/" + parsed(2) + "/" + parsed(3)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function


#End Region

End Class
