' Reads and writes device settings by exchanging short text commands. Each method sets
' m_CommTimeOut from g_Setting.TimeOutA, builds a two-letter command with an R, W or C option and
' a payload, and passes it to MakeCmdStrAndSendCmdStr, which fills the reply string res. Every
' parse reads from index 10, where the reply payload starts. Decoded values are cached in member
' fields such as m_CalibrationInterval, m_AutoZero or m_StationID, for the properties and callers
' to read later. Write methods resend until the reply echoes the sent payload. Methods return 0 on
' success, pass through a nonzero send result unchanged, return -5 when the echo never matches,
' and return -9 on any exception.
Imports DockingPC2.General.HexSingle
Imports DockingPC2.General

Partial Public Class CX5
    Inherits BaseDevice
    '✩ 1S to 60S
    '✩ ON~0x01 : OFF~0x00
    '======================================================================================================
    '【機能】
    '　　Write calibration period
    '
    '【備考】
    ' 24 hours at 0 to 2,880 (hours)
    '======================================================================================================
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        ' Returns 0 on success, the send result when it is nonzero, -5 when the echo never
        ' matches, and -9 on any exception. m_CalibrationInterval.Read is updated only on the
        ' success path.
        Try
            ' Set on every call rather than once, so this exchange uses TimeOutA whatever timeout
            ' an earlier exchange left in m_CommTimeOut.
            m_CommTimeOut = g_Setting.TimeOutA

            ' SC is the calibration period command, and W selects a write; the other methods pair
            ' each command with R to read, W to write or C to query results.
            Dim cmd As String = "SC"
            Dim opt_s As String = "W"
            ' The period is sent as at least four uppercase hex digits. For example, 24 gives Hex
            ' "18", padded to "0018", and 2880 gives "B40", padded to "0B40".
            Dim opt_b As String = Conversion.Hex(calibrationPeriod).PadLeft(4, "0"c)

            Dim res As String = ""
            Dim Ret As Integer
            Dim retry_count As Integer = 1

            ' Each pass sends the whole command again. retry_count starts at 1 and is tested only
            ' after a mismatch, so MaxRetry = 2 allows three sends (counts 1, 2 and 3, failing
            ' when 3 > 2), and MaxRetry = 0 allows exactly one.
            Do While (True)
                ' The reply is written into res. Its payload begins at zero-based index 10, the
                ' offset every parse in this class uses.
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If

                ' The device echoes the accepted payload at index 10, and comparing exactly
                ' opt_b.Length characters confirms the write. A reply shorter than 10 plus that
                ' length throws, which ends in -9.
                If opt_b = res.Substring(10, opt_b.Length) Then
                    Exit Do
                End If
                If (retry_count > g_Setting.MaxRetry) Then
                    Return -5
                End If
                retry_count += 1
            Loop

            ' Parses the echoed four hex digits rather than the argument; for example, "&H0018"
            ' gives 24. The cache therefore holds what the device reported.
            m_CalibrationInterval.Read = CType("&H" & res.Substring(10, 4), Integer)

            Return 0

        Catch ex As Exception
            ' Any exception ends here as -9 without logging. Examples are
            ' ArgumentOutOfRangeException from a short reply and InvalidCastException from an echo
            ' that is not hex.
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Read Cal Reminder mode(ON/OFF status)
    '
    '【備考】
    '　　ON = 0x01 / OFF = 0x00
    '======================================================================================================
    Public Overrides Function CalibrationReminderRead() As Integer
        Try
            ' Cleared before sending, so a failed send, an exception or an ACK-only reply leaves
            ' no value from an earlier read.
            m_CalibrationReminder.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SD"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            If res.Substring(10, 1) <> chACK Then
                ' An ACK at the payload position carries no value and keeps the cleared field. Any
                ' other character is parsed as a decimal digit, so "1" gives 1 and a non-digit
                ' throws into -9.
                m_CalibrationReminder.Read = CType(res.Substring(10, 1), Integer)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Write Cal Reminder mode(ON/OFF status)
    '
    '【備考】
    '　　ON = 0x01 / OFF = 0x00
    '======================================================================================================
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        ' Uses the same echo-and-retry loop as CalibrationIntervalWrite. The payload is the
        ' decimal text of isOn, so 1 becomes "1" and only one echoed character is compared.
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SD"
            Dim opt_s As String = "W"
            Dim opt_b As String = CStr(isOn)
            Dim res As String = ""

            Dim Ret As Integer
            Dim retry_count As Integer = 1

            Do While (True)
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If

                If opt_b = res.Substring(10, opt_b.Length) Then
                    Exit Do
                End If
                If (retry_count > g_Setting.MaxRetry) Then
                    Return -5
                End If
                retry_count += 1
            Loop

            ' Stores the digit the device echoed, so the cache matches the confirmed setting even
            ' if isOn had more digits than are read back here.
            m_CalibrationReminder.Read = CType(res.Substring(10, 1), Integer)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '***************************************************************************************
    ' PROPERTY : OneTouchCalOnOff
    ' R/W :            - 
    ' Data Type :      Integer
    ' Default Value :  - 
    ' Unit :           -
    ' Comment :        One Touch Cal On Off
    '***************************************************************************************
    Public ReadOnly Property OneTouchCalOnOff() As Integer
        Get
            ' Returns the value cached by OneTouchCalTimeRead or OneTouchCalTimeWrite; reading
            ' this property does not talk to the device.
            Return m_OneTouchOnOff
        End Get
    End Property

    '***************************************************************************************
    ' PROPERTY : OneTouchCalTime
    ' R/W :            - 
    ' Data Type :      Integer
    ' Default Value :  - 
    ' Unit :           -
    ' Comment :        One Touch Cal On Time
    '***************************************************************************************
    Public ReadOnly Property OneTouchCalTime() As Integer
        Get
            ' m_OneTouchTime is cleared at the start of both OneTouchCalTimeRead and
            ' OneTouchCalTimeWrite, so after a failed call it no longer holds the earlier
            ' duration.
            Return m_OneTouchTime
        End Get
    End Property
    '======================================================================================================
    '【機能】
    '　　Read 1touch cal mode-ON/OFF and duration
    '
    '【備考】
    '　　On duration value = 01 to 60
    '　　Turn OFF = 0x00 / ON = 0x01
    '======================================================================================================
    Public Function OneTouchCalTimeRead() As Integer
        Try
            ' Only the duration is cleared here; m_OneTouchOnOff keeps its previous value if the
            ' exchange fails.
            m_OneTouchTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SE"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            ' The payload is one hex digit for on/off at index 10, a separator at 11 that is
            ' skipped, and two hex digits for the duration at 12 and 13. For example, "1,3C" gives
            ' on = 1 and time = 60.
            m_OneTouchOnOff = CType("&H" & res.Substring(10, 1), Integer)
            m_OneTouchTime = CType("&H" & res.Substring(12, 2), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Write 1touch cal mode-ON/OFF and duration
    '
    '【備考】
    '　　On duration value = 01 to 60
    '　　Turn OFF = 0x00 / ON = 0x01
    '======================================================================================================
    Public Function OneTouchCalTimeWrite(ByVal onoff As Integer, ByVal dat As Integer) As Integer
        Try
            m_OneTouchTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SE"
            Dim opt_s As String = "W"
            ' Mirrors the read layout. onoff = 1 and dat = 60 give "1," & "3C" = "1,3C", and dat =
            ' 5 is padded to "05", so a four-character echo is compared.
            Dim opt_b As String = Conversion.Hex(onoff) & "," & _
                                  Conversion.Hex(dat).PadLeft(2, "0"c)
            Dim res As String = ""

            Dim Ret As Integer
            Dim retry_count As Integer = 1

            Do While (True)
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If

                If opt_b = res.Substring(10, opt_b.Length) Then
                    Exit Do
                End If
                If retry_count > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry_count += 1
            Loop

            ' Read back with the same offsets as OneTouchCalTimeRead. Those offsets line up only
            ' while Hex(onoff) is a single digit, which means onoff is 0 to 15.
            m_OneTouchOnOff = CType("&H" & res.Substring(10, 1), Integer)
            m_OneTouchTime = CType("&H" & res.Substring(12, 2), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Demand Zero status 読み込み
    '
    '【備考】
    '　　　1.MainがA, m_DemandZeroに直接読む
    '======================================================================================================
    Public Overrides Function DemandZeroRead() As Integer
        Try
            ' Data1 is cleared first, so a failed read does not leave an earlier status behind.
            m_DemandZero.Data1 = Nothing

            Dim Ret As Integer

            ' Timeを指定する
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SG"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            ' The status is parsed as one hex digit, so "A" gives 10, where the decimal CType used
            ' by the reminder and auto zero reads would throw.
            m_DemandZero.Data1 = CType("&H" & res.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Demand Zero Write
    '======================================================================================================
    Public Overrides Function DemandZeroWrite(ByVal DemandZero As Integer) As Integer
        Try
            Dim Ret As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SG"
            Dim opt_s As String = "W"
            ' Unpadded hex text, so 1 gives "1", 10 gives "A" and 16 gives "10". The echo
            ' comparison uses whatever length results.
            Dim opt_b As String = Conversion.Hex(DemandZero)
            Dim res As String = ""

            Dim retry_count As Integer = 1

            Do While (True)
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If

                If opt_b = res.Substring(10, opt_b.Length) Then
                    Exit Do
                End If
                If (retry_count > g_Setting.MaxRetry) Then
                    Return -5
                End If
                retry_count += 1
            Loop

            ' The single character is read as one hex digit, as in DemandZeroRead.
            m_DemandZero.Data1 = CType("&H" & res.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Auto zero status 読み込む
    '
    '【備考】
    '　　0x00 = Normal / 0x01 = 設定,解除するために教える
    '======================================================================================================
    Public Overrides Function AutoZeroRead() As Integer
        Try
            ' Cleared first, so both a failed exchange and a non-numeric reply leave the field
            ' empty rather than stale.
            m_AutoZero.Read = Nothing

            Dim Ret As Integer

            ' Timeを指定する
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SJ"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            If IsNumeric(res.Substring(10, 1)) = True Then
                ' Only a numeric character is stored. A non-digit, such as an ACK, leaves the
                ' field cleared instead of throwing as CalibrationReminderRead would.
                m_AutoZero.Read = CType(res.Substring(10, 1), Integer)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Auto zero Write
    '======================================================================================================
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SJ"
            Dim opt_s As String = "W"
            ' Decimal text, unlike the hex used by DemandZeroWrite; for values 0 to 9 the two give
            ' the same single character.
            Dim opt_b As String = CStr(AutoZero)
            Dim res As String = ""

            Dim Ret As Integer
            Dim retry_count As Integer = 1

            Do While (True)
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If

                If opt_b = res.Substring(10, opt_b.Length) Then
                    Exit Do
                End If
                If (retry_count > g_Setting.MaxRetry) Then
                    Return -5
                End If
                retry_count += 1
            Loop

            ' Stores the echoed digit as a decimal integer, matching the parse in AutoZeroRead.
            m_AutoZero.Read = CType(res.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    '======================================================================================================
    '【機能】
    '　　Cal Next Period Time Check Method read
    '
    '【備考】
    '　　Input = 0x00 / Hours = 0x01
    '======================================================================================================
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Try
            ' Cleared first, so an ACK reply or a failure leaves no previous method value.
            m_CalibrationPeriodCheckMethod.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SM"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            If res.Substring(10, 1) <> chACK Then
                ' Trim turns a blank character into an empty string, which CType cannot convert,
                ' so a space here returns -9 instead of storing a value. An ACK is excluded by the
                ' test above.
                m_CalibrationPeriodCheckMethod.Read = CType(res.Substring(10, 1).Trim(), Integer)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Cal Next Period Time Check Method Write
    '
    '【備考】
    '　　Input = 0x00 / Hours = 0x01
    '======================================================================================================
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SM"
            Dim opt_s As String = "W"
            ' Decimal text of checkMethod, so 0 or 1 becomes a one-character payload and a
            ' one-character echo check.
            Dim opt_b As String = CStr(checkMethod)
            Dim res As String = ""

            Dim Ret As Integer
            Dim retry_count As Integer = 1

            Do While (True)
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If

                If opt_b = res.Substring(10, opt_b.Length) Then
                    Exit Do
                End If
                If retry_count > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry_count += 1
            Loop

            ' Parses the echoed digit the same way as CalibrationPeriodCheckMethodRead, including
            ' the Trim.
            m_CalibrationPeriodCheckMethod.Read = CType(res.Substring(10, 1).Trim(), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　LastCalibration date read
    '======================================================================================================
    Public Overrides Function LastCalibrationRead() As Integer
        ' m_LastCalibration is not cleared first. If the reply runs out of items, records stored
        ' earlier in this call stay, and later records keep values from an earlier call.
        Try

            Dim Ret As Integer
            Dim cnt As Integer
            Dim itm() As String

            ' Timeを指定する
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SO"      '<-SensorCmd, command
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            ' Mid is 1-based, so start 11 drops the same ten leading characters that Substring(10,
            ' ...) skips elsewhere.
            res = Mid(res, 11)                      'SOの位置がわかる
            res = Mid(res, 1, Len(res) - 4)         'EOT+CRC2バイトの長さ
            ' Each comma-separated item is one record. Each item needs at least 22 characters for
            ' the three Substring calls below.
            itm = Split(res, ",")

            'データをセットする
            For cnt = 1 To SensorCmdCount + 1
                ' Covers SensorCmdCount + 1 items, one more than the sensor loops in
                ' ZeroCalibrationRead and ZeroCalibrationCheck. A reply with fewer items throws
                ' IndexOutOfRangeException and returns -9 after the earlier records were stored.
                Dim tmp As String
                'まず、calibrationdateを読み込む
                tmp = itm(cnt - 1).Substring(0, 12)
                ' Characters 0 to 11 go to yyMMddHHmmss2DateTime. Characters 12 to 16 are Before
                ' and 17 to 21 are After, each parsed as Single; for example, "012.5" gives 12.5.
                m_LastCalibration.Read.CalDate(cnt - 1) = yyMMddHHmmss2DateTime(tmp)

                tmp = itm(cnt - 1).Substring(12, 5)                      'Before
                m_LastCalibration.Read.Before(cnt - 1) = CType(tmp, Single)

                tmp = itm(cnt - 1).Substring(17, 5)                      'After
                m_LastCalibration.Read.After(cnt - 1) = CType(tmp, Single)
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    '======================================================================================================
    '【機能】
    '　　Zero Calibration Read
    '******************************************************************************************************************
    ' HResへ向かう
    'res:010<sch>SZ,R00FFFFFFFF,001E990C00,FFFFFFFF,000062617d,FFFFFFFF,00000006b3,FFFF<etx>
    '   123456789a123456789b123456789c123456789d123456789e123456789f
    ' 6個のLongintなので、18+1 (文字数＝36バイト) ４つ*6=24
    '******************************************************************************************************************
    '======================================================================================================
    Public Overrides Function ZeroCalibrationRead() As Integer
        Try
            ' m_ZeroCalibration.Read is not cleared first, so if a Substring throws partway, later
            ' sensors keep their earlier values.
            Dim Ret As Integer
            Dim cnt As Integer

            ' Timeを指定する
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SZ"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            'データをセット(DDDDDDDD)
            Dim strval As String

            Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            For cnt = 1 To SensorCmdCount
                ' Each sensor takes eight characters plus one separator, so sensor cnt starts at
                ' 10 + (cnt - 1) * 9. That gives index 10 for the first sensor, 19 for the second
                ' and 28 for the third.
                strval = res.Substring(10 + (cnt - 1) * 9, 8).Trim

                'ダミーかどうかチェック
                If strval = "DDDDDDDD" Then
                    ' The all-D pattern is stored as -1.0 and never passed to Hex2Single.
                    m_ZeroCalibration.Read.SensorValue(cnt - 1) = -1.0F
                Else
                    ' Hex2Single, from the imported HexSingle, converts the eight hex characters
                    ' into the stored Single.
                    m_ZeroCalibration.Read.SensorValue(cnt - 1) = Hex2Single(strval)
                End If
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    '======================================================================================================
    '【機能】
    '　　Zero Calibration 実行する
    '
    '【備考】
    '　　（１）Zero Calibration機能実行
    '　　（２）Zero設定アラームステータス　読み込み
    '	 LIMIT_ZEROERR = 0x4004    LIMIT_ZEROCAL = &H4004 Zero設定アラーム復旧中. 
    '  LIMIT_NOTZERO = 0x4005    LIMIT_NOTZERO = &H4005 Zero設定されていない. 
    '======================================================================================================
    Public Overrides Function ZeroCalibrationWrite() As Integer
        ' Only starts zero calibration. The empty W payload is neither echoed nor retried, so 0
        ' means only that the send succeeded. Per-sensor results are fetched afterwards by
        ' ZeroCalibrationCheck, which uses option C on the same SZ command.
        Try
            ' Timeを指定する
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SZ"
            Dim opt_s As String = "W"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Zero Calibration 結果を読み込む
    'res:010<ack>SZ,C,0,1,0,1,<etx>
    '   123456789a123456789b123456789c123456
    ' 6個なので、1*6+1 (文字数＝13バイト) 
    '【備考】
    '		SensorID
    '		=0…OK,=2,1,4…NG (Zero Calibration fail. Change the sensor or parts. )・・・２
    '		空白…sensor off
    '======================================================================================================
    Public Overrides Function ZeroCalibrationCheck() As Integer
        ' Results go into m_ZeroCalibration.Write.SensorIsOK, not into the Read part that
        ' ZeroCalibrationRead fills. For example, a payload starting "01" stores 1 for the first
        ' sensor and 0 for the second.
        Try
            Dim Ret As Integer
            Dim cnt As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "SZ"
            Dim opt_s As String = "C"
            Dim opt_b As String = ""
            Dim res As String = ""

            Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            For cnt = 1 To SensorCmdCount
                ' Each sensor's result is one character at consecutive indices from 10, with no
                ' separators. A "1", "2" or "4" stores 0 and a "0" stores 1, so SensorIsOK is 1
                ' only for an OK reply. Any other character, such as a blank for a sensor that is
                ' off, leaves that entry as it was.
                If res.Substring(10 + (cnt - 1), 1) = "1" OrElse res.Substring(10 + (cnt - 1), 1) = "2" OrElse res.Substring(10 + (cnt - 1), 1) = "4" Then
                    m_ZeroCalibration.Write.SensorIsOK(cnt - 1) = 0
                ElseIf (res.Substring(10 + (cnt - 1), 1) = "0") Then
                    m_ZeroCalibration.Write.SensorIsOK(cnt - 1) = 1
                End If
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Installadion Span Gas Concentration Read
    '
    '【備考】
    '　　Destination
    '		Read PPM  = 0x00 or Read mg/m3 = 0x01
    '======================================================================================================
    Public Overrides Function DestinationRead() As Integer
        Try
            ' Cleared first, so a non-numeric reply or a failure leaves no earlier unit selection.
            m_destination.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "UJ"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            If IsNumeric(res.Substring(10, 1)) Then
                ' Stores the digit as a decimal integer, the same parse DestinationWrite applies
                ' to its echo.
                m_destination.Read = CType(res.Substring(10, 1), Integer)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Installadion Span Gas Concentration Write
    '
    '【備考】
    '　　Destination
    '		Write PPM  = 0x00 or Write mg/m3 = 0x01
    '======================================================================================================
    Public Overrides Function DestinationWrite(ByVal Desti As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "UJ"
            Dim opt_s As String = "W"
            ' Decimal text, as in AutoZeroWrite, so the echo check compares one character for 0 or
            ' 1.
            Dim opt_b As String = CStr(Desti)
            Dim res As String = ""
            Dim Ret As Integer
            Dim retry_count As Integer = 1

            Do While (True)
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If

                If opt_b = res.Substring(10, opt_b.Length) Then
                    Exit Do
                End If

                If (retry_count > g_Setting.MaxRetry) Then
                    Return -5
                End If
                retry_count += 1
            Loop

            m_destination.Read = CType(res.Substring(10, 1), Integer)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Execute Reset to default set
    '
    '【備考】
    '　　なし
    '======================================================================================================
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            ' Reset to False before sending, so a failed send or an exception also leaves False.
            m_DefaultSet.Write = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "UX"
            Dim opt_s As String = "W"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            ' A reply without ACK at index 10 still returns 0. Callers learn whether the reset was
            ' accepted only from m_DefaultSet.Write.
            If res.Substring(10, 1) = chACK Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '**************************************************************************
    ' Name              : RomNumberRead
    ' Content           : Sensor Cmdを応答する
    ' Modify History    :
    '**************************************************************************
    Public Overrides Function RomNumberRead() As Integer
        Try
            '前回の残り
            m_RomNumber.Read = Nothing

            'Timeを指定する（DLG_Setting）
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Roma Number Read
            '****************************************************************
            Dim cmd As String = "VP"    'Sensor CMD
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            ' The reply must reach index 14, because five characters from index 10 are taken and
            ' trimmed. A shorter reply throws and returns -9.
            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'Romナンバーは５文字
            m_RomNumber.Read = res.Substring(10, 5).Trim

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Installadion Check Sum Value Read
    '
    '【備考】
    '　　Installation Base は中で処理する
    '======================================================================================================
    Public Overrides Function SUMValueRead() As Integer
        Try
            ' Cleared first, so a failed exchange leaves neither a value nor the placeholder.
            m_SUMValue.Read = Nothing

            '-----------------------------------------------------------------------------------
            ' Read CHKSUM Value
            '-----------------------------------------------------------------------------------
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "VS"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            If res.Substring(10, 1) <> chACK Then
                ' The four characters are kept as text, not parsed, so hex digits such as "A3F0"
                ' are stored exactly as received.
                m_SUMValue.Read = res.Substring(10, 4)
            Else
                ' An ACK in place of a value is stored as the placeholder "----", so the field is
                ' never left empty after a successful exchange.
                m_SUMValue.Read = "----"
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    '======================================================================================================
    '【機能】
    '　　Clear Data Log
    '
    '【備考】
    '　　なし
    '======================================================================================================
    Public Overrides Function DataLogClearExec() As Integer
        Try
            ' Starts False so that only an ACK reply marks the log clear as complete.
            m_DataLogClear.Complete = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "XC"
            Dim opt_s As String = "W"
            Dim opt_b As String = ""
            Dim res As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            ' Like DefaultSetWrite, the method returns 0 whether or not the ACK arrived; Complete
            ' carries the outcome.
            If res.Substring(10, 1) = chACK Then
                m_DataLogClear.Complete = True
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Interval Trend Cycle Read
    '
    '【備考】
    '　　Data Type (bytes 0 to 8128) well Hex
    '======================================================================================================
    Public Overrides Function IntervalTrendCycleRead() As Integer
        Try
            ' Cleared first, so a failed read leaves no previous cycle.
            m_IntervalTrendCycle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "XP"
            Dim opt_s As String = "R"
            Dim opt_b As String = ""
            Dim res As String = ""

            ' The reply carries four hex digits at index 10; for example, "0E10" parses to 3600.
            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If
            'データをセットする
            m_IntervalTrendCycle.Read = CType("&H" & res.Substring(10, 4), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '======================================================================================================
    '【機能】
    '　　Interval Trend Cycle Write
    '
    '【備考】
    '　　Data Type (bytes 0 to 8128) well Hex
    '======================================================================================================
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            ' Unlike CalibrationIntervalWrite, the cached value is cleared before sending, so a
            ' failed write leaves no earlier cycle in m_IntervalTrendCycle.Read.
            m_IntervalTrendCycle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "XP"
            Dim opt_s As String = "W"
            ' Padded to four hex digits as in CalibrationIntervalWrite; for example, 60 gives
            ' "003C" and 300 gives "012C".
            Dim opt_b As String = Conversion.Hex(intervalTrendCycle).PadLeft(4, "0"c)
            Dim res As String = ""
            Dim Ret As Integer
            Dim retry_count As Integer = 1
            Do While (True)
                Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                If (Ret <> 0) Then
                    Return Ret
                End If
                If (opt_b = res.Substring(10, opt_b.Length)) Then
                    Exit Do
                End If
                If (retry_count > g_Setting.MaxRetry) Then
                    Return -5
                End If
                retry_count = retry_count + 1
            Loop
            ' Stores the echoed value, parsed back from the same four hex digits that were
            ' compared.
            m_IntervalTrendCycle.Read = CType("&H" & res.Substring(10, 4), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    '======================================================================================================
    '【機能】
    '　　Read Station ID code
    '
    '【備考】
    '　　＊＊＊
    '======================================================================================================
    Public Overrides Function StationIDRead() As Integer

    End Function
    '======================================================================================================
    '【機能】
    '　　Read Station ID code
    '
    '【備考】
    '　　＊＊＊
    '======================================================================================================
    Public Overloads Function StationIDRead(ByVal current As Boolean) As Integer
        Try

            ' Timeを指定する
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "XS"
            Dim opt_s As String = "R"
            ' The read payload is four asterisks, which fill the four-character position where
            ' StationIDWrite sends the hex sensor index.
            Dim opt_b As String = "****"
            Dim res As String = ""

            ' The station text is then taken as 16 characters from index 15. That skips the
            ' ten-character header plus a four-character index and comma. It is stored in
            ' m_Station, not in m_StationID.
            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
            If (Ret <> 0) Then
                Return Ret
            End If

            'データをセットする
            m_Station = res.Substring(15, 16)

            Return 0

        Catch ex As Exception
            ' Unlike the other methods here, this one logs the exception message and stack trace
            ' before returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try

    End Function
    '======================================================================================================
    '【機能】
    '　　Write Station ID code before turn on calibration station
    '
    '【備考】
    '　　＊＊＊
    '======================================================================================================
    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer
        ' Sends one XS write for each entry of lst, indexed 0 to lst.Length - 1. An empty array
        ' sends nothing and returns 0. Any failure returns at once, leaving earlier entries
        ' already written to the device and cached.
        Try
            ' Stationをインデックス
            Dim sensor, Ret As Integer
            Dim cnt As Integer
            m_CommTimeOut = g_Setting.TimeOutA

            '****************************************************************
            '* Send Start Command.
            '****************************************************************
            Dim cmd As String = "XS"
            Dim opt_s As String = "W"
            Dim opt_b As String
            Dim res As String = ""

            For sensor = 0 To lst.Length - 1
                ' For example, sensor 2 with "ABC" gives "0002," followed by "ABC" padded with
                ' spaces to 16, a 21-character payload. PadRight does not shorten a longer name,
                ' so such a payload grows past 21 characters.
                opt_b = Hex(sensor).PadLeft(4, "0"c) & "," & lst(sensor).PadRight(16)

                ' The retry count restarts for each entry, so each entry gets up to MaxRetry + 1
                ' sends on its own.
                cnt = 1
                Do While True
                    ' res is overwritten on each send, so only the current entry's reply is
                    ' compared.
                    Ret = MakeCmdStrAndSendCmdStr(cmd, opt_s, opt_b, chEOT, res, 19)
                    If (Ret <> 0) Then
                        Return Ret
                    End If

                    If (opt_b = res.Substring(10, opt_b.Length)) Then
                        Exit Do
                    End If
                    If (cnt > g_Setting.MaxRetry) Then
                        Return -5
                    End If
                    cnt = cnt + 1
                Loop

                ' Stores the 16 echoed name characters at indices 15 to 30, after the index and
                ' comma. This is the same slice StationIDRead takes.
                m_StationID.Read.List(sensor) = res.Substring(15, 16)
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
End Class
