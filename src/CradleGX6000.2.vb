' Speaks a command/reply protocol to the cradle through the inherited helpers
' MakeCmdStrAndSendCmdStr (text) and SendBinReceiveBin (binary), and stores what the replies carry
' in member fields or in the global g_Cradles entries. Every method first sets m_CommTimeOut from
' g_Setting.TimeOutA. It then sends a two-letter command, a mode letter such as R or W, a
' parameter and Chr(&H4). Reply payloads are read from zero-based index 10, and comma-separated
' replies also lose their last four characters before splitting. Methods return 0 on success, pass
' through any nonzero helper code, and turn any exception into -9. Most reset their target field
' first, so a failure leaves a default.
Partial Public Class CradleGX6000
    Inherits BaseCradle


#Region " Method "

#Region " Public Method "


#Region " Master EEPROM "

    ''' <summary>
    ''' Master-EEPROM Read
    ''' </summary>
    ''' <returns>0 = Suc </returns>
    ''' <remarks></remarks>
    Public Overrides Function MasterEEPROMRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "Y1"
            Dim Res As String = "R"
            ' The 270-byte reply buffer holds the ten leading bytes that the copy below skips, the
            ' 256 data bytes and four more, which matches the four trailing characters trimmed
            ' from text replies elsewhere. The same 256 is passed to SendBinReceiveBin as its
            ' count argument.
            Dim Dat As Byte() = New Byte(269) {}

            ' The request payload is this one-element array, holding a single zero byte.
            Dim datNo(0) As Byte
            Dim ErrCode As Integer
            Dim retMsg As String = ""
            ' On a nonzero code m_MasterEEPROM is left untouched, so any earlier image survives a
            ' failed read.
            ErrCode = SendBinReceiveBin(Cmd, Res, datNo, Chr(&H4), Dat, 256)
            If ErrCode <> 0 Then
                Return ErrCode
            End If

            ' ReDim allocates a fresh array with indices 0 to 255 and discards the previous image.
            ' Dat(10) becomes element 0 and Dat(265) becomes element 255.
            ReDim Me.m_MasterEEPROM(255)
            For i As Integer = 0 To 255
                Me.m_MasterEEPROM(i) = Dat(i + 10)

            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Master-EEPROM Write
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function MasterEEPROMWrite(ByVal dat As Byte()) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "Y1"
            Dim Res As String = "W"
            Dim BinData(269) As Byte

            Dim ErrCode As Integer
            Dim retMsg As String = ""
            ' The caller's array is sent as the payload, and its length isn't checked here. The
            ' reply buffer BinData is never inspected, so success depends only on the helper's
            ' return code.
            ErrCode = SendBinReceiveBin(Cmd, Res, dat, Chr(&H4), BinData, 256)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region ' EEPROM


#Region " Command "

    ''' <summary>
    ''' Display PC
    ''' </summary>
    ''' <param name="mode">[In]Display PC's Mode. (True => [A][S]message)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overrides Function PCDisp(ByVal mode As Boolean) As Integer
        Try
            ' The flag is cleared before sending, so any failure (an error code, a missing
            ' acknowledgement or an exception) leaves it False.
            Me.m_PCDisp = False
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "PC"
            Dim Res As String
            ' True selects mode letter S and False selects E. The chosen mode reaches m_PCDisp
            ' only after the device acknowledges it.
            If mode = True Then
                Res = "S"
            Else
                Res = "E"
            End If

            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If

            ' The first payload character, at zero-based index 10, must be the ASCII ACK byte 6,
            ' and anything else returns -5. A reply shorter than 11 characters makes Substring
            ' throw, which yields -9.
            If retMsg.Substring(10, 1) = Chr(6) Then
                If mode = True Then
                    Me.m_PCDisp = True
                Else
                    Me.m_PCDisp = False
                End If
                Return 0
            End If

            Return -5
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads three pass/fail results for channel ch into m_AlarmCheckResult. ch is sent unchanged
    ''' as the parameter.
    ''' </summary>
    Friend Overrides Function getAlarmCheckResult(ByVal ch As String) As Integer
        Try
            Me.m_BumpCal = 0 ' Bumpかcal不明なのでゼロで初期化
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "AY"
            Dim Res As String = "R"
            Dim Par As String = ch

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            ' Mid is one-based, so starting at position 11 drops the first ten characters, and the
            ' next line drops the last four, leaving only the comma-separated body. A body shorter
            ' than four characters makes Len - 4 negative, so Mid throws and the method returns
            ' -9.
            retMsg = Mid(retMsg, 11)
            retMsg = Mid(retMsg, 1, Len(retMsg) - 4)
            ' Field 0 is not used. Fields 1 to 3 map PASS to 1, FAIL to 0 and any other text to
            ' -1, so a body "x,PASS,FAIL,?" gives 1, 0 and -1. With fewer than four fields the
            ' indexing throws and the method returns -9, while any Data fields already assigned
            ' keep their new values.
            Dim str234() As String = Split(retMsg, ",")
            Me.m_AlarmCheckResult.Data1 = CInt(IIf(str234(1) = "PASS", 1, IIf(str234(1) = "FAIL", 0, -1)))
            Me.m_AlarmCheckResult.Data2 = CInt(IIf(str234(2) = "PASS", 1, IIf(str234(2) = "FAIL", 0, -1)))
            Me.m_AlarmCheckResult.Data3 = CInt(IIf(str234(3) = "PASS", 1, IIf(str234(3) = "FAIL", 0, -1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Queries the result for cradle number No, which is one-based. The flag is stored in the
    ''' global g_Cradles(No - 1) entry, not in this instance.
    ''' </summary>
    Friend Overrides Function GetResult(ByVal No As Integer) As Integer
        Try
            g_Cradles(No - 1).m_BumpCal = 0 ' Bumpかcal不明なのでゼロで初期化
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "SX"
            Dim Res As String = "R"
            ' The cradle number is sent as two digits, so 3 becomes "03".
            Dim Par As String = CStr(No).PadLeft(2, "0"c)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            retMsg = Mid(retMsg, 11)
            retMsg = Mid(retMsg, 1, Len(retMsg) - 4)
            Dim str234() As String = Split(retMsg, ",")
            ' Takes the single character at one-based position 67 of the trimmed body, where the
            ' parameterless overload uses position 64. A non-digit there makes CInt throw, and the
            ' entry's m_BumpCal stays at the 0 set above. A body shorter than 67 characters gives
            ' an empty string from Mid, and CInt of that also throws.
            g_Cradles(No - 1).m_BumpCal = CInt(Mid(retMsg, 67, 1))
            Return 0
        Catch ex As Exception
            ' Only the result and detail methods write the exception to the application log before
            ' returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the same query without a cradle number. The flag goes into this instance's m_BumpCal
    ''' and is read from position 64.
    ''' </summary>
    Friend Overrides Function GetResult() As Integer
        Try
            Me.m_BumpCal = 0 ' Bumpかcal不明なのでゼロで初期化
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "SX"
            Dim Res As String = "R"
            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            retMsg = Mid(retMsg, 11)
            retMsg = Mid(retMsg, 1, Len(retMsg) - 4)
            Dim str234() As String = Split(retMsg, ",")
            Me.m_BumpCal = CInt(Mid(retMsg, 64, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the detail record of gas gasno for cradle no, both one-based, into g_Cradles(no -
    ''' 1).BravaniaResult.Gas(gasno - 1).
    ''' </summary>
    Friend Overrides Function GetDetaileResult(ByVal no As Integer, ByVal gasno As Short) As Integer
        Try
            ' All ten text fields, LifeWarning included, are blanked first. A failed or partial
            ' parse therefore leaves empty strings rather than values from an earlier call.
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Name = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Unit = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Concentration = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpResult = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpJudge = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalBefore = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalJudge = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroBefore = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroJudge = ""
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).LifeWarning = ""

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "SY"
            Dim Res As String = "R"
            ' The parameter is the two-digit cradle number, a comma and the unpadded gas number,
            ' so no = 2 and gasno = 3 give "02,3".
            Dim Par As String = CStr(no).PadLeft(2, "0"c) + "," + CStr(gasno)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            retMsg = Mid(retMsg, 11)
            retMsg = Mid(retMsg, 1, Len(retMsg) - 4)
            Dim str234() As String = Split(retMsg, ",")
            ' Fields 2 to 10 are used here. The numeric fields (Concentration, BumpResult,
            ' CalBefore, ZeroBefore) are passed through g_ClsOther.CheckToGasValuePoint together
            ' with that gas's Device.Point.Read.Point entry. The name, unit and judges are stored
            ' as received.
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Name = str234(2)
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Unit = str234(3)
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).Concentration = g_ClsOther.CheckToGasValuePoint(True, str234(4), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpResult = g_ClsOther.CheckToGasValuePoint(True, str234(5), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).BumpJudge = str234(6)
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalBefore = g_ClsOther.CheckToGasValuePoint(True, str234(7), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalJudge = str234(8)
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroBefore = g_ClsOther.CheckToGasValuePoint(True, str234(9), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).ZeroJudge = str234(10)

            ' The optional trailing fields depend on the field count. Exactly 12 fields make field
            ' 11 replace CalBefore, and exactly 13 fields set LifeWarning from field 12 while
            ' CalBefore keeps field 7. With 11 fields neither applies, and LifeWarning stays
            ' blank.
            If str234.Length = 12 Then
                g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).CalBefore = g_ClsOther.CheckToGasValuePoint(True, str234(11), g_Cradles(no - 1).Device.Point.Read.Point(gasno - 1))
            End If
            If str234.Length = 13 Then
                g_Cradles(no - 1).BravaniaResult.Gas(gasno - 1).LifeWarning = str234(12)
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' This overload fills this instance's m_BravaniaResult. LifeWarning is neither cleared nor set
    ''' here.
    ''' </summary>
    Friend Overrides Function GetDetaileResult(ByVal gasno As Short) As Integer
        Try
            ' Writes into this instance's m_BravaniaResult. Clearing first means a failure leaves
            ' these fields blank.
            Me.m_BravaniaResult.Gas(gasno - 1).Name = ""
            Me.m_BravaniaResult.Gas(gasno - 1).Unit = ""
            Me.m_BravaniaResult.Gas(gasno - 1).Concentration = ""
            Me.m_BravaniaResult.Gas(gasno - 1).BumpResult = ""
            Me.m_BravaniaResult.Gas(gasno - 1).BumpJudge = ""
            Me.m_BravaniaResult.Gas(gasno - 1).CalBefore = ""
            Me.m_BravaniaResult.Gas(gasno - 1).CalJudge = ""
            Me.m_BravaniaResult.Gas(gasno - 1).ZeroBefore = ""
            Me.m_BravaniaResult.Gas(gasno - 1).ZeroJudge = ""

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "SY"
            Dim Res As String = "R"
            ' Only the unpadded gas number is sent, so 3 becomes "3".
            Dim Par As String = CStr(gasno)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            retMsg = Mid(retMsg, 11)
            retMsg = Mid(retMsg, 1, Len(retMsg) - 4)
            Dim str234() As String = Split(retMsg, ",")
            ' Indices here sit one lower than in the numbered overload: the name is field 1 and
            ' ZeroJudge is field 9. Nothing past field 9 is read.
            Me.m_BravaniaResult.Gas(gasno - 1).Name = str234(1)
            Me.m_BravaniaResult.Gas(gasno - 1).Unit = str234(2)
            Me.m_BravaniaResult.Gas(gasno - 1).Concentration = g_ClsOther.CheckToGasValuePoint(True, str234(3), Me.Device.Point.Read.Point(gasno - 1))
            Me.m_BravaniaResult.Gas(gasno - 1).BumpResult = g_ClsOther.CheckToGasValuePoint(True, str234(4), Me.Device.Point.Read.Point(gasno - 1))
            Me.m_BravaniaResult.Gas(gasno - 1).BumpJudge = str234(5)
            Me.m_BravaniaResult.Gas(gasno - 1).CalBefore = g_ClsOther.CheckToGasValuePoint(True, str234(6), Me.Device.Point.Read.Point(gasno - 1))
            Me.m_BravaniaResult.Gas(gasno - 1).CalJudge = str234(7)
            Me.m_BravaniaResult.Gas(gasno - 1).ZeroBefore = g_ClsOther.CheckToGasValuePoint(True, str234(8), Me.Device.Point.Read.Point(gasno - 1))
            Me.m_BravaniaResult.Gas(gasno - 1).ZeroJudge = str234(9)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads a three-digit setting with command BF into m_BumpTestAirTime1. The same read/write
    ''' pattern repeats for BG, BP and BL below.
    ''' </summary>
    Friend Overrides Function BumpTestAirTime1Read() As Integer
        Try
            Me.m_BumpTestAirTime1 = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BF"
            Dim Res As String = "R"
            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If

            ' Three characters are read from zero-based index 10, so "045" becomes 45. A
            ' non-numeric or short payload throws and leaves the 0 set above.
            Me.m_BumpTestAirTime1 = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other write methods, this one doesn't zero its field first, so on failure the
    ''' previous value remains.
    ''' </summary>
    Friend Overrides Function BumpTestAirTime1Write(ByVal data As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BF"
            Dim Res As String = "W"
            ' The value is padded to at least three digits, so 5 becomes "005". Larger values keep
            ' all their digits, since PadLeft never truncates.
            Dim Par As String = CStr(data).PadLeft(3, "0"c)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            ' The field is set from the value the reply echoes, not from data, so it holds what
            ' the device reports.
            Me.m_BumpTestAirTime1 = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Reads the three-digit BG setting into m_BumpTestGasTime, in the same reply layout as BF.
    ''' </summary>
    Friend Overrides Function BumpTestGasTimeRead() As Integer
        Try
            Me.m_BumpTestGasTime = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BG"
            Dim Res As String = "R"
            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            Me.m_BumpTestGasTime = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function BumpTestGasTimeWrite(ByVal data As Integer) As Integer
        Try
            ' The field is zeroed first, so a failed write leaves 0 rather than the old setting.
            Me.m_BumpTestGasTime = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BG"
            Dim Res As String = "W"
            Dim Par As String = CStr(data).PadLeft(3, "0"c)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If

            ' The field takes the echoed value from the reply, not the requested one.
            Me.m_BumpTestGasTime = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the three-digit BP setting into m_BumpTestAirTime2.
    ''' </summary>
    Friend Overrides Function BumpTestAirTime2Read() As Integer
        Try
            Me.m_BumpTestAirTime2 = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BP"
            Dim Res As String = "R"
            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            Me.m_BumpTestAirTime2 = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function BumpTestAirTime2Write(ByVal data As Integer) As Integer
        Try
            ' Zeroed before sending, so a failure leaves 0.
            Me.m_BumpTestAirTime2 = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "BP"
            Dim Res As String = "W"
            Dim Par As String = CStr(data).PadLeft(3, "0"c)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            Me.m_BumpTestAirTime2 = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the three-digit BL setting into m_BumpTestThreshold, from the same index-10 position.
    ''' </summary>
    Friend Overrides Function BumpTestThresholdRead() As Integer
        Try
            Me.m_BumpTestThreshold = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "BL"
            Dim Res As String = "R"
            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            Me.m_BumpTestThreshold = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function BumpTestThresholdWrite(ByVal data As Integer) As Integer
        Try
            ' Zeroed before sending, so a failure leaves 0 instead of the earlier threshold.
            Me.m_BumpTestThreshold = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BL"
            Dim Res As String = "W"
            Dim Par As String = CStr(data).PadLeft(3, "0"c)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            Me.m_BumpTestThreshold = CInt(retMsg.Substring(10, 3))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads a one-character setting with command BC. Unlike the three-digit settings, its write
    ''' parameter is sent without padding.
    ''' </summary>
    Friend Overrides Function BumpTestFail2CalRead() As Integer
        Try
            Me.m_BumpTestFail2Cal = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BC"
            Dim Res As String = "R"
            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If

            ' A single digit is read, so "1" becomes 1. A non-digit throws and leaves 0.
            Me.m_BumpTestFail2Cal = CInt(retMsg.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function BumpTestFail2CalWrite(ByVal data As Integer) As Integer
        Try
            Me.m_BumpTestFail2Cal = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BC"
            Dim Res As String = "W"
            ' The value is sent unpadded, so 1 becomes "1".
            Dim Par As String = CStr(data)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            Me.m_BumpTestFail2Cal = CInt(retMsg.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the BB flag into m_CheckAlarmAfterBumpTest.
    ''' </summary>
    Friend Overrides Function CheckAlarmAfterBumpTestRead() As Integer
        Try
            Me.m_CheckAlarmAfterBumpTest = False
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "BB"
            Dim Res As String = "R"
            Dim Par As String = ""

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            ' The digit goes through CInt and then CBool, so "0" gives False and any other digit
            ' gives True. A non-digit throws and leaves the flag False.
            Me.m_CheckAlarmAfterBumpTest = CBool(CInt(retMsg.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Overrides Function CheckAlarmAfterBumpTestWrite(ByVal data As Integer) As Integer
        Try
            Me.m_CheckAlarmAfterBumpTest = False
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "BB"
            Dim Res As String = "W"
            Dim Par As String = CStr(data)

            Dim retMsg As String = ""
            Dim ErrCode As Integer
            ErrCode = MakeCmdStrAndSendCmdStr(Cmd, Res, Par, Chr(&H4), retMsg)
            If ErrCode <> 0 Then
                Return ErrCode
            End If
            ' The same conversion is applied to the digit echoed in the write reply, so the flag
            ' shows what the device reports.
            Me.m_CheckAlarmAfterBumpTest = CBool(CInt(retMsg.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


#End Region ' Command

#End Region ' Public Method


#Region " Private Method "

#End Region 'Private Method Cmd

#End Region 'Method

End Class
