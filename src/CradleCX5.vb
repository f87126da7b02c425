' Drives a BRAVANIA-5 cradle over a text protocol: each exchange frames a two-letter command, a
' sub-command and data between STX and ETX, appends a two-character checksum and a terminator, and
' sends it through the port owned by g_Cradles(0). MakeCmdStrAndSendCmdStr handles text replies
' with header, checksum and NAK/SUB checks plus retries, while SendBinReceiveBin handles
' fixed-length replies with plain retries. isMasterCmd decides whether a frame gets the
' "0000RQ,W," prefix and whether the reply is trimmed. StartDownload uses the text path and
' records the slave list only on an ACK. Both send paths clear g_comm_ok on entry, set it again on
' every return, and raise the main form's port signal only while a send is in progress.
Option Strict Off
Option Explicit On

Imports DockingPC2.BaseCommunication
Imports DockingPC2.mdlCalibrationStation
Imports DockingPC2.DockSetting
Imports DockingPC2.General


Partial Public Class CradleCX5
    Inherits BaseCradle

    Friend m_MailSetting As StructureCommandResponse51
    Friend m_MailFromTo As StructureCommandResponse52

    Protected m_ADValue As StructureCommandResponse10

#Region "Construct function"
    ''' <summary>
    ''' Passes an empty port to the base class, sizes Gas to three entries (indices 0 to 2) and
    ''' leaves the m_Inlet GI arrays unsized.
    ''' </summary>
    Public Sub New()
        MyBase.New("")

        m_Model = "BRAVANIA-5"
        g_AppLog.WriteLine(AppLog.EnumLogMode.Release, "★Cradle slave Connect")

        m_SolenoidCount = 2       '三方弁とFRSは個数無し

        ReDim m_BravaniaResult.Gas(2)

    End Sub
    Public Sub New(ByVal pt As String)
        '通信ポート
        MyBase.New(pt)

        m_Model = "BRAVANIA-5"
        g_AppLog.WriteLine(AppLog.EnumLogMode.Release, "★Cradle " & pt & " Connect")

        'ｿﾚﾉｲﾄﾞ2個、三方弁、FRS
        m_SolenoidCount = 2       '三方弁とFRSは個数無し

        ' Six Gas entries (indices 0 to 5) on a real port.
        ReDim m_BravaniaResult.Gas(5)
        ' m_Inlet must already hold an entry at index 5 when this runs, or the loop throws.
        For i As Integer = 0 To 5
            ReDim m_Inlet(i).GI(5)
        Next

    End Sub
#End Region

