Imports DockingPC2.BaseCommunication
Imports DockingPC2.General

Partial Public Class CradleCX5
    Inherits BaseCradle

    ''' <summary>
    ''' BRAVANIA 결과를 상세히 읽는다.
    ''' </summary>
    ''' <param name="no">크레임받침 번호</param>
    ''' <returns>int</returns>
    Friend Overrides Function GetDetaileResult(ByVal no As Integer, ByVal gasno As Short) As Integer

        Dim arr() As String
        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            '검지결과를 초기화
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Name = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Unit = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Concentration = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpResult = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpJudge = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalBefore = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalJudge = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroBefore = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroJudge = ""

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "SY"
            rec = "R"
            ' Example: no = 3, gasno = 2 gives "03,2". Both no and gasno are 1-based, and 0
            ' makes the array index throw, so -9 is returned.
            para = CType(no, String).PadLeft(2, "0"c) & "," & gasno
            ' A reply shorter than 14 characters makes the CRLF trim pass a negative length to
            ' Mid. Mid throws, and -9 is returned.
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret

            'Remove the first 10 characters so we only have the response data
            data = Mid(data, 11)
            'Remove CRLF
            data = Mid(data, 1, Len(data) - 4)

            'Response data is ASCII Character
            arr = Split(data, ",")

            ' Every field sits one position later than in the single-argument overload, so
            ' arr(2) here matches arr(1) there. With fewer than 11 fields the next index
            ' throws and -9 is returned, and the fields set before the failing index stay
            ' filled.
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Name = arr(2)
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Unit = arr(3)
            ' Numeric values are formatted with this gas's Point value from the device
            ' settings. Name, unit and the judge fields are kept as raw text.
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Concentration = g_ClsOther.CheckToGasValuePoint(True, arr(4), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpResult = g_ClsOther.CheckToGasValuePoint(True, arr(5), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpJudge = arr(6)
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalBefore = g_ClsOther.CheckToGasValuePoint(True, arr(7), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalJudge = arr(8)
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroBefore = g_ClsOther.CheckToGasValuePoint(True, arr(9), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroJudge = arr(10)
            ' A 12th field, when the cradle sends one, replaces the CalBefore value just
            ' parsed from arr(7). Responses with 11 fields keep arr(7), so both lengths must
            ' stay accepted.
            If arr.Length = 12 Then
                g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalBefore = g_ClsOther.CheckToGasValuePoint(True, arr(11), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            End If

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' -9 always means an exception was caught; other nonzero codes come from
            ' MakeCmdStrAndSendCmdStr unchanged. Only these two methods log the exception. The
            ' setting reads and writes return -9 silently.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' BRAVANIA 결과를 상세히 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function GetDetaileResult(ByVal gasno As Short) As Integer

        Dim arr() As String
        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            '검지결과를 초기화
            m_BravaniaResult.Gas(gasno - 1).Name = ""
            m_BravaniaResult.Gas(gasno - 1).Unit = ""
            m_BravaniaResult.Gas(gasno - 1).Concentration = ""
            m_BravaniaResult.Gas(gasno - 1).BumpResult = ""
            m_BravaniaResult.Gas(gasno - 1).BumpJudge = ""
            m_BravaniaResult.Gas(gasno - 1).CalBefore = ""
            m_BravaniaResult.Gas(gasno - 1).CalJudge = ""
            m_BravaniaResult.Gas(gasno - 1).ZeroBefore = ""
            m_BravaniaResult.Gas(gasno - 1).ZeroJudge = ""

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "SY"
            rec = "R"
            ' Only the gas number is sent, unpadded. gasno is 1-based, and 0 makes the index
            ' below throw, so -9 is returned.
            para = gasno
            ' A reply shorter than 14 characters makes the CRLF trim pass a negative length to
            ' Mid. Mid throws, and -9 is returned.
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret

            'Remove the first 10 characters so we only have the response data
            data = Mid(data, 11)
            'Remove CRLF
            data = Mid(data, 1, Len(data) - 4)

            'Response data is ASCII Character
            arr = Split(data, ",")

            ' With fewer than 10 fields the next index throws and -9 is returned, and the
            ' fields set before the failing index stay filled.
            m_BravaniaResult.Gas(gasno - 1).Name = arr(1)
            m_BravaniaResult.Gas(gasno - 1).Unit = arr(2)
            m_BravaniaResult.Gas(gasno - 1).Concentration = g_ClsOther.CheckToGasValuePoint(True, arr(3), Device.Point.Read.Point(gasno - 1))
            m_BravaniaResult.Gas(gasno - 1).BumpResult = g_ClsOther.CheckToGasValuePoint(True, arr(4), Device.Point.Read.Point(gasno - 1))
            m_BravaniaResult.Gas(gasno - 1).BumpJudge = arr(5)
            m_BravaniaResult.Gas(gasno - 1).CalBefore = g_ClsOther.CheckToGasValuePoint(True, arr(6), Device.Point.Read.Point(gasno - 1))
            m_BravaniaResult.Gas(gasno - 1).CalJudge = arr(7)
            m_BravaniaResult.Gas(gasno - 1).ZeroBefore = g_ClsOther.CheckToGasValuePoint(True, arr(8), Device.Point.Read.Point(gasno - 1))
            m_BravaniaResult.Gas(gasno - 1).ZeroJudge = arr(9)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 미테스트 시간(1)을 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestAirTime1Read() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            ' Reset to 0 so a failed read leaves 0 rather than the previous value.
            m_BumpTestAirTime1 = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BF"
            rec = "R"
            para = ""
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The value is the three characters at offset 10 of the raw reply. A short or
            ' non-numeric reply throws, and -9 is returned with the field still 0.
            m_BumpTestAirTime1 = CType(data.Substring(10, 3), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 미테스트 시간(1)을 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestAirTime1Write(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BF"
            rec = "W"
            ' Example: 45 is sent as "045". PadLeft never truncates, so 1000 or more sends
            ' four digits while the reply is still read as three.
            para = CType(data, String).PadLeft(3, "0"c)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)

            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The stored value is what the cradle echoes back, not the argument. It shows the
            ' value the device actually kept.
            m_BumpTestAirTime1 = CType(res.Substring(10, 3), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 테스트 Gas 공급 시간을 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestGasTimeRead() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            m_BumpTestGasTime = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BG"
            rec = "R"
            para = ""
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The value is the three characters at offset 10 of the raw reply. A short or
            ' non-numeric reply throws, and -9 is returned with the field still 0.
            m_BumpTestGasTime = CType(data.Substring(10, 3), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 Gas 테스트 공급 시간을 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestGasTimeWrite(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            m_BumpTestGasTime = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BG"
            rec = "W"
            ' Padded to three digits the same way, so 5 becomes "005".
            para = CType(data, String).PadLeft(3, "0"c)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' Taken from the reply, so the field holds the cradle's value. It stays 0 if the
            ' write fails.
            m_BumpTestGasTime = CType(res.Substring(10, 3), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 버림 미테스트 시간(2)을 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestAirTime2Read() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            m_BumpTestAirTime2 = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BP"
            rec = "R"
            para = ""
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret

            m_BumpTestAirTime2 = CType(data.Substring(10, 3), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 버림 미테스트 Gas 공급 시간(2)을 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestAirTime2Write(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            m_BumpTestAirTime2 = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BP"
            rec = "W"
            ' Padded to three digits, so 5 becomes "005".
            para = CType(data, String).PadLeft(3, "0"c)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret

            ' Taken from the reply, so the field holds the cradle's value. It stays 0 if the
            ' write fails.
            m_BumpTestAirTime2 = CType(res.Substring(10, 3), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 버림 미테스트 임계치를 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestThresholdRead() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            m_BumpTestThreshold = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BL"
            rec = "R"
            para = ""
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The value is the three characters at offset 10 of the raw reply. A short or
            ' non-numeric reply throws, and -9 is returned with the field still 0.
            m_BumpTestThreshold = CType(data.Substring(10, 3), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 버림 미테스트 임계치를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestThresholdWrite(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            m_BumpTestThreshold = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BL"
            rec = "W"
            ' Padded to three digits, so 5 becomes "005".
            para = CType(data, String).PadLeft(3, "0"c)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' Taken from the reply, so the field holds the cradle's value. It stays 0 if the
            ' write fails.
            m_BumpTestThreshold = CType(res.Substring(10, 3), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 테스트 실패시 교정을 수행할지를 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestFail2CalRead() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            m_BumpTestFail2Cal = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BC"
            rec = "R"
            para = ""
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret

            ' Only one character at offset 10 is read, so this setting is a single digit.
            m_BumpTestFail2Cal = CType(data.Substring(10, 1), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 테스트 실패시 교정을 수행할지를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestFail2CalWrite(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            m_BumpTestFail2Cal = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BC"
            rec = "W"
            ' Sent unpadded. A value of 10 or more sends two characters, but only one is read
            ' back.
            para = CType(data, String)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The stored value is the cradle's echoed digit, not the argument.
            m_BumpTestFail2Cal = CType(res.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 버림 테스트 실행후, 알람 상태 확인을 설정할지를 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function CheckAlarmAfterBumpTestRead() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            m_CheckAlarmAfterBumpTest = False

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BB"
            rec = "R"
            para = ""
            data = ""

            'Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)
            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The digit converts through Integer to Boolean: "0" gives False and any other
            ' digit gives True.
            m_CheckAlarmAfterBumpTest = CType(data.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 테스트 실행후, 알람 상태 확인을 설정할지를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function CheckAlarmAfterBumpTestWrite(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            m_CheckAlarmAfterBumpTest = False

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BB"
            rec = "W"
            ' Sent unpadded as the integer's digits. Any nonzero reply digit is then stored as
            ' True.
            para = CType(data, String)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)

            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The digit converts through Integer to Boolean: "0" gives False and any other
            ' digit gives True.
            m_CheckAlarmAfterBumpTest = CType(res.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 테스트 실행후, 출력 여부를 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestPrintRead() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            m_BumpTestPrint = False

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BO"
            rec = "R"
            para = ""
            data = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The digit converts through Integer to Boolean: "0" gives False and any other
            ' digit gives True.
            m_BumpTestPrint = CType(data.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 버림 테스트 실행후, 출력 여부를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function BumpTestPrintWrite(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            m_BumpTestPrint = False

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "BO"
            rec = "W"
            ' Sent unpadded. A value of 10 or more sends two characters, but only one is read
            ' back.
            para = CType(data, String)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)

            'If the command has failed exit
            If ret <> 0 Then Return ret
            m_BumpTestPrint = CType(res.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 메뉴 언어를 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function LanguageRead() As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim data As String
        Dim rec As String

        Try
            m_Language = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "EJ"
            rec = "R"
            para = ""
            data = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), data)

            'If the command has failed exit
            If ret <> 0 Then Return ret

            ' Only one character at offset 10 is read, so the language code is a single digit.
            m_Language = CType(data.Substring(10, 1), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 메뉴 언어를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function LanguageWrite(ByVal data As Integer) As Integer

        Dim cmd As String
        Dim para As String
        Dim ret As Integer
        Dim rec As String
        Dim res As String

        Try
            m_Language = 0

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "EJ"
            rec = "W"
            ' Sent unpadded. A value of 10 or more sends two characters, but only one is read
            ' back.
            para = CType(data, String)
            res = ""

            ' Send the command and parameter and receive the response
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret
            ' The stored code is the cradle's echoed digit, not the argument.
            m_Language = CType(res.Substring(10, 1), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 유입구 정보를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function InletWrite(ByVal idx As Integer, ByVal data As StructureCommandResponse48) As Integer

        Dim cmd As String
        Dim rec As String
        Dim res As String
        Dim ret As Integer
        Dim para As String

        Try

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "GI"
            rec = "W"
            para = ""
            res = ""

            ' Sends one GI write per gas slot 1 to 6. The first failure returns right away,
            ' and the slots already sent stay written in the cradle. data.GI must hold at
            ' least 6 entries, or the loop throws and -9 is returned.
            For i As Integer = 1 To 6

                para = CType(idx, String) & "," & i & ","

                If Trim(data.GI(i - 1).Name) <> "" Then
                    ' Example: idx = 2, slot 3, DBidx = 10, concentration "50.0", unit "ppm"
                    ' gives "2,3,0A,50.0,ppm,". DBidx is sent as two hex digits. Concentration
                    ' and unit go out as stored, with no padding.
                    para += Hex(data.GI(i - 1).DBidx).PadLeft(2, "0"c) & ","
                    para += data.GI(i - 1).Concentration & ","
                    para += data.GI(i - 1).UnitStr & ","
                Else
                    ' An empty or blank name sends the fixed placeholder "00,00000,--- ," for
                    ' the slot, so this slot is cleared rather than skipped. The space before
                    ' the last comma is part of the string.
                    para += "00" & ","
                    para += "".PadRight(5, "0"c) & ","
                    para += "".PadRight(3, "-"c) & " ,"
                End If

                ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)

                'If the command is executed normally, but the value is wrong return OK
                If idx > 3 And ret = -3 Then
                    Return 0
                End If

                'If the command has failed exit
                If ret <> 0 Then Return ret
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 유입구 정보를 동기화 한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function InletSync() As Integer

        Dim cmd As String
        Dim rec As String
        Dim res As String
        Dim ret As Integer
        Dim para As String

        Try

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "GI"
            ' "E" sends no parameters and the reply text is not used. Only the return code
            ' matters.
            rec = "E"
            para = ""
            res = ""

            '  장비로부터 Inlet 정보를 읽는다.
            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 유입구 LOCK 상태를 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function InletOnOffRead(ByVal idx As Integer) As Integer

        Dim cmd As String
        Dim rec As String
        Dim res As String
        Dim ret As Integer
        Dim para As String

        Try

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "LU"
            rec = "R"
            ' idx is 1-based and indexes m_InletOnOff at idx - 1. 0 throws and -9 is returned.
            para = CType(idx, String)
            res = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret

            ' The lock flag is read at offset 12, not 10 as for the single-value settings.
            ' Only "1" gives True and any other digit gives False. A non-numeric character
            ' throws and -9 is returned.
            m_InletOnOff(idx - 1) = IIf(CType(res.Substring(12, 1), Double) = 1, True, False)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 유입구 LOCK 상태를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function InletOnOffWrite(ByVal data As Boolean, ByVal idx As Integer) As Integer

        Dim cmd As String
        Dim rec As String
        Dim res As String
        Dim ret As Integer
        Dim para As String

        Try

            'Time Out시간 설정
            m_CommTimeOut = g_Setting.TimeOutA

            'Build - command and parameter
            cmd = "LU"
            rec = "W"
            ' Example: idx = 2, locked gives "2,1"; unlocked gives "2,0".
            para = idx & "," & IIf(data, 1, 0)
            res = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, rec, para, Chr(4), res)
            'If the command has failed exit
            If ret <> 0 Then Return ret

            ' The stored lock state comes from the cradle's reply, not from the requested
            ' value.
            m_InletOnOff(idx - 1) = IIf(CType(res.Substring(12, 1), Double) = 1, True, False)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' 농도 조정시 그룹 정보를 읽는다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function ActualGasOnOffRead(ByVal idx As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' 농도 조정시 그룹 정보를 설정한다.
    ''' </summary>
    ''' <returns>int</returns>
    Friend Overrides Function ActualGasOnOffWrite(ByVal data As Boolean, ByVal idx As Integer) As Integer
        Return 0
    End Function

End Class
