' Reads and writes cradle settings over a command-and-response exchange, with one method per
' setting. Each builds a two-letter command with mode R, W or E and sends it through
' MakeCmdStrAndSendCmdStr, with ChrW(4) as the fourth argument. Every method except SlaveSync and
' GasDBWrite first clears its cached field and sets m_CommTimeOut from g_Setting.TimeOutA. On a
' zero return it parses the reply from its eleventh character into that field, so the write
' methods store what the device sends back rather than their argument. A nonzero status is passed
' back unchanged, and any exception becomes -9, leaving the field cleared. Ip2Cmd feeds the three
' address writes.
Imports DockingPC2.General

Partial Public Class CradleGX6000
    Inherits BaseCradle

    Private Function Ip2Cmd(ByVal data As String) As String
        Dim output As String = ""

        Try
            Dim parts As Array = Split(data, ".")
            output = CStr(parts(0)).PadLeft(3, "0") & "," & CStr(parts(1)).PadLeft(3, "0") & "," & CStr(parts(2)).PadLeft(3, "0") & "," & CStr(parts(3)).PadLeft(3, "0")
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Throw
        End Try

        Return output
    End Function

    Friend Overrides Function IPaddressRead() As Integer
        Try
            ' Cleared first so that a failed exchange leaves no stale address behind.
            m_IPaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("IP", "R", "", ChrW(4), sResponse)
            ' A nonzero status is returned before any parsing, so m_IPaddress stays Nothing.
            If iRtn <> 0 Then Return iRtn
            ' Mid is 1-based, so starting at 11 drops the same ten-character header that the
            ' Substring(10, ...) calls below skip; the next line then drops the last four
            ' characters. A reply shorter than fourteen characters gives Mid a negative length,
            ' which throws and makes the method return -9.
            sResponse = Mid(sResponse, 11)
            sResponse = Mid(sResponse, 1, Len(sResponse) - 4)
            m_IPaddress = Cmd2Ip(sResponse)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function IPaddressWrite(ByVal data As String) As Integer
        Try
            m_IPaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' Ip2Cmd is evaluated before the call, so a malformed address throws before anything
            ' is sent and the method returns -9.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("IP", "W", Ip2Cmd(data), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            ' The reply is trimmed as in the read, so the cached address is the device's echo
            ' rather than the argument.
            sResponse = Mid(sResponse, 11)
            sResponse = Mid(sResponse, 1, Len(sResponse) - 4)
            m_IPaddress = Cmd2Ip(sResponse)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function SubnetmuskRead() As Integer
        Try
            m_Subnetmusk = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' Same framing as IPaddressRead, using command SN.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("SN", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            sResponse = Mid(sResponse, 11)
            sResponse = Mid(sResponse, 1, Len(sResponse) - 4)
            m_Subnetmusk = Cmd2Ip(sResponse)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function SubnetmuskWrite(ByVal data As String) As Integer
        Try
            m_Subnetmusk = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' Same as IPaddressWrite: the mask is reformatted by Ip2Cmd and the echoed value is
            ' cached.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("SN", "W", Ip2Cmd(data), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            sResponse = Mid(sResponse, 11)
            sResponse = Mid(sResponse, 1, Len(sResponse) - 4)
            m_Subnetmusk = Cmd2Ip(sResponse)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function DefaultGatewayRead() As Integer
        Try
            m_DefaultGateway = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' Same framing as the address pair, using command GW.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("GW", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            sResponse = Mid(sResponse, 11)
            sResponse = Mid(sResponse, 1, Len(sResponse) - 4)
            m_DefaultGateway = Cmd2Ip(sResponse)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function DefaultGatewayWrite(ByVal data As String) As Integer
        Try
            m_DefaultGateway = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("GW", "W", Ip2Cmd(data), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            sResponse = Mid(sResponse, 11)
            sResponse = Mid(sResponse, 1, Len(sResponse) - 4)
            m_DefaultGateway = Cmd2Ip(sResponse)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function MACaddressRead() As Integer
        Try
            m_MACaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("MA", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn

            ' Takes exactly 17 characters after the header, the length of six two-digit hex groups
            ' with five separators. The trailing characters are not trimmed here because the
            ' length is fixed, and a shorter reply throws and returns -9.
            m_MACaddress = sResponse.Substring(10, 17)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function MACaddressWrite(ByVal data As String) As Integer
        Try
            m_MACaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' The MAC text is sent exactly as given, with no reformatting or check of its length
            ' here.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("MA", "W", data, ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn

            m_MACaddress = sResponse.Substring(10, 17)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function SlaveSync() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' Sends Y1 in mode E with no payload; only the status matters, since the reply is not
            ' parsed and no cached field changes.
            Dim iRtn As Int32 = MakeCmdStrAndSendCmdStr("Y1", "E", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function GasDBRead(ByVal idx As Integer) As Integer
        Try
            ' idx is 1-based. Slot idx-1 is reset first, so idx 0 or an index past the array end
            ' throws here and returns -9 without touching any slot.
            m_GasDB(idx - 1) = New StructureCommandResponse49

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' The index goes out as uppercase hex padded to two digits, so 10 becomes "0A" and 255
            ' "FF"; larger values give more than two digits.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DB", "R", Hex(idx).PadLeft(2, "0"), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            sResponse = Mid(sResponse, 11)
            sResponse = Mid(sResponse, 1, Len(sResponse) - 4)
            Dim Parts As Array = Split(sResponse, ",")
            ' Only a reply with exactly six comma-separated fields is stored. Any other count
            ' leaves the reset slot empty yet still returns 0. A third field that CSng cannot
            ' convert throws and returns -9 after the slot was already reset.
            If Parts.Length = 6 Then
                m_GasDB(idx - 1).Name = Trim(Parts(0))
                m_GasDB(idx - 1).LongName = Trim(Parts(1))
                m_GasDB(idx - 1).CalValue = CSng(Parts(2))
                m_GasDB(idx - 1).UnitStr = Trim(Parts(3))
                ' UseOrder and Base are stored as received, without the Trim applied to the text
                ' fields.
                m_GasDB(idx - 1).UseOrder = Parts(4)
                m_GasDB(idx - 1).Base = Parts(5)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function GasDBWrite(ByVal data As StructureCommandResponse49) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sData As String = ""
            Dim sResponse As String = ""
            ' Builds space-padded fields of 10 for Name, 48 for LongName, 5 for CalValue and 4 for
            ' UnitStr, joined by commas. PadRight never truncates, so a longer value widens its
            ' field. UseOrder and Base are not sent, and the payload carries no slot index.
            sData = data.Name.PadRight(10) & ","
            sData = sData & data.LongName.PadRight(48) & ","
            sData = sData & data.CalValue.PadRight(5) & ","
            sData = sData & data.UnitStr.PadRight(4)
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DB", "W", sData, ChrW(4), sResponse)
            ' The reply is not parsed and m_GasDB is not updated, so GasDBRead is needed to see
            ' what the device stored.
            If iRtn <> 0 Then Return iRtn
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function AutoPowerOffTimeRead() As Integer
        Try
            m_AutoPowerOffTime = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("LC", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            ' Five characters after the header, converted by CInt; a non-numeric reply throws and
            ' returns -9.
            m_AutoPowerOffTime = CInt(sResponse.Substring(10, 5))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function AutoPowerOffTimeWrite(ByVal data As Integer) As Integer
        Try
            m_AutoPowerOffTime = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sResponse As String = ""
            ' Zero-padded to five digits, so 30 becomes "00030"; a wider value goes out unpadded,
            ' and a negative one keeps its sign inside the padding, as "00-30".
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("LC", "W", CStr(data).PadLeft(5, "0"), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            m_AutoPowerOffTime = CInt(sResponse.Substring(10, 5))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function PassPowerOffTimeRead() As Integer
        Try
            m_PassPowerOffTime = 0

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            ' Same five-character framing as the auto power-off pair, using command PO.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("PO", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            m_PassPowerOffTime = CInt(sResponse.Substring(10, 5))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function PassPowerOffTimeWrite(ByVal data As Integer) As Integer
        Try
            m_PassPowerOffTime = 0

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            ' Padded to five digits as in AutoPowerOffTimeWrite, and the echoed value is cached.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("PO", "W", CStr(data).PadLeft(5, "0"), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            m_PassPowerOffTime = CInt(sResponse.Substring(10, 5))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function AutoDownloadRead() As Integer
        Try
            m_AutoDownload = 0

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DF", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            ' The value is a single character after the header, so only 0 to 9 can be read back.
            m_AutoDownload = CInt(sResponse.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function AutoDownloadWrite(ByVal data As Integer) As Integer
        Try
            m_AutoDownload = 0

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            ' CStr without padding, so a value of 10 or more, or a negative one, is sent as
            ' several characters while the reply is read back as one.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DF", "W", CStr(data), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            m_AutoDownload = CInt(sResponse.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function ManualDownloadRead() As Integer
        Try
            m_ManualDownload = False

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("MD", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            ' True only when the digit is exactly 1; any other digit reads as False.
            m_ManualDownload = CBool(IIf(CInt(sResponse.Substring(10, 1)) = 1, True, False))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function ManualDownloadWrite(ByVal data As Boolean) As Integer
        Try
            m_ManualDownload = False

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            ' The Boolean is sent as 1 or 0, matching the digit the read compares against.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("MD", "W", CStr(IIf(data, 1, 0)), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            m_ManualDownload = CBool(IIf(CInt(sResponse.Substring(10, 1)) = 1, True, False))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function DownloadCycleRead() As Integer
        Try
            m_DownloadCycle = 0

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DC", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            ' Two digits after the header, converted by CInt.
            m_DownloadCycle = CInt(sResponse.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function DownloadCycleWrite(ByVal data As Integer) As Integer
        Try
            m_DownloadCycle = 0

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            ' Padded to two digits, so 7 becomes "07".
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DC", "W", CStr(data).PadLeft(2, "0"), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            m_DownloadCycle = CInt(sResponse.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function ClearAfterDownloadRead() As Integer
        Try
            m_ClearAfterDownload = False

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DE", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            ' CBool of the digit makes any nonzero value True, unlike ManualDownloadRead, which
            ' requires exactly 1.
            m_ClearAfterDownload = CBool(CInt(sResponse.Substring(10, 1)))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function ClearAfterDownloadWrite(ByVal data As Integer) As Integer
        Try
            m_ClearAfterDownload = False

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            ' The Integer is sent by CStr without padding, and the echoed digit becomes a Boolean
            ' the same way as in the read.
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("DE", "W", CStr(data), ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            m_ClearAfterDownload = CBool(CInt(sResponse.Substring(10, 1)))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function ExpiredDateRead() As Integer
        Try
            m_ExpiredDate = New StructureCommandResponse29

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("CD", "R", "", ChrW(4), sResponse)

            If iRtn <> 0 Then Return iRtn
            ' Three two-digit values sit at offsets 10, 13 and 16, skipping the comma separators
            ' at 12 and 15, in the same order the write sends them.
            m_ExpiredDate.Data1 = CInt(sResponse.Substring(10, 2))
            m_ExpiredDate.Data2 = CInt(sResponse.Substring(13, 2))
            m_ExpiredDate.Data3 = CInt(sResponse.Substring(16, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function ExpiredDateWrite(ByVal dates As Date) As Integer
        Try
            m_ExpiredDate = New StructureCommandResponse29

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            ' Payload is the last two digits of the year, then month and day padded to two digits,
            ' comma separated, so month 3 is sent as "03".
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(
                "CD",
                "W",
                Right(CStr(dates.Year), 2) & "," & CStr(dates.Month).PadLeft(2, "0") & "," & CStr(dates.Day).PadLeft(2, "0"),
                ChrW(4),
                sResponse)

            If iRtn <> 0 Then Return iRtn
            ' Parsed from the same offsets as ExpiredDateRead, so the cache holds the device's
            ' echo.
            m_ExpiredDate.Data1 = CInt(sResponse.Substring(10, 2))
            m_ExpiredDate.Data2 = CInt(sResponse.Substring(13, 2))
            m_ExpiredDate.Data3 = CInt(sResponse.Substring(16, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function ExpiredNoticeDayRead() As Integer
        Try
            m_ExpiredNoticeDay = 0

            'User Required Comm Port Timeout
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command Mode and Command Name
            Dim sResponse As String = ""
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr("CL", "R", "", ChrW(4), sResponse)
            If iRtn <> 0 Then Return iRtn
            ' Three characters after the header, converted by CInt; a non-numeric reply throws and
            ' returns -9.
            m_ExpiredNoticeDay = CInt(sResponse.Substring(10, 3))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

End Class
