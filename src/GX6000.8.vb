' Reads and writes single device settings by sending a two-letter command in read (R) or write (W)
' mode through the inherited MakeCmdStrAndSendCmdStr helper, always passing EOT and 19 as its last
' fixed arguments. Each method first reloads m_CommTimeOut from the shared TimeOutA setting, then
' sends its command and decodes the reply string rec into a cached member such as m_KeySound.Read,
' m_Mandown or m_PID. Replies share one layout: the payload starts at zero-based index 10, and
' multi-field replies also lose their last four characters before being split on commas. Write
' methods decode the reply exactly as the matching read does, so the cache holds what the device
' reports back rather than the argument passed in. Return codes are shared: 0 for success, the
' helper's own nonzero code passed through, -8 when an ACK is missing and -9 for any exception.
Imports System.IO.Ports

Partial Public Class GX6000
    Inherits BaseDevice


#Region "ゼロサプレス"

    ''' <summary>
    ''' ゼロサプレスの書き込み
    ''' </summary>
    ''' <param name="sensorValue">センサー値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function ZeroSuppressWrite(ByVal sensorValue As Integer()) As Integer

        Try

            ' The timeout is reloaded from the shared setting on every call, so a change to
            ' TimeOutA takes effect on the next command; every method below starts the same way.
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "US"
            Dim mode As String = "W"
            Dim dat As String = ""

            Dim val As String = ""
            Dim dlm As String = ""
            ' Joins the first SensorCmdCount values with commas and no leading comma, because dlm
            ' is empty on the first pass. For example, SensorCmdCount 3 with {0, 5, 10} gives
            ' "0,5,10". An array shorter than SensorCmdCount throws here, before anything is sent,
            ' and the caller gets -9.
            For i As Integer = 0 To SensorCmdCount - 1
                dat = dat & dlm & sensorValue(i)
                dlm = ","
            Next

            Dim RESULT As Integer

            Dim rec As String = ""
            ' A nonzero helper result is returned unchanged, so callers can see the helper's own
            ' error codes as well as this file's -8 and -9.
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Mid is 1-based, so start 11 drops the first ten characters and leaves the payload
            ' that begins at zero-based index 10; the next line drops the trailing four
            ' characters. A 30-character reply leaves 20 and then 16 payload characters. A reply
            ' shorter than 14 characters makes the length negative, Mid throws, and -9 is
            ' returned.
            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            ' Split keeps empty fields, so two adjacent commas yield an empty string, which CInt
            ' rejects by throwing.
            Dim Spstr() As String = rec.Split(","c)

            ' Fields are stored into m_ZeroSuppress.Data in order. If the reply has fewer fields
            ' than SensorCmdCount or a field is not an integer, the loop throws partway, the
            ' entries already stored stay updated, and -9 is returned.
            For i As Integer = 0 To SensorCmdCount - 1
                m_ZeroSuppress.Data(i) = CInt(Spstr(i))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region

#Region "工場出荷値に戻す"

    ''' <summary>
    ''' 出荷値リストアの書き込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function FactoryRestore() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            ' Sends FB in read mode with no data. FactorySave below sends the same command in
            ' write mode, and neither parses data: both only look for an ACK.
            Dim cmd As String = "FB"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then
                Return RESULT
            End If

            ' Index 10 is the first payload character. Anything other than ACK there returns -8,
            ' while a reply shorter than 11 characters makes Substring throw and returns -9.
            If rec.Substring(10, 1) = ACK Then
                Return 0
            Else
                Return -8
            End If

        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region

#Region "工場設定値の保存"

    ''' <summary>
    ''' 工場設定値の保存
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function FactorySave() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "FB"
            Dim mode As String = "W"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then
                Return RESULT
            End If

            ' Same ACK test as FactoryRestore: any other character at index 10 returns -8.
            If rec.Substring(10, 1) = ACK Then
                Return 0
            Else
                Return -8
            End If

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "ログ残量表示の読み込み"

    ''' <summary>
    ''' ログ容量表示の読み込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function LogaRemainDispRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "XD"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then
                Return RESULT
            End If

            ' Only the one character at index 10 is decoded, so the setting is read back as a
            ' single decimal digit. A non-digit there makes CInt throw, m_LogaRemainDisp is left
            ' unchanged, and -9 is returned.
            m_LogaRemainDisp.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "ログ残量表示の書き込み"

    ''' <summary>
    ''' ログ容量表示の書き込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "XD"
            Dim mode As String = "W"

            Dim rec As String = ""
            Dim RESULT As Integer
            ' The integer is sent as its decimal text, so 2 becomes "2". No range check is made
            ' here: 12 goes out as two characters, yet only one reply character is read back.
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then
                Return RESULT
            End If

            ' The stored value comes from the device's reply, not from dat, so
            ' m_LogaRemainDisp.Read matches what the device reports after the write.
            m_LogaRemainDisp.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "日時フォーマットの読み込み"

    ''' <summary>
    ''' 日時フォーマットの読み込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function DateFormatRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "UW"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then
                Return RESULT
            End If

            ' Uses the same one-digit decode as the other single-value reads. DateFormatWrite
            ' stores its reply into this same Read field.
            m_DateFormat.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "日時フォーマットの書き込み"

    ''' <summary>
    ''' 日時フォーマットの書き込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function DateFormatWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "UW"
            Dim mode As String = "W"

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then
                Return RESULT
            End If

            ' The echoed digit overwrites m_DateFormat.Read; a reply shorter than 11 characters
            ' throws and returns -9 even if the write itself reached the device.
            m_DateFormat.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "本体接続確認"

    ''' <summary>
    ''' 本体接続/非接続の切り替えての読み込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "RC"
            Dim mode As String = "R"
            ' Pads dat with spaces to at least seven characters, so "AB" is sent followed by five
            ' spaces. A longer string is sent unchanged, and a Nothing argument throws and returns
            ' -9.
            dat = dat.PadRight(7, " "c)

            Dim rec As String = ""
            Dim RESULT As Integer
            ' Unlike the other reads, nothing in the reply is decoded or stored; a zero helper
            ' result alone counts as success.
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then
                Return RESULT
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region


