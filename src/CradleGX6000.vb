' Handles serial framing for one cradle model: building command frames, sending them through the
' first cradle's port, checking replies and retrying. MakeCmdStrAndSendCmdStr handles text replies
' with header, checksum and status checks, while SendBinReceiveBin sends byte payloads and expects
' a fixed-length reply. Both call isMasterCmd to decide whether a frame carries the "0000RQ,W,"
' prefix, and both set the shared g_comm_ok flag. ChechSum verifies the trailing two-character sum
' of a text reply.
Imports System.Threading
Partial Public Class CradleGX6000
	Inherits BaseCradle
	Protected m_StartDownloadFast_f As Boolean
	''' <summary>
	''' Holds 30 entries, indices 0 to 29.
	''' </summary>
	Friend m_AdsorbedGas(29) As mdlCalibrationStation.CorrectType
	''' <summary>
	''' Holds 10 strings, indices 0 to 9.
	''' </summary>
	Private m_ActualGas(9) As String


	Public Sub New()
		MyBase.New("")

		m_Model = "BRAVANIA-6000"
		g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "★Cradle slave Connect")
		Me.m_SolenoidCount = 3
		' ReDim with an upper bound of 5 gives six gas slots, indices 0 to 5.
		ReDim m_BravaniaResult.Gas(5)
	End Sub

	Public Sub New(ByVal pt As String)
		MyBase.New(pt)
		m_Model = "BRAVANIA-6000"
		g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")
		Me.m_SolenoidCount = 3
		ReDim m_BravaniaResult.Gas(5)
		' Assumes the base class already sized m_Inlet to at least six elements; each one gets its
		' own six-slot GI array.
		For i As Integer = 0 To 5
			ReDim Me.m_Inlet(i).GI(5)
		Next
		Me.m_ManualCal = g_Setting.CanCalibration
	End Sub


	Private Function MakeCmdStrAndSendCmdStr( _
						ByVal cmd As String, _
						ByVal subcmd As String, _
						ByVal data As String, _
						ByVal endStr As String, _
						ByRef retStr As String) As Integer

		g_comm_ok = False
		Dim strCom As String = "01"
		' The slave number becomes two uppercase hex digits, so slave 10 gives "0A".
		Dim strSlave As String = Hex(SlaveNo).PadLeft(2, "0"c)
		Dim sub_cmd As String = ""
		If Not isMasterCmd(cmd) Then
			sub_cmd = "0000RQ,W,"
		Else : sub_cmd = ""
		End If
		' The frame is STX, an optional prefix, "01", the slave, then "cmd,subcmd,data" and ETX;
		' the sum is taken over all of that, and endStr is appended after it.
		Dim sndCmd As String = _
					STX & _
					sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & data & ETX
		sndCmd = sndCmd & CalculateSum(sndCmd) & endStr
		Dim looptime As Integer = 1
		Dim errStr As String
		Dim ret_status As Integer
		While True
			' Retries are bounded by MaxRetry, and the last status is returned. If MaxRetry is
			' below 1, nothing is sent and 0 is returned.
			If looptime > g_Setting.MaxRetry Then
				errStr = "Command " & cmd & " "
				Select Case ret_status
					Case -1 : errStr = errStr & "Timeout error"
					Case -2 : errStr = errStr & "Check sum error"
					Case -3 : errStr = errStr & "Response error"
					Case -4 : errStr = errStr & "Header error"
					Case Else : errStr = errStr & "COM error"
				End Select
				g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
				g_comm_ok = True
				Return ret_status
			End If
			If (looptime > 1) Then
				g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & looptime & ") ]")
			End If
			retStr = ""
			' retrive RxD 

			g_MainForm.SetPortSignal = True
			' All cradles share the port owned by g_Cradles(0), whatever instance calls this.
			ret_status = g_Cradles(0).SendCommand(sndCmd, retStr)
			g_MainForm.SetPortSignal = False
			If ret_status = -1 Then
				errStr = "Command " & cmd & " Timeout error"
				g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
			End If
			If (ret_status = 0) Then
				' The header check compares the first 8 characters with the sent frame. For a
				' master command that is STX, "01", the slave, the command and a comma, so a reply
				' from another slave or for another command gets -4. For a prefixed command, only
				' STX and "0000RQ," are compared.
				If retStr.Length < 10 Then
					ret_status = -4
				Else
					If retStr.Substring(0, 1) <> STX Then ret_status = -4
					If retStr.Substring(0, 8) <> sndCmd.Substring(0, 8) Then ret_status = -4
				End If
			End If
			If (ret_status = 0) Then
				If Me.ChechSum(retStr) = False Then ret_status = -2
			End If
			If (ret_status = 0) Then
				' The character at index 10 carries the reply status. NAK means rejection (-3),
				' and SUBS (-5) is later treated as success.
				If retStr.Substring(10, 1) = NAK Then ret_status = -3
				If retStr.Substring(10, 1) = SUBS Then ret_status = -5
			End If
			If (looptime > 1) Or (ret_status <> 0) Then
				g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & looptime & ") -> " & ret_status & " ]")
				g_AppLog.WriteLine(General.AppLog.EnumLogMode.WARN, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & looptime & ") -> " & ret_status & " ]")
			End If
			If (ret_status = 0) Or (ret_status = -5) Then
				If Not isMasterCmd(cmd) Then
					' Mid is 1-based, so starting at 10 drops the first nine characters, which is
					' the length of STX plus the "0000RQ,W" part of the prefix.
					retStr = Mid(retStr, 10)
				End If
				g_comm_ok = True
				Return ret_status
			ElseIf cmd = "E0" Or cmd = "EA" Then
				Return ret_status
			ElseIf ((ret_status < 0) And (ret_status <> -1) And (ret_status <> -3) And (ret_status <> -4)) Then
				sndCmd = _
						STX & _
						sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & NAK & ETX
				sndCmd = sndCmd & CalculateSum(sndCmd) & endStr
			Else
				sndCmd = _
					STX & _
					sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & data & ETX
				sndCmd = sndCmd & CalculateSum(sndCmd) & endStr

			End If
			looptime = looptime + 1
		End While
		Return ret_status
	End Function
	Public Function SendBinReceiveBin(ByVal cmd As String, _
							ByVal subcmd As String, _
							ByVal SendBin() As Byte, _
							ByVal endStr As String, _
							ByRef retBin() As Byte, _
							ByVal bytelen As Integer _
											) As Integer


		g_comm_ok = False
		Dim strCom As String = "01"
		Dim strSlave As String = Hex(SlaveNo).PadLeft(2, "0"c)
		Dim sub_cmd As String = ""
		If Not isMasterCmd(cmd) Then
			sub_cmd = "0000RQ,W,"
		Else : sub_cmd = ""
		End If
		Dim Data As String = ""
		' A read ("R") sends no payload. Otherwise, the first bytelen bytes of SendBin are each
		' turned into one character, so SendBin must hold at least bytelen bytes.
		If subcmd = "R" Then
			Data = ""
		Else
			Data = ""
			For i2 As Integer = 0 To bytelen - 1
				Data &= Chr(SendBin(i2))
			Next
		End If
		Dim sndCmd As String = _
					STX & _
					sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & Data & ETX
		sndCmd = sndCmd & CalculateSum(sndCmd) & endStr
		Dim looptime As Integer = 1
		Dim errStr As String
		Dim ret_status As Integer
		While True
			If looptime > g_Setting.MaxRetry Then
				errStr = "Command " & cmd & " "
				Select Case ret_status
					Case -1 : errStr = errStr & "Timeout error"
					Case -2 : errStr = errStr & "Check sum error"
					Case -3 : errStr = errStr & "Response error"
					Case -4 : errStr = errStr & "Header error"
					Case Else : errStr = errStr & "COM error"
				End Select
				g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
				g_comm_ok = True
				Return ret_status
			End If
			If (looptime > 1) Then
				g_MainForm.WriteLogList(2, "#" & strSlave & " [ " & cmd & " " & subcmd & " (" & looptime & ") ]")
			End If
			g_MainForm.SetPortSignal = True
			' The reply must be bytelen plus 14 bytes long. Unlike the text path, this path does
			' no header, checksum or NAK check here.
			ret_status = g_Cradles(0).SendCommand(sndCmd, retBin, bytelen + 14)
			g_MainForm.SetPortSignal = False
			If ret_status = -1 Then
				errStr = "Command " & cmd & " Timeout error"
				g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
			End If
			If (ret_status = 0) Then
				g_comm_ok = True
				Return ret_status
			Else
				sndCmd = _
					STX & _
					sub_cmd & strCom & strSlave & cmd & "," & subcmd & "," & Data & ETX
				sndCmd = sndCmd & CalculateSum(sndCmd) & endStr

			End If
			looptime = looptime + 1
		End While
		Return ret_status
	End Function

	''' <summary>
	''' Listed codes are framed without the "0000RQ,W," prefix, and their replies are returned
	''' untrimmed. Every other code gets the prefix.
	''' </summary>
	Private Function isMasterCmd(ByVal cmd As String) As Boolean
		Dim ret As Boolean = False
		Select Case cmd
			Case "LA" : ret = True
			Case "GL" : ret = True
			Case "EB" : ret = True
			Case "EC" : ret = True
			Case "Y0" : ret = True
			Case "Y1" : ret = True
			Case "PC" : ret = True
			Case "QA" : ret = True
			Case "QB" : ret = True
			Case "QC" : ret = True
			Case "QD" : ret = True
			Case "Q0" : ret = True
			Case "N1" : ret = True
			Case "EA" : ret = True
			Case "E0" : ret = True
			Case "BF" : ret = True
			Case "BG" : ret = True
			Case "BP" : ret = True
			Case "BL" : ret = True
			Case "BC" : ret = True
			Case "BB" : ret = True
			Case "BO" : ret = True
			Case "EJ" : ret = True
			Case "HC" : ret = True
			Case "KL" : ret = True
			Case "CF" : ret = True
			Case "CG" : ret = True
			Case "CP" : ret = True
			Case "CB" : ret = True
			Case "CO" : ret = True
			Case "TS" : ret = True
			Case "IP" : ret = True
			Case "SN" : ret = True
			Case "GW" : ret = True
			Case "MA" : ret = True
			Case "LC" : ret = True
			Case "PO" : ret = True
			Case "DF" : ret = True
			Case "DC" : ret = True
			Case "DE" : ret = True
			Case "CD" : ret = True
			Case "CL" : ret = True
			Case "AS" : ret = True
			Case "AT" : ret = True
			Case "AW" : ret = True
			Case "AD" : ret = True
			Case "AE" : ret = True
			Case "TO" : ret = True
			Case "TB" : ret = True
			Case "AL" : ret = True
			Case "DA" : ret = True
			Case "DH" : ret = True
			Case "AY" : ret = True
			Case "SX" : ret = True
			Case "SY" : ret = True
			Case "GI" : ret = True
			Case "LI" : ret = True
			Case "LU" : ret = True
			Case "LF" : ret = True
			Case "DB" : ret = True
			Case "SV" : ret = True
			Case "SW" : ret = True
			Case "UT" : ret = True
			Case "AB" : ret = True
			Case "FB" : ret = True
			Case "MP" : ret = True
			Case "SQ" : ret = True
			Case "MD" : ret = True
			Case "L0" : ret = True
			Case "CX" : ret = True
			Case Else : ret = False
		End Select
		Return ret
	End Function
	Private Function ChechSum(ByVal cmdStr As String) As Boolean
		' InStrRev gives a 1-based position, and using it as a length keeps the last ETX inside
		' the summed text. If there is no ETX, an empty prefix is summed.
		Dim AskCalcStr As String = cmdStr.Substring(0, InStrRev(cmdStr, ETX))
		' Assumes exactly one terminator character after the two sum characters. For a reply of
		' length 20, the sum is read from indices 17 and 18.
		Dim SumStr As String = cmdStr.Substring(cmdStr.Length - 3, 2)
		If CalculateSum(AskCalcStr) = SumStr Then
			Return True
		Else : Return False
		End If
	End Function
End Class
