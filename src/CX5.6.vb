' Reads and writes setup values over the command link that BaseDevice provides: station and user
' IDs, backlight time, overwrite, vibration, alarm, beep, leak-break, launch-break and silence
' settings, and the calibration and bump due dates. Each method builds a two-letter command code,
' an "R" or "W" selector and an optional data field. It sends them through MakeCmdStrAndSendCmdStr
' under the TimeOutA timeout, then cuts the reply at fixed offsets into an m_ field that the
' matching property or Read member exposes. Most writes resend until the reply echoes the sent
' data. The return value is 0 on success, the helper's own nonzero code on a send failure, -5 when
' the echo never matches, and -9 on any exception.
Option Strict Off
Option Explicit On


Partial Public Class CX5
    Inherits BaseDevice

#Region "Definitions"
    '******************************************************************************
    ' Variables
    '******************************************************************************


#End Region

#Region "Setup 1"
    '******************************************************************************
    ' Setup 1
    '******************************************************************************
    '------------------------------------------------------------------------------------
    ' Write Station ID
    '------------------------------------------------------------------------------------
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer
        ' Writes the station ID with a single XS exchange. Unlike most writes here there is no
        ' retry loop and no echo check, so any reply the helper accepts counts as success and the
        ' name text in it is cached in m_Station.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try

            ' Every exchange in this file sets the shared m_CommTimeOut to TimeOutA just before
            ' sending, so each command runs under that setting whatever an earlier call left in
            ' the field.
            m_CommTimeOut = g_Setting.TimeOutA
            ' Send Command
            strCmd1 = "XS"

            strCmd2 = "W"
            ' The "****" takes the place of the four-character index field used by the list form
            ' of the user write. PadRight only adds spaces, so "AB" becomes "****,AB" plus 14
            ' spaces (21 characters), while a name longer than 16 characters goes out in full. A
            ' Nothing station makes the call throw, which ends as -9.
            strCmd3 = "****," & Station.padright(16)
            strResponse = ""
            ' A nonzero code from the helper is handed back unchanged, so callers can tell link
            ' failures apart from the -5 and -9 raised here.
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                StationIDWrite = intResult

                Exit Function
            End If

            ' Replies carry their data from index 10: a four-character field at 10 to 13, a comma
            ' at 14 and 16 characters of text from 15 to 30. A reply shorter than 31 characters
            ' makes Substring throw, giving -9 with m_Station unchanged.
            m_Station = strResponse.Substring(15, 16)


            StationIDWrite = 0
        Catch ex As Exception
            ' Any exception, including a short or malformed reply, becomes -9. Nothing here
            ' retries or cleans up state.
            StationIDWrite = -9
        End Try
    End Function


#End Region

