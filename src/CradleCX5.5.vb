' Implements a set of BaseCradle overrides, each as a single command/response exchange with the
' cradle for one device setting. Every method first copies g_Setting.TimeOutA into m_CommTimeOut.
' It then builds a two-letter command code, an "R" or "W" operand and a comma-separated argument
' string, passes them with character code 4 to MakeCmdStrAndSendCmdStr, and slices the returned
' text at fixed character offsets into a cached m_ field. A nonzero exchange result is returned
' unchanged, an exception becomes -9, and 0 means success. Most write methods parse the reply as
' well, so their cache holds what the cradle echoed back rather than the argument that was sent.
Partial Public Class CradleCX5
    Inherits BaseCradle

#Region "2.10	SPAN Value.AutoDateWrite (AD)"
    ''' <summary>
    ''' Sends the date for slot idx and caches the date the cradle reports back in m_AutoDate(idx).
    ''' Any parse failure, such as too few fields in the reply or an idx outside m_AutoDate, is
    ''' caught and returned as -9.
    ''' </summary>
    Friend Overrides Function AutoDateWrite(ByVal data As String, ByVal idx As Integer) As Integer
        Dim arrData As String()
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "AD"
            Dim Operand As String = "W"
            Dim data1 As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            ' Builds the argument as a two-digit slot, a comma, then the slash-separated parts of
            ' data joined by commas instead. For example, idx 3 with data "A/B/C" gives
            ' "03,A,B,C". An idx of 100 or more is not truncated, because PadLeft only pads.
            data1 = idx.ToString.PadLeft(2, "0"c) & "," & Replace(data, "/", ",")

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet

            '4.	Parsing the response data
            ResponseData = Mid(ResponseData, 11)
            ' Mid is one-based, so Mid(...,11) keeps the text from zero-based offset 10, the same
            ' start the Substring-based parsers in this class use. This line then drops the last
            ' four characters, leaving only the comma-separated payload. A reply shorter than 14
            ' characters makes the length negative and is caught as -9.
            ResponseData = Mid(ResponseData, 1, Len(ResponseData) - 4)
            arrData = Split(ResponseData, ",")
            ' Field 0 of the payload is skipped and fields 1 to 3 are rejoined with "/". If the
            ' reply has the same layout as the request, an echoed "03,A,B,C" is cached as "A/B/C".
            m_AutoDate(idx) = arrData(1) & "/" & arrData(2) & "/" & arrData(3)
            '=====================================================
            Return 0
        Catch ex As Exception
            ' Every method in this class maps any exception, including index and conversion errors
            ' while parsing, to -9. Callers can therefore tell a local failure apart from a
            ' nonzero code returned by the exchange.
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.11	AutoDateOnOff Read/Write (AE)"
    ''' <summary>
    ''' Reads the on/off flag for slot idx into m_AutoDateOnOff(idx). The request argument is just
    ''' the two-digit slot number.
    ''' </summary>
    Friend Overrides Function AutoDateOnOffRead(ByVal idx As Integer) As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "AE"
            Dim Operand As String = "R"
            Dim data1 As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            ' Zero-pads the slot to two digits, so idx 5 is sent as "05". The response parser
            ' below depends on this two-character width.
            data1 = idx.ToString.PadLeft(2, "0"c) 'RS232 Cdm

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_AutoDateOnOff(idx) = CInt(ResponseData.Substring(13, 1))

            ' Offset 13 is three characters past the payload start at offset 10. That fits a
            ' two-digit slot echo plus a comma, so the single flag digit follows them. A non-digit
            ' there makes CInt throw and the method returns -9.
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes flag data for slot idx as "NN,data", for example "05,1". The value cached afterwards
    ''' is the digit the cradle echoes at offset 13, not the argument.
    ''' </summary>
    Friend Overrides Function AutoDateOnOffWrite(ByVal data As Integer, ByVal idx As Integer) As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "AE"
            Dim Operand As String = "W"
            Dim data1 As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            ' data is an Integer, so it is concatenated as its decimal text. A value of 10 or more
            ' would be sent whole, but the reply is parsed back as a single digit.
            data1 = idx.ToString.PadLeft(2, "0"c) & "," & data
            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_AutoDateOnOff(idx) = CInt(ResponseData.Substring(13, 1))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

#Region "2.22 Tatch Offset Read/Write (TO)"
    ''' <summary>
    ''' Reads two values into a freshly created m_TatchOffset. Because the instance is replaced
    ''' before the exchange, a failed read leaves a new, unfilled instance and not the previous
    ''' values.
    ''' </summary>
    Friend Overrides Function TatchOffsetRead() As Integer
        Try
            m_TatchOffset = New StructureCommandResponse29

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "TO"
            Dim Operand As String = "R"
            Dim data1 As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_TatchOffset.Data1 = CInt("&H" & ResponseData.Substring(10, 4))
            ' The reply carries two four-digit hex fields at offsets 10 and 15, with a comma at
            ' 14. "&H" makes CInt parse them as hexadecimal, so "00FF" becomes 255.
            m_TatchOffset.Data2 = CInt("&H" & ResponseData.Substring(15, 4))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the two values as four-digit hex separated by a comma, then reloads m_TatchOffset
    ''' from the echoed reply using the same offsets as TatchOffsetRead.
    ''' </summary>
    Friend Overrides Function TatchOffsetWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            m_TatchOffset = New StructureCommandResponse29

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "TO"
            Dim Operand As String = "W"
            ' Hex plus PadLeft gives at least four digits: 300 becomes "12C" and is padded to
            ' "012C". PadLeft never truncates, so a value above 65535 or a negative value produces
            ' more digits and shifts the fixed offsets the reply parser expects.
            Dim arg As String = Hex(data1).PadLeft(4, "0"c) & "," & Hex(data2).PadLeft(4, "0"c)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_TatchOffset.Data1 = CInt("&H" & ResponseData.Substring(10, 4))
            m_TatchOffset.Data2 = CInt("&H" & ResponseData.Substring(15, 4))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

