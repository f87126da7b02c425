' Reads and writes single device settings by exchanging command and reply strings, one Read/Write
' pair per setting. Each exchange method copies g_Setting.TimeOutA into m_CommTimeOut, builds a
' two-letter head, an "R" or "W" type, an optional parameter and an EOT tail, and hands them to
' MakeCmdStrAndSendCmdStr. A non-zero result from that call is returned unchanged, and any
' exception while sending or parsing becomes -9. Replies are decoded from zero-based offset 10
' onward into an m_ field that both methods of a pair update. Implicit string-to-number
' conversions in that decoding rely on Option Strict Off.
Option Strict Off
Option Explicit On

Imports BaseCommunication

Partial Public Class CX5
    Inherits BaseDevice

    ''' <summary>
    ''' Reads the "XI" setting: one reply character is cached in m_IDVisibleOnOff.Read unless that
    ''' character is ACK.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffRead() As Integer
        Dim iAddress As Integer
        Try

            ' Cleared first, so a failed send, an exception or an ACK reply all leave Read at 0
            ' instead of an earlier value.
            m_IDVisibleOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "XI"
            Dim strCmdType    As String = "R"
            Dim strCmdPar1 As String = ""
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""

            ' strResp is read only after this call, which fills it with the reply. A non-zero
            ' status goes straight back so the caller sees the send layer's own code.
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            ' Offset 10 is where every parser in this class starts reading, the 11th character. A
            ' non-ACK character is converted implicitly, e.g. "1" gives 1. A non-digit raises
            ' InvalidCastException, which the Catch turns into -9.
            If strResp.Substring(10, 1) <> CHR_ACK Then
                m_IDVisibleOnOff.Read = strResp.Substring(10, 1)
            End If

            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function

    ''' <summary>
    ''' Writes the "XI" setting, resending until the device echoes the parameter back.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
        Dim iAddress As Integer

        Dim ii As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "XI"
            Dim strCmdType As String = "W"
            ' isOn becomes its decimal text implicitly, e.g. 1 gives "1" and -1 gives "-1", so the
            ' echo check below compares one or two characters.
            Dim strCmdPar1 As String = isOn
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            ' ii counts attempts starting at 1. With MaxRetry = 2 the loop sends at ii = 1, 2 and
            ' 3, and only after the third mismatch does ii exceed 2 and return -5, so MaxRetry + 1
            ' sends in total.
            ii = 1
            Do
                iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
                If iAddress <> 0 Then
                    Return iAddress
                End If
                ' Success means the reply holds the sent parameter at offset 10 for its full
                ' length. A reply too short for that makes Substring throw, and the method returns
                ' -9 without retrying.
                If strCmdPar1 = strResp.Substring(10, strCmdPar1.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then
                    Return -5 ' controller is busy(return RS, retry more then MaxRetry times)
                End If
                ii = ii + 1
            Loop
            ' Only the first echoed character is cached, converted implicitly to the field's type.
            m_IDVisibleOnOff.Read = strResp.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function

    ''' <summary>
    ''' Reads "UZ" and spreads five reply characters over m_ZeroFollower.Read.Sensor.
    ''' </summary>
    Public Overrides Function ZeroFollowerRead() As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Dim ii As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmdHead As String = "UZ"
            Dim strCmdType As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            ' An ACK at offset 10 means no sensor data. The jump skips parsing and returns 0, and
            ' because nothing is cleared first, the earlier Sensor values stay in place.
            If strResp.Substring(10, 1) = CHR_ACK Then GoTo ExitLoop
            ' Offsets 10 through 14 map to Sensor(0) through Sensor(4), e.g. ii = 12 fills
            ' Sensor(2). Each single character is converted implicitly.
            For ii = 10 To 14
                m_ZeroFollower.Read.Sensor(ii - 10) = strResp.Substring(ii, 1)
            Next ii
