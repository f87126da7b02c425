Option Strict Off
Option Explicit On

Imports DockingPC2.General

Partial Public Class CX5
    Inherits BaseDevice

    ''' <summary>
    ''' Delegates to UserPasswordSetRead and returns its result unchanged.
    ''' </summary>
    Public Overrides Function UserPasswdRead() As Integer
        Return UserPasswordSetRead()
    End Function

    ''' <summary>
    ''' Delegates to AlarmPatternRead2 and returns its result unchanged.
    ''' </summary>
    Public Overrides Function AlarmLatching2ndRead() As Integer
        Return AlarmPatternRead2()
    End Function

    ''' <summary>
    ''' InsertCalHist writes the bump table when Sampling is 1, so a bump history is that insert
    ''' with the bump flag set.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date, ByVal calDatePcStart As Date)
        ' GasBase is shared state, so the flag has to be set before InsertCalHist runs for that
        ' call to see it.
        GasBase.Sampling = 1
        InsertCalHist(logOleDB, cradle, calDatePc, calDatePcStart)
    End Sub

    ''' <summary>
    ''' Rebuilds the history buffer as one entry at row 0 from the device's current settings, for a
    ''' calibration or bump test run from the PC.
    ''' </summary>
    Friend Overrides Sub setHistBuffer(ByVal dates As System.DateTime)
        Dim msn As Short
        Dim port As Integer
        Try
            ' The buffer is cleared first, so the history holds only the single entry built below;
            ' mCount is then set to 1.
            ClearHistBuffer()

            mDates(0) = dates
            mCount = 1

            ' Each channel is mapped to a device port by ch2port, and a port of -1 means the
            ' channel has no sensor behind it.
            For msn = 0 To m_SensorDataCount - 1
                port = ch2port(msn)

                With GasDataHist(msn, 0)
                    ' For a mapped port, the row is filled from the cached reads of name, full
                    ' scale, digit, decimal point and unit code.
                    If port <> -1 Then
                        .GasName = Name.Read.Data(port)
                        .FullScale = FullScale.Read.Data(port)
                        .Digit = Digit.Read.Data(port)
                        .point = Point.Read.Point(port)
                        .unit = g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(port)))
                    Else
                        ' -101 marks an unused sensor, the same value SetCalData treats as having
                        ' no sensor.
                        .GasName = ""
                        .FullScale = -101
                        .Ratio = -101
                        .Digit = -101
                        .point = -101
                        .unit = ""
                    End If
                    ' LunchBreak is zeroed in every row, whether or not the channel is mapped.
                    .LunchBreak = 0
                End With
            Next

        Catch ex As Exception
            ' Failures are logged and not rethrown, so the buffer can be left partly filled.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' SEQNO of the LOG_HEAD row of the current header, or -1 (BaseDevice.CheckDuplicateHead).
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Return CheckDuplicateHead(logOleDB, typ, GasBase.SerialNo, GasBase.UserID, GasBase.StationID, GasBase.Dates, GasBase.Sampling, GasBase.Names, GasBase.FolderID, mError)
    End Function

    ''' <summary>
    ''' Writes the LOG_HEAD row of the interval just read (Types 1, or 9 when sampling) and its event
    ''' rows, unless the header is already stored or its trend file cannot be opened.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
        Dim i As Integer
        Dim FN As Integer
        Dim TrendFilePath As String
        Dim m_LogHeadSeq As Long
        Dim strSQL, mySQL As String
        Dim IsAlarmEvnt, IsLoWarning As Boolean
        Dim varRst As Object

        ' The block runs only when CheckDuplicate finds no stored header (it returns -1) and
        ' mError is false. mError is read after CheckDuplicate has run.
        If Not (CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) >= 0 OrElse mError) Then

            'Computing Data Counts
            mUnitEventCount = 0
            ' This counts the events that are alarms with no low warning. Those events are taken
            ' out of Dcount.
            For i = 0 To mEventCount - 1
                IsAlarmEvnt = False
                IsLoWarning = False
                With GasEvents(i)
                    Select Case .Gas1Event
                        Case -173, -174, -175, -137
                            IsAlarmEvnt = True
                    End Select
                    ' Select Case takes the first matching case, so -137 counts as an alarm, not a
                    ' low warning. For example, Gas1Event -173 with Gas2Event -137 is counted, but
                    ' Gas1Event -173 with Gas2Event -120 is not, because -120 is below -101.
                    Select Case .Gas2Event
                        Case -137
                            IsAlarmEvnt = True
                        Case Is < -101
                            IsLoWarning = True
                    End Select
                    Select Case .Gas3Event
                        Case -137
                            IsAlarmEvnt = True
                        Case Is < -101
                            IsLoWarning = True
                    End Select
                End With
                ' A record counts only when an alarm was seen and no low warning was.
                If IsAlarmEvnt = True And IsLoWarning = False Then mUnitEventCount = mUnitEventCount + 1
            Next

            With GasBase
                ' A named interval has a trend file at the same path AlarmTrendFileRead writes to.
                ' Its length in 34-byte records is added to the uncounted events. For example, a
                ' 3400-byte file with 5 events, 2 of them counted, gives 100 + 5 - 2 = 103.
                If .Names <> "" Then
                    TrendFilePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(.SerialNo)) & "\" & g_ClsOther.SwitchRL(.FolderID) & "\" & ValideName(.Names) & ".Das"
                    FN = FreeFile()
                    FileOpen(FN, TrendFilePath, OpenMode.Binary, OpenAccess.Read)
                    .Dcount = LOF(FN) / 34 + mEventCount - mUnitEventCount
                    FileClose(FN)
                Else
                    ' With no name there is no trend file, so only the events left after removing
                    ' the counted alarms make up Dcount.
                    .Dcount = mEventCount - mUnitEventCount
                End If
            End With

            ' The next sequence number is one past the highest stored SEQNO. On an empty table MAX
            ' returns DBNull, and numbering starts at 1.
            mySQL = "SELECT MAX(SEQNO)+1"
            mySQL = mySQL & " FROM Log_Head"
            varRst = logOleDB.SelectSqlScalar(mySQL)
            If varRst Is System.DBNull.Value Then
                m_LogHeadSeq = 1
            Else
                m_LogHeadSeq = varRst
            End If

            ' The column list names two gas groups, so the values appended by the SensorCount loop
            ' match it only when SensorCount is 2.
            strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,TWAtype,"
            strSQL &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit," _
                        & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa," _
                        & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit," _
                        & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa" _
                        & ") Values ("
            strSQL = strSQL & m_LogHeadSeq & ","
            With GasBase
                ' Empty text fields are written as a single space rather than an empty string.
                strSQL = strSQL & logOleDB.Val2SqlStr(IIf(Len(.Names) > 0, .Names, " ")) & ","
                strSQL = strSQL & logOleDB.Val2SqlStr(.Dates) & ","
                strSQL = strSQL & logOleDB.Val2SqlStr(.Last) & ","
                strSQL = strSQL & logOleDB.Val2SqlStr(g_ClsOther.ChkNulls(.UserID, 16)) & ","
                strSQL = strSQL & logOleDB.Val2SqlStr(g_ClsOther.ChkNulls(.StationID, 16)) & ","
                strSQL = strSQL & logOleDB.Val2SqlStr(g_ClsOther.ChkNulls(.SerialNo, 20)) & ","
                ' Types is 1 for a normal interval and 9 for any nonzero Sampling.
                strSQL = strSQL & IIf(.Sampling = 0, 1, 9) & ","
                strSQL = strSQL & "'CX-5',"
                ' A DBNull ROM number is stored as 0.
                strSQL = strSQL & g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
                strSQL = strSQL & .Interval & ","
                strSQL = strSQL & .Sampling & ","
                strSQL = strSQL & logOleDB.Val2SqlStr(IIf(Len(.FolderID) > 0, .FolderID, " ")) & ","
                strSQL = strSQL & .Dcount & ","
                strSQL = strSQL & .LunchBreak & ","
                strSQL = strSQL & .TWAtype & ","
            End With
            For i = 0 To SensorCount - 1
                With GasLists(i)
                    strSQL = strSQL & logOleDB.Val2SqlStr(IIf(Len(.Names) > 0, .Names, " ")) & ","
                    strSQL = strSQL & logOleDB.Val2SqlStr(CStr(.FullScale)) & "," & logOleDB.Val2SqlStr(CStr(.Digit)) & ","
                    ' Enabled is written as a bare True/False literal, not through Val2SqlStr.
                    strSQL = strSQL & IIf(.Enabled, "True", "False") & ","
                    strSQL = strSQL & .Points & ","
                    strSQL = strSQL & logOleDB.Val2SqlStr(IIf(Len(.Units) > 0, .Units, " ")) & ","
                    strSQL = strSQL & logOleDB.Val2SqlStr(CStr(.Max)) & "," & logOleDB.Val2SqlStr(CStr(.Avr)) & "," & logOleDB.Val2SqlStr(CStr(.Min)) & ","
                    strSQL = strSQL & logOleDB.Val2SqlStr(.MaxDate) & "," & logOleDB.Val2SqlStr(.MinDate) & ","
                    strSQL = strSQL & logOleDB.Val2SqlStr(CStr(.Warning)) & "," & logOleDB.Val2SqlStr(CStr(.Alarm)) & ","
                    strSQL = strSQL & logOleDB.Val2SqlStr(CStr(.Stel)) & "," & logOleDB.Val2SqlStr(CStr(.Twa))
                    ' The last sensor group closes the VALUES list, and each earlier group ends
                    ' with a comma.
                    strSQL = strSQL & IIf(i = SensorCount - 1, ");", ",")
                End With
            Next
            ' The header row is executed before the events are inserted, because the events are
            ' keyed by m_LogHeadSeq.
            logOleDB.ExecuteSql(strSQL)

            'Inserting Event (shared with GX6000)
            InsertIntervalEvents(logOleDB, m_LogHeadSeq)
        End If

        ' The last-interval identity is recorded whenever no error is set, including when the
        ' header was skipped as a duplicate.
        If Not mError Then
            m_lastinterval.UserID = GasBase.UserID
            m_lastinterval.StationID = GasBase.StationID
            m_lastinterval.SerialNo = GasBase.SerialNo
        End If
    End Sub

    ''' <summary>
    ''' Reads the alarm trends: each alarm head sector that starts with EE EE holds a header, and the
    ''' log number in it selects the sector whose 720 records (LG_ALARM_DATA_SZ bytes each, after
    ''' AlarmTrendSectorGap) go into the trend file. Returns 0, or -9 after a rollback.
    ''' </summary>
    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim FN As Integer
        Dim Sector_Sp As Long
        Dim rtnRomSp, rtnRomEp, rtnSeq As Long
        Dim rtnStatus, AlarmSeq As Integer
        Dim logOk As Boolean
        Dim DBuffer() As Byte
        Dim i As Integer
        Dim st As Long
        Dim j As Integer
        Dim FN_Trend As Integer
        Dim TrendFilePath As String

        Try
            ' getAlarmSp gives the start and end of the used alarm head area and a status. A start
            ' of -1 or a status of 0 means there is nothing to read, so the function returns
            ' before any transaction is opened.
            getAlarmSp(fpath, rtnRomSp, rtnRomEp, rtnStatus)
            If rtnRomSp = -1 Or rtnStatus = 0 Then
                Return 0
            End If

            ' All alarm trend inserts share one transaction, committed after the loop or rolled
            ' back on any exception.
            logOleDB.Begin()

            FN = FreeFile()
            FileOpen(FN, fpath, OpenMode.Binary, OpenAccess.Read)

            logOk = True
            Sector_Sp = rtnRomSp

            Do
                ' The short sleep and DoEvents keep the UI responsive while the dump is scanned
                ' sector by sector.
                System.Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()
                DBuffer = getFlashDump(FN, Sector_Sp, AlarmHeadSectorSz)
                i = 0
                ' Bytes 2 and 3 are a big-endian log number. For example, 01 02 gives 258, which
                ' selects the trend sector.
                If DBuffer(i) = &HEE And DBuffer(i + 1) = &HEE Then
                    rtnSeq = CLng(DBuffer(i + 2)) * 256 + DBuffer(i + 3)

                    ' logOk is False while the previous header's trend is still waiting to be
                    ' stored. It has to be inserted before ClearHeaderBuffer and SetHeader
                    ' overwrite GasBase.
                    If logOk = False Then
                        InsertAlarmTrend(logOleDB)
                        logOk = True
                    End If

                    ClearHeaderBuffer()

                    SetHeader(DBuffer, i, logOleDB, 1)
                    logOk = False

                    ' The path is built from the header SetHeader just loaded, so each header
                    ' writes to its own .Das file.
                    TrendFilePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Das"
                    FN_Trend = FreeFile()

                    ' The file is opened ReadWrite in Binary mode, so it is created if it does not
                    ' exist yet.
                    FileOpen(FN_Trend, TrendFilePath, OpenMode.Binary, OpenAccess.ReadWrite)

                    Try
                        ' The trend address is the trend area start, plus log number times sector
                        ' size, plus the gap before the records.
                        DBuffer = getFlashDump(FN, AlarmTrendSectorSp + (rtnSeq * AlarmTrendSectorSz) + AlarmTrendSectorGap, LG_ALARM_RECORD * LG_ALARM_DATA_SZ)

                        st = 0
                        ' AlarmSeq rises by one per record, so with 720 records it runs from -360
                        ' to 359.
                        AlarmSeq = -360
                        For j = 1 To LG_ALARM_RECORD
                            SetAlarmData(DBuffer, st, logOleDB, FN_Trend, AlarmSeq)
                            AlarmSeq = AlarmSeq + 1
                        Next
                    Catch ex As Exception
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    Finally
                        FileClose(FN_Trend)
                    End Try
                End If

                ' For any status other than 3, the used area is read straight through from
                ' rtnRomSp until rtnRomEp is reached.
                If rtnStatus <> 3 Then
                    If Sector_Sp < rtnRomEp Then
                        Sector_Sp = Sector_Sp + AlarmHeadSectorSz
                    Else
                        Exit Do
                    End If
                Else
                    ' Status 3 means the used area wraps around. Reading runs to
                    ' AlarmHeadSectorEp, then restarts at AlarmHeadSectorSp with the status set to
                    ' -1, so the walk then stops at rtnRomEp.
                    If Sector_Sp < AlarmHeadSectorEp Then
                        Sector_Sp = Sector_Sp + AlarmHeadSectorSz
                    Else
                        Sector_Sp = AlarmHeadSectorSp
                        rtnStatus = -1
                    End If
                End If
            Loop

            ' The last header found has no later header to trigger its insert, so its trend is
            ' stored here.
            If logOk = False Then
                InsertAlarmTrend(logOleDB)
                logOk = True
            End If

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            ' -9 tells the caller the whole alarm read was rolled back.
            Return -9
        Finally
            FileClose(FN)
        End Try
    End Function

    ''' <summary>
    ''' One calibration (&H6n) or bump (&H7n) record of sensor n: before/after values as 16-bit codes
    ''' at +1 and +3, and for a bump the judge at +6. Records of the same header date share one
    ''' history entry. st always moves past the record (6 bytes, 7 for a bump).
    ''' </summary>
    Private Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            Dim ndx As Integer
            Dim tmp As Long
            Dim GasPoint As Integer

            ' A code byte of &H7n is a bump and &H6n a calibration, and n is the sensor index. For
            ' example, &H72 gives sensor 2 as a bump, and &H61 gives sensor 1 as a calibration.
            If vData(st) >= &H70 Then
                ndx = vData(st) - &H70
                GasBase.Sampling = 1
            Else
                ndx = vData(st) - &H60
                GasBase.Sampling = 0
            End If
            ' An index past GasLists gets -101, so the record is skipped, though st still advances
            ' in Finally.
            If ndx <= UBound(GasLists) Then
                GasPoint = GasLists(ndx).Points
            Else
                GasPoint = -101
            End If

            If GasPoint <> -101 Then
                ' When the previous entry has the same header date, mCount steps back so this
                ' sensor's values join that entry. The increment at the end restores the count.
                If mCount > 0 Then
                    If mDates(mCount - 1) = GasBase.Dates Then
                        mCount = mCount - 1
                    End If
                End If
                mDates(mCount) = GasBase.Dates

                ' FE FE means no reading and is stored as -118. The first value goes to After for
                ' a bump and to Before for a calibration, and the second value goes the other way.
                If vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(ndx, mCount).After = -118
                    Else
                        GasDataHist(ndx, mCount).Before = -118
                    End If
                Else
                    ' The 16-bit code is turned into ppm, then scaled by the decimal point. For
                    ' example, a ppm of 250 with Points 1 gives 25.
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
                    tmp = g_ClsOther.code2ppm(vData(st + 3) * 256 + vData(st + 4))
                    If GasBase.Sampling = 1 Then
                        GasDataHist(ndx, mCount).Before = tmp / 10 ^ GasPoint
                    Else
                        GasDataHist(ndx, mCount).After = tmp / 10 ^ GasPoint
                    End If
                End If
                If GasBase.Sampling = 1 Then
                    ' The stored judge is the raw byte plus one, so a raw 0 is saved as 1.
                    GasDataHist(ndx, mCount).Judge = vData(st + 6) + 1
                Else
                    ' Calibration records carry no judge, so 0 is stored.
                    GasDataHist(ndx, mCount).Judge = 0
                End If

                mCount = mCount + 1
            End If

            ' True is returned for skipped records too. Only an exception yields False.
            Return True
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return False
        Finally
            ' st advances even after an exception, so the caller can keep parsing past a bad
            ' record.
            If GasBase.Sampling = 1 Then
                st = st + 7
            Else
                st = st + 6
            End If
        End Try
    End Function

End Class