#Region "2.30 Tatch Correct Read (TB)"
    ''' <summary>
    ''' Reads two single-precision values into a new m_TatchCorrect. Each value is sent as eight hex
    ''' characters and decoded by modHexSingle.Hex2Single.
    ''' </summary>
    Friend Overrides Function TatchCorrectRead() As Integer
        Try
            m_TatchCorrect = New StructureCommandResponse47

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "TB"
            Dim Operand As String = "R"
            Dim data1 As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_TatchCorrect.Data1 = modHexSingle.Hex2Single(ResponseData.Substring(10, 8))
            ' The fields sit at offsets 10 to 17 and 19 to 26, with a comma at offset 18. Any
            ' other width in the reply misaligns the second field.
            m_TatchCorrect.Data2 = modHexSingle.Hex2Single(ResponseData.Substring(19, 8))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function

    ''' <summary>
    ''' Encodes both Single arguments with modHexSingle.Single2Hex, joins them with a comma, and
    ''' reparses the echoed reply at the same offsets as the read. Hex2Single reads exactly eight
    ''' characters per field, so the write relies on Single2Hex producing that width.
    ''' </summary>
    Friend Overrides Function TatchCorrectWrite(ByVal data1 As Single, ByVal data2 As Single) As Integer
        Try
            m_TatchCorrect = New StructureCommandResponse47

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "TB"
            Dim Operand As String = "W"
            ' The argument's layout, two hex fields separated by a comma, mirrors the reply layout
            ' parsed below.
            Dim arg As String = modHexSingle.Single2Hex(data1) & "," & modHexSingle.Single2Hex(data2)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_TatchCorrect.Data1 = modHexSingle.Hex2Single(ResponseData.Substring(10, 8))
            m_TatchCorrect.Data2 = modHexSingle.Hex2Single(ResponseData.Substring(19, 8))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

#Region "2.17	Alarm Threshold Read/Write (AL)"
    ''' <summary>
    ''' Reads three four-digit hex values into a new m_AlarmCheckThreshold. The type is the same one
    ''' used for the two-value offset command, here with Data3 filled as well.
    ''' </summary>
    Friend Overrides Function AlarmCheckThresholdRead() As Integer
        Try
            m_AlarmCheckThreshold = New StructureCommandResponse29

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "AL"
            Dim Operand As String = "R"
            Dim data1 As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_AlarmCheckThreshold.Data1 = CInt("&H" & ResponseData.Substring(10, 4))
            m_AlarmCheckThreshold.Data2 = CInt("&H" & ResponseData.Substring(15, 4))
            ' The third field starts at offset 20, after commas at 14 and 19. A reply shorter than
            ' 24 characters throws, and the method returns -9 with Data1 and Data2 already set.
            m_AlarmCheckThreshold.Data3 = CInt("&H" & ResponseData.Substring(20, 4))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends three values as comma-separated four-digit hex and caches the three values echoed
    ''' back.
    ''' </summary>
    Friend Overrides Function AlarmCheckThresholdWrite(ByVal data1 As Integer, ByVal data2 As Integer, ByVal data3 As Integer) As Integer
        Try
            m_AlarmCheckThreshold = New StructureCommandResponse29

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "AL"
            Dim Operand As String = "W"
            ' Example: 1, 16 and 4096 become "0001,0010,1000", which is 14 characters. That
            ' matches the reply offsets 10, 15 and 20 used below.
            Dim Data As String = Hex(data1).PadLeft(4, "0"c) & "," & Hex(data2).PadLeft(4, "0"c) & "," & Hex(data3).PadLeft(4, "0"c)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, Data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_AlarmCheckThreshold.Data1 = CInt("&H" & ResponseData.Substring(10, 4))
            m_AlarmCheckThreshold.Data2 = CInt("&H" & ResponseData.Substring(15, 4))
            m_AlarmCheckThreshold.Data3 = CInt("&H" & ResponseData.Substring(20, 4))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

#Region "2.18	Alarm Check read/write  (DA)"
    ''' <summary>
    ''' Reads the nine values of row dat into the cached table m_AlarmCheckValue. dat must be 0 to
    ''' 99. Any other row throws, either while the row is being cleared or while it is being filled,
    ''' and the method returns -9.
    ''' </summary>
    Friend Overrides Function AlarmCheckValueRead(ByVal dat As Integer) As Integer
        Dim data As String()
        Try
            ' Row dat of the cached array is cleared before the exchange. Nothing from an earlier
            ' read of that row survives this call.
            If m_AlarmCheckValue Is Nothing Then ReDim m_AlarmCheckValue(99, 8)
            For i As Integer = 0 To 8 : m_AlarmCheckValue(dat, i) = 0 : Next

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "DA"
            Dim Operand As String = "R"
            ' The row number is sent as two digits, so row 7 is sent as "07".
            Dim data1 As String = dat.ToString.PadLeft(2, "0"c)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet

            '4.	Parsing the response data from arrData(index)
            ResponseData = Mid(ResponseData, 11)
            ' This strips to the payload in the same way as AutoDateWrite: keep the text from
            ' offset 10, then drop the last four characters.
            ResponseData = Mid(ResponseData, 1, Len(ResponseData) - 4)
            data = Split(ResponseData, ",")
            For i As Integer = 0 To 8
                ' Each of the first nine comma-separated fields is parsed as hex into column i. A
                ' reply with fewer than nine fields throws part way through the loop, which leaves
                ' the earlier columns filled and the later ones at zero.
                m_AlarmCheckValue(dat, i) = CInt("&H" & data(i))
            Next i

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends row dat of the caller's table and caches the row echoed back. data must have a row dat
    ''' and its second dimension sets how many values are sent. Only the first nine echoed fields
    ''' are stored, however.
    ''' </summary>
    Friend Overrides Function AlarmCheckValueWrite(ByVal dat As Integer, ByVal data As Integer(,)) As Integer
        Dim rev As String()
        Try
            If m_AlarmCheckValue Is Nothing Then ReDim m_AlarmCheckValue(99, 8)
            ' The cached row is zeroed before sending. After a failed write it therefore holds
            ' zeros or part of the echo, never the values that were sent.
            For i As Integer = 0 To 8 : m_AlarmCheckValue(dat, i) = 0 : Next

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "DA"
            Dim Operand As String = "W"
            Dim arg As String = ""
            Dim delimiter As String = ""

            ' The delimiter starts empty and becomes "," after the first pass, so commas appear
            ' only between fields. For example, the values 1 and 255 build "0001,00FF".
            For i As Integer = 0 To data.GetUpperBound(1)
                ' Each value is written as at least four hex digits. The argument holds only the
                ' values from row dat; the row number itself is not part of it.
                arg &= delimiter & Hex(data(dat, i)).PadLeft(4, "0"c)
                delimiter = ","
            Next
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet

            '4.	Parsing the response data from arrData(index)
            ResponseData = Mid(ResponseData, 11)
            ResponseData = Mid(ResponseData, 1, Len(ResponseData) - 4)
            rev = Split(ResponseData, ",")
            For i As Integer = 0 To 8
                ' This parses the nine echoed hex fields back into row dat, using the same offsets
                ' and trimming as AlarmCheckValueRead.
                m_AlarmCheckValue(dat, i) = CInt("&H" & rev(i))
            Next i

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

#Region "2.28 DHCP Read/Write (DH)"
    ''' <summary>
    ''' Reads a single-digit setting at reply offset 10 into m_DHCP.
    ''' </summary>
    Friend Overrides Function DHCPRead() As Integer
        Try
            ' m_DHCP is reset to 0 first, so a failed exchange or parse leaves 0 rather than the
            ' previous value. Callers cannot tell that result apart from a real reading of 0.
            m_DHCP = 0

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "DH"
            Dim Operand As String = "R"
            Dim data1 As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data1, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_DHCP = CInt(ResponseData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends data as decimal text, then caches the digit the cradle echoes at offset 10. m_DHCP is
    ''' zeroed beforehand, as in DHCPRead.
    ''' </summary>
    Friend Overrides Function DHCPWrite(ByVal data As Integer) As Integer
        Try
            m_DHCP = 0

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "DH"
            Dim Operand As String = "W"
            Dim arg As String = CStr(data)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_DHCP = CInt(ResponseData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.09	Solenoid On/Off (SV)"
    ''' <summary>
    ''' Sends data as decimal text and ignores the reply content. The only result is the exchange's
    ''' return code, or -9.
    ''' </summary>
    Friend Overrides Function SolenoidWrite(ByVal data As Integer) As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////
            Dim CmdIndex As String = "SV"
            Dim Operand As String = "W"
            Dim arg As String = CStr(data)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.09	Solenoid On/Off >= SV3 (SW)"
    ''' <summary>
    ''' Sends the caller's string unchanged as the argument. m_SolenoidCount is updated from how the
    ''' exchange turns out.
    ''' </summary>
    Friend Overrides Function SV3SolenoidWrite(ByVal data As String) As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////
            Dim CmdIndex As String = "SW"
            Dim Operand As String = "W"
            Dim arg As String = data
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then
                ' An exchange result of -3 sets m_SolenoidCount to 2 before that code is returned.
                ' Any other nonzero code, or an exception, leaves m_SolenoidCount as it was.
                If intRet = -3 Then
                    m_SolenoidCount = 2
                End If
                Return intRet
            End If
            ' On success m_SolenoidCount becomes 6. The reply content is not examined.
            m_SolenoidCount = 6
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.02	Refresh Setting (RS)"
    ''' <summary>
    ''' Returns 0 only when the exchange succeeds and the character at offset 10 is character code
    ''' 6. A successful exchange with any other character there returns 1. A reply too short to
    ''' reach offset 10 throws and returns -9.
    ''' </summary>
    Friend Overrides Function RefreshSetting() As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "RS"
            Dim Operand As String = "W"
            Dim data As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)

            '3.	Return if error
            If intRet <> 0 Then Return intRet

            ' The comparison is with the one-character string Chr(6), so exactly one character at
            ' offset 10 is tested.
            If ResponseData.Substring(10, 1) = Chr(6) Then Return 0

            ' The value 1 is used only by this method. It separates "exchange succeeded but the
            ' reply character was different" from transport errors and -9.
            Return 1
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

#Region "2.23 Fast Bump Read/Write (FB)"
    ''' <summary>
    ''' m_FastBump is set to -1 before the exchange, so a failure leaves -1. A successful read
    ''' stores the single digit at offset 10, which is never negative.
    ''' </summary>
    Friend Overrides Function FastBumpRead() As Integer
        Try
            ' This -1 is what lets a caller detect that the last read or write did not complete.
            m_FastBump = -1
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////
            Dim CmdIndex As String = "FB"
            Dim Operand As String = "R"
            Dim data As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_FastBump = CInt(ResponseData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends data as decimal text and caches the single-digit echo at offset 10. On any failure the
    ''' cache stays at -1.
    ''' </summary>
    Friend Overrides Function FastBumpWrite(ByVal data As Integer) As Integer
        Try
            m_FastBump = -1
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////
            Dim CmdIndex As String = "FB"
            Dim Operand As String = "W"
            Dim arg As String = CStr(data)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_FastBump = CInt(ResponseData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.04	AutoCalPastDue Read/Write (EC)"
    ''' <summary>
    ''' Reads a single-digit setting into m_EC, which is preset to -1 so a failure can be detected.
    ''' </summary>
    Friend Overrides Function AutoCalPastDueRead() As Integer
        Try
            m_EC = -1
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////
            Dim CmdIndex As String = "EC"
            Dim Operand As String = "R"
            Dim arg As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_EC = CInt(ResponseData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes data and then caches the echoed digit. m_EC stays -1 if the exchange, or the parse of
    ''' offset 10, fails.
    ''' </summary>
    Friend Overrides Function AutoCalPastDueWrite(ByVal data As Integer) As Integer
        Try
            m_EC = -1
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////
            Dim CmdIndex As String = "EC"
            Dim Operand As String = "W"
            Dim arg As String = CStr(data)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_EC = CInt(ResponseData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.39	Day Bump Past Due Read/Write (EB)"
    ''' <summary>
    ''' Reads the single digit at offset 10 into m_EB. It is preset to -1 so that a failed call can
    ''' be distinguished from any digit.
    ''' </summary>
    Friend Overrides Function AutoBumpPastDueRead() As Integer
        Try
            m_EB = -1

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "EB"
            Dim Operand As String = "R"
            Dim data As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_EB = CInt(ResponseData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes data as decimal text and caches the echoed digit in m_EB, which is -1 on failure.
    ''' </summary>
    Friend Overrides Function AutoBumpPastDueWrite(ByVal data As Integer) As Integer
        Try
            m_EB = -1

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "EB"
            Dim Operand As String = "W"
            Dim arg As String = CStr(data)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_EB = CInt(ResponseData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.20	Day Bump (AB)"
    ''' <summary>
    ''' Reads a single digit into m_AutoBump. It follows the same -1-on-failure rule as the other
    ''' single-digit settings in this class.
    ''' </summary>
    Friend Overrides Function AutoBumpRead() As Integer
        Try
            m_AutoBump = -1

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "AB"
            Dim Operand As String = "R"
            Dim data As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_AutoBump = CInt(ResponseData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes data and reloads m_AutoBump from the echoed digit. Only one reply character is read,
    ''' so values of 10 or more cannot round-trip.
    ''' </summary>
    Friend Overrides Function AutoBumpWrite(ByVal data As Integer) As Integer
        Try
            m_AutoBump = -1

            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "AB"
            Dim Operand As String = "W"
            Dim arg As String = CStr(data)
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, arg, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_AutoBump = CInt(ResponseData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

#Region "2.14	Password Set Read/Write (MP)"
    ''' <summary>
    ''' Parses a flag digit at offset 10 and a four-character string at offsets 12 to 15 (after a
    ''' comma at 11). Neither cache is reset first, so a failed call keeps the earlier values. A
    ''' reply shorter than 16 characters sets m_PasswordOnOff, then throws while reading the
    ''' password and returns -9.
    ''' </summary>
    Friend Overrides Function PasswordSetRead() As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "MP"
            Dim Operand As String = "R"
            Dim data As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_PasswordOnOff = CInt(ResponseData.Substring(10, 1))
            ' Exactly four characters are taken, whatever the password's real length in the reply.
            m_Password = ResponseData.Substring(12, 4)
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the flag and the password as "flag,password", for example "1,ABCD". Both caches are
    ''' then refreshed from the echo using the same offsets as PasswordSetRead.
    ''' </summary>
    Friend Overrides Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "MP"
            Dim Operand As String = "W"
            ' isOn is an Integer, and & converts it to decimal text. A dat that is not four
            ' characters long is sent whole, but only four characters are read back into
            ' m_Password.
            Dim data As String = isOn & "," & dat
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_PasswordOnOff = CInt(ResponseData.Substring(10, 1))
            m_Password = ResponseData.Substring(12, 4)
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.03	SD Card Status Read (SQ)"
    ''' <summary>
    ''' Reads the single status digit at offset 10 into m_SDcardSts. The field is not reset first,
    ''' so a failed call leaves the previous value.
    ''' </summary>
    Friend Overrides Function SDcardStsRead() As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "SQ"
            Dim Operand As String = "R"
            Dim data As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            '4.	Parsing the response data
            m_SDcardSts = CInt(ResponseData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try
    End Function
#End Region

#Region "2.27	Cradle Power Off (L0)"
    ''' <summary>
    ''' Sends the command with an empty argument and ignores the reply. The result is only the
    ''' exchange's return code, or -9.
    ''' </summary>
    Friend Overrides Function CradlePowerOff() As Integer
        Try
            '//set communication time out///////////////////////////////////////////////////////////////////////////////
            m_CommTimeOut = g_Setting.TimeOutA
            '/////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim CmdIndex As String = "L0"
            Dim Operand As String = "W"
            Dim data As String = ""
            Dim ResponseData As String = ""
            Dim intRet As Integer

            '2.	Send command string, get response data string
            intRet = MakeCmdStrAndSendCmdStr(CmdIndex, Operand, data, Chr(4), ResponseData)
            '3.	Return if error
            If intRet <> 0 Then Return intRet
            Return 0
        Catch ex As Exception
            Return -9   'System Error Return -9
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Exposes m_MailSetting directly. No method in this class reads or writes that field, so the
    ''' property returns whatever was last assigned.
    ''' </summary>
    Public Property MailSetting() As BaseCommunication.StructureCommandResponse51
        Get
            Return m_MailSetting
        End Get
        Set(ByVal value As BaseCommunication.StructureCommandResponse51)
            m_MailSetting = value
        End Set
    End Property

End Class