#Region "Setup 2"
    '******************************************************************************
    ' Setup 2
    '******************************************************************************
    '------------------------------------------------------------------------------------
    ' Read LCD backLight Time
    '------------------------------------------------------------------------------------
    Public Overrides Function LCDBacklightTimeRead() As Integer
        ' Reads the LCD backlight time with XT "R" and no data, and decodes the reply as a
        ' four-digit hexadecimal number.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer


        Try
            ' The cached value is cleared before sending, so a failed read leaves 0 rather than a
            ' stale value from an earlier call.
            m_LCDBacklightTime.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XT"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                LCDBacklightTimeRead = intResult

                Exit Function
            End If

            ' The four characters at index 10 are parsed as hex, so "003C" gives 60. Any non-hex
            ' character throws and the method returns -9 with the cache still at 0.
            m_LCDBacklightTime.Read = CInt("&H" & strResponse.Substring(10, 4))

            LCDBacklightTimeRead = 0
        Catch ex As Exception
            LCDBacklightTimeRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write LCD backLight Time
    '------------------------------------------------------------------------------------
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        ' Writes the backlight time and resends until the device echoes the value back. It then
        ' refreshes the cached read value from that echo, so a later read of the property needs no
        ' extra exchange.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intCounter As Integer
        Dim intResult As Integer
        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XT"

            strCmd2 = "W"
            ' The value goes out as at least four hex digits: 300 gives "12C", which is padded to
            ' "012C". PadLeft never truncates, so a value that needs more than four digits is sent
            ' at full length.
            strCmd3 = Hex(time).PadLeft(4, "0")
            strResponse = ""
            intCounter = 1
            ' The counter starts at 1 and is checked only after a mismatch, so a setting of
            ' MaxRetry = 2 allows three sends before -5 is returned. With MaxRetry = 0 the first
            ' mismatch already fails.
            Do
                intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                If intResult <> 0 Then
                    LCDBacklightTimeWrite = intResult

                    Exit Function
                End If
                ' Success means the reply holds the exact sent text at index 10. For example,
                ' "012C" must come back at 10 to 13. Any other reply counts as a mismatch and
                ' triggers a resend.
                If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                If intCounter > g_Setting.MaxRetry Then
                    LCDBacklightTimeWrite = -5

                    Exit Function
                End If
                intCounter = intCounter + 1
            Loop
            ' Trim lets a space-padded echo still parse. The cache takes the device's echo, not
            ' the argument passed in.
            m_LCDBacklightTime.Read = CInt("&H" & strResponse.Substring(10, 4).Trim)

            LCDBacklightTimeWrite = 0
        Catch ex As Exception
            LCDBacklightTimeWrite = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Read Data Log Overwrite  on/off
    '------------------------------------------------------------------------------------
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        ' Reads the data log overwrite flag with XW "R" and takes one decimal digit from the
        ' reply.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try
            m_DataLogOverwriteOnOff.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XW"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                DataLogOverwriteOnOffRead = intResult

                Exit Function
            End If
            ' An ACK at index 10 means the reply has no value there, so the 0 set above stays.
            ' Otherwise the digit is parsed, for example "1" gives 1, and a non-digit throws to
            ' -9.
            If strResponse.Substring(10, 1) <> ACK Then m_DataLogOverwriteOnOff.Read = CInt(strResponse.Substring(10, 1))

            DataLogOverwriteOnOffRead = 0
        Catch ex As Exception
            DataLogOverwriteOnOffRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write Data Log Overwrite  on/off
    '------------------------------------------------------------------------------------
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        ' Writes the overwrite flag with the same echo-and-retry loop as the backlight write, then
        ' caches the echoed digit.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intCounter As Integer
        Dim intResult As Integer
        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XW"

            strCmd2 = "W"
            ' Option Strict Off lets the Integer become its decimal text here: 1 becomes "1" and 0
            ' becomes "0". The echo check then compares as many characters as that text has.
            strCmd3 = isOn
            strResponse = ""
            intCounter = 1
            Do
                intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                If intResult <> 0 Then
                    DataLogOverwriteOnOffWrite = intResult

                    Exit Function
                End If
                If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                If intCounter > g_Setting.MaxRetry Then
                    DataLogOverwriteOnOffWrite = -5

                    Exit Function
                End If
                intCounter = intCounter + 1
            Loop
            ' Only the first echoed character is parsed, so the cache holds a single digit.
            m_DataLogOverwriteOnOff.Read = CInt(strResponse.Substring(10, 1))

            DataLogOverwriteOnOffWrite = 0
        Catch ex As Exception
            DataLogOverwriteOnOffWrite = -9
        End Try
    End Function
#End Region

