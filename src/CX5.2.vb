' Reads and writes a set of device settings, each method sending one two-letter command with an
' "R" or "W" flag through MakeCmdStrAndSendCmdStr and parsing the reply starting at zero-based
' character index 10 into a shared m_ field, whose Read member keeps the last value. Every method
' copies g_Setting.TimeOutA into the shared m_CommTimeOut before any exchange. A nonzero status
' from the send routine is returned unchanged, any exception becomes -9, and success is 0. Write
' methods resend until the reply echoes the payload, give up with -5 once the attempt counter
' passes g_Setting.MaxRetry, and then store the echoed value. Per-sensor conversions read the
' current m_Point.Read point settings, so those values shape how gas values are formatted and
' parsed.
Partial Public Class CX5
    Inherits BaseDevice

    ''' <summary>
    ''' Sends AJ with R and an empty payload, then parses two hex digits taken from index 10 of the
    ''' reply by prefixing "&amp;H" for CInt. For example, "1E" becomes 30. A reply shorter than 12
    ''' characters, or digits that are not hex, throw and the method returns -9.
    ''' </summary>
    Public Function AutoResetTimeRead() As Integer
        Try
            ' Cleared before any exchange, so every failure path, including an error status or an
            ' exception, leaves m_AutoResetTime at 0 instead of an earlier value.
            m_AutoResetTime = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "AJ"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            ' The empty strSendCmd is the payload for a read, and the reply is taken from
            ' strBuffer after the call. The Chr(4) argument and the 19 are passed the same way by
            ' every method here.
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            m_AutoResetTime = CInt("&H" & strBuffer.Substring(10, 2))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the AJ value as two hex digits and keeps sending until the device echoes them at
    ''' index 10. It then stores the echoed value, not the argument, in m_AutoResetTime.
    ''' </summary>
    Public Function AutoResetTimeWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            ' Reset first, so that a -5 or -9 result leaves m_AutoResetTime at 0.
            m_AutoResetTime = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String

            strCommand = "AJ"
            strSendData = "W"
            ' Hex gives upper-case digits without a prefix, and PadLeft widens single digits, so
            ' 10 gives "A", which becomes "0A". Values of 16 to 255 already give two digits, for
            ' example 200 gives "C8".
            strChkSend = Hex(intervalTrendCycle).PadLeft(2, "0"c)
            strSendCmd = ""
            ' Attempt counter. It starts at 1 and grows only after a mismatched echo.
            intPos = 1
            'write data
            Do
                ' Send errors end the method immediately with that status. Only a well-formed
                ' reply whose echo differs is retried.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    ' The echo matches when the characters starting at index 10, taken for the
                    ' payload's length, equal the payload exactly, so case and padding must agree.
                    Exit Do
                End If
                ' With MaxRetry = 3, mismatches on attempts 1, 2 and 3 pass this check, and the
                ' fourth mismatch returns -5, giving four sends in all. With MaxRetry = 0, one
                ' mismatched send already returns -5.
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            m_AutoResetTime = CInt("&H" & strSendCmd.Substring(10, 2))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Returns the value cached by TWA_A1HRead or TWA_A1HWrite. Reading the property sends nothing
    ''' to the device.
    ''' </summary>
    Public ReadOnly Property TWA_A1H() As Integer
        Get
            Return m_TWA_A1H
        End Get
    End Property

    ''' <summary>
    ''' Sends AK with R and takes one decimal digit at index 10 of the reply into m_TWA_A1H.
    ''' </summary>
    Public Function TWA_A1HRead() As Integer
        Try
            ' Cleared first, so a non-numeric character at index 10 leaves 0 while the method
            ' still returns 0.
            m_TWA_A1H = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "AK"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            If IsNumeric(strBuffer.Substring(10, 1)) Then
                ' Only a single character is read, so the result is always between 0 and 9.
                m_TWA_A1H = CInt(strBuffer.Substring(10, 1))
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Sends the AK on/off value as its decimal text, retries until it is echoed, and stores the
    ''' echoed digit. m_TWA_A1H is not cleared first, so on failure it keeps its earlier value.
    ''' </summary>
    Public Function TWA_A1HWrite(ByVal onoff As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String

            strCommand = "AK"
            strSendData = "W"
            ' CStr of a negative or multi-digit value is sent as written. The echo check compares
            ' that full length, but only one character is read back afterward.
            strChkSend = CStr(onoff)
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                ' The reply overwrites strSendCmd on every attempt, so after the loop it holds the
                ' matching echo.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            m_TWA_A1H = CInt(strSendCmd.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends AP with R and stores the digit at index 10 of the reply, limited to 0 or 1, in
    ''' m_AlarmPattern.Read.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            ' Cleared first, so a reply whose data character is Chr(6) leaves the value at 0 while
            ' the method still returns 0.
            m_AlarmPattern.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "AP"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            If strBuffer.Substring(10, 1) <> "" & Chr(6) Then
                ' IIf evaluates both branches, so the digit is converted twice either way. Any
                ' value above 1 is clamped, for example "3" gives 1, "0" gives 0 and "1" gives 1.
                ' A non-digit character throws and returns -9.
                m_AlarmPattern.Read = CInt(IIf(CInt(strBuffer.Substring(10, 1)) > 1, 1, CInt(strBuffer.Substring(10, 1))))
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Writes the AP value as its decimal text, retries until it is echoed, and stores the echoed
    ''' digit without the 0-or-1 clamp that the read applies.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String

            strCommand = "AP"
            strSendData = "W"
            ' The echo must reproduce this text exactly, so a value such as 10 needs a
            ' two-character echo to match.
            strChkSend = CStr(isOn)
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            m_AlarmPattern.Read = CInt(strSendCmd.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends AS with R and fills m_STELAlarm.Read.SensorValue with one converted value per
    ''' comma-separated field of the reply.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String
            Dim strData() As String
            Dim intSensor As Integer
            Dim strValue As String

            strCommand = "AS"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            strBuffer = Mid(strBuffer, 11)
            ' Drops the last four characters of what remains, leaving only the comma list. A
            ' remainder shorter than four characters makes the length negative, and Mid then
            ' throws, returning -9.
            strBuffer = Mid(strBuffer, 1, Len(strBuffer) - 4)
            ' Split keeps empty fields. A reply with fewer than SensorCmdCount fields makes the
            ' indexing below throw, returning -9.
            strData = Split(strBuffer, ",")
            ' Field i-1 maps to sensor i-1. After the loop, sensor index 2 is overwritten with
            ' -121 whatever the reply held, so the SensorValue array must have at least three
            ' entries.
            For intSensor = 1 To SensorCmdCount
                strValue = strData(intSensor - 1)
                ' Each field is converted together with that sensor's entry in m_Point.Read.Point,
                ' so the result depends on the point settings currently held.
                m_STELAlarm.Read.SensorValue(intSensor - 1) = g_ClsOther.CheckToGasValuePoint(True, strValue, m_Point.Read.Point(intSensor - 1))
            Next
            'sensor 3
            m_STELAlarm.Read.SensorValue(2) = -121
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Formats SensorCmdCount values into a comma list, retries until the device echoes it exactly,
    ''' and then parses the echo into m_STELAlarm.Read the same way STELAlarmRead parses its reply.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String
            Dim strData() As String
            Dim intSensor As Integer
            Dim strValue As String
            Dim strComma As String
            Dim strSend As String

            strCommand = "AS"
            strSendData = "W"
            strChkSend = ""
            strComma = ""
            ' sensorValue and m_Point.Read.Point must each have at least SensorCmdCount entries,
            ' or the indexing throws and the method returns -9.
            For intSensor = 0 To SensorCmdCount - 1
                strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(intSensor), m_Point.Read.Point(intSensor))
                ' Each field is padded on the left with spaces to at least five characters, and
                ' commas go only between fields. For example, "1.5" and "25" give "  1.5,   25".
                ' Longer text is not cut.
                strChkSend = strChkSend & strComma & strValue.PadLeft(5)
                strComma = ","
            Next
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                ' The whole comma list is the payload, and the echo check compares its full length
                ' starting at index 10.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            strSend = Mid(strSendCmd, 11)
            ' Removes the trailing four characters, leaving the comma list that was just confirmed
            ' to match the payload.
            strSend = Mid(strSend, 1, Len(strSend) - 4)
            ' The fields are the device's echo of the padded values. They are converted back
            ' through the point settings, not copied from sensorValue.
            strData = Split(strSend, ",")
            ' As in the read, index 2 is set to -121 after this loop.
            For intSensor = 1 To SensorCmdCount
                strValue = strData(intSensor - 1)
                m_STELAlarm.Read.SensorValue(intSensor - 1) = g_ClsOther.CheckToGasValuePoint(True, strValue, m_Point.Read.Point(intSensor - 1))
            Next
            'sensor 3
            m_STELAlarm.Read.SensorValue(2) = -121
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends AT with R and stores the digit at index 10 of the reply in m_OxyAlarmType.Read, unless
    ''' that character is Chr(6).
    ''' </summary>
    Public Overrides Function OxyAlarmTypeRead() As Integer
        Try
            ' Cleared first, so an ACK character in the data position leaves 0 while the method
            ' still returns 0.
            m_OxyAlarmType.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "AT"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            If strBuffer.Substring(10, 1) <> "" & Chr(6) Then
                ' No clamping is applied here, so any digit from 0 to 9 is kept as received.
                m_OxyAlarmType.Read = CInt(strBuffer.Substring(10, 1))
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' As in the other methods, a short or non-numeric response returns -9.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        ' Follows the same write-and-echo loop as the other writes, with strRecvData holding the
        ' payload text.
        Try
        m_CommTimeOut = g_Setting.TimeOutA

        Dim strCommand As String 'CMD
        Dim strSendData As String  'R
        Dim strSendCmd As String 'Command/Response para1
        Dim strRecvData As String 'Command/Response para2
        Dim intRes As Integer 'error status
        Dim intPos As Integer

        strCommand = "AT"
        strSendData = "W"
        ' The decimal text of OxyAlarmType is both the payload and the string the echo must match.
        strRecvData = CStr(OxyAlarmType)
        strSendCmd = ""
        intPos = 1
        'write data
        Do
            ' The reply goes into strSendCmd, and that variable is reused as the echo on every
            ' pass.
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strRecvData, "" & Chr(4), strSendCmd, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'check received data
            If strRecvData = strSendCmd.Substring(10, strRecvData.Length) Then
                Exit Do
            End If
            ' The same limit applies as in the other writes: a mismatch while the counter exceeds
            ' MaxRetry returns -5, and m_OxyAlarmType keeps its earlier value.
            If intPos > g_Setting.MaxRetry Then
                Return -5
            End If
            intPos += 1
        Loop
        'read data
        m_OxyAlarmType.Read = CInt(strSendCmd.Substring(10, 1))
        Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    'AU
    Public ReadOnly Property AlarmPattern2() As BaseCommunication.StructureCommandResponse4
        Get
            ' Holds the AU value from AlarmPatternRead2 or AlarmPatternWrite2. Reading the
            ' property sends no command.
            Return m_AlarmPattern2
        End Get
    End Property
    ''' <summary>
    ''' Sends AU with R and applies the same ACK check and 0-or-1 clamp as AlarmPatternRead, storing
    ''' the result in m_AlarmPattern2.Read.
    ''' </summary>
    Public Function AlarmPatternRead2() As Integer
        Try
            ' Cleared first, so a reply with ACK in the data position yields 0.
            m_AlarmPattern2.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "AU"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            If strBuffer.Substring(10, 1) <> "" & Chr(6) Then
                ' For example, "2" gives 1 and "0" gives 0. A non-digit throws and returns -9.
                m_AlarmPattern2.Read = CInt(IIf(CInt(strBuffer.Substring(10, 1)) > 1, 1, CInt(strBuffer.Substring(10, 1))))
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Writes the AU value as decimal text, retries until it is echoed, and stores the echoed digit
    ''' unclamped.
    ''' </summary>
    Public Function AlarmPatternWrite2(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String

            strCommand = "AU"
            strSendData = "W"
            ' The echo must match this text in full before the loop ends.
            strChkSend = CStr(isOn)
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                ' A nonzero send status returns at once, leaving m_AlarmPattern2 unchanged.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            m_AlarmPattern2.Read = CInt(strSendCmd.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends AW with R and parses the comma list exactly as STELAlarmRead does, storing the values
    ''' in m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String
            Dim strData() As String
            Dim intSensor As Integer
            Dim strValue As String

            strCommand = "AW"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            strBuffer = Mid(strBuffer, 11)
            ' Removes the four trailing characters. A remainder that is too short makes Mid throw,
            ' returning -9.
            strBuffer = Mid(strBuffer, 1, Len(strBuffer) - 4)
            ' Needs at least SensorCmdCount fields, or the indexing below throws.
            strData = Split(strBuffer, ",")
            ' After the loop, sensor index 2 is overwritten with -121.
            For intSensor = 1 To SensorCmdCount
                strValue = strData(intSensor - 1)
                ' Conversion uses the sensor's entry in m_Point.Read.Point, so the values follow
                ' the point settings currently held.
                m_TWAAlarm.Read.SensorValue(intSensor - 1) = g_ClsOther.CheckToGasValuePoint(True, strValue, m_Point.Read.Point(intSensor - 1))
            Next
            'sensor 3
            m_TWAAlarm.Read.SensorValue(2) = -121
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends the TWA sensor values as a padded comma list under AW, retries until they are echoed,
    ''' then reparses the echo into m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String
            Dim strData() As String
            Dim intSensor As Integer
            Dim strValue As String
            Dim strComma As String
            Dim strSend As String

            strCommand = "AW"
            strSendData = "W"
            strChkSend = ""
            strComma = ""
            ' Fields are built in sensor order, starting at index 0.
            For intSensor = 0 To SensorCmdCount - 1
                strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(intSensor), m_Point.Read.Point(intSensor))
                ' Each value is padded on the left to five characters, with a comma before every
                ' field after the first.
                strChkSend = strChkSend & strComma & strValue.PadLeft(5)
                strComma = ","
            Next
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                ' The full list must come back unchanged at index 10 before the loop exits.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            strSend = Mid(strSendCmd, 11)
            ' Drops the trailing four characters before splitting.
            strSend = Mid(strSend, 1, Len(strSend) - 4)
            strData = Split(strSend, ",")
            ' As in TWAAlarmRead, index 2 is set to -121 after this loop.
            For intSensor = 1 To SensorCmdCount
                strValue = strData(intSensor - 1)
                m_TWAAlarm.Read.SensorValue(intSensor - 1) = g_ClsOther.CheckToGasValuePoint(True, strValue, m_Point.Read.Point(intSensor - 1))
            Next
            'sensor 3
            m_TWAAlarm.Read.SensorValue(2) = -121
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends BJ with R and stores the digit at index 10 in m_BumpReminder.Read, unless that
    ''' character is Chr(6).
    ''' </summary>
    Public Function BumpReminderRead() As Integer
        Try
            ' Cleared first, so an ACK character in the data position leaves 0.
            m_BumpReminder.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "BJ"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            If strBuffer.Substring(10, 1) <> "" & Chr(6) Then
                ' A non-digit character throws here and the method returns -9, leaving the value
                ' at 0.
                m_BumpReminder.Read = CInt(strBuffer.Substring(10, 1))
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Writes the BJ value as decimal text, retries until it is echoed, and stores the echoed
    ''' digit.
    ''' </summary>
    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String

            strCommand = "BJ"
            strSendData = "W"
            ' The payload and the echo must have the same length, so only single-digit values can
            ' be read back in full.
            strChkSend = CStr(isOn)
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                ' Each pass replaces strSendCmd with the newest reply.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            m_BumpReminder.Read = CInt(strSendCmd.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends BK with R and parses four hex digits at index 10 into m_BumpInterval.Read.
    ''' </summary>
    Public Overrides Function BumpIntervalRead() As Integer
        Try
            ' Cleared first, so a failure or an ACK in the data position leaves 0.
            m_BumpInterval.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "BK"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            If strBuffer.Substring(10, 1) <> "" & Chr(6) Then
                ' For example, "001E" gives 30 and "0100" gives 256. A reply with fewer than 14
                ' characters throws, returning -9.
                m_BumpInterval.Read = CInt("&H" & strBuffer.Substring(10, 4))
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the BK value as four hex digits, retries until it is echoed, and stores the decoded
    ''' echo in m_BumpInterval.Read.
    ''' </summary>
    Public Overrides Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String

            strCommand = "BK"
            strSendData = "W"
            ' PadLeft to 4 gives a fixed-width field, so 30 gives "1E", which becomes "001E".
            ' Values up to 65535 fit in four digits.
            strChkSend = Hex(calibrationPeriod).PadLeft(4, "0"c)
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                ' A send error returns at once without retry. Mismatched echoes are retried up to
                ' the MaxRetry limit.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            m_BumpInterval.Read = CInt("&H" & strSendCmd.Substring(10, 4))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends BL with R and stores the digit at index 10, after trimming spaces, in
    ''' m_BumpPeriodCheckMethod.Read, unless that character is Chr(6).
    ''' </summary>
    Public Overrides Function BumpPeriodCheckMethodRead() As Integer
        Try
            ' Cleared first, so the value is 0 after any failure.
            m_BumpPeriodCheckMethod.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "BL"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            If strBuffer.Substring(10, 1) <> "" & Chr(6) Then
                ' Only one character is taken, so the stored value is between 0 and 9.
                m_BumpPeriodCheckMethod.Read = CInt(strBuffer.Substring(10, 1).Trim)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the BL value as decimal text, retries until it is echoed, and stores the echoed
    ''' digit.
    ''' </summary>
    Public Overrides Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim intPos As Integer
            Dim strChkSend As String

            strCommand = "BL"
            strSendData = "W"
            ' The echo must match this text exactly before the loop ends.
            strChkSend = CStr(checkMethod)
            strSendCmd = ""
            intPos = 1
            'write data
            Do
                ' The reply from the last attempt is the one parsed after the loop.
                intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strChkSend, "" & Chr(4), strSendCmd, 19)
                If intRes <> 0 Then
                    Return intRes
                End If
                'check received data
                If strChkSend = strSendCmd.Substring(10, strChkSend.Length) Then
                    Exit Do
                End If
                If intPos > g_Setting.MaxRetry Then
                    Return -5
                End If
                intPos += 1
            Loop

            'read data
            m_BumpPeriodCheckMethod.Read = CInt(strSendCmd.Substring(10, 1).Trim)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends BO with R and, for each sensor field, fills the last bump time and the before and
    ''' after readings in m_LastBump.Read. Unlike the alarm reads, no entry is overwritten
    ''' afterward.
    ''' </summary>
    Public Overrides Function LastBumpRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String
            Dim strData() As String
            Dim intSensor As Integer
            Dim strValue As String

            strCommand = "BO"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            strBuffer = Mid(strBuffer, 11)
            ' Drops the final four characters, leaving the comma list.
            strBuffer = Mid(strBuffer, 1, Len(strBuffer) - 4)
            ' One field per sensor. Having fewer than SensorCmdCount fields throws, returning -9.
            strData = Split(strBuffer, ",")

            ' Each field uses fixed widths: characters 0 to 11, 12 to 16 and 17 to 21. A field
            ' shorter than 22 characters throws.
            For intSensor = 1 To SensorCmdCount
                ' The first twelve characters hold the timestamp text in the form that
                ' yyMMddHHmmss2DateTime takes.
                strValue = strData(intSensor - 1).Substring(0, 12)
                ' Sensors are stored in order, so field i-1 goes to index i-1.
                m_LastBump.Read.CalDate(intSensor - 1) = yyMMddHHmmss2DateTime(strValue)
                strValue = strData(intSensor - 1).Substring(12, 5)
                ' CSng accepts space-padded numeric text, so a five-character field such as "
                ' 1.5" gives 1.5.
                m_LastBump.Read.Before(intSensor - 1) = CSng(strValue)
                ' The next five characters are the second reading, stored in After.
                strValue = strData(intSensor - 1).Substring(17, 5)
                ' Entries that are filled before an exception keep their new values when the
                ' method returns -9.
                m_LastBump.Read.After(intSensor - 1) = CSng(strValue)
            Next

            ' m_LastBump is not cleared first, so entries for sensors beyond SensorCmdCount keep
            ' their earlier contents.
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Sends BS with R and stores ten characters from index 10 of the reply, with spaces trimmed,
    ''' as text in m_SPENo.Read.
    ''' </summary>
    Public Function SPENoRead() As Integer
        Try
            ' m_SPENo is not cleared first, so after any failure it keeps its earlier value.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String 'CMD
            Dim strSendData As String  'R
            Dim strSendCmd As String 'Command/Response para1
            Dim strRecvData As String 'Command/Response para2
            Dim intRes As Integer 'error status
            Dim strBuffer As String

            strCommand = "BS"
            strSendData = "R"
            strSendCmd = ""
            strBuffer = ""
            ' The reply must have at least 20 characters, or the Substring throws, returning -9.
            intRes = MakeCmdStrAndSendCmdStr(strCommand, strSendData, strSendCmd, "" & Chr(4), strBuffer, 19)
            If intRes <> 0 Then
                Return intRes
            End If
            'read data
            m_SPENo.Read = strBuffer.Substring(10, 10).Trim
            ' No ACK check is made here, so any ten characters at that position are stored as
            ' received.
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
End Class
