' Reads and writes instrument settings over a text command protocol. Each method sets the
' communication timeout, sends a two-letter command with type R or W through
' MakeCmdStrAndSendCmdStr, and parses the reply that comes back in iSendStr, whose payload starts
' at character index 10. Writes resend the command until the reply echoes the sent parameter,
' giving up with ComErrorMismatch_5 after g_Setting.MaxRetry + 1 sends, and then store the echoed
' value in the field's Read member just as the reads do. The AW and SA commands exchange
' comma-separated per-sensor values, scaled with the decimal points in m_Point.Read, followed by
' two flag fields; the other commands exchange one character or four hex digits. A nonzero send
' result is returned unchanged, and any exception, including a reply too short to slice, becomes
' ComError_9.
Partial Public Class GX6000
    Inherits BaseDevice

#Region "AutoCAL"
    ''' <summary>
    ''' Fills m_TWAAlarm.Read from the AW reply: one converted value per sensor, then two flags
    ''' stored at SensorIsLo indexes 4 and 5 whatever SensorCmdCount is. If the reply has fewer than
    ''' SensorCmdCount + 2 fields, an index fails and the method returns ComError_9.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try

            '設定Timeout時間
            Me.m_CommTimeOut = g_Setting.TimeOutA
            ' A read sends an empty parameter, so only the mode and type identify the request.
            Dim iCmdMode As String = "AW"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iError As Integer

            ' A nonzero result means the exchange failed; it goes straight back to the caller and
            ' m_TWAAlarm is left untouched.
            iError = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iError <> 0 Then
                Return iError
            End If
            '==============================================
            '儀器回傳格式舉例:<STX>AWReadValue1,Value2,Value3,Value4,Value5,Value6<ETX><EOT>
            'Split(判斷值,分隔符號)
            '==============================================
            iSendStr = Mid(iSendStr, 11)
            ' With the previous Mid this drops the 10-character header and the last 4 trailer
            ' characters; e.g. a 40-character reply keeps original positions 11 to 36. A reply
            ' shorter than 14 characters gives a negative length here, which throws and ends in
            ' ComError_9.
            iSendStr = Mid(iSendStr, 1, Len(iSendStr) - 4)
            '依"，"分隔字串
            Dim iParayyter() As String = Split(iSendStr, ",")
            ' Fields 0 to SensorCmdCount - 1 are gas readings, each converted with the decimal
            ' point currently held in m_Point.Read.Point for the same sensor, so the stored values
            ' depend on that table having been filled.
            For i As Integer = 1 To Me.SensorCmdCount Step 1
                ''判斷是否有值低於最小小數點
                Dim iTempStr As String = iParayyter(i - 1)
                Me.m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(IsAddFormat, iTempStr, Me.m_Point.Read.Point(i - 1))
            Next
            ' Only an exact "L" sets the flag to True; "H", a blank or any other text gives False.
            ' The flags sit right after the sensor values, so with SensorCmdCount = 4 they are
            ' fields 4 and 5.
            Me.m_TWAAlarm.Read.SensorIsLo(4) = CBool(IIf(iParayyter(Me.SensorCmdCount) = "L", True, False))
            Me.m_TWAAlarm.Read.SensorIsLo(5) = CBool(IIf(iParayyter(Me.SensorCmdCount + 1) = "L", True, False))
            Return 0
        Catch ex As Exception
        End Try

        ' Reached only when an exception was swallowed by the Catch above.
        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Sends the AW write with one padded value per sensor, followed by sensorStr(4) and
    ''' sensorStr(5). sensorStr therefore needs at least six entries (more if SensorCmdCount is
    ''' larger), and sensorValue needs SensorCmdCount entries. Once the echo matches,
    ''' m_TWAAlarm.Read is refreshed from that echo instead of through a separate read.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue As Single(), ByVal sensorStr As String()) As Integer
        Try
            '設定Timeout時間
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "AW"
            Dim iCmdType As String = "W"
            Dim iParameter As String = ""
            Dim iFomatStr As String = ""
            Dim iError, iRetryTimes As Integer
            Dim iWriteStr As String

            For i As Integer = 0 To Me.SensorCmdCount - 1 Step 1
                'Wch 是H要量自己PPM值其他為L使用原廠值設定
                If i < 4 OrElse sensorStr(i) = "H" Then
                    iWriteStr = g_ClsOther.GasValueAtFormatSendPoint(IsAddFormat, sensorValue(i), m_Point.Read.Point(i))
                Else
                    iWriteStr = g_ClsOther.GasValueAtFormatSendPoint(IsAddFormat, sensorValue(i), m_Point.Read.Point_l(i))
                End If
                ' Each value is right-aligned to at least five characters; e.g. formatted "12.5"
                ' becomes " 12.5". iFomatStr is empty only for the first field, so the string
                ' never starts with a comma.
                iParameter = iParameter & iFomatStr & iWriteStr.PadLeft(5, " ")
                iFomatStr = ","
            Next
            ' The flags always come from sensorStr indexes 4 and 5; e.g. two sensors with flags H
            ' and L give " 12.5,    3,H,L".
            For i As Integer = 4 To 5
                iParameter = iParameter & iFomatStr & sensorStr(i)
            Next

            Dim iSendStr As String = ""
            iRetryTimes = 1
            Do
                ' Each attempt resends the whole command, and iSendStr is overwritten with the new
                ' reply.
                iError = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                '確認是否有問題
                If iError <> 0 Then
                    Return iError
                End If
                '確定設定機面與下載到機器的數值是否不一致
                If iParameter = iSendStr.Substring(10, iParameter.Length) Then Exit Do
                ' Reached on a mismatch: the payload from index 10 must equal the sent parameter
                ' character for character. With MaxRetry = 2, sends happen at iRetryTimes 1, 2 and
                ' 3, and the third mismatch returns ComErrorMismatch_5.
                If iRetryTimes > g_Setting.MaxRetry Then
                    Return g_enmError.ComErrorMismatch_5
                End If
                iRetryTimes += 1
            Loop
            '==============================================
            '儀器回傳格式舉例:<STX>AWReadValue1,Value2,Value3,Value4,Value5,Value6<ETX><EOT>
            'Split(判斷值,分隔符號)
            '==============================================
            iSendStr = Mid(iSendStr, 11)
            ' The verified echo is trimmed and parsed the same way as in TWAAlarmRead, so the
            ' stored values are what the device accepted.
            iSendStr = Mid(iSendStr, 1, Len(iSendStr) - 4)
            '依"，"分隔字串
            Dim iParayyter() As String = Split(iSendStr, ",")
            For i As Integer = 1 To Me.SensorCmdCount Step 1
                ''判斷是否有值低於最小小數點
                Dim iTempStr As String = iParayyter(i - 1)
                Me.m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(IsAddFormat, iTempStr, Me.m_Point.Read.Point(i - 1))
            Next
            Me.m_TWAAlarm.Read.SensorIsLo(4) = CBool(IIf(iParayyter(Me.SensorCmdCount) = "L", True, False))
            Me.m_TWAAlarm.Read.SensorIsLo(5) = CBool(IIf(iParayyter(Me.SensorCmdCount + 1) = "L", True, False))
            Return 0
        Catch ex As Exception
        End Try

        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Same reply layout and parsing as TWAAlarmRead, but with the SA command, and it fills
    ''' m_AutoCALDensity.Read.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try

            '設定Timeout時間
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SA"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iError As Integer

            iError = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iError <> 0 Then
                Return iError
            End If
            '==============================================
            '儀器回傳格式舉例:<STX>AWReadValue1,Value2,Value3,Value4,Value5,Value6<ETX><EOT>
            'Split(判斷值,分隔符號)
            '==============================================
            iSendStr = Mid(iSendStr, 11)
            iSendStr = Mid(iSendStr, 1, Len(iSendStr) - 4)
            '依"，"分隔字串
            Dim iParayyter() As String = Split(iSendStr, ",")
            For i As Integer = 1 To Me.SensorCmdCount Step 1
                ''判斷是否有值低於最小小數點
                Dim iTempStr As String = iParayyter(i - 1)
                ' Uses the same Point table as the alarm values, so both commands share one
                ' decimal-point layout.
                Me.m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(IsAddFormat, iTempStr, Me.m_Point.Read.Point(i - 1))
            Next
            Me.m_AutoCALDensity.Read.SensorIsLo(4) = CBool(IIf(iParayyter(Me.SensorCmdCount) = "L", True, False))
            Me.m_AutoCALDensity.Read.SensorIsLo(5) = CBool(IIf(iParayyter(Me.SensorCmdCount + 1) = "L", True, False))
            Return 0
        Catch ex As Exception
        End Try

        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Builds the SA parameter exactly as TWAAlarmWrite does. An echo that differs from it can
    ''' still be accepted, but only in fields 6 or 7 and only when the reply field two places
    ''' earlier is "*****"; any other difference triggers a resend.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue As Single(), ByVal sensorStr As String()) As Integer
        Try
            '設定Timeout時間
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SA"
            Dim iCmdType As String = "W"
            Dim iParameter As String = ""
            Dim iFomatStr As String = ""
            Dim iError, iRetryTimes As Integer
            Dim iWriteStr As String
            ' i is declared at method level because its value after the field-comparison loop is
            ' tested to tell a finished scan from an early Exit For.
            Dim i As Integer
            ' These are late-bound arrays: iAryBefore holds the reply fields and iAryAfter the
            ' sent fields. After the retry loop, iAryBefore is reused for the final parse.
            Dim iAryBefore As Array
            Dim iAryAfter As Array

            For i = 0 To Me.SensorCmdCount - 1 Step 1
                'Wch 是H要量自己PPM值其他為L使用原廠值設定
                If i < 4 OrElse sensorStr(i) = "H" Then
                    iWriteStr = g_ClsOther.GasValueAtFormatSendPoint(IsAddFormat, sensorValue(i), m_Point.Read.Point(i))
                Else
                    iWriteStr = g_ClsOther.GasValueAtFormatSendPoint(IsAddFormat, sensorValue(i), m_Point.Read.Point_l(i))
                End If
                iParameter = iParameter & iFomatStr & iWriteStr.PadLeft(5, " ")
                iFomatStr = ","
            Next
            For i = 4 To 5
                iParameter = iParameter & iFomatStr & sensorStr(i)
            Next

            Dim iSendStr As String = ""
            iRetryTimes = 1
            Do
                iError = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                '確認是否有問題
                If iError <> 0 Then
                    Return iError
                End If
                '確定設定機面與下載到機器的數值是否不一致
                If iParameter = iSendStr.Substring(10, iParameter.Length) Then Exit Do
                ' The exact match failed, so the header and trailer are stripped and the fields
                ' are compared one by one to allow the fullscale exception.
                iSendStr = Mid(iSendStr, 11)
                iSendStr = Mid(iSendStr, 1, Len(iSendStr) - 4)
                iAryBefore = Split(iSendStr, ",")
                iAryAfter = Split(iParameter, ",")
                ' The scan runs over the reply's field count. A reply with more fields than were
                ' sent makes iAryAfter(i) throw, which ends in ComError_9.
                For i = 0 To iAryBefore.Length - 1
                    If iAryBefore(i) <> iAryAfter(i) Then
                        ' A difference is excused only at field 6 or 7 when the reply field at i -
                        ' 2 (4 or 5) reads "*****"; e.g. "*****" in field 4 lets field 6 differ.
                        ' Any other difference leaves the loop early with i below the field count.
                        If i = 6 Or i = 7 Then
                            If iAryBefore(i - 2) = "*****" Then '如果是fullscale 就不要再比了  "XXXXXX,XXXXXX,XXXXXX,XXXXXX,XXXXXX,XXXXXX,XXXXXX"    (-2 是因應格式)預設
                                Continue For
                            End If
                        End If
                        Exit For
                    End If
                Next

                ' A For that runs to the end leaves i equal to the field count, so every
                ' difference was excused and the echo is accepted; e.g. with 8 fields a full scan
                ' leaves i = 8, which is greater than 7.
                If i > iAryBefore.Length - 1 Then
                    Exit Do
                End If

                ' Same limit as the other writes: MaxRetry + 1 sends in total before
                ' ComErrorMismatch_5.
                If iRetryTimes > g_Setting.MaxRetry Then
                    Return g_enmError.ComErrorMismatch_5
                End If
                iRetryTimes += 1
            Loop
            '==============================================
            '儀器回傳格式舉例:<STX>AWReadValue1,Value2,Value3,Value4,Value5,Value6<ETX><EOT>
            'Split(判斷值,分隔符號)
            '==============================================
            iSendStr = Mid(iSendStr, 11)
            iSendStr = Mid(iSendStr, 1, Len(iSendStr) - 4)
            '依"，"分隔字串
            iAryBefore = Split(iSendStr, ",")
            ' iIndex is used here because i still holds the result of the comparison scan.
            For iIndex As Integer = 1 To Me.SensorCmdCount Step 1
                ''判斷是否有值低於最小小數點
                Dim iTempStr As String = iAryBefore(iIndex - 1)
                Me.m_AutoCALDensity.Read.SensorValue(iIndex - 1) = g_ClsOther.CheckToGasValuePoint(IsAddFormat, iTempStr, Me.m_Point.Read.Point(iIndex - 1))
            Next
            Me.m_AutoCALDensity.Read.SensorIsLo(4) = CBool(IIf(iAryBefore(Me.SensorCmdCount) = "L", True, False))
            Me.m_AutoCALDensity.Read.SensorIsLo(5) = CBool(IIf(iAryBefore(Me.SensorCmdCount + 1) = "L", True, False))
            Return 0
        Catch ex As Exception
        End Try

        Return g_enmError.ComError_9
    End Function