#Region "Setup 3"
    '******************************************************************************
    ' Setup 3 
    '******************************************************************************
    '------------------------------------------------------------------------------------
    ' Read User ID 
    '------------------------------------------------------------------------------------
    Public Overrides Function UserIDRead() As Integer
    End Function
    Public Overloads Function UserIDRead(ByVal current As Boolean) As Integer
        ' Reads the current user ID with XZ "R", using the "****" placeholder in the index field,
        ' and caches the 16 characters at index 15 in m_User. It makes one exchange with no retry.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XZ"
            strCmd2 = "R"
            strCmd3 = "****"
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                UserIDRead = intResult

                Exit Function

            End If
            m_User = strResponse.Substring(15, 16)

            UserIDRead = 0
        Catch ex As Exception
            UserIDRead = -9
        End Try

    End Function
    '------------------------------------------------------------------------------------
    ' Write User ID
    '------------------------------------------------------------------------------------
    Public Overrides Function UserIDWrite(ByVal lst() As String) As Integer
        ' Writes a list of user IDs to numbered slots, one XZ write per entry in array order. Each
        ' write is retried until the device echoes the slot and name, and the echoed name is
        ' copied into the same slot of m_UserID.Read.List.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer
        Dim intCounter As Integer
        Dim inti As Integer

        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XZ"

            strCmd2 = "W"
            strResponse = ""
            ' An empty array sends nothing and returns 0. A Nothing array throws on Length and
            ' returns -9.
            For inti = 0 To lst.Length - 1
                ' The slot number goes out as four hex digits followed by a comma and the name
                ' padded to 16 characters. For example, entry 10 named "OPS" is sent as "000A,OPS"
                ' plus 13 spaces.
                strCmd3 = Hex(inti).PadLeft(4, "0") & "," & lst(inti).PadRight(16)
                intCounter = 1
                Do
                    intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                    If intResult <> 0 Then
                        UserIDWrite = intResult

                        Exit Function
                    End If
                    ' The whole slot-plus-name text must come back at index 10, so a reply naming
                    ' another slot also counts as a mismatch and is resent.
                    If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                    ' Running out of retries returns -5 at once. Slots written earlier in the loop
                    ' stay written on the device and in the cached list, and later slots are never
                    ' sent.
                    If intCounter > g_Setting.MaxRetry Then
                        UserIDWrite = -5

                        Exit Function
                    End If
                    intCounter = intCounter + 1
                Loop
                ' The cached name is taken from the reply at index 15, which keeps the device's
                ' padding of 16 characters rather than the caller's unpadded text.
                m_UserID.Read.List(inti) = strResponse.Substring(15, 16)
            Next
            UserIDWrite = 0
        Catch ex As Exception
            UserIDWrite = -9
        End Try

    End Function
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        ' Writes the current user ID with the "****" placeholder in one exchange, without the echo
        ' check the list overload uses, and caches the 16 characters at index 15 in m_User.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer


        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XZ"

            strCmd2 = "W"
            strCmd3 = "****," & user.padright(16)
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                UserIDWrite = intResult

                Exit Function
            End If
            m_User = strResponse.Substring(15, 16)

            UserIDWrite = 0
        Catch ex As Exception
            UserIDWrite = -9
        End Try
    End Function

    '------------------------------------------------------------------------------------
    ' Read Vibration filter
    '------------------------------------------------------------------------------------
    Public ReadOnly Property Vibration() As Integer
        Get
            ' Returns the digit stored by the last VibrationRead or VibrationWrite. Reading this
            ' property sends nothing to the device.
            Return m_Vibration
        End Get
    End Property
    ''' <summary>
    ''' Reads the vibration filter setting with AV "R" and keeps a single decimal digit in
    ''' m_Vibration.
    ''' </summary>
    Public Function VibrationRead() As Integer
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try
            ' Clearing the field first means any failure path leaves 0 here.
            m_Vibration = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "AV"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                VibrationRead = intResult

                Exit Function
            End If
            ' An ACK at index 10 leaves the 0. Otherwise the one character there is parsed as a
            ' decimal digit.
            If strResponse.Substring(10, 1) <> ACK Then m_Vibration = CInt(strResponse.Substring(10, 1))

            VibrationRead = 0
        Catch ex As Exception
            VibrationRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write Vibration filter
    '------------------------------------------------------------------------------------
    Public Function VibrationWrite(ByVal value As Integer) As Integer
        ' Writes the vibration filter value with the echo-and-retry loop, then caches the first
        ' echoed digit.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intCounter As Integer
        Dim intResult As Integer
        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "AV"

            strCmd2 = "W"
            ' The Integer is turned into its decimal text by the implicit conversion that Option
            ' Strict Off allows, so 3 is sent as "3".
            strCmd3 = value
            strResponse = ""
            intCounter = 1
            Do
                intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                If intResult <> 0 Then
                    VibrationWrite = intResult

                    Exit Function
                End If
                If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                If intCounter > g_Setting.MaxRetry Then
                    VibrationWrite = -5

                    Exit Function
                End If
                intCounter = intCounter + 1
            Loop
            ' Only one character is read back, so for a value of 10 or more the cache holds just
            ' its first digit.
            m_Vibration = CInt(strResponse.Substring(10, 1))

            VibrationWrite = 0
        Catch ex As Exception
            VibrationWrite = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Read Cal Date
    '------------------------------------------------------------------------------------
    Public ReadOnly Property CalDateDay() As BaseCommunication.StructureCommandResponse50
        Get
            ' Returns the structure filled by the last CalDateDayRead, holding a remaining count
            ' and a next date. It makes no exchange.
            Return m_CalDateDay
        End Get
    End Property
    ''' <summary>
    ''' Reads the calibration due data with BZ "R". The reply holds a four-digit hex count at index
    ''' 10 and a six-digit date at index 15.
    ''' </summary>
    Public Function CalDateDayRead() As Integer
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer
        Dim strDate As String

        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "BZ"

            strCmd2 = "R"
            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                CalDateDayRead = intResult

                Exit Function
            End If
            ' The hex count is parsed directly, so "001E" gives 30. Remain is set before the date
            ' is parsed, so a bad date still leaves the new count in place when -9 is returned.
            m_CalDateDay.Remain = CInt("&H" & strResponse.Substring(10, 4))
            strDate = strResponse.Substring(15, 6)
            With m_CalDateDay
                ' The six digits are split into pairs joined by slashes, so "010225" becomes
                ' "01/02/25". CDate then reads that text in the current culture's date order,
                ' which decides which pair is the month. A text it cannot read throws to -9.
                .NextDate = CDate(Mid(strDate, 1, 2) & "/" & Mid(strDate, 3, 2) & "/" & Mid(strDate, 5, 2))
            End With
            CalDateDayRead = 0
        Catch ex As Exception
            CalDateDayRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Read Bump Date
    '------------------------------------------------------------------------------------
    Public ReadOnly Property BumpDateDay() As BaseCommunication.StructureCommandResponse50
        Get
            ' Returns the structure filled by the last BumpDateDayRead. It does not query the
            ' device.
            Return m_BumpDateDay
        End Get
    End Property
    ''' <summary>
    ''' Reads the bump test due data with BY "R". It uses the same layout and parsing as
    ''' CalDateDayRead: a hex count at 10 and a date made of three pairs at 15.
    ''' </summary>
    Public Function BumpDateDayRead() As Integer
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer
        Dim strDate As String

        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "BY"

            strCmd2 = "R"
            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                BumpDateDayRead = intResult

                Exit Function
            End If
            ' As with the calibration read, Remain is stored before the date is parsed, so it can
            ' change even when the method ends in -9.
            m_BumpDateDay.Remain = CInt("&H" & strResponse.Substring(10, 4))
            strDate = strResponse.Substring(15, 6)
            With m_BumpDateDay
                .NextDate = CDate(Mid(strDate, 1, 2) & "/" & Mid(strDate, 3, 2) & "/" & Mid(strDate, 5, 2))
            End With
            BumpDateDayRead = 0
        Catch ex As Exception
            BumpDateDayRead = -9
        End Try
    End Function