#Region "Communication command"
    ''' <summary>
    ''' Builds one text frame, sends it, validates the reply and retries up to g_Setting.MaxRetry
    ''' attempts. It returns 0 on success, -rtnErrCancelDownload when the slave cancels, or the last
    ''' error code once retries run out; retStr holds the reply.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) As Integer
        Dim bravaniaCmd As String
        Dim Adr1 As String = "01" 'Hex(1)
        ' Two hex digits for the slave address, e.g. SlaveNo 10 gives "0A"; numbers above 255 give
        ' more digits and shift every fixed offset in the frame.
        Dim Adr2 As String = Hex(SlaveNo).PadLeft(2, "0")
        Dim rtn As Integer
        Dim msg As String
        Dim slaveCmd As String = ""
        g_comm_ok = False
        ' Commands outside the isMasterCmd list get the "0000RQ,W," prefix, so their reply header
        ' and trimming differ too.
        If isMasterCmd(cmd) = False Then
            slaveCmd = "0000RQ,W," '読込みのみ「0000RQ,W」
        Else
            slaveCmd = "" ':PC等からデータを送る場合は変わる可能性あり
        End If
        bravaniaCmd = vbStx & slaveCmd & Adr1 & Adr2 & cmd & "," & subcmd & "," & data & vbEtx  'ヘッダー+3ビットコード無し
        ' The checksum covers the whole frame from STX through ETX, and endStr follows it.
        bravaniaCmd = bravaniaCmd & CalculateSum(bravaniaCmd) & endStr

        Dim i As Integer = 1
        Do
            ' Retries are exhausted; rtn still holds the code from the last attempt, which picks
            ' the log text and is returned.
            If i > g_Setting.MaxRetry Then
                msg = "Command " & cmd & " "
                Select Case rtn
                    Case -rtnErrRcvTimeOut
                        msg = msg & "Timeout error"
                    Case -rtnErrRcvCheckSum
                        msg = msg & "Check sum error"
                    Case -rtnErrRcvResponseError
                        msg = msg & "Response error"
                    Case -rtnErrRcvHeader
                        msg = msg & "Header error"
                    Case Else
                        msg = msg & "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.Release, msg)
                g_comm_ok = True
                Return rtn
            End If

            If i > 1 Then g_MainForm.WriteLogList(frmMain.LogType.Result, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]") '20110325追加
            retStr = ""
            g_MainForm.SetPortSignal = True
            ' Every exchange goes through the first cradle's port, whichever instance is calling.
            rtn = g_Cradles(0).SendCommand(bravaniaCmd, retStr)
            g_MainForm.SetPortSignal = False

            If rtn = -rtnErrRcvTimeOut Then
                msg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.Release, msg)
            End If
            If rtn = 0 Then
                '20130616 0xだけの文字が来た場合、10バイトないのですり抜けがする。
                If retStr.Length < 10 Then
                    rtn = -rtnErrRcvHeader
                Else
                    If retStr.Substring(0, 1) <> vbStx Then rtn = -rtnErrRcvHeader
                    ' The reply must echo the first eight sent characters: STX + "01" + address +
                    ' command + comma for master commands, or STX + "0000RQ," otherwise.
                    If retStr.Substring(0, 8) <> bravaniaCmd.Substring(0, 8) Then rtn = -rtnErrRcvHeader   '20110706 追加
                End If
            End If
            If rtn = 0 Then
                If ChechSum(retStr) = False Then rtn = -rtnErrRcvCheckSum
            End If
            If rtn = 0 Then
                ' For a master command with a one-character sub-command, index 10 is the first
                ' character after "cmd,subcmd,"; NAK there is an error reply and SUB a download
                ' cancel.
                If retStr.Substring(10, 1) = vbNak Then rtn = -rtnErrRcvResponseError '異常応答    '20110609追加
                If retStr.Substring(10, 1) = vbSub Then rtn = -rtnErrCancelDownload '20130129追加 スレーブのダウンロードキャンセル
            End If

            If i > 1 Or rtn <> 0 Then g_MainForm.WriteLogList(frmMain.LogType.Result, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & rtn & " ]") '20110325追加
            If i > 1 Or rtn <> 0 Then g_AppLog.WriteLine(AppLog.EnumLogMode.Release, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & rtn & " ]")

            ' A cancel is returned at once like a success, with its negative code, so callers must
            ' test for it.
            If rtn = 0 Or rtn = -rtnErrCancelDownload Then  '20130129追加
                ' Mid is 1-based, so non-master replies lose their first nine characters, and any
                ' offsets a caller uses shift by nine.
                If isMasterCmd(cmd) = False Then
                    '送った文字をスルーでかえしてくる機種対応
                    retStr = Mid(retStr, 10) '20130322変更
                End If
                g_comm_ok = True
                Return rtn
            ElseIf (rtn < 0 And rtn <> -rtnErrRcvTimeOut) And (rtn <> -rtnErrRcvResponseError) And (rtn <> -4) Then   '20110609追加
                bravaniaCmd = vbStx & slaveCmd & Adr1 & Adr2 & cmd & "," & subcmd & "," & vbNak & vbEtx       '格納コマンドをコードのみに変更
                bravaniaCmd = bravaniaCmd & CalculateSum(bravaniaCmd) & endStr
            Else
                ' Timeouts, response errors, code -4 and positive codes resend the original data
                ' frame.
                bravaniaCmd = vbStx & slaveCmd & Adr1 & Adr2 & cmd & "," & subcmd & "," & data & vbEtx
                bravaniaCmd = bravaniaCmd & CalculateSum(bravaniaCmd) & endStr
            End If
            i += 1
        Loop
    End Function

    ''' <summary>
    ''' Sends a frame whose data are the first bytelen bytes of SendBin and reads a fixed-length
    ''' reply into retBin. It retries up to g_Setting.MaxRetry times, returning 0 on success or the
    ''' last error code.
    ''' </summary>
    Public Function SendBinReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal SendBin() As Byte, ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        g_comm_ok = False
        Dim rtn As Integer
        Dim msg As String
        Dim SlaveCmd As String = ""
        Dim bravaniaCmd As String
        If isMasterCmd(cmd) = False Then
            SlaveCmd = "0000RQ,W," '読込みのみ「0000RQ,W」
        Else
            SlaveCmd = "" ':PC等からデータを送る場合は変わる可能性あり

        End If
        Dim Adr1 As String = "01" 'Hex(1)
        Dim Adr2 As String = Hex(SlaveNo).PadLeft(2, "0")
        Dim d_len As String = ""
        ' A "R" sub-command sends no data; any other needs SendBin to hold at least bytelen bytes.
        If subcmd = "R" Then
            d_len = ""
        Else
            d_len = ""
            ' Each byte becomes one character through Chr, so bytelen 0 sends an empty data field.
            For j As Integer = 0 To bytelen - 1
                d_len = d_len & Chr(SendBin(j))
            Next
        End If

        bravaniaCmd = vbStx & SlaveCmd & Adr1 & Adr2 & cmd & "," & subcmd & "," & d_len & vbEtx  'ヘッダー+3ビットコード無し

        bravaniaCmd = bravaniaCmd & CalculateSum(bravaniaCmd) & endStr

        Dim i As Integer = 1
        Do
            If i > g_Setting.MaxRetry Then
                msg = "Command " & cmd & " "
                Select Case rtn
                    Case -rtnErrRcvTimeOut
                        msg = msg & "Timeout error"
                    Case -rtnErrRcvCheckSum
                        msg = msg & "Check sum error"
                    Case -rtnErrRcvResponseError
                        msg = msg & "Response error"
                    Case -rtnErrRcvHeader
                        msg = msg & "Header error"
                    Case Else
                        msg = msg & "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.Release, msg)
                g_comm_ok = True
                Return rtn
            End If

            If i > 1 Then g_MainForm.WriteLogList(frmMain.LogType.Result, "#" & Adr2 & " [ " & cmd & " " & subcmd & " (" & i & ") ]") '20110325追加
            g_MainForm.SetPortSignal = True
            ' The expected reply length is the payload plus 14 framing characters, e.g. bytelen 4
            ' expects 18.
            Dim bl As Integer = bytelen + 14
            rtn = g_Cradles(0).SendCommand(bravaniaCmd, retBin, bl)
            g_MainForm.SetPortSignal = False

            If rtn = -rtnErrRcvTimeOut Then
                msg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.Release, msg)
            End If
            ' Only the send result is checked here; no header, checksum or NAK test is made on
            ' retBin.
            If rtn = 0 Then
                g_comm_ok = True
                Return rtn
            End If

            ' Each retry rebuilds the same frame, with no NAK substitution.
            bravaniaCmd = vbStx & SlaveCmd & Adr1 & Adr2 & cmd & "," & subcmd & "," & d_len & vbEtx  'ヘッダー+3ビットコード無し
            bravaniaCmd = bravaniaCmd & CalculateSum(bravaniaCmd) & endStr

            i += 1
        Loop

    End Function


    ''' <summary>
    ''' Exact, case-sensitive match against a fixed set of two-character command codes; any other
    ''' code, including an empty string, returns False.
    ''' </summary>
    Private Function isMasterCmd(ByVal cmd As String) As Boolean
        isMasterCmd = False
        Select Case cmd
            Case "EB"
                isMasterCmd = True
            Case "EC"
                isMasterCmd = True
            Case "Y0"
                isMasterCmd = True
            Case "Y1"
                isMasterCmd = True
            Case "PC"
                isMasterCmd = True
            Case "QA"
                isMasterCmd = True
            Case "QB"
                isMasterCmd = True
            Case "QC"
                isMasterCmd = True
            Case "QD"
                isMasterCmd = True
            Case "N1"
                isMasterCmd = True
            Case "EA"
                isMasterCmd = True
            Case "BF"
                isMasterCmd = True
            Case "BG"
                isMasterCmd = True
            Case "BP"
                isMasterCmd = True
            Case "BL"
                isMasterCmd = True
            Case "BC"
                isMasterCmd = True
            Case "BB"
                isMasterCmd = True
            Case "BO"
                isMasterCmd = True
            Case "EJ"
                isMasterCmd = True
            Case "HC"
                isMasterCmd = True
            Case "KL"
                isMasterCmd = True

            Case "CF"
                isMasterCmd = True
            Case "CG"
                isMasterCmd = True
            Case "CP"
                isMasterCmd = True
            Case "CB"
                isMasterCmd = True
            Case "CO"
                isMasterCmd = True
            Case "TS"
                isMasterCmd = True
            Case "IP"
                isMasterCmd = True
            Case "SN"
                isMasterCmd = True
            Case "GW"
                isMasterCmd = True
            Case "MA"
                isMasterCmd = True
            Case "LC"
                isMasterCmd = True
            Case "PO"
                isMasterCmd = True

            Case "DF"
                isMasterCmd = True
            Case "DC"
                isMasterCmd = True
            Case "DE"
                isMasterCmd = True
            Case "CD"
                isMasterCmd = True
            Case "CL"
                isMasterCmd = True
            Case "AS"
                isMasterCmd = True
            Case "AT"
                isMasterCmd = True
            Case "AW"
                isMasterCmd = True
            Case "AD"
                isMasterCmd = True
            Case "AE"
                isMasterCmd = True
            Case "TO"
                isMasterCmd = True
            Case "TB"
                isMasterCmd = True
            Case "AL"
                isMasterCmd = True
            Case "DA"
                isMasterCmd = True
            Case "DH"
                isMasterCmd = True
            Case "AY"
                isMasterCmd = True
            Case "SX"
                isMasterCmd = True
            Case "SY"
                isMasterCmd = True
            Case "GI"
                isMasterCmd = True
            Case "LI"
                isMasterCmd = True
            Case "LU"
                isMasterCmd = True
            Case "DB"
                isMasterCmd = True
            Case "SV"
                isMasterCmd = True
            Case "SW"
                isMasterCmd = True
            Case "UT"
                isMasterCmd = True
            Case "AB"
                isMasterCmd = True
            Case "FB"
                isMasterCmd = True
            Case "MP"
                isMasterCmd = True
            Case "SQ"
                isMasterCmd = True
            Case "MD"
                isMasterCmd = True

            Case "L0"
                isMasterCmd = True
            Case "R0"
                isMasterCmd = True
            Case "HD"
                isMasterCmd = True

            Case "CX"
                isMasterCmd = True
            Case "XR"
                isMasterCmd = True
            Case "X1"   '20120621追加         'ctl0406はACK返すのでXRにした              
                isMasterCmd = True

        End Select



    End Function

    ''' <summary>
    ''' Recomputes the checksum over the reply up to its last ETX and compares it with the two
    ''' characters just before the final terminator, e.g. a reply ending in ETX "3F" EOT is checked
    ''' against "3F".
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim TempCmd As String
        Dim CheckSum As String
        ' InStrRev returns a 1-based position, so the substring length includes the ETX itself;
        ' with no ETX it is 0 and the sum is taken over an empty string.
        TempCmd = cmdStr.Substring(0, InStrRev(cmdStr, vbEtx))
        ' Assumes exactly one terminator character after the two checksum characters.
        CheckSum = cmdStr.Substring(cmdStr.Length - 3, 2)

        If CalculateSum(TempCmd) = CheckSum Then
            Return True                                                 'ﾁｪｯｸｻﾑｵｰｹｰﾈﾙ
        Else
            Return False                                                'ﾁｪｯｸｻﾑｴﾗｰ
        End If
    End Function

#End Region

    ''' <summary>
    ''' Sends QD with sub-command S and the slave list, ended by EOT. It returns 0 on ACK, 1 on any
    ''' other reply, the send error or cancel code if the exchange fails, and -9 on an exception.
    ''' </summary>
    Friend Overrides Function StartDownload(ByVal Slaves As String) As Integer
        Try
            ' The timeout is switched to TimeOutA before the exchange and not restored afterward.
            m_CommTimeOut = g_Setting.TimeOutA  'TimeOutSω
            Dim rtn As Integer
            Dim RcvBuf As String = ""
            Dim cmd As String
            Dim subcmd As String
            Dim data As String
            cmd = "QD"
            subcmd = "S"
            data = Slaves
            rtn = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, vbEot, RcvBuf)       ' Command ok '20110602 変更
            If rtn <> 0 Then Return rtn
            ' QD is a master command, so the reply is untrimmed and index 10 is the first
            ' character after "QD,S,".
            If RcvBuf.Substring(10, 1) = vbAck Then         '返送はるのか？？（ながい。）
                m_Slaves = Slaves
                m_CancelDownload = False
                Return 0
            End If
            ' A valid reply without an ACK leaves m_Slaves and m_CancelDownload unchanged.
            Return 1
        Catch ex As Exception
            ' Any exception, including a too-short reply at the ACK check, becomes -9.
            Return -9
        End Try
    End Function

End Class
