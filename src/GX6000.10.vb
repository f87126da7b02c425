' Decodes the trailer of a GX6000 log record and manages the in-memory buffers that hold a log's
' header, sensor summaries, events, settings and history. SetTrailer reads per-sensor average,
' maximum and minimum values from a byte array into GasLists, reads the log's end time into
' GasBase, then writes those results to the T_LOG_HEAD rows for that log. The Clear routines reset
' each buffer to sentinel values (-101 for numbers, 1900-01-01 for dates), and setHeaderBuffer and
' setHistBuffer refill them from the device's current settings. Slots of channels that ch2port
' maps to -1 get the same sentinels and are marked disabled. SetTrailer relies on GasLists,
' TimeCount and cntEvent having been filled first, since the counts and scaling it uses live
' there.
Imports System.Data.OleDb
Imports DockingPC2.General
Partial Public Class GX6000
    Inherits BaseDevice

#Region "Sur Events"

#End Region


#Region "GasDatasSnap"
#End Region


    ''' <summary>
    ''' Parses 20-byte sensor records starting 4 bytes past st, and moves st forward through the
    ''' data so the caller can go on parsing after the trailer. It needs GasLists already filled,
    ''' because Points and Point_l set the decimal scaling.
    ''' </summary>
    Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingPC2.General.OleDbCon) As Boolean
        st = st + 4
        Dim mSeqNo As String
        Dim msn As Integer
        Dim i As Integer

        'センサーのデータ
        Do
            ' The marker byte picks the sensor: ' ' to '%' (32 to 37) and '`' to 'e' (96 to 101)
            ' both map to slots 0 to 5. '&' or 'f' ends the list. Any other byte leaves msn as it
            ' was, which is 0 before the first record, so that record overwrites the previous
            ' sensor.
            Select Case vData(st)
                Case Asc(" ") To Asc("%")
                    msn = vData(st) - 32
                Case Asc("&")
                    Exit Do
                Case Asc("`") To Asc("e")
                    msn = vData(st) - 96
                Case Asc("f")
                    Exit Do
            End Select

            '平均値 リミットコード
            If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
                GasLists(msn).Avr = -121
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(msn).Avr = -118
            ElseIf vData(st + 1) = &HFF And vData(st + 2) = &HFF Then
                GasLists(msn).Avr = -101
            Else
                ' Bit 0 of the flag byte at st+19 chooses the Point_l scale over Points. For
                ' example, bytes 01 2C give 300, and with Points = 1 that becomes 300 / 10 = 30.0.
                If (vData(st + 19) And 1) Then
                    GasLists(msn).Avr = CSng((vData(st + 1) * &H100L + vData(st + 2)) / (10 ^ GasLists(msn).Point_l))
                Else
                    GasLists(msn).Avr = CSng((vData(st + 1) * &H100L + vData(st + 2)) / (10 ^ GasLists(msn).Points))
                End If
            End If
            '最大値 リミットコード
            If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
                GasLists(msn).Max = -121
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(msn).Max = -118
            ElseIf vData(st + 3) = &HFF And vData(st + 4) = &HFF Then
                GasLists(msn).Max = -101
            Else
                ' Bit 1 of the same flag byte selects the Point_l scaling for the maximum.
                If (vData(st + 19) And 2) Then
                    GasLists(msn).Max = CSng((vData(st + 3) * &H100L + vData(st + 4)) / (10 ^ GasLists(msn).Point_l))
                Else
                    GasLists(msn).Max = CSng((vData(st + 3) * &H100L + vData(st + 4)) / (10 ^ GasLists(msn).Points))
                End If
            End If
            '最大値発生日時  null
            If Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD) Then
                GasLists(msn).MaxDate = logDate(vData, st + 5)
            Else
                GasLists(msn).MaxDate = #1/1/1900#
            End If
            '最低値 リミットコード 
            If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
                GasLists(msn).Min = -121
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(msn).Min = -118
            ElseIf vData(st + 11) = &HFF And vData(st + 12) = &HFF Then
                GasLists(msn).Min = -101
            Else
                ' Bit 2 of the flag byte selects the Point_l scaling for the minimum.
                If (vData(st + 19) And 4) Then
                    GasLists(msn).Min = CSng((vData(st + 11) * &H100L + vData(st + 12)) / (10 ^ GasLists(msn).Point_l))
                Else
                    GasLists(msn).Min = CSng((vData(st + 11) * &H100L + vData(st + 12)) / (10 ^ GasLists(msn).Points))
                End If
            End If
            '最低値発生日時  null
            If Not (vData(st + 13) = &HDD And vData(st + 14) = &HDD) Then
                GasLists(msn).MinDate = logDate(vData, st + 13)
            Else
                GasLists(msn).MinDate = #1/1/1900#
            End If

            ' The flag byte is shifted into the upper nibble and added to the existing low-side
            ' alarm bits (1, 2, 4, 8) set by setHeaderBuffer. For example, 3 plus flag 5 gives 3 +
            ' 80 = 83. A sensor left at -101 becomes -101 + flag * 16.
            GasLists(msn).AlarmLoFlag = CShort(GasLists(msn).AlarmLoFlag + (vData(st + 19) * &H10I))
            st = st + 20

        Loop

        If GasBase.Sampling = 1 Then GasBase.BarHole = True '終了後はtrue

        ' After the loop st still points at the terminating '&' or 'f'. This step skips it to
        ' reach the 6-byte end timestamp.
        st = st + 1
        'End day & Time
        If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
            GasBase.Last = logDate(vData, st)
            ' In sampling mode the start time is worked out backwards from the end time. For
            ' example, if Last is 10:00:30 and Interval is 30, Dates becomes 10:00:00.
            If GasBase.Sampling = 1 Then GasBase.Dates = GasBase.Last.AddSeconds(-GasBase.Interval)
        Else
            GasBase.Last = #1/1/1900#
        End If
        st = st + 6

        '時間の更新
        If GasBase.Names <> "" Then

            For i = 1 To m_SensorDataCount

                If GasLists(i - 1).Enabled And GasLists(i - 1).CanInsert Then

                    mSeqNo = "UPDATE T_LOG_HEAD SET "
                    ' The sample count is that sensor's TimeCount plus the shared event count
                    ' cntEvent.
                    mSeqNo += " SAM_COUNT = " & CStr(TimeCount(i - 1) + cntEvent)
                    mSeqNo += ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Avr)
                    mSeqNo += ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Min)
                    mSeqNo += ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Max)
                    mSeqNo += ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MinDate)
                    mSeqNo += ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MaxDate)
                    mSeqNo += ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                    mSeqNo += " WHERE ID = " & logOleDB.Val2SqlStr(ID)
                    mSeqNo += " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                    mSeqNo += " AND SENSOR_NO = " & logOleDB.Val2SqlStr(i)
                    mSeqNo += " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)
                    logOleDB.ExecuteSql(mSeqNo)

                End If
            Next

        End If
    End Function

    ''' <summary>バッファの初期化</summary>
    Private Sub ClearIntervalBuffer()
        Dim i As Integer

        ClearHeaderBuffer()

        For i = 0 To GasEvents.Length - 1
            GasEvents(i).SeqNo = 0
            GasEvents(i).BaseDate = #1/1/1900#
            GasEvents(i).Dates = #1/1/1900#
            GasEvents(i).Gas1Event = -101
            GasEvents(i).Gas2Event = -101
            GasEvents(i).Gas3Event = -101
            GasEvents(i).Gas4Event = -101
            GasEvents(i).Gas5Event = -101
            GasEvents(i).Gas6Event = -101
        Next
    End Sub

