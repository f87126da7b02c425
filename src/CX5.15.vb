' Reads setting-change records from a binary flash dump file, collects them in SettingDatas, and
' stores them as a Log_Head header row plus one Setting_Event row per new change date.
' SettingEventFileRead_sub drives the flow: it resets the buffers, fills them through
' SetSettingData, then calls InsertSettingEvent only when mSettingCnt is above zero.
' getAllParameter separately runs the device parameter reads in a fixed order and then saves a
' device log inside one database transaction. Option Strict Off lets Object results such as scalar
' query values be compared and converted without explicit casts.
Option Strict Off
Option Explicit On
Imports DockingPC2.General
Imports BaseCommunication.Command1
Imports System.Deployment.Internal.CodeSigning
Imports DockingPC2.General.AppLog
Imports System.Threading
Imports DockingPC2.BaseCradle
Imports DockingPC2.DockingPC

Partial Public Class CX5
    Inherits BaseDevice


#Region " Type "

#End Region

    ''' <summary>
    ''' Returns 0 on success and -9 after any exception; ret is the file number from FreeFile, and
    ''' the Finally block closes it on both paths.
    ''' </summary>
    Private Function SettingEventFileRead_sub(ByVal logOleDB As OleDbCon, ByVal fpath As String, ByVal sp As Integer, ByVal ep As Integer) As Integer
        Dim ret As Integer
        Try

            ret = FreeFile()

            FileOpen(ret, fpath, OpenMode.Binary, OpenAccess.Read)
            ClearHeaderBuffer()
            ClearSettingBuffer()

            ' The header row built later in InsertSettingEvent reads these identity fields from
            ' GasBase, so they must be copied before any insert.
            GasBase.UserID = m_lastinterval.UserID
            GasBase.StationID = m_lastinterval.StationID
            GasBase.SerialNo = m_lastinterval.SerialNo

            Dim bAddress As Long
            Dim sp2 As Long = sp
            Dim ep2 As Long = ep

            ' Reads one record of LG_SETTING_SZ bytes per pass, and ep is inclusive: with sp = 0
            ' and ep = 2 * LG_SETTING_SZ, the records at offsets 0, LG_SETTING_SZ and 2 *
            ' LG_SETTING_SZ are all read.
            For bAddress = sp2 To ep2 Step LG_SETTING_SZ
                ' The short sleep and DoEvents keep the UI responsive during a long scan.
                Thread.Sleep(10)
                Application.DoEvents()

                Dim Dump() As Byte = getFlashDump(ret, bAddress, LG_SETTING_SZ)
                ' A record whose first two bytes are both &HFF is treated as empty and skipped, so
                ' it never reaches SettingDatas.
                If Not (Dump(0) = &HFF And Dump(1) = &HFF) Then
                    SetSettingData(Dump)
                End If
            Next
            ' With no records collected, nothing is written, not even a header row.
            If mSettingCnt > 0 Then
                InsertSettingEvent(logOleDB)
            End If
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        Finally
            FileClose(ret)
        End Try

    End Function
    ''' <summary>
    ''' Always returns True. If an exception occurs, for example because mSettingCnt runs past the
    ''' end of SettingDatas, a message box is shown and the count is not incremented, because the
    ''' increment comes after the assignment.
    ''' </summary>
    Public Function SetSettingData(vData As Byte()) As Boolean

        Dim i As Integer
        Dim strhexdump As String
        Dim w_ListIndex As Integer

        Try
            strhexdump = ""
            ' Bytes 8 to 15 become a 16-character hex string with two digits per byte. For
            ' example, Hex(5) gives "5", "00" & "5" gives "005", and Right(..., 2) gives "05".
            For i = 8 To 15
                strhexdump = strhexdump & Right("00" & Hex(vData(i)), 2)

            Next
            w_ListIndex = mSettingCnt

            With SettingDatas(w_ListIndex)
                ' logDate decodes the change timestamp starting at byte 2 of the record.
                .ChangeDate = logDate(vData, 2)
                .Pno = ""
                .SettingData = strhexdump

            End With

            mSettingCnt += 1

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Reuses the header returned by CheckDuplicate when it is zero or more; otherwise a new header
    ''' is created. Then one Setting_Event row is added per collected record whose change date is
    ''' not already stored under that header.
    ''' </summary>
    Private Sub InsertSettingEvent(ByVal logOleDB As OleDbCon)
        Dim SQL As String
        Dim w_HeadSeqNo As Long
        Dim w_SeqNo As Long
        Dim w_cnt As Long
        Dim seqZZZ As Long
        Dim w_RecCnt As Object
        w_HeadSeqNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadSetting)
        If w_HeadSeqNo < 0 Then

            ' MAX over an empty table yields NULL, which is why DBNull maps to 1; otherwise the
            ' new number is one past the highest SeqNo.
            SQL = "SELECT MAX(SEQNO)+1"
            SQL &= " FROM Log_Head"
            w_RecCnt = logOleDB.SelectSqlScalar(SQL)
            If w_RecCnt Is DBNull.Value Then
                w_HeadSeqNo = 1
            Else

                w_HeadSeqNo = CType(w_RecCnt, Long)
            End If
            SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
            SQL &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SQL &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,"
            SQL &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            SQL &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa"

            SQL &= ") Values ("

            ' Fixed header values: the name 'Setting Events', the same current time for Dates and
            ' Last, Types 14 and model 'CX-5', followed by zeros and '-----' for the
            ' interval-related columns.
            SQL &= "" & w_HeadSeqNo & ","
            SQL &= "'Setting Events',"
            SQL &= "#" & Format(Now, LocaleDateFormat) & "#,"
            SQL &= "#" & Format(Now, LocaleDateFormat) & "#,"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SQL &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            SQL &= 14 & ","
            SQL &= "'CX-5',"
            SQL &= "" & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            SQL &= "0,"
            SQL &= "0,"
            SQL &= "'-----',"
            SQL &= "0,"
            SQL &= "0,"
            ' Each sensor adds fifteen values in the order of one GasN column group (name through
            ' Twa). The last sensor closes the statement with ");" and every earlier one ends with
            ' a comma.
            For w_cnt = 0 To SensorCount - 1

                ' An empty name or unit is written as a single space, and text values pass through
                ' SqlQuoteText so embedded quotes do not break the literal.
                SQL &= "'" & SqlQuoteText(IIf(Len(GasLists(w_cnt).Names) > 0, GasLists(w_cnt).Names, " ")) & "','" & SqlQuoteText(GasLists(w_cnt).FullScale) & "','" & SqlQuoteText(GasLists(w_cnt).Digit) & "'," & IIf(GasLists(w_cnt).Enabled = True, "True", "False") & ","
                SQL &= "" & GasLists(w_cnt).Points & ",'" & SqlQuoteText(IIf(Len(GasLists(w_cnt).Units) > 0, GasLists(w_cnt).Units, " ")) & "',"
                SQL &= "'" & SqlQuoteText(GasLists(w_cnt).Max) & "','" & SqlQuoteText(GasLists(w_cnt).Avr) & "','" & SqlQuoteText(GasLists(w_cnt).Min) & "',"
                SQL &= "#" & Format(GasLists(w_cnt).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(w_cnt).MinDate, LocaleDateFormat) & "#,'"

                SQL &= "" & SqlQuoteText(GasLists(w_cnt).Warning) & "','" & SqlQuoteText(GasLists(w_cnt).Alarm) & "','" & SqlQuoteText(GasLists(w_cnt).Stel) & "','" & SqlQuoteText(GasLists(w_cnt).Twa) & "'"
                SQL &= "" & IIf(w_cnt = SensorCount - 1, ");", ",")
            Next
        Else
            ' For an existing header, only its Last timestamp moves forward; the gas columns keep
            ' their earlier values.
            SQL = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & CStr(w_HeadSeqNo)

        End If
        logOleDB.ExecuteSql(SQL)

        ' The check against RelNo plus Change_Date makes repeated reads of the same flash
        ' idempotent: a change already stored under this header is skipped.
        For seqZZZ = 0 To mSettingCnt - 1
            SQL = "SELECT count(*)"
            SQL &= " FROM Setting_Event"
            SQL &= " Where RelNo=" & w_HeadSeqNo
            SQL &= " And Change_Date=#" & Format(SettingDatas(seqZZZ).ChangeDate, LocaleDateFormat) & "# ;"
            w_RecCnt = logOleDB.SelectSqlScalar(SQL)
            ' w_RecCnt is an Object here; the comparison with 0 relies on late binding under
            ' Option Strict Off.
            If w_RecCnt = 0 Then
                SQL = "SELECT MAX(SEQNO)+1"
                SQL &= " FROM Setting_Event"
                w_RecCnt = logOleDB.SelectSqlScalar(SQL)
                If w_RecCnt Is DBNull.Value Then
                    w_SeqNo = 1
                Else
                    ' Each new row takes MAX(SEQNO)+1, or 1 if the table is empty, just like the
                    ' header number.
                    w_SeqNo = CType(w_RecCnt, Long)
                End If
                SQL = "Insert Into Setting_Event(SeqNo,RelNo,CHANGE_DATE,PNO,Dates,SETTINGDATA) Values ("

                SQL &= "" & w_SeqNo & "," & w_HeadSeqNo & ","
                SQL &= "#" & Format(SettingDatas(seqZZZ).ChangeDate, LocaleDateFormat) & "#,"
                SQL &= "'" & SqlQuoteText(SettingDatas(seqZZZ).Pno) & "',"
                SQL &= "#" & Format(Now, LocaleDateFormat) & "#,"
                SQL &= "'" & SqlQuoteText(SettingDatas(seqZZZ).SettingData) & "');"
                logOleDB.ExecuteSql(SQL)

            End If

        Next
    End Sub
    ''' <summary>
    ''' Doubles each single quote for an SQL text literal; concatenating with "" turns Nothing into
    ''' an empty string before the replace.
    ''' </summary>
    Private Function SqlQuoteText(ByVal value As Object) As String
        Return Replace("" & value, "'", "''")
    End Function
    ''' <summary>
    ''' Each read runs even when an earlier one fails. Any nonzero result sets FirstCheck and
    ''' overwrites w_BeforeError, so only the code of the last failing step remains.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer


        Dim FirstCheck As Boolean = False
        Dim w_BeforeError As Integer = 0
        Dim w_intwork As Integer
        Dim w_strwork As String
        Dim w_DT As Date

        Try
            w_intwork = SUMValueRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 5

            w_intwork = AlarmPatternRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 9

            w_intwork = AlarmPatternRead2()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 9

            w_intwork = CalibrationReminderRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 11

            w_intwork = CalibrationPeriodCheckMethodRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 12

            w_intwork = IntervalTrendCycleRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 13

            w_intwork = DataLogOverwriteOnOffRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 18

            w_intwork = LCDBacklightTimeRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 19

            w_intwork = OxyAlarmTypeRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 21

            w_intwork = DemandZeroRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 22

            w_intwork = UserPasswordSetRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 23

            w_intwork = PasswordSetRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 24

            w_intwork = AutoZeroRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 25

            w_intwork = BumpCondRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 28

            w_intwork = SPENoRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 30

            w_intwork = BumpReminderRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 32

            w_intwork = BumpPeriodCheckMethodRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 34

            w_intwork = DateTimeRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 40

            ' This timestamp is taken after the device reads and is passed to InsertDeviceLog as
            ' the log time.
            w_DT = Now()
            For w_intwork = 0 To SensorCount - 1
                ' For a sensor slot with an empty name, all five alarm and calibration-density
                ' values are set to -101.
                If Sensor(w_intwork) = "" Then
                    m_FirstAlarm.Read.SensorValue(w_intwork) = -101.0!
                    m_SecondAlarm.Read.SensorValue(w_intwork) = -101.0!
                    m_STELAlarm.Read.SensorValue(w_intwork) = -101.0!
                    m_TWAAlarm.Read.SensorValue(w_intwork) = -101.0!
                    m_AutoCALDensity.Read.SensorValue(w_intwork) = -101.0!
                End If
            Next


            w_intwork = PasswordProtectionRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -1

            w_intwork = DestinationRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = AutoStopTimeRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = AutoResetTimeRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = TWA_A1HRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = WakeupDateTimeRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = WakeupRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = BumpFailActRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = DispSpanMarginRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = OneTouchCalTimeRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = VibrationRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = -2

            w_intwork = SerialNumberRead()
            If (w_intwork <> 0) Then FirstCheck = True : w_BeforeError = 48

            ' A serial number that differs from the one read from the device also counts as a
            ' failed check.
            If SerialNo <> SerialNumber.Read Then FirstCheck = True : w_BeforeError = 49
            Dim logOleDB As OleDbCon = Nothing
            Try
                logOleDB = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
                ' The cleanup, the device log insert and the commit share one transaction, so the
                ' log is kept only if every step succeeds.
                logOleDB.BeginTrans()
                Try

                    '------------------------------------------------
                    'ゴミデータ削除を行う
                    '------------------------------------------------
                    delKari(logOleDB, ID)
                    ' Turning a nonzero result into an exception sends it to the rollback branch
                    ' below.
                    If InsertDeviceLog(0, ID, logOleDB, w_DT) <> 0 Then
                        Throw New Exception("InsertDeviceLog returned an error.")
                    End If

                    ' A failed parameter check marks the cradle NG and logs a message, but does
                    ' not stop the log from being committed.
                    If FirstCheck Then
                        Cradle.CradleStatus = EnumBRAVANIAStatus.NG
                        w_strwork = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, w_strwork)

                    End If

                    w_strwork = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                    g_MainForm.WriteLogList(1, w_strwork)

                    logOleDB.CommitTrans()
                    ' On success the function reaches its end without a Return, so the caller gets
                    ' the Integer default of 0.
                    m_CompletelyReadParameters = True
                Catch ex1 As Threading.ThreadAbortException

                Catch ex1 As Exception
                    g_AppLog.WriteLine(EnumLogMode.RELEASE, ex1.Message & vbCrLf & ex1.StackTrace)
                    ' After rollback, -9 is returned; the Finally block still disconnects.
                    logOleDB.RollbackTrans()
                    w_strwork = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, w_strwork)
                    Return -9
                End Try
            Finally
                ' Runs on every exit path, including the early Return -9, so the connection is
                ' always released.
                If Not logOleDB Is Nothing Then
                    logOleDB.Disconnect()
                    logOleDB = Nothing
                End If
            End Try
        Catch ex As Threading.ThreadAbortException
            ' A ThreadAbortException is raised again at the end of any catch that handles it, so
            ' an abort inside the transaction also ends here and returns -9.
            w_strwork = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String193"), "", "")
            g_MainForm.WriteLogList(1, w_strwork)
            Return -9
        Catch ex As Exception
            ' Any other failure outside the transaction, including in the parameter reads, is
            ' logged and returns -10.
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            w_strwork = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, w_strwork)
            Return -10
        End Try

    End Function

End Class
