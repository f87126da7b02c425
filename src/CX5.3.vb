' Implements the CX5 device commands for bump settings, bump execution, live concentration, gas
' definitions, AD values, clock, serial number and flash dump. Nearly every method follows the
' same steps: it sets m_CommTimeOut, sends a two-letter command with "R" or "W" through
' MakeCmdStrAndSendCmdStr, and returns any nonzero status unchanged. It then slices the reply at
' fixed offsets, with the payload starting at index 10, and stores the values in the m_ caches.
' Results are 0 for success, the send status on a send failure, -5 for a rejected or unechoed
' reply and -9 for a caught exception. NowDensityValueRead scales its readings with m_Point, which
' only AllGasDataRead and AllGasDataWrite fill. The flash dump goes from FlashMemoryDumpRead
' through GetBinDump, whose block counter is a string that relies on Option Strict Off for numeric
' arithmetic.
Option Strict Off
Option Explicit On 
Imports System.IO
Imports System.Text
Imports DockingPC2.General

Partial Public Class CX5
    Inherits BaseDevice

    ' CX5 BU      Bump test conditions
    Public Function BumpCondRead() As Integer

        ' Reads the bump conditions with a BU read and snaps the time, threshold and fail-interval
        ' fields to fixed settings before caching them in m_BumpCond. The cache is replaced first,
        ' so a failed call leaves defaults rather than the previous reading.
        Dim t_RetStrings() As String

        Dim t_StrDat As String
        Dim t_CmdText As String
        Dim t_Stat As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_BaseStr As String
        Dim t_IntBuff As Integer

        Try
            'キャッシュクリア
            m_BumpCond = New BaseCommunication.StructureCommandResponse40() 'BaseCommunicationの方は配列ではない

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "BU"
            t_StrOpe = "R"
            t_StrDat = ""
            t_CmdText = ""

            ' The reply comes back in t_CmdText. A nonzero status is final and is returned as it
            ' is, without any parsing.
            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                BumpCondRead = t_Stat
                Exit Function
            End If

            '文字列を取り出し
            t_CmdText = Mid$(t_CmdText, 11)             'ステータスデータ(7byte目から2bytes)まで取り除く
            ' The payload starts after the first ten characters, and dropping the last four leaves
            ' only the comma-separated fields, for instance "2D,1E,5A,1".
            t_CmdText = Mid$(t_CmdText, 1, Len(t_CmdText) - 4)

            '配列に格納
            t_RetStrings = Split(t_CmdText, ",")

            'Bump Time
            t_IntBuff = CInt("&H" & t_RetStrings(0))
            ' The raw bump time is hex and is bucketed by the upper bounds 37, 52 and 75 into 30,
            ' 45 and 60, with 90 for anything larger. For example, "2D" is 45, which is above 37
            ' but within 52, so 45 is stored; "FF" (255) falls through to 90.
            If t_IntBuff <= 37 Then            '18.5s  (実施時間)
                t_IntBuff = 30
            ElseIf t_IntBuff <= 52 Then       '25.5s
                t_IntBuff = 45
            ElseIf t_IntBuff <= 75 Then       '38.0s
                t_IntBuff = 60
            Else
                t_IntBuff = 90
            End If
            m_BumpCond.BumpTime = t_IntBuff

            'ThresHold value
            t_IntBuff = CInt("&H" & t_RetStrings(1))
            ' Threshold buckets use strict less-than: below 15 gives 10, below 25 gives 20, and so
            ' on, up to 50 for 45 and above. For example, "1E" (30) is not below 25 but is below
            ' 35, so 30 is cached.
            If t_IntBuff < 15 Then           '0.5%
                t_IntBuff = 10
            ElseIf t_IntBuff < 25 Then       '1.5%
                t_IntBuff = 20
            ElseIf t_IntBuff < 35 Then       '2.5%
                t_IntBuff = 30
            ElseIf t_IntBuff < 45 Then       '3.5%
                t_IntBuff = 40
            Else
                t_IntBuff = 50
            End If
            m_BumpCond.threshold = t_IntBuff

            'Bump failure interval時間
            t_IntBuff = CInt("&H" & t_RetStrings(2))
            ' The fail interval snaps to 60, 90 or 120. For example, "5A" (90) is not below 75 but
            ' is below 105, so 90 is stored, while 105 or more yields 120.
            If t_IntBuff < 75 Then           '45min
                t_IntBuff = 60
            ElseIf t_IntBuff < 105 Then       '90min
                t_IntBuff = 90
            Else
                t_IntBuff = 120
            End If
            m_BumpCond.BumpFailCalTime = t_IntBuff

            'Bump Fail calibration
            m_BumpCond.BumpFailCal = CInt(t_RetStrings(3))

            BumpCondRead = 0

        Catch ex As Exception

            ' Any exception ends up here as -9, for example when fewer than four fields make
            ' t_RetStrings(3) out of range or when a non-hex field fails CInt.
            BumpCondRead = -9

        End Try

    End Function

    ' CX5 BU      Bump test conditions
    'Sondeは別メソッドBumpFuncWrite
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, _
                                ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer

        ' Writes the four bump conditions with a BU write and caches what the device echoes back,
        ' not the arguments. Values are sent as given, with no bucketing. There is no Try block,
        ' so a slicing or parsing failure reaches the caller as an exception instead of -9.
        Dim t_RetStrings() As String
        Dim t_StrDat As String, t_Index As Integer
        Dim t_CmdText As String
        Dim t_Stat As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_BaseStr As String, t_IntBuff As Integer

        'タイムアウト時間の設定
        m_CommTimeOut = g_Setting.TimeOutA
        t_StrCmd = "BU"
        t_StrOpe = "W"
        t_StrDat = ""
        t_CmdText = ""

        ' Each of the first three values is sent as exactly two hex digits, so 45 becomes "2D" and
        ' 5 becomes "05". Values above 255 keep only their low two digits, so 300 ("12C") is sent
        ' as "2C".
        t_StrDat = Right$("00" & Hex(BumpTime), 2)                          'Bump Time
        t_StrDat = t_StrDat & "," & Right$("00" & Hex(threshold), 2)        'ThresHold
        t_StrDat = t_StrDat & "," & Right$("00" & Hex(BumpFailCalTime), 2)  'Bump Fail Calインターバル
        ' The fail-calibration value is appended in decimal, so the arguments (45, 30, 90, 1) give
        ' the data "2D,1E,5A,1".
        t_StrDat = t_StrDat & "," & BumpFailCal

        ' The command is resent until the reply repeats the sent data starting at index 10.
        ' t_Index starts at 1, and a mismatch returns -5 once t_Index exceeds MaxRetry, so with
        ' MaxRetry = 3 the command goes out at most four times. A nonzero send status leaves the
        ' loop at once.
        t_Index = 1
        Do
            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)
            If t_Stat <> 0 Then Return t_Stat
            If t_StrDat = t_CmdText.Substring(10, t_StrDat.Length) Then
                Exit Do
            Else
                If t_Index > g_Setting.MaxRetry Then Return -5
                t_Index += 1
            End If
        Loop

        '文字列を取り出し
        t_CmdText = Mid$(t_CmdText, 11)             'ステータスデータ(7byte目から2byte)まで取り除く
        t_CmdText = Mid$(t_CmdText, 1, Len(t_CmdText) - 4)

        '配列に格納
        t_RetStrings = Split(t_CmdText, ",")

        ' The echoed fields are parsed back from hex, so the cache holds the device's own values;
        ' with the example above, BumpTime becomes 45.
        m_BumpCond.BumpTime = CInt("&H" & t_RetStrings(0))          'Bump Time
        m_BumpCond.threshold = CInt("&H" & t_RetStrings(1))         'ThresHold
        m_BumpCond.BumpFailCalTime = CInt("&H" & t_RetStrings(2))   'Bump Fail Calインターバル
        m_BumpCond.BumpFailCal = CInt(t_RetStrings(3))
        Return 0

    End Function

    'CX5 BV      Bump function read write
    Public Overrides Function BumpFuncRead() As Integer

        ' Reads the bump function setting with a BV read. The single character at reply index 10
        ' is parsed as one hex digit and cached in m_BumpFunc.Read. The cache is zeroed first, so
        ' 0 remains after a failed call.
        Dim t_CmdText As String
        Dim t_Stat As Integer
        Dim t_StrCmd, t_StrOpe As String

        Try

            'キャッシュクリア
            m_BumpFunc.Read = 0

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "BV"
            t_StrOpe = "R"

            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, "", Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                BumpFuncRead = t_Stat
                Exit Function
            End If

            'キャッシュに保持
            m_BumpFunc.Read = CInt("&H" & t_CmdText.Substring(10, 1))

            BumpFuncRead = 0

        Catch ex As Exception

            BumpFuncRead = -9

        End Try

    End Function


    'CX5 BV(書き込み)
    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer

        ' Sends dat in hex without padding, so 10 goes out as "A". It caches the one hex digit the
        ' device echoes at index 10, so the cache reflects the device and not the argument. The
        ' cache is not cleared beforehand, so a failed call keeps the earlier value.
        Dim t_CmdText As String
        Dim t_Stat As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        Try

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "BV"
            t_StrOpe = "W"
            t_StrDat = Hex(dat)
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                BumpFuncWrite = t_Stat
                Exit Function
            End If

            'キャッシュに保持
            m_BumpFunc.Read = CInt("&H" & t_CmdText.Substring(10, 1))

            BumpFuncWrite = 0

        Catch ex As Exception

            BumpFuncWrite = -9

        End Try

    End Function


    'CX5 D1     Bump Exec.  ※抽象メソッドのため、必ず実装が必要
    '                     この項目は、発報濃度とバンプ実施日時が対象
    Public Overrides Function BumpExec() As Integer

        ' Starts a bump with a D1 write that carries no data, then parses per-sensor results for
        ' indices 0 to SensorCmdCount - 1 into m_BumpResult.Read. Errors are logged to the
        ' application log and reported as -9.
        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim t_DispIndex As Integer
        Dim t_StrCmd, t_StrOpe, t_StrCount As String
        Dim t_StrDat As String
        Dim idx As Integer

        Try

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "D1"
            t_StrOpe = "W"
            t_StrDat = ""
            t_CmdText = ""

            ' The reply is read at fixed positions. Judge digits sit one per sensor from index 10.
            ' Each sensor's five-character result and test values are at 16 + 12·i and 22 + 12·i,
            ' so sensor i = 1 reads its judge at 11, result at 28 and test at 34. Every sensor
            ' takes its execution time from the same twelve characters at index 76.
            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                BumpExec = t_Stat
                Exit Function
            End If

            '発報濃度の取り出し

            For t_DispIndex = 1 To SensorCmdCount

                'ジャッジデータの識別
                m_BumpResult.Read.judge(t_DispIndex - 1) = CInt(t_CmdText.Substring(10 + (t_DispIndex - 1), 1))
                'バンプ結果の取り出し
                m_BumpResult.Read.result(t_DispIndex - 1) = CSngComma(t_CmdText.Substring(16 + (t_DispIndex - 1) * 12, 5))
                'バンプテスト濃度の取り出し
                m_BumpResult.Read.test(t_DispIndex - 1) = CSngComma(t_CmdText.Substring(22 + (t_DispIndex - 1) * 12, 5))

                'バンプ実施日時の取り出し
                m_BumpResult.Read.execDate(t_DispIndex - 1) = yyMMddHHmmss2DateTime(t_CmdText.Substring(76, 12))

            Next

            BumpExec = 0

        Catch ex As Exception
            ' The message and stack trace are logged in RELEASE mode. A reply shorter than 88
            ' characters makes the date Substring throw and lands here.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            BumpExec = -9

        End Try


    End Function

    'DN		Density now read
    Public Overrides Function NowDensityValueRead() As Integer

        ' Reads current concentrations with a DN read and caches one value per sensor in
        ' m_NowDensityValue. Each value is scaled with the decimal position in m_Point.Read.Point,
        ' so AllGasDataRead or AllGasDataWrite must run first for the point to match the sensor.
        Dim t_CmdText As String
        Dim t_Stat As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        '測定値ステータス取り出しに使うカウンタ
        Dim t_StrDatas() As String
        Dim SensorCounter As Integer

        Dim t_StrBuf As String

        Dim cnt As Integer

        Try

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "DN"
            t_StrOpe = "R"
            t_StrDat = ""
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                NowDensityValueRead = t_Stat
                Exit Function
            End If

            ' A reply whose data starts with Chr(6) carries no readings and is reported as -5.
            ' Otherwise the fields are sliced out in the same way as in the other reads.
            If t_CmdText.Substring(10, 1) <> Chr(6) Then
                '文字列を取り出し
                t_CmdText = Mid$(t_CmdText, 11)             'ステータスデータ(10byte目から)まで取り除く
                t_CmdText = Mid$(t_CmdText, 1, Len(t_CmdText) - 4)

                '配列に格納
                t_StrDatas = Split(t_CmdText, ",")

                'キャッシュに保持
                For SensorCounter = 1 To SensorCmdCount

                    ' Fields are taken in order, one per sensor, so a reply with fewer fields than
                    ' SensorCmdCount raises an out-of-range error and returns -9.
                    t_StrBuf = t_StrDatas(SensorCounter - 1)
                    '"*****"の場合の処理を追加
                    If t_StrBuf <> "*****" Then
                        m_NowDensityValue.Read.SensorValue(SensorCounter - 1) = g_ClsOther.CheckToGasValuePoint(True, t_StrBuf, m_Point.Read.Point(SensorCounter - 1))
                    Else
                        ' Five asterisks mean the field has no numeric reading, so the fixed value
                        ' 56797 is cached in place of a conversion.
                        m_NowDensityValue.Read.SensorValue(SensorCounter - 1) = 56797
                    End If

                Next
            Else
                Return -5
            End If

            NowDensityValueRead = 0

        Catch ex As Exception

            NowDensityValueRead = -9

        End Try

    End Function


    '■特殊コマンド メソッド一覧
    '	「DW」       EEPROM write enable
    Public Function EEPROMWrite() As Integer

        ' Sends a DW write with no data. Success depends only on the send status, and nothing from
        ' the reply is kept.
        Dim t_CmdText As String
        Dim t_Stat As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        Try

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "DW"
            t_StrOpe = "W"
            t_StrDat = ""
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                EEPROMWrite = t_Stat
                Exit Function
            End If

            EEPROMWrite = 0

        Catch ex As Exception

            EEPROMWrite = -9

        End Try

    End Function

    '   特殊コマンド FLASH Memory Dump Read
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer

        ' Copies flash areas into the file at FilePath, block by block, through GetBinDump. The
        ' areas are, in order: power, ten consecutive alarm-trend windows, interval, event alarm,
        ' event trouble and calibration. The first failing block's status is returned immediately,
        ' leaving the later areas unread.
        Dim t_Stat, t_SPAddr, t_EPAddr As Integer
        Dim SectorHead, SectorTail As Integer
        Dim LoopCount As Long

        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
        Try
            ' Byte addresses become block numbers by dividing by IRDA_GETN. Under Option Strict
            ' Off the Double result is rounded back to Integer, so exact mapping needs addresses
            ' that are whole multiples of IRDA_GETN. The end block is start + size / IRDA_GETN -
            ' 1, inclusive; for instance, with IRDA_GETN of 256, an area at 4096 of 1024 bytes
            ' covers blocks 16 to 19.
            SectorHead = PowerSectorSp / IRDA_GETN
            t_SPAddr = SectorHead
            t_EPAddr = SectorHead + PowerSectorSz / IRDA_GETN - 1
            t_Stat = GetBinDump(FilePath, t_SPAddr, t_EPAddr)
            If t_Stat <> 0 Then Return t_Stat

            'アラームトレンドの取り込み
            LoopCount = 1
            ' The alarm trend is read as ten back-to-back windows of AlarmTrendSectorSz bytes.
            ' LoopCount starts at 1 and the loop exits after the tenth dump, and each window
            ' begins at the block after the previous window's end.
            SectorHead = AlarmTrendSectorSp / IRDA_GETN
            Do
                t_SPAddr = SectorHead
                t_EPAddr = SectorHead + AlarmTrendSectorSz / IRDA_GETN - 1
                Dim hbo As Integer = SectorHead + AlarmTrendSectorSz / IRDA_GETN / 2
                t_Stat = GetBinDump(FilePath, t_SPAddr, t_EPAddr)
                If t_Stat <> 0 Then Return t_Stat
                LoopCount += 1
                If LoopCount > 10 Then
                    Exit Do
                End If
                SectorHead = t_EPAddr + 1
            Loop

            SectorHead = IntervalSectorSp / IRDA_GETN
            t_SPAddr = SectorHead
            ' The interval range runs from IntervalSectorSp through the end of the sector that
            ' starts at IntervalSectorEp, which is why the block count is (Ep + Sz - Sp) /
            ' IRDA_GETN.
            t_EPAddr = SectorHead + (IntervalSectorEp + IntervalSectorSz - IntervalSectorSp) / IRDA_GETN - 1
            t_Stat = GetBinDump(FilePath, t_SPAddr, t_EPAddr)
            If t_Stat <> 0 Then Return t_Stat

            SectorHead = EventAlarmSectorSp / IRDA_GETN
            t_SPAddr = SectorHead
            t_EPAddr = SectorHead + EventAlarmSectorSz / IRDA_GETN - 1
            t_Stat = GetBinDump(FilePath, t_SPAddr, t_EPAddr)
            If t_Stat <> 0 Then Return t_Stat

            SectorHead = EventTroubleSectorSp / IRDA_GETN
            t_SPAddr = SectorHead
            t_EPAddr = SectorHead + EventTroubleSectorSz / IRDA_GETN - 1
            t_Stat = GetBinDump(FilePath, t_SPAddr, t_EPAddr)
            If t_Stat <> 0 Then Return t_Stat

            SectorHead = CalibrationSectorSp / IRDA_GETN
            t_SPAddr = SectorHead
            t_EPAddr = SectorHead + CalibrationSectorSz / IRDA_GETN - 1
            t_Stat = GetBinDump(FilePath, t_SPAddr, t_EPAddr)
            If t_Stat <> 0 Then Return t_Stat

            Return 0

        Catch ex As Exception

            Return -9

        End Try

    End Function

    ''' <summary>
    ''' Requests blocks sb through eb inclusive with EP reads and writes each received block into
    ''' FilePath at byte offset block × IRDA_GETN. The exit test comes after the send, so block sb
    ''' is read even when eb is below sb. Exceptions are not caught here; FlashMemoryDumpRead turns
    ''' them into -9.
    ''' </summary>
    Private Function GetBinDump(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer) As Integer

        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim ConvertVal As String
        Dim Sunchi As Long
        ' The buffer holds one block, and IRDA_GETN is the same count passed to SendStrReceiveBin.
        Dim t_StrBin(IRDA_GETN - 1) As Byte
        Dim t_StrCnt As String
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
        'タイムアウト時間の設定
        m_CommTimeOut = g_Setting.TimeOutA

        t_StrCmd = "EP"
        t_StrOpe = "R"
        ' The block counter is kept as a String. Under Option Strict Off, CDbl, Hex, + 1 and > eb
        ' all convert it to a number, so "9" + 1 becomes 10 and not "91".
        t_StrCnt = sb


        Do

            Sunchi = IRDA_GETN * CDbl(t_StrCnt)
            ' The block number is sent as four hex digits, so block 300 goes out as "012C".
            t_StrDat = Microsoft.VisualBasic.Right$("0000" & Hex(t_StrCnt), 4)
            t_Stat = SendStrReceiveBin(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_StrBin, IRDA_GETN)

            If t_Stat <> 0 Then
                Return t_Stat
            End If

            Dim fs As FileStream
            Dim bw As BinaryWriter

            ' FileMode.Open requires the file to exist already. Each block opens the file, seeks
            ' to its offset, writes and closes it again before the next request.
            fs = New FileStream(FilePath, FileMode.Open)
            bw = New BinaryWriter(fs, System.Text.Encoding.ASCII)
            bw.Seek(Sunchi, SeekOrigin.Begin)
            bw.Write(t_StrBin)
            bw.Close()

            t_StrCnt = t_StrCnt + 1
            If t_StrCnt > eb Then
                Exit Do
            End If

        Loop

        GetBinDump = 0

    End Function


    'GJ 全てのガスデータ
    Public Overrides Function AllGasDataRead() As Integer

        ' Reads gas definitions with a GJ read and fills the parallel caches m_AllGasData, m_name,
        ' m_FullScale, m_digit, m_unit, m_SensorType and m_Point for SensorCmdCount + 1 channels.
        ' Errors are logged and return -9.
        Dim t_StrDats() As String
        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim t_DispIndex As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        Dim t_RetBuff As String

        Try
            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "GJ"
            t_StrOpe = "R"
            t_StrDat = ""
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                AllGasDataRead = t_Stat
                Exit Function
            End If

            For t_DispIndex = 1 To SensorCmdCount + 1

                ' Records are 25 characters long on a 26-character stride from index 10, so
                ' channel 1 starts at 36. Within a record (1-based Mid positions), the name is at
                ' 1-10, the full scale at 12-16, the digit field at 17-21 and the unit at 22-25.
                t_RetBuff = t_CmdText.Substring(10 + (t_DispIndex - 1) * 26, 25)
                ' A record of 25 asterisks marks an empty channel. It gets placeholder values: the
                ' name "---", -101 for full scale and digit, unit code 0 and sensor type 16.
                If t_RetBuff = "".PadRight(25, "*"c) Then
                    m_Point.Read.Point(t_DispIndex - 1) = 0
                    m_AllGasData.Read.GasName(t_DispIndex - 1) = "---"
                    m_AllGasData.Read.Unit(t_DispIndex - 1) = ""

                    m_AllGasData.Read.FullScale(t_DispIndex - 1) = -101F
                    m_AllGasData.Read.Digit(t_DispIndex - 1) = -101F

                    m_name.Read.Data(t_DispIndex - 1) = "---"
                    m_FullScale.Read.Data(t_DispIndex - 1) = -101F
                    m_digit.Read.Data(t_DispIndex - 1) = -101F
                    m_unit.Read.Data(t_DispIndex - 1) = 0
                    m_SensorType.Read.Type(t_DispIndex - 1) = 16

                Else

                    '不定小数点対応 for Point
                    m_Point.Read.Point(t_DispIndex - 1) = g_ClsOther.CheckPointPos(Mid(t_RetBuff, 17, 5))

                    'キャッシュに保持
                    m_AllGasData.Read.GasName(t_DispIndex - 1) = Mid(t_RetBuff, 1, 10).Trim

                    ' m_Point for this channel was set just above from the digit field through
                    ' CheckPointPos. Every CheckToGasValuePoint call here depends on it, so that
                    ' assignment must stay first.
                    m_AllGasData.Read.FullScale(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_RetBuff, 12, 5), m_Point.Read.Point(t_DispIndex - 1))
                    m_AllGasData.Read.Digit(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_RetBuff, 17, 5), m_Point.Read.Point(t_DispIndex - 1))

                    m_AllGasData.Read.Unit(t_DispIndex - 1) = Mid(t_RetBuff, 22, 4).Trim

                    m_name.Read.Data(t_DispIndex - 1) = Mid(t_RetBuff, 1, 10).Trim
                    m_FullScale.Read.Data(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_RetBuff, 12, 5), m_Point.Read.Point(t_DispIndex - 1))
                    m_digit.Read.Data(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_RetBuff, 17, 5), m_Point.Read.Point(t_DispIndex - 1))
                    m_unit.Read.Data(t_DispIndex - 1) = g_ClsOther.StrUnitCode(Mid(t_RetBuff, 22, 4).Trim)

                    ' The sensor type depends only on the channel index: 0 and 2 get 2, and 1 gets
                    ' 1. Higher channels keep whatever their array slot already held.
                    Select Case t_DispIndex - 1
                        Case 0
                            m_SensorType.Read.Type(t_DispIndex - 1) = 2
                        Case 1
                            m_SensorType.Read.Type(t_DispIndex - 1) = 1
                        Case 2
                            m_SensorType.Read.Type(t_DispIndex - 1) = 2
                    End Select
                End If

            Next

            AllGasDataRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            AllGasDataRead = -9

        End Try


    End Function


    '上位装置ID (included in UNIT class)
    'IW      Initialize wait time read / write
    'IZ      ID No. read / write
    'VR, VX  ROM version read / write
    'VS      Software version read /write

    'PC -> DOCKING
    'GJ      The whole gas data write
    Public Overloads Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, _
                                    ByVal fullscale() As String, ByVal digit() As String) As Integer

        ' Builds a GJ write from four parallel arrays, sends it, and parses the echoed records
        ' exactly as AllGasDataRead does, so the caches show what the device holds. unit,
        ' fullscale and digit are indexed within gas's bounds, so each must be at least as long as
        ' gas.
        Dim t_StrDats() As String
        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim t_DispIndex As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        Dim t_RetBuff As String
        Dim t_TestValue As String
        Dim pre As String
        Dim c As Integer
        Dim i As Integer

        Try

            '作業用配列設定
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1 + 1)
            ' These ReDims have no Preserve, so the arrays are reallocated with SensorCmdCount + 1
            ' entries and their earlier values are discarded before the reply refills them.
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1 + 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1 + 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1 + 1)

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "GJ"
            t_StrOpe = "W"
            t_StrDat = ""
            t_CmdText = ""
            pre = ""

            ' Each record is the name padded to 10, then "*" only when that padded name is ten
            ' asterisks and a space otherwise, then full scale and digit right-aligned in 5 and
            ' the unit padded to 4, for 25 characters in all. For example, "CH4", "100", "1",
            ' "%LEL" gives "CH4" plus eight spaces, then "  100", "    1" and "%LEL". Padding
            ' never truncates, so longer inputs shift later fields.
            For c = 0 To gas.GetUpperBound(0)
                'データフィールドの作成
                t_StrDat = t_StrDat & pre & gas(c).PadRight(10) & IIf(gas(c).PadRight(10) = "**********", "*", " ")
                t_StrDat = t_StrDat & fullscale(c).PadLeft(5)
                t_StrDat = t_StrDat & digit(c).PadLeft(5)
                t_StrDat = t_StrDat & unit(c).PadRight(4)
                ' The separator is empty for the first record, so every later record is preceded
                ' by a comma.
                pre = ","
            Next

            t_RetBuff = ""
            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_RetBuff, 19)

            If t_Stat <> 0 Then
                AllGasDataWrite = t_Stat
                Exit Function
            End If

            For t_DispIndex = 1 To SensorCmdCount + 1

                ' The reply uses the same 26-character stride as the data that was sent, so the
                ' record for channel t_DispIndex starts at 10 + 26 × (t_DispIndex - 1).
                t_TestValue = t_RetBuff.Substring(10 + (t_DispIndex - 1) * 26, 25)
                If t_TestValue = "".PadRight(25, "*"c) Then
                    m_Point.Read.Point(t_DispIndex - 1) = 0
                    m_AllGasData.Read.GasName(t_DispIndex - 1) = "---"
                    m_AllGasData.Read.Unit(t_DispIndex - 1) = ""

                    m_AllGasData.Read.FullScale(t_DispIndex - 1) = -101.0F
                    m_AllGasData.Read.Digit(t_DispIndex - 1) = -101.0F

                    m_name.Read.Data(t_DispIndex - 1) = "---"
                    m_FullScale.Read.Data(t_DispIndex - 1) = -101.0F
                    m_digit.Read.Data(t_DispIndex - 1) = -101.0F
                    m_unit.Read.Data(t_DispIndex - 1) = 0
                    m_SensorType.Read.Type(t_DispIndex - 1) = 16

                Else
                    '不定小数点対応 for Point
                    m_Point.Read.Point(t_DispIndex - 1) = g_ClsOther.CheckPointPos(Mid(t_TestValue, 17, 5))

                    'キャッシュに保持
                    m_AllGasData.Read.GasName(t_DispIndex - 1) = Mid(t_TestValue, 1, 10).Trim

                    m_AllGasData.Read.FullScale(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_TestValue, 12, 5), m_Point.Read.Point(t_DispIndex - 1))
                    m_AllGasData.Read.Digit(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_TestValue, 17, 5), m_Point.Read.Point(t_DispIndex - 1))

                    m_AllGasData.Read.Unit(t_DispIndex - 1) = Mid(t_TestValue, 22, 4).Trim

                    m_name.Read.Data(t_DispIndex - 1) = Mid(t_TestValue, 1, 10).Trim
                    m_FullScale.Read.Data(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_TestValue, 12, 5), m_Point.Read.Point(t_DispIndex - 1))
                    m_digit.Read.Data(t_DispIndex - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(t_TestValue, 17, 5), m_Point.Read.Point(t_DispIndex - 1))
                    m_unit.Read.Data(t_DispIndex - 1) = g_ClsOther.StrUnitCode(Mid(t_TestValue, 22, 4).Trim)
                    ' Here only channels 0 and 1 are given a sensor type, 2 and 1 respectively;
                    ' any other channel keeps its existing entry.
                    Select Case t_DispIndex - 1
                        Case 0
                            m_SensorType.Read.Type(t_DispIndex - 1) = 2
                        Case 1
                            m_SensorType.Read.Type(t_DispIndex - 1) = 1

                    End Select
                End If

            Next

            AllGasDataWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            AllGasDataWrite = -9

        End Try

    End Function

    '＊＊DUMMY pc-> docking gas data write orverload
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, _
                                              ByVal fullscale() As String, ByVal digit() As String, _
                                              ByVal gas_l() As String, ByVal unit_l() As String, _
                                              ByVal fullscale_l() As String, ByVal digit_l() As String) As Integer

    End Function


    '   AA      ADC Output.2
    'CX1-4 AG
    Public Overrides Function ADValueRead() As Integer

        ' Sends an HA read and caches exactly six comma-separated hex values in
        ' m_ADValue.Read.Ch(0 to 5), so "0FA0" becomes 4000. Fewer than six fields, or a field
        ' that is not hex, ends in -9.
        Dim t_StrDatas() As String
        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim t_DispIndex As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        Try

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "HA"
            t_StrOpe = "R"
            t_StrDat = ""
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                ADValueRead = t_Stat
                Exit Function
            End If

            '文字列を取り出し
            t_CmdText = Mid$(t_CmdText, 11)             'ステータスデータ(10byte目から)まで取り除く
            t_CmdText = Mid$(t_CmdText, 1, Len(t_CmdText) - 4)

            '配列に格納
            t_StrDatas = Split(t_CmdText, ",")

            'キャッシュに保持
            For t_DispIndex = 0 To 5
                m_ADValue.Read.Ch(t_DispIndex) = CInt("&H" & t_StrDatas(t_DispIndex))
            Next

            ADValueRead = 0

        Catch ex As Exception

            ADValueRead = -9

        End Try

    End Function

    '■シャープアロー メソッド一覧

    '   時刻
    'CX5-4
    Public Overrides Function DateTimeRead() As Integer

        ' Reads the clock with an HC read and converts the twelve yyMMddHHmmss characters at reply
        ' index 10 through yyMMddHHmmss2DateTime. m_DateTime.Read is set to a fixed default first,
        ' and that default stays if the call fails.
        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String
        Dim buff As String

        Try

            'キャッシュクリア
            m_DateTime.Read = New DateTime(2000, 4, 1, 0, 0, 0)

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "HC"
            t_StrOpe = "R"
            t_StrDat = ""
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                DateTimeRead = t_Stat
                Exit Function
            End If

            buff = t_CmdText.Substring(10, 12)

            m_DateTime.Read = yyMMddHHmmss2DateTime(buff)

            DateTimeRead = 0

        Catch ex As Exception

            DateTimeRead = -9

        End Try


    End Function


    ''' <summary>
    ''' Sends dateTimeData as yyMMddHHmmss, so a time of 13:05:09 ends the data with "130509". The
    ''' device's echoed time is stored in m_DateTime.Read, while m_DateTime.Write is only reset to
    ''' the default DateTime.
    ''' </summary>
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As DateTime) As Integer

        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String
        Dim buff As String

        Try

            'キャッシュクリア
            m_DateTime.Write = New DateTime()

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "HC"
            t_StrOpe = "W"
            t_StrDat = Format(dateTimeData, "yyMMddHHmmss")
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                DateTimeWrite = t_Stat
                Exit Function
            End If

            buff = t_CmdText.Substring(10, 12)

            m_DateTime.Read = yyMMddHHmmss2DateTime(buff)

            DateTimeWrite = 0

        Catch ex As Exception

            DateTimeWrite = -9

        End Try


    End Function

    'ご使用号機の製造番号を読み/書き込む
    'CX1-4 HN      Manufacture number read / write
    Public Overrides Function ManufactureNumberRead() As Integer

        ' Reads the serial number with an HN read and caches the 20 characters at reply index 10
        ' without trimming, so trailing pad spaces remain. The cache is set to Nothing first, so a
        ' failed call leaves no earlier number behind.
        Dim t_CmdText As String
        Dim t_Stat As Integer
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        Try

            'キャッシュクリア
            m_ManufactureNumber.Read = Nothing

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "HN"
            t_StrOpe = "R"
            t_StrDat = ""
            t_CmdText = ""

            t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)

            If t_Stat <> 0 Then
                ManufactureNumberRead = t_Stat
                Exit Function
            End If

            'キャッシュに保持
            m_ManufactureNumber.Read = t_CmdText.Substring(10, 20)

            ManufactureNumberRead = 0

        Catch ex As Exception

            ManufactureNumberRead = -9

        End Try


    End Function

    ''' <summary>
    ''' Pads sno to 20 characters, and longer values are sent whole. The HN write repeats until the
    ''' reply echoes the data, returning -5 once idx exceeds MaxRetry on a mismatch, so with
    ''' MaxRetry = 3 it is sent at most four times. The echoed 20 characters are then cached just as
    ''' a read would cache them.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer

        Dim t_Stat As Integer
        Dim t_CmdText As String
        Dim t_StrCmd, t_StrOpe As String
        Dim t_StrDat As String

        Dim idx As Integer

        Try

            'タイムアウト時間の設定
            m_CommTimeOut = g_Setting.TimeOutA

            t_StrCmd = "HN"
            t_StrOpe = "W"
            t_StrDat = sno.PadRight(20)

            t_CmdText = ""
            idx = 1
            Do
                t_Stat = MakeCmdStrAndSendCmdStr(t_StrCmd, t_StrOpe, t_StrDat, Chr(4), t_CmdText, 19)
                If t_Stat <> 0 Then Return t_Stat
                If t_StrDat = t_CmdText.Substring(10, t_StrDat.Length) Then
                    Exit Do
                Else
                    If idx > g_Setting.MaxRetry Then Return -5
                    idx += 1
                End If
            Loop

            'キャッシュに保持
            m_ManufactureNumber.Read = t_CmdText.Substring(10, 20)

            Return 0

        Catch ex As Exception

            Return -9

        End Try

    End Function


End Class
