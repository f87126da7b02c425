' Parses tab-separated test logs into records and stores each finished record as one row of the
' USB table. It also probes a networked device over TCP with a framed protocol. ReadLog reads the
' file line by line and builds up fields from labeled lines. An unlabeled line closes the record,
' and if a verdict was found ReadLog hands the record to InsertData, which writes it in its own
' transaction unless a row with the same serial, time and item already exists. PingBRAVANIA pings
' the host first, then connects on port 49152 and sends frames built with CalcSum through
' SendCommand, reading the payload with GetCmdData. When it opens its own connection it also
' stores a 20-character ID in g_tmpSno.
Imports System.IO
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Management
Imports JRO
Imports DockingPC2.General

Public Module mdlSMUSBVIEW
    Friend g_Drive As String
    Friend g_isCancel As Boolean
    ''' <summary>
    ''' Set only by PingBRAVANIA, and only when it created the socket itself and the ID query got an
    ''' answer; otherwise it keeps its earlier value.
    ''' </summary>
    Friend g_tmpSno As String

    'RS232C用定数
    Friend Const STX As Char = ChrW(&H2)                                                   'コントロールコード
    ''' <summary>
    ''' A frame runs STX, "0000", command text, ETX, then two hex checksum digits and EOT. The
    ''' checksum covers everything from STX through ETX, and SendCommand stops reading when EOT
    ''' arrives.
    ''' </summary>
    Friend Const ETX As Char = ChrW(&H3)                                                   'コントロールコード
    Friend Const ETB As Char = ChrW(&H17)                                                  'コントロールコード
    Friend Const EOT As Char = ChrW(&H4)                                                   'コントロールコード
    Friend Const ACK As Char = ChrW(&H6)                                                   'ACK確認コード
    Friend Const NAK As Char = ChrW(&H15)                                                  'NAK確認コード
    Friend Const CR As Char = ControlChars.Cr                                               '改行コード
    Friend Const SUBS As Char = ChrW(&H1A)                                                 'CTRL-Z
    ''' <summary>
    ''' PingBRAVANIA replaces PingSuccess with NotBravania or IsBravania before returning, so callers only see
    ''' PingSuccess through PingBravaniaMsg.
    ''' </summary>
    Public Enum PingBravaniaStatus
        ''' <summary>
        ''' PingBRAVANIA starts from None, but every outcome of its ping step overwrites it, so None
        ''' is not what it returns.
        ''' </summary>
        None
        IsBravania
        NotBravania
        PingSuccess
        Unreachable
        Timeout
        UnknownError
        SystemError
    End Enum

    ''' <summary>
    ''' Each of the seven control characters becomes a bracketed name so logged frames stay
    ''' readable. CR and every other character pass through unchanged. A Nothing argument throws,
    ''' since Replace is an instance call here.
    ''' </summary>
    Friend Function ReplaceEscStr(ByVal buf As String) As String
        '機能   ：制御コードを文字に変換する
        '返り値 ：変換後の文字列
        '引数   ：buf - 変換対象文字列
        '備考   ：無し
        buf = buf.Replace(STX, "[STX]")
        buf = buf.Replace(ETX, "[ETX]")
        buf = buf.Replace(ETB, "[ETB]")
        buf = buf.Replace(EOT, "[EOT]")
        buf = buf.Replace(ACK, "[ACK]")
        buf = buf.Replace(NAK, "[NAK]")
        buf = buf.Replace(SUBS, "[SUB]")
        Return buf

    End Function

    ''' <summary>
    ''' Labels sit in the first tab field and are padded with spaces to a fixed width before the
    ''' colon, so a label matches only with that exact spacing. Labeled lines fill the fields of the
    ''' current record, and a MODEL line clears them all. A line with no tab ends the record: it
    ''' pads the columns to the six sensor slots InsertData expects, then inserts if a verdict
    ''' exists. An exception is logged and ends reading the file, but records inserted before it
    ''' stay committed.
    ''' </summary>
    Sub ReadLog(ByVal Drv As String, ByVal FileName As String)
        Dim Md As String = ""                                                                   '//リードデータ
        Dim Sno As String = ""
        Dim Td As String
        Dim Sl As String
        Dim sid As String
        Dim uid As String
        Dim fp As StreamReader
        Dim Lin As String
        Dim sta As String()
        Dim buf As String
        Dim strPnF As String
        Dim It As String
        Dim sValue As String()
        Dim gas As String
        Dim con As String
        Dim bb As String
        Dim rs As String
        Dim bc As String
        Dim blen As Int16
        Dim i As Integer
        ' Mid is 1-based, so this takes characters 8 through 18 of the file name, or fewer if the
        ' name is shorter. InsertData stores it as SERIALSM.
        Dim pnflen As String = Mid(FileName, 8, 11)

        Td = ""
        sid = ""
        uid = ""
        It = ""
        gas = ""
        con = ""
        bb = ""
        rs = ""
        bc = ""
        strPnF = ""
        sta = Nothing
        ' Dir returns an empty string for a missing path, so a missing file is skipped without any
        ' log entry. Drv is joined directly to the name, so it needs its own trailing separator.
        If Dir(Drv & FileName) <> "" Then
            ' Encoding.Default is the system ANSI code page, not UTF-8.
            fp = New StreamReader(Drv & FileName, System.Text.Encoding.Default)
            Try


                ' Read Data By Line --------------------------------------
                Lin = fp.ReadLine()                               '1行読み込み
                Do While Not Lin Is Nothing
                    sValue = Split(Lin, ControlChars.Tab)

                    ' A line with a single field, blank lines included, falls to the Else branch
                    ' and acts as the record terminator.
                    If sValue.Length > 1 Then
                        Select Case UCase(sValue(0))
                            Case "MODEL        :"
                                Md = sValue(1)
                                ' blen stays 0 until a gas line of this record sets it, so a
                                ' terminator before that takes the fewer-than-seven padding path.
                                blen = 0
                                Sno = ""
                                sid = ""
                                uid = ""
                                Td = ""
                                It = ""
                                gas = ""
                                con = ""
                                bb = ""
                                rs = ""
                                strPnF = ""
                                bc = ""
                                Sl = ""
                            Case "SERIAL NO    :"
                                Sno = sValue(1)
                                If Trim(Md) = "CX-5" Then
                                    ' A CX-5 serial is cut to 16 characters; a shorter one passes unchanged.
                                    Sno = Mid(Sno, 1, 16)
                                End If

                            Case "STATION ID   :"
                                sid = sValue(1)
                            Case "USER ID      :"
                                uid = sValue(1)
                            Case "DATE TIME    :"
                                ' A DATE TIME line with only two fields throws IndexOutOfRange
                                ' here, which stops reading the rest of the file.
                                Td = sValue(1) & " " & sValue(2)
                                If Not IsDate(Td) Then
                                    ' The DateTime is converted to a string in the current
                                    ' culture's format, which CDate in InsertData can parse back.
                                    Td = New DateTime(1900, 1, 1)
                                End If
                            Case "ITEM         :"
                                It = sValue(1)
                                ' For CX-5 items other than CALIBRATION, placeholders are preset
                                ' in case the record has no such lines. bc gets two slots when the
                                ' last gas line had 3 fields (two sensors) and three slots
                                ' otherwise.
                                If Trim(It) <> "CALIBRATION" Then
                                    If Trim(Md) = "CX-5" Then
                                        If blen = 3 Then
                                            bc = "---" & ControlChars.Tab & "---"
                                        Else
                                            bc = "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                        End If
                                        bb = "---" & ControlChars.Tab & "---"
                                        con = "---" & ControlChars.Tab & "---"
                                    End If
                                End If
                            Case "GAS NAME     :", "TEST TYPE    :"
                                ' blen counts the label field too, so a value of 4 means three
                                ' sensors.
                                blen = CShort(sValue.Length)
                                ' Everything after the first tab is kept, tabs included, so gas
                                ' stays a tab-joined list with one entry per sensor. The next line
                                ' strips NUL padding from both ends.
                                gas = Mid(Lin, InStr(Lin, ControlChars.Tab) + 1)
                                gas = gas.Trim(Chr(&H0))
                                ' sta is resized to match this line, with index 0 unused. Every
                                ' slot is set to "" so the PASS/FAIL step has a value to compare
                                ' for each sensor.
                                ReDim sta(sValue.Length - 1)
                                For i = 1 To sValue.Length - 1
                                    sta(i) = ""
                                Next

                            Case "TEST GAS     :"
                                ' Each "*****" in the raw line becomes "---", and the text after
                                ' the first tab is kept as the concentration list.
                                Lin = Replace(Lin, "*****", "---")
                                con = Mid(Lin, InStr(Lin, ControlChars.Tab) + 1)


                            Case "TEST RESULT  :", "AFTER CAL    :"
                                Lin = Replace(Lin, "*****", "---")
                                bb = Mid(Lin, InStr(Lin, ControlChars.Tab) + 1)
                                ' sta copies sValue, which was split before Lin was rewritten, so
                                ' it keeps the raw "*****" markers. The PASS/FAIL step reads those
                                ' markers.
                                ReDim sta(sValue.Length - 1)
                                For i = 1 To sValue.Length - 1
                                    sta(i) = sValue(i)
                                Next i

                            Case "BEFORE CAL   :"
                                Lin = Replace(Lin, "*****", "---")
                                bc = Mid(Lin, InStr(Lin, ControlChars.Tab) + 1)


                            Case "PASS/FAIL?   :"
                                buf = ""
                                For i = 1 To sValue.Length - 1
                                    ' FLOW and TXER count as FAIL, and so does a PASS whose result
                                    ' column was "*****". sta must already hold at least as many
                                    ' slots as this line has fields; otherwise a PASS value
                                    ' throws, the exception is logged and reading stops. Other
                                    ' values never touch sta.
                                    If sValue(i) = "FLOW" OrElse sValue(i) = "TXER" OrElse (sValue(i) = "PASS" AndAlso sta(i) = "*****") Then
                                        buf &= "FAIL" & ControlChars.Tab
                                    Else
                                        buf &= sValue(i) & ControlChars.Tab
                                    End If
                                Next
                                ' Example: values PASS and FLOW build "PASS<tab>FAIL<tab>", which
                                ' gives "PASS & FAIL"; PASS and PASS gives "PASS".
                                If (InStr(buf, "FAIL") > 0 And InStr(buf, "PASS") > 0) Then
                                    strPnF = "PASS & FAIL"
                                ElseIf InStr(buf, "FAIL") > 0 Then
                                    strPnF = "FAIL"
                                ElseIf InStr(buf, "PASS") > 0 Then
                                    strPnF = "PASS"
                                Else
                                    ' With neither word present, strPnF stays empty and the
                                    ' terminator does not insert this record.
                                    Debug.Print(buf)
                                    strPnF = ""
                                End If
                                ' This replacement matches runs of four asterisks, not the five
                                ' used on the other lines.
                                Lin = Replace(Lin, "****", "---")
                                rs = Mid(Lin, InStr(Lin, ControlChars.Tab) + 1)

                            Case "SENSOR LIFE  :"
                                Lin = Replace(Lin, "****", "---")
                                Sl = Mid(Lin, InStr(Lin, ControlChars.Tab) + 1)

                        End Select
                    Else
                        ' A blen below 7 means fewer than six sensors, so columns are padded out
                        ' to six entries. For example, CX-5 with blen 4 (three sensors) gains
                        ' three "---" entries and reaches six. With blen 3 (two sensors) it gains
                        ' three, then one more: after the list for most items, and before it for
                        ' ALARM CHECK.
                        If blen < 7 Then
                            ' For a GX-6000 ALARM CHECK, gas and rs get three placeholders added,
                            ' and the other four lists are replaced outright by six placeholders.
                            If Trim(Md) = "GX-6000" Then
                                If Trim(It) = "ALARM CHECK" Then
                                    gas &= ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                    rs &= ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                    con = "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                    bb = "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                    bc = "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                    Sl = "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                End If
                            ElseIf Trim(Md) = "CX-5" Then


                                gas = gas & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                rs = rs & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                con = con & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                bb = bb & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                bc = bc & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                                Sl = Sl & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"

                                If blen = 3 Then

                                    If Trim(It) = "ALARM CHECK" Then
                                        gas = "---" & ControlChars.Tab & gas
                                        rs = "---" & ControlChars.Tab & rs
                                        con = "---" & ControlChars.Tab & con
                                        bb = "---" & ControlChars.Tab & bb
                                        bc = "---" & ControlChars.Tab & bc

                                        Sl = "---" & ControlChars.Tab & Sl
                                    Else
                                        gas = gas & ControlChars.Tab & "---"
                                        rs = rs & ControlChars.Tab & "---"
                                        con = con & ControlChars.Tab & "---"
                                        bb = bb & ControlChars.Tab & "---"
                                        bc = bc & ControlChars.Tab & "---"

                                        Sl = Sl & ControlChars.Tab & "---"
                                    End If
                                End If
                            End If
                        ElseIf Trim(Md) = "GX-6000" AndAlso Trim(It) = "BUMP TEST" Then
                            ' A GX-6000 BUMP TEST with six sensors has its sensor-life list
                            ' replaced by six placeholders.
                            Sl = "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---" & ControlChars.Tab & "---"
                        End If
                        ' Only records with a verdict are stored. strPnF is not cleared after the
                        ' call, so a later blank line calls InsertData again for the same record,
                        ' and InsertData's duplicate check handles that.
                        If strPnF <> "" Then
                            InsertData(Md, Sno, sid, uid, Td, It, gas, con, bb, rs, pnflen, strPnF, bc, Sl)
                        End If
                    End If

                    Lin = fp.ReadLine
                Loop

            Catch ex As Exception
                ' The exception ends the loop. Records passed to InsertData before it were each
                ' committed separately.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Finally
                ' This runs on both success and exception, so the file is closed either way.
                fp.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Doubling each single quote keeps a value inside an SQL string literal; for example, O'Neil
    ''' becomes O''Neil.
    ''' </summary>
    Private Function SqlEsc(ByVal value As String) As String
        'SQL文字列リテラル用に単一引用符をエスケープする
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Each call opens its own connection and runs the duplicate check and the insert in one
    ''' transaction. It commits even when the row already exists, rolls back on any exception, and
    ''' always disconnects. The number of tab entries in gas decides how many sensor column groups
    ''' are written. The column list names six groups, and every other list must have at least as
    ''' many entries as gas.
    ''' </summary>
    Private Sub InsertData(ByVal Md As String, ByVal Sno As String, ByVal sid As String, ByVal uid As String, ByVal Td As String, ByVal It As String, ByVal gas As String, ByVal con As String, ByVal bb As String, ByVal rs As String, ByVal Sm As String, ByVal Judge As String, ByVal bc As String, ByVal Sl As String)
        Dim con1 As OleDbCon = Nothing
        Dim snov As String
        Dim newSeq As Integer
        Dim agas As String()
        Dim acon As String()
        Dim abb As String()
        Dim Ars As String()
        Dim abc As String()
        Dim asl As String()
        Dim i As Integer
        Try
            con1 = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            con1.BeginTrans()

            snov = "SELECT * FROM USB "
            snov &= " WHERE SERIALNO = '" & SqlEsc(Sno) & "'"
            ' Format "s" gives a yyyy-MM-ddTHH:mm:ss string; the T is replaced by a space and the
            ' value wrapped in # delimiters as a date literal. An unparsable Td throws in CDate,
            ' which rolls back the transaction.
            snov &= " AND TIMEDATE = #" & Format(CDate(Td), "s").Replace("T", " ") & "#"
            snov &= " AND ITEM = '" & SqlEsc(It) & "'"

            ' A zero result is treated as no matching row. Any other result skips the insert, and
            ' the transaction still commits.
            If con1.SelectSqlScalar(snov) = 0 Then
                snov = "SELECT MAX(SEQNO)+1 AS NEW_SAMPLE_NO FROM USB"
                Dim tmpf As Object = con1.SelectSqlScalar(snov)

                ' MAX over an empty table is NULL, so the first row gets 1; if the largest SEQNO
                ' is 41, the new row gets 42. This is computed inside the same transaction as the
                ' insert.
                If tmpf Is DBNull.Value Then
                    newSeq = 1
                Else
                    newSeq = CInt(tmpf)
                End If


                agas = Split(gas, ControlChars.Tab)
                acon = Split(con, ControlChars.Tab)
                abb = Split(bb, ControlChars.Tab)
                Ars = Split(rs, ControlChars.Tab)
                abc = Split(bc, ControlChars.Tab)
                asl = Split(Sl, ControlChars.Tab)

                ' For a CX-5 bump test whose gas list contains "H2", the third sensor's values are
                ' overwritten with placeholders. Its sensor-life entry is left as it was.
                If Trim(Md) = "CX-5" AndAlso Trim(It) = "BUMP TEST" AndAlso InStr(gas, "H2") > 0 Then
                    agas(2) = "---"
                    acon(2) = "---"
                    abb(2) = "---"
                    Ars(2) = "---"
                    abc(2) = "---"
                End If

                snov = "INSERT INTO USB (SEQNO, MODEL, SERIALNO, STATIONID, USERID, TIMEDATE, ITEM,"
                snov &= " GASNAME1, CONCENTRATION1, BUMP_BEFORE1, RESULT1, CAL_BEFORE1, Sensor_Life1,"
                snov &= " GASNAME2, CONCENTRATION2, BUMP_BEFORE2, RESULT2, CAL_BEFORE2, Sensor_Life2,"
                snov &= " GASNAME3, CONCENTRATION3, BUMP_BEFORE3, RESULT3, CAL_BEFORE3, Sensor_Life3,"
                snov &= " GASNAME4, CONCENTRATION4, BUMP_BEFORE4, RESULT4, CAL_BEFORE4, Sensor_Life4,"
                snov &= " GASNAME5, CONCENTRATION5, BUMP_BEFORE5, RESULT5, CAL_BEFORE5, Sensor_Life5,"
                snov &= " GASNAME6, CONCENTRATION6, BUMP_BEFORE6, RESULT6, CAL_BEFORE6, Sensor_Life6,"
                snov &= " SERIALSM, CDATE, JUDGE"
                snov &= ") VALUES ("
                snov &= "" & newSeq & ","
                snov &= "'" & SqlEsc(Md) & "',"
                snov &= "'" & SqlEsc(Sno) & "',"
                snov &= "'" & SqlEsc(sid) & "',"
                snov &= "'" & SqlEsc(uid) & "',"
                ' Td goes in exactly as read from the log, while the duplicate query above uses
                ' the reformatted value.
                snov &= "#" & Td & "#,"
                snov &= "'" & SqlEsc(It) & "',"
                For i = 0 To agas.Length - 1
                    ' Outside ALARM CHECK, a sensor with no bump-before value also gets "---" as
                    ' its result.
                    If Trim(It) <> "ALARM CHECK" AndAlso abb(i) = "---" Then
                        Ars(i) = "---"
                    End If
                    snov &= "'" & SqlEsc(Trim(agas(i))) & "',"
                    snov &= "'" & SqlEsc(Trim(acon(i))) & "',"
                    snov &= "'" & SqlEsc(Trim(abb(i))) & "',"
                    snov &= "'" & SqlEsc(Trim(Ars(i))) & "',"
                    ' When bc is empty, Split returns a single empty entry, so abc(i) would fail
                    ' for later sensors. In that case every CAL_BEFORE column is written as NULL
                    ' instead.
                    If bc = "" Then
                        snov &= "NULL,"
                    Else
                        snov &= "'" & SqlEsc(Trim(abc(i))) & "',"
                    End If
                    snov &= "'" & SqlEsc(Trim(asl(i))) & "',"
                Next
                snov &= "'" & SqlEsc(Sm) & "',"
                ' CDATE records the local time of the insert, not the test time.
                snov &= "#" & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "#,"
                ' Judge comes from ReadLog as PASS, FAIL or "PASS & FAIL".
                snov &= "'" & Judge & "')"
                con1.ExecuteSql(snov)
            End If
            con1.CommitTrans()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' con1 is Nothing when the constructor itself failed, so there is then nothing to roll
            ' back.
            If Not con1 Is Nothing Then con1.RollbackTrans()
        Finally
            If Not con1 Is Nothing Then con1.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Each character code is subtracted and the low byte kept, so the codes plus the checksum add
    ''' up to 0 mod 256. For example, "AB" sums to 65 + 66 = 131, and -131 And &amp;HFF gives 125
    ''' (&amp;H7D).
    ''' </summary>
    Public Function CalcSum(ByRef strCmd As String) As Integer
        'チェックサム算出関数
        '   ・第１引数で指定されたコマンドのチェックサムを算出
        '   ・算出結果をバイト単位で返す
        '   ・返り値のビット意味
        '       b7～b0: ０～ＦＦの範囲で算出結果を返す
        Dim i As Integer
        Dim iSum As Integer = 0

        '全ての文字コードを減算
        For i = 0 To strCmd.Length - 1
            iSum -= Asc(strCmd(i))
        Next i

        'チェックサムをFFHでマスク
        iSum = (iSum And &HFFS)

        Return iSum 'チェックサムをバイト単位で返す

    End Function

    Public Function GetCmdData(ByRef strCmd As String) As String
        'パラメータ抽出関数
        '   ・第１引数で指定されたコマンドからパラメータを返す
        '   ・なんらかの異常を検出時、空を返す
        If strCmd.Length > 14 Then
            ' This drops a 10-character header and a 4-character trailer, matching the framing
            ' PingBRAVANIA builds: STX, "0000" and a five-character command such as "RC,R," in front,
            ' then ETX, two checksum digits and EOT at the end. An 18-character reply yields the 4
            ' characters from index 10.
            Return strCmd.Substring(10, strCmd.Length - 14)
        End If

        ' Replies of 14 characters or fewer yield an empty string; this includes the empty reply
        ' SendCommand leaves after a timeout.
        Return ""

    End Function

    ''' <summary>
    ''' The command is written once, then the socket is polled every 10 ms and each batch of
    ''' available bytes is appended to the reply. The call returns True as soon as a batch contains
    ''' EOT. If no EOT arrives within 5000 ms of the first wait, it returns False with an empty
    ''' reply. Both directions are written to a daily file when the log mode is DEBUG.
    ''' </summary>
    Public Function SendCommand(ByRef objSck As TcpClient, _
                                ByVal strCmd As String, _
                                ByRef strRecvData As String, _
                                ByVal ip As String _
                               ) As Boolean
        'コマンド送受信関数
        '   ・第１引数で渡されたコネクション オブジェクトにコマンドを送信し、
        '     結果によって真偽を返す
        '   ・第２引数でコマンドを渡し、第３引数で受信パケット（エスケープシーケン
        '     ススタート～終了）を返す
        '   ・なんらかの異常がある場合、空が引数と返り値に返る

        Dim bRet As Boolean
        Dim bSendData() As Byte
        Dim ns As NetworkStream
        Dim bRecvData() As Byte
        Dim iPos As Integer
        Dim iEot As Integer
        Dim strRecv As String
        Dim Sw As New Stopwatch

        bRet = False
        strRecvData = ""

        ns = objSck.GetStream()
        ' Shift-JIS encodes the ASCII framing characters as single bytes, so the frame bytes match
        ' the characters CalcSum summed.
        bSendData = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetBytes(strCmd)
        ns.Write(bSendData, 0, bSendData.GetLength(0))

        If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
            '送信コマンドのログ書込み
            Try
                Dim strFilenm As String
                ' The first ten characters of format "s" are yyyy-MM-dd; with the dashes removed,
                ' this gives one file per IP and day in the log folder. Any failure, such as a
                ' missing folder, is swallowed by the empty Catch.
                strFilenm = StartupDirectory & "\log\BRAVANIA" & ip & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                Dim f As New System.IO.FileStream(strFilenm, System.IO.FileMode.Append)
                Dim Sw1 As New System.IO.StreamWriter(f, System.Text.Encoding.Default)
                Sw1.WriteLine(Format(Now, "HH:mm:ss.ff") & " > " & ReplaceEscStr(strCmd))
                Sw1.Close()
                Sw1 = Nothing
                f = Nothing
            Catch
            End Try
        End If

        'デバイスからの応答待ち（最大５秒）
        'デバイスからの結果　EOTまでを受信
        iPos = 0
        Sw.Start()
        ' 10 * 500 = 5000 ms.
        Do While Sw.ElapsedMilliseconds < (10 * 500)
            If objSck.Available > 0 Then
                ReDim bRecvData((objSck.Available - 1))
                ns.Read(bRecvData, 0, bRecvData.GetLength(0))
                strRecv = Text.Encoding.GetEncoding("SHIFT-JIS").GetString(bRecvData)
                strRecvData = strRecvData & strRecv
                ' Only the newest batch is searched for EOT. Any bytes that follow EOT in that
                ' batch stay in strRecvData.
                iEot = InStr(strRecv, EOT)
                If iEot > 0 Then
                    bRet = True
                    Exit Do
                End If
                iPos = 0
                Sw.Reset()
            End If
            Threading.Thread.Sleep(10)
            iPos = iPos + 10
        Loop

        ' On timeout, any partial reply is discarded, so callers see an empty string together with
        ' False.
        If Not bRet Then strRecvData = ""

        If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
            '受信データのログ書込み
            Try
                Dim strFilenm As String
                strFilenm = StartupDirectory & "\log\BRAVANIA" & ip & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                Dim f As New System.IO.FileStream(strFilenm, System.IO.FileMode.Append)
                Dim Sw1 As New System.IO.StreamWriter(f, System.Text.Encoding.Default)
                Sw1.WriteLine(Format(Now, "HH:mm:ss.ff") & " < " & ReplaceEscStr(strRecvData))
                Sw1.Close()
                Sw1 = Nothing
                f = Nothing
            Catch
            End Try
        End If


        Return bRet

    End Function

    ''' <summary>
    ''' The client is closed only if it is still connected. The caller's variable is set to Nothing
    ''' either way, through ByRef.
    ''' </summary>
    Public Sub SockSafeClose(ByRef objSck As TcpClient)
        If Not objSck Is Nothing Then
            If objSck.Connected = True Then
                objSck.Close()
            End If
            objSck = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Gives display text for each status; a value outside the enum returns "".
    ''' </summary>
    Public Function PingBravaniaMsg(ByVal reason As PingBravaniaStatus) As String
        Select Case reason
            Case PingBravaniaStatus.None
                Return "None"
            Case PingBravaniaStatus.IsBravania
                Return "Is BRAVANIA"
            Case PingBravaniaStatus.NotBravania
                Return "Not BRAVANIA"
            Case PingBravaniaStatus.PingSuccess
                Return "Ping Success"
            Case PingBravaniaStatus.SystemError
                Return "System Error"
            Case PingBravaniaStatus.Timeout
                Return "Timeout"
            Case PingBravaniaStatus.UnknownError
                Return "Unknown Error"
            Case PingBravaniaStatus.Unreachable
                Return "Unreachable"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' The TCP query runs only after a successful ping. Any failure after that, such as a refused
    ''' connection, a timeout or another model, is reported as NotBravania. A socket created here is
    ''' also used for the ID query and closed at the end. A socket passed in by the caller is only
    ''' queried for the model and is left open.
    ''' </summary>
    Public Function PingBRAVANIA(ByVal IP As String, Optional ByRef objSck As TcpClient = Nothing) As PingBravaniaStatus
        Dim wRet As Integer = -1
        Dim isNew As Boolean
        Dim strCmd As String
        Dim strDataTmp As String
        Dim isPing As Boolean = False
        Dim reply As PingBravaniaStatus = PingBravaniaStatus.None

        Try
            Dim obj As New Ping
            ' An exception here, for example from an address that cannot be resolved, is caught
            ' below and reported as SystemError.
            Dim objPingRep As PingReply = obj.Send(IP)
            Select Case objPingRep.Status
                Case IPStatus.Success
                    ' IPが応答
                    isPing = True
                    reply = PingBravaniaStatus.PingSuccess
                Case IPStatus.DestinationHostUnreachable
                    ' 宛先ホストに到達できない
                    reply = PingBravaniaStatus.Unreachable
                Case IPStatus.TimedOut
                    ' タイムアウト
                    reply = PingBravaniaStatus.Timeout
                Case Else
                    ' その他
                    reply = PingBravaniaStatus.UnknownError
            End Select
        Catch
            reply = PingBravaniaStatus.SystemError
        End Try

        If reply = PingBravaniaStatus.PingSuccess Then
            'Ping応答ありの場合、SDMシリアルを調査
            'SDMコマンドにはRS-232通信のものが利用される
            reply = PingBravaniaStatus.NotBravania
            If objSck Is Nothing Then
                objSck = New TcpClient()
                isNew = True
            Else
                isNew = False
            End If

            Try
                '通信用のポートの初期化
                objSck.Connect(IP, 49152)

                ' b) 機種、シリアル確認
                strCmd = "" & STX & "0000RC,R," & ETX
                ' Hex gives uppercase digits with no leading zero, so PadLeft makes it two
                ' characters; a checksum of &HA becomes "0A".
                strDataTmp = Hex(CalcSum(strCmd))
                strDataTmp = strDataTmp.PadLeft(2, "0"c)
                strCmd = strCmd & strDataTmp & EOT
                ' strDataTmp is reused to receive the reply, which GetCmdData then reduces to its
                ' payload.
                isPing = SendCommand(objSck, strCmd, strDataTmp, IP)

                If isPing Then
                    If GetCmdData(strDataTmp) = "BRAVANIA6000" Or GetCmdData(strDataTmp) = "BRAVANIA5" Then
                        reply = PingBravaniaStatus.IsBravania
                        If isNew Then
                            'IDを取得
                            strCmd = "" & STX & "0000IN,R," & ETX
                            strDataTmp = Hex(CalcSum(strCmd))
                            strDataTmp = strDataTmp.PadLeft(2, "0"c)
                            strCmd = strCmd & strDataTmp & EOT
                            isPing = SendCommand(objSck, strCmd, strDataTmp, IP)
                            If isPing = False Then
                            Else
                                ' This takes the 20 characters after the 10-character header into
                                ' g_tmpSno. A shorter reply throws and is logged, and the result
                                ' stays IsBravania.
                                g_tmpSno = strDataTmp.Substring(10, 20)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Finally
                ' Only a socket created in this call is closed, and the caller's ByRef variable
                ' then becomes Nothing.
                If isNew Then SockSafeClose(objSck)
            End Try

        End If

        ' The result is one of IsBravania, NotBravania, Unreachable, Timeout, UnknownError or
        ' SystemError.
        Return reply

    End Function

End Module
