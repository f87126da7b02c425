Option Strict Off
Option Explicit On

Imports System.Threading.Thread
Imports DockingPC2.General

Partial Public Class GX6000
    Inherits BaseDevice

    '-----------------------------------------------------------------------
    '*****************************
    'Alarm Event Log Data structure
    '*****************************
    Private Sub InsertAlarmEvent(ByVal logOleDB As OleDbCon)
        Dim i, j As Integer
        Dim SqlStr As String
        Dim isql As String
        Dim seq, refseq As Long
        Dim cn As Object

        '*************************
        'Check Duplicate
        '*************************
        refseq = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)

        If refseq < 0 Then
            'Get First SeqNo
            isql = "SELECT MAX(SEQNO)+1"
            isql = isql & " FROM Log_Head"

            cn = logOleDB.SelectSqlScalar(isql)
            ' MAX over an empty table returns DBNull, so the first header gets SeqNo 1; otherwise,
            ' for example, a highest SeqNo of 41 gives 42.
            If cn Is DBNull.Value Then
                refseq = 1
            Else
                refseq = CLng(cn)
            End If

            'Insert Head data : log_head table;
            SqlStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"

            ' The column list always names six gas blocks of 23 columns each, so the values built
            ' in the loop below match it only when SensorCount is 6.
            SqlStr = SqlStr & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SqlStr = SqlStr & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SqlStr = SqlStr & "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
            SqlStr = SqlStr & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            SqlStr = SqlStr & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            SqlStr = SqlStr & "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
            SqlStr = SqlStr & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            SqlStr = SqlStr & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            SqlStr = SqlStr & "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
            SqlStr = SqlStr & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            SqlStr = SqlStr & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            SqlStr = SqlStr & "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
            SqlStr = SqlStr & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            SqlStr = SqlStr & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            SqlStr = SqlStr & "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
            SqlStr = SqlStr & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            SqlStr = SqlStr & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            SqlStr = SqlStr & "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
            SqlStr = SqlStr & ") Values ("
            SqlStr = SqlStr & refseq & ","
            SqlStr = SqlStr & "'Alarm Events',"
            ' Dates are written as #...# literals in LocaleDateFormat, and text fields have single
            ' quotes doubled so that names containing an apostrophe stay inside the SQL string.
            SqlStr = SqlStr & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            SqlStr = SqlStr & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            SqlStr = SqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SqlStr = SqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SqlStr = SqlStr & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' Types is written as the fixed value 5 and Model as 'GX-6000' for every header this
            ' routine creates.
            SqlStr = SqlStr & 5 & ","
            SqlStr = SqlStr & "'GX-6000',"
            SqlStr = SqlStr & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            SqlStr = SqlStr & GasBase.Interval & ","
            SqlStr = SqlStr & GasBase.Sampling & ","
            SqlStr = SqlStr & "'" & "-----" & "',"
            SqlStr = SqlStr & GasBase.Dcount & ","
            SqlStr = SqlStr & GasBase.LunchBreak & ","
            SqlStr = SqlStr & GasBase.LEL_lo & ","
            SqlStr = SqlStr & GasBase.LEL_hi & ","
            SqlStr = SqlStr & GasBase.ppm_lo & ","
            SqlStr = SqlStr & GasBase.ppm_hi & ","
            SqlStr = SqlStr & GasBase.vol_lo & ","
            SqlStr = SqlStr & GasBase.vol_hi & ","

            ' Each pass appends one sensor's 23 values in the same order as its Gas column block,
            ' from GasLists index j.
            For j = 0 To SensorCount - 1
                ' An empty name is stored as a single space, and the same is done for Units and
                ' Unit_l below.
                SqlStr = SqlStr & "'" & Replace(CStr(IIf(Len(GasLists(j).Names) > 0, GasLists(j).Names, " ")), "'", "''") & "','"
                SqlStr = SqlStr & GasLists(j).FullScale & "','"
                SqlStr = SqlStr & GasLists(j).Digit & "',"
                ' The Boolean is written as the bare literal True or False, not quoted.
                SqlStr = SqlStr & CStr(IIf(GasLists(j).Enabled, "True", "False")) & ","
                SqlStr = SqlStr & GasLists(j).Points & ",'"
                SqlStr = SqlStr & Replace(CStr(IIf(Len(GasLists(j).Units) > 0, GasLists(j).Units, " ")), "'", "''") & "',"
                SqlStr = SqlStr & "'" & GasLists(j).Max & "','" & GasLists(j).Avr & "','" & GasLists(j).Min & "',"
                SqlStr = SqlStr & "#" & Format(GasLists(j).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(j).MinDate, LocaleDateFormat) & "#,'"
                SqlStr = SqlStr & GasLists(j).Warning & "','" & GasLists(j).Alarm & "','" & GasLists(j).Stel & "','" & GasLists(j).Twa & "',"
                SqlStr = SqlStr & GasLists(j).Ratio & ",'"
                SqlStr = SqlStr & GasLists(j).FullScale_l & "','" & GasLists(j).Degit_l & "'," & GasLists(j).Point_l & ",'"
                SqlStr = SqlStr & Replace(CStr(IIf(Len(GasLists(j).Unit_l) > 0, GasLists(j).Unit_l, " ")), "'", "''") & "','" & GasLists(j).Change_l & "','" _
                & GasLists(j).Factor_l & "'," & GasLists(j).AlarmLoFlag
                ' The last sensor closes the VALUES list with ");" and every earlier one adds the
                ' comma that separates it from the next block.
                SqlStr = SqlStr & IIf(j = SensorCount - 1, ");", ",")
            Next j
            logOleDB.ExecuteSql(SqlStr)
        End If

        'Insert GasEvent data : alarm_Event table;
        For j = 0 To mDataCount - 1
            ' Get recordCount;
            isql = "SELECT count(*)"
            isql = isql & " FROM Alarm_Event"
            isql = isql & " Where RelNo=" & refseq
            isql = isql & " And GasNo=" & GasDatas(j).GasNo
            isql = isql & " And Dates=#" & Format(GasDatas(j).Dates, LocaleDateFormat) & "#"
            isql = isql & " And Alarm_Type = " & GasDatas(j).Events & ";"

            cn = logOleDB.SelectSqlScalar(isql)

            If cn = 0 Then
                ' SeqNo is fetched again for every insert, so each new row takes the value one
                ' past the row inserted just before it.
                isql = "SELECT MAX(SEQNO)+1"
                isql = isql & " FROM Alarm_Event"
                cn = logOleDB.SelectSqlScalar(isql)
                If cn Is DBNull.Value Then
                    seq = 1
                Else
                    seq = CLng(cn)
                End If

                SqlStr = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                SqlStr = SqlStr & seq & ","
                SqlStr = SqlStr & refseq & ","
                SqlStr = SqlStr & GasDatas(j).GasNo & ","

                ' Gas number &HF is stored with the name 'Body' instead of a name built from
                ' GasLists.
                If GasDatas(j).GasNo = &HF Then
                    SqlStr = SqlStr & "'Body',"
                Else
                    ' The stored name combines the sensor's name, units, full scale and decimal
                    ' points through GasNameAndUnitStr, using GasNo as the index into GasLists.
                    SqlStr = SqlStr & "'" & Replace(g_ClsOther.GasNameAndUnitStr _
                    (GasLists(GasDatas(j).GasNo).Names, GasLists(GasDatas(j).GasNo).Units, GasLists(GasDatas(j).GasNo).FullScale, _
                     GasLists(GasDatas(j).GasNo).Points), "'", "''") & "',"
                End If
                SqlStr = SqlStr & GasDatas(j).Events & ","
                SqlStr = SqlStr & "#" & Format(GasDatas(j).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(SqlStr)
            End If
        Next j
    End Sub
    '----------------------------------------------------------------------
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fileNo As Integer
        Dim adr As Long
        Dim buf() As Byte
        Dim dataLen, startAdr As Long
        Dim idx, ret As Integer

        Try
            logOleDB.Begin()
            ' FileClose in Finally runs even when FileOpen or an earlier call fails.
            fileNo = FreeFile()
            FileOpen(fileNo, fpath, OpenMode.Binary, OpenAccess.Read)

            buf = getFlashDump(fileNo, EventTroubleSectorEp, 2)
            If buf(0) = &HFF And buf(1) = &HFF Then
                startAdr = EventTroubleSectorSp
            Else
                startAdr = EventTroubleSectorEp
            End If

            ' Clears the event buffer before the scan so that no event data from an earlier read
            ' is inserted with the first record.
            ClearEventBuffer()
            ' Walks from the sector start up to EventTroubleSectorEp plus the sector size in fixed
            ' LG_TROUBLE_EVENT_SZ steps, so each read lands at the start of a record slot.
            For adr = EventTroubleSectorSp To EventTroubleSectorEp + EventTroubleSectorSz - 1 Step LG_TROUBLE_EVENT_SZ
                ' The short sleep and DoEvents keep the UI responsive during a long scan.
                Sleep(10)
                Application.DoEvents()
                buf = getFlashDump(fileNo, adr, LG_TROUBLE_EVENT_SZ)
                ' Only slots starting with the &HEE &HEE marker are parsed.
                If buf(0) = &HEE And buf(1) = &HEE Then
                    ' The length is big-endian in bytes 2 and 3; for example, &H01 and &H20 give
                    ' 1*256+32 = 288.
                    dataLen = CLng(buf(2)) * 256 + CLng(buf(3))
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    idx = 0
                    ' The header is parsed from offset 0, and event data starts after idx is moved
                    ' on by 2.
                    SetHeader(buf, idx, logOleDB, 2)
                    idx = idx + 2
                    ' Events run until an &HFF byte, so the loop depends on SetEventData moving
                    ' idx forward and on each record holding that terminator.
                    Do Until buf(idx) = &HFF
                        SetEventData(buf, idx, logOleDB)
                    Loop
                End If
                If mDataCount > 0 Then InsertTroubleEvent(logOleDB)
            Next adr

            ' The inserts from every record are committed together only after the whole scan
            ' finishes.
            logOleDB.CommitSubTrans()
            ret = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            ret = -9
        Finally
            FileClose(fileNo)
        End Try

        Return ret
    End Function
    '----------------------------------------------------------------------
End Class