#Region "センサー調整日付の読み込み"

    ''' <summary>
    ''' センサー調整日付の読み込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function SensorDateRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "PS"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""

            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Same trimming as ZeroSuppressWrite: ten leading and four trailing characters are
            ' removed before the comma split.
            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            Dim Spstr() As String = rec.Split(","c)

            'StartDate
            For i As Integer = 0 To SensorCmdCount - 1
                ' Fields are copied as raw strings without date parsing, so the device's own
                ' format is kept as is. Fewer fields than SensorCmdCount throw and return -9 after
                ' the earlier entries are stored.
                m_SensorDate.Read.StartDate(i) = Spstr(i)
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "センサー調整日付の書き込み"

    ''' <summary>
    ''' センサー調整日付の書き込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function SensorDateWrite(ByVal sensorValue As String()) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA


            Dim cmd As String = "PS"
            Dim mode As String = "W"
            Dim dat As String = ""

            Dim dlm As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                ' Joins the strings with commas in the same way as ZeroSuppressWrite. An element
                ' that contains a comma produces extra comma-separated fields in the data sent.
                dat = dat & dlm & sensorValue(i)
                dlm = ","
            Next

            Dim RESULT As Integer

            Dim rec As String = ""
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            Dim Spstr() As String = rec.Split(","c)

            For i As Integer = 0 To SensorCmdCount - 1
                ' The reply is decoded into the same StartDate array that SensorDateRead fills.
                m_SensorDate.Read.StartDate(i) = Spstr(i)
            Next

            Return 0


        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region