ExitLoop:
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "UZ" with the sensor values packed together, then caches the five returned characters
    ''' just as ZeroFollowerRead does.
    ''' </summary>
    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer
        Dim ii As Integer
        Dim iStatus As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmdHead As String = "UZ"
            Dim strCmdType As String = "W"
            Dim strCmdPar1 As String = ""
            Dim strCmdPar2 As String = ""
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            ' The first SensorCmdCount values are joined with no separator, so {1, 0, 1} becomes
            ' "101". An array shorter than SensorCmdCount throws and the method returns -9.
            For ii = 0 To SensorCmdCount - 1
                strCmdPar1 &= CStr(sensorValue(ii))
            Next ii
            ' Sent once, with no echo check or retry. The reply is parsed without the ACK test
            ' that ZeroFollowerRead performs.
            iStatus = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iStatus <> 0 Then
                Return iStatus
            End If
            For ii = 10 To 14
                m_ZeroFollower.Read.Sensor(ii - 10) = strResp.Substring(ii, 1)
            Next ii

            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Exposes the value that DispPeakBarRead and DispPeakBarWrite store.
    ''' </summary>
    Public ReadOnly Property DispPeakBar() As StructureCommandResponse4
        Get
            Return m_DispPeakBar
        End Get
    End Property

    Public Function DispPeakBarRead() As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            ' Reset first, so any failure before parsing leaves 0.
            m_DispPeakBar.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "EB"
            Dim strCmdType As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            ' The single reply character is read as a hexadecimal digit, e.g. "A" gives 10. A
            ' non-hex character throws and the result is -9.
            m_DispPeakBar.Read = CInt("&H" & strResp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "EB" once, with no echo check, and caches the returned hex digit.
    ''' </summary>
    Public Function DispPeakBarWrite(ByVal dat As Integer) As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "EB"
            Dim strCmdType As String = "W"
            ' Hex gives unpadded upper-case text: 10 becomes "A" and 26 becomes "1A".
            strCmdPar1 = Hex(dat)
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            ' Only one reply character is decoded, the same as in the read.
            m_DispPeakBar.Read = CInt("&H" & strResp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Same flow as IDVisibleOnOffRead with head "X7": an ACK reply or any failure leaves
    ''' m_DataLogClear.Read at 0.
    ''' </summary>
    Public Overrides Function DataLogClearRead() As Integer
        Dim iAddress As Integer
        Try

            m_DataLogClear.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "X7"
            Dim strCmdType    As String = "R"
            Dim strCmdPar1 As String = ""
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""

            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            If strResp.Substring(10, 1) <> CHR_ACK Then
                m_DataLogClear.Read = strResp.Substring(10, 1)
            End If

            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function

    ''' <summary>
    ''' Same echo-and-retry flow as IDVisibleOnOffWrite with head "X7". It returns -5 after MaxRetry
    ''' + 1 sends without a matching echo.
    ''' </summary>
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
        Dim iAddress As Integer


        Dim ii As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "X7"
            Dim strCmdType As String = "W"
            Dim strCmdPar1 As String = isOn
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            ii = 1
            Do
                iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
                If iAddress <> 0 Then
                    Return iAddress
                End If
                ' The comparison length follows the parameter text, so "-1" needs two matching
                ' characters at offsets 10 and 11.
                If strCmdPar1 = strResp.Substring(10, strCmdPar1.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then
                    Return -5 ' controller is busy(return RS, retry more then MaxRetry times)
                End If
                ii = ii + 1
            Loop
            m_DataLogClear.Read = strResp.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Reads "SW" into m_CalLimitChekALL. A NAK reply becomes -1, which is kept apart from a
    ''' genuine 0.
    ''' </summary>
    Public Function CalLimitChekALLRead() As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            ' Cleared first, so a failed send or an exception leaves 0, never an earlier value.
            m_CalLimitChekALL = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "SW"
            Dim strCmdType As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If

            ' A non-NAK character is converted with CShort, e.g. "1" gives 1. A non-digit, ACK
            ' included, throws and gives -9.
            If strResp.Substring(10, 1) <> CHR_NAK Then
                m_CalLimitChekALL = CShort(strResp.Substring(10, 1))
            Else
                m_CalLimitChekALL = -1
            End If

            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "SW" with echo checking and retries, like the other retrying writes.
    ''' </summary>
    Public Function CalLimitChekALLWrite(ByVal isOn As Integer) As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Dim ii As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "SW"
            Dim strCmdType As String = "W"
            ' CStr here gives the same decimal text as the implicit conversions used in the "XI"
            ' and "X7" writes.
            strCmdPar1 = CStr(isOn)
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            ii = 1
            Do
                iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
                If iAddress <> 0 Then
                    Return iAddress
                End If
                If strCmdPar1 = strResp.Substring(10, strCmdPar1.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then
                    Return -5 ' controller is busy(return RS, retry more then MaxRetry times)
                End If
                ii = ii + 1
            Loop
            ' After a matching echo, the first echoed digit is cached with CInt.
            m_CalLimitChekALL = CInt(strResp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function

    ''' <summary>
    ''' Same flow as CalLimitChekALLRead for head "BW": a NAK reply stores -1, and a failure leaves
    ''' 0.
    ''' </summary>
    Public Function BumpLimitChekALLRead() As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            m_BumpLimitChekALL = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "BW"
            Dim strCmdType As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If

            If strResp.Substring(10, 1) <> CHR_NAK Then
                m_BumpLimitChekALL = CShort(strResp.Substring(10, 1))
            Else
                m_BumpLimitChekALL = -1
            End If

            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "BW" with echo checking. It returns -5 once ii passes MaxRetry without a matching
    ''' reply.
    ''' </summary>
    Public Function BumpLimitChekALLWrite(ByVal isOn As Integer) As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Dim ii As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "BW"
            Dim strCmdType As String = "W"
            strCmdPar1 = CStr(isOn)
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            ii = 1
            Do
                iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
                If iAddress <> 0 Then
                    Return iAddress
                End If
                If strCmdPar1 = strResp.Substring(10, strCmdPar1.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then
                    Return -5 ' controller is busy(return RS, retry more then MaxRetry times)
                End If
                ii = ii + 1
            Loop
            ' Caches the echoed first digit, so a later read is not needed to refresh the field.
            m_BumpLimitChekALL = CInt(strResp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Reads "PO" as one digit. There is no ACK or NAK test, so any non-digit reply character ends
    ''' in -9 with the field left at 0.
    ''' </summary>
    Public Function PumpOffDisplayRead() As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            m_PumpOffDisplay = 0
            m_CommTimeOut = g_Setting.TimeOutA
            ' Head, type, empty parameter, EOT tail and reply buffer are declared together. They
            ' match the separate declarations used elsewhere.
            Dim strCmdHead As String = "PO" : Dim strCmdType As String = "R" : strCmdPar1 = "" : Dim strCmdTail As String = CHR_EOT : Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            m_PumpOffDisplay = CShort(strResp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "PO" with echo checking and up to MaxRetry + 1 sends, then caches the echoed digit.
    ''' </summary>
    Public Function PumpOffDisplayWrite(ByVal isOn As Integer) As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer


        Dim ii As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "PO"
            Dim strCmdType As String = "W"
            strCmdPar1 = CStr(isOn)
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            ii = 1
            Do
                iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
                If iAddress <> 0 Then
                    Return iAddress
                End If
                If strCmdPar1 = strResp.Substring(10, strCmdPar1.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then
                    Return -5 ' controller is busy(return RS, retry more then MaxRetry times)
                End If
                ii = ii + 1
            Loop
            m_PumpOffDisplay = CInt(strResp.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Reads "UL" as a two-digit hexadecimal contrast value.
    ''' </summary>
    Public Overrides Function LCDContrastRead() As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            ' Cleared to Nothing before the exchange, so a failed send leaves no earlier contrast
            ' behind.
            m_LCDContrast = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "UL"
            Dim strCmdType As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            ' Offsets 10 and 11 form a hex pair, e.g. "3F" gives 63, so the decoded range is 0 to
            ' 255.
            m_LCDContrast.Read = CInt("&H" & strResp.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "UL" once, with no echo check, then decodes the two-digit reply the same way
    ''' LCDContrastRead does.
    ''' </summary>
    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            m_LCDContrast = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "UL"
            Dim strCmdType As String = "W"
            ' Pads to two hex digits and keeps only the last two: 5 gives "005" and then "05",
            ' while 300 gives "12C" and then "2C". Only values 0 to 255 are sent unchanged.
            strCmdPar1 = Right("00" & Hex(contrast), 2)
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            m_LCDContrast.Read = CInt("&H" & strResp.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Reads "UG" as a comma-separated list and stores the first SensorCount entries in
    ''' m_PortChannel.Read.Sensor.
    ''' </summary>
    Public Overrides Function PortChannelRead() As Integer
        Dim strSensor() As String
        Dim strCmdPar1 As String
        Dim iStatus As Integer

        Dim sIndex As Short
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmdHead As String = "UG"
            Dim strCmdType As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iStatus = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iStatus <> 0 Then
                Return iStatus
            End If
            ' Mid is 1-based, so position 11 equals offset 10. The next line then drops the last
            ' four characters. For a payload "1,2,3" followed by four trailing characters, this
            ' leaves "1,2,3". A reply shorter than 14 characters makes the length negative, Mid
            ' throws, and the result is -9.
            strResp = Mid(strResp, 11)
            strResp = Mid(strResp, 1, Len(strResp) - 4)
            strSensor = Split(strResp, ",")
            ' Fields beyond SensorCount are ignored. Fewer fields than SensorCount throws, giving
            ' -9 after part of the array has already been overwritten.
            For sIndex = 0 To SensorCount - 1
                m_PortChannel.Read.Sensor(sIndex) = strSensor(sIndex)
            Next sIndex
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "UG" with every element of lst joined by commas, then re-reads the list from the
    ''' reply as PortChannelRead does.
    ''' </summary>
    Public Overrides Function PortChannelWrite(ByVal lst() As Integer) As Integer
        Dim strSensor() As String
        Dim strCmdPar1 As String
        Dim iStatus As Integer

        Dim sIndex As Short
        Dim strSeperator As String
        Dim strReturn As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmdHead As String = "UG"
            Dim strCmdType As String = "W"
            strCmdPar1 = ""
            strSeperator = ""
            ' The separator is empty before the first element, so {4, 0, 7} becomes "4,0,7". An
            ' empty lst sends an empty parameter. The count here is lst.Length, not SensorCount.
            For sIndex = 0 To lst.Length - 1
                strCmdPar1 = strCmdPar1 & strSeperator & CStr(lst(sIndex))
                strSeperator = ","
            Next sIndex
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iStatus = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iStatus <> 0 Then
                Return iStatus
            End If

            ' The reply is cut into a separate variable the same way as in the read: drop the
            ' first 10 characters, then the last 4, then split on commas.
            strReturn = Mid(strResp, 11)
            strReturn = Mid(strReturn, 1, Len(strReturn) - 4)
            strSensor = Split(strReturn, ",")
            For sIndex = 0 To CShort(SensorCount - 1)
                m_PortChannel.Read.Sensor(sIndex) = strSensor(sIndex)
            Next sIndex
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Reads "FF" as one reply character, with no ACK test, converted implicitly into
    ''' m_IRAutoRange.Read.
    ''' </summary>
    Public Overrides Function IRAutoRangeRead() As Integer
        Dim strCmdPar1 As String
        Dim iStatus As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "FF"
            Dim strCmdType    As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""
            iStatus = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iStatus <> 0 Then
                Return iStatus
            End If
            m_IRAutoRange.Read = strResp.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "FF" once, with no echo comparison, and caches whatever single character comes back
    ''' at offset 10.
    ''' </summary>
    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer) As Integer
        Dim strCmdPar1 As String
        Dim iStatus As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "FF"
            Dim strCmdType As String = "W"
            strCmdPar1 = CStr(dat)
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iStatus = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iStatus <> 0 Then
                Return iStatus
            End If
            m_IRAutoRange.Read = strResp.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Reads "US" the same way PortChannelRead does, but stores SensorCmdCount fields into
    ''' m_ZeroSuppress.Data.
    ''' </summary>
    Public Overrides Function ZeroSuppressRead() As Integer
        Dim strSensor() As String
        Dim strCmdPar1 As String
        Dim iStatus As Integer

        Dim ii As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmdHead As String = "US"
            Dim strCmdType As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            Dim strReturn As String = ""
            iStatus = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iStatus <> 0 Then
                Return iStatus
            End If
            ' Drops the first 10 characters and the last 4, leaving only the comma-separated
            ' values.
            strReturn = Mid(strResp, 11)
            strReturn = Mid(strReturn, 1, Len(strReturn) - 4)

            strSensor = strReturn.Split(",")

            For ii = 0 To SensorCmdCount - 1
                m_ZeroSuppress.Data(ii) = strSensor(ii)
            Next ii
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "US" with the first SensorCmdCount values comma-joined, then reloads
    ''' m_ZeroSuppress.Data from the reply.
    ''' </summary>
    Public Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer
        Dim strSensor() As String
        Dim strCmdPar1 As String
        Dim iStatus As Integer
        Dim ii As Integer
        Dim strSeperator As String
        Dim strReturn As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmdHead As String = "US"
            Dim strCmdType As String = "W"
            strCmdPar1 = ""
            strSeperator = ""
            ' The join mirrors PortChannelWrite but stops at SensorCmdCount. A shorter sensorValue
            ' array throws and gives -9.
            For ii = 0 To SensorCmdCount - 1
                strCmdPar1 = strCmdPar1 & strSeperator & CStr(sensorValue(ii))
                strSeperator = ","
            Next ii
            Dim strCmdTail As String = CHR_EOT
            Dim strResp As String = ""
            iStatus = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iStatus <> 0 Then
                Return iStatus
            End If

            strReturn = Mid(strResp, 11)
            strReturn = Mid(strReturn, 1, Len(strReturn) - 4)
            strSensor = strReturn.Split(",")
            For ii = 0 To SensorCmdCount - 1
                m_ZeroSuppress.Data(ii) = strSensor(ii)
            Next ii
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function

    ''' <summary>
    ''' Sends "FB" as a read with no parameter and updates no field. An ACK at offset 10 gives 0,
    ''' and any other character gives -8.
    ''' </summary>
    Public Overrides Function FactoryRestore() As Integer
        Dim iAddress As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "FB"
            Dim strCmdType    As String = "R"
            Dim strCmdPar1 As String = ""
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""

            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            If strResp.Substring(10, 1) = CHR_ACK Then
                iAddress = 0
            Else
                iAddress = -8
            End If
            Return iAddress
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function

    ''' <summary>
    ''' Same exchange as FactoryRestore with type "W". The outcome is likewise reduced to 0 on ACK
    ''' and -8 otherwise.
    ''' </summary>
    Public Overrides Function FactorySave() As Integer
        Dim iAddress As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "FB"
            Dim strCmdType    As String = "W"
            Dim strCmdPar1 As String = ""
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""

            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            ' Any non-ACK character, NAK included, maps to -8. Send failures and exceptions keep
            ' their own codes.
            If strResp.Substring(10, 1) = CHR_ACK Then
                iAddress = 0
            Else
                iAddress = -8
            End If
            Return iAddress
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function

    ''' <summary>
    ''' Reads "XD" as one reply character, stored implicitly into m_LogaRemainDisp.Read, with no ACK
    ''' test.
    ''' </summary>
    Public Overrides Function LogaRemainDispRead() As Integer
        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "XD"
            Dim strCmdType    As String = "R"
            strCmdPar1 = ""
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            m_LogaRemainDisp.Read = strResp.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
    ''' <summary>
    ''' Writes "XD" once, with no echo check or retry, and caches the single character returned at
    ''' offset 10.
    ''' </summary>
    Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer

        Dim strCmdPar1 As String
        Dim iAddress As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdHead As String = "XD"
            Dim strCmdType As String = "W"
            strCmdPar1 = CStr(dat)
            Dim strCmdTail    As String = CHR_EOT
            Dim strResp As String = ""
            iAddress = MakeCmdStrAndSendCmdStr(strCmdHead, strCmdType, strCmdPar1, strCmdTail, strResp, 19)
            If iAddress <> 0 Then
                Return iAddress
            End If
            m_LogaRemainDisp.Read = strResp.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9 ' Command error protocol
        End Try
    End Function
End Class
