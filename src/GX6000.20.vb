' Reads setting-change records from a binary flash dump into the Log_Head and Setting_Event
' tables, and writes the latest calibration and bump results for each sensor into the device's
' PORT row. SettingEventFileRead opens the dump and starts a transaction. It fills GasBase with
' the identity values, then scans fixed-size records and passes each non-empty one to
' SetSettingData. That call appends to SettingDatas and advances mSettingCnt, which
' InsertSettingEvent later walks to write one header and the event rows. The header and setting
' buffers are cleared before the scan.
Option Strict Off
Option Explicit On

Imports DockingPC2.BaseCommunication.clsProtocol
Imports DockingPC2.General

Partial Public Class GX6000
    Inherits BaseDevice
#Region "Member Variables"

#End Region

#Region "Class Functions/Subs/Properties"
    ''' <summary>
    ''' Builds one UPDATE for sensor slots 1 to m_SensorCmdCount, with the slot number appended to
    ''' each column name. With two sensors the SET list runs CAL_DATE1 … GAS1LIFEWARNING, then
    ''' CAL_DATE2 … GAS2LIFEWARNING. The zero-based arrays are read at index i-1. Exceptions are
    ''' only logged, so the caller gets no failure signal.
    ''' </summary>
    Public Overrides Sub UpdatePortCal(ByVal logOleDB As OleDbCon)
        Dim sqlUp As String

        Try
            sqlUp = "UPDATE PORT SET "
            For i As Integer = 1 To m_SensorCmdCount
                sqlUp &= "  CAL_DATE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1))
                sqlUp &= ", CAL_BEFORE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1))
                sqlUp &= ", CAL_AFTER" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1))

                sqlUp &= ", CAL_BEFORE" & i & "isL = " & logOleDB.Val2SqlStr(LastCalibration.Read.BeforeIsLo(i - 1))
                sqlUp &= ", CAL_AFTER" & i & "isL = " & logOleDB.Val2SqlStr(LastCalibration.Read.AfterIsLo(i - 1))

                sqlUp &= ", GAS" & i & "LIFEWARNING = " & logOleDB.Val2SqlStr(GasLifeWarning(i - 1))

                ' Adds a comma between sensor groups but not after the last one, so the SET list
                ' ends directly before the WHERE clause.
                sqlUp &= IIf(i = m_SensorCmdCount, "", ",")
            Next

            sqlUp &= " WHERE ID = " & logOleDB.Val2SqlStr(ID)

            logOleDB.ExecuteSql(sqlUp)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same per-slot pattern as UpdatePortCal. The bump record's Before and After values
    ''' go into the RESULT and CONCENTRATION columns, and no gas-life column is written.
    ''' </summary>
    Public Overrides Sub UpdatePortBump(ByVal logOleDB As OleDbCon)
        Dim sqlUp As String

        Try
            sqlUp = "UPDATE PORT SET "
            For i As Integer = 1 To m_SensorCmdCount
                sqlUp &= "  BUMP_DATE" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1))
                sqlUp &= ", BUMP_RESULT" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1))
                sqlUp &= ", BUMP_CONCENTRATION" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1))

                sqlUp &= ", BUMP_RESULT" & i & "isL = " & logOleDB.Val2SqlStr(LastBump.Read.BeforeIsLo(i - 1))
                sqlUp &= ", BUMP_CONCENTRATION" & i & "isL = " & logOleDB.Val2SqlStr(LastBump.Read.AfterIsLo(i - 1))

                sqlUp &= IIf(i = m_SensorCmdCount, "", ",")
            Next

            sqlUp &= " WHERE ID = " & logOleDB.Val2SqlStr(ID)

            logOleDB.ExecuteSql(sqlUp)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Err_No.NoError after committing. On any exception it logs, rolls back and returns
    ''' Err_No.SettingEventFileReadError, and the file is closed in both cases.
    ''' </summary>
    Private Function SettingEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon,
                                          ByVal fpath As String) As Integer
        Dim ffs As Integer
        Dim SectorAddrNow As Long
        Dim tempBuf() As Byte
        Dim SectorAddrE As Long

        Try

            ' The transaction opens before any reading, so the header row and all event rows from
            ' this dump are committed or rolled back together.
            logOleDB.Begin()
            ' FreeFile supplies an unused file number for the legacy FileOpen API, and the Finally
            ' block releases it.
            ffs = FreeFile()

            FileOpen(ffs, fpath, OpenMode.Binary, OpenAccess.Read)

            tempBuf = getFlashDump(ffs, SettingSectorEp, 2)
            If tempBuf(0) = &HFF And tempBuf(1) = &HFF Then
                SectorAddrE = SettingSectorSp
            Else
                SectorAddrE = SettingSectorEp
            End If

            ClearHeaderBuffer()
            ClearSettingBuffer()

            ' InsertSettingEvent later writes these identity values into the UserID, StationID and
            ' SerialNo columns of Log_Head.
            GasBase.UserID = m_lastinterval.UserID
            GasBase.StationID = m_lastinterval.StationID
            GasBase.SerialNo = m_lastinterval.SerialNo

            ' Walks record start addresses from SettingSectorSp in steps of LG_SETTING_SZ, up to
            ' the last start not past SettingSectorEp + SettingSectorSz - 1. SetSettingData reads
            ' index 255, so each record must be at least 256 bytes.
            For SectorAddrNow = SettingSectorSp To SettingSectorEp + SettingSectorSz - 1 Step LG_SETTING_SZ
                ' The short sleep and DoEvents let the window process pending messages between
                ' records during a long scan.
                System.Threading.Thread.Sleep(10) ' Delay Time
                System.Windows.Forms.Application.DoEvents()
                tempBuf = getFlashDump(ffs, SectorAddrNow, LG_SETTING_SZ)
                ' Erased flash reads as &HFF, so a record whose first two bytes are both &HFF is
                ' treated as empty and skipped.
                If Not (tempBuf(0) = &HFF And tempBuf(1) = &HFF) Then SetSettingData(tempBuf)
            Next
            ' When no records were found, nothing is written, not even a header row.
            If mSettingCnt > 0 Then InsertSettingEvent(logOleDB)

            logOleDB.CommitSubTrans()
            SettingEventFileRead = Err_No.NoError

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return Err_No.SettingEventFileReadError
        Finally
            FileClose(ffs)
        End Try
    End Function


    ''' <summary>
    ''' Converts one raw record into the next free SettingDatas slot. The change date comes from
    ''' logDate at offset 0, and Pno comes from logStr with arguments 6 and 5. Bytes 11 to 255,
    ''' which is 245 bytes, become a 490-character hex string. For example, byte value 10 gives Hex
    ''' "A", padded by Right("00" &amp; "A", 2) to "0A".
    ''' </summary>
    Function SetSettingData(ByVal vData() As Byte) As Boolean
        Dim t1 As String = ""
        Dim i As Integer

        For i = 11 To 255
            t1 = t1 & Right("00" & Hex(vData(i)), 2)
        Next

        With SettingDatas(mSettingCnt)
            .ChangeDate = logDate(vData, 0)
            .Pno = logStr(vData, 6, 5)
            .SettingData = t1
        End With

        ' mSettingCnt is both the next free index and the count that InsertSettingEvent loops
        ' over.
        mSettingCnt += 1

        Return True
    End Function

    Private Sub InsertSettingEvent(ByVal logOleDB As OleDbCon)
        Dim hdId As Long
        Dim i As Integer
        Dim ii As Long

        Dim sqlStr As String
        Dim sQry As String
        Dim dataID As Long
        Dim dataVal As Object


        ' CheckDuplicate yields an existing header SeqNo, or a negative value when a new header is
        ' needed. The new SeqNo is MAX(SEQNO)+1, which is NULL on an empty table, hence the
        ' fallback to 1.
        hdId = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadSetting)
        If hdId < 0 Then

            sQry = "SELECT MAX(SEQNO)+1"
            sQry = sQry & " FROM Log_Head"

            dataVal = logOleDB.SelectSqlScalar(sQry)
            If dataVal Is DBNull.Value Then
                hdId = 1
            Else
                hdId = CLng(dataVal)
            End If

            ' The column list has 21 fixed columns followed by 23 columns for each of Gas1 to
            ' Gas6. Each loop pass below supplies one gas group's 23 values in this order, and the
            ' last pass closes the list. The values therefore balance the columns only when
            ' SensorCount is 6.
            sqlStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sqlStr = sqlStr & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sqlStr = sqlStr & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sqlStr = sqlStr & "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
            sqlStr = sqlStr & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sqlStr = sqlStr & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sqlStr = sqlStr & "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
            sqlStr = sqlStr & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sqlStr = sqlStr & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sqlStr = sqlStr & "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
            sqlStr = sqlStr & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sqlStr = sqlStr & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sqlStr = sqlStr & "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
            sqlStr = sqlStr & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sqlStr = sqlStr & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sqlStr = sqlStr & "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
            sqlStr = sqlStr & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            sqlStr = sqlStr & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            sqlStr = sqlStr & "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"

            sqlStr = sqlStr & ") Values ("

            sqlStr = sqlStr & hdId & ","
            sqlStr = sqlStr & "'Setting Events',"
            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sqlStr = sqlStr & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"

            ' Types, Model and the zero and "-----" placeholders fill the remaining fixed columns,
            ' in column order from Types through vol_hi.
            sqlStr = sqlStr & 14 & ","
            sqlStr = sqlStr & "'" & "GX-6000" & "',"
            sqlStr = sqlStr & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "'" & "-----" & "',"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"

            For i = 0 To SensorCount - 1
                ' An empty name or unit is written as a single space, and embedded quotes are
                ' doubled so the text literal stays intact.
                sqlStr = sqlStr & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled = True, "True", "False") & ","
                sqlStr = sqlStr & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                sqlStr = sqlStr & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                sqlStr = sqlStr & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sqlStr = sqlStr & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ",'"
                sqlStr = sqlStr & GasLists(i).FullScale_l & "','" & GasLists(i).Degit_l & "'," & GasLists(i).Point_l & ",'" & IIf(Len(GasLists(i).Unit_l) > 0, Replace(GasLists(i).Unit_l, "'", "''"), " ") & "','" & GasLists(i).Change_l & "','" & GasLists(i).Factor_l & "'," & GasLists(i).AlarmLoFlag
                sqlStr = sqlStr & IIf(i = (SensorCount - 1), ");", ",")
            Next
        Else
            ' An existing header keeps all its fields and only has its [LAST] timestamp refreshed.
            sqlStr = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & hdId
        End If

        logOleDB.ExecuteSql(sqlStr)

        'Put Data
        For ii = 0 To mSettingCnt - 1


            ' A record is inserted only if no Setting_Event row under this header has the same
            ' Change_Date. Reading the same dump again therefore adds no duplicate rows.
            sQry = "SELECT count(*)"
            sQry = sQry & " FROM Setting_Event"
            sQry = sQry & " Where RelNo=" & hdId
            sQry = sQry & " And Change_Date=#" & Format(SettingDatas(ii).ChangeDate, LocaleDateFormat) & "# ;"

            dataVal = logOleDB.SelectSqlScalar(sQry)
            If dataVal = 0 Then

                ' Row ids follow the same MAX+1 scheme as the header, starting at 1 on an empty
                ' table.
                sQry = "SELECT MAX(SEQNO)+1"
                sQry = sQry & " FROM Setting_Event"

                dataVal = logOleDB.SelectSqlScalar(sQry)
                If dataVal Is DBNull.Value Then
                    dataID = 1
                Else
                    dataID = CLng(dataVal)
                End If

                sqlStr = "Insert Into Setting_Event(SeqNo,RelNo,CHANGE_DATE,PNO,Dates,SETTINGDATA) Values ("
                sqlStr = sqlStr & dataID & "," & hdId & ","
                sqlStr = sqlStr & "#" & Format(SettingDatas(ii).ChangeDate, LocaleDateFormat) & "#,"
                sqlStr = sqlStr & "'" & Replace(SettingDatas(ii).Pno, "'", "''") & "',"
                sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
                ' SettingData is stored as the hex text built in SetSettingData, not as binary.
                sqlStr = sqlStr & "'" & SettingDatas(ii).SettingData & "');"

                logOleDB.ExecuteSql(sqlStr)
            End If
        Next
    End Sub
#End Region
End Class
