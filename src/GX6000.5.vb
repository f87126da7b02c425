' Wraps the device's text command protocol so each setting can be read from or written to the
' device, and caches the parsed replies in the class's m_ fields. Each method does the same steps
' in order: set m_CommTimeOut, pick a two-letter command code and an R or W flag, build a text
' payload, send it through MakeCmdStrAndSendCmdStr, and then read the reply's data from character
' offset 10. A nonzero result from the send routine is returned unchanged, and most methods turn
' exceptions into -9. Most write methods resend the payload until the reply echoes it back, and
' return -5 once g_Setting.MaxRetry is exceeded. Option Strict Off lets integers be assigned
' straight to the string payloads.
Option Strict Off
Option Explicit On

Imports BaseCommunication
Imports DockingPC2.General
Imports System.IO.Ports

Partial Public Class GX6000
    Inherits BaseDevice


    ''' <summary>
    ''' Sends every sensor's gas settings in one GJ write, then rebuilds the cached sensor tables
    ''' from the device's reply. Each sent record is 25 characters: an 11-character name field,
    ''' where the 11th character is "*" only when the padded name is ten asterisks, then a
    ''' 5-character full scale, a 5-character digit and a 4-character unit. Records are joined by
    ''' commas, so each one takes 26 characters. The reply must hold SensorCmdCount + 2 records, or
    ''' Substring throws and the method returns -9.
    ''' </summary>
    Public Overloads Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String, _
                               ByVal gas_l() As String, ByVal unit_l() As String, ByVal fullscale_l() As String, ByVal digit_l() As String) As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sGasName As String
        Dim sRecvBuffer As String

        Dim sSingleSensor As String
        Dim iPos As Integer
        Dim iBufferPos As Integer
        Try

            ' These ReDims drop the previously read names and values. The _l arrays, m_Point and
            ' the m_name/m_FullScale/m_digit/m_unit/m_SensorType arrays are not resized here, so
            ' they must already be large enough for the indexes written below.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            m_CommTimeOut = g_Setting.TimeOutA


            sCmdCode = "GJ"
            sRSFlag = "W"


            sSendBuffer = ""

            sGasName = ""
            ' sGasName starts empty and becomes "," after the first record, so there is no
            ' separator before the first record. Because the second loop reuses it, the _l records
            ' are joined with commas as well. An empty gas array has an upper bound of -1, so this
            ' loop is skipped.
            For iPos = 0 To gas.GetUpperBound(0)
                sSendBuffer = sSendBuffer & sGasName & gas(iPos).PadRight(10) & IIf(gas(iPos).PadRight(10) = "**********", "*", " ")
                sSendBuffer = sSendBuffer & fullscale(iPos).PadLeft(5)
                sSendBuffer = sSendBuffer & digit(iPos).PadLeft(5)
                sSendBuffer = sSendBuffer & unit(iPos).PadRight(4)
                sGasName = ","
            Next


            ' These records follow the main ones in the same 26-character layout. The parameters
            ' must have at least as many elements as gas_l.
            For iPos = 0 To gas_l.GetUpperBound(0)
                sSendBuffer = sSendBuffer & sGasName & gas_l(iPos).PadRight(10) & IIf(gas_l(iPos).PadRight(10) = "**********", "*", " ")
                sSendBuffer = sSendBuffer & fullscale_l(iPos).PadLeft(5)
                sSendBuffer = sSendBuffer & digit_l(iPos).PadLeft(5)
                sSendBuffer = sSendBuffer & unit_l(iPos).PadRight(4)
            Next


            sRecvBuffer = ""

            ' The same 19 and Chr(4) arguments are passed in every method of this class. A nonzero
            ' result is passed straight back to the caller without touching the cached tables.
            iBufferPos = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iBufferPos <> 0 Then
                Return iBufferPos
            End If

            For iPos = 1 To SensorCmdCount

                ' Record n begins at offset 10 + (n - 1) * 26. For example, record 3 begins at 62.
                ' The Mid calls below are 1-based within the record: name is 1-10, full scale is
                ' 12-16, digit is 17-21 and unit is 22-25.
                sSingleSensor = sRecvBuffer.Substring(10 + (iPos - 1) * 26, 25)

                ' A record of 25 asterisks marks an empty slot. It gets placeholder values: name
                ' "---", -101 for full scale and digit, point 0, unit code 0 and sensor type 16.
                If sSingleSensor = "".PadRight(25, "*"c) Then
                    m_Point.Read.Point(iPos - 1) = 0
                    m_AllGasData.Read.GasName(iPos - 1) = "---"
                    m_AllGasData.Read.Unit(iPos - 1) = ""
                    m_AllGasData.Read.FullScale(iPos - 1) = -101
                    m_AllGasData.Read.Digit(iPos - 1) = -101

                    m_name.Read.Data(iPos - 1) = "---"
                    m_FullScale.Read.Data(iPos - 1) = -101
                    m_digit.Read.Data(iPos - 1) = -101
                    m_unit.Read.Data(iPos - 1) = 0
                    m_SensorType.Read.Type(iPos - 1) = 16
                Else
                    ' The point position is taken from the digit field first, because the full
                    ' scale and digit conversions on the next lines need it.
                    m_Point.Read.Point(iPos - 1) = g_ClsOther.CheckPointPos(Mid(sSingleSensor, 17, 5))
                    m_AllGasData.Read.GasName.SetValue(Mid(sSingleSensor, 1, 10).Trim, iPos - 1)
                    m_AllGasData.Read.FullScale(iPos - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sSingleSensor, 12, 5), m_Point.Read.Point(iPos - 1))
                    m_AllGasData.Read.Digit(iPos - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sSingleSensor, 17, 5), m_Point.Read.Point(iPos - 1))
                    m_AllGasData.Read.Unit.SetValue(Mid(sSingleSensor, 22, 4).Trim, iPos - 1)

                    m_name.Read.Data(iPos - 1) = Mid(sSingleSensor, 1, 10).Trim
                    m_FullScale.Read.Data(iPos - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sSingleSensor, 12, 5), m_Point.Read.Point(iPos - 1))
                    m_digit.Read.Data(iPos - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sSingleSensor, 17, 5), m_Point.Read.Point(iPos - 1))
                    m_unit.Read.Data(iPos - 1) = g_ClsOther.StrUnitCode(Mid(sSingleSensor, 22, 4).Trim)

                    ' The sensor type depends only on the slot index: 0 gives 0, 1 gives 1, 2 and
                    ' 3 give 2, and 4 and 5 give 6. Slots above 5 keep their previous type.
                    Select Case iPos - 1

                        Case 0 : m_SensorType.Read.Type(iPos - 1) = 0
                        Case 1 : m_SensorType.Read.Type(iPos - 1) = 1
                        Case 2 : m_SensorType.Read.Type(iPos - 1) = 2
                        Case 3 : m_SensorType.Read.Type(iPos - 1) = 2

                        Case 4 : m_SensorType.Read.Type(iPos - 1) = 6
                        Case 5 : m_SensorType.Read.Type(iPos - 1) = 6

                    End Select
                End If

            Next

            ' The two records after the main sensors go into the _l arrays at indexes 4 and 5, so
            ' those arrays need at least six elements.
            iBufferPos = 4
            For iPos = SensorCmdCount + 1 To SensorCmdCount + 2

                sSingleSensor = sRecvBuffer.Substring(10 + (iPos - 1) * 26, 25)

                ' For these records, a full-scale field of "*****" alone is also treated as empty,
                ' even if the name field holds text.
                If sSingleSensor = "".PadRight(25, "*"c) Or Mid(sSingleSensor, 12, 5) = "*****" Then
                    m_Point.Read.Point_l(iBufferPos) = 0
                    m_AllGasData.Read.GasName_l(iBufferPos) = "---"
                    m_AllGasData.Read.Unit_l(iBufferPos) = ""
                    m_AllGasData.Read.FullScale_l(iBufferPos) = -101
                    m_AllGasData.Read.Digit_l(iBufferPos) = -101
                Else
                    m_Point.Read.Point_l(iBufferPos) = g_ClsOther.CheckPointPos(Mid(sSingleSensor, 17, 5))
                    m_AllGasData.Read.GasName_l.SetValue(Mid(sSingleSensor, 1, 10).Trim, iBufferPos)
                    m_AllGasData.Read.FullScale_l(iBufferPos) = g_ClsOther.CheckToGasValuePoint(True, Mid(sSingleSensor, 12, 5), m_Point.Read.Point_l(iBufferPos))
                    m_AllGasData.Read.Digit_l(iBufferPos) = g_ClsOther.CheckToGasValuePoint(True, Mid(sSingleSensor, 17, 5), m_Point.Read.Point_l(iBufferPos))
                    m_AllGasData.Read.Unit_l.SetValue(Mid(sSingleSensor, 22, 4).Trim, iBufferPos)
                End If
                iBufferPos += 1
            Next

            Return 0

        Catch ex As Exception
            ' Only this method logs the exception before returning -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends a DW write with an empty payload. The reply's content is not checked, so success means
    ''' only that the send routine returned 0.
    ''' </summary>
    Public Function EEPROMWrite() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRet As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA


            sCmdCode = "DW"
            sRSFlag = "W"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRet = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRet <> 0 Then
                Return iRet
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the AT setting as a single character. m_OxyAlarmType.Read is reset to 0 first, so it
    ''' stays 0 if the read fails.
    ''' </summary>
    Public Overloads Overrides Function OxyAlarmTypeRead() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer

        Try

            m_OxyAlarmType.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "AT"
            sRSFlag = "R"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If

            ' When the first data character is ACK, the reply carries no value and the field stays
            ' 0. Any other character that is not a digit makes CInt throw, and the method returns
            ' -9.
            If sRecvBuffer.Substring(10, 1) <> ACK Then
                m_OxyAlarmType.Read = CInt(sRecvBuffer.Substring(10, 1))
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the AT setting, then resends until the reply echoes the payload.
    ''' </summary>
    Public Overloads Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRetry As Integer
        Dim iRSP As Integer

        ' As in the other methods, conversion or Substring exceptions become -9.
        Try
        m_CommTimeOut = g_Setting.TimeOutA

        sCmdCode = "AT"
        sRSFlag = "W"

        ' The integer becomes its decimal text; for example, 2 becomes "2".
        sSendBuffer = OxyAlarmType


        sRecvBuffer = ""

        iRetry = 1

        ' iRetry starts at 1 and is checked only after a failed echo comparison, so the payload is
        ' sent up to MaxRetry + 1 times. For example, with MaxRetry 3 there are four sends before
        ' -5 is returned.
        Do

            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                        Chr(4), sRecvBuffer, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If

            If sSendBuffer = sRecvBuffer.Substring(10, sSendBuffer.Length) Then Exit Do

            If iRetry > g_Setting.MaxRetry Then
                Return -5
            End If

            iRetry = iRetry + 1
        Loop


        ' Only the first echoed character is parsed, so the cached value holds a single digit.
        m_OxyAlarmType.Read = CInt(sRecvBuffer.Substring(10, 1))

        Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the SJ setting. It uses the same offset-10 single-character layout as the other reads.
    ''' </summary>
    Public Overloads Overrides Function AutoZeroRead() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRet As Integer
        Dim sStatus As String

        Try

            m_AutoZero.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "SJ"
            sRSFlag = "R"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRet = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRet <> 0 Then
                Return iRet
            End If



            ' A character that is not numeric leaves m_AutoZero.Read at 0 instead of throwing.
            If IsNumeric(sRecvBuffer.Substring(10, 1)) Then
                m_AutoZero.Read = CInt(sRecvBuffer.Substring(10, 1))
            End If


            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overloads Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer
        Dim iRetry As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA


            sCmdCode = "SJ"
            sRSFlag = "W"

            sSendBuffer = AutoZero


            sRecvBuffer = ""

            iRetry = 1

            Do

                iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
                If iRSP <> 0 Then
                    Return iRSP
                End If

                If sSendBuffer = sRecvBuffer.Substring(10, sSendBuffer.Length) Then Exit Do

                If iRetry > g_Setting.MaxRetry Then
                    Return -5
                End If

                iRetry = iRetry + 1
            Loop

            m_AutoZero.Read = CInt(sRecvBuffer.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the SG setting, which is sent as hexadecimal text.
    ''' </summary>
    Public Overloads Overrides Function DemandZeroRead() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRet As Integer
        Dim sStatus As String

        Try

            m_DemandZero.Data1 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "SG"
            sRSFlag = "R"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRet = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRet <> 0 Then
                Return iRet
            End If


            ' The "&H" prefix makes CInt parse a hex digit; for example, "A" gives 10. A character
            ' that is not a hex digit throws, and the method returns -9.
            m_DemandZero.Data1 = CInt("&H" & sRecvBuffer.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overloads Overrides Function DemandZeroWrite(ByVal DemandZero As Integer) As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer
        Dim iRetry As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA


            sCmdCode = "SG"
            sRSFlag = "W"

            ' The value is sent in hex; for example, 10 is sent as "A". The echo check compares
            ' the whole hex string, but only its first character is stored below.
            sSendBuffer = Hex(DemandZero)


            sRecvBuffer = ""

            iRetry = 1

            Do

                iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
                If iRSP <> 0 Then
                    Return iRSP
                End If

                If sSendBuffer = sRecvBuffer.Substring(10, sSendBuffer.Length) Then Exit Do

                If iRetry > g_Setting.MaxRetry Then
                    Return -5
                End If

                iRetry = iRetry + 1
            Loop

            m_DemandZero.Data1 = CInt("&H" & sRecvBuffer.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the UJ setting. A character that is not numeric at offset 10 leaves the value at 0.
    ''' </summary>
    Public Overloads Overrides Function DestinationRead() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRet As Integer
        Dim sStatus As String

        Try

            m_destination.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "UJ"
            sRSFlag = "R"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRet = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRet <> 0 Then
                Return iRet
            End If



            If IsNumeric(sRecvBuffer.Substring(10, 1)) Then
                m_destination.Read = CInt(sRecvBuffer.Substring(10, 1))
            End If


            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overloads Overrides Function DestinationWrite(ByVal Desti As Integer) As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer
        Dim iRetry As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA


            sCmdCode = "UJ"
            sRSFlag = "W"

            ' The value is sent as decimal text, and the loop below expects it echoed back at
            ' offset 10.
            sSendBuffer = Desti


            sRecvBuffer = ""

            iRetry = 1

            Do

                iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
                If iRSP <> 0 Then
                    Return iRSP
                End If

                If sSendBuffer = sRecvBuffer.Substring(10, sSendBuffer.Length) Then Exit Do

                If iRetry > g_Setting.MaxRetry Then
                    Return -5
                End If

                iRetry = iRetry + 1
            Loop

            m_destination.Read = CInt(sRecvBuffer.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends one S2 calibration request for all sensors. A sensor value of -1 means that sensor is
    ''' skipped. Decimal placement comes from m_Point.Read.Point, so that array must already hold
    ''' each sensor's point position, as AllGasDataWrite sets it.
    ''' </summary>
    Public Overloads Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim sGasCal As String
        Dim sSensorCal As String
        Dim iPos As Integer
        Dim iRSP As Integer
        Dim sRecvChar As String
        Dim sInputGas As String
        Dim iRetry As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "S2"
            sRSFlag = "W"


            sGasCal = ""
            sSensorCal = ""

            sInputGas = ""
            ' This builds a flag string with one character per sensor ("1" to calibrate, "0" to
            ' skip) and a comma-separated value list. Each skipped sensor contributes the
            ' 5-character "    0".
            For iPos = 0 To SensorCmdCount - 1
                If sensorValue(iPos) = -1 Then
                    sGasCal = sGasCal & "0"
                    sSensorCal = sSensorCal & sInputGas & "    0"
                Else
                    sGasCal = sGasCal & "1"
                    sRecvChar = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(iPos), m_Point.Read.Point(iPos))
                    sSensorCal = sSensorCal & sInputGas & sRecvChar
                End If
                sInputGas = ","
            Next

            ' After the loop sInputGas is ",", so it separates the flags from the values. For
            ' example, with three sensors and values {-1, a, b}, the payload is "011,
            ' 0,<a>,<b>".
            sSendBuffer = sGasCal & sInputGas & sSensorCal

            sRecvBuffer = ""
            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)


            If iRSP <> 0 Then
                Return iRSP
            End If
            ' The reply has one character per sensor, starting at offset 10. Skipped sensors get
            ' -1, "1" maps to 0, "0" maps to 1, and any other character leaves the previous
            ' SensorIsOK value.
            For iPos = 1 To SensorCmdCount
                If sensorValue(iPos - 1) = -1 Then
                    m_GasCalibration.Write.SensorIsOK(iPos - 1) = -1
                Else
                    If sRecvBuffer.Substring(10 + (iPos - 1), 1) = "1" Then
                        m_GasCalibration.Write.SensorIsOK(iPos - 1) = 0

                    ElseIf sRecvBuffer.Substring(10 + (iPos - 1), 1) = "0" Then
                        m_GasCalibration.Write.SensorIsOK(iPos - 1) = 1
                    End If

                End If
            Next


            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Overloads Overrides Function GasCalibrationCheck2() As Integer

        Return 0

    End Function

    ''' <summary>
    ''' Reads the BP setting from the trimmed first data character. A blank character trims to "",
    ''' which CInt cannot convert, so the method returns -9.
    ''' </summary>
    Public Overloads Overrides Function BalvePompRead() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer

        Try

            m_BalvePomp.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "BP"
            sRSFlag = "R"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If

            m_BalvePomp.Read = CInt(sRecvBuffer.Substring(10, 1).Trim)


            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the BP setting with a single send and no echo comparison. The cached value is then
    ''' taken from the reply's first data character.
    ''' </summary>
    Public Overloads Overrides Function BalvePompWrite(ByVal value As Integer) As Integer

        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "BP"
            sRSFlag = "W"

            sSendBuffer = CStr(value)


            sRecvBuffer = ""

            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If

            m_BalvePomp.Read = CInt(sRecvBuffer.Substring(10, 1).Trim)


            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the CP threshold as four hex characters; for example, "01F4" gives 500. OptRead is
    ''' only reset to 0 here and is not filled from the reply.
    ''' </summary>
    Public Overloads Overrides Function FlowValueThresholdRead() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim sStatus As String
        Dim iRSP As Integer

        Try

            m_FlowValueThreshold.Read = 0
            m_FlowValueThreshold.OptRead = 0

            m_CommTimeOut = g_Setting.TimeOutA


            sCmdCode = "CP"
            sRSFlag = "R"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If
            ' A blank four-character field trims to "" and leaves Read at 0 instead of failing the
            ' hex parse.
            sStatus = sRecvBuffer.Substring(10, 4).Trim
            If sStatus <> "" Then
                m_FlowValueThreshold.Read = CInt("&H" & sStatus)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the BU settings as a comma-separated list. m_BumpCond is replaced with a new structure
    ''' first, so a failed read leaves fresh default fields.
    ''' </summary>
    Public Function BumpCondRead() As Integer

        Dim stArray() As String
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sStatus As String
        Dim iRSP As Integer

        Try
            m_BumpCond = New StructureCommandResponse40

            m_CommTimeOut = g_Setting.TimeOutA


            sCmdCode = "BU"
            sRSFlag = "R"

            sSendBuffer = ""
            sStatus = ""

            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sStatus, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If

            ' Mid is 1-based, so position 11 is the same offset 10 used elsewhere. The next line
            ' drops the reply's last four characters so that only the comma-separated fields
            ' remain.
            sStatus = Mid(sStatus, 11)
            sStatus = Mid(sStatus, 1, Len(sStatus) - 4)
            stArray = Split(sStatus, ",")

            ' The first three fields are parsed as hex and the fourth as decimal; for example,
            ' "1E,32,05,1" gives 30, 50, 5 and 1. Fewer than four fields causes an index
            ' exception, and the method returns -9.
            m_BumpCond.BumpTime = CInt("&H" & stArray(0))
            m_BumpCond.threshold = CInt("&H" & stArray(1))
            m_BumpCond.BumpFailCalTime = CInt("&H" & stArray(2))
            m_BumpCond.BumpFailCal = CInt(stArray(3))


            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes the four BU settings, then resends until the reply echoes them. This method has no
    ''' Try block, so conversion or Substring exceptions reach the caller instead of becoming -9.
    ''' </summary>
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer

        Dim stArray() As String
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sStatus As String
        Dim iRSP As Integer
        Dim iRetry As Integer


        m_CommTimeOut = g_Setting.TimeOutA


        sCmdCode = "BU"
        sRSFlag = "W"

        sSendBuffer = ""
        ' Each of the first three values is sent as exactly two hex digits, keeping only the last
        ' two. For example, 5 becomes "05" and 300 (hex 12C) becomes "2C". BumpFailCal is appended
        ' in decimal.
        sSendBuffer = Right("00" & Hex(BumpTime), 2)
        sSendBuffer = sSendBuffer & "," & Right("00" & Hex(threshold), 2)
        sSendBuffer = sSendBuffer & "," & Right("00" & Hex(BumpFailCalTime), 2)
        sSendBuffer = sSendBuffer & "," & BumpFailCal

        sStatus = ""
        iRetry = 1

        Do


            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                        Chr(4), sStatus, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If

            ' The whole comma-separated payload must be echoed at offset 10. The send count and
            ' the -5 result follow the same MaxRetry rule as the other write loops.
            If sSendBuffer = sStatus.Substring(10, sSendBuffer.Length) Then Exit Do

            If iRetry > g_Setting.MaxRetry Then
                Return -5
            End If

            iRetry = iRetry + 1
        Loop

        ' The confirmed reply is parsed exactly as in BumpCondRead, so m_BumpCond reflects what
        ' the device echoed.
        sStatus = Mid(sStatus, 11)
        sStatus = Mid(sStatus, 1, Len(sStatus) - 4)
        stArray = Split(sStatus, ",")

        m_BumpCond.BumpTime = CInt("&H" & stArray(0))
        m_BumpCond.threshold = CInt("&H" & stArray(1))
        m_BumpCond.BumpFailCalTime = CInt("&H" & stArray(2))
        m_BumpCond.BumpFailCal = CInt(stArray(3))


        Return 0

    End Function

    ''' <summary>
    ''' Reads the BJ setting. As in OxyAlarmTypeRead, an ACK character means no value and leaves
    ''' Read at 0.
    ''' </summary>
    Public Function BumpReminderRead() As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer

        Try

            m_BumpReminder.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "BJ"
            sRSFlag = "R"

            sSendBuffer = ""


            sRecvBuffer = ""

            iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
            If iRSP <> 0 Then
                Return iRSP
            End If

            If sRecvBuffer.Substring(10, 1) <> ACK Then

                m_BumpReminder.Read = CInt(sRecvBuffer.Substring(10, 1))
            End If


            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the BJ on/off value as decimal text and retries until it is echoed.
    ''' </summary>
    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        Dim sCmdCode As String
        Dim sRSFlag As String
        Dim sSendBuffer As String
        Dim sRecvBuffer As String
        Dim iRSP As Integer
        Dim iRetry As Integer

        Try


            m_CommTimeOut = g_Setting.TimeOutA

            sCmdCode = "BJ"
            sRSFlag = "W"

            sSendBuffer = isOn


            sRecvBuffer = ""
            iRetry = 1

            Do

                iRSP = MakeCmdStrAndSendCmdStr(sCmdCode, sRSFlag, sSendBuffer, _
                            Chr(4), sRecvBuffer, 19)
                If iRSP <> 0 Then
                    Return iRSP
                End If

                If sSendBuffer = sRecvBuffer.Substring(10, sSendBuffer.Length) Then Exit Do

                If iRetry > g_Setting.MaxRetry Then
                    Return -5
                End If

                iRetry = iRetry + 1
            Loop
            ' The echoed character is assigned without an explicit CInt. Under Option Strict Off
            ' it is converted implicitly to the field's type, and a failed conversion returns -9.
            m_BumpReminder.Read = sRecvBuffer.Substring(10, 1)


            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
End Class