#End Region

#Region "Parameter"
    ''' <summary>
    ''' Reads the AP setting as the one character at reply index 10. Read is reset to 0 first, so it
    ''' stays 0 when the send fails or when that character is gACK.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            Me.m_AlarmPattern.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "AP"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iResultTtemp As Integer

            iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iResultTtemp <> 0 Then
                Return iResultTtemp
            End If
            ' A bare acknowledgment at index 10 means no value came back, so the reset value is
            ' kept.
            If iSendStr.Substring(10, 1) <> gACK Then
                Me.m_AlarmPattern.Read = iSendStr.Substring(10, 1)
            End If

            Return 0

        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Sends isOn as decimal text (1 becomes "1") and resends until the reply echoes it at index
    ''' 10. Read is not reset first, so on failure it keeps its previous value.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "AP"
            Dim iCmdType As String = "W"
            Dim iParameter As String = isOn
            Dim iSendStr As String = ""
            Dim iResultTtemp, iRetryTimes As Integer

            iRetryTimes = 1
            Do
                iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                If iResultTtemp <> 0 Then
                    Return iResultTtemp
                End If
                ' The whole parameter is compared, e.g. both characters of "10", but only the
                ' first character is stored below.
                If iParameter <> iSendStr.Substring(10, iParameter.Length) Then
                    If iRetryTimes > g_Setting.MaxRetry Then
                        Return g_enmError.ComErrorMismatch_5
                    End If
                    iRetryTimes += 1
                Else
                    Exit Do
                End If
            Loop
            ' Only the first echoed character is stored, not the full parameter.
            Me.m_AlarmPattern.Read = iSendStr.Substring(10, 1)
            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function

    ''' <summary>
    ''' Reads XP as four hex digits at index 10 and assigns "&amp;H" plus those digits; e.g. "003C"
    ''' gives "&amp;H003C", which VB converts to 60 when assigned to a numeric Read. There is no
    ''' gACK check here, so a reply shorter than 14 characters throws on Substring and returns
    ''' ComError_9.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleRead() As Integer
        Try
            Me.m_IntervalTrendCycle.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "XP"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iResultTtemp As Integer

            iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iResultTtemp <> 0 Then
                Return iResultTtemp
            End If
            m_IntervalTrendCycle.Read = "&H" & iSendStr.Substring(10, 4)
            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Read is reset to 0 before sending, so any failure leaves it at 0 rather than at its previous
    ''' value.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            Me.m_IntervalTrendCycle.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "XP"
            Dim iCmdType As String = "W"
            ' Encodes the value as upper-case hex padded to four digits, e.g. 60 becomes "3C" and
            ' then "003C". Values above &HFFFF give more digits: all of them are compared in the
            ' echo check, but only the first four are stored below.
            Dim iParameter As String = Hex(intervalTrendCycle).PadLeft(4, "0")
            Dim iSendStr As String = ""
            Dim iResultTtemp, iRetryTimes As Integer

            iRetryTimes = 1 '修改次數
            Do
                ' Resends until the reply at index 10 repeats the hex string, for at most MaxRetry
                ' + 1 sends.
                iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                If iResultTtemp <> 0 Then
                    Return iResultTtemp
                End If
                If iParameter <> iSendStr.Substring(10, iParameter.Length) Then
                    If iRetryTimes > g_Setting.MaxRetry Then
                        Return g_enmError.ComErrorMismatch_5
                    End If
                    iRetryTimes += 1
                Else
                    Exit Do
                End If
            Loop
            ' Stores the verified echo with the same "&H" conversion as IntervalTrendCycleRead.
            m_IntervalTrendCycle.Read = "&H" & iSendStr.Substring(10, 4)
            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function

    ''' <summary>
    ''' Same one-character read as AlarmPatternRead, using the SD command and m_CalibrationReminder.
    ''' </summary>
    Public Overrides Function CalibrationReminderRead() As Integer
        Try
            Me.m_CalibrationReminder.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SD"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iResultTtemp As Integer

            iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iResultTtemp <> 0 Then
                Return iResultTtemp
            End If
            If iSendStr.Substring(10, 1) <> gACK Then
                Me.m_CalibrationReminder.Read = iSendStr.Substring(10, 1)
            End If

            Return 0

        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Same echo-verified one-character write as AlarmPatternWrite, using SD;
    ''' m_CalibrationReminder.Read is not reset before sending.
    ''' </summary>
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SD"
            Dim iCmdType As String = "W"
            Dim iParameter As String = isOn
            Dim iSendStr As String = ""
            Dim iResultTtemp, iRetryTimes As Integer

            iRetryTimes = 1
            Do
                iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                If iResultTtemp <> 0 Then
                    Return iResultTtemp
                End If
                If iParameter <> iSendStr.Substring(10, iParameter.Length) Then
                    If iRetryTimes > g_Setting.MaxRetry Then
                        Return g_enmError.ComErrorMismatch_5
                    End If
                    iRetryTimes += 1
                Else
                    Exit Do
                End If
            Loop
            Me.m_CalibrationReminder.Read = iSendStr.Substring(10, 1)
            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function

    ''' <summary>
    ''' Same one-character SM read as AlarmPatternRead, except the character is trimmed, so a space
    ''' at index 10 is stored as an empty string.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Try
            Me.m_CalibrationPeriodCheckMethod.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SM"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iResultTtemp As Integer

            iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iResultTtemp <> 0 Then
                Return iResultTtemp
            End If
            If iSendStr.Substring(10, 1) <> gACK Then
                Me.m_CalibrationPeriodCheckMethod.Read = iSendStr.Substring(10, 1).Trim

            End If

            Return 0

        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Sends checkMethod as decimal text, verifies the echo, then stores the first echoed character
    ''' trimmed, as CalibrationPeriodCheckMethodRead does.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SM"
            Dim iCmdType As String = "W"
            Dim iParameter As String = checkMethod
            Dim iSendStr As String = ""
            Dim iResultTtemp, iRetryTimes As Integer

            iRetryTimes = 1
            Do
                iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                If iResultTtemp <> 0 Then
                    Return iResultTtemp
                End If
                If iParameter <> iSendStr.Substring(10, iParameter.Length) Then
                    If iRetryTimes > g_Setting.MaxRetry Then
                        Return g_enmError.ComErrorMismatch_5
                    End If
                    iRetryTimes += 1
                Else
                    Exit Do
                End If
            Loop

            Me.m_CalibrationPeriodCheckMethod.Read = iSendStr.Substring(10, 1).Trim

            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function

    ''' <summary>
    ''' The SC read combines the gACK check with four-hex-digit decoding: an acknowledgment-only
    ''' reply leaves Read at 0, and a non-ACK reply shorter than 14 characters throws and returns
    ''' ComError_9.
    ''' </summary>
    Public Overrides Function CalibrationIntervalRead() As Integer
        Try
            Me.m_CalibrationInterval.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SC"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iResultTtemp As Integer

            iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iResultTtemp <> 0 Then
                Return iResultTtemp
            End If
            If iSendStr.Substring(10, 1) <> gACK Then
                Me.m_CalibrationInterval.Read = "&H" & iSendStr.Substring(10, 4)
            End If

            Return 0

        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' Hex-encodes calibrationPeriod like IntervalTrendCycleWrite (e.g. 90 becomes "005A"),
    ''' verifies the echo, then stores the four decoded digits. Read is not reset first.
    ''' </summary>
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "SC"
            Dim iCmdType As String = "W"
            Dim iParameter As String = Hex(calibrationPeriod).PadLeft(4, "0")
            Dim iSendStr As String = ""
            Dim iResultTtemp, iRetryTimes As Integer

            iRetryTimes = 1
            Do
                iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                If iResultTtemp <> 0 Then
                    Return iResultTtemp
                End If
                If iParameter <> iSendStr.Substring(10, iParameter.Length) Then
                    If iRetryTimes > g_Setting.MaxRetry Then
                        Return g_enmError.ComErrorMismatch_5
                    End If
                    iRetryTimes += 1
                Else
                    Exit Do
                End If
            Loop
            Me.m_CalibrationInterval.Read = "&H" & iSendStr.Substring(10, 4)
            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function

    ''' <summary>
    ''' XW read of one character, handled like AlarmPatternRead, including the gACK check and the
    ''' reset to 0.
    ''' </summary>
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Try
            Me.m_DataLogOverwriteOnOff.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "XW"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iResultTtemp As Integer

            iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iResultTtemp <> 0 Then
                Return iResultTtemp
            End If
            If iSendStr.Substring(10, 1) <> gACK Then
                Me.m_DataLogOverwriteOnOff.Read = iSendStr.Substring(10, 1)
            End If

            Return 0

        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function
    ''' <summary>
    ''' XW write of isOn, verified and stored like AlarmPatternWrite.
    ''' </summary>
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "XW"
            Dim iCmdType As String = "W"
            Dim iParameter As String = isOn
            Dim iSendStr As String = ""
            Dim iResultTtemp, iRetryTimes As Integer

            iRetryTimes = 1
            Do
                iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
                If iResultTtemp <> 0 Then
                    Return iResultTtemp
                End If
                If iParameter <> iSendStr.Substring(10, iParameter.Length) Then
                    If iRetryTimes > g_Setting.MaxRetry Then
                        Return g_enmError.ComErrorMismatch_5
                    End If
                    iRetryTimes += 1
                Else
                    Exit Do
                End If
            Loop
            Me.m_DataLogOverwriteOnOff.Read = iSendStr.Substring(10, 1)
            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function

    ''' <summary>
    ''' XT read decoded like IntervalTrendCycleRead: four hex digits at index 10, no gACK check, and
    ''' Read reset to 0 before the send.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeRead() As Integer
        Try
            Me.m_LCDBacklightTime.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim iCmdMode As String = "XT"
            Dim iCmdType As String = "R"
            Dim iParameter As String = ""
            Dim iSendStr As String = ""
            Dim iResultTtemp As Integer

            iResultTtemp = MakeCmdStrAndSendCmdStr(iCmdMode, iCmdType, iParameter, gEOT, iSendStr, 19)
            If iResultTtemp <> 0 Then
                Return iResultTtemp
            End If
            m_LCDBacklightTime.Read = "&H" & iSendStr.Substring(10, 4)
            Return 0
        Catch ex As Exception
        End Try
        Return g_enmError.ComError_9
    End Function
#End Region

End Class
