' Reads GX-6000 snapshot records from a binary flash dump file into the log database, and stores
' power events with their header. SnapShotFileRead walks the snapshot area one record at a time
' inside a single transaction. For each record that carries the marker, it clears the shared
' buffers and calls SetHeader and then SetSnapData, which fill GasDatasSnap from the raw bytes. It
' then passes the record to InsertSnapShot or InsertLeakSnap, depending on GasBase.LunchBreak.
' InsertPowerEvent finds or creates a Log_Head row and adds one Power_Event row for each GasDatas
' entry that is not stored yet.
Imports DockingPC2.General
Imports DockingPC2.CommDevice
Imports DockingPC2.General.Encrypt
Imports DockingPC2.General.Constants
Imports DockingPC2.BaseCommunication
Partial Public Class GX6000
    Inherits BaseDevice

#Region "Detector Data Structure"
#End Region

    ''' <summary>
    ''' Writes the power-event header and its events; the header row is found through CheckDuplicate
    ''' or created, and its SeqNo links each Power_Event row through RelNo.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As DockingPC2.General.OleDbCon)
        Dim i As Integer
        Dim PowerEvt As Long
        Dim RelSeqNo As Long
        Dim Sql As String

        Dim dbScalar As Object
        Dim strSql As String

        ' A negative result means no matching header exists, so a new Log_Head row is inserted;
        ' otherwise the existing SeqNo is reused.
        RelSeqNo = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadPower)
        If RelSeqNo < 0 Then 'new insert
            ' The next key is taken as MAX+1, so a table whose highest SeqNo is 41 gives 42; an
            ' empty table returns NULL, which becomes 1.
            strSql = "SELECT MAX(SEQNO)+1"
            strSql = strSql & " FROM Log_Head"
            dbScalar = logOleDB.SelectSqlScalar(strSql)
            If dbScalar Is DBNull.Value Then
                RelSeqNo = 1 ' first data
            Else
                RelSeqNo = CLng(dbScalar)
            End If
            ' The column list names six gas blocks of 23 columns each, and the loop below appends
            ' one block of values for each sensor in the same order.
            Sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            Sql = Sql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Sql = Sql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            Sql = Sql & "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
            Sql = Sql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            Sql = Sql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            Sql = Sql & "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
            Sql = Sql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            Sql = Sql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            Sql = Sql & "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
            Sql = Sql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            Sql = Sql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            Sql = Sql & "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
            Sql = Sql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            Sql = Sql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            Sql = Sql & "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
            Sql = Sql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            Sql = Sql & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            Sql = Sql & "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
            Sql = Sql & ") Values ("
            Sql = Sql & RelSeqNo & ","
            Sql = Sql & "'Power Events',"

            ' Dates and Last both get the current time as #-delimited date literals in
            ' LocaleDateFormat.
            Sql = Sql & "#" & Format(Now, LocaleDateFormat) & "#,"
            Sql = Sql & "#" & Format(Now, LocaleDateFormat) & "#,"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Sql = Sql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' Types and Model are fixed literals for this device, and the interval, sampling and
            ' count fields are written as zero.
            Sql = Sql & 7 & ","
            Sql = Sql & "'GX-6000',"
            Sql = Sql & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            Sql = Sql & "0,"

            Sql = Sql & "0,"
            Sql = Sql & "'-----',"

            Sql = Sql & "0," 'DataCount
            Sql = Sql & "0," 'LunchBreak
            Sql = Sql & "0," 'LEL_lo
            Sql = Sql & "0," 'LEL_hi
            Sql = Sql & "0," 'PPM_lo
            Sql = Sql & "0," 'PPM_hi
            Sql = Sql & "0," 'Vol_lo
            Sql = Sql & "0," 'Vol_hi

            ' Each pass appends the 23 values for one sensor. Single quotes in text are doubled
            ' and empty text becomes a single space. Only the last pass appends ");" to close the
            ' values list.
            For i = 0 To SensorCount - 1 ' Max SensorCount : 6
                'Sensor gas item. 7 fields
                Sql = Sql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "',"
                Sql = Sql & (IIf(GasLists(i).Enabled, "True", "False")) & ","
                Sql = Sql & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                Sql = Sql & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                Sql = Sql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'" & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ",'"
                Sql = Sql & GasLists(i).FullScale_l & "','" & GasLists(i).Degit_l & "'," & GasLists(i).Point_l & ",'" & IIf(Len(GasLists(i).Unit_l) > 0, Replace(GasLists(i).Unit_l, "'", "''"), " ") & "','" & GasLists(i).Change_l & "','" & GasLists(i).Factor_l & "'," & GasLists(i).AlarmLoFlag & "" & IIf(i = SensorCount - 1, ");", ",")
            Next

        Else ' update
            ' For an existing header, only the LAST timestamp is refreshed; the sensor columns
            ' stay as first stored.
            Sql = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & RelSeqNo
        End If

        logOleDB.ExecuteSql(Sql)

        ' Each entry is looked up by header and exact timestamp before inserting, so running the
        ' import again does not duplicate events.
        For i = 0 To mDataCount - 1
            Dim tmpSql As String
            Dim dbRs As Object

            tmpSql = "SELECT count(*)"
            tmpSql = tmpSql & " FROM Power_Event"
            tmpSql = tmpSql & " Where RelNo=" & RelSeqNo
            tmpSql = tmpSql & " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "# ;"
            dbRs = logOleDB.SelectSqlScalar(tmpSql)
            If dbRs = 0 Then 'not exist
                'Get New SEQNO from stored database
                tmpSql = "SELECT MAX(SEQNO)+1"
                tmpSql = tmpSql & " FROM Power_Event"
                dbScalar = logOleDB.SelectSqlScalar(tmpSql)

                ' As with Log_Head, an empty Power_Event table gives NULL from MAX, so numbering
                ' starts at 1.
                If dbScalar Is DBNull.Value Then
                    PowerEvt = 1 ' first data
                Else
                    PowerEvt = CLng(dbScalar)
                End If

                ' LogCnt takes the entry's GasNo and Power_Type takes its Events value.
                Sql = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                Sql = Sql & PowerEvt & ","
                '<head seqno>
                Sql = Sql & RelSeqNo & ","
                '<log count>
                Sql = Sql & GasDatas(i).GasNo & ","
                Sql = Sql & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#,"
                Sql = Sql & GasDatas(i).Events & ");"
                logOleDB.ExecuteSql(Sql)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns 0 after committing every record found, or -9 after logging and rolling back if any
    ''' step throws.
    ''' </summary>
    Public Function SnapShotFileRead(ByVal id As Integer, ByVal logOleDB As DockingPC2.General.OleDbCon, ByVal fpath As String) As Integer
        Dim fid As Integer

        Try
            Dim posVal As Int64
            Dim readData() As Byte
            Dim endVal As Long
            Dim tmpVal As Integer
            Dim readByteUnit As Long

            '# 0608w
            logOleDB.Begin()

            ' The file number comes from FreeFile and is released in Finally on both success and
            ' error.
            fid = FreeFile()
            FileOpen(fid, fpath, OpenMode.Binary, OpenAccess.Read)

            Dim sVal As Long = SnapSectorSp
            Dim eVal As Long = SnapSectorSp + SnapSectorSz - 1
            readByteUnit = LG_SNAP_REC_SZ

            ' Offsets step by one record size across the sector. For example, with a record size
            ' of 64, reads start at SnapSectorSp, SnapSectorSp+64 and so on, up to the last offset
            ' in SnapSectorSz.
            For posVal = sVal To eVal Step readByteUnit
                ''#######################################
                ''추가한 블록.
                readData = getFlashDump(fid, posVal, LG_SNAP_REC_SZ)
                ' The short sleep and DoEvents keep the UI responsive during a long scan, at a
                ' cost of about 10 ms per record.
                System.Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()

                ''#######################################
                ''원래 로그 존재 여부 판단 부분.
                If readData(0) = &HEE And readData(1) = &HEE Then
                    ' Bytes 2 and 3 form a big-endian length, so 0x01 0x2C gives 1*256+44 = 300.
                    endVal = readData(2) * 256 + readData(3) '# 데이터 크기(header additional info 부터.)
                    '# 0520b
                    Call ClearHeaderBuffer()
                    ' Clearing both buffers first stops values from the previous record from
                    ' carrying over into sensor slots that SetSnapData does not write in modes 2
                    ' to 5.
                    Call ClearSnapBuffer()
                    '1. DB 에 해당 정보가 있는지 검사.
                    '2. 검사해서 없으면 insert... ( leak/normal에 따라서 구분)
                    tmpVal = 0
                    ' Header parsing starts at offset 0 of the record, with tmpVal passed as the
                    ' position.
                    Call SetHeader(readData, tmpVal, logOleDB, 3)

                    ' Two bytes are skipped between the header and the sensor data that
                    ' SetSnapData decodes.
                    tmpVal = tmpVal + 2

                    ' A record that fails to decode is skipped, and the scan moves on to the next
                    ' one.
                    If Not SetSnapData(readData, tmpVal, logOleDB) Then Continue For
                    ' LunchBreak 2 or 3 routes to the leak snapshot insert; every other value uses
                    ' the normal snapshot insert.
                    If GasBase.LunchBreak < 2 Or GasBase.LunchBreak > 3 Then
                        Call InsertSnapShot(logOleDB)
                    Else '# MOD 20091214
                        Call InsertLeakSnap(logOleDB)
                    End If

                End If
            Next
            ' A single commit covers all records, so one exception anywhere discards the whole
            ' file's inserts.
            logOleDB.CommitSubTrans()

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans() '#0806w
            Return -9
        Finally
            FileClose(fid) '# 0526w
        End Try

    End Function

    ''' <summary>
    ''' Decodes six 3-byte sensor groups starting at st, each made of a big-endian raw value and a
    ''' flag byte. For LunchBreak 0 to 5 it advances st by 18. Any other value leaves st and the
    ''' buffers untouched and still returns True. Any exception, such as a short buffer, returns
    ''' False.
    ''' </summary>
    Public Function SetSnapData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingPC2.General.OleDbCon) As Boolean
        Try

            Dim middata As Single
            Dim Events As Integer
            Dim dc As Integer
            Dim j As Integer
            Dim i As Integer
            '#3_20090835
            'GX device only 1byte, Point value only input
            If GasBase.LunchBreak = 0 Or GasBase.LunchBreak = 1 Then

                dc = 0
                ' The loop steps by 1, and the i = i + 2 below makes each pass advance a full
                ' 3-byte group; dc counts the sensor slot.
                For i = st To st + (3 * 6) - 1
                    ' Bit 0x40 of the flag byte picks the Point_l decimal count instead of Points.
                    Events = vData(i + 2) And &H40 '0x40 : event
                    ' A nonzero result from isConcentration is stored as the value itself instead
                    ' of a scaled reading.
                    j = isConcentration(vData(i), vData(i + 1))
                    If j = 0 Then
                        If Events = 0 Then
                            ' Bytes 0x04 0xD2 with Points = 2 give 1234 / 10^2 = 12.34.
                            middata = (vData(i) * 256 + vData(i + 1)) / (10 ^ GasLists(dc).Points)
                        Else
                            middata = (vData(i) * 256 + vData(i + 1)) / (10 ^ GasLists(dc).Point_l)
                        End If
                    Else
                        middata = j
                        'condition #14: BRAVANIA master type 'LG:ON, Gas "LEL" range "UEL" range "vol%" range
                    End If
                    GasDatasSnap(dc).Values = middata
                    ' The whole flag byte is stored, not just the 0x40 bit tested above.
                    GasDatasSnap(dc).Events = vData(i + 2)
                    dc = dc + 1
                    i = i + 2
                Next i
                st = st + 18 '#3_20090835, 3byte * 6
            ElseIf GasBase.LunchBreak = 2 Or GasBase.LunchBreak = 3 Then
                '#3_20090835
                'GX device only 1byte, Point value only input
                dc = 0
                For i = st To st + (3 * 6) - 1
                    Events = vData(i + 2) And &H40 '0x40 : event
                    ' Only the groups at st and st+9 are decoded, which are sensor slots 0 and 3;
                    ' dc still advances for every group, so the other slots keep their cleared
                    ' values.
                    If i = st _
                        Or i = st + (3 + 3 + 3) Then
                        j = isConcentration(vData(i), vData(i + 1))
                        If j = 0 Then
                            If Events = 0 Then
                                middata = (vData(i) * 256 + vData(i + 1)) / (10 ^ GasLists(dc).Points)
                            Else
                                middata = (vData(i) * 256 + vData(i + 1)) / (10 ^ GasLists(dc).Point_l)
                            End If
                        Else
                            middata = j
                            'condition #14: BRAVANIA master type 'LG:ON, Gas "LEL" range "UEL" range "vol%" range
                        End If
                        GasDatasSnap(dc).Values = middata
                        GasDatasSnap(dc).Events = vData(i + 2)
                    End If

                    dc = dc + 1
                    i = i + 2
                Next i

                st = st + 18 '#3_20090835, 3byte * 6
            ElseIf GasBase.LunchBreak = 4 Or GasBase.LunchBreak = 5 Then
                ' Looks for the first sensor whose name is not blank, and that slot receives the
                ' single reading.
                For dc = 0 To 5
                    If Trim(GasLists(dc).Names) <> "" Then
                        Exit For
                    End If
                Next
                ' Only the first group at st is decoded in this mode.
                i = st
                Events = vData(i + 2) And &H40 '0x40 : event 
                j = isConcentration(vData(i), vData(i + 1))
                If j = 0 Then
                    If Events = 0 Then
                        middata = (vData(i) * 256 + vData(i + 1)) / (10 ^ GasLists(dc).Points)
                    Else
                        middata = (vData(i) * 256 + vData(i + 1)) / (10 ^ GasLists(dc).Point_l)
                    End If
                Else
                    middata = j
                    'condition #14: BRAVANIA master type 'LG:ON, Gas "LEL" range "UEL" range "vol%" range
                End If
                GasDatasSnap(dc).Values = middata
                GasDatasSnap(dc).Events = vData(i + 2)
                ' st still moves past all 18 bytes, so the caller's position stays the same in
                ' every mode.
                st = st + 18 '#3_20090835, 3byte * 6
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
