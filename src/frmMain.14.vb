' Supports the main form: it closes a device window when its device is removed, re-enables menus
' once no owned forms remain, and finds the oldest latest calibration or bump date across a unit's
' sensors from the database. It also sends the device list to a printer, a CSV file or the
' clipboard. The three outputs share one text stream built by MakeDeviceListStream: a title line,
' a header line, then one line per row. Printing keeps its state in form fields (m_SRforPrint,
' m_PrintAttr, m_CountPage, m_TotalPage and the cached headers), so MakeDeviceListStream must run
' and m_CountPage must be reset to 1 before pdcDeviceList_Print gets its first page.
Imports System.Data.OleDb
Imports DockingPC2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    '印刷用データストリーム
    '印刷ドキュメントに表示したページ数

    Friend Sub CheckDeviceWin(ByVal serialNo As String, ByVal Model As String)
        ' BeginInvoke queues CheckDeviceWin_ on the form's UI thread and returns without waiting,
        ' so this can be called from a device-event thread; the array order must match the
        ' target's (serialNo, Model) parameters.
        Me.BeginInvoke(New DelegateStr2(AddressOf CheckDeviceWin_), New Object() {serialNo, Model})
    End Sub

    '概要:ウィンドウが存在し、OKボタンが有効なら、デバイス取り外しによりウィンドウを閉じる
    '引数:serialNo　シリアル番号
    '   :Model      装置種類
    '戻値:なし
    Private Sub CheckDeviceWin_(ByVal serialNo As String, ByVal Model As String)

        '機種でウインドウを選択
        If Model = "GX-6000" Then

            'フォームを取得
            Dim firstDevice As frmDevice6000 = GetDeviceFormBySerialNo6000(serialNo)

            'フォームが取得できたら(0件ならNothingを返す)
            If firstDevice IsNot Nothing Then

                'OKボタンが有効なら
                If firstDevice.btnOK.Enabled Then

                    'デバイス取り外しによりフォームを閉じる
                    firstDevice.CloseByDeviceEject()

                End If

            End If

        ElseIf Model = "CX-5" Then

            'フォームを取得
            Dim firstDevice As frmDeviceCX5 = GetDeviceFormBySerialNoCX5(serialNo)

            'フォームが取得できたら(0件ならNothingを返す)
            If firstDevice IsNot Nothing Then

                'OKボタンが有効なら
                If firstDevice.btnOK.Enabled Then

                    'デバイス取り外しによりフォームを閉じる
                    firstDevice.CloseByDeviceEject()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' OwnedForms returns an array, and GetUpperBound(0) is -1 when it is empty. So menus and
    ''' commands come back only when no owned form is open, and an open device window keeps them
    ''' disabled.
    ''' </summary>
    Private Sub EnableMenuCheck()
        If OwnedForms.GetUpperBound(0) < 0 Then
            EnableMenu(True)
            CommandEnable(0)
        End If
    End Sub

    ''' <summary>
    ''' Finds the unit's most recent load, chooses how many sensor slots to examine, takes the
    ''' newest CAL_DATEn for each used slot, and returns the oldest of those as a date with no time
    ''' part. It returns 1/1/1900 when no date exists. There is no Catch, so database errors reach
    ''' the caller, and Finally still disconnects.
    ''' </summary>
    Public Function LeastCalDate(ByVal serialno As String) As Date
        Dim oc As OleDbCon = Nothing
        Dim dr As System.Data.Common.DbDataReader
        Try
            oc = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Dim strModel As String = ""
            Dim id As Integer
            Dim strSQL As String
            ' Doubling apostrophes lets the serial number sit inside the quoted SQL literals here
            ' and in the UNION built below.
            Dim sqlSerialNo As String = Replace(serialno, "'", "''")
            '指定されたシリアルナンバーの最終ロード日の機種と設定を取得する。
            strSQL = " SELECT "
            strSQL &= " MAX(LOAD_DATE),MODEL,ID"
            strSQL &= " FROM IDS "
            ' Grouping by MODEL and ID can return several rows. The loop keeps only the values of
            ' the last row read. With no rows, strModel stays empty, id stays 0 and date_load
            ' keeps its default.
            strSQL &= " WHERE SERIALNO = '" & sqlSerialNo & "' GROUP BY MODEL,ID"
            dr = oc.SelectSql(strSQL)
            Dim date_load As DateTime
            While dr.Read
                date_load = dr.GetValue(0)
                strModel = dr.GetValue(1)
                id = dr.GetValue(2)
            End While
            ' maxPort holds a setting code, not a slot count. The loop bound maps 0 to 4 slots, 1
            ' to 6 slots and any other value to 2. The CX-5 model forces 2; other models read the
            ' code from PARAM.CAL_REMINDER_GAS for the loaded ID.
            Dim maxPort As Integer = 1
            If strModel = "CX-5" Then
                maxPort = 2
            Else
                strSQL = " SELECT "
                strSQL &= " CAL_REMINDER_GAS"
                strSQL &= " FROM PARAM "
                strSQL &= " WHERE ID = " & id
                Dim ov As Object = oc.SelectSqlScalar(strSQL)
                maxPort = g_ClsStringHandler.DBNull2Zero(ov)
            End If
            'センサーごとの最新校正日のうち、最も古い日付をひとつのSQLで抽出する。
            strSQL = "SELECT MIN(CAL_DATE)"
            strSQL &= " FROM ("
            ' Adds one subquery per slot. For example, code 1 gives i = 1..6 and reads columns
            ' CAL_DATE1 through CAL_DATE6 of the PORT rows joined to this serial.
            For i As Object = 1 To IIf(maxPort = 0, 4, IIf(maxPort = 1, 6, 2))
                strSQL &= " SELECT "
                strSQL &= " MAX(p.CAL_DATE" & CStr(i) & ") as CAL_DATE"
                strSQL &= " FROM PORT p, IDS i "
                strSQL &= " WHERE i.SERIALNO = '" & sqlSerialNo & "' "
                strSQL &= "  AND i.ID = p.ID "
                ' The two format strings express the same year/month/day hour:minute:second
                ' pattern in database syntax (nn = minutes) and .NET syntax (mm = minutes).
                ' Comparing them as text limits the join to the rows of the latest load, to the
                ' second.
                strSQL &= "  AND FORMAT(i.LOAD_DATE,'yyyy/mm/dd hh:nn:ss') = '" & Format(date_load, "yyyy/MM/dd HH:mm:ss") & "'"
                ' Slots whose sensor type is NON are excluded, so an empty slot cannot add a date.
                strSQL &= "  AND p.SENSOR_TYPE" & CStr(i) & " <> " & ClsItemDefault.SensorType.NON
                ' Puts UNION between subqueries and closes the parenthesis after the last one.
                ' With 2 slots the result is "SELECT MIN(CAL_DATE) FROM ( SELECT … UNION SELECT …
                ' )". UNION removing duplicate dates does not change the minimum.
                strSQL &= IIf(i < IIf(maxPort = 0, 4, IIf(maxPort = 1, 6, 2)), " UNION ", ")")
            Next
            Dim objCalDate As Object = oc.SelectSqlScalar(strSQL)
            ' MIN over no rows or only nulls comes back as DBNull, which falls through to the
            ' 1/1/1900 sentinel. .Date drops the time of day.
            If objCalDate IsNot DBNull.Value Then
                Return CDate(objCalDate).Date
            End If
            Return #1/1/1900#
        Finally
            If oc IsNot Nothing Then
                oc.Disconnect()
                oc = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Works like LeastCalDate, but over the BUMP_DATEn columns, and the slot code depends on the
    ''' BUMP_FUNC setting. It returns 1/1/1900 when no bump date exists and always disconnects in
    ''' Finally.
    ''' </summary>
    Private Function LeastBumpDate(ByVal serialno As String) As Date
        Dim oc As OleDbCon = Nothing
        Dim dr As System.Data.Common.DbDataReader
        Try
            oc = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Dim strModel As String = ""
            Dim id As Integer
            Dim strSQL As String
            Dim sqlSerialNo As String = Replace(serialno, "'", "''")
            '指定されたシリアルナンバーの最終ロード日の機種と設定を取得する。
            strSQL = " SELECT "
            strSQL &= " MAX(LOAD_DATE),MODEL,ID"
            strSQL &= " FROM IDS "
            strSQL &= " WHERE SERIALNO = '" & sqlSerialNo & "' GROUP BY MODEL,ID"
            dr = oc.SelectSql(strSQL)
            Dim date_load As DateTime
            While dr.Read
                date_load = dr.GetValue(0)
                strModel = dr.GetValue(1)
                id = dr.GetValue(2)
            End While
            Dim maxPort As Integer = 1
            If strModel = "CX-5" Then
                maxPort = 2
            Else
                'BUMP_REMINDER_GASとBUMP_FUNCを取り出す
                strSQL = " SELECT "
                strSQL &= " BUMP_REMINDER_GAS"
                strSQL &= " ,BUMP_FUNC"
                strSQL &= " FROM PARAM "
                strSQL &= " WHERE ID = " & id
                dr = oc.SelectSql(strSQL)
                ' Only the first row of the PARAM result is read. Column 1 is BUMP_FUNC and column
                ' 0 is BUMP_REMINDER_GAS.
                dr.Read()
                'BUMP_FUNCの検査
                If dr.GetValue(1) = EnumONOFFAUTO.ITEM_VAL_OFF Then
                    '無効なら、グローバル設定の値を使う
                    maxPort = IIf(g_Setting.AutoBumpAllGas, EnumONOFFAUTO.ITEM_VAL_ON, EnumONOFFAUTO.ITEM_VAL_OFF)
                Else
                    '有効なら、ユーザーＩＤ別ガス設定値を使う
                    maxPort = g_ClsStringHandler.DBNull2Zero(dr.GetValue(0))
                End If
            End If
            'センサーごとの最新バンプ日のうち、最も古い日付をひとつのSQLで抽出する。
            strSQL = "SELECT MIN(BUMP_DATE)"
            strSQL &= " FROM ("
            ' The same slot mapping and UNION construction as the calibration query, applied to
            ' BUMP_DATE1..n and SENSOR_TYPE1..n.
            For i As Object = 1 To IIf(maxPort = 0, 4, IIf(maxPort = 1, 6, 2))
                strSQL &= " SELECT "
                strSQL &= " MAX(p.BUMP_DATE" & CStr(i) & ") as BUMP_DATE"
                strSQL &= " FROM PORT p, IDS i "
                strSQL &= " WHERE i.SERIALNO = '" & sqlSerialNo & "' "
                strSQL &= "  AND i.ID = p.ID "
                strSQL &= "  AND FORMAT(i.LOAD_DATE,'yyyy/mm/dd hh:nn:ss') = '" & Format(date_load, "yyyy/MM/dd HH:mm:ss") & "'"
                strSQL &= "  AND p.SENSOR_TYPE" & CStr(i) & " <> " & ClsItemDefault.SensorType.NON
                strSQL &= IIf(i < IIf(maxPort = 0, 4, IIf(maxPort = 1, 6, 2)), " UNION ", ")")
            Next
            Dim ov As Object = oc.SelectSqlScalar(strSQL)
            ' An empty or all-null result gives DBNull, and the caller receives the 1/1/1900
            ' sentinel.
            If ov IsNot DBNull.Value Then
                Return CDate(ov).Date
            End If
            Return #1/1/1900#
        Finally
            If oc IsNot Nothing Then
                oc.Disconnect()
                oc = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Asks for confirmation, picks a printer, builds the tab-separated list, and hands its reader
    ''' to the PrintPage handler through m_SRforPrint. Resetting m_CountPage to 1 makes the handler
    ''' count pages and read headers on the first page.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Try
            '印刷実行の確認
            Dim msg As String = g_ClsAppMessage.GetMessage("Message037")
            If MessageBox.Show(msg, _
                           Application.ProductName, _
                           MessageBoxButtons.OKCancel, _
                           MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If


            'プリンターの存在確認
            Dim strPrinterName As String
            ' If the configured printer is not found, the name stays empty and the document keeps
            ' the system default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
                strPrinterName = g_Setting.Printer
            Else
                strPrinterName = ""
            End If

            ' A tab separator is required here because pdcDeviceList_Print splits each line on
            ' vbTab.
            Dim msStream As System.IO.MemoryStream = MakeDeviceListStream(vbTab)

            m_SRforPrint = New System.IO.StreamReader(msStream)
            Dim pdcDeviceList As New System.Drawing.Printing.PrintDocument()
            'プリンタ名をセット
            If strPrinterName <> "" Then
                pdcDeviceList.PrinterSettings.PrinterName = strPrinterName
            End If

            '余白の設定
            pdcDeviceList.DefaultPageSettings.Margins.Left = 10
            ' PrintDocument margins are in hundredths of an inch. The page is landscape, with a
            ' wider bottom margin.
            pdcDeviceList.DefaultPageSettings.Margins.Right = 40
            pdcDeviceList.DefaultPageSettings.Margins.Top = 40
            pdcDeviceList.DefaultPageSettings.Margins.Bottom = 80
            pdcDeviceList.DefaultPageSettings.Landscape = True
            m_CountPage = 1
            pdcDeviceList.DocumentName = Application.ProductName
            'PrintPageイベントハンドラ
            AddHandler pdcDeviceList.PrintPage, AddressOf pdcDeviceList_Print
            Try
                ' A Win32Exception from Print is caught and ignored without a message. Other
                ' exceptions reach the outer Catch, which logs them and shows the general error.
                pdcDeviceList.Print()
            Catch ex As System.ComponentModel.Win32Exception
            End Try
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            '続行不能例外
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the list as a file after a save dialog. The separator comes from separater(), and
    ''' cancelling the dialog writes nothing.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Dim sfd As New System.Windows.Forms.SaveFileDialog()

            'はじめのファイル名を指定する
            sfd.FileName = "Sample.csv"
            '上書きの確認を表示する
            sfd.OverwritePrompt = True
            '[ファイルの種類]
            sfd.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
            If sfd.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            ' The whole stream is read into a string. Closing the reader also closes the
            ' MemoryStream, which is not used again.
            Dim ms As System.IO.MemoryStream = MakeDeviceListStream(separater())
            Dim msr As New System.IO.StreamReader(ms)
            Dim msgFile As String = msr.ReadToEnd
            msr.Close()

            '書き込むファイルが既に存在している場合は、上書きする
            Dim f As New IO.FileStream(sfd.FileName, System.IO.FileMode.Create)
            ' Encoding.Default writes in the system's ANSI code page, not UTF-8.
            Dim sw As New System.IO.StreamWriter(f, System.Text.Encoding.Default)
            sw.Write(msgFile)
            sw.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            '続行不能例外
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Try
            'クリップボードにコピー
            Dim msStream As System.IO.MemoryStream = MakeDeviceListStream(vbTab)
            ' The same tab-separated text as printing, so columns split into cells when pasted
            ' into a spreadsheet.
            Dim sr As New System.IO.StreamReader(msStream)
            Dim copy As String = sr.ReadToEnd
            sr.Close()

            '[クリップボード]
            Clipboard.SetDataObject(copy, True)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            '続行不能例外
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Function MakeDeviceListStream(ByVal sep As String) As System.IO.MemoryStream

        Dim objLvewItem As ListViewItem
        Dim sfHeader As New System.Drawing.StringFormat()
        sfHeader.Alignment = StringAlignment.Near
        Dim sfItem As New System.Drawing.StringFormat()
        sfItem.Alignment = StringAlignment.Far

        ' chkConnectedDevice is cleared while the rows are read and set back afterward only if it
        ' was checked before.
        Dim isChecked As Boolean = chkConnectedDevice.Checked
        chkConnectedDevice.Checked = False
        'ＣＳＶをオンメモリーファイルに書き込む
        Dim msStream As New System.IO.MemoryStream()
        Dim sW As New System.IO.StreamWriter(msStream)
        Dim msg As String = g_ClsAppMessage.GetMessage("String191")
        sW.Write(msg)
        sW.Write(vbCrLf)
        ' ReDim 7 gives eight entries, indices 0 to 7, one for each exported column in the same
        ' order as the header line.
        ReDim m_PrintAttr(7)
        With lvwDevice.Columns
            '列ヘッダー
            sW.Write(.Item(.IndexOf(chdSerialNo)).Text)
            sW.Write(sep)
            sW.Write(.Item(.IndexOf(chdModel)).Text)
            sW.Write(sep)
            sW.Write(.Item(.IndexOf(chdStationID)).Text)
            sW.Write(sep)
            sW.Write(.Item(.IndexOf(chdUserID)).Text)
            sW.Write(sep)
            sW.Write(.Item(.IndexOf(chdNextTestDate)).Text)
            sW.Write(sep)
            sW.Write(.Item(.IndexOf(chdNextCalDate)).Text)
            sW.Write(sep)
            sW.Write(.Item(.IndexOf(chdCalInterval)).Text)
            sW.Write(sep)
            sW.Write(.Item(.IndexOf(chdSamInterval)).Text)
            sW.Write(vbCrLf)
            ' Print widths are 90% of the on-screen column widths. For example, a column 100 wide
            ' gets 90 on paper.
            Dim FACTOR_BREATH As Single = 0.9
            m_PrintAttr(0).Width = .Item(.IndexOf(chdSerialNo)).Width * FACTOR_BREATH
            m_PrintAttr(1).Width = .Item(.IndexOf(chdModel)).Width * FACTOR_BREATH
            m_PrintAttr(2).Width = .Item(.IndexOf(chdStationID)).Width * FACTOR_BREATH
            m_PrintAttr(3).Width = .Item(.IndexOf(chdUserID)).Width * FACTOR_BREATH
            m_PrintAttr(4).Width = .Item(.IndexOf(chdNextTestDate)).Width * FACTOR_BREATH
            m_PrintAttr(5).Width = .Item(.IndexOf(chdNextCalDate)).Width * FACTOR_BREATH
            m_PrintAttr(6).Width = .Item(.IndexOf(chdCalInterval)).Width * FACTOR_BREATH
            m_PrintAttr(7).Width = .Item(.IndexOf(chdSamInterval)).Width * FACTOR_BREATH
            m_PrintAttr(0).StrFormat = sfHeader
            m_PrintAttr(1).StrFormat = sfHeader
            m_PrintAttr(2).StrFormat = sfHeader
            m_PrintAttr(3).StrFormat = sfHeader
            m_PrintAttr(4).StrFormat = sfHeader
            m_PrintAttr(5).StrFormat = sfHeader
            ' The first six columns are left-aligned and the last two are right-aligned.
            m_PrintAttr(6).StrFormat = sfItem
            m_PrintAttr(7).StrFormat = sfItem
        End With
        '明細行
        For Each objLvewItem In lvwDevice.Items
            With lvwDevice.Columns
                ' BRAVANIA-6000 rows are left out of the printout, the file and the clipboard.
                If objLvewItem.SubItems(.IndexOf(chdModel)).Text <> "BRAVANIA-6000" Then
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdSerialNo)).Text)
                    sW.Write(sep)
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdModel)).Text)
                    sW.Write(sep)
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdStationID)).Text)
                    sW.Write(sep)
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdUserID)).Text)
                    sW.Write(sep)
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdNextTestDate)).Text)
                    sW.Write(sep)
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdNextCalDate)).Text)
                    sW.Write(sep)
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdCalInterval)).Text)
                    sW.Write(sep)
                    sW.Write(objLvewItem.SubItems(.IndexOf(chdSamInterval)).Text)
                    sW.Write(vbCrLf)
                End If
            End With
        Next

        ' Flush pushes buffered text into the MemoryStream, and Seek rewinds it so readers start
        ' at the title line. The writer is not closed, so the stream stays usable for the caller.
        sW.Flush()
        msStream.Seek(0, System.IO.SeekOrigin.Begin)
        If isChecked Then
            chkConnectedDevice.Checked = isChecked
        End If
        Return msStream

    End Function

    ''' <summary>
    ''' Runs once per printed page. On page 1 it scans the whole stream to compute the total page
    ''' count, then rewinds and caches the title, timestamp and header line. Each page then draws
    ''' those headers and as many rows as fit, and sets HasMorePages while data remains.
    ''' </summary>
    Private Sub pdcDeviceList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Dim ftTitle14 As New System.Drawing.Font(SystemInformation.MenuFont.Name, 14, System.Drawing.FontStyle.Bold)
            Dim ftMsg As New System.Drawing.Font(SystemInformation.MenuFont.Name, 11, System.Drawing.FontStyle.Bold)

            Dim ftPrnt8 As New System.Drawing.Font(Me.Font.Name, 9, System.Drawing.FontStyle.Regular)

            Dim bshForeColor As New System.Drawing.SolidBrush(Drawing.Color.Black)
            Dim penBorder As New System.Drawing.Pen(Drawing.Color.Black, 1)
            Dim penBorder2 As New System.Drawing.Pen(Drawing.Color.Black, 2)
            Dim penBorder1_2 As New System.Drawing.Pen(Drawing.Color.Black, 0.5)
            Dim sep As String = vbTab

            Dim sfLeft As New System.Drawing.StringFormat()
            sfLeft.Alignment = StringAlignment.Near
            Dim sfRight As New System.Drawing.StringFormat()
            sfRight.Alignment = StringAlignment.Far

            ' Line height is the font height scaled by 10/9 plus 2. For example, 15.3 → 17 → 19.
            Dim nLineHeigth As Integer = CInt(ftPrnt8.GetHeight(e.Graphics) / 9 * 10 + 2)

            ' This is how many lines fit between the margins. A 730-unit margin height with
            ' 19-unit lines gives 38.
            Dim totalLine As Integer = e.MarginBounds.Height \ nLineHeigth
            Dim nStartLine As Integer = 0
            Dim nCurLine As Integer
            Dim sNow As String
            Dim sBuf As String
            Dim nHeader As Short = 0
            Dim sbHeader As String

            '１ページ目のみの処理
            If m_CountPage = 1 Then
                'データを走査して総ページ数を算出する
                sNow = m_SRforPrint.ReadLine 'Form名
                ' During the scan, the title and header lines are skipped so only data rows are
                ' counted.
                sNow = m_SRforPrint.ReadLine 'ヘッダー
                m_TotalPage = 1
                Dim DATA_LINES As Integer = 0
                Dim LINES_PER_PAGE As Integer = 0
                ' Each page has 4 header lines: title, page number, a blank line and the column
                ' headers.
                LINES_PER_PAGE = LINES_PER_PAGE + 3
                LINES_PER_PAGE = LINES_PER_PAGE + 1
                nCurLine = LINES_PER_PAGE
                While True
                    sNow = m_SRforPrint.ReadLine
                    If sNow Is Nothing Then
                        Exit While
                    Else
                        DATA_LINES = DATA_LINES + 1
                        nCurLine = nCurLine + 1
                        ' When a row pushes the line count past totalLine − 1 and more text
                        ' remains, 4 header lines are added and counting restarts at 5. With 38
                        ' lines per page and 60 rows, row 34 starts page 2, so LINES_PER_PAGE ends
                        ' at 8.
                        If nCurLine > totalLine - 1 And m_SRforPrint.Peek > -1 Then
                            LINES_PER_PAGE = LINES_PER_PAGE + 3
                            LINES_PER_PAGE = LINES_PER_PAGE + 1
                            nCurLine = 5
                            m_TotalPage = m_TotalPage + 1
                        End If
                    End If
                End While
                ' -Int(-x) is a ceiling, and it replaces the page count from the loop. Continuing
                ' the example, (60 + 8) / 38 = 1.79 gives 2 pages.
                m_TotalPage = (-Int(-((DATA_LINES + LINES_PER_PAGE) / totalLine)))
                m_SRforPrint.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                m_HeaderTitle = m_SRforPrint.ReadLine 'Form名
                ' The timestamp is taken once on page 1, so every page shows the same output time.
                m_HeaderDateTime = Format(Now, "G") '出力日時
            End If
            Dim pnEnd As Integer
            '=========== ページヘッダーの作成 ===============

            'フォーム(一覧表)名
            pnEnd = e.MarginBounds.Top + nStartLine * nLineHeigth
            e.Graphics.DrawString(m_HeaderTitle, _
                                   ftTitle14, bshForeColor, _
                                   e.MarginBounds.Left, pnEnd, sfLeft)

            '出力日時
            e.Graphics.DrawString(m_HeaderDateTime, _
                                   ftMsg, bshForeColor, _
                                   e.MarginBounds.Right, pnEnd, sfRight)
            '===========================================
            nStartLine += 1
            pnEnd = e.MarginBounds.Top + nStartLine * nLineHeigth
            '総ページ数
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, _
                                   ftMsg, bshForeColor, _
                                   e.MarginBounds.Right, pnEnd, sfRight)
            '2行空ける
            nStartLine += 2
            '列ヘッダー
            If m_CountPage = 1 Then
                ' The header line is read only on page 1 and kept in m_LogColName, because later
                ' pages continue from data rows in the reader.
                m_LogColName = m_SRforPrint.ReadLine
            End If
            sBuf = m_LogColName

            pnEnd = e.MarginBounds.Top + nStartLine * nLineHeigth
            Dim col As Integer = 1
            Dim pointX As Integer = 0
            Do While True
                ' Splits the line at each tab. An empty field between two tabs still uses a
                ' column, and the loop stops once the remainder is empty.
                If InStr(sBuf, sep) > 0 Then
                    sbHeader = Microsoft.VisualBasic.Left(sBuf, InStr(sBuf, sep) - 1)
                    sBuf = Mid(sBuf, InStr(sBuf, sep) + 1)
                Else
                    If sBuf = "" Then
                        Exit Do
                    End If
                    sbHeader = sBuf
                    sBuf = ""
                End If

                ' Each field is drawn in a rectangle as wide as its m_PrintAttr entry, starting at
                ' the running x offset. nHeader is 0, so it adds no padding.
                e.Graphics.DrawString(sbHeader, _
                                       ftPrnt8, bshForeColor, _
                                       New System.Drawing.RectangleF(e.MarginBounds.Left + pointX, pnEnd, m_PrintAttr(col - 1).Width + nHeader, ftPrnt8.GetHeight(e.Graphics)), m_PrintAttr(col - 1).StrFormat)
                pointX += m_PrintAttr(col - 1).Width + nHeader
                col = col + 1
            Loop

            '１行空ける
            nStartLine += 1
            nStartLine += 1
            'レコードヘッダーの下部に罫線の追加
            pnEnd += ftTitle14.GetHeight(e.Graphics)
            e.Graphics.DrawLine(penBorder, e.MarginBounds.Left, pnEnd, e.MarginBounds.Right, pnEnd)
            'データの出力
            While nStartLine < totalLine
                sBuf = m_SRforPrint.ReadLine
                If sBuf Is Nothing Then
                    Exit While
                End If

                pnEnd = e.MarginBounds.Top + nStartLine * nLineHeigth
                col = 1
                pointX = 0
                Do While True
                    If InStr(sBuf, sep) > 0 Then
                        sbHeader = Microsoft.VisualBasic.Left(sBuf, InStr(sBuf, sep) - 1)
                        sBuf = Mid(sBuf, InStr(sBuf, sep) + 1)
                    Else
                        If sBuf = "" Then
                            Exit Do
                        End If
                        sbHeader = sBuf
                        sBuf = ""
                    End If

                    e.Graphics.DrawString(sbHeader, _
                                           ftPrnt8, bshForeColor, _
                                           New System.Drawing.RectangleF(e.MarginBounds.Left + pointX, pnEnd, m_PrintAttr(col - 1).Width + nHeader, ftPrnt8.GetHeight(e.Graphics)), m_PrintAttr(col - 1).StrFormat)

                    pointX += m_PrintAttr(col - 1).Width + nHeader

                    col = col + 1
                Loop

                nStartLine += 1

            End While

            ' Advancing m_CountPage makes later pages skip the scan and the header-line read.
            m_CountPage += 1

            ' More pages are requested only if the last read returned a line and Peek shows text
            ' still in the reader. At the end, Peek returns -1.
            If Not sBuf Is Nothing And m_SRforPrint.Peek > -1 Then '印刷データが残っているか
                e.HasMorePages = True
            Else  '印刷データが残っていない

                e.HasMorePages = False
            End If


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            '続行不能例外
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Invoke is synchronous, so a caller on another thread waits until the signal has changed on
    ''' the UI thread.
    ''' </summary>
    Public WriteOnly Property SetPortSignal() As Boolean
        Set(ByVal value As Boolean)
            If InvokeRequired Then
                Me.Invoke(New DelegateBoolean(AddressOf SetPortSignal_), New Object() {value})
            Else
                SetPortSignal_(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' On sets sigPort to GREEN; off sets it to OFF.
    ''' </summary>
    Private Sub SetPortSignal_(ByVal isOn As Boolean)
        If isOn Then
            sigPort.d = Signal.EnumSignal.GREEN
        Else
            sigPort.d = Signal.EnumSignal.OFF
        End If
    End Sub

End Class