#End Region

#Region "Setup 4"
    '******************************************************************************
    ' Setup4
    '******************************************************************************
    '------------------------------------------------------------------------------------
    ' Read Alarm Function
    '------------------------------------------------------------------------------------
    Public Function AlarmFunctionRead() As Integer
        ' Reads the alarm function setting with AF "R" and decodes one hex digit from index 10.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try
            m_AlarmFunction.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "AF"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                AlarmFunctionRead = intResult

                Exit Function
            End If
            ' A single hex character gives values 0 to 15, for example "C" gives 12. There is no
            ' ACK test here, so a non-hex character throws to -9.
            m_AlarmFunction.Read = CInt("&H" & strResponse.Substring(10, 1))

            AlarmFunctionRead = 0
        Catch ex As Exception
            AlarmFunctionRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write Alarm Function
    '------------------------------------------------------------------------------------
    Public Function AlarmFunctionWrite(ByVal dat As Integer) As Integer
        ' Writes the alarm function value in one exchange. There is no echo comparison and no
        ' retry, and the first character of the reply is cached.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer
        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "AF"

            strCmd2 = "W"
            ' Hex gives no padding, so 12 is sent as "C" and 26 as "1A". Only the first reply
            ' character is read back below.
            strCmd3 = Hex(dat)
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                AlarmFunctionWrite = intResult

                Exit Function
            End If
            ' The cache is refreshed from the device reply rather than from dat.
            m_AlarmFunction.Read = CInt("&H" & strResponse.Substring(10, 1))

            AlarmFunctionWrite = 0
        Catch ex As Exception
            AlarmFunctionWrite = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Read Alarm Point Display
    '------------------------------------------------------------------------------------
    Public Overrides Function AlarmPointDispRead() As Integer

    End Function
    '------------------------------------------------------------------------------------
    ' Write Alarm Point Display
    '------------------------------------------------------------------------------------
    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer

    End Function

