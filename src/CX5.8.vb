' Reads and writes CX5 device settings through the shared command exchange. Each method sets
' m_CommTimeOut, then calls MakeCmdStrAndSendCmdStr with a two-character command code and a mode
' of R, W or C, and parses the reply, whose payload starts at character index 10. Each read and
' its matching write fill the same cached field, and the write stores the value the device echoes
' back. These methods return 0 on success, pass a nonzero exchange status through unchanged, and
' turn a parsing or indexing exception into -9. DownloadLogs instead runs the log readers inside
' one database transaction and then returns the cradle and device to standby.
Imports System.Threading

Partial Public Class CX5
    Inherits BaseDevice


    Public Overrides Function DateFormatRead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            ' Each exchange here first overwrites the shared m_CommTimeOut with TimeOutA, so
            ' whatever value another operation left there is replaced before sending.
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("UW", "R", "", Chr(4), RcvCmdStr, 19)
            ' A nonzero status from the exchange is returned as is, leaving m_DateFormat
            ' untouched; only an exception during parsing maps to -9.
            If ret <> 0 Then
                Return ret
            End If
            ' The setting is one digit at index 10, the first payload character; a non-digit there
            ' makes CInt throw and the method returns -9.
            m_DateFormat.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DateFormatWrite(ByVal dat As Integer) As Integer
        Dim ret As Integer
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' The Integer is converted implicitly to its decimal text, e.g. 2 becomes "2".
            SndCmdStr = dat
            ret = MakeCmdStrAndSendCmdStr("UW", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            ' The digit echoed in the reply, not dat, is cached in the Read field, so the cache
            ' holds what the device reports after the write.
            m_DateFormat.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function Inert1stRead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("A3", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If

            ' Mid is 1-based: starting at 11 drops the first ten characters, and the next line
            ' drops the last four. For example, a 20-character reply keeps characters 11 to 16. A
            ' reply shorter than 14 characters gives Mid a negative length, which throws and
            ' returns -9.
            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            ' Kept as trimmed text rather than a number, so padding is removed but the device's
            ' formatting of the value is preserved.
            m_Inert1st = RcvCmdStr.Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function Inert1stWrite(ByVal sensorValue As Single) As Integer
        Dim ret As Integer
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' The value is formatted by GasValueAtFormatSendPoint with the point setting at index
            ' 1 of m_Point.Read.Point, so that array must already be filled or indexing throws and
            ' -9 is returned.
            SndCmdStr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue, m_Point.Read.Point(1))
            ret = MakeCmdStrAndSendCmdStr("A3", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If

            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            m_Inert1st = RcvCmdStr.Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function Inert2ndRead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("A4", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If

            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            m_Inert2nd = RcvCmdStr.Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function Inert2ndWrite(ByVal sensorValue As Single) As Integer
        Dim ret As Integer
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' Inert2nd is formatted with the same index-1 point setting as Inert1st, not an index
            ' of its own.
            SndCmdStr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue, m_Point.Read.Point(1))
            ret = MakeCmdStrAndSendCmdStr("A4", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If

            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            m_Inert2nd = RcvCmdStr.Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LCDInverseRead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("KL", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_LCDInverse.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LCDInverseWrite(ByVal dat As Integer) As Integer
        Dim ret As Integer
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            SndCmdStr = dat
            ret = MakeCmdStrAndSendCmdStr("KL", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            ' As in DateFormatWrite, the digit echoed at index 10 is cached rather than the
            ' argument.
            m_LCDInverse.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function KeySoundRead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("JZ", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_KeySound.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function KeySoundWrite(ByVal dat As Integer) As Integer
        Dim ret As Integer
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            SndCmdStr = dat
            ret = MakeCmdStrAndSendCmdStr("JZ", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_KeySound.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function MandownRead() As Integer
        Dim ret As Integer
        Dim md() As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("AN", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            ' The trimmed payload must be a comma list of at least five fields. With fewer, a
            ' later md index throws and -9 is returned, and the m_Mandown fields assigned before
            ' that point keep their new values.
            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            md = RcvCmdStr.Split(","c)
            m_Mandown.Mandown = CInt(md(0))
            m_Mandown.Panic = CInt(md(1))
            ' The last three fields are hexadecimal, and the "&H" prefix lets CInt parse them,
            ' e.g. "0A" gives 10 and "FF" gives 255.
            m_Mandown.Mandown1 = CInt("&H" + md(2))
            m_Mandown.Mandown2 = CInt("&H" + md(3))
            m_Mandown.Mandown3 = CInt("&H" + md(4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function MandownWrite(ByVal dat() As Integer) As Integer
        Dim ret As Integer
        Dim md() As String
        Dim SndCmdStr As String = ""
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' dat needs at least five entries, and the first two are sent as decimal text.
            SndCmdStr = CStr(dat(0)) & "," & CStr(dat(1)) & ","
            ' Hex output is padded on the left and cut to two characters, so 5 gives "05" and 10
            ' gives "0A". A value above 255 keeps only its low two hex digits, e.g. 300 (hex 12C)
            ' is sent as "2C". With dat = {1,0,10,255,3} the payload is "1,0,0A,FF,03".
            SndCmdStr &= Strings.Right("00" & Hex(dat(2)), 2) & ","
            SndCmdStr &= Strings.Right("00" & Hex(dat(3)), 2) & ","
            SndCmdStr &= Strings.Right("00" & Hex(dat(4)), 2)
            ret = MakeCmdStrAndSendCmdStr("AN", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            md = RcvCmdStr.Split(","c)
            ' The device's echoed fields, not dat, end up in m_Mandown.
            m_Mandown.Mandown = CInt(md(0))
            m_Mandown.Panic = CInt(md(1))
            m_Mandown.Mandown1 = CInt("&H" + md(2))
            m_Mandown.Mandown2 = CInt("&H" + md(3))
            m_Mandown.Mandown3 = CInt("&H" + md(4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LanguageRead() As Integer
    End Function

    Public Overrides Function LanguageWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function LeakCoRead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("UO", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_LeakCo.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LeakCoWrite(ByVal dat As Integer) As Integer
        Dim ret As Integer
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            SndCmdStr = dat
            ret = MakeCmdStrAndSendCmdStr("UO", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_LeakCo.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function CSARead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("U9", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_CSA.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function CSAWrite(ByVal dat As Integer) As Integer
        Dim ret As Integer
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            SndCmdStr = dat
            ret = MakeCmdStrAndSendCmdStr("U9", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_CSA.Read = CInt(RcvCmdStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function PIDRead() As Integer
        Dim ret As Integer
        Dim strArray As String()
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("G1", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            ' At least five fields are required: number, factor in hundredths, formula, short name
            ' and long name. Fewer makes indexing throw and returns -9.
            strArray = RcvCmdStr.Split(","c)
            ' When the first field is not numeric, No becomes 0 and Factor 1, and the factor field
            ' is ignored; the three text fields are still copied.
            If IsNumeric(strArray(0)) Then
                m_PID.No = CInt(strArray(0))
                ' Factor is stored divided by 100, e.g. "125" becomes 1.25.
                m_PID.Factor = CInt(strArray(1)) / 100.0
                m_PID.formura = strArray(2)
                m_PID.ShortName = strArray(3)
                m_PID.LongName = strArray(4)
            Else
                m_PID.No = 0
                m_PID.Factor = 1
                m_PID.formura = strArray(2)
                m_PID.ShortName = strArray(3)
                m_PID.LongName = strArray(4)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Friend Overrides Function FactorRead() As Integer
        Dim ret As Integer
        Dim snsr() As String
        Dim i, ii As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("GK", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            snsr = Split(RcvCmdStr, ",")  '2002/04/24
            ' Indices 0 to 3 are always set to -101. This command supplies values only for indices
            ' 4 and 5.
            For i = 0 To 3
                m_factor(i) = -101
            Next
            For ii = 4 To 5  '2002/04/24
                ' Reply field ii-4 feeds index ii, so field 0 fills m_factor(4) and field 1 fills
                ' m_factor(5). A field of eight asterisks gives -101, as the unused indices do.
                If snsr(ii - 4) <> "********" Then
                    m_factor(ii) = Hex2Single(snsr(ii - 4))
                    ' The hex text is converted by Hex2Single, then passed to RealFc with both
                    ' point settings for the same index, and that result replaces the raw value.
                    m_factor(ii) = g_ClsOther.RealFc(m_factor(ii), m_Point.Read.Point(ii), m_Point.Read.Point_l(ii))
                Else
                    m_factor(ii) = -101
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends one calibration request for SensorCmdCount sensors, where a value of -1 skips a
    ''' sensor, and records a result per sensor in m_GasCalibration.Write.SensorIsOK.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
        Dim ret As Integer
        Dim snsrvalue As String
        Dim snsrok As String
        Dim i As Integer
        Dim tempValue, sep As String
        Dim SndCmdStr As String
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            snsrvalue = ""
            snsrok = ""
            sep = ""

            ' sensorValue needs at least SensorCmdCount entries. Each sensor adds a flag to snsrok
            ' ("1" to include it, "0" to skip it) and a value to the comma list. Skipped sensors
            ' send four spaces followed by 0. The -1 test is an exact Single comparison.
            For i = 0 To SensorCmdCount - 1
                If sensorValue(i) = -1 Then
                    snsrok &= "0"
                    snsrvalue = snsrvalue & sep & "    0"
                Else
                    snsrok &= "1"
                    tempValue = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i))
                    snsrvalue = snsrvalue & sep & tempValue
                End If
                sep = ","
            Next
            ' After the loop, sep is ",", so flags and values are joined by one comma. For
            ' example, three sensors with values {-1, x, -1} send "010,    0,<x formatted>,    0".
            ' With zero sensors, sep stays empty and the payload is empty.
            SndCmdStr = snsrok & sep & snsrvalue
            ret = MakeCmdStrAndSendCmdStr("S2", "W", SndCmdStr, Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            ' The reply carries one result character per sensor from index 10, in sensor order.
            ' Skipped sensors get -1, and a character other than "0" or "1" leaves that entry
            ' unchanged.
            For i = 1 To SensorCmdCount
                If sensorValue(i - 1) = -1 Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = -1
                ElseIf RcvCmdStr.Substring(10 + (i - 1), 1) = "1" Then 'NG
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf RcvCmdStr.Substring(10 + (i - 1), 1) = "0" Then 'OK
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function GasCalibrationCheck2() As Integer
        Return 0
    End Function

    Public Overrides Function BalvePompRead() As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            ' Read is zeroed before sending, so a failed exchange or a failed parse leaves 0
            ' rather than an earlier value.
            m_BalvePomp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("BP", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            ' Trim turns a blank at index 10 into an empty string, which CInt rejects, so the
            ' method returns -9.
            m_BalvePomp.Read = CInt(RcvCmdStr.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("BP", "W", CStr(value), Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            m_BalvePomp.Read = CInt(RcvCmdStr.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function FlowValueThresholdRead() As Integer
        Dim ret As Integer
        Dim Temp As String
        Dim RcvCmdStr As String = ""

        Try
            ' Both fields are zeroed first. This command fills only Read, so OptRead is 0 after
            ' any outcome.
            m_FlowValueThreshold.Read = 0
            m_FlowValueThreshold.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("CP", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If

            ' The threshold is up to four hex digits at index 10, e.g. "01F4" gives 500. An
            ' all-blank field keeps 0 and still returns success. A reply shorter than 14
            ' characters makes Substring throw and returns -9.
            Temp = RcvCmdStr.Substring(10, 4).Trim
            If Temp <> "" Then
                m_FlowValueThreshold.Read = CInt("&H" & Temp)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the given command code in mode C and reports whether the exchange returned 0.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr(cmd, "C", "", Chr(4), RcvCmdStr, 19)
            ' The raw status is kept in m_Complete.Ret so callers can see the failure code;
            ' Complete is True only for 0.
            m_Complete.Ret = ret
            If ret = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            Return m_Complete.Complete
        Catch ex As Exception
            ' On an exception, Ret keeps its previous value and only Complete is cleared.
            m_Complete.Complete = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Download logs
    ''' </summary>
    ''' <returns>status: 0 is success, otherwise fail</returns>
    Friend Overrides Function DownloadLogs(ByVal filename As String) As Integer
        Dim Msg As String
        Dim ret As Integer
        Dim DeviceID As Integer

        ' Starts as Nothing so the Finally below can tell whether a connection was created before
        ' disconnecting it.
        Dim oConn As General.OleDbCon = Nothing
        Try
            oConn = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            DeviceID = ID
            ' The lock is taken on an interned string literal, so it serializes this block with
            ' any other code that locks on the same literal text.
            SyncLock "<db-password>"

                Try

                    ' All seven log readers write through this one transaction on oConn.
                    oConn.BeginTrans()

                    'Download Logs
                    ret = IntervalTrendFileRead(DeviceID, oConn, filename)
                    ' Only this first reader can set Downloaded to True, and each later reader can
                    ' only clear it, so Downloaded ends True only if all seven return 0. A failing
                    ' reader does not stop the ones after it.
                    If ret <> 0 Then
                        Me.Downloaded = False
                    Else
                        Me.Downloaded = True
                    End If
                    ret = AlarmTrendFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = AlarmEventFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = TroubleEventFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = CalibrationHistoryFileRead("", #12/31/1899#, #12/31/1899#, oConn, filename, True)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = PowerOnOffEventFileRead(oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = SettingEventFileRead(oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If

                    ' The commit happens even when individual readers failed, so their successful
                    ' siblings' rows are kept. The method then still returns 0, and Downloaded
                    ' carries the per-reader outcome.
                    oConn.CommitTrans()

                    ' The completion message is logged only when every reader succeeded and the
                    ' device is in the Download state.
                    If _
                        Me.Downloaded AndAlso _
                        Me.Status = BaseDevice.EnumControl.Download Then
                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(Me.SerialNo), "", "")
                        g_MainForm.WriteLogList(1, Msg)
                    End If

                Catch exThread As ThreadAbortException
                    'Do nothing

                Catch ex As Exception
                    ' Any other exception rolls back all readers' writes, clears Downloaded and
                    ' returns -9. The Finally still disconnects, but the standby update below is
                    ' skipped on this path.
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                    oConn.RollbackTrans()
                    Me.Downloaded = False

                    Msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, Msg)

                    Return -9

                End Try
            End SyncLock
        Finally

            ' Runs on every exit from the outer Try, including the -9 return and a failed
            ' connection constructor.
            If _
                Not oConn Is Nothing Then

                oConn.Disconnect()
                oConn = Nothing

            End If
        End Try


        ' Reached only when the transaction block did not return early. It resets the cradle and
        ' device to Standby, refreshes the device list and re-enables commands.
        Try

            'Update status's device
            Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
            Control = BaseDevice.EnumControl.Standby
            g_MainForm.RefreshDeviceList()
            g_MainForm.CommandEnable(CmdID.Done)

        Catch ex As Exception
            ' Failures here are only logged. The function then ends without a Return statement, so
            ' its result is the Integer default of 0.
            g_AppLog.WriteLine(DockingPC2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Function

End Class
