' Implements this cradle model's settings exchanges. Each method builds a two-letter command in
' read ("R") or write ("W") mode, or "E" for the inlet sync, and passes it to
' MakeCmdStrAndSendCmdStr. A read and write pair shares one command code and parses the reply into
' the same m_ field, so after a write the field holds the value the device echoes back, not the
' value sent. Every method returns 0 on success, passes on any non-zero code from the send call,
' and returns -9 on an exception, such as a reply too short for the fixed offsets.
' ActualGasOnOffWrite sends only after ActualGasOnOffRead has set m_ActualGasOnOffFunc.
Partial Public Class CradleGX6000
    Inherits BaseCradle

#Region "--- Override Function"

    ''' <summary>
    ''' Reads the bump-test print flag with command BO. The field is cleared first, so any failure
    ''' leaves it False. On success the character at reply offset 10 is converted: "1" gives True
    ''' and "0" gives False, while a non-digit throws and yields -9.
    ''' </summary>
    Friend Overrides Function BumpTestPrintRead() As Integer
        Try
            m_BumpTestPrint = False
            ' Every method sets m_CommTimeOut from g_Setting.TimeOutA before it sends, so each
            ' exchange picks up the current setting.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "BO"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ' resp is read after this call, so the parsing below relies on the call filling it
            ' with the device reply; every method here passes Chr(4) as the fourth argument.
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            ' Offset 10 is zero-based, so this is the eleventh character of the reply.
            m_BumpTestPrint = CBool(CInt(resp.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the flag as decimal text (1 becomes "1"), then stores the flag the device reports back
    ''' rather than data itself.
    ''' </summary>
    Friend Overrides Function BumpTestPrintWrite(ByVal data As Integer) As Integer
        Try
            m_BumpTestPrint = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "BO"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_BumpTestPrint = CBool(CInt(resp.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the language setting with command EJ. Only the single digit at reply offset 10 is
    ''' read.
    ''' </summary>
    Friend Overrides Function LanguageRead() As Integer
        Try
            m_Language = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "EJ"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            ' A reply digit of "3" stores 3; a non-digit character throws and returns -9.
            m_Language = CInt(resp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends data as decimal text and keeps the value the device echoes.
    ''' </summary>
    Friend Overrides Function LanguageWrite(ByVal data As Integer) As Integer
        Try
            m_Language = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "EJ"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_Language = CInt(resp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes six gas slots for inlet idx with one GI command per slot, taking slot i from
    ''' data.GI(i - 1).
    ''' </summary>
    Friend Overrides Function InletWrite(ByVal idx As Integer, ByVal data As BaseCommunication.StructureCommandResponse48) As Integer
        Dim cmd As String
        Dim param As String
        Dim ret As Integer
        Dim resp As String
        Dim rw As String
        Dim i As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "GI"
            rw = "W"
            param = ""
            resp = ""
            For i = 1 To 6
                ' Each slot's parameter starts with the inlet and slot numbers; idx 2, slot 1
                ' gives "2,1,".
                param = CStr(idx) & "," & CStr(i) & ","
                ' A slot whose Name is blank or only spaces is sent as the placeholder
                ' "00,00000,--- ," instead of real values.
                If Trim(data.GI(i - 1).Name) <> "" Then
                    ' DBidx is sent as uppercase hex padded to two digits: 10 becomes "0A" and 255
                    ' becomes "FF"; values above 255 give more digits.
                    param = param & Hex(data.GI(i - 1).DBidx).PadLeft(2, "0"c) & ","
                    param = param & data.GI(i - 1).Concentration & ","
                    param = param & data.GI(i - 1).UnitStr & ","
                Else
                    param &= "00,"
                    param = param & "".PadRight(5, "0"c) & ","
                    param = param & "".PadRight(3, "-"c) & " ,"
                End If
                ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
                ' For inlets above 3, a -3 result ends the loop with success, so the remaining
                ' slots are not sent; for inlets 1 to 3 the same code is returned as a failure.
                If idx > 3 And ret = -3 Then
                    Return 0
                End If
                ' Any other failure stops at the current slot, after the earlier slots have
                ' already been sent.
                If ret <> 0 Then
                    Return ret
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends GI in "E" mode with no parameter and parses nothing from the reply; only the send
    ''' result counts.
    ''' </summary>
    Friend Overrides Function InletSync() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "GI"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "E"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the on/off state of inlet idx with command LU. idx is one-based because it selects
    ''' m_InletOnOff(idx - 1), so idx 0 throws and returns -9.
    ''' </summary>
    Friend Overrides Function InletOnOffRead(ByVal idx As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "LU"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = CStr(idx)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            ' Character 12 of the reply decides the state: "1" gives True, any other digit gives
            ' False, and a non-numeric character throws.
            m_InletOnOff(idx - 1) = CBool(IIf(CDbl(resp.Substring(12, 1)) = 1, True, False))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The parameter is the inlet number and then 1 or 0; inlet 3 switched on sends "3,1".
    ''' </summary>
    Friend Overrides Function InletOnOffWrite(ByVal data As Boolean, ByVal idx As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "LU"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(CStr(idx) & "," & IIf(data, 1, 0))
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            ' Unlike most pairs here, the array entry is not cleared before sending, so a failed
            ' exchange keeps the previous state.
            m_InletOnOff(idx - 1) = CBool(IIf(CDbl(resp.Substring(12, 1)) = 1, True, False))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the actual-gas state of slot idx with command LF and records in m_ActualGasOnOffFunc
    ''' whether the command is available.
    ''' </summary>
    Friend Overrides Function ActualGasOnOffRead(ByVal idx As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "LF"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = CStr(idx)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                ' A -3 result marks the function unavailable; other failures leave the flag as it
                ' was.
                If ret = -3 Then m_ActualGasOnOffFunc = False
                Return ret
            End If
            ' Success marks it available, which ActualGasOnOffWrite checks before sending
            ' anything.
            m_ActualGasOnOffFunc = True
            m_ActualGasOnOff(idx - 1) = CBool(IIf(CDbl(resp.Substring(12, 1)) = 1, True, False))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 without sending while m_ActualGasOnOffFunc is False, so ActualGasOnOffRead must
    ''' succeed first for this call to reach the device.
    ''' </summary>
    Friend Overrides Function ActualGasOnOffWrite(ByVal data As Boolean, ByVal idx As Integer) As Integer
        Dim cmd As String
        Dim count As Integer
        Dim param As String
        Dim ret As Integer
        Dim resp As String
        Dim rw As String
        Try
            If m_ActualGasOnOffFunc Then
                m_CommTimeOut = g_Setting.TimeOutA
                cmd = "LF"
                rw = "W"
                param = CStr(CStr(idx) & "," & IIf(data, 1, 0))
                resp = ""
                count = 0
                ' Sends the same LF write repeatedly. count rises after each successful exchange
                ' and the loop exits at 30, so 30 sends occur unless one fails, which returns its
                ' code at once.
                Do
                    ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
                    If ret <> 0 Then
                        Return ret
                    End If
                    ' The entry is updated from each reply, so it ends with the state reported by
                    ' the last send.
                    m_ActualGasOnOff(idx - 1) = CBool(IIf(CDbl(resp.Substring(12, 1)) = 1, True, False))
                    count += 1
                    If count = 30 Then
                        Exit Do
                    End If
                Loop
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the device clock with command HC: twelve characters from reply offset 10 are converted
    ''' by yyMMddHHmmss2DateTime.
    ''' </summary>
    Friend Overrides Function DateTimeRead() As Integer
        Try
            ' Cleared first so that a failed read does not leave an earlier clock value.
            m_DateTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "HC"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            Dim dateStr As String = resp.Substring(10, 12)
            m_DateTime = yyMMddHHmmss2DateTime(dateStr)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' data is formatted as twelve digits, two each for year, month, day, hour, minute and second,
    ''' so the century is not sent.
    ''' </summary>
    Friend Overrides Function DateTimeWrite(ByVal data As DateTime) As Integer
        Try
            m_DateTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "HC"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = Format(data, "yyMMddHHmmss")
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            ' The stored value comes from the device's reply, not from data.
            Dim dateStr As String = resp.Substring(10, 12)
            m_DateTime = yyMMddHHmmss2DateTime(dateStr)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads with command KL, taking three digits from reply offset 10: "015" gives 15.
    ''' </summary>
    Friend Overrides Function CalNoticeBeforeRead() As Integer
        Try
            m_CalNoticeBefore = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "KL"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalNoticeBefore = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function CalNoticeBeforeWrite(ByVal data As Integer) As Integer
        Try
            m_CalNoticeBefore = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "KL"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            ' Padded to three digits, so 7 becomes "007"; a value above 999 is sent with more
            ' digits, but only three are read back.
            param = CStr(data).PadLeft(3, "0"c)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalNoticeBefore = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Command CF uses the same three-digit reply field as the other calibration time settings.
    ''' </summary>
    Friend Overrides Function CalibrationAirTime1Read() As Integer
        Try
            m_CalibrationAirTime1 = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CF"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationAirTime1 = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends data padded to three digits and stores the three-digit value echoed back.
    ''' </summary>
    Friend Overrides Function CalibrationAirTime1Write(ByVal data As Integer) As Integer
        Try
            m_CalibrationAirTime1 = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CF"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data).PadLeft(3, "0"c)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationAirTime1 = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Command CG, with a three-digit value at reply offset 10.
    ''' </summary>
    Friend Overrides Function CalibrationGasTimeRead() As Integer
        Try
            m_CalibrationGasTime = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CG"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationGasTime = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Uses the same three-digit padding as the other time writes: 30 becomes "030".
    ''' </summary>
    Friend Overrides Function CalibrationGasTimeWrite(ByVal data As Integer) As Integer
        Try
            m_CalibrationGasTime = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CG"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data).PadLeft(3, "0"c)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationGasTime = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Command CP, with a three-digit value at reply offset 10.
    ''' </summary>
    Friend Overrides Function CalibrationAirTime2Read() As Integer
        Try
            m_CalibrationAirTime2 = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CP"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationAirTime2 = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes with three-digit padding and keeps the echoed value.
    ''' </summary>
    Friend Overrides Function CalibrationAirTime2Write(ByVal data As Integer) As Integer
        Try
            m_CalibrationAirTime2 = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CP"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data).PadLeft(3, "0"c)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationAirTime2 = CInt(resp.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Command CB, with a one-digit flag at offset 10: "0" gives False and any other digit gives
    ''' True.
    ''' </summary>
    Friend Overrides Function CheckAlarmAfterCalibrationRead() As Integer
        Try
            m_CheckAlarmAfterCalibration = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CB"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CheckAlarmAfterCalibration = CBool(CInt(resp.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' data is sent unpadded as decimal text and stored from the echoed digit.
    ''' </summary>
    Friend Overrides Function CheckAlarmAfterCalibrationWrite(ByVal data As Integer) As Integer
        Try
            m_CheckAlarmAfterCalibration = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CB"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CheckAlarmAfterCalibration = CBool(CInt(resp.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Command CO, whose flag is parsed the same way as in CheckAlarmAfterCalibrationRead.
    ''' </summary>
    Friend Overrides Function CalibrationPrintRead() As Integer
        Try
            m_CalibrationPrint = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CO"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationPrint = CBool(CInt(resp.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends data as text and stores the echoed flag.
    ''' </summary>
    Friend Overrides Function CalibrationPrintWrite(ByVal data As Integer) As Integer
        Try
            m_CalibrationPrint = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CO"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_CalibrationPrint = CBool(CInt(resp.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends UT in write mode with no parameter and parses nothing from the reply.
    ''' </summary>
    Friend Overrides Function DefaultGasWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "UT"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Command TS; two single digits at reply offsets 10 and 12 fill Data1 and Data2.
    ''' </summary>
    Friend Overrides Function DispTimeRead() As Integer
        Try
            m_DispTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "TS"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "R"
            param = ""
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            ' A reply with "2" at offset 10 and "5" at offset 12 gives Data1 2 and Data2 5.
            m_DispTime.Data1 = CInt(resp.Substring(10, 1))
            m_DispTime.Data2 = CInt(resp.Substring(12, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends both values joined by a comma (2 and 5 give "2,5"), then reads back the echoed pair.
    ''' </summary>
    Friend Overrides Function DispTimeWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            m_DispTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "TS"
            Dim param As String
            Dim ret As Integer
            Dim resp As String
            Dim rw As String = "W"
            param = CStr(data1) & "," & CStr(data2)
            resp = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, rw, param, Chr(4), resp)
            If ret <> 0 Then
                Return ret
            End If
            m_DispTime.Data1 = CInt(resp.Substring(10, 1))
            m_DispTime.Data2 = CInt(resp.Substring(12, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "--- Private Function"

    '******************************************************************************************
    '	Name	:	Cmd2Ip()
    '	Input	:	data	  : String
    '	Return	:	IP address string
    '	Desc.	:	轉換為IP位址
    '******************************************************************************************
    Private Function Cmd2Ip(ByVal data As String) As String

        ' Stays empty and is returned as is when the conversion fails.
        Dim result As String = ""

        Try
            ' Splits the comma-separated text and passes each of the first four parts through CInt
            ' and back, which drops leading zeros: a part "001" becomes "1".
            Dim D_Array As Array = Split(data, ",")
            ' Fewer than four parts, or a non-numeric part, throws here; parts after the fourth
            ' are ignored.
            result = CStr(CInt(D_Array(0))) & "." & CStr(CInt(D_Array(1))) & "." & CStr(CInt(D_Array(2))) & "." & CStr(CInt(D_Array(3)))
        Catch e As Exception
            ' The failure is only logged, and the caller gets the empty string.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, e.Message & vbCrLf & e.StackTrace)
        End Try

        Return result
    End Function

#End Region

End Class
