' Part of the GX6000 device class. It reads and writes instrument settings with one text command
' per operation, and builds a flash memory dump with one binary read per sector. Each public
' command method sets m_CommTimeOut, sends a two-letter command with an R or W action through
' MakeCmdStrAndSendCmdStr, and parses the reply from character index 10 into the matching m_
' member's Read or Write field. A nonzero send result is returned unchanged, -5 marks an unusable
' or mismatched reply, and -9 any exception. FlashMemoryDumpRead writes sectors into a file
' through GetBinDump2 and classifies the blocks already written with inRecord, which reopens that
' file through mBinDumpPath. NowDensityValueRead converts readings with the point values that
' AllGasDataRead stores in m_Point.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

Imports DockingPC2.General
Partial Public Class GX6000
	Inherits BaseDevice

    ' --------------------------------------------------
    ' 機能 : LCDバックライト時間設定
    ' 引数 : Get --- 
    '      : Set --- 0-300
    ' 備考 : 0:動作も表示も常時ON
    '      : 1-300秒
    ' --------------------------------------------------
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Try
            Dim Ret As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XT"
            Dim CmdAction As String = "W"
            Dim CmdData As String = Hex(time).PadLeft(4, "0"c)
            Dim Data As String = ""
            Dim retry As Integer = 1

            ' The write is repeated until the device echoes the same hex digits at index 10 of its
            ' reply. With MaxRetry = 2, mismatches are checked at retry 1, 2 and 3, so three sends
            ' happen before -5 is returned. A send error leaves the loop at once with that error's
            ' code.
            Do
                Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
                If Ret <> 0 Then Return Ret

                If CmdData = Data.Substring(10, CmdData.Length) Then
                    Exit Do
                End If

                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            ' The echoed digits keep an "&H" prefix so the text converts as a hexadecimal literal;
            ' for example, 300 is sent as "012C" and stored as "&H012C".
            m_LCDBacklightTime.Read = "&H" & Data.Substring(10, 4).Trim()

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : 濃度値[上部１行]読み出し
    ' --------------------------------------------------
    Public Overrides Function NowDensityValueRead() As Integer
        Try
            Dim Ret As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "DN"
            Dim CmdAction As String = "R"
            Dim CmdData As String = ""
            Dim Data As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
            If Ret <> 0 Then Return Ret

            ' A reply whose first payload character is Chr(6), the ASCII ACK, carries no readings
            ' and gives -5. Any other reply is parsed as comma-separated fields.
            If Data.Substring(10, 1) <> Chr(6) Then
                ' Mid is 1-based, so position 11 is the same index 10 used elsewhere. The next
                ' line drops the last four characters of the reply before the split.
                Data = Mid(Data, 11)
                Data = Mid(Data, 1, Len(Data) - 4)

                Dim datas As String() = Split(Data, ",")
                ' Fields 0 to SensorCmdCount-1 are sensor readings. Each is converted with that
                ' sensor's point from m_Point, so those points must already be filled, as
                ' AllGasDataRead does.
                For i As Integer = 1 To SensorCmdCount
                    Dim st As String = datas(i - 1)
                    If st <> "*****" Then
                        m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, st, m_Point.Read.Point(i - 1))
                    Else
                        ' A field of five asterisks has no reading and is stored as the fixed
                        ' value 56797 instead of being converted.
                        m_NowDensityValue.Read.SensorValue(i - 1) = 56797
                    End If
                Next
                'ToF 
                m_NowDensityValue.Read.SensorIsLo(4) = IIf(datas(SensorCmdCount) = "L", True, False)
                ' The fields at SensorCmdCount and SensorCmdCount+1 set SensorIsLo slots 4 and 5,
                ' true only for "L". A reply with fewer fields throws, which returns -9.
                m_NowDensityValue.Read.SensorIsLo(5) = IIf(datas(SensorCmdCount + 1) = "L", True, False)
            Else
                Return -5
            End If

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : ロムナンバー読み出し
    ' 引数 : None
    ' --------------------------------------------------
    Public Overrides Function RomNumberRead() As Integer
        Try
            Dim Ret As Integer

            ' Clearing first means that any failure leaves Nothing, not the previous ROM number.
            m_RomNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "VP"
            Dim CmdAction As String = "R"
            Dim CmdData As String = ""
            Dim Data As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
            If Ret <> 0 Then Return Ret

            m_RomNumber.Read = Data.Substring(10, 5).Trim()

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : サム
    ' 引数 : None
    ' --------------------------------------------------
    Public Overrides Function SUMValueRead() As Integer
        Try
            Dim Ret As Integer

            ' Cleared before sending so a failed exchange leaves Nothing instead of an older
            ' value.
            m_SUMValue.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "VS"
            Dim CmdAction As String = "R"
            Dim CmdData As String = ""
            Dim Data As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
            If Ret <> 0 Then Return Ret

            ' An ACK in place of data is shown as "----". Otherwise the four characters from index
            ' 10 are kept without trimming.
            If Data.Substring(10, 1) <> Chr(6) Then
                m_SUMValue.Read = Data.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : Ａ／Ｄ変換データ１行読み出し
    ' 引数 : Get --- 
    '      : Set --- None
    ' 備考 : 下記を参照し、ADデータを読込む
    '      : [チャンネル#]：[名称] [データ]
    '      : CH0：制御用電池電圧
    '      : CH1：－
    '      : CH2：－
    '      : CH3：－
    '      : CH4：VDD（電池電圧）
    '      : CH5：予備
    '      : CH6：予備
    '      : CH7：予備
    '      : CH8：予備
    '      : CH9：予備
    '      : CH10：予備
    '      : CH11：予備
    '      : CH12：Iref（制御用回路基板電流）
    '      : CH13：－
    '      : CH14：－
    '      : CH15：－
    ' --------------------------------------------------
    Public Overrides Function ADValueRead() As Integer
        Try
            Dim Ret As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "HA"
            Dim CmdAction As String = "R"
            Dim CmdData As String = ""
            Dim Data As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
            If Ret <> 0 Then Return Ret

            Data = Mid(Data, 11)
            Data = Mid(Data, 1, Len(Data) - 4)
            Dim datas As String() = Split(Data, ",")

            ' Exactly 16 channels are stored, each with an "&H" prefix so it converts as
            ' hexadecimal. A reply with fewer than 16 fields throws, which returns -9.
            For i As Integer = 0 To 16 - 1
                m_ADValue.Read.Ch(i) = "&H" & datas(i)
            Next

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : すべてのデータログデータ消去実行
    ' 引数 : Get --- 
    '      : Set --- None
    ' 備考 : None
    ' --------------------------------------------------
    Public Overrides Function DataLogClearExec() As Integer
        Try
            Dim Ret As Integer

            ' Complete is reset before sending and set only when the reply starts with ACK. A
            ' non-ACK reply still returns 0, so callers must read Complete to know whether the
            ' logs were cleared.
            m_DataLogClear.Complete = False

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "XC"
            Dim CmdAction As String = "W"
            Dim CmdData As String = ""
            Dim Data As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
            If Ret <> 0 Then Return Ret

            If Data.Substring(10, 1) = Chr(6) Then
                m_DataLogClear.Complete = True
            End If

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : 電源オフ
    ' 引数 : Get --- N/A
    '      : Set --- N/A
    ' 備考 : 実行後、電源が切れる
    ' --------------------------------------------------
    Public Overrides Function PowerOffWrite() As Integer
        Try
            Dim Ret As Integer

            ' Write is true only for an ACK reply. The return code alone shows only that the
            ' exchange itself worked.
            m_PowerOff.Write = False

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "RO"
            Dim CmdAction As String = "W"
            Dim CmdData As String = ""
            Dim Data As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
            If Ret <> 0 Then Return Ret

            If Data.Substring(10, 1) = Chr(6) Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ''' <summary>
    ''' フラッシュメモリーダンプ読込
    ''' </summary>
    ''' <param name="FilePath">出力保存先パス</param>
    ''' <returns>結果コード</returns>
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        ' mBinDumpPath must be set before any inRecord call, because inRecord opens the dump by
        ' that field, not by FilePath. GetBinDump2 opens the file with FileMode.Open, so
        ' InitializeBinary runs first.
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
        Try
            Dim sb As Integer
            Dim eb As Integer
            Dim ch As Long

            Dim SectoreS As Integer
            Dim SectoreE As Integer

            ' Byte addresses become sector numbers by dividing by IRDA_GETN. sb and eb are the
            ' last sectors of the start and end banks, each PowerSectorSz bytes long.
            SectoreS = (PowerSectorSp / IRDA_GETN)
            SectoreE = (PowerSectorEp / IRDA_GETN)
            sb = SectoreS + (PowerSectorSz / IRDA_GETN) - 1
            eb = SectoreE + (PowerSectorSz / IRDA_GETN) - 1
            ' The first start-bank sector is read in full, then inRecord checks all of its
            ' records. A result of 1 means every record is empty, so the other bank is read. A
            ' result of 2 means every record holds data, so the rest of the start bank is read. A
            ' result of 3 means the data ends inside this sector, so nothing more is read.
            GetBinDump2(FilePath, SectoreS, SectoreS, 0)
            Select Case inRecord(PowerSectorSp, LG_POWER_SZ)
            Case 1
                ' With a nonzero record size, GetBinDump2 stops after the first block that is not
                ' all data records, so only the used part of a bank is transferred.
                GetBinDump2(FilePath, SectoreE, eb, LG_POWER_SZ)
            Case 2
                GetBinDump2(FilePath, SectoreS + 1, sb, LG_POWER_SZ)
            Case 3
            End Select

            'アラームトレンドファイル
            ch = 1
            SectoreS = (AlarmTrendSectorSp / IRDA_GETN)
            Do
                sb = SectoreS + (AlarmTrendSectorSz / IRDA_GETN) - 1
                ' Each channel area is split in half, header sectors and then data sectors. For
                ' example, an 8-sector area starting at sector 100 gives sb = 107 and SectoreE =
                ' 104. The header is then sectors 101 to 104, read in full, and the data is
                ' sectors 105 to 107, read until a block holds an empty record.
                SectoreE = SectoreS + ((AlarmTrendSectorSz / IRDA_GETN) / 2)
                GetBinDump2(FilePath, SectoreS, SectoreS, 0)
                ' With break True, a result of 2 or more means the first head record holds data.
                ' Otherwise the channel is skipped after its head sector. After ten channels the
                ' loop ends.
                If inRecord(SectoreS * IRDA_GETN, LG_ALARM_HEAD_SZ, True) >= 2 Then

                    GetBinDump2(FilePath, SectoreS + 1, SectoreE, 0)
                    GetBinDump2(FilePath, SectoreE + 1, sb, LG_ALARM_DATA_SZ)
                End If
                ch += 1
                If ch > 10 Then
                    Exit Do
                End If
                SectoreS = sb + 1
            Loop

            'スナップショットファイル
            SectoreS = (SnapSectorSp / IRDA_GETN)
            ' sb is the last snapshot sector, covering SnapSectorSp through SnapSectorEp plus one
            ' record. The check treats the whole block as a single record. If any byte in it is
            ' not &HFF, every earlier sector is read. Otherwise reading starts at the first sector
            ' and stops at the first block that holds an empty snapshot record.
            sb = SectoreS + ((SnapSectorEp + LG_SNAP_REC_SZ - SnapSectorSp) / IRDA_GETN) - 1
            GetBinDump2(FilePath, sb, sb, 0)
            If inRecord(sb * IRDA_GETN, IRDA_GETN) >= 2 Then
                GetBinDump2(FilePath, SectoreS, sb - 1, 0)
            Else
                GetBinDump2(FilePath, SectoreS, sb - 1, LG_SNAP_REC_SZ)
            End If

            'インターバルファイル
            SectoreS = (IntervalSectorSp / IRDA_GETN)
            ' The interval area uses the same last-sector test, with IntervalSectorSz as both the
            ' trailing extent and the record size.
            sb = SectoreS + ((IntervalSectorEp + IntervalSectorSz - IntervalSectorSp) / IRDA_GETN) - 1
            GetBinDump2(FilePath, sb, sb, 0)
            If inRecord(sb * IRDA_GETN, IRDA_GETN) >= 2 Then
                GetBinDump2(FilePath, SectoreS, sb - 1, 0)
            Else
                GetBinDump2(FilePath, SectoreS, sb - 1, IntervalSectorSz)
            End If

            'イベント
            SectoreS = (EventAlarmSectorSp / IRDA_GETN)
            ' Alarm events, trouble events and calibration logs each repeat the two-bank pattern
            ' used for the power area, with their own record size.
            SectoreE = (EventAlarmSectorEp / IRDA_GETN)
            sb = SectoreS + (EventAlarmSectorSz / IRDA_GETN) - 1
            eb = SectoreE + (EventAlarmSectorSz / IRDA_GETN) - 1
            GetBinDump2(FilePath, SectoreS, SectoreS, 0)
            Select Case inRecord(EventAlarmSectorSp, LG_ALARM_EVENT_SZ)
            Case 1
                GetBinDump2(FilePath, SectoreE, eb, LG_ALARM_EVENT_SZ)
            Case 2
                GetBinDump2(FilePath, SectoreS + 1, sb, LG_ALARM_EVENT_SZ)
            Case 3
            End Select

            'トラブルイベント
            SectoreS = (EventTroubleSectorSp / IRDA_GETN)
            SectoreE = (EventTroubleSectorEp / IRDA_GETN)
            sb = SectoreS + (EventTroubleSectorSz / IRDA_GETN) - 1
            eb = SectoreE + (EventTroubleSectorSz / IRDA_GETN) - 1
            GetBinDump2(FilePath, SectoreS, SectoreS, 0)
            Select Case inRecord(EventTroubleSectorSp, LG_TROUBLE_EVENT_SZ)
            Case 1
                GetBinDump2(FilePath, SectoreE, eb, LG_TROUBLE_EVENT_SZ)
            Case 2
                GetBinDump2(FilePath, SectoreS + 1, sb, LG_TROUBLE_EVENT_SZ)
            Case 3
            End Select

            'キャリブレーションログセクター
            SectoreS = (CalibrationSectorSp / IRDA_GETN)
            SectoreE = (CalibrationSectorEp / IRDA_GETN)
            sb = SectoreS + (CalibrationSectorSz / IRDA_GETN) - 1
            eb = SectoreE + (CalibrationSectorSz / IRDA_GETN) - 1
            GetBinDump2(FilePath, SectoreS, SectoreS, 0)
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ)
            Case 1
                GetBinDump2(FilePath, SectoreE, eb, LG_CALIBRATION_SZ)
            Case 2
                GetBinDump2(FilePath, SectoreS + 1, sb, LG_CALIBRATION_SZ)
            Case 3
            End Select

            ' A failed sector read throws an IOException, which ends the dump with -9 while
            ' keeping the blocks already written.
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' バイナリーファイル作成
    ''' </summary>
    ''' <param name="FilePath">出力保存先パス</param>
    ''' <param name="sb">開始位置</param>
    ''' <param name="eb">終了位置</param>
    ''' <param name="recsize">レコードサイズ</param>
    ''' <returns>True/False</returns>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer, Optional ByVal recsize As Integer = 0) As Boolean
        m_CommTimeOut = g_Setting.TimeOutA

        Dim i As Long
        Dim loopCount As String
        Dim address As String
        Dim Data(IRDA_GETN - 1) As Byte

        Dim Cmd As String = "EP"
        Dim CmdAction As String = "R"
        Dim result As Integer

        ' loopCount is declared as String, so under Option Strict Off each use converts between
        ' text and number. It counts sectors from sb to eb inclusive.
        loopCount = sb
        Do
            ' The sector number times IRDA_GETN is the byte offset, so each sector lands at its
            ' own flash position in the file.
            i = IRDA_GETN * loopCount
            ' The sector number is sent as its last four uppercase hex digits; for example, sector
            ' 26 becomes "001A".
            address = Right("0000" & Hex(loopCount), 4)
            result = SendStrReceiveBin(Cmd, CmdAction, address, Chr(4), Data, IRDA_GETN)

            ' Errors are signalled by this exception, not by the Boolean result.
            If result <> 0 Then Throw New IOException("Flash sector read failed: " & result)

            Dim strem As New FileStream(FilePath, FileMode.Open)
            Dim bw As New BinaryWriter(strem, Encoding.ASCII)
            bw.Seek(i, SeekOrigin.Begin)
            bw.Write(Data)
            ' Closing the writer after each sector flushes the block before inRecord reopens the
            ' file to inspect it.
            bw.Close()

            ' With a record size, reading goes on only after a block made entirely of data
            ' records; a block containing any empty record is the last one read. With recsize 0,
            ' every sector from sb to eb is read.
            If recsize <> 0 Then
                If inRecord(i, recsize, True) <> 2 Then
                    Exit Do
                End If
            End If

            loopCount += 1
            If loopCount > eb Then
                Exit Do
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' バイナリーファイルのオフセットチェック
    ''' </summary>
    ''' <param name="address">ベースアドレス</param>
    ''' <param name="recsize">レコードの大きさ</param>
    ''' <param name="break">開始位置かを確認 true:終端データの間まで,false:レコードの終端まで確認</param>
    ''' <returns>0 : 未確認 
    '''          1 : 空きレコードのみ 
    '''          2 : データレコードのみ 
    '''          3 : データレコードと空きレコード 
    ''' </returns>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal break As Boolean = False) As Integer
        Dim FilNo As Integer = FreeFile()
        Dim found As Boolean
        Dim terminal As Integer
        Dim ofset As Integer

        FilNo = FreeFile()
        Dim RetStr As Byte()
        ' The block is read back from the dump file, not from the device, so its sector must
        ' already be written there.
        FileOpen(FilNo, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
        RetStr = getFlashDump(FilNo, address, IRDA_GETN)
        FileClose(FilNo)

        ofset = 0
        terminal = 0
        ' Records of recsize bytes are checked from the block start, and a record counts as empty
        ' when every byte is &HFF. If recsize does not divide IRDA_GETN, the Math.Min bound
        ' shortens the last record.
        For h As Integer = 0 To IRDA_GETN - 1 Step recsize
            found = False
            For i As Integer = 0 To Math.Min(recsize, RetStr.Length - h) - 1
                If RetStr(h + i) <> &HFF Then
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                ofset = 1
                ' With break True, scanning stops at the first empty record, so later records are
                ' never examined. With break False it goes on until both kinds have been seen.
                If break Then
                    Exit For
                End If
            Else
                terminal = 1
            End If

            If ofset = 1 And terminal = 1 Then
                Exit For
            End If
        Next

        ' Examples with break True: data, data, empty gives 2*1+1 = 3; an empty first record gives
        ' 1; no empty record gives 2.
        Return terminal * 2 + ofset
    End Function

    ' =====================================================================
    ' 機能：デフォルトログ設定チェック
    '
    ' 戻値：結果コード
    ' 引数：なし
    ' 備考：なし
    ' =====================================================================
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            Dim Ret As Integer

            m_DefaultSet.Write = False

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "UX"
            Dim CmdAction As String = "W"

            Dim CmdData As String = ""
            Dim Data As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), Data, 19)
            If Ret <> 0 Then Return Ret

            If Data.Substring(10, 1) = Chr(6) Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : 最終キャリブレーション項未設定
    ' --------------------------------------------------
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            Dim Ret As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "SO"
            Dim CmdAction As String = "R"
            Dim CmdData As String = ""
            Dim buf As String = ""

            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), buf, 19)
            If Ret <> 0 Then Return Ret

            buf = Mid(buf, 11)
            buf = Mid(buf, 1, Len(buf) - 4)
            Dim datas As String() = Split(buf, ",")

            Dim data As String
            For i As Integer = 1 To SensorCmdCount
                ' Each sensor field is fixed-width: a 12-character yyMMddHHmmss time, then five
                ' characters for the value before calibration and five for the value after, both
                ' converted to Single. A shorter field throws, which returns -9.
                data = datas(i - 1).Substring(0, 12)
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(data)

                data = datas(i - 1).Substring(12, 5)
                m_LastCalibration.Read.Before(i - 1) = CType(data, Single)
                data = datas(i - 1).Substring(17, 5)
                m_LastCalibration.Read.After(i - 1) = CType(data, Single)
            Next

            'ToF 
            data = Mid(datas(SensorCmdCount), 1, 1)
            ' Each of the two fields after the sensors holds two flag characters: the first for
            ' before and the second for after calibration. They fill slots 4 and 5, and "L" sets a
            ' flag.
            m_LastCalibration.Read.BeforeIsLo(4) = IIf(data = "L", True, False)
            data = Mid(datas(SensorCmdCount), 2, 1)
            m_LastCalibration.Read.AfterIsLo(4) = IIf(data = "L", True, False)
            data = Mid(datas(SensorCmdCount + 1), 1, 1)
            m_LastCalibration.Read.BeforeIsLo(5) = IIf(data = "L", True, False)
            data = Mid(datas(SensorCmdCount + 1), 2, 1)
            m_LastCalibration.Read.AfterIsLo(5) = IIf(data = "L", True, False)

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ' --------------------------------------------------
    ' 機能 : 8センサ全ガスデータ読込
    ' --------------------------------------------------
    Public Overrides Function AllGasDataRead() As Integer
        Try
            Dim Ret As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String = "GJ"
            Dim CmdAction As String = "R"
            Dim CmdData As String = ""
            Dim buf As String = ""
            Ret = MakeCmdStrAndSendCmdStr(Cmd, CmdAction, CmdData, Chr(4), buf, 19)
            If Ret <> 0 Then Return Ret
            For i As Integer = 1 To SensorCmdCount
                ' Records are 25 characters, placed 26 apart from index 10; for example, the third
                ' sensor starts at 10 + 2*26 = 62. Counting from 1 with Mid, the name is
                ' characters 1-10, full scale 12-16, the field for both point and digit 17-21, and
                ' the unit 22-25.
                Dim d As String = buf.Substring(10 + (i - 1) * 26, 25)
                ' A record of 25 asterisks marks an empty slot. Every parallel store then gets a
                ' placeholder, such as "---", -101 or EnumTYPE.NONE, so no values from an earlier
                ' read remain.
                If d = "".PadRight(25, "*"c) Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = 0
                    m_SensorType.Read.Type(i - 1) = EnumTYPE.NONE
                Else
                    ' Point is set first because the full scale and digit conversions below take
                    ' it as an argument.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(d, 17, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(d, 1, 10).Trim
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(d, 12, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(d, 17, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = Mid(d, 22, 4).Trim

                    m_name.Read.Data(i - 1) = Mid(d, 1, 10).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(d, 12, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(d, 17, 5), m_Point.Read.Point(i - 1))
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(d, 22, 4).Trim)
                    ' The sensor type comes only from the slot index, and only slots 0 to 5 are
                    ' assigned.
                    Select Case i - 1
                        Case 0
                            m_SensorType.Read.Type(i - 1) = EnumTYPE.H2S
                        Case 1
                            m_SensorType.Read.Type(i - 1) = EnumTYPE.O2
                        Case 2
                            m_SensorType.Read.Type(i - 1) = EnumTYPE.IR
                        Case 3
                            m_SensorType.Read.Type(i - 1) = EnumTYPE.IR
                        Case 4
                            m_SensorType.Read.Type(i - 1) = EnumTYPE.VOC
                        Case 5
                            m_SensorType.Read.Type(i - 1) = EnumTYPE.VOC
                    End Select
                End If
            Next

            ' The two records after the sensors fill slots 4 and 5 of the _l arrays, with j as the
            ' slot index; the m_name, m_FullScale, m_digit and m_unit stores are not touched.
            Dim j As Integer = 4
            For i As Integer = SensorCmdCount + 1 To SensorCmdCount + 2
                Dim d As String = buf.Substring(10 + (i - 1) * 26, 25)
                If d = "".PadRight(25, "*"c) Then
                    m_Point.Read.Point_l(j) = 0
                    m_AllGasData.Read.GasName_l(j) = "---"
                    m_AllGasData.Read.Unit_l(j) = ""
                    m_AllGasData.Read.FullScale_l(j) = -101
                    m_AllGasData.Read.Digit_l(j) = -101
                Else
                    ' Here a name can exist without values: an asterisk full scale keeps the name
                    ' but stores point 0 and the -101 placeholders.
                    If Mid(d, 12, 5) = "*****" Then
                        m_Point.Read.Point_l(j) = 0
                        m_AllGasData.Read.GasName_l(j) = Mid(d, 1, 10).Trim
                        m_AllGasData.Read.FullScale_l(j) = -101
                        m_AllGasData.Read.Digit_l(j) = -101
                        m_AllGasData.Read.Unit_l(j) = ""
                    Else
                        m_Point.Read.Point_l(j) = g_ClsOther.CheckPointPos(Mid(d, 17, 5))
                        m_AllGasData.Read.GasName_l(j) = Mid(d, 1, 10).Trim
                        m_AllGasData.Read.FullScale_l(j) = g_ClsOther.CheckToGasValuePoint(True, Mid(d, 12, 5), m_Point.Read.Point_l(j))
                        m_AllGasData.Read.Digit_l(j) = g_ClsOther.CheckToGasValuePoint(True, Mid(d, 17, 5), m_Point.Read.Point_l(j))
                        m_AllGasData.Read.Unit_l(j) = Mid(d, 22, 4).Trim
                    End If
                End If
                j += 1
            Next


            Return 0

        Catch ex As Exception
            ' This is the only reader that logs the exception message and stack trace before
            ' returning -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9

        End Try

    End Function


End Class
