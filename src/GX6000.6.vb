' Reads and writes device settings for the GX6000 by exchanging command/reply strings with the
' device, one method per setting. Each method first sets m_CommTimeOut from g_Setting.TimeOutA,
' then passes a two-letter command, "R" or "W", and a data string to MakeCmdStrAndSendCmdStr, and
' parses the reply into the matching member's Read value. Reply payloads are taken from zero-based
' index 10 of receivedDat. Most writes resend until the reply echoes the sent data. Return codes
' are 0 for success, the nonzero code from MakeCmdStrAndSendCmdStr passed through unchanged, -5
' when echo retries run out, and -9 for any exception, including a reply too short to slice.
Option Strict Off
Option Explicit On

Partial Public Class GX6000
    Inherits BaseDevice

    ' 放置BumpRun頻率讀出
    Public Overrides Function BumpIntervalRead() As Integer
        Try
            ' Cleared first so Read stays 0 if the send fails, an exception occurs, or the reply
            ' carries Chr(6) in place of data.
            m_BumpInterval.Read = 0

            ' The timeout is set on each call because m_CommTimeOut is shared by every method in
            ' this class and must hold TimeOutA before MakeCmdStrAndSendCmdStr runs.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :BK
            Dim sendDat As String     '數値
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "BK"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            ' A read sends an empty data string, and the full reply comes back in receivedDat
            ' through the ByRef argument.
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            ' Chr(6) is the ASCII ACK control character; when it takes the first payload position,
            ' Read is left at 0. Otherwise four hex digits follow, so for example "003C" gives
            ' CInt("&H003C") = 60.
            If receivedDat.Substring(10, 1) <> Chr(6) Then
                m_BumpInterval.Read = CInt("&H" & receivedDat.Substring(10, 4))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置BumpRun頻率寫入
    Public Overrides Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :BK
            Dim sendDat As String     '數値
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            Dim retryCount As Integer

            sendCmd = "BK"
            cmd = "W"
            ' The interval goes out as at least four uppercase hex digits, so 30 becomes "1E" and
            ' is padded to "001E", which matches the four characters the read side parses.
            sendDat = Hex(calibrationPeriod).PadLeft(4, "0"c)
            receivedDat = ""
            ' retryCount starts at 1 and is checked only after a mismatch, so the data is sent
            ' MaxRetry + 1 times at most. With MaxRetry = 3, four sends are made, and after the
            ' fourth mismatch retryCount is 4 > 3, so the method returns -5.
            retryCount = 1
            Do
                rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
                If rc <> 0 Then
                    Return rc
                End If
                ' The write counts as accepted only when the reply repeats the sent data at the
                ' payload position; a communication error inside the loop returns immediately
                ' without another retry.
                If sendDat = receivedDat.Substring(10, sendDat.Length) Then
                    Exit Do
                End If
                If retryCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                retryCount += 1
            Loop

            ' No Chr(6) check is needed here because the echo just matched sendDat, so Read takes
            ' the value the device returned.
            m_BumpInterval.Read = CInt("&H" & receivedDat.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置BumpRun頻率指示設定読出
    Public Overrides Function BumpPeriodCheckMethodRead() As Integer
        Try
            m_BumpPeriodCheckMethod.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String ' 編集中命令
            Dim sendDat As String      ' 编集中数值
            Dim receivedDat As String  ' 接收数据
            Dim rc As Integer

            sendCmd = "BL"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            If receivedDat.Substring(10, 1) <> Chr(6) Then
                ' The payload is one decimal character. Trim turns a blank character into "", and
                ' CInt("") throws, so the method returns -9 and Read stays 0.
                m_BumpPeriodCheckMethod.Read = CInt(receivedDat.Substring(10, 1).Trim)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置BumpRun頻率指示設定寫入
    Public Overrides Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String ' 編集中命令
            Dim sendDat As String      ' 编集中数值
            Dim receivedDat As String  ' 接收数据
            Dim rc As Integer
            Dim retryCount As Integer

            sendCmd = "BL"
            cmd = "W"
            ' The method is sent as a decimal string, such as 2 becoming "2". The read-back below
            ' parses only one character, so only values 0 to 9 are reflected in Read whole.
            sendDat = CStr(checkMethod)
            receivedDat = ""
            retryCount = 1
            Do
                rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
                If rc <> 0 Then
                    Return rc
                End If
                If sendDat = receivedDat.Substring(10, sendDat.Length) Then
                    Exit Do
                End If
                If retryCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                retryCount += 1
            Loop

            ' Read is refreshed from the verified reply rather than from checkMethod, so it holds
            ' what the device reported.
            m_BumpPeriodCheckMethod.Read = CInt(receivedDat.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置LastBump值読出
    Public Overrides Function LastBumpRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim arr() As String
            Dim sendCmd As String '命令 :BO
            Dim sendDat As String     '編集中数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            Dim i As Integer
            Dim dat As String

            ' Unlike the other reads, m_LastBump.Read is not cleared first, so on failure it keeps
            ' the values from the previous successful read.
            sendCmd = "BO"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            ' Mid is one-based, so position 11 is the same character as Substring index 10; this
            ' drops the 10-character header.
            receivedDat = Mid(receivedDat, 11)
            ' The last four characters of the reply are dropped before splitting, so they never
            ' reach the last field.
            receivedDat = Mid(receivedDat, 1, Len(receivedDat) - 4)

            ' Each of the first SensorCmdCount fields is a fixed-width record: characters 0 to 11
            ' are a yyMMddHHmmss timestamp, 12 to 16 are the before value, and 17 to 21 are the
            ' after value. The reply must contain at least SensorCmdCount + 2 fields, or the
            ' indexing below throws and the method returns -9 with some sensors already filled.
            arr = Split(receivedDat, ",")
            For i = 1 To SensorCmdCount
                dat = arr(i - 1).Substring(0, 12)
                m_LastBump.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(dat)

                dat = arr(i - 1).Substring(12, 5)
                ' CSng parses with the current culture, so a five-character value such as "020.9"
                ' depends on that culture's decimal separator.
                m_LastBump.Read.Before(i - 1) = CSng(dat)

                dat = arr(i - 1).Substring(17, 5)
                m_LastBump.Read.After(i - 1) = CSng(dat)
            Next

            ' The two fields after the sensor records each carry a pair of letter flags, first for
            ' before and second for after. An "L" sets the matching flag at index 4 or 5, and any
            ' other character clears it.
            dat = Mid(arr(SensorCmdCount), 1, 1)
            m_LastBump.Read.BeforeIsLo(4) = IIf(dat = "L", True, False)
            dat = Mid(arr(SensorCmdCount), 2, 1)
            m_LastBump.Read.AfterIsLo(4) = IIf(dat = "L", True, False)
            dat = Mid(arr(SensorCmdCount + 1), 1, 1)
            m_LastBump.Read.BeforeIsLo(5) = IIf(dat = "L", True, False)
            dat = Mid(arr(SensorCmdCount + 1), 2, 1)
            m_LastBump.Read.AfterIsLo(5) = IIf(dat = "L", True, False)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ' 放置BumpRun功能読出
    Public Overrides Function BumpFuncRead() As Integer
        Try
            m_BumpFunc.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :BV
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "BV"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If

            ' Only the first payload character is parsed, as one hex digit, so Read ranges from 0
            ' to 15. No Chr(6) check is made, and a non-hex character throws, which returns -9.
            m_BumpFunc.Read = CInt("&H" & receivedDat.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置BumpRun功能寫入
    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :BV
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "BV"
            cmd = "W"
            ' The value is sent as unpadded hex with no echo check or retry, so a single send
            ' decides the result.
            sendDat = Hex(dat)
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If

            ' Read comes from the first reply character only, so a value of 16 or more, which
            ' takes two hex digits, is not reflected whole.
            m_BumpFunc.Read = CInt("&H" & receivedDat.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 執行BumpRun
    Public Overrides Function BumpExec() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :D1
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            Dim i As Integer

            sendCmd = "D1"
            cmd = "W"
            sendDat = ""
            receivedDat = ""
            ' Running the test is a write with an empty data string; the reply carries the results
            ' for every sensor.
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If

            ' Reply layout for sensor i: the judge digit sits at 10 + (i - 1), the result at 16 +
            ' (i - 1) * 12, and the test value 6 characters later, each 5 characters wide. For i =
            ' 1 that is result 16 to 20 and test 22 to 26; for i = 2 it is result 28 to 32 and
            ' test 34 to 38.
            For i = 1 To SensorCmdCount
                m_BumpResult.Read.judge(i - 1) = CInt(receivedDat.Substring(10 + (i - 1), 1))
                m_BumpResult.Read.result(i - 1) = CSngComma(receivedDat.Substring(16 + (i - 1) * 12, 5))
                m_BumpResult.Read.test(i - 1) = CSngComma(receivedDat.Substring(22 + (i - 1) * 12, 5))
                ' The execution timestamp is read from the same fixed offset 76 on each pass, so
                ' every sensor gets the same date.
                m_BumpResult.Read.execDate(i - 1) = yyMMddHHmmss2DateTime(receivedDat.Substring(76, 12))
            Next

            Return 0
        Catch ex As Exception
            ' This is the only method here that logs the exception, writing its message and stack
            ' trace in RELEASE mode before returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the AF setting as one hex digit from the first payload character, with no Chr(6)
    ''' check, so Read ranges from 0 to 15.
    ''' </summary>
    Public Function AlarmFunctionRead() As Integer
        Try
            m_AlarmFunction.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String ' 命令 :AF
            Dim sendDat As String     ' 数値
            Dim receivedDat As String ' 接收数据
            Dim rc As Integer

            sendCmd = "AF"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If

            m_AlarmFunction.Read = CInt("&H" & receivedDat.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function AlarmFunctionWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String ' 命令 :AF
            Dim sendDat As String     '書込み数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "AF"
            cmd = "W"
            ' Like BumpFuncWrite, this sends unpadded hex once with no echo verification, then
            ' stores the first reply character as the new Read.
            sendDat = Hex(dat)
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If

            m_AlarmFunction.Read = CInt("&H" & receivedDat.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function AlarmPointDispRead() As Integer

    End Function
    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
    End Function

    ''' <summary>
    ''' m_SPENo.Read is not reset here, so a failed call leaves the previous value in place.
    ''' </summary>
    Public Function SPENoRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :BS
            Dim sendDat As String     '编集中数值
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "BS"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If

            ' The payload is a fixed 10-character field, and Trim removes padding, so "AB12      "
            ' is stored as "AB12".
            m_SPENo.Read = receivedDat.Substring(10, 10).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function PressureOffsetRead() As Integer
        Try
            m_PressureOffset.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :HF
            Dim sendDat As String     '编集中数值
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "HF"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If

            Dim dat As String
            ' The two-character hex field is trimmed first so that a blank field leaves Read at 0
            ' instead of failing the hex parse; for example "1A" gives 26.
            dat = receivedDat.Substring(10, 2).Trim
            If dat <> "" Then
                m_PressureOffset.Read = CInt("&H" & dat)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ' 放置確認Beep演奏読出
    Public Overrides Function ConfirmationBeepRead() As Integer
        Try
            m_ConfirmationBeep.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :XB
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "XB"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            ' The payload has the form "flag,hh": the flag is at index 10, a comma at 11, and the
            ' hex tune at 12 to 13. Read takes the tune only when the flag is "1" and is otherwise
            ' 0.
            If receivedDat.Substring(10, 1) <> Chr(6) Then
                If receivedDat.Substring(10, 1) = "1" Then
                    m_ConfirmationBeep.Read = CInt("&H" & receivedDat.Substring(12, 2))
                Else
                    m_ConfirmationBeep.Read = 0
                End If
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置確認Beep演奏寫入
    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :XB
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            Dim retryCount As Integer

            sendCmd = "XB"
            cmd = "W"
            ' For example, typ = 10 is sent as "1,0A" and typ = 0 as "0,00". The echo check
            ' therefore compares four reply characters, the same layout the read parses.
            sendDat = IIf(typ > 0, "1", "0") & "," & Hex(typ).PadLeft(2, "0"c)
            receivedDat = ""
            retryCount = 1
            Do
                rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
                If rc <> 0 Then
                    Return rc
                End If
                If sendDat = receivedDat.Substring(10, sendDat.Length) Then
                    Exit Do
                End If
                If retryCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                retryCount += 1
            Loop

            ' This applies the same flag and hex parsing as ConfirmationBeepRead, so Read mirrors
            ' the device's echoed setting.
            If receivedDat.Substring(10, 1) <> Chr(6) Then
                If receivedDat.Substring(10, 1) = "1" Then
                    m_ConfirmationBeep.Read = CInt("&H" & receivedDat.Substring(12, 2))
                Else
                    m_ConfirmationBeep.Read = 0
                End If
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置LBMode読出
    Public Overrides Function LBModeRead() As Integer
        Try
            ' All four fields are cleared so that a failed or short reply does not leave a mix of
            ' old and new values.
            m_LBMode.Data1 = 0
            m_LBMode.Data2 = 0
            m_LBMode.Data3 = 0
            m_LBMode.Data4 = 0


            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim arr() As String
            Dim sendCmd As String '命令 :WB
            Dim sendDat As String     '编集中数值
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "WB"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            ' The header is stripped and the four trailing characters dropped, the same way as in
            ' LastBumpRead.
            receivedDat = Mid(receivedDat, 11)
            receivedDat = Mid(receivedDat, 1, Len(receivedDat) - 4)

            ' The reply is expected to hold four comma-separated hex fields in the order Inert,
            ' LBMenu, BarTime, LeakBuzzer. With fewer fields, the missing index throws and the
            ' method returns -9 after the earlier fields are assigned.
            arr = Split(receivedDat, ",")
            m_LBMode.Data1 = CInt("&H" & arr(0))
            m_LBMode.Data2 = CInt("&H" & arr(1))
            m_LBMode.Data3 = CInt("&H" & arr(2))
            m_LBMode.Data4 = CInt("&H" & arr(3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置LBMode寫入
    Public Overrides Function LBModeWrite(ByVal Inert As Integer, ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim arr() As String
            Dim sendCmd As String '命令 :WB
            Dim sendDat As String     '编集中数值
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            Dim retryCount As Integer

            sendCmd = "WB"
            cmd = "W"
            ' Only BarTime is forced to two hex digits, so 5 goes out as "05" and 30 as "1E".
            ' Values above 255 keep only the low two digits, so 256 is sent as "00". The other
            ' three fields are sent unpadded.
            sendDat = Hex(Inert) & "," & Hex(LBMenu) & "," & Right("0" & Hex(BarTime), 2) & "," & Hex(LeakBuzzer)     '数値
            receivedDat = ""
            retryCount = 1
            Do
                rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
                If rc <> 0 Then
                    Return rc
                End If
                If sendDat = receivedDat.Substring(10, sendDat.Length) Then
                    Exit Do
                End If
                If retryCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                retryCount += 1
            Loop

            ' The verified echo is parsed the same way as in LBModeRead, so Data1 to Data4 reflect
            ' what the device returned.
            receivedDat = Mid(receivedDat, 11)
            receivedDat = Mid(receivedDat, 1, Len(receivedDat) - 4)

            arr = Split(receivedDat, ",")
            m_LBMode.Data1 = CInt("&H" & arr(0))
            m_LBMode.Data2 = CInt("&H" & arr(1))
            m_LBMode.Data3 = CInt("&H" & arr(2))
            m_LBMode.Data4 = CInt("&H" & arr(3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置Launch/BreakON/OFF読出
    Public Overrides Function LaunchBreakOnOffRead() As Integer
        Try
            m_LaunchBreakOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :XL
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "XL"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            If receivedDat.Substring(10, 1) <> Chr(6) Then
                ' One decimal character is parsed. A non-digit other than Chr(6) makes CInt throw,
                ' so the method returns -9 with Read at 0.
                m_LaunchBreakOnOff.Read = CInt(receivedDat.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置Launch/BreakON/OFF寫入
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :XL
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            Dim retryCount As Integer

            sendCmd = "XL"
            cmd = "W"
            ' isOn goes out in decimal, and the read-back parses one character, so only 0 to 9
            ' round-trip.
            sendDat = CStr(isOn)
            receivedDat = ""
            retryCount = 1
            Do
                rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
                If rc <> 0 Then
                    Return rc
                End If
                If sendDat = receivedDat.Substring(10, sendDat.Length) Then
                    Exit Do
                End If
                If retryCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                retryCount += 1
            Loop
            m_LaunchBreakOnOff.Read = CInt(receivedDat.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置Alarm Silence ON/OFF読出
    Public Overrides Function AlarmSilenceOnOffRead() As Integer
        Try
            m_AlarmSilenceOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :XA
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer

            sendCmd = "XA"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            If receivedDat.Substring(10, 1) <> Chr(6) Then
                m_AlarmSilenceOnOff.Read = CInt(receivedDat.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置Alarm Silence ON/OFF寫入
    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            ' Unlike LaunchBreakOnOffWrite, this write clears Read first, so any failure leaves
            ' Read at 0 instead of the previous value.
            m_AlarmSilenceOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String
            Dim sendCmd As String '命令 :XA
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            Dim retryCount As Integer

            sendCmd = "XA"
            cmd = "W"
            sendDat = CStr(isOn)
            receivedDat = ""
            retryCount = 1
            Do
                rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
                If rc <> 0 Then
                    Return rc
                End If
                If sendDat = receivedDat.Substring(10, sendDat.Length) Then
                    Exit Do
                End If
                If retryCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                retryCount += 1
            Loop
            ' Read is set from the echoed character once it matches what was sent.
            m_AlarmSilenceOnOff.Read = CInt(receivedDat.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' 放置ID画面表示ON/OFF読出
    Public Overrides Function IDVisibleOnOffRead() As Integer
        Try
            m_IDVisibleOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String
            Dim sendCmd As String '命令 :XI
            Dim sendDat As String     '数値
            Dim receivedDat As String '接收数据
            Dim rc As Integer
            sendCmd = "XI"
            cmd = "R"
            sendDat = ""
            receivedDat = ""
            rc = MakeCmdStrAndSendCmdStr(sendCmd, cmd, sendDat, Chr(4), receivedDat, 19)
            If rc <> 0 Then
                Return rc
            End If
            ' This follows the same single-digit pattern as the other ON/OFF reads: Chr(6) leaves
            ' Read at 0, and otherwise the digit becomes Read.
            If receivedDat.Substring(10, 1) <> Chr(6) Then
                m_IDVisibleOnOff.Read = CInt(receivedDat.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
End Class