#End Region

#Region "Setup 5"
    '******************************************************************************
    ' Setup5
    '******************************************************************************
    '------------------------------------------------------------------------------------
    ' Read Pressure Offset
    '------------------------------------------------------------------------------------
    Public Function PressureOffsetRead() As Integer
        ' Reads the pressure offset with HF "R" and decodes up to two hex digits at index 10.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer
        Dim strData As String
        Try
            m_PressureOffset.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "HF"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                PressureOffsetRead = intResult

                Exit Function
            End If
            ' Trimming turns a space-padded field such as " A" into "A" (10). A field of two
            ' spaces becomes empty.
            strData = strResponse.Substring(10, 2).Trim
            ' An empty field leaves the 0 set at the start, so a blank reply is reported as
            ' success with an offset of 0.
            If strData <> "" Then m_PressureOffset.Read = CInt("&H" & strData)

            PressureOffsetRead = 0
        Catch ex As Exception
            PressureOffsetRead = -9
        End Try
    End Function

#End Region

#Region "Setup 8"
    '******************************************************************************
    ' Setup 8
    '******************************************************************************
    '------------------------------------------------------------------------------------
    ' Read Beep Confirmation
    '------------------------------------------------------------------------------------
    Public Overrides Function ConfirmationBeepRead() As Integer
        ' Reads the confirmation beep with XB "R". The reply holds an on/off flag at index 10 and
        ' a two-digit hex value at index 12, after a comma at 11.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try
            m_ConfirmationBeep.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XB"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                ConfirmationBeepRead = intResult

                Exit Function
            End If

            ' An ACK at index 10 leaves the 0 set above. A flag of "1" takes the hex pair, so
            ' "1,05" gives 5, and any other flag forces 0.
            If strResponse.Substring(10, 1) <> ACK Then
                If strResponse.Substring(10, 1) = "1" Then
                    m_ConfirmationBeep.Read = CInt("&H" & strResponse.Substring(12, 2))
                Else
                    m_ConfirmationBeep.Read = 0
                End If
            End If

            ConfirmationBeepRead = 0
        Catch ex As Exception
            ConfirmationBeepRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write Beep Confirmation
    '------------------------------------------------------------------------------------
    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        ' Writes the confirmation beep as a flag-and-value pair, retries until the echo matches,
        ' and then decodes the echo the same way as the read.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intCounter As Integer
        Dim intResult As Integer
        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XB"

            strCmd2 = "W"
            ' A positive typ sets the flag to "1" with the value as at least two hex digits, so 5
            ' becomes "1,05" and 30 becomes "1,1E". A typ of 0 becomes "0,00".
            strCmd3 = IIf(typ > 0, "1", "0") & "," & Hex(typ).PadLeft(2, "0")
            strResponse = ""
            intCounter = 1
            Do
                intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                If intResult <> 0 Then
                    ConfirmationBeepWrite = intResult

                    Exit Function
                End If
                ' The whole "flag,value" text must come back at index 10, so a reply with the same
                ' value but a different flag counts as a mismatch.
                If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                If intCounter > g_Setting.MaxRetry Then
                    ConfirmationBeepWrite = -5

                    Exit Function
                End If
                intCounter = intCounter + 1
            Loop

            ' The cache is decoded from the echo. A flag of "0" therefore caches 0 even though the
            ' value digits were also sent.
            If strResponse.Substring(10, 1) <> ACK Then
                If strResponse.Substring(10, 1) = "1" Then
                    m_ConfirmationBeep.Read = CInt("&H" & strResponse.Substring(12, 2))
                Else
                    m_ConfirmationBeep.Read = 0
                End If
            End If

            ConfirmationBeepWrite = 0
        Catch ex As Exception
            ConfirmationBeepWrite = -9
        End Try
    End Function

    '------------------------------------------------------------------------------------
    ' Read Leak Break Mode
    '------------------------------------------------------------------------------------
    Public Overrides Function LBModeRead() As Integer
        ' Reads the leak-break mode with WB "R". The reply is a comma-separated list of four hex
        ' fields that fill Data1 to Data4 in order.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer
        Dim strData() As String
        Try
            ' All four fields are zeroed first, so an exception part way through leaves zeros in
            ' the fields not yet parsed, not stale values.
            m_LBMode.Data1 = 0
            m_LBMode.Data2 = 0
            m_LBMode.Data3 = 0
            m_LBMode.Data4 = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "WB"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                LBModeRead = intResult

                Exit Function
            End If
            ' Mid is 1-based, so starting at 11 drops the first ten characters. This matches the
            ' index-10 data offset used by Substring elsewhere.
            strResponse = Mid(strResponse, 11)

            ' The last four characters of the reply are dropped before splitting. A remainder
            ' shorter than four characters gives Mid a negative length, which throws and returns
            ' -9.
            strResponse = Mid(strResponse, 1, Len(strResponse) - 4) 'trim off excess

            ' Fewer than four comma-separated fields makes an index throw, giving -9. Extra fields
            ' are ignored. Each field is parsed as hex, so "1,2,05,0" gives 1, 2, 5 and 0.
            strData = Split(strResponse, ",")
            m_LBMode.Data1 = CInt("&H" & strData(0))
            m_LBMode.Data2 = CInt("&H" & strData(1))
            m_LBMode.Data3 = CInt("&H" & strData(2))
            m_LBMode.Data4 = CInt("&H" & strData(3))

            LBModeRead = 0
        Catch ex As Exception
            LBModeRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write Leak Break Mode
    '------------------------------------------------------------------------------------
    Public Overrides Function LBModeWrite(ByVal Inert As Integer, ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
        ' Writes the four leak-break settings as one comma-separated hex list. It retries until
        ' that list is echoed at index 10, then reparses the echo into Data1 to Data4 exactly as
        ' LBModeRead does.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intCounter As Integer
        Dim intResult As Integer
        Dim strData() As String
        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "WB"

            strCmd2 = "W"
            ' Only BarTime is given two digits. Right keeps the last two hex digits, so 5 becomes
            ' "05" and 300 ("12C") becomes "2C", which is 44. The other three fields use bare Hex,
            ' so 1, 2, 5, 0 is sent as "1,2,05,0".
            strCmd3 = Hex(Inert) & "," & Hex(LBMenu) & "," & Microsoft.VisualBasic.Right("0" & Hex(BarTime), 2) & "," & Hex(LeakBuzzer)
            strResponse = ""
            intCounter = 1
            Do
                intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                If intResult <> 0 Then
                    LBModeWrite = intResult

                    Exit Function
                End If
                If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                If intCounter > g_Setting.MaxRetry Then
                    LBModeWrite = -5

                    Exit Function
                End If
                intCounter = intCounter + 1
            Loop
            ' The echo is cut and split in the same way as in the read, so the cached fields
            ' reflect what the device reported.
            strResponse = Mid(strResponse, 11)

            strResponse = Mid(strResponse, 1, Len(strResponse) - 4) 'trim off excess

            strData = Split(strResponse, ",")
            m_LBMode.Data1 = CInt("&H" & strData(0))
            m_LBMode.Data2 = CInt("&H" & strData(1))
            m_LBMode.Data3 = CInt("&H" & strData(2))
            m_LBMode.Data4 = CInt("&H" & strData(3))

            LBModeWrite = 0
        Catch ex As Exception
            LBModeWrite = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Read Launch Break On/Off
    '------------------------------------------------------------------------------------
    Public Overrides Function LaunchBreakOnOffRead() As Integer
        ' Reads the launch-break flag with XL "R" and keeps one decimal digit.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try
            m_LaunchBreakOnOff.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XL"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                LaunchBreakOnOffRead = intResult

                Exit Function
            End If
            ' An ACK at index 10 leaves the 0 set at the start. Any other character must be a
            ' decimal digit, or the method returns -9.
            If strResponse.Substring(10, 1) <> ACK Then m_LaunchBreakOnOff.Read = CInt(strResponse.Substring(10, 1))

            LaunchBreakOnOffRead = 0
        Catch ex As Exception
            LaunchBreakOnOffRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write Launch Break On/Off
    '------------------------------------------------------------------------------------
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
        ' Writes the launch-break flag as its decimal text, retries until it is echoed, and then
        ' caches the first echoed digit.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intCounter As Integer
        Dim intResult As Integer
        Try
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XL"

            strCmd2 = "W"
            strCmd3 = isOn
            strResponse = ""
            intCounter = 1
            Do
                intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                If intResult <> 0 Then
                    LaunchBreakOnOffWrite = intResult

                    Exit Function
                End If
                If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                If intCounter > g_Setting.MaxRetry Then
                    LaunchBreakOnOffWrite = -5

                    Exit Function
                End If
                intCounter = intCounter + 1
            Loop
            ' The cache is set only after a matching echo, so a -5 or -9 result leaves the
            ' previously cached flag in place.
            m_LaunchBreakOnOff.Read = CInt(strResponse.Substring(10, 1))

            LaunchBreakOnOffWrite = 0
        Catch ex As Exception
            LaunchBreakOnOffWrite = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Read Alarm Silence On/Off
    '------------------------------------------------------------------------------------
    Public Overrides Function AlarmSilenceOnOffRead() As Integer
        ' Reads the alarm silence flag with XA "R" and keeps one decimal digit, leaving 0 when an
        ' ACK sits at index 10.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intResult As Integer

        Try
            m_AlarmSilenceOnOff.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XA"

            strCmd2 = "R" ' Read

            strCmd3 = ""
            strResponse = ""
            intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
            If intResult <> 0 Then
                AlarmSilenceOnOffRead = intResult

                Exit Function
            End If
            ' As in the other flag reads, the ACK test guards the digit parse, and a non-digit
            ' throws to -9.
            If strResponse.Substring(10, 1) <> ACK Then m_AlarmSilenceOnOff.Read = CInt(strResponse.Substring(10, 1))

            AlarmSilenceOnOffRead = 0
        Catch ex As Exception
            AlarmSilenceOnOffRead = -9
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' Write Alarm Silence On/Off
    '------------------------------------------------------------------------------------
    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
        ' Writes the alarm silence flag with the echo-and-retry loop and caches the echoed first
        ' digit.
        Dim strCmd1 As String
        Dim strCmd2 As String
        Dim strCmd3 As String
        Dim strResponse As String
        Dim intCounter As Integer
        Dim intResult As Integer
        Try
            ' Unlike the other writes here, this one clears the cache before sending, so any
            ' failed write leaves the cached flag at 0 rather than at its earlier value.
            m_AlarmSilenceOnOff.Read = 0
            ' Set timeout
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send Command
            strCmd1 = "XA"

            strCmd2 = "W"
            strCmd3 = isOn
            strResponse = ""
            intCounter = 1
            Do
                intResult = Me.MakeCmdStrAndSendCmdStr(strCmd1, strCmd2, strCmd3, EOT, strResponse, 19)
                If intResult <> 0 Then
                    AlarmSilenceOnOffWrite = intResult

                    Exit Function
                End If
                If strCmd3 = strResponse.Substring(10, strCmd3.Length) Then Exit Do
                If intCounter > g_Setting.MaxRetry Then
                    AlarmSilenceOnOffWrite = -5

                    Exit Function
                End If
                intCounter = intCounter + 1
            Loop
            m_AlarmSilenceOnOff.Read = CInt(strResponse.Substring(10, 1))

            AlarmSilenceOnOffWrite = 0
        Catch ex As Exception
            AlarmSilenceOnOffWrite = -9
        End Try
    End Function

#End Region

End Class
