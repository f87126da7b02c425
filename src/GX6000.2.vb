' Reads and writes the device's settings over serial: manufacture number, the station and user ID
' tables, the clock, and three alarm threshold sets. Each method builds a two-letter command, R or
' W and a parameter string, then passes them to MakeCmdStrAndSendCmdStr, which fills strRecv.
' Every method first sets the shared m_CommTimeOut from g_Setting.TimeOutA, then takes fixed
' positions of the reply, after its first 10 characters, into the matching m_ field. Writes that
' verify compare the sent parameter with the echoed text at offset 10 and resend until it matches
' or MaxRetry is passed. Results are 0, the send error code unchanged, -5 when retries run out, or
' -9 for any exception, including a reply too short to parse.
Partial Public Class GX6000
    Inherits BaseDevice

#Region " IInstrument "

#Region " MySerial "
    Public Overrides Function ManufactureNumberRead() As Int32
        Try
            ' Clearing Read first means any failure, including a nonzero send code, leaves it
            ' Nothing rather than an older number.
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "HN"
            Dim strSend As String = "R"
            Dim strParam As String = ""
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            ' The number is the 20 characters from index 10, so a reply shorter than 30 characters
            ' throws and the method returns -9.
            m_ManufactureNumber.Read = strRecv.Substring(10, 20)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "HN"
            Dim strSend As String = "W"
            ' Padding to 20 matches the 20-character field the echo is read from; PadRight never
            ' shortens, so a longer sno is sent and compared at its full length.
            Dim strParam As String = sno.PadRight(20)
            Dim strRecv As String = ""
            ' retry counts attempts from 1 and is tested only after a mismatch. With MaxRetry = 2:
            ' attempts 1 and 2 mismatch and raise retry to 3, and a third mismatch returns -5, so
            ' at most MaxRetry + 1 sends.
            Dim retry As Integer = 1
            While True
                Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                If intError <> 0 Then Return intError
                If strParam = strRecv.Substring(10, strParam.Length) Then
                    Exit While
                ElseIf retry > g_Setting.MaxRetry Then
                    Return -5
                Else
                    retry += 1
                End If
            End While

            ' The echoed value, not sno, is stored, and it goes into Read, so Read reflects what
            ' the device reported.
            m_ManufactureNumber.Read = strRecv.Substring(10, 20)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function StationIDRead() As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XS"
            Dim strSend As String = "R"
            Dim strParam As String = ""
            Dim strRecv As String = ""
            ' One exchange per table entry, indexes 0 to 127. The index is sent as four hex
            ' digits: 10 becomes 000A and 127 becomes 007F.
            For i As Integer = 0 To 127
                strParam = Hex(i).PadLeft(4, "0"c)
                ' Cleared each pass so a failed send cannot leave the previous entry's reply in
                ' strRecv.
                strRecv = ""
                Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                If intError <> 0 Then Return intError

                ' Offset 15 is the 10-character prefix plus five more characters before the entry
                ' text. The 16 characters from there are the padded entry.
                m_StationID.Read.List(i) = strRecv.Substring(15, 16)
                ' A short pause between exchanges. DoEvents lets the form handle messages during
                ' the 128-step loop, so UI handlers can run while the read is in progress.
                Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()
            Next
            Return 0

        Catch ex As Exception
            ' Unlike most methods here, the exception message and stack trace are logged before
            ' returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    Public Overloads Function StationIDRead(ByVal current As Boolean) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XS"
            Dim strSend As String = "R"
            ' Four asterisks take the place of the hex index. The single result goes to m_Station
            ' rather than the list, parsed at the same offset 15 as the list read.
            Dim strParam As String = "****"
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            m_Station = strRecv.Substring(15, 16)
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    Public Overrides Function StationIDWrite(ByVal lst() As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XS"
            Dim strSend As String = "W"
            Dim strParam As String
            Dim strRecv As String = ""
            For i As Integer = 0 To lst.Length - 1
                ' Each parameter is index, comma, then text padded to 16. For example, entry 2
                ' with text ABC gives 0002, then ABC and 13 spaces, 21 characters in all. The echo
                ' at offset 10 must match all 21.
                strParam = Hex(i).PadLeft(4, "0"c) & "," & lst(i).PadRight(16)
                ' The retry count restarts for each entry, so the MaxRetry limit applies per
                ' entry, not to the whole list.
                Dim retry As Integer = 1
                While True
                    Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                    ' A send error or exhausted retries returns at once. Entries before i have
                    ' already been written and stored, and the later ones are left as they were.
                    If intError <> 0 Then Return intError
                    If strParam = strRecv.Substring(10, strParam.Length) Then
                        Exit While
                    ElseIf retry > g_Setting.MaxRetry Then
                        Return -5
                    Else
                        retry += 1
                    End If
                End While

                ' The device's echoed text for this entry updates the read list, keeping
                ' m_StationID.Read in step with what was written.
                m_StationID.Read.List(i) = strRecv.Substring(15, 16)
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overloads Function StationIDWrite(ByVal Station As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XS"
            Dim strSend As String = "W"
            ' Station is sent as given, without padding to 16. It is sent once with no echo
            ' comparison, unlike the list overload.
            Dim strParam As String = "****," & Station
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            ' Same offset 15 as the other XS replies, because the prefix, index and comma together
            ' take 15 characters.
            m_Station = strRecv.Substring(15, 16)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Same 128-entry loop and reply layout as StationIDRead, but with command XZ and results in
    ''' m_UserID.Read.List.
    ''' </summary>
    Public Overrides Function UserIDRead() As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XZ"
            Dim strSend As String = "R"
            Dim strParam As String = ""
            Dim strRecv As String = ""
            For i As Integer = 0 To 127
                strParam = Hex(i).PadLeft(4, "0"c)
                Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                If intError <> 0 Then Return intError

                ' Offset 15 skips the 10-character prefix plus the echoed index and comma, leaving
                ' 16 characters of entry text.
                m_UserID.Read.List(i) = strRecv.Substring(15, 16)
                Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()
            Next
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' The asterisk placeholder selects the single entry, which is stored in m_User instead of the
    ''' table.
    ''' </summary>
    Public Overloads Function UserIDRead(ByVal current As Boolean) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XZ"
            Dim strSend As String = "R"
            Dim strParam As String = "****"
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            m_User = strRecv.Substring(15, 16)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the station list write with command XZ. Each entry gets its own echo check and retry
    ''' count, and the echo is stored in m_UserID.Read.List.
    ''' </summary>
    Public Overrides Function UserIDWrite(ByVal lst() As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XZ"
            Dim strSend As String = "W"
            Dim strParam As String
            Dim strRecv As String = ""
            For i As Integer = 0 To lst.Length - 1
                strParam = Hex(i).PadLeft(4, "0"c) & "," & lst(i).PadRight(16)
                Dim retry As Integer = 1
                While True
                    Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                    If intError <> 0 Then Return intError
                    If strParam = strRecv.Substring(10, strParam.Length) Then
                        Exit While
                    ElseIf retry > g_Setting.MaxRetry Then
                        Return -5
                    Else
                        retry += 1
                    End If
                End While

                m_UserID.Read.List(i) = strRecv.Substring(15, 16)
            Next
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' user goes out unpadded after the asterisk placeholder. It is sent once, and the reply text
    ''' at offset 15 is stored in m_User.
    ''' </summary>
    Public Overloads Function UserIDWrite(ByVal user As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XZ"
            Dim strSend As String = "W"
            Dim strParam As String = "****," & user
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            m_User = strRecv.Substring(15, 16)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DateTimeRead() As Int32
        Try
            ' Reset to a fixed default before the exchange, so a failure leaves that default
            ' rather than an older reading.
            m_DateTime.Read = #4/1/2000#
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "HC"
            Dim strSend As String = "R"
            Dim strParam As String = ""
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            ' Twelve characters from index 10 hold the yyMMddHHmmss digits. yyMMddHHmmss2DateTime
            ' turns them back into a DateTime.
            Dim dtData As String = strRecv.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(dtData)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As DateTime) As Integer
        Try
            m_DateTime.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "HC"
            Dim strSend As String = "W"
            ' Formatting gives exactly 12 digits, the same layout the read parses. Seconds are
            ' kept, and fractions of a second are dropped.
            Dim strParam As String = Format(dateTimeData, "yyMMddHHmmss")
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            Dim dtData As String = strRecv.Substring(10, 12)
            ' The device's echoed clock is stored in Read, not Write. Write was only cleared
            ' above, so after a success Read holds the time the device accepted.
            m_DateTime.Read = yyMMddHHmmss2DateTime(dtData)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function FirstAlarmRead() As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "A1"
            Dim strSend As String = "R"
            Dim strParam As String = ""
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            ' Mid is 1-based, so start 11 drops the same 10-character prefix that Substring(10)
            ' skips. The next line also cuts the last four characters before the comma split.
            strRecv = Mid(strRecv, 11)
            strRecv = Mid(strRecv, 1, Len(strRecv) - 4)
            Dim lst() As String = Split(strRecv, ",")
            ' The first SensorCmdCount fields are threshold values. Each is converted with that
            ' sensor's decimal position from m_Point.Read.Point, so the results are only as right
            ' as m_Point.Read is.
            For i As Int32 = 1 To SensorCmdCount
                Dim ss As String = lst(i - 1)
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next
            ' The two fields after the values are flags, true only when exactly L, and always
            ' stored at indexes 4 and 5. The reply needs at least SensorCmdCount + 2 fields, or
            ' indexing throws and -9 is returned.
            m_FirstAlarm.Read.SensorIsLo(4) = IIf(lst(SensorCmdCount) = "L", True, False)
            m_FirstAlarm.Read.SensorIsLo(5) = IIf(lst(SensorCmdCount + 1) = "L", True, False)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "A1"
            Dim strSend As String = "W"
            Dim strParam As String = ""
            Dim strMP As String = ""
            Dim strRecv As String = ""
            ' Sensors 0 to 3 always format with Point(i). From index 4 on, Point_l(i) is used
            ' unless sensorStr(i) is H. Each value is left-padded to width 5, so 1.0 becomes two
            ' spaces then 1.0. strMP is empty for the first field and a comma after it.
            For i As Int32 = 0 To SensorCmdCount - 1
                Dim strValue As String
                If i < 4 OrElse sensorStr(i) = "H" Then
                    strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                Else
                    strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point_l(i))
                End If
                strParam = strParam & strMP & strValue.PadLeft(5)
                strMP = ","
            Next
            ' sensorStr(4) and sensorStr(5) are added as the two trailing fields, so sensorStr
            ' needs at least six entries. They match the two flags that the read parses.
            For i As Int32 = 4 To 5
                strParam = strParam & strMP & sensorStr(i)
            Next

            ' The whole comma-joined string must come back unchanged at offset 10. Otherwise it is
            ' resent, up to MaxRetry + 1 sends, before -5.
            Dim retry As Integer = 1
            While True
                Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                If intError <> 0 Then Return intError
                If strParam = strRecv.Substring(10, strParam.Length) Then
                    Exit While
                ElseIf retry > g_Setting.MaxRetry Then
                    Return -5
                Else
                    retry += 1
                End If
            End While

            ' The verified echo is parsed exactly as in FirstAlarmRead, with Point(i) for every
            ' value, so m_FirstAlarm.Read ends up holding what the device now reports.
            strRecv = Mid(strRecv, 11)
            strRecv = Mid(strRecv, 1, Len(strRecv) - 4)
            Dim lst() As String = Split(strRecv, ",")
            For i As Int32 = 1 To SensorCmdCount
                Dim ss As String = lst(i - 1)
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next
            m_FirstAlarm.Read.SensorIsLo(4) = IIf(lst(SensorCmdCount) = "L", True, False)
            m_FirstAlarm.Read.SensorIsLo(5) = IIf(lst(SensorCmdCount + 1) = "L", True, False)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Same exchange and parsing as FirstAlarmRead, using command A2 and filling
    ''' m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "A2"
            Dim strSend As String = "R"
            Dim strParam As String = ""
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            ' Drops the 10-character prefix and the last four characters, then splits into
            ' SensorCmdCount values followed by two L/other flags.
            strRecv = Mid(strRecv, 11)
            strRecv = Mid(strRecv, 1, Len(strRecv) - 4)
            Dim lst() As String = Split(strRecv, ",")
            For i As Int32 = 1 To SensorCmdCount
                Dim ss As String = lst(i - 1)
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next
            ' Only the exact text L sets a flag, and any other field value stores False.
            m_SecondAlarm.Read.SensorIsLo(4) = IIf(lst(SensorCmdCount) = "L", True, False)
            m_SecondAlarm.Read.SensorIsLo(5) = IIf(lst(SensorCmdCount + 1) = "L", True, False)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Builds the same comma-separated layout as FirstAlarmWrite: width-5 values chosen by Point or
    ''' Point_l, then sensorStr(4) and sensorStr(5).
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "A2"
            Dim strSend As String = "W"
            Dim strParam As String = ""
            Dim strMP As String = ""
            Dim strRecv As String = ""
            For i As Int32 = 0 To SensorCmdCount - 1
                Dim strValue As String
                If i < 4 OrElse sensorStr(i) = "H" Then
                    strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                Else
                    strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point_l(i))
                End If
                strParam = strParam & strMP & strValue.PadLeft(5)
                strMP = ","
            Next
            For i As Int32 = 4 To 5
                strParam = strParam & strMP & sensorStr(i)
            Next

            ' The echo check and retry limit are the same as the other alarm writes, and a nonzero
            ' send code returns at once without retrying.
            Dim retry As Integer = 1
            While True
                Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                If intError <> 0 Then Return intError
                If strParam = strRecv.Substring(10, strParam.Length) Then
                    Exit While
                ElseIf retry > g_Setting.MaxRetry Then
                    Return -5
                Else
                    retry += 1
                End If
            End While

            ' After a matching echo, the reply refreshes m_SecondAlarm.Read the same way
            ' SecondAlarmRead does.
            strRecv = Mid(strRecv, 11)
            strRecv = Mid(strRecv, 1, Len(strRecv) - 4)
            Dim lst() As String = Split(strRecv, ",")
            For i As Int32 = 1 To SensorCmdCount
                Dim ss As String = lst(i - 1)
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next
            m_SecondAlarm.Read.SensorIsLo(4) = IIf(lst(SensorCmdCount) = "L", True, False)
            m_SecondAlarm.Read.SensorIsLo(5) = IIf(lst(SensorCmdCount + 1) = "L", True, False)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Same reply layout as the other alarm reads, with command AS, filling m_STELAlarm.Read.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "AS"
            Dim strSend As String = "R"
            Dim strParam As String = ""
            Dim strRecv As String = ""
            Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
            If intError <> 0 Then Return intError

            strRecv = Mid(strRecv, 11)
            strRecv = Mid(strRecv, 1, Len(strRecv) - 4)
            Dim lst() As String = Split(strRecv, ",")
            ' Each value uses its sensor's Point entry from m_Point.Read. Fewer than
            ' SensorCmdCount + 2 comma fields makes indexing throw, and -9 is returned.
            For i As Int32 = 1 To SensorCmdCount
                Dim ss As String = lst(i - 1)
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next
            m_STELAlarm.Read.SensorIsLo(4) = IIf(lst(SensorCmdCount) = "L", True, False)
            m_STELAlarm.Read.SensorIsLo(5) = IIf(lst(SensorCmdCount + 1) = "L", True, False)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same parameter building as the other alarm writes. Indexes below 4 always use Point, and
    ''' later ones use Point_l unless their sensorStr entry is H.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single, ByVal sensorStr() As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "AS"
            Dim strSend As String = "W"
            Dim strParam As String = ""
            Dim strMP As String = ""
            Dim strRecv As String = ""
            For i As Int32 = 0 To SensorCmdCount - 1
                Dim strValue As String
                If i < 4 OrElse sensorStr(i) = "H" Then
                    strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                Else
                    strValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point_l(i))
                End If
                strParam = strParam & strMP & strValue.PadLeft(5)
                strMP = ","
            Next
            For i As Int32 = 4 To 5
                strParam = strParam & strMP & sensorStr(i)
            Next

            ' The full parameter must match the echo at offset 10. After MaxRetry + 1 mismatched
            ' sends, the method returns -5 and leaves m_STELAlarm unchanged.
            Dim retry As Integer = 1
            While True
                Dim intError As Integer = MakeCmdStrAndSendCmdStr(strCmd, strSend, strParam, Chr(4), strRecv, 19)
                If intError <> 0 Then Return intError
                If strParam = strRecv.Substring(10, strParam.Length) Then
                    Exit While
                ElseIf retry > g_Setting.MaxRetry Then
                    Return -5
                Else
                    retry += 1
                End If
            End While

            ' The verified reply is parsed into m_STELAlarm.Read, so a successful write leaves the
            ' read values matching the device.
            strRecv = Mid(strRecv, 11)
            strRecv = Mid(strRecv, 1, Len(strRecv) - 4)
            Dim lst() As String = Split(strRecv, ",")
            For i As Int32 = 1 To SensorCmdCount
                Dim ss As String = lst(i - 1)
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next
            m_STELAlarm.Read.SensorIsLo(4) = IIf(lst(SensorCmdCount) = "L", True, False)
            m_STELAlarm.Read.SensorIsLo(5) = IIf(lst(SensorCmdCount + 1) = "L", True, False)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#End Region

End Class
