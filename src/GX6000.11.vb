Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Imports DockingPC2.General

Partial Public Class GX6000
	Inherits BaseDevice
	
	
	''' <summary>
	''' Writes a GX6000 interval record to the log database and replays alarm trend data from a
	''' flash dump file, both driven by the values held in GasBase and GasLists. InsertInterval
	''' first uses CheckDuplicate to skip a head that is already stored. It then counts the events
	''' that qualify as alarms and derives Dcount from the trend file size. Next it inserts one
	''' Log_Head row under the next free SeqNo and passes that number on to InsertIntervalEvents.
	''' AlarmTrendFileRead walks the alarm header sectors inside one sub-transaction, filling the
	''' header state with SetHeader and flushing it with InsertAlarmTrend before each new header and
	''' again at the end.
	''' </summary>
	Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
		Dim i As Integer
		Dim FN As Integer
		Dim TrendFilePath As String
		Dim m_LogHeadSeq As Long
		Dim mEventSeq As Long
		Dim strSQL, mySQL As String
		Dim IsAlarmEvnt, IsLoWarning As Boolean
		Dim varRst As Object
		
		
		' Sampling 1 is handled here only when BarHole is set; every other Sampling 1 reading is
		' left alone.
		If GasBase.Sampling = 1 And Not GasBase.BarHole Then Exit Sub
		
		' A result of 0 or more means a matching head already exists, so nothing is inserted; an
		' earlier error also skips the insert.
		If Not (CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) >= 0 OrElse mError) Then
			
			'Computing Data Counts
			mUnitEventCount = 0
			' An event is counted only if some gas raised an alarm code and no gas raised a
			' low-warning code. For example, Gas1 = -173 with Gas2 = -120 is an alarm with a low
			' warning, so it is not counted.
			With GasBase
				For i = 0 To mEventCount - 1
					IsAlarmEvnt = False
					IsLoWarning = False
					
					With GasEvents(i)
						Select Case .Gas1Event
							Case -173, -174, -175, -137
								IsAlarmEvnt = True
						End Select
						
						Select Case .Gas2Event
							Case -137
								IsAlarmEvnt = True
							' -137 is below -101 but is matched by the case above, so it counts as
							' an alarm, never as a low warning; Gas1 never sets a low warning.
							Case Is < -101
								IsLoWarning = True
						End Select
						
						Select Case .Gas3Event
							Case -137
								IsAlarmEvnt = True
							Case Is < -101
								IsLoWarning = True
						End Select
						
						Select Case .Gas4Event
							Case -137
								IsAlarmEvnt = True
							Case Is < -101
								IsLoWarning = True
						End Select
						
						Select Case .Gas5Event
							Case -137
								IsAlarmEvnt = True
							Case Is < -101
								IsLoWarning = True
						End Select
						
						Select Case .Gas6Event
							Case -137
								IsAlarmEvnt = True
							Case Is < -101
								IsLoWarning = True
						End Select
						
						If IsAlarmEvnt = True And IsLoWarning = False Then mUnitEventCount = mUnitEventCount + 1
					End With
				Next 
				
				
				' Trend records are 34 bytes each. For example, a 3400-byte file gives 100
				' records; with 5 events of which 2 are counted, Dcount = 100 + 5 - 2 = 103. With
				' no name, no trend file is opened.
				If .Names <> "" Then
					TrendFilePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(.SerialNo)) & "\" & g_ClsOther.SwitchRL(.FolderID) & "\" & ValideName(.Names) & ".Das"
					FN = FreeFile
					FileOpen(FN, TrendFilePath, OpenMode.Binary, OpenAccess.Read)
					.Dcount = LOF(FN) / 34 + mEventCount - mUnitEventCount
					FileClose(FN)
				Else
					.Dcount = mEventCount - mUnitEventCount
				End If
			End With
			
			mySQL = "SELECT MAX(SEQNO)+1"
			mySQL = mySQL & " FROM Log_Head"
			' MAX over an empty Log_Head returns DBNull, so numbering starts at 1.
			varRst = logOleDB.SelectSqlScalar(mySQL)
			If varRst Is System.DBNull.Value Then
				m_LogHeadSeq = 1
			Else
				m_LogHeadSeq = varRst
			End If
			'Creat Head
			strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
			strSQL = strSQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
			strSQL = strSQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
			strSQL = strSQL & "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
			strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
			strSQL = strSQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
			strSQL = strSQL & "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
			strSQL = strSQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
			strSQL = strSQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
			strSQL = strSQL & "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
			strSQL = strSQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
			strSQL = strSQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
			strSQL = strSQL & "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
			strSQL = strSQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
			strSQL = strSQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
			strSQL = strSQL & "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
			strSQL = strSQL & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
			strSQL = strSQL & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
			strSQL = strSQL & "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
			strSQL = strSQL & ") Values ("
			strSQL = strSQL & m_LogHeadSeq & ","
			With GasBase
				' Quotes are doubled for the SQL literal, and an empty name is stored as a single
				' space.
				strSQL = strSQL & "'" & IIf(Len(.Names) > 0, Replace(.Names, "'", "''"), " ") & "',"
				strSQL = strSQL & "#" & Format(.Dates, LocaleDateFormat) & "#,"
				strSQL = strSQL & "#" & Format(.Last, LocaleDateFormat) & "#,"
				strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(.UserID, 16) & "',"
				strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(.StationID, 16) & "',"
				strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(.SerialNo, 20) & "',"
				' The Types column gets 1 for Sampling 0 and 9 for any other sampling mode.
				If .Sampling = 0 Then
					strSQL = strSQL & 1 & ","
				Else
					strSQL = strSQL & 9 & ","
				End If
				
				strSQL = strSQL & "'GX-6000',"
				strSQL = strSQL & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
				strSQL = strSQL & .Interval & ","
				strSQL = strSQL & .Sampling & ","
				strSQL = strSQL & "'" & IIf(Len(.FolderID) > 0, Replace(.FolderID, "'", "''"), " ") & "',"
				strSQL = strSQL & .Dcount & ","
				strSQL = strSQL & .LunchBreak & ","
				strSQL = strSQL & .LEL_lo & ","
				strSQL = strSQL & .LEL_hi & ","
				strSQL = strSQL & .ppm_lo & ","
				strSQL = strSQL & .ppm_hi & ","
				strSQL = strSQL & .vol_lo & ","
				strSQL = strSQL & .vol_hi & ","
				' The column list names six gases, so the number of values matches it only when
				' SensorCount is 6; the last sensor closes the statement with ");" instead of a
				' comma.
				For i = 0 To SensorCount - 1
					With GasLists(i)
						
						strSQL = strSQL & "'" & IIf(Len(.Names) > 0, Replace(.Names, "'", "''"), " ") & "',"
						strSQL = strSQL & "'" & .FullScale & "','" & .Digit & "',"
						strSQL = strSQL & IIf(.Enabled, "True", "False") & ","
						strSQL = strSQL & .Points & ",'"
						strSQL = strSQL & IIf(Len(.Units) > 0, Replace(.Units, "'", "''"), " ") & "',"
						strSQL = strSQL & "'" & .Max & "','" & .Avr & "','" & .Min & "',"
						strSQL = strSQL & "#" & Format(.MaxDate, LocaleDateFormat) & "#,#" & Format(.MinDate, LocaleDateFormat) & "#,'"
						strSQL = strSQL & .Warning & "','" & .Alarm & "','" & .Stel & "','" & .Twa & "'," & .Ratio & ",'"
						strSQL = strSQL & .FullScale_l & "','" & .Degit_l & "'," & .Point_l & ",'" & IIf(Len(.Unit_l) > 0, Replace(.Unit_l, "'", "''"), " ") & "','" & .Change_l & "','" & .Factor_l & "'," & .AlarmLoFlag
						strSQL = strSQL & IIf(i = SensorCount - 1, ");", ",")
					End With
				Next 
			End With
			logOleDB.ExecuteSql(strSQL)
			
			'Inserting Event (shared with CX5)
			InsertIntervalEvents(logOleDB, m_LogHeadSeq)
		End If
		
		' This identity is recorded even when a duplicate head was skipped, as long as no error
		' occurred.
		If Not mError Then
			m_lastinterval.UserID = GasBase.UserID
			m_lastinterval.StationID = GasBase.StationID
			m_lastinterval.SerialNo = GasBase.SerialNo
		End If
	End Sub
	
	''' <summary>
	''' The return value is tested against 0 by InsertInterval; 0 or more marks an existing head.
	''' </summary>
	Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
		' The look-up itself is shared with CX5 (BaseDevice.CheckDuplicateHead).
		Return CheckDuplicateHead(logOleDB, typ, GasBase.SerialNo, GasBase.UserID, GasBase.StationID, GasBase.Dates, GasBase.Sampling, GasBase.Names, GasBase.FolderID, mError)
	End Function
	
	Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
		
		Dim FN As Integer
		Dim Sector_Sp As Long
		Dim rtnRomSp, rtnRomEp, rtnSeq As Long
		Dim rtnStatus, AlarmSeq As Integer
		Dim logOk As Boolean
		Dim DBuffer() As Byte
		Dim i As Integer
		Dim j As Integer
		Dim FN_Trend As Integer
		Dim TrendFilePath As String
		
		Try
			
			
			' The call supplies the first and last header sectors and a status; a start of -1 or a
			' status of 0 means there is nothing to read.
			getAlarmSp(fpath, rtnRomSp, rtnRomEp, rtnStatus)
			If rtnRomSp = -1 Or rtnStatus = 0 Then
				AlarmTrendFileRead = False
				Exit Function
			End If
			
			
			' Every insert below shares one sub-transaction: it is committed at the end, or rolled
			' back on any exception, which returns -9.
			logOleDB.Begin()
			
			FN = FreeFile
			FileOpen(FN, fpath, OpenMode.Binary, OpenAccess.Read)
			
			
			logOk = True
			
			Sector_Sp = rtnRomSp
			
			Do 
				' The pause and DoEvents keep the UI responsive while many sectors are read.
				System.Threading.Thread.Sleep(10)
				System.Windows.Forms.Application.DoEvents()
				DBuffer = getFlashDump(FN, Sector_Sp, AlarmHeadSectorSz)
				' A sector whose first two bytes are &HEE marks an alarm header; any other sector
				' is skipped.
				i = 0
				' Header Struct File
				If DBuffer(i) = &HEE And DBuffer(i + 1) = &HEE Then
					' The sequence number is big-endian. For example, bytes 1 and 2 give 1 * 256 +
					' 2 = 258.
					rtnSeq = CLng(DBuffer(i + 2)) * 256 + DBuffer(i + 3)
					
					' logOk False means the previous header's trend has not been inserted yet, so
					' it is flushed before the header buffer is cleared and refilled.
					If logOk = False Then
						'run through from log
						InsertAlarmTrend(logOleDB)
						logOk = True
					End If
					
					Call ClearHeaderBuffer()
					
					SetHeader(DBuffer, i, logOleDB, 1)
					logOk = False
					
					TrendFilePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Das"
					FN_Trend = FreeFile
					
					FileOpen(FN_Trend, TrendFilePath, OpenMode.Binary, OpenAccess.ReadWrite)
					
					' A failure while reading one header's trend records is only logged, so the
					' scan and the outer transaction continue.
					Try
						
						' Each header's trend block is found by its sequence number: start + seq *
						' block size + gap.
						DBuffer = getFlashDump(FN, AlarmTrendSectorSp + (rtnSeq * AlarmTrendSectorSz) + AlarmTrendSectorGap, LG_ALARM_TREND_SZ)
						
						i = 0
						' Records are numbered upward from -360. For example, the first record
						' gets -360 and the second gets -359.
						AlarmSeq = -360
						For j = 1 To LG_ALARM_RECORD
							Call SetAlarmData(DBuffer, i, logOleDB, FN_Trend, AlarmSeq)
							AlarmSeq = AlarmSeq + 1
						Next 
						
					Catch ex As Exception
						g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
					Finally
						FileClose(FN_Trend)
					End Try
				End If
				
				' Status 3 marks a wrapped area. The scan runs to the last header sector, restarts
				' at the first one, then sets status -1 so that it stops at rtnRomEp like a plain
				' run.
				If rtnStatus <> 3 Then
					If Sector_Sp < rtnRomEp Then
						Sector_Sp = Sector_Sp + AlarmHeadSectorSz
					Else
						Exit Do
					End If
				Else
					If Sector_Sp < AlarmHeadSectorEp Then
						Sector_Sp = Sector_Sp + AlarmHeadSectorSz
					Else
						Sector_Sp = AlarmHeadSectorSp
						rtnStatus = -1
					End If
				End If
				
			Loop 
			
			' The last header read still has its trend pending, because no later header triggered
			' the flush.
			If logOk = False Then
				'run through from log
				InsertAlarmTrend(logOleDB)
				logOk = True
			End If
			
			logOleDB.CommitSubTrans()
			Return 0
		Catch ex As Exception
			' Closing FN in Finally releases the dump file on success, failure and the early exit
			' alike.
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
			logOleDB.RollbackSubTrans()
			Return -9
		Finally
			FileClose(FN)
		End Try
		
	End Function
	
End Class
