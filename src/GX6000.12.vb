' Decodes a GX-6000 alarm log and writes it into an OLE DB log database. AlarmEventFileRead walks
' the alarm event sector of a flash dump file in fixed-size blocks. For each block marked EE EE it
' parses the header, collects the two-byte events into GasDatas through SetEventData, and flushes
' them with InsertAlarmEvent, all inside one transaction. InsertAlarmTrend writes the matching
' Log_Head row, sizing the data count from the trend .Das file. SetAlarmData decodes one six-gas
' sample record through PutData. The methods share GasBase, GasLists, GasDatas, mDataCount and
' TimeCount, so the header must be loaded into GasBase before events or samples are decoded.
Imports DockingPC2.General
Imports System.Management
Imports System.Data.OleDb
Imports System.IO
Imports JRO

Partial Public Class GX6000
    Inherits BaseDevice

    '##### Normal Data #####
    '計測データ（ベース情報）
    'ガスごとの計測データ
    '時間カウンター

    '##### Alarm Data #####
    '警報データカウンタ(警報のid)

    '警報発生時データ

    '=========================================================================================
    '''<summary>
    ''' イベントデータ取得
    ''' </summary>
    Public Function SetAlarmData(ByVal vData As Byte(), ByRef st As Long, _
                                ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim gcode As Integer
        Dim i, s As Integer
        Dim Ev As Short
        Dim ext As Integer
        Dim tDate As Date
        Dim b As Boolean
        Dim svalue As Single
        Dim gradientCache As Long

        ' The record opens with two bytes, the second of which is a bit mask of the gases that
        ' carry data. For example, st=100 reads the mask from vData(101), then the readings sit at
        ' 102..113 and the status byte Ev at 114.
        ext = vData(st + 1) : st += 2
        'ステータス取得
        Ev = vData(st + 12)
        'データ取得
        s = 0
        ' Six big-endian 16-bit readings, one per gas, with s running 0..5 alongside i.
        For i = st To st + 12 - 1 Step 2
            ' Each gas keeps its own sample counter, which is passed to PutData as that sample's
            ' index.
            TimeCount(s) += 1
            'データの日付　Adpnt
            tDate = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
            ' ガスが選択されている場合
            b = GasLists(s).Enabled And (IIf((ext And 2 ^ s) = 2 ^ s, True, False) = True)
            'データ取得
            If b Then
                ' A non-zero gcode from isConcentration is stored as the value itself instead of a
                ' concentration.
                gcode = isConcentration(vData(i), vData(i + 1))
                If gcode = 0 Then
                    If GasLists(s).Points <> -101 Then
                        ' The raw code is high byte * 256 + low byte, for example bytes 01 F4 give
                        ' 500, before code2ppm converts it.
                        gradientCache = g_ClsOther.code2ppm(CInt(CLng(vData(i)) * 256 + CLng(vData(i + 1))))

                        ' A set status bit for this gas selects the Point_l decimal places instead
                        ' of Points. For example, 500 with Points=1 becomes 50.0.
                        If (Ev And 2 ^ s) <> 0 Then
                            svalue = CSng(gradientCache / (10 ^ GasLists(s).Point_l))
                        Else
                            svalue = CSng(gradientCache / (10 ^ GasLists(s).Points))
                        End If
                    Else
                        ' -101 marks a missing value, used both for gases configured with Points =
                        ' -101 and for disabled or unmasked gases.
                        svalue = -101
                    End If
                Else
                    svalue = gcode
                End If
            Else
                svalue = -101
            End If
            'データの保存
            PutData(TimeCount(s), Tfno, s + 1, svalue, tDate, Ev)
            s += 1
        Next
        ' Skips the 12 reading bytes, the status byte and one more byte, so a whole record is 16
        ' bytes counting the two-byte prefix.
        st += 14
        Return True
    End Function

    '=========================================================================================
    '''<summary>
    ''' 警報データヘッダーをDBに登録
    ''' </summary >
    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)
        Dim strSql As String
        Dim counter As Long
        Dim i As Integer
        Dim df As String
        Dim dfno As Integer 'データファイル　

        'トレンドファイル
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) < 0 Then

            ' The data count is recomputed only when the header has a name, because the name forms
            ' the .Das file path.
            If GasBase.Names <> "" Then
                ' The path is built as <main file name of DataLocation>_Trend\<serial>\<folder
                ' after SwitchRL>\<name>.Das.
                df = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" & _
                    ValideName(Trim(GasBase.SerialNo)) & "\" & _
                    g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & _
                    ValideName(GasBase.Names) & ".Das"
                dfno = FreeFile()
                FileOpen(dfno, df, OpenMode.Binary, OpenAccess.Read)
                ' Result = File Length / structure size (2 bytes event and 32 reading) + event - unit event
                GasBase.Dcount = LOF(dfno) / 34 + mEventCount - mUnitEventCount
                FileClose(dfno)
            End If

            'Headerテーブル
            strSql = "SELECT MAX(SEQNO)+1"
            strSql &= " FROM Log_Head"
            Dim s = logOleDB.SelectSqlScalar(strSql)
            ' MAX over an empty Log_Head returns DBNull, so the first header gets SeqNo 1.
            If s Is DBNull.Value Then
                counter = 1
            Else
                counter = CLng(s)
            End If
            ' The column list names six gas groups of 23 columns after 21 base columns, so the
            ' value loop below must append exactly six groups, which means SensorCount has to be
            ' 6.
            strSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSql &= "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
            strSql &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            strSql &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            strSql &= "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
            strSql &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            strSql &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            strSql &= "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
            strSql &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            strSql &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            strSql &= "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
            strSql &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            strSql &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            strSql &= "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
            strSql &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            strSql &= "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            strSql &= "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
            strSql &= ") Values ("
            strSql &= counter & ","

            ' Single quotes in text are doubled for the SQL literal, and an empty name is stored
            ' as a single space.
            strSql &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates are written as #...# literals formatted with LocaleDateFormat.
            strSql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strSql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            strSql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strSql &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"        '型式
            strSql &= 2 & ","            '機種
            strSql &= "'" & "GX-6000',"       ' モデル
            strSql &= g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","        ' Rom No
            strSql &= GasBase.Interval & ","        'サンプリング間隔
            strSql &= GasBase.Sampling & ","        'サンプリング間隔
            strSql &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"   'フォルダ-
            strSql &= GasBase.Dcount & ","             'データ数
            strSql &= GasBase.LunchBreak & ","
            strSql &= GasBase.LEL_lo & ","
            strSql &= GasBase.LEL_hi & ","
            strSql &= GasBase.ppm_lo & ","
            strSql &= GasBase.ppm_hi & ","
            strSql &= GasBase.vol_lo & ","
            strSql &= GasBase.vol_hi & ","
            ' Per gas, the values must follow the column order exactly. Several numeric fields,
            ' such as FullScale, Max and Stel, are written quoted as text while Points, Ratio and
            ' Point_l are not.
            For i = 0 To SensorCount - 1
                'ベース情報
                strSql &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"        'Gas1 Name
                strSql &= GasLists(i).FullScale & "','"    'Gas1 FullScale
                strSql &= GasLists(i).Digit & "',"     'Gas1 Desit
                strSql &= IIf(GasLists(i).Enabled, "True", "False") & ","             'gas1 enable
                strSql &= GasLists(i).Points & ",'"     'Gas1 Points
                strSql &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"       'Gas1 Units
                strSql &= "'" & GasLists(i).Max & "','"     'Gas1 Max
                strSql &= GasLists(i).Avr & "','"     'Gas1 avr
                strSql &= GasLists(i).Min & "',"     'Gas1 Min
                strSql &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"   'Gas1 Maxdate
                strSql &= "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"   'gas1 mindate
                strSql &= GasLists(i).Warning & "','"   'Gas1 warning
                strSql &= GasLists(i).Alarm & "','"    'gas1 alarm
                strSql &= GasLists(i).Stel & "','"    'gas1stel
                strSql &= GasLists(i).Twa & "',"    'gas1twa
                strSql &= GasLists(i).Ratio & ",'"
                '汎用ガス情報
                strSql &= GasLists(i).FullScale_l & "','"    'Gas1 FullScale
                strSql &= GasLists(i).Degit_l & "',"     'Gas1 Desit
                strSql &= GasLists(i).Point_l & ",'"     'Gas1 Points
                strSql &= IIf(Len(GasLists(i).Unit_l) > 0, Replace(GasLists(i).Unit_l, "'", "''"), " ") & "','"       'Gas1 Units
                strSql &= GasLists(i).Change_l & "','"     'gas1 change
                strSql &= GasLists(i).Factor_l & "',"     'gas1 factor
                strSql &= GasLists(i).AlarmLoFlag
                ' The last gas closes the VALUES list, and every other gas adds a separator.
                strSql &= IIf(i = SensorCount - 1, ");", ",")
            Next
            ' Nothing is inserted when CheckDuplicate finds the header already present.
            logOleDB.ExecuteSql(strSql)
        End If
    End Sub

    Private Function AlarmEventFileRead(ByVal id As Integer, _
         ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        Dim il As Long
        Dim fno As Integer
        Dim buf As Byte()
        Dim idEnd As Long
        Dim lg As Long
        Dim eCount As Integer

        Try
            'トランザクション開始
            logOleDB.Begin()

            'フルパス、ファイルオープン
            fno = FreeFile()
            ' The file handle is closed in Finally whatever the outcome.
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

            'ベースIDの取得;IDの格納位置は2（3,4byte目）
            buf = getFlashDump(fno, EventAlarmSectorEp, 2)
            ' The first two bytes at the sector end position are checked for the erased FF FF
            ' pattern to choose idEnd.
            If buf(0) = &HFF And buf(1) = &HFF Then
                'ff ffならばfirstidに最古のデータのid
                idEnd = EventAlarmSectorSp
            Else
                'それ以外はend idに最新のidを取得
                idEnd = EventAlarmSectorEp
            End If

            'イベントバッファクリア
            ClearEventBuffer()

            ' countup the id for loop all data saved in rom
            For il = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ
                ' The pause and DoEvents per block keep the UI thread responsive during a long
                ' scan.
                Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()
                'id　データ読み出し
                buf = getFlashDump(fno, il, LG_ALARM_EVENT_SZ)
                ' Only blocks starting with the EE EE marker are parsed, and other blocks are
                ' skipped.
                If buf(0) = &HEE And buf(1) = &HEE Then
                    lg = CLng(buf(2)) * 256 + CLng(buf(3))
                    'ヘッダバッファクリア
                    ClearHeaderBuffer()

                    'イベントバッファクリア
                    ClearEventBuffer()

                    eCount = 0
                    ' The header and event buffers are cleared so a block never inherits data from
                    ' the previous one. The header is then parsed from the block start, followed
                    ' by a two-byte warm-up field.
                    SetHeader(buf, eCount, logOleDB, HeaderTypeEnums.enumHeadAlarm)

                    'warmup pass。skip 2 byte
                    eCount += 2

                    'get event data
                    Do While buf(eCount) <> &HFF
                        ' Each call consumes a gas byte and an event byte, and the loop stops at
                        ' an FF terminator or at the block end.
                        SetEventData(buf, eCount, logOleDB)
                        If eCount = LG_ALARM_EVENT_SZ Then
                            Exit Do
                        End If

                    Loop
                End If

                ' Events gathered from this block are flushed to the database before the next
                ' block is read.
                If mDataCount > 0 Then
                    InsertAlarmEvent(logOleDB)
                End If
            Next

            ' All blocks commit together, so the caller sees either the whole sector stored or
            ' nothing.
            logOleDB.CommitSubTrans()
            Return 0

        Catch ex As Exception
            ' Any exception rolls back every insert made in this call, and -9 tells the caller the
            ' read failed.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9

        Finally
            'ファイルクローズする。ファイルオープン中の警報データの削除は不可能。
            FileClose(fno)
        End Try

    End Function
    '=========================================================================================
    '''<summary>
    ''' イベントデータ取得
    ''' </summary>
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            ' Gas bytes are offset by &H70, so &H71 becomes gas 1.
            GasDatas(mDataCount).GasNo = vData(st) - &H70
            st += 1
            ' The second byte is mapped to an event value by CheckToEventValue.
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(vData(st))
            st += 1
            ' Events carry no time of their own, so each takes the date of the header parsed last
            ' into GasBase.
            GasDatas(mDataCount).Dates = GasBase.Dates
            mDataCount += 1
            Return True
        Catch ex As Exception
            ' On an exception mDataCount is not advanced and False is returned.
            Return False
        End Try

    End Function

End Class
