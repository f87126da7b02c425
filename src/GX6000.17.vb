' Records GX-6000 leak snapshots and reads calibration and bump history from a binary flash dump
' into the log database. InsertLeakSnap writes one Log_Head row and one LEAK row linked by the
' header's sequence number. CalibrationHistoryFileRead walks the calibration sectors page by page,
' loading header state into GasBase with GetHeader/SetHeader and per-gas records into GasDataHist
' and mDates through SetCalData. Buffered records are flushed with InsertBumpHist or InsertCalHist
' whenever a new header changes the date or sampling mode, and once more after the last page.
' MakeCalErrHeader seeds the same GasBase, mDates and mCount state directly from current device
' values.
Option Strict Off
Option Explicit On
Imports DockingPC2.General

Partial Public Class GX6000
    Inherits BaseDevice

#Region "FIELDS"

#End Region

#Region "METHODS"
    ''' <summary>
    ''' Inserts only when CheckDuplicate returns a negative value, so calling this again for a
    ''' header already logged writes nothing.
    ''' </summary>
    Private Sub InsertLeakSnap(ByVal logOleDB As OleDbCon)
        'Log_Head
        Dim seq As Long = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadLeakSnapShot)
        If seq < 0 Then
            Dim obj As Object
            Dim leakSeq As Long
            Dim sqlStr As String = ""
            Dim insStr As String = ""

            ' The next sequence number is MAX+1, so a table whose highest SeqNo is 41 gives 42. An
            ' empty table returns DBNull, which maps to 1.
            sqlStr = "SELECT MAX(SEQNO)+1"
            sqlStr = sqlStr & " FROM Log_Head"
            obj = logOleDB.SelectSqlScalar(sqlStr)
            If obj Is Global.System.DBNull.Value Then
                seq = 1
            Else
                seq = CLng(obj)
            End If

            ' The column list names six gas groups, so the value loop below must emit exactly six
            ' groups; its count follows SensorCount.
            insStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            insStr &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            insStr &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            insStr &= "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
            insStr &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            insStr &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            insStr &= "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
            insStr &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            insStr &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            insStr &= "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
            insStr &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            insStr &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            insStr &= "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
            insStr &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            insStr &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            insStr &= "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
            insStr &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            insStr &= "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            insStr &= "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
            insStr &= ") Values ("

            insStr &= seq & ","
            ' An empty name is written as a single space, and embedded single quotes are doubled
            ' so the SQL literal stays intact.
            insStr &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates are wrapped in # delimiters as Jet/Access date literals, formatted with
            ' LocaleDateFormat.
            insStr &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            insStr &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            insStr &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            insStr &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            insStr &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' The Types and Model columns are fixed values for this device class, not read from
            ' the device.
            insStr &= CStr(13) & ","
            insStr &= "'GX-6000',"
            insStr &= g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
            insStr &= GasBase.Interval & ","
            insStr &= GasBase.Sampling & ","
            insStr &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            insStr &= GasBase.Dcount & ","
            insStr &= GasBase.LunchBreak & ","
            insStr &= GasBase.LEL_lo & ","
            insStr &= GasBase.LEL_hi & ","
            insStr &= GasBase.ppm_lo & ","
            insStr &= GasBase.ppm_hi & ","
            insStr &= GasBase.vol_lo & ","
            insStr &= GasBase.vol_hi & ","

            For i As Integer = 0 To SensorCount - 1
                ' FullScale and Digit are written as quoted text, Enabled as a True/False literal,
                ' and Points unquoted as a number, matching the column order above.
                insStr &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
                insStr &= GasLists(i).FullScale & "','"
                insStr &= GasLists(i).Digit & "',"
                insStr &= IIf(GasLists(i).Enabled, "True", "False") & ","
                insStr &= GasLists(i).Points & ",'"
                insStr &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"

                insStr &= "'" & GasLists(i).Max & "','"
                insStr &= GasLists(i).Avr & "','"
                insStr &= GasLists(i).Min & "',"
                insStr &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                insStr &= "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                insStr &= GasLists(i).Warning & "','"
                insStr &= GasLists(i).Alarm & "','"
                insStr &= GasLists(i).Stel & "','"
                insStr &= GasLists(i).Twa & "',"
                insStr &= GasLists(i).Ratio & ",'"

                insStr &= GasLists(i).FullScale_l & "','"
                insStr &= GasLists(i).Degit_l & "',"
                insStr &= GasLists(i).Point_l & ",'"
                insStr &= IIf(Len(GasLists(i).Unit_l) > 0, Replace(GasLists(i).Unit_l, "'", "''"), " ") & "','"
                insStr &= GasLists(i).Change_l & "','"
                insStr &= GasLists(i).Factor_l & "',"
                insStr &= GasLists(i).AlarmLoFlag

                ' The last gas group closes the VALUES list, and every earlier group is followed
                ' by a comma.
                insStr &= IIf(i = SensorCount - 1, ");", ",")
            Next
            ' The header row must be inserted first, because the LEAK row below stores seq in
            ' RelNo to point back to it.
            logOleDB.ExecuteSql(insStr)

            'Leak
            sqlStr = "SELECT MAX(SEQNO)+1"
            sqlStr = sqlStr & " FROM LEAK"
            ' LEAK has its own sequence, derived the same way as the header's: MAX+1, or 1 when
            ' the table is empty.
            obj = logOleDB.SelectSqlScalar(sqlStr)
            If obj Is Global.System.DBNull.Value Then
                leakSeq = 1
            Else
                leakSeq = CLng(obj)
            End If

            insStr = "Insert Into LEAK (SeqNo,"
            insStr &= "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates, FolderID, Mode ,"

            insStr &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1val,Gas1sts,"
            insStr &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2val,Gas2sts,"
            insStr &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3val,Gas3sts,"
            insStr &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts,"
            insStr &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Enable,Gas5val,Gas5sts,"
            insStr &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Enable,Gas6val,Gas6sts"
            insStr &= ") values ("

            insStr &= leakSeq & ","
            insStr &= CStr(seq) & ","
            insStr &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            insStr &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            insStr &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"
            ' WriteDates is the PC's current time when the row is written, while Dates carries the
            ' device header date.
            insStr &= "#" & Format(Now, LocaleDateFormat) & "#,"
            insStr &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            insStr &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            ' A LunchBreak value of 2 is logged as PEAK mode, and any other value as BASE.
            insStr &= IIf(GasBase.LunchBreak = 2, "'PEAK'", "'BASE'") & ","

            For i As Integer = 0 To SensorCount - 1
                insStr &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
                insStr &= "'" & GasLists(i).FullScale & "',"
                insStr &= "'" & GasLists(i).Digit & "',"
                insStr &= GasLists(i).Points & ",'"
                insStr &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                insStr &= IIf(GasLists(i).Enabled, "True", "False") & ","

                ' Readings come from the GasDatasSnap snapshot. The value is written quoted, and
                ' the event status is written unquoted.
                insStr &= "'" & GasDatasSnap(i).Values & "',"
                insStr &= GasDatasSnap(i).Events & IIf(i = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(insStr)
        End If
    End Sub

    ''' <summary>
    ''' Resets the shared header from the current user, station, serial and trend interval, then
    ''' records dates as the first slot. Because mCount is set to 1, one history record is already
    ''' counted before any data is added.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        GasBase.LogNo = 0
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read

        GasBase.Dates = dates
        GasBase.LunchBreak = 0
        mDates(0) = dates
        mCount = 1
    End Sub

    ''' <summary>
    ''' subtrans chooses between a nested transaction (Begin/CommitSubTrans/RollbackSubTrans) and a
    ''' top-level one (BeginTrans/CommitTrans/RollbackTrans). The same choice is applied at commit
    ''' and at rollback.
    ''' </summary>
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As Date, ByVal calDatePcStart As Date, ByVal logOleDB As OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer
        Dim FileNo As Integer
        Dim CalAdd As Long
        Dim CalEndAdd As Long
        Dim Event_Renamed As Byte()
        Dim JudgeAdd As Integer
        Dim CalHeadAdd As Long
        Dim GasPoint As Integer

        Try
            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If

            ' The file handle is released in Finally on both the success and failure paths.
            FileNo = FreeFile()
            FileOpen(FileNo, fpath, OpenMode.Binary, OpenAccess.Read) '20110410

            '20110125
            Event_Renamed = getFlashDump(FileNo, CalibrationSectorEp, 2)
            If Event_Renamed(0) = &HFF And Event_Renamed(1) = &HFF Then
                CalEndAdd = CalibrationSectorSp
            Else
                CalEndAdd = CalibrationSectorEp
            End If

            ''20090817 Clear the buffer
            ClearHeaderBuffer()
            ' Both buffers are cleared before the first page, so nothing left over from an earlier
            ' read gets flushed with this file's records.
            ClearHistBuffer()

            '20110125
            For CalAdd = CalibrationSectorSp To CalibrationSectorEp + CalibrationSectorSz - 1 Step LG_CALIBRATION_SZ
                ' The loop steps through both calibration sectors one LG_CALIBRATION_SZ page at a
                ' time, from CalibrationSectorSp to the end of the sector at CalibrationSectorEp.
                ' The short sleep and DoEvents on each page keep the UI responsive during a long
                ' read.
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                'Following code are to read for CAL.HST file
                Event_Renamed = getFlashDump(FileNo, CalAdd, LG_CALIBRATION_SZ) '20110125
                ' Only pages that begin with an EE EE marker hold a header and records; all other
                ' pages are skipped.
                If Event_Renamed(0) = &HEE And Event_Renamed(1) = &HEE Then
                    '1 page must have data header '20110125
                    m_lastCalpage = CalAdd
                    ' Bytes 2 and 3 form a big-endian value, so bytes &H01,&H20 give 1*256+32 =
                    ' 288.
                    CalHeadAdd = (CLng(Event_Renamed(2)) * 256 + Event_Renamed(3))
                    JudgeAdd = 0
                    ' GetHeader reads the incoming header's value before SetHeader overwrites
                    ' GasBase, so the new header can be compared with the one already buffered.
                    GasPoint = GetHeader(Event_Renamed, JudgeAdd, 2)

                    ''Check if the gas dates is different from previous dates or Gas Point is changed
                    If GasBase.Dates <> #1/1/1900# AndAlso (tmpGasBase.Dates <> GasBase.Dates Or GasPoint <> GasBase.Sampling) Then
                        ' A flush happens only when GasBase holds a real date (not the #1/1/1900#
                        ' sentinel), that date or the sampling mode differs, and at least one
                        ' record is buffered. A buffer with Sampling 1 is written as bump history,
                        ' and any other value as calibration history.
                        If mCount > 0 Then
                            ' Without subtrans, the top-level transaction opened above stays open,
                            ' and each flush runs in its own nested Begin/CommitSubTrans unit
                            ' inside it.
                            If Not subtrans Then logOleDB.Begin()
                            If GasBase.Sampling = 1 Then
                                InsertBumpHist(logOleDB, cradle, calDatePc, calDatePcStart)
                            Else
                                InsertCalHist(logOleDB, cradle, calDatePc, calDatePcStart)
                            End If
                            If Not subtrans Then logOleDB.CommitSubTrans()
                        End If
                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If

                    ' SetHeader advances JudgeAdd past the header by reference, and the extra 2
                    ' bytes skip the next two bytes to reach the first data record.
                    JudgeAdd = 0
                    SetHeader(Event_Renamed, JudgeAdd, logOleDB, 4)
                    JudgeAdd = JudgeAdd + 2

                    Do
                        ' An embedded EE EE marker is stepped over, and a single FF byte marks the
                        ' end of this page's records. SetCalData moves JudgeAdd forward by
                        ' reference, and the loop also stops once the offset reaches the page
                        ' size.
                        If Event_Renamed(JudgeAdd) = &HEE And Event_Renamed(JudgeAdd + 1) = &HEE Then
                            JudgeAdd = JudgeAdd + 2
                        End If
                        If Event_Renamed(JudgeAdd) = &HFF Then
                            Exit Do
                        End If
                        SetCalData(Event_Renamed, JudgeAdd, logOleDB)
                        If JudgeAdd >= LG_CALIBRATION_SZ Then
                            Exit Do
                        End If
                    Loop
                End If
            Next

            ' Records still buffered after the last page are flushed here, because a flush
            ' otherwise happens only when the next header arrives.
            If mCount > 0 Then
                If Not subtrans Then logOleDB.Begin()
                If GasBase.Sampling = 1 Then
                    InsertBumpHist(logOleDB, cradle, calDatePc, calDatePcStart)
                Else
                    InsertCalHist(logOleDB, cradle, calDatePc, calDatePcStart)
                End If
                If Not subtrans Then logOleDB.CommitSubTrans()
            End If

            ' Nothing is committed until every page has been read, so a failure partway through
            ' leaves no partial history behind.
            If subtrans Then logOleDB.CommitSubTrans() Else logOleDB.CommitTrans()

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            ' Any failure rolls back the transaction begun at the start and returns -9. Success
            ' returns 0.
            If subtrans Then logOleDB.RollbackSubTrans() Else logOleDB.RollbackTrans()
            Return -9
        Finally
            FileClose(FileNo)
        End Try

    End Function

    ''' <summary>
    ''' A record is 6 or 7 bytes. Byte 0 is &amp;H70+gas index for bump (Sampling 1) or
    ''' &amp;H60+index for calibration (Sampling 0). Bytes 1-2 and 3-4 are two 16-bit codes, byte 5
    ''' is LoFlag, and byte 6 is the bump judge or an optional life-warning byte for calibration.
    ''' For example, &amp;H72 means gas 2 in bump mode.
    ''' </summary>
    Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            Dim ndx As Integer
            Dim tmp As Long
            Dim GasPoint As Integer

            If vData(st) >= &H70 Then
                ndx = vData(st) - &H70   '' AND &HF
                GasBase.Sampling = 1
            Else
                ndx = vData(st) - &H60   '' AND &HF 
                GasBase.Sampling = 0
            End If
            ' An index of 6 or more gets the -101 sentinel, so the record is not stored, but
            ' Finally still advances st past it.
            If ndx < 6 Then
                GasPoint = GasLists(ndx).Points
            Else
                GasPoint = -101
            End If

            If GasPoint <> -101 Then
                ' If the previous slot has the same header date, it is reused, so every gas under
                ' one header shares one slot. With mCount=3 and mDates(2) equal to the header
                ' date, slot 2 is written and mCount returns to 3 at the end.
                If mCount > 0 Then
                    If mDates(mCount - 1) = GasBase.Dates Then
                        mCount = mCount - 1
                    End If
                End If
                mDates(mCount) = GasBase.Dates

                GasDataHist(ndx, mCount).LoFlag = vData(st + 5)
                'Check FW counts for the freg confirmed
                If vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(ndx, mCount).After = -118
                    Else
                        GasDataHist(ndx, mCount).Before = -118
                    End If
                Else
                    ' LoFlag bit 0 selects the low-range decimal places for the first value, and
                    ' bit 1 does the same for the second.
                    If (GasDataHist(ndx, mCount).LoFlag And 1) <> 0 Then
                        GasPoint = GasLists(ndx).Point_l
                    Else
                        GasPoint = GasLists(ndx).Points
                    End If
                    ' The big-endian code is converted by code2ppm and then scaled down by the
                    ' decimal places, so a converted 1234 with 2 points gives 12.34.
                    tmp = g_ClsOther.code2ppm(vData(st + 1) * 256 + vData(st + 2))
                    If GasBase.Sampling = 1 Then
                        GasDataHist(ndx, mCount).After = tmp / 10 ^ GasPoint
                    Else
                        GasDataHist(ndx, mCount).Before = tmp / 10 ^ GasPoint
                    End If
                End If

                If vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(ndx, mCount).Before = -118
                    Else
                        GasDataHist(ndx, mCount).After = -118
                    End If
                Else
                    If (GasDataHist(ndx, mCount).LoFlag And 2) <> 0 Then
                        GasPoint = GasLists(ndx).Point_l
                    Else
                        GasPoint = GasLists(ndx).Points
                    End If
                    tmp = g_ClsOther.code2ppm(vData(st + 3) * 256 + vData(st + 4))
                    If GasBase.Sampling = 1 Then
                        GasDataHist(ndx, mCount).Before = tmp / 10 ^ GasPoint
                    Else
                        GasDataHist(ndx, mCount).After = tmp / 10 ^ GasPoint
                    End If
                End If
                If GasBase.Sampling = 1 Then
                    ' The judge byte is stored plus one, so a device byte of 0 becomes 1 and the
                    ' value 0 is left for calibration records.
                    GasDataHist(ndx, mCount).BumpJudge = vData(st + 6) + 1
                Else
                    GasDataHist(ndx, mCount).BumpJudge = 0
                End If

                If GasBase.Sampling = 0 Then
                    ' The life-warning byte is optional and is accepted only when it is 0 or 1.
                    ' This matches the test in Finally that decides whether st skips it.
                    If st + 6 <= UBound(vData) Then
                        If vData(st + 6) = 0 Or vData(st + 6) = 1 Then
                            GasDataHist(ndx, mCount).LifeWarning = vData(st + 6)

                        End If
                    End If
                End If

                mCount = mCount + 1
            End If

            Return True
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return False
        Finally
            ' Finally runs even after an exception, so st always moves forward and the caller's
            ' scanning loop cannot stall on a bad record. Bump records advance 7 bytes, and
            ' calibration records advance 6, plus 1 when a 0/1 life-warning byte follows.
            If GasBase.Sampling = 1 Then
                st = st + 7
            Else
                st = st + 6
                If st <= UBound(vData) Then
                    If vData(st) = 0 Or vData(st) = 1 Then
                        st = st + 1
                    End If
                End If
            End If
        End Try
    End Function

#End Region

End Class
