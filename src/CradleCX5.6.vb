' Reads and writes the cradle's mail settings and sender/recipient addresses, and reads its
' voltage channels, all through command strings. Each function sets the communication timeout from
' g_Setting.TimeOutA, picks a command code and a type (R or W) with an optional value, and passes
' them to MakeCmdStrAndSendCmdStr with ChrW(4) as the terminator. A nonzero result from that call
' is returned unchanged. On success the response is parsed at fixed offsets into the shared fields
' m_MailSetting, m_MailFromTo and m_ADValue. Any exception inside a function returns -9.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Threading.Thread


Partial Public Class CradleCX5
    Inherits BaseCradle


#Region "Commnad String method"
#Region "4.5.14	Setting the mail (51)"

    ''' <summary>
    ''' 4.5.14.  Setting the mail (51)
    ''' Read function
    ''' </summary>
    ''' <returns>0: OK, other: Error</returns>
    ''' <remarks></remarks>
    Friend Function MailSettingRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XR", cmdType As String = "R", cmdValue As String = ""
            Dim StrResponse As String = ""
            Dim result As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdValue, ChrW(4), StrResponse)
            If result <> 0 Then Return result

            ' Response characters 10-13 hold the send flag: "0000" means off and any other value
            ' means on. The server domain is the 32 characters from offset 15, with padding
            ' trimmed.
            m_MailSetting.SendMail = IIf(StrResponse.Substring(10, 4) = "0000", False, True)
            m_MailSetting.SeverDomain = Trim(StrResponse.Substring(15, 32))
            ' Everything from offset 48 is comma-separated: four IP octets, then the time zone. A
            ' response shorter than 48 characters, or one with fewer than five fields, throws and
            ' returns -9.
            Dim buff As Array = Split(StrResponse.Substring(48), ",")
            m_MailSetting.ServerIP = buff(0) & "." & buff(1) & "." & buff(2) & "." & buff(3)
            ' Only the first five characters of the time-zone field are kept.
            m_MailSetting.TimeZone = Mid(buff(4).ToString, 1, 5)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 4.5.14.  Setting the mail (51)
    ''' Write function
    ''' </summary>
    ''' <param name="MailSetting"></param>
    ''' <returns>0: OK, other: Error</returns>
    ''' <remarks></remarks>
    Friend Function MailSettingWrite(ByVal MailSetting As BaseCommunication.StructureCommandResponse51) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XR", cmdType As String = "W"
            Dim cmdValue As String = IIf(MailSetting.SendMail, "0001", "0000") & "," & Trim(MailSetting.SeverDomain).PadRight(32) & "," _
                                    & MailSetting.ServerIP.Replace(".", ",") & "," & MailSetting.TimeZone
            Dim StrResponse As String = ""
            Dim result As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdValue, ChrW(4), StrResponse)
            If result <> 0 Then Return result

            ' m_MailSetting is filled from the device's reply, parsed the same way as in
            ' MailSettingRead, and not from the argument.
            m_MailSetting.SendMail = IIf(StrResponse.Substring(10, 4) = "0000", False, True)
            m_MailSetting.SeverDomain = Trim(StrResponse.Substring(15, 32))
            Dim buff As Array = Split(StrResponse.Substring(48), ",")
            m_MailSetting.ServerIP = buff(0) & "." & buff(1) & "." & buff(2) & "." & buff(3)
            m_MailSetting.TimeZone = Mid(buff(4).ToString, 1, 5)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "4.5.14.  Setting the Sendto address (52) or Send From address (52)"

    ''' <summary>
    ''' Holds the addresses last filled in by MailFromToRead or MailFromToWrite. Each call updates
    ''' only the SendFrom or the SendTo member.
    ''' </summary>
    Public Property MailFromTo() As BaseCommunication.StructureCommandResponse52
        Get
            Return m_MailFromTo
        End Get
        Set(ByVal value As BaseCommunication.StructureCommandResponse52)
            m_MailFromTo = value
        End Set
    End Property

    ''' <summary>
    ''' 4.5.14  Setting the Sendto address (52) or Send From address (52)
    ''' Read function
    ''' </summary>
    ''' <param name="isTo">true: SendTo, false: Send From</param>
    ''' <returns>0: OK, other: Error</returns>
    ''' <remarks></remarks>
    Friend Function MailFromToRead(ByVal isTo As Boolean) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' "01" selects the SendTo address and "00" selects the SendFrom address.
            Dim cmd As String = "X1", cmdType As String = "R", cmdValue As String = IIf(isTo, "01", "00")
            Dim StrResponse As String = ""
            Dim result As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdValue, ChrW(4), StrResponse)
            If result <> 0 Then Return result

            ' The target field is chosen from response characters 10-11, not from isTo. The
            ' address is the 128 characters from offset 13, trimmed.
            If StrResponse.Substring(10, 2) = "00" Then
                m_MailFromTo.SendFrom = Trim(StrResponse.Substring(13, 128))
            Else
                m_MailFromTo.SendTo = Trim(StrResponse.Substring(13, 128))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' 4.5.14.  Setting the Sendto address (52) or Send From address (52)
    ''' Write function
    ''' </summary>
    ''' <param name="isTo">true: Write for SendTo, false: Write for Send From</param>
    ''' <param name="address">string length: 128 byte</param>
    ''' <returns>0: OK, other: Error</returns>
    ''' <remarks></remarks>
    Friend Function MailFromToWrite(ByVal isTo As Boolean, ByVal address As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "X1", cmdType As String = "W"
            ' The address is padded to 128 characters and is not cut if it is longer. A Nothing
            ' address throws here and returns -9.
            Dim cmdValue As String = IIf(isTo, "01", "00") & "," & address.PadRight(128)
            Dim StrResponse As String = ""
            Dim result As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdValue, ChrW(4), StrResponse)
            If result <> 0 Then Return result

            If StrResponse.Substring(10, 2) = "00" Then
                m_MailFromTo.SendFrom = Trim(StrResponse.Substring(13, 128))
            Else
                m_MailFromTo.SendTo = Trim(StrResponse.Substring(13, 128))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "4.5.17.   Measurement of the Voltage (45)"

    ''' <summary>
    ''' 4.5.17. Measurement of the Voltage (45)
    ''' Data Read (Response)
    ''' </summary>
    ''' <returns>0: OK, other: Error</returns>
    ''' <remarks></remarks>
    Public Function ADValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "HA", cmdType As String = "R", cmdValue As String = ""
            Dim StrResponse As String = ""
            Dim StrBuff() As String
            Dim result As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdValue, ChrW(4), StrResponse)
            If result <> 0 Then Return result

            ' Mid is 1-based, so this drops the first 10 characters of the response. The next line
            ' drops the last 4, leaving only the channel list.
            StrResponse = Mid(StrResponse, 11)
            StrResponse = Mid(StrResponse, 1, Len(StrResponse) - 4)

            StrBuff = Split(StrResponse, ",")
            ' Exactly eight hexadecimal channel values are expected; fewer fields throw and return
            ' -9. For example, "1A3" becomes &H1A3, which is 419.
            For i As Integer = 0 To 7
                m_ADValue.Read.Ch(i) = CInt("&H" & StrBuff(i))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

End Class
