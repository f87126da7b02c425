' Reads and writes single settings on the GX6000. Each method sends a two-character command with
' an "R" or "W" header through MakeCmdStrAndSendCmdStr, then takes the value from fixed positions
' in the reply, starting at zero-based index 10. Each method first copies g_Setting.TimeOutA into
' the shared m_CommTimeOut, and afterwards caches the parsed value in a member field such as
' m_DispPeakBar or m_PortChannel, so callers read results from those fields rather than from the
' return value. The return value is 0 on success, the helper's nonzero code on a communication
' failure, -5 when a checked write never gets a matching echo, and -9 for any exception. Several
' one-digit writes resend until the device echoes the sent value, while the others accept whatever
' comes back.
Option Strict Off
Option Explicit On

Imports BaseNetProj
Imports BaseDeviceProj
Imports BaseCommunication

Partial Public Class GX6000
    Inherits BaseDevice

    'IDVisibleOnOff
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="XI" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="1" MinValue="0" MaxValue="1" DefaultValue="1" IncludeDef="No" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_Displayed_Reading"><Summary></Summary></Para>
    '<Para ID="MP_Test_Limits_for_SIT_CHECK"><Summary></Summary></Para>
    '<Para ID="MP_Max_Flow_Test_Limits"><Summary></Summary></Para>
    '<Para ID="MP_Min_Flow_Test_Limits"><Summary></Summary></Para>
    '<Para ID="MP_PEAK_Calibration__Limits_for_Max_Flow"><Summary></Summary></Para>
    '<Para ID="MP_PEAK_Calibration_Limits_for_low_flow"><Summary></Summary></Para>
    '<Para ID="MP_BUMP__test_limits_for_Max_flow"><Summary></Summary></Para>
    '<Para ID="MP_BUMP__test_limits_for_low_flow"><Summary></Summary></Para>
    '<Para ID="MP_DCP_Footer"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
        ' Writes the "XI" display flag and checks it. The loop resends the same write until the
        ' characters at index 10 of the reply equal the sent text, then caches the echoed digit in
        ' m_IDVisibleOnOff.Read. The counter starts at 1 and is only tested after a mismatch, so
        ' up to MaxRetry + 1 sends happen. With MaxRetry = 2, three mismatched replies in a row
        ' give -5, and a match on any of them stops the loop.
        Try
            Dim strCmd As String
            Dim iRet As Integer
            Dim iNextOpr As Integer
            Dim strWrite As String
            Dim strpHeader As String
            Dim strTemp As String

            ' m_CommTimeOut is a shared field, so each method here sets it again instead of
            ' relying on a value left by an earlier call.
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "XI"
            '汎用 WRITE
            strpHeader = "W"
            ' CStr keeps every digit of the argument: 1 becomes "1", but 10 becomes "10" and -1
            ' becomes "-1", and the echo check below then compares two characters.
            strWrite = CStr(isOn)
            strTemp = ""
            iNextOpr = 1

            Do
                '汎用：
                iRet = MakeCmdStrAndSendCmdStr(strCmd, strpHeader, strWrite, Chr(4), strTemp, 19)
                If iRet <> 0 Then
                    IDVisibleOnOffWrite = iRet
                    Exit Function
                Else
                    ' A reply shorter than 10 + strWrite.Length characters makes Substring throw,
                    ' which ends in -9 rather than another retry.
                    If strWrite = strTemp.Substring(10, strWrite.Length) Then
                        Exit Do
                    Else
                        If iNextOpr > g_Setting.MaxRetry Then
                            ' -5 comes only from this branch, reached when every exchange
                            ' succeeded but none of the echoes matched.
                            IDVisibleOnOffWrite = -5
                            Exit Function
                        Else
                            iNextOpr = iNextOpr + 1
                        End If
                    End If
                End If
            Loop
            '表示ON, OFF
            m_IDVisibleOnOff.Read = CInt(strTemp.Substring(10, 1))
            IDVisibleOnOffWrite = 0

        Catch ex As Exception
            ' A short reply in Substring and a non-digit in CInt both land here as the same -9.
            IDVisibleOnOffWrite = -9
        End Try

    End Function


    '-----------------------------------------------------
    '　機能：Zero/Follow
    '　引数：なし
    '　戻値：成功の場合0、失敗の場合システムエラー番号
    '　備考：
    '-----------------------------------------------------
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="UZ" MinActual="19" MaxActual="19" IsLogFormatted="No" IsLogByteArray="No">
    '</Dictionary>
    Public Overrides Function ZeroFollowerRead() As Integer

        ' Reads the "UZ" setting. Unless the reply carries ASCII ACK (Chr(6)) at index 10, it
        ' unpacks characters 10 through 14 as one digit each into Sensor(0) to Sensor(4). An ACK
        ' reply returns 0 and leaves the previous sensor values in place.
        Try
            Dim strCmd As String
            Dim iRet As Integer
            Dim strRead, strTemp As String
            Dim strFuncCtrlDevice As String
            Dim i As Integer

            '時間内容の設定
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "UZ"
            ' Here strTemp carries the "R" header and strFuncCtrlDevice receives the reply, unlike
            ' the write methods above, where strTemp holds the reply.
            strTemp = "R"

            strRead = ""
            strFuncCtrlDevice = ""
            ' Read requests carry an empty data field.
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strTemp, strRead, Chr(4), strFuncCtrlDevice, 19)
            If iRet <> 0 Then
                ZeroFollowerRead = iRet '受信エラー
                Exit Function
            End If

            If strFuncCtrlDevice.Substring(10, 1) <> Chr(6) Then
                ' Each character fills one slot: a reply reading "10110" at indexes 10 to 14 gives
                ' Sensor = 1,0,1,1,0. A non-digit at index 12 throws after Sensor(0) and Sensor(1)
                ' were already overwritten, so -9 can come back with the array partly updated.
                For i = 10 To 14
                    m_ZeroFollower.Read.Sensor(i - 10) = CInt(strFuncCtrlDevice.Substring(i, 1))
                Next
            End If

            ZeroFollowerRead = 0

        Catch ex As Exception
            ZeroFollowerRead = -9
        End Try
    End Function

    '-----------------------------------------------------
    '　機能：Zero/Follow
    '　引数：Sensor Value
    '　戻値：成功の場合0、失敗の場合システムエラー番号
    '　備考：
    '-----------------------------------------------------
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="UZ" MinActual="19" MaxActual="19" IsLogFormatted="No" IsLogByteArray="No">
    '</Dictionary>
    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer

        ' Sends the sensor values for "UZ" and caches the five digits the device returns. There is
        ' no ACK test here, so a control character at index 10 of the reply fails in CInt and
        ' returns -9.
        Try
            Dim strCmd As String
            Dim iRet As Integer
            Dim strRead, strTemp As String
            Dim strFuncCtrlDevice As String
            Dim i As Integer

            '時間内容の設定
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "UZ"
            strTemp = "W"

            strRead = ""
            strFuncCtrlDevice = ""
            ' Values are joined without separators, one per command slot, so {1,0,1,1,0} becomes
            ' "10110". A value with two or more digits shifts every later position. An array
            ' shorter than SensorCmdCount throws IndexOutOfRangeException and returns -9.
            For i = 0 To SensorCmdCount - 1
                strRead = strRead & sensorValue(i)
            Next
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strTemp, strRead, Chr(4), strFuncCtrlDevice, 19)
            If iRet <> 0 Then
                ZeroFollowerWrite = iRet '受信エラー
                Exit Function
            End If

            ' The parse is fixed at five characters, Sensor(0) to Sensor(4), whatever
            ' SensorCmdCount is.
            For i = 10 To 14
                m_ZeroFollower.Read.Sensor(i - 10) = CInt(strFuncCtrlDevice.Substring(i, 1))
            Next

            ZeroFollowerWrite = 0

        Catch ex As Exception
            ZeroFollowerWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Returns the value cached by DispPeakBarRead and DispPeakBarWrite and does no device exchange
    ''' itself.
    ''' </summary>
    Public ReadOnly Property DispPeakBar() As StructureCommandResponse4
        Get
            DispPeakBar = m_DispPeakBar
        End Get
    End Property
    ''' <summary>
    ''' 表示ピークバー
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DispPeakBarRead() As Integer
        ' Reads the "EB" setting as a single hexadecimal digit.
        Try

            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            ' Cleared first, so a communication failure or an exception leaves 0 in the cache
            ' rather than the value from an earlier call.
            m_DispPeakBar.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "EB"
            strWrite = ""
            strHeader = "R" '汎用 READ
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            '設定値
            m_DispPeakBar.Read = CInt("&H" & strRead.Substring(10, 1))  '表示ピークバー
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' 表示ピークバー WRITE
    ''' </summary>
    ''' <param name="dat"> 表示ピークバー(0-1)16進→10進</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DispPeakBarWrite(ByVal dat As Integer) As Integer
        ' Writes "EB" once without an echo check and caches the single hex digit that the reply
        ' holds at index 10.
        Try

            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "EB"
            strHeader = "W"
            ' Hex gives uppercase digits without padding: 1 gives "1", 10 gives "A" and 16 gives
            ' "10". Only one reply character is read back, so the cache holds at most one digit.
            strWrite = Hex(dat) '10進→16進変換
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            '設定値
            m_DispPeakBar.Read = CInt("&H" & strRead.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    'データログクリア
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="X7" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="1" MinValue="0" MaxValue="3" DefaultValue="3" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_DataLogClear"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function DataLogClearRead() As Integer
        ' Reads the "X7" value. The cache is zeroed first and stays 0 when the exchange fails or
        ' when the reply carries ACK (Chr(6)) at index 10 instead of a digit.
        Try
            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_DataLogClear.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "X7"
            strWrite = ""
            strHeader = "R"
            strRead = ""
            '汎用：
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                DataLogClearRead = iRet
                Exit Function
            Else
                If strRead.Substring(10, 1) <> Chr(6) Then
                    m_DataLogClear.Read = CInt(strRead.Substring(10, 1))
                End If
            End If
            DataLogClearRead = 0

        Catch ex As Exception
            DataLogClearRead = -9
        End Try
    End Function

    'データログクリア
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="X7" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="1" MinValue="0" MaxValue="3" DefaultValue="3" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_DataLogClear"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
        ' Same check-and-retry loop as IDVisibleOnOffWrite, for "X7". The value is sent as its
        ' decimal text without being checked against the 0 to 3 range in the dictionary block.
        Try
            Dim strCmd As String
            Dim iRet As Integer
            Dim iNextOpr As Integer
            Dim strWrite As String
            Dim strpHeader As String
            Dim strTemp As String

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "X7"
            '汎用 WRITE
            strpHeader = "W"
            strWrite = CStr(isOn)
            strTemp = ""
            iNextOpr = 1
            Do
                '汎用：
                iRet = MakeCmdStrAndSendCmdStr(strCmd, strpHeader, strWrite, Chr(4), strTemp, 19)
                If iRet <> 0 Then
                    DataLogClearWrite = iRet
                    Exit Function
                Else
                    If strWrite = strTemp.Substring(10, strWrite.Length) Then
                        Exit Do
                    Else
                        If iNextOpr > g_Setting.MaxRetry Then
                            DataLogClearWrite = -5
                            Exit Function
                        Else
                            iNextOpr = iNextOpr + 1
                        End If
                    End If
                End If
            Loop
            ' Stored only after a matching echo, so a -5 or a communication error leaves the
            ' previous cached value.
            m_DataLogClear.Read = CInt(strTemp.Substring(10, 1))
            DataLogClearWrite = 0

        Catch ex As Exception
            DataLogClearWrite = -9
        End Try
    End Function


    ''' <summary>
    ''' パスワード設定 READ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PasswordSetRead() As Integer
        ' Reads the "MP" setting. Index 10 holds the on/off flag and indexes 12 through 15 hold
        ' the four-character password. Index 11 is skipped, the same position as the comma that
        ' PasswordSetWrite puts between the two fields.
        Try
            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MP"
            strWrite = ""
            strHeader = "R" '汎用 READ
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            '設定値
            m_PasswordOnOff.Read = CInt(strRead.Substring(10, 1))    'パスワード欄表示ON/OFF
            ' Taken as text, so leading zeros such as "0042" are kept. A reply shorter than 16
            ' characters throws and returns -9 after m_PasswordOnOff.Read has already been
            ' updated.
            m_Password.Read = strRead.Substring(12, 4)               '表示パスワード
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' パスワード設定 WRITE
    ''' </summary>
    ''' <param name="isOn">パスワード欄表示ON/OFF</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        ' Sends the flag and the password as one comma-joined field, so isOn = 1 and dat = "1234"
        ' give "1,1234". There is no echo check; both cached values come from the reply, so they
        ' show what the device reports back.
        Try
            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MP"
            strHeader = "W"
            ' dat is passed on at any length, while the cache below always takes exactly four
            ' characters from index 12.
            strWrite = CStr(isOn) & "," & dat
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            '設定値
            m_PasswordOnOff.Read = CInt(strRead.Substring(10, 1))       'パスワード欄表示ON/OFF
            m_Password.Read = strRead.Substring(12, 4)               '表示パスワード
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' ユーザーパスワード設定 READ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UserPasswordSetRead() As Integer
        ' Same layout as PasswordSetRead but for the "MO" command, caching into
        ' m_UserPasswordOnOff and m_UserPassword instead.
        Try
            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MO"
            strWrite = ""
            strHeader = "R" '汎用 READ
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            '設定値
            m_UserPasswordOnOff.Read = CInt(strRead.Substring(10, 1))       'パスワード欄表示ON/OFF
            m_UserPassword.Read = strRead.Substring(12, 4)               '表示パスワード
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' ユーザーパスワード設定 WRITE
    ''' </summary>
    ''' <param name="isOn">パスワード欄表示ON/OFF</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UserPasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        ' Write counterpart for "MO", built and parsed the same way as PasswordSetWrite.
        Try
            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "MO"
            strHeader = "W"
            strWrite = CStr(isOn) & "," & dat
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            '設定値
            m_UserPasswordOnOff.Read = CInt(strRead.Substring(10, 1))       'パスワード欄表示ON/OFF
            m_UserPassword.Read = strRead.Substring(12, 4)               '表示パスワード
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    'パスワード保護機能
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="PG" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="1" MinValue="0" MaxValue="1" DefaultValue="1" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="Yes" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_PasswordProtection"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function PasswordProtectionRead() As Integer
        ' Reads the "PG" flag into m_PasswordProtection.Read. The cache is not reset first, so a
        ' failed exchange keeps the last value.
        Try
            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            '時間内容の設定
            m_CommTimeOut = g_Setting.TimeOutA
            'コマンドのセット
            strCmd = "PG"
            strWrite = ""
            '汎用 READ
            strHeader = "R"
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                PasswordProtectionRead = iRet '受信エラー
                Exit Function
            End If
            ' Only index 10 is read. The dictionary gives 0 and 1 as the range, but CInt accepts
            ' any digit.
            m_PasswordProtection.Read = CInt(strRead.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="PG" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="1" MinValue="0" MaxValue="1" DefaultValue="1" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="Yes" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_PasswordProtection"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function PasswordProtectionWrite(ByVal isOn As Integer) As Integer
        ' Writes the "PG" flag once without checking the echo and caches the digit the reply
        ' returns.
        Try

            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            '時間内容の設定
            m_CommTimeOut = g_Setting.TimeOutA
            'コマンドのセット
            strCmd = "PG"
            strWrite = CStr(isOn)
            'ヘッダーのセット
            strHeader = "W"
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                PasswordProtectionWrite = iRet '受信エラー
                Exit Function
            End If
            m_PasswordProtection.Read = CInt(strRead.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' キャリブレーションリミット一括ON READ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalLimitChekALLRead() As Integer
        ' Reads the "SW" setting into m_CalLimitChekALL. This field is assigned directly, with no
        ' .Read member, after being zeroed.
        Try
            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_CalLimitChekALL = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "SW"
            strWrite = ""
            strHeader = "R" '汎用 READ
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            ' Chr(21) is ASCII NAK. A NAK reply is stored as -1, which differs from the 0 or 1 a
            ' digit gives, while any other non-digit throws in CShort and returns -9.
            If strRead.Substring(10, 1) <> Chr(21) Then
                m_CalLimitChekALL = CShort(strRead.Substring(10, 1))   '設定値
            Else
                m_CalLimitChekALL = -1
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' キャリブレーションリミット一括ON WRITE
    ''' </summary>
    ''' <param name="isOn"> キャリブレーションリミット一括ON 0-1</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalLimitChekALLWrite(ByVal isOn As Integer) As Integer
        ' "SW" write with the same retry loop as IDVisibleOnOffWrite. On success the echoed digit
        ' replaces m_CalLimitChekALL, including a -1 left by an earlier NAK read.
        Try
            Dim strCmd As String
            Dim iRet As Integer
            Dim iNextOpr As Integer
            Dim strWrite As String
            Dim strpHeader As String
            Dim strTemp As String
            'タイムアウトの設定
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "SW"
            'ヘッダーのセット
            strpHeader = "W"
            strWrite = CStr(isOn)
            strTemp = ""
            iNextOpr = 1
            Do
                '汎用：
                iRet = MakeCmdStrAndSendCmdStr(strCmd, strpHeader, strWrite, Chr(4), strTemp, 19)
                If iRet <> 0 Then
                    CalLimitChekALLWrite = iRet
                    Exit Function
                Else
                    If strWrite = strTemp.Substring(10, strWrite.Length) Then
                        Exit Do
                    Else
                        If iNextOpr > g_Setting.MaxRetry Then
                            CalLimitChekALLWrite = -5
                            Exit Function
                        Else
                            iNextOpr = iNextOpr + 1
                        End If
                    End If
                End If
            Loop
            m_CalLimitChekALL = CShort(strTemp.Substring(10, 1))
            CalLimitChekALLWrite = 0

        Catch ex As Exception
            CalLimitChekALLWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Bumpリミット一括ON READ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BumpLimitChekALLRead() As Integer
        ' "BW" counterpart of CalLimitChekALLRead. A NAK reply is likewise stored as -1, here in
        ' m_BumpLimitChekALL.
        Try

            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_BumpLimitChekALL = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BW"
            strWrite = ""
            strHeader = "R" '汎用 READ
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            If strRead.Substring(10, 1) <> Chr(21) Then
                m_BumpLimitChekALL = CShort(strRead.Substring(10, 1)) '設定値
            Else
                m_BumpLimitChekALL = -1
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Bumpリミット一括ON WRITE
    ''' </summary>
    ''' <param name=" isOn">Bumpリミット一括ON 0-1</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BumpLimitChekALLWrite(ByVal isOn As Integer) As Integer
        ' "BW" write with the same retry loop. After -5 or a communication error,
        ' m_BumpLimitChekALL keeps whatever it held before.
        Try
            Dim strCmd As String
            Dim iRet As Integer
            Dim iNextOpr As Integer
            Dim strWrite As String
            Dim strpHeader As String
            Dim strTemp As String
            'タイムアウトの設定
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "BW"
            'ヘッダーのセット
            strpHeader = "W"
            strWrite = CStr(isOn)
            strTemp = ""
            iNextOpr = 1
            Do
                '汎用：
                iRet = MakeCmdStrAndSendCmdStr(strCmd, strpHeader, strWrite, Chr(4), strTemp, 19)
                If iRet <> 0 Then
                    BumpLimitChekALLWrite = iRet
                    Exit Function
                Else
                    If strWrite = strTemp.Substring(10, strWrite.Length) Then
                        Exit Do
                    Else
                        If iNextOpr > g_Setting.MaxRetry Then
                            BumpLimitChekALLWrite = -5
                            Exit Function
                        Else
                            iNextOpr = iNextOpr + 1
                        End If
                    End If
                End If
            Loop
            m_BumpLimitChekALL = CShort(strTemp.Substring(10, 1))
            BumpLimitChekALLWrite = 0

        Catch ex As Exception
            BumpLimitChekALLWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' PumpOff表示 READ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PumpOffDisplayRead() As Integer
        ' Reads the "PO" flag into m_PumpOffDisplay after zeroing it. Unlike the SW and BW reads,
        ' a NAK is not mapped to -1; it fails in CShort and gives -9.
        Try

            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_PumpOffDisplay = 0
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "PO"
            strWrite = ""
            strHeader = "R" '汎用 READ
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If
            '設定値
            m_PumpOffDisplay = CShort(strRead.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' PumpOff表示 WRITE
    ''' </summary>
    ''' <param name="isOn">PumpOff表示ON/OFF</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PumpOffDisplayWrite(ByVal isOn As Integer) As Integer
        ' "PO" write, checked by echo with up to MaxRetry + 1 sends as in IDVisibleOnOffWrite.
        Try

            Dim strCmd As String
            Dim iRet As Integer
            Dim iNextOpr As Integer
            Dim strWrite As String
            Dim strpHeader As String
            Dim strTemp As String

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "PO"
            '汎用 WRITE
            strpHeader = "W"
            strWrite = CStr(isOn)
            strTemp = ""
            iNextOpr = 1
            Do
                '汎用：
                iRet = MakeCmdStrAndSendCmdStr(strCmd, strpHeader, strWrite, Chr(4), strTemp, 19)
                If iRet <> 0 Then
                    PumpOffDisplayWrite = iRet
                    Exit Function
                Else
                    If strWrite = strTemp.Substring(10, strWrite.Length) Then
                        Exit Do
                    Else
                        If iNextOpr > g_Setting.MaxRetry Then
                            PumpOffDisplayWrite = -5
                            Exit Function
                        Else
                            iNextOpr = iNextOpr + 1
                        End If
                    End If
                End If
            Loop
            m_PumpOffDisplay = CShort(strTemp.Substring(10, 1))
            PumpOffDisplayWrite = 0

        Catch ex As Exception
            PumpOffDisplayWrite = -9
        End Try
    End Function


    'LCDコントラスト
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="UL" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="0" SubCommandToProcess="0" ValueIndex="10" ValueLength="2" MinValue="4" MaxValue="13" DefaultValue="8" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_LCD_Contrast"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function LCDContrastRead() As Integer
        ' Reads the "UL" contrast as two hex digits.
        Try

            Dim strCmd, strRead As String
            Dim iRet As Integer
            Dim strWrite As String
            Dim strpHeader As String

            ' The cached object is replaced by a new StructureCommandResponse4 before the
            ' exchange, so on failure m_LCDContrast holds that new instance rather than the
            ' earlier result.
            m_LCDContrast = New StructureCommandResponse4
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "UL"
            strWrite = ""
            strpHeader = "R"
            strRead = ""
            '汎用：
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strpHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                LCDContrastRead = iRet
                Exit Function
            End If

            ' "08" gives 8, the dictionary default, and "0D" gives 13, its maximum. A non-hex
            ' character throws and returns -9.
            m_LCDContrast.Read = CInt("&H" & strRead.Substring(10, 2))

            LCDContrastRead = 0

        Catch ex As Exception
            LCDContrastRead = -9
        End Try
    End Function

    'LCDコントラスト
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="UL" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="0" SubCommandToProcess="0" ValueIndex="10" ValueLength="2" MinValue="4" MaxValue="13" DefaultValue="8" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_LCD_Contrast"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer
        ' Writes "UL" once with no echo loop and caches the two hex digits returned.
        Try

            Dim strCmd, strRead As String
            Dim iRet As Integer
            Dim strWrite As String
            Dim strpHeader As String

            m_LCDContrast = New StructureCommandResponse4
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "UL"
            strpHeader = "W"
            ' Pads to two uppercase hex digits: 8 gives "008" and then "08", and 13 gives "00D"
            ' and then "0D". Values above 255 lose their high digits, so 300 gives "2C", and -1
            ' gives "FFFFFFFF" and then "FF".
            strWrite = Right("00" + Hex(contrast), 2)
            strRead = ""
            '汎用：
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strpHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                LCDContrastWrite = iRet
                Exit Function
            End If

            m_LCDContrast.Read = CInt("&H" & strRead.Substring(10, 2))

            LCDContrastWrite = 0

        Catch ex As Exception
            LCDContrastWrite = -9
        End Try
    End Function

    'ポートＣＨ
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="UG" MinActualLength="19" ActualMaxLength="1177" MinOffLength="0" OffLength="7" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="-1" MinValue="1" MaxValue="31" DefaultValue="" IncludeDef="No" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="14" MultipleSensorIndexStart="10" MultipleSensorLengthEach="2" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_Port_CH"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function PortChannelRead() As Integer
        ' Reads the "UG" port channel list, a comma-separated field of variable length, into
        ' m_PortChannel.Read.Sensor.
        Try
            Dim strCmd, strWrite, strRead, strHeader As String
            Dim r() As String
            Dim i As Short
            Dim iRet As Integer

            '時間内容の設定
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "UG"
            strHeader = "R"
            strWrite = ""
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If

            '最初の10byteと最後の4byteはトリムさせる
            strRead = Mid(strRead, 11)
            ' If fewer than 4 characters remain after the first cut, the length passed to Mid is
            ' negative and it throws, giving -9.
            strRead = Mid(strRead, 1, Len(strRead) - 4)

            ' The runtime Split returns one empty string for empty input, so an empty list reaches
            ' CInt("") and throws.
            r = Split(strRead, ",")
            ' SensorCount fields are expected. Too few fields throw IndexOutOfRangeException, and
            ' extra fields are ignored. Values already parsed stay in Sensor when a later field
            ' fails.
            For i = 0 To SensorCount - 1
                m_PortChannel.Read.Sensor(i) = CInt(r(i))
            Next

            Return 0

        Catch ex As Exception
            Return -9 '例外エラー
        End Try

    End Function

    'ポートＣＨ
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="UG" MinActualLength="19" ActualMaxLength="1177" MinOffLength="0" OffLength="7" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="-1" MinValue="1" MaxValue="31" DefaultValue="" IncludeDef="No" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="14" MultipleSensorIndexStart="10" MultipleSensorLengthEach="2" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_Port_CH"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function PortChannelWrite(ByVal lst() As Integer) As Integer
        ' Writes the "UG" list and caches the reply, parsed exactly as PortChannelRead does.
        Try
            Dim strCmd, strWrite, strRead, strHeader, strTmp As String
            Dim r() As String
            Dim i As Short
            Dim iRet As Integer

            '時間内容の設定
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "UG"
            strHeader = "W"
            strWrite = ""
            strTmp = ""
            ' Joins lst with commas, and strTmp is empty only before the first item: {1, 5, 31}
            ' gives "1,5,31". An empty array sends an empty field, and a Nothing array throws on
            ' Length and returns -9.
            For i = 0 To CShort(lst.Length - 1)
                strWrite = strWrite & strTmp & CStr(lst(i))
                strTmp = ","
            Next
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If

            '最初の10byteと最後の4byteはトリムさせる
            strRead = Mid(strRead, 11)
            strRead = Mid(strRead, 1, Len(strRead) - 4)

            r = Split(strRead, ",")
            ' The cache fills SensorCount entries from the reply, whatever lst.Length was.
            For i = 0 To SensorCount - 1
                m_PortChannel.Read.Sensor(i) = CInt(r(i))
            Next

            Return 0

        Catch ex As Exception
            Return -9 '例外エラー
        End Try
    End Function

    'IRオートレンジ
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="FF" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="1" MinValue="0" MaxValue="1" DefaultValue="1" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_IR_Autorange"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function IRAutoRangeRead() As Integer
        ' Reads the "FF" flag into m_IRAutoRange.Read without clearing it first.
        Try
            'タイムアウトの設定
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            strCmd = "FF"
            strWrite = ""
            strHeader = "R" '汎用 READ
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet
            End If
            m_IRAutoRange.Read = CInt(strRead.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    'IRオートレンジ
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="FF" MinActualLength="19" ActualLength="19" MinOffLength="0" OffLength="0" SubCommandIndex="-1" SubCommandToProcess="-1" ValueIndex="10" ValueLength="1" MinValue="0" MaxValue="1" DefaultValue="1" IncludeDef="Yes" ReadOnly="No" LogFormatted="No" LogByteArray="No" GridView="No" AllowMultipleSensor="No" EnableLogFlag="No" MaxMultipleSensor="0" MultipleSensorIndexStart="0" MultipleSensorLengthEach="0" IndexMtp="0" IndexMtpStart="0" IndexMtpEnd="-1" LengthMtpEach="0" AddOn="" AddOnResponseWithRecursive="No" AllowRecursive="No" ArgumentCount="0" >
    '<Para ID="MP_IR_Autorange"><Summary></Summary></Para>
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer) As Integer
        ' Sends dat as decimal text with no echo loop. The reply character at index 10 becomes the
        ' cached value.
        Try

            Dim strCmd, strRead, strWrite, strHeader As String
            Dim iRet As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "FF"
            strWrite = CStr(dat)
            strHeader = "W" '汎用 WRITE

            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet
            End If
            m_IRAutoRange.Read = CInt(strRead.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    'ゼロサプレス
    '<Summary></Summary>
    '<Dictionary Namespace="DockingPC2" Device="GX6000" Command="US" MinActual="19" MaxActual="-1" IsLogFormatted="No" IsLogByteArray="No">
    '</Dictionary>
    '=======================================================================================================================
    '<Description></Description>
    '<Remark></Remark>
    '=======================================================================================================================
    Public Overrides Function ZeroSuppressRead() As Integer
        ' Reads the "US" per-sensor values, trimming and splitting them as PortChannelRead does.
        ' It fills m_ZeroSuppress.Data and expects SensorCmdCount fields instead of SensorCount.
        Try
            Dim strCmd, strWrite, strRead, strHeader As String
            Dim r() As String
            Dim i, iRet As Integer

            '時間内容の設定
            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "US"
            strHeader = "R"
            strWrite = ""
            strRead = ""
            iRet = MakeCmdStrAndSendCmdStr(strCmd, strHeader, strWrite, Chr(4), strRead, 19)
            If iRet <> 0 Then
                Return iRet '受信エラー
            End If

            '最初の10byteと最後の4byteはトリムさせる
            strRead = Mid(strRead, 11)
            strRead = Mid(strRead, 1, Len(strRead) - 4)

            ' String.Split on a char keeps empty entries, so "3,,5" gives three fields, and the
            ' empty middle one makes CInt throw and return -9.
            r = strRead.Split(","c)
            For i = 0 To SensorCmdCount - 1
                m_ZeroSuppress.Data(i) = CInt(r(i))
            Next

            Return 0

        Catch ex As Exception
            Return -9 '例外エラー
        End Try
    End Function

End Class