#Region "GasDatasSnap"
    ''' <summary>バッファの初期化</summary>
    Private Sub ClearSnapBuffer()
        Dim i As Integer

        Const MinParams As Integer = -101

        For i = 0 To UBound(GasDatasSnap)
            GasDatasSnap(i).SeqNo = 0
            GasDatasSnap(i).Values = MinParams
            GasDatasSnap(i).Events = MinParams
        Next
    End Sub
#End Region

    ''' <summary>バッファの初期化</summary>
    Private Sub ClearEventBuffer()
        Dim i As Integer

        mDataCount = 0

        For i = 0 To UBound(GasDatas)
            GasDatas(i).SeqNo = 0
            GasDatas(i).Events = -101
            GasDatas(i).GasNo = -101
            GasDatas(i).Dates = #1/1/1900#
        Next
    End Sub

    ''' <summary>バッファの初期化</summary>
    Private Sub ClearSettingBuffer()
        Dim i As Integer

        mSettingCnt = 0

        For i = 0 To UBound(SettingDatas)
            SettingDatas(i).SeqNo = 0
            SettingDatas(i).ChangeDate = #1/1/1900#
            SettingDatas(i).Pno = CStr(0)
            SettingDatas(i).SettingData = ""
        Next
    End Sub

    ''' <summary>履歴バッファの初期化</summary>
    Private Sub ClearHistBuffer()
        Dim i As Integer, j As Integer

        mCount = 0

        For i = 0 To UBound(GasDataHist, 2)
            For j = 0 To 5
                GasDataHist(j, i).SeqNo = -1
                GasDataHist(j, i).Before = -101
                GasDataHist(j, i).After = -101
                GasDataHist(j, i).BumpJudge = 0
                GasDataHist(j, i).Digit = 0
                GasDataHist(j, i).FullScale = 0
                GasDataHist(j, i).GasName = ""
                GasDataHist(j, i).unit = ""
                GasDataHist(j, i).Ratio = -101
                GasDataHist(j, i).LunchBreak = -101
                GasDataHist(j, i).Change_l = -101
                GasDataHist(j, i).Factor_l = -101
                GasDataHist(j, i).FullScale_l = -101
                GasDataHist(j, i).Degit_l = -101
                GasDataHist(j, i).Point_l = -101
                GasDataHist(j, i).Unit_l = CStr(-101)
                GasDataHist(j, i).LoFlag = 0
                GasDataHist(j, i).LifeWarning = -101
            Next
        Next

    End Sub


    ''' <summary>
    ''' Puts GasBase and every GasLists slot back to their empty sentinels. It also zeroes TimeCount
    ''' and the counters cntEvent, mUnitEventCount and mEventCount that SetTrailer and the event
    ''' parsing build on. The text fields are given padded lengths of 20 and 16 through ChkNulls.
    ''' </summary>
    Private Sub ClearHeaderBuffer()
        Dim i As Integer

        GasBase.LogNo = 0
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#
        GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 20)
        GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.FolderID = ""
        GasBase.Interval = 0
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        For i = 0 To GasLists.Length - 1
            With GasLists(i)
                .Names = ""
                .FullScale = -101
                .Digit = -101
                .Points = -101
                .Units = ""
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .Enabled = False
                .Warning = -101
                .Alarm = -101
                .Stel = -101
                .Twa = -101
                .Ratio = -101
                .AlarmLoFlag = -101
                .Change_l = -101
                .Factor_l = -101
                .FullScale_l = -101
                .Degit_l = -101
                .Point_l = -101
                .Unit_l = CStr(-101)
            End With
            TimeCount(i) = 0
        Next

        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
        g_LastDates = #1/1/1900#
    End Sub

    ''' <summary>
    ''' Builds a new header from the device's current settings instead of log data. LogNo is set to
    ''' -1 and both Dates and Last to the present time.
    ''' </summary>
    Friend Overrides Sub setHeaderBuffer()
        Dim msn As Integer
        Dim pNO As Integer
        GasBase.LogNo = -1
        GasBase.Names = ""
        GasBase.Dates = Now
        GasBase.Last = Now
        GasBase.SerialNo = SerialNumber.Read
        GasBase.StationID = Station
        GasBase.UserID = User
        GasBase.FolderID = ""
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        For msn = 0 To GasLists.Length - 1
            With GasLists(msn)
                ' ch2port maps a channel to its settings port. -1 means no sensor, and that slot
                ' gets sentinels and Enabled = False.
                pNO = ch2port(CShort(msn))
                If pNO <> -1 Then
                    .Names = Name.Read.Data(pNO)
                    .FullScale = FullScale.Read.Data(pNO)
                    .Digit = Digit.Read.Data(pNO)
                    .Points = Point.Read.Point(pNO)
                    .Units = g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(pNO)))
                    .Warning = FirstAlarm.Read.SensorValue(pNO)
                    .Alarm = SecondAlarm.Read.SensorValue(pNO)
                    .Stel = STELAlarm.Read.SensorValue(pNO)
                    .Twa = TWAAlarm.Read.SensorValue(pNO)
                    ' Ratio is read only for port 0. Other enabled slots keep whatever Ratio they
                    ' held before.
                    If pNO = 0 Then .Ratio = Ratio.Read.Data(pNO)
                    .Enabled = True
                    ' Channels 4 and above get a 4-bit low-alarm mask: first alarm 1, second 2,
                    ' STEL 4, TWA 8. For example, first and TWA alarms on the low side give 9.
                    ' SetTrailer later adds its own bits above these.
                    If msn >= 4 Then
                        .AlarmLoFlag = CShort( _
                                        IIf(m_FirstAlarm.Read.SensorIsLo(msn), 1I, 0I) + _
                                        IIf(m_SecondAlarm.Read.SensorIsLo(msn), 2I, 0I) + _
                                        IIf(m_STELAlarm.Read.SensorIsLo(msn), 4I, 0I) + _
                                        IIf(m_TWAAlarm.Read.SensorIsLo(msn), 8I, 0I))
                    Else
                        .AlarmLoFlag = 0
                    End If
                Else
                    .Names = ""
                    .FullScale = -101
                    .Digit = -101
                    .Points = -101
                    .Units = ""
                    .Warning = -101
                    .Alarm = -101
                    .Stel = -101
                    .Twa = -101
                    .Ratio = -101
                    .Enabled = False
                    .AlarmLoFlag = -101
                End If
                ' Summary values are reset for every slot whether or not it is mapped, so
                ' SetTrailer fills them fresh.
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                If pNO <> -1 Then
                    .Change_l = AllGasData.Read.FullScale_l(pNO)
                    .Factor_l = Factor(pNO)
                    .FullScale_l = AllGasData.Read.FullScale_l(pNO)
                    .Degit_l = AllGasData.Read.Digit_l(pNO)
                    .Point_l = Point.Read.Point_l(pNO)
                    .Unit_l = AllGasData.Read.Unit_l(pNO)
                Else
                    .Change_l = -101
                    .Factor_l = -101
                    .FullScale_l = -101
                    .Degit_l = -101
                    .Point_l = -101
                    .Unit_l = CStr(-101)
                End If
            End With
            TimeCount(msn) = 0
        Next

        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub

    ''' <summary>
    ''' Records a bump result in history column 0 for the given channel. Nothing is written when the
    ''' channel has no port.
    ''' </summary>
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single, ByVal loflag As Short)
        Dim port As Integer
        port = ch2port(gasNo)
        If port <> -1 Then
            With GasDataHist(gasNo, 0)
                .After = after_result
                .Before = defore_concentration
                .BumpJudge = CInt(judge)
                .LoFlag = loflag
            End With
        End If
    End Sub


    ''' <summary>
    ''' Starts a history with one entry in column 0, taken from the current sensor settings, and
    ''' stamps it with the given time. Any exception is logged and not passed on, which can leave
    ''' the buffer only part filled.
    ''' </summary>
    Friend Overrides Sub setHistBuffer(ByVal dates As System.DateTime)
        Dim msn As Short
        Dim port As Integer
        Try

            ' The clear must come first, because it sets mCount to 0 and marks every column unused
            ' before column 0 is filled.
            ClearHistBuffer()

            mDates(0) = dates
            mCount = 1

            For msn = 0 To m_SensorDataCount - 1
                port = ch2port(msn)

                If port <> -1 Then
                    With GasDataHist(msn, 0)
                        .GasName = Name.Read.Data(port)
                        .FullScale = FullScale.Read.Data(port)
                        If port = 0 Then .Ratio = Ratio.Read.Data(port)
                        .Digit = Digit.Read.Data(port)
                        .point = Point.Read.Point(port)
                        .unit = g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(port)))
                    End With
                Else
                    With GasDataHist(msn, 0)
                        .GasName = ""
                        .FullScale = -101
                        .Ratio = -101
                        .Digit = -101
                        .point = -101
                        .unit = ""
                    End With
                End If
                GasDataHist(msn, 0).LunchBreak = 0
                ' The life warning value comes from this object's default indexer for the channel.
                GasDataHist(msn, 0).LifeWarning = CShort(Me(msn))

                If port <> -1 Then
                    ' Channels without a port get -101 in every extended field so they read the
                    ' same as cleared slots.
                    GasDataHist(msn, 0).Change_l = AllGasData.Read.FullScale_l(port)
                    GasDataHist(msn, 0).Factor_l = Factor(port)
                    GasDataHist(msn, 0).FullScale_l = AllGasData.Read.FullScale_l(port)
                    GasDataHist(msn, 0).Degit_l = AllGasData.Read.Digit_l(port)
                    GasDataHist(msn, 0).Point_l = Point.Read.Point_l(port)
                    GasDataHist(msn, 0).Unit_l = AllGasData.Read.Unit_l(port)
                Else
                    GasDataHist(msn, 0).Change_l = -101
                    GasDataHist(msn, 0).Factor_l = -101
                    GasDataHist(msn, 0).FullScale_l = -101
                    GasDataHist(msn, 0).Degit_l = -101
                    GasDataHist(msn, 0).Point_l = -101
                    GasDataHist(msn, 0).Unit_l = CStr(-101)
                End If
            Next

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub


End Class