#Region "Inert1st"

    ''' <summary>
    ''' Inert1stの読み込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function Inert1stRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "A3"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            ' Trim removes padding around the number before CSng, which parses with the current
            ' culture. An empty or non-numeric payload throws and returns -9.
            m_Inert1st = CSng(rec.Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Inert1stの書き込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function Inert1stWrite(ByVal sensorValue As Single) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "A3"
            Dim mode As String = "W"
            ' The value is formatted by g_ClsOther.GasValueAtFormatSendPoint using whatever
            ' m_Point.Read.Point(1) holds at call time; this method does not refresh that field.
            Dim dat As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue, m_Point.Read.Point(1))

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            ' m_Inert1st is set from the reply, not from sensorValue.
            m_Inert1st = CSng(rec.Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function


#End Region

#Region "Inert2nd"

    ''' <summary>
    ''' Inert2ndの読み込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function Inert2ndRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "A4"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            ' Decoded the same way as Inert1stRead, but into m_Inert2nd.
            m_Inert2nd = CSng(rec.Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Inert2ndの書き込み
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function Inert2ndWrite(ByVal sensorValue As Single) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "A4"
            Dim mode As String = "W"
            ' Formatted like Inert1stWrite and, like it, relies on the current value of
            ' m_Point.Read.Point(1).
            Dim dat As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue, m_Point.Read.Point(1))

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            m_Inert2nd = CSng(rec.Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Overrides Function LCDInverseRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "KL"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Single-digit decode at index 10. LCDInverseWrite below writes its echoed reply into
            ' the same field.
            m_LCDInverse.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "LCD反転表示の書き込み"

    Overrides Function LCDInverseWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "KL"
            Dim mode As String = "W"

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' The reply digit, not dat, becomes the cached value.
            m_LCDInverse.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "キー音の読み込み"

    Overrides Function KeySoundRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "JZ"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Single-digit decode. KeySoundWrite stores its reply here as well, so both methods
            ' keep m_KeySound.Read in step with the device.
            m_KeySound.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "キー音の書き込み"

    Overrides Function KeySoundWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "JZ"
            Dim mode As String = "W"

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' A non-digit reply character throws and returns -9 and leaves m_KeySound.Read as it
            ' was.
            m_KeySound.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "マンダウン設定読み込み"

    Overrides Function MandownRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "AN"
            Dim mode As String = "R"
            Dim data As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, data, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            Dim Spstr() As String = rec.Split(","c)

            ' The first two fields are decimal integers. Fields 2 to 4 are hexadecimal text that
            ' CInt parses through the "&H" prefix, so "1A" gives 26 and "FF" gives 255. A reply
            ' with fewer than five fields throws and returns -9 after the earlier fields are
            ' stored.
            m_Mandown.Mandown = CInt(Spstr(0))
            m_Mandown.Panic = CInt(Spstr(1))
            m_Mandown.Mandown1 = CInt("&H" & Spstr(2))
            m_Mandown.Mandown2 = CInt("&H" & Spstr(3))
            m_Mandown.Mandown3 = CInt("&H" & Spstr(4))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "マンダウン設定書き込み"

    Overrides Function MandownWrite(ByVal dat As Integer()) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "AN"
            Dim mode As String = "W"
            Dim data As String = ""


            ' Builds the five fields in the order MandownRead decodes them: two decimals, then
            ' three two-digit hex values. For example, {1, 0, 26, 5, 255} gives "1,0,1A,05,FF". An
            ' array with fewer than five elements throws before sending.
            data = dat(0) & "," & dat(1) & ","
            ' Hex adds no leading zero, so "00" is prepended and the last two characters are kept:
            ' 5 becomes "05". Only the low two hex digits survive, so 300 (hex 12C) is sent as
            ' "2C".
            data = data & Right("00" & Hex(dat(2)), 2) & ","
            data = data & Right("00" & Hex(dat(3)), 2) & ","
            data = data & Right("00" & Hex(dat(4)), 2)


            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, data, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            Dim Spstr() As String = rec.Split(","c)

            ' The reply is decoded as in MandownRead, so m_Mandown reflects the device's answer
            ' rather than dat.
            m_Mandown.Mandown = CInt(Spstr(0))
            m_Mandown.Panic = CInt(Spstr(1))
            m_Mandown.Mandown1 = CInt("&H" & Spstr(2))
            m_Mandown.Mandown2 = CInt("&H" & Spstr(3))
            m_Mandown.Mandown3 = CInt("&H" & Spstr(4))


            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "LANGUAGEの読み込み"

    Overrides Function LanguageRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "EJ"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Decoded like the other single-digit settings. LanguageWrite below stores its reply
            ' into this field too.
            m_Language.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "LANGUAGEの書き込み"

    Overrides Function LanguageWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "EJ"
            Dim mode As String = "W"

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' The echoed digit replaces m_Language.Read; a non-digit or a short reply returns -9.
            m_Language.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "漏洩チェック"

    Overrides Function LeakCoRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "UO"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Single-digit decode at index 10 into m_LeakCo.Read, which LeakCoWrite also updates
            ' from its reply.
            m_LeakCo.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "漏洩チェック書き込み"

    Overrides Function LeakCoWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "UO"
            Dim mode As String = "W"

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Cached from the reply, not from dat.
            m_LeakCo.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

    Overrides Function CSARead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "U9"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Single-digit decode at index 10 into m_CSA.Read. CSAWrite below updates the same
            ' field from its reply.
            m_CSA.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Overrides Function CSAWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "U9"
            Dim mode As String = "W"

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' As in the other writes, the device's echoed digit becomes the cached value.
            m_CSA.Read = CInt(rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#Region "PIDの読み込み"

    Overrides Function PIDRead() As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim cmd As String = "G1"
            Dim mode As String = "R"
            Dim dat As String = ""

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr(cmd, mode, dat, EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            ' Same trimming as the other multi-field replies. The split must yield at least five
            ' fields, or a later index throws and -9 is returned.
            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)

            Dim Spstr() As String = rec.Split(","c)

            ' IsNumeric on the first field picks the branch. A numeric entry number sets No and
            ' Factor from the reply; otherwise No becomes 0 and Factor 1. In both cases the three
            ' text fields are copied.
            If IsNumeric(Spstr(0)) = True Then
                m_PID.No = CInt(Spstr(0))
                ' The factor arrives as an integer in hundredths and is divided by 100, so "150"
                ' gives 1.5 and "100" gives 1.
                m_PID.Factor = CSng(CInt(Spstr(1)) / 100)
                m_PID.formura = Spstr(2)
                m_PID.ShortName = Spstr(3)
                m_PID.LongName = Spstr(4)
            Else
                m_PID.No = 0
                m_PID.Factor = 1
                m_PID.formura = Spstr(2)
                m_PID.ShortName = Spstr(3)
                m_PID.LongName = Spstr(4)
            End If


            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region


End Class
