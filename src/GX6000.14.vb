' Writes GX-6000 trouble events to the log database and reads power on/off records from a flash
' dump file. InsertTroubleEvent reuses an existing Log_Head row when CheckDuplicate finds one;
' otherwise it inserts a new header built from GasBase and GasLists. It then adds each buffered
' event in GasDatas to Trouble_Event unless an identical row already exists.
' PowerOnOffEventFileRead scans the power sector of the dump in fixed-size records and passes each
' non-empty record to SetPowerData, which appends it to GasDatas and advances mDataCount. The
' batch then goes to InsertPowerEvent inside a transaction. GasDatas, mDataCount, GasBase and
' GasLists are shared class state, and the header and event buffers are cleared at the start of
' each read.
Option Strict Off
Option Explicit On
Imports DockingPC2.General
Partial Public Class GX6000
    Inherits BaseDevice

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal; for example a'b
    ''' becomes a''b.
    ''' </summary>
    Private Shared Function EscapeQuotes(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function

    ''' <summary>
    ''' Writes the event batch held in GasDatas (mDataCount entries) under one Log_Head row,
    ''' creating that row when needed.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)
        Dim i, j As Integer
        Dim RelNo As Long
        Dim rs As Long
        Dim sSql As String
        Dim TempData As Object

        ' A non-negative result is the SeqNo of an existing trouble header, and the events below
        ' attach to it; a negative result means a header must be inserted first.
        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)

        If RelNo < 0 Then
            ' The next header number is one past the highest, so a highest SeqNo of 41 gives 42.
            ' On an empty table MAX is NULL, NULL+1 comes back as DBNull, and numbering starts at
            ' 1.
            sSql = "SELECT MAX(SEQNO)+1"
            sSql += " FROM Log_Head"
            TempData = logOleDB.SelectSqlScalar(sSql)
            If TempData Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = TempData
            End If

            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,"
            '2012.09.27 Log_Head Edit Start---
            sSql += "Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            '2012.09.27 End-----------------
            sSql += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql += "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
            sSql += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSql += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sSql += "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
            sSql += "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sSql += "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sSql += "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
            sSql += "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sSql += "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sSql += "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
            sSql += "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sSql += "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sSql += "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
            sSql += "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            sSql += "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            sSql += "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
            sSql += ") Values ("
            sSql = sSql & RelNo & ","
            sSql += "'Trouble Events',"
            ' Dates are written as #-delimited literals formatted with LocaleDateFormat, the date
            ' form this SQL dialect expects.
            sSql = sSql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' Types 6, together with the fixed name, model and folder strings, marks this header
            ' as a GX-6000 trouble-event log.
            sSql = sSql & 6 & ","
            sSql += "'GX-6000',"
            '2012.09.27 Log_Head Edit Start------------
            sSql = sSql & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            sSql = sSql & GasBase.Interval & ","
            sSql = sSql & GasBase.Sampling & ","
            sSql += "'-----',"
            sSql = sSql & GasBase.Dcount & ","
            sSql = sSql & GasBase.LunchBreak & ","
            sSql = sSql & GasBase.LEL_lo & ","
            sSql = sSql & GasBase.LEL_hi & ","
            sSql = sSql & GasBase.ppm_lo & ","
            sSql = sSql & GasBase.ppm_hi & ","
            sSql = sSql & GasBase.vol_lo & ","
            sSql = sSql & GasBase.vol_hi & ","
            '2012.09.27 End-----------------------------
            For i = 0 To SensorCount - 1
                ' Appends one group of gas columns per sensor, in the same order as the column
                ' list. Empty names and units are written as a single space rather than an empty
                ' literal.
                sSql = sSql & "'" & IIf(Len(GasLists(i).Names) > 0, EscapeQuotes(GasLists(i).Names), " ") & "','" _
                        & GasLists(i).FullScale & "','" _
                        & GasLists(i).Digit & "'," _
                        & IIf(GasLists(i).Enabled = True, "True", "False") & ","
                sSql = sSql & GasLists(i).Points & ",'" _
                        & IIf(Len(GasLists(i).Units) > 0, EscapeQuotes(GasLists(i).Units), " ") & "',"

                sSql = sSql & "'" & GasLists(i).Max & "','" _
                        & GasLists(i).Avr & "','" _
                        & GasLists(i).Min & "',"
                sSql = sSql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" _
                        & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sSql = sSql & GasLists(i).Warning & "','" _
                        & GasLists(i).Alarm & "','" _
                        & GasLists(i).Stel & "','" _
                        & GasLists(i).Twa & "',"
                sSql = sSql & GasLists(i).Ratio & ",'"

                sSql = sSql & GasLists(i).FullScale_l & "','" _
                        & GasLists(i).Degit_l & "',"
                sSql = sSql & GasLists(i).Point_l & ",'"

                sSql = sSql & IIf(Len(GasLists(i).Unit_l) > 0, EscapeQuotes(GasLists(i).Unit_l), " ") & "','" _
                        & GasLists(i).Change_l & "','" _
                        & GasLists(i).Factor_l & "',"
                ' The last sensor closes the VALUES list with ");" and every earlier one ends with
                ' a comma, so no trailing comma is left.
                sSql = sSql & GasLists(i).AlarmLoFlag & IIf(i = SensorCount - 1, ");", ",")
            Next i
            logOleDB.ExecuteSql(sSql)
        End If

        ' Each buffered event is inserted only if no row has the same header, gas number, time and
        ' alarm type, so reading the same dump again adds no duplicates.
        For j = 0 To mDataCount - 1
            sSql = "SELECT count(*)"
            sSql += " FROM Trouble_Event"
            sSql = sSql & " Where RelNo=" & RelNo
            sSql = sSql & " And GasNo=" & GasDatas(j).GasNo
            sSql = sSql & " And Dates=#" & Format(GasDatas(j).Dates, LocaleDateFormat) & "#"
            sSql = sSql & " And Alarm_Type = " & GasDatas(j).Events & ";"
            TempData = logOleDB.SelectSqlScalar(sSql)
            If TempData = 0 Then
                ' Uses the same MAX+1 numbering as the header and starts at 1 on an empty
                ' Trouble_Event table.
                sSql = "SELECT MAX(SEQNO)+1"
                sSql += " FROM Trouble_Event"
                TempData = logOleDB.SelectSqlScalar(sSql)
                If TempData Is DBNull.Value Then
                    rs = 1
                Else
                    rs = TempData
                End If
                sSql = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                sSql = sSql & rs & ","
                sSql = sSql & RelNo & ","
                sSql = sSql & GasDatas(j).GasNo & ","
                ' Gas number 15 is labelled "Body" rather than looked up. Other numbers index
                ' GasLists directly to build the display name from name, unit, full scale and
                ' decimal points.
                If GasDatas(j).GasNo = 15 Then
                    sSql = sSql & "'Body',"
                Else
                    sSql = sSql & "'" & EscapeQuotes(g_ClsOther.GasNameAndUnitStr( _
                            GasLists(GasDatas(j).GasNo).Names, GasLists(GasDatas(j).GasNo).Units, _
                            GasLists(GasDatas(j).GasNo).FullScale, _
                            GasLists(GasDatas(j).GasNo).Points)) & "',"
                End If
                sSql = sSql & GasDatas(j).Events & ","
                sSql = sSql & "#" & Format(GasDatas(j).Dates, LocaleDateFormat) & "#)"
                logOleDB.ExecuteSql(sSql)
            End If
        Next j
    End Sub


#Region "///// PowerOnOffEvent /////"
    ''' <summary>
    ''' Returns ErrReturn.NoError after committing, or Err_Log_Insert after logging the exception
    ''' and rolling back; the file is closed in both cases.
    ''' </summary>
    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim FileNo As Integer
        Dim TempData, TempAddr As Int64
        Dim RecordSz As Long
        Dim myBuff() As Byte
        Dim myReturn As Integer

        Try
            logOleDB.Begin()
            FileNo = FreeFile()
            FileOpen(FileNo, fpath, OpenMode.Binary, OpenAccess.Read)

            'Determine Data-Direction
            myBuff = getFlashDump(FileNo, PowerSectorEp, 2)
            ' Two 0xFF bytes at PowerSectorEp select PowerSectorSp; any other value selects
            ' PowerSectorEp.
            If myBuff(0) = &HFFs And myBuff(1) = &HFFs Then
                TempData = PowerSectorSp
            Else
                TempData = PowerSectorEp
            End If

            'CLear Buffers
            ClearHeaderBuffer()
            ClearEventBuffer()

            'Loading Header Data
            GasBase.UserID = m_lastinterval.UserID
            GasBase.StationID = m_lastinterval.StationID
            GasBase.SerialNo = m_lastinterval.SerialNo


            ' Walks the whole range from PowerSectorSp through PowerSectorEp+PowerSectorSz-1 in
            ' LG_POWER_SZ steps. The 10 ms sleep and DoEvents keep the UI responsive during the
            ' scan.
            For TempAddr = PowerSectorSp To PowerSectorEp + PowerSectorSz - 1 Step LG_POWER_SZ
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                myBuff = getFlashDump(FileNo, TempAddr, LG_POWER_SZ)
                ' Records that start with 0xFF 0xFF are skipped, so only written slots reach
                ' SetPowerData and mDataCount counts just those.
                If Not (myBuff(0) = &HFFs And myBuff(1) = &HFFs) Then 'Has DATA
                    RecordSz = myBuff(0) * 256 + myBuff(1)
                    SetPowerData(myBuff)
                End If
            Next

            ' Nothing is inserted when no record was found, but the transaction is still
            ' committed.
            If mDataCount > 0 Then
                InsertPowerEvent(logOleDB)
            End If


            logOleDB.CommitSubTrans()
            myReturn = ErrReturn.NoError
        Catch ex As Exception
            ' Any failure while reading or inserting lands here, and everything since Begin is
            ' rolled back as one batch.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            logOleDB.RollbackSubTrans()
            myReturn = ErrReturn.Err_Log_Insert
        Finally
            FileClose(FileNo)
        End Try

        Return myReturn
    End Function
    ''' <summary>
    ''' Appends one record at index mDataCount and then advances it. GasNo is big-endian from bytes
    ''' 0-1, so 0x00,0x0F gives 15. The time is decoded from offset 2 by logDate, and Events is True
    ''' only when byte 8 equals 1. The method always returns True.
    ''' </summary>
    Public Function SetPowerData(ByVal vData() As Byte) As Boolean
        With GasDatas(mDataCount)
            .GasNo = CLng(vData(0)) * 256 + CLng(vData(1))
            .Dates = logDate(vData, 2)
            .Events = IIf(vData(8) = 1, True, False)
        End With

        mDataCount = mDataCount + 1
        Return True
    End Function
#End Region


End Class
