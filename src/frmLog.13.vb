' Prints the calibration and test history for the node selected in tvwHistory. The report button
' decides from that node's image index whether calibration rows, test rows or both are wanted.
' MakeStream then writes a title, both column header lines and tagged rows from lvwPrint and
' lvwPrintTest into a tab-separated memory stream, held by the shared reader m_SRforPrint.
' pdcCalTest_Print reads that stream one page per call, counting total pages on the first call and
' tracking progress in m_CountPage. On each page, prtColumnName prints a section heading and
' column headers whenever the row tag changes. The CSV routines read the same layout (title,
' calibration header, test header, then "_CAL" or "_TEST" rows) and rewrite it to a file or a new
' memory stream, with headings in place of the tags.
Imports DockingPC2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "Windows フォーム デザイナで生成されたコード "

#End Region

#Region "  変数・構造体定義  "

#End Region

#Region "  ボタンイベント  "

    ''' <summary>
    ''' Handles the report button. After confirmation it picks the logs to include from the selected
    ''' node, builds the shared print stream and prints it. Any exception, including the one raised
    ''' when no node is selected, is logged and shown as Message000.
    ''' </summary>
    Private Sub btnReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReport.Click
        Dim Msg As String
        Dim pdc As Printing.PrintDocument
        Dim PrinterName As String
        Dim PrintCal As Boolean
        Dim PrintTest As Boolean
        Dim SepStr As String
        Dim CsvFileName As String
        Dim isCsv As Boolean

        isCsv = False
        ' Tab is the field separator that MakeStream writes and the CSV readers split on;
        ' pdcCalTest_Print hardcodes the same tab, so changing it here alone would break printing.
        SepStr = vbTab
        CsvFileName = ""
        Try
            Msg = g_ClsAppMessage.GetMessage("Message037")
            ' Cancel leaves before anything is built or printed.
            If MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If

            ' An empty PrinterName later leaves the PrintDocument on the system default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
                PrinterName = g_Setting.Printer
            Else
                PrinterName = ""
            End If

            Dim PrintMessage1 As String
            Dim PrintMessage2 As String
            Dim CalNumber As Integer

            PrintMessage1 = ""
            PrintMessage2 = ""
            ' The node's image index minus 2 selects the mode; e.g. image index 5 gives 3
            ' (calibration only) and 6 gives 4 (test only). Any value not listed leaves PrintCal
            ' and PrintTest at their default False, so the stream then holds only the title and
            ' header lines.
            CalNumber = tvwHistory.SelectedNode.ImageIndex - 2

            Select Case CalNumber
                ' Both 19 and 23 include every calibration and test row, with the String510 text
                ' appended to the title.
                Case 19, 23                                                             '全件(キャリ+テスト)選択
                    PrintCal = True                                                         '全キャリ印刷
                    PrintTest = True                                                        '全テスト印刷
                    PrintMessage1 = ""                                                      'テスト結果印刷モード変更[キャリブレーションナンバー印刷なし]
                    PrintMessage2 = g_ClsAppMessage.GetMessage("String510")

                Case 0                                                                  'キャリブレーションルート
                    ' A root node includes both logs. A child node looks at its parent's image
                    ' index minus 5: 0 means calibration only, 1 means test only and anything else
                    ' neither.
                    If tvwHistory.SelectedNode.Parent Is Nothing Then
                        PrintCal = True                                                     '全キャリ選択
                        PrintTest = True                                                    '全テスト選択
                        PrintMessage2 = g_ClsAppMessage.GetMessage("String510")            'テスト結果印刷モード変更[全てのキャリブレーションデータ]
                    Else
                        Select Case tvwHistory.SelectedNode.Parent.ImageIndex - 5
                            Case 0
                                PrintCal = True
                                PrintTest = False
                            Case 1
                                PrintCal = False
                                PrintTest = True
                            Case Else
                                PrintCal = False
                                PrintTest = False
                        End Select
                    End If
                    ' The node text is what prtCalLog and prtTestLog receive in every branch of
                    ' this case.
                    PrintMessage1 = tvwHistory.SelectedNode.Text

                Case 3                                                                  'キャリブレーションＧＯＯＤ
                    PrintCal = True                                                         '選択キャリ印刷
                    PrintTest = False
                    PrintMessage2 = ""                                                      'テスト結果印刷モード変更[キャリブレーションナンバー印刷なし]
                    PrintMessage1 = ""
                    ' Only a parent whose image index is 2 supplies its text; otherwise an empty
                    ' string is passed.
                    If Not tvwHistory.SelectedNode.Parent Is Nothing Then
                        If tvwHistory.SelectedNode.Parent.ImageIndex = 2 Then
                            PrintMessage1 = tvwHistory.SelectedNode.Parent.Text
                        End If
                    End If

                Case 4                                                                  'キャリブレーションＮＧ選択
                    PrintCal = False
                    PrintTest = True                                                        '選択テスト印刷
                    PrintMessage2 = ""                                                      'テスト結果印刷モード変更[キャリブレーションナンバー印刷なし]
                    PrintMessage1 = ""
                    If Not tvwHistory.SelectedNode.Parent Is Nothing Then
                        If tvwHistory.SelectedNode.Parent.ImageIndex = 2 Then
                            PrintMessage1 = tvwHistory.SelectedNode.Parent.Text
                        End If
                    End If

            End Select

            ' These calls come before MakeStream, which serializes whatever rows lvwPrint and
            ' lvwPrintTest hold at that moment.
            If PrintCal Then
                Call prtCalLog(PrintMessage1)
            End If
            If PrintTest Then
                Call prtTestLog(PrintMessage1)
            End If

            Dim newStream As System.IO.MemoryStream
            newStream = MakeStream(SepStr, PrintMessage2, PrintCal, PrintTest)
            ' The stream starts at the title line because MakeStream rewinds it, which the print
            ' handler relies on.
            m_SRforPrint = New System.IO.StreamReader(newStream)
            If isCsv Then
                Call pdcCalTest_Csv(CsvFileName, SepStr)
                Exit Sub
            End If

            pdc = New Printing.PrintDocument

            If PrinterName <> "" Then
                'プリンタが決まっている場合
                pdc.PrinterSettings.PrinterName = PrinterName
            End If

            'Log Printing
            With pdc.DefaultPageSettings.Margins
                ' PrintDocument margins are in hundredths of an inch, so the left margin is 0.1
                ' inch and the bottom margin is 0.8 inch.
                .Left = 10					'printing margin left
                .Right = 40					'printing margin right
                .Top = 40					'printing margin top
                .Bottom = 80                'printing margin bottom
            End With

            pdc.DefaultPageSettings.Landscape = True

            ' pdcCalTest_Print treats page 1 as the signal to count total pages and read the
            ' header lines, so the counter is reset before each print job.
            m_CountPage = 1
            pdc.DocumentName = Application.ProductName 'for TaskManager
            ' The handler runs once per page until it sets HasMorePages to False.
            AddHandler pdc.PrintPage, AddressOf pdcCalTest_Print

            Try
                ' A Win32Exception from Print is caught here without a message; other exceptions
                ' reach the outer handler.
                pdc.Print()
            Catch ex As System.ComponentModel.Win32Exception
            End Try
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

    Private Function MakeStream(ByVal sep As String, ByVal SubTitle As String, ByVal isCal As Boolean, ByVal isTest As Boolean) As System.IO.MemoryStream
        Dim ClmP As Integer
        Dim ColumnHead As ColumnHeader
        Dim ColumnSub As String
        Dim item As ListViewItem
        Dim newStream As System.IO.MemoryStream
        Dim pNode As TreeNode
        Dim sPrefix As String
        Dim wtr As System.IO.StreamWriter

        '//印刷データ用Streamの生成
        ColumnSub = ""
        pNode = tvwHistory.SelectedNode
        sPrefix = ""
        ' Walks from the selected node up to the root, prepending each node's text with three
        ' spaces between levels. Selecting B under root A with SubTitle S gives "A   B   S"; with
        ' no selected node the title is SubTitle alone.
        Do While Not pNode Is Nothing
            ColumnSub = pNode.Text & sPrefix & ColumnSub
            pNode = pNode.Parent
            sPrefix = "   "
        Loop
        ColumnSub = ColumnSub & sPrefix & SubTitle

        newStream = New System.IO.MemoryStream
        ' The writer is flushed at the end but not closed, because closing a StreamWriter also
        ' closes the memory stream the reader needs.
        wtr = New System.IO.StreamWriter(newStream)
        wtr.Write(ColumnSub)
        wtr.Write(vbCrLf)

        'Column Header 
        sPrefix = ""
        ' Headers are joined with sep and have no leading tag, so a header line has one field
        ' fewer than a data line.
        For Each ColumnHead In lvwPrint.Columns
            wtr.Write(sPrefix)
            wtr.Write(ColumnHead.Text)
            sPrefix = sep
        Next
        wtr.Write(vbCrLf)

        sPrefix = ""
        For Each ColumnHead In lvwPrintTest.Columns
            wtr.Write(sPrefix)
            wtr.Write(ColumnHead.Text)
            sPrefix = sep
        Next
        wtr.Write(vbCrLf)

        '//Log Data
        If isCal Then
            ' Each calibration row is "_CAL" plus one field per lvwPrint column. A missing subitem
            ' still writes its separator with an empty value, which keeps later fields in their
            ' columns.
            For Each item In lvwPrint.Items
                wtr.Write("_CAL")
                sPrefix = sep
                For ClmP = 0 To lvwPrint.Columns.Count - 1
                    wtr.Write(sPrefix)
                    If (ClmP >= item.SubItems.Count) Then
                        ' do nothing
                    Else
                        wtr.Write(item.SubItems(ClmP).Text)
                    End If
                    sPrefix = sep
                Next
                wtr.Write(vbCrLf)
            Next
        End If

        If isTest Then
            ' sPrefix still holds sep from the header loops, so test rows also read "_TEST",
            ' separator, field. SubItems(ClmP) is indexed without a count check, so each test item
            ' needs a subitem for every lvwPrintTest column.
            For Each item In lvwPrintTest.Items
                wtr.Write("_TEST")
                For ClmP = 0 To lvwPrintTest.Columns.Count - 1
                    wtr.Write(sPrefix)
                    wtr.Write(item.SubItems(ClmP).Text)
                    sPrefix = sep
                Next
                wtr.Write(vbCrLf)
            Next
        End If
        wtr.Flush()
        ' Rewinding lets the StreamReader built on this stream start reading at the title line.
        newStream.Seek(0, System.IO.SeekOrigin.Begin)
        MakeStream = newStream
    End Function

    ''' <summary>
    ''' Writes the title, a blank line, then each run of same-tagged rows under a localized heading
    ''' and its header line, with the tag removed from every row. FileMode.Create overwrites an
    ''' existing file, and the text is written with Encoding.Default.
    ''' </summary>
    Private Sub pdcCalTest_Csv(ByVal filename As String, ByVal sep As String)
        Dim MsgStr As String
        Dim fs As System.IO.FileStream
        Dim line As String
        Dim sr As System.IO.StreamWriter
        Dim st As String
        Dim st_prv As String
        Dim st_tmp As String

        Try
            fs = New System.IO.FileStream(filename, System.IO.FileMode.Create)
            sr = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
            line = ""
            st_prv = ""
            st = ""

            ' The three header lines are consumed first, leaving the reader at the first data row.
            m_HeaderTitle = m_SRforPrint.ReadLine()
            sr.WriteLine(m_HeaderTitle)
            sr.WriteLine("")
            m_LogColName = m_SRforPrint.ReadLine()
            m_LogColNameTest = m_SRforPrint.ReadLine()
            While True
                line = m_SRforPrint.ReadLine

                ' ReadLine returns Nothing at the end of the stream, and VB compares Nothing equal
                ' to "", so the loop ends at end of data as well as at an empty line.
                If line = "" Then
                    Exit While
                End If
                ' For example, "_CAL<tab>1<tab>OK" gives st "_CAL" and line "1<tab>OK". A line
                ' with no separator makes InStr return 0, so Left gets length -1, throws and lands
                ' in the Catch.
                st = Microsoft.VisualBasic.Left(line, InStr(line, sep) - 1)               'セパレータよりも前の文字列を抽出し、変数stに代入
                line = Mid(line, InStr(line, sep) + 1)              'セパレータよりも後の文字列を抽出し、変数lineに代入
                ' A heading is written only when the tag changes, so each block of rows gets one
                ' heading as long as rows with the same tag are adjacent. Any tag other than
                ' "_CAL" gets the test heading.
                If st <> st_prv Then
                    st_prv = st
                    If st_prv = "_CAL" Then
                        st_tmp = g_ClsAppMessage.GetMessage("String512")    'Calibration Log
                        sr.WriteLine(st_tmp)
                        sr.WriteLine(m_LogColName)
                    Else
                        st_tmp = g_ClsAppMessage.GetMessage("String511")    'Test Log
                        sr.WriteLine(st_tmp)
                        sr.WriteLine(m_LogColNameTest)
                    End If
                End If
                sr.WriteLine(line)
            End While
            ' Closing the writer also closes the FileStream.
            sr.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            MsgStr = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same transformation as pdcCalTest_Csv, but into a new memory stream. The stream
    ''' is returned even if an exception stopped the loop, holding whatever was written before the
    ''' failure.
    ''' </summary>
    Private Function pdcCalTest_CsvMemory(ByVal sep As String) As System.IO.MemoryStream
        Dim newStream As New System.IO.MemoryStream
        Dim MsgStr As String
        Dim line As String
        Dim sr As System.IO.StreamWriter
        Dim st As String
        Dim st_prv As String
        Dim st_tmp As String

        Try
            sr = New System.IO.StreamWriter(newStream)
            line = ""
            st_prv = ""
            st = ""

            m_HeaderTitle = m_SRforPrint.ReadLine()
            sr.WriteLine(m_HeaderTitle)
            sr.WriteLine("")
            m_LogColName = m_SRforPrint.ReadLine()
            m_LogColNameTest = m_SRforPrint.ReadLine()
            While True
                line = m_SRforPrint.ReadLine

                If line = "" Then
                    Exit While
                End If
                st = Microsoft.VisualBasic.Left(line, InStr(line, sep) - 1)               'セパレータよりも前の文字列を抽出し、変数stに代入
                line = Mid(line, InStr(line, sep) + 1)              'セパレータよりも後の文字列を抽出し、変数lineに代入
                If st <> st_prv Then
                    st_prv = st
                    If st_prv = "_CAL" Then
                        st_tmp = g_ClsAppMessage.GetMessage("String512")    'Calibration Log
                        sr.WriteLine(st_tmp)
                        sr.WriteLine(m_LogColName)
                    Else
                        st_tmp = g_ClsAppMessage.GetMessage("String511")    'Test Log
                        sr.WriteLine(st_tmp)
                        sr.WriteLine(m_LogColNameTest)
                    End If
                End If
                sr.WriteLine(line)
            End While
            ' Without Flush the writer's buffered text would not reach newStream. The writer is
            ' left open because closing it would close the returned stream.
            sr.Flush()
            newStream.Seek(0, System.IO.SeekOrigin.Begin)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            MsgStr = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        pdcCalTest_CsvMemory = newStream
    End Function

    ''' <summary>
    ''' Prints one page from m_SRforPrint per call. Rows are counted in cnt_r steps of lineHeight
    ''' from the top margin. typStr restarts empty on every call, so the first row of each page
    ''' reprints its section heading and column headers.
    ''' </summary>
    Private Sub pdcCalTest_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim MsgStr As String
        Dim bshFore As SolidBrush
        Dim cnt_r As Integer
        Dim cnt_t As Integer
        Dim dataLines As Integer
        Dim fntTitle As Font
        Dim fntPage As Font
        Dim fntLogStrCalTest As Font
        Dim strLine As String
        Dim ColCount As Integer  '可読性を分かり易くするため、変数のスコープに依る初期化をわざとしていない。
        Dim ColOfs As Integer    '可読性を分かり易くするため、変数のスコープに依る初期化をわざとしていない。
        Dim ofs As Short
        Dim iLineCount As Integer
        Dim lineHeight As Integer
        Dim penPrint As Pen
        Dim penLine As Pen
        Dim sep As String
        Dim StrAlignNear As StringFormat
        Dim StrAlignFar As StringFormat
        Dim StrAlignCenter As StringFormat
        Dim typStr As String
        Dim typStrSub As String
        Dim y As Integer
        Dim wStr As String
        Dim headerfooterLines As Integer

        Try
            'プリンタ用に処理の開始
            fntTitle = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            fntPage = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            fntLogStrCalTest = m_fntCalTest
            bshFore = New SolidBrush(Color.Black)
            penPrint = New Pen(Color.Black, 1)
            penLine = New Pen(Color.Black, 2)
            StrAlignNear = New StringFormat
            StrAlignNear.Alignment = StringAlignment.Near
            StrAlignFar = New StringFormat
            StrAlignFar.Alignment = StringAlignment.Far
            StrAlignCenter = New StringFormat
            StrAlignCenter.Alignment = StringAlignment.Center
            'セパレータの設定
            sep = vbTab
            ' Row height is the font height in the printer Graphics units plus 2 for spacing.
            lineHeight = fntLogStrCalTest.GetHeight(e.Graphics) + 2
            iLineCount = e.MarginBounds.Height \ lineHeight
            ' Rounds the row count down so that the count minus 6 is a multiple of 3. For example,
            ' 47 fitting rows gives (47-6)/3 = 13.67, truncated to 13, so 13*3+6 = 45 rows.
            iLineCount = (Fix((iLineCount - 6) / 3) * 3) + 6

            strLine = ""
            cnt_r = 0
            ofs = 0
            typStr = ""
            typStrSub = ""

            '最後のページの計算
            If m_CountPage = 1 Then
                'ヘッダー情報は読み飛ばす
                strLine = m_SRforPrint.ReadLine 'Title                   (無視)
                strLine = m_SRforPrint.ReadLine 'Calibration Column Name (無視)
                strLine = m_SRforPrint.ReadLine 'Test Column Name        (無視)

                ' On the first page only, the whole stream is scanned once to estimate the page
                ' count and then rewound.
                m_TotalPage = 1
                dataLines = 0
                headerfooterLines = 0
                ' Three rows are reserved for the title, the page number and a blank row at the
                ' top.
                headerfooterLines = headerfooterLines + 3
                cnt_t = headerfooterLines
                While True
                    strLine = m_SRforPrint.ReadLine
                    If strLine Is Nothing Then
                        Exit While
                    End If
                    If InStr(strLine, sep) > 0 Then
                        wStr = Microsoft.VisualBasic.Left(strLine, InStr(strLine, sep) - 1)
                        If wStr = "_CAL" Or wStr = "_TEST" Then
                            ' Each change of row tag adds three rows (blank, section heading,
                            ' column header), matching what prtColumnName advances.
                            If wStr <> typStrSub Then
                                headerfooterLines = headerfooterLines + 3   'Blank , Cal or Test, Column Header
                                typStrSub = wStr
                                cnt_t = cnt_t + 3
                            End If
                        End If
                    End If

                    dataLines = dataLines + 1
                    cnt_t = cnt_t + 1
                    ' When a page fills, six more rows are charged for the next page's header and
                    ' repeated section heading, and the running count restarts at 7.
                    If cnt_t > iLineCount Then
                        headerfooterLines = headerfooterLines + 3
                        headerfooterLines = headerfooterLines + 3   'Blank, TotalPage,DateTime
                        cnt_t = 7
                        m_TotalPage = m_TotalPage + 1
                    End If
                End While

                ' -Int(-x) rounds up, giving the ceiling of all counted rows over rows per page.
                ' For example, 100 data rows plus 12 header rows at 45 rows per page gives 112/45
                ' = 2.49, so 3 pages. This replaces the count kept in the loop.
                m_TotalPage = CInt(-Int(-(dataLines + headerfooterLines) / iLineCount))

                'ヘッダー情報用ストリームの先頭へ
                m_SRforPrint.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
                'ヘッダー情報（タイトル、日時）を記録しておく
                m_HeaderTitle = m_SRforPrint.ReadLine      'Title
                ' The time is captured once, so every page shows the same print time in general
                ' date/time format.
                m_HeaderDateTime = Format(Now, "G")        'DateTime
            End If

            'ヘッダーを印刷
            y = e.MarginBounds.Top + (CInt(cnt_r * lineHeight))
            ' Row 0 holds the title on the left and the print time right-aligned.
            e.Graphics.DrawString(m_HeaderTitle, fntTitle, bshFore, e.MarginBounds.Left, y, StrAlignNear)
            e.Graphics.DrawString(m_HeaderDateTime, fntPage, bshFore, e.MarginBounds.Right, y, StrAlignFar)
            cnt_r = cnt_r + 1

            y = e.MarginBounds.Top + (CInt(cnt_r * lineHeight))
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, fntPage, bshFore, e.MarginBounds.Right, y, StrAlignFar)
            ' The page number sits on row 1; skipping to row 3 leaves a blank row before the data.
            cnt_r = cnt_r + 2

            ' After the rewind and the title read, the next two lines are the column headers,
            ' saved for prtColumnName; later pages reuse the saved copies.
            If m_CountPage = 1 Then
                'ColumnHeaderは記録しておく
                m_LogColName = m_SRforPrint.ReadLine()      'Calibration Column Name
                m_LogColNameTest = m_SRforPrint.ReadLine()  'Test Column Name
            End If

            While cnt_r < iLineCount

                strLine = m_SRforPrint.ReadLine
                ' End of data (Nothing) or an empty line stops the page early.
                If strLine = "" Then
                    Exit While
                End If
                ColCount = 1
                ColOfs = 0
                ' Splits the row on sep one field at a time. The first field is the tag, and each
                ' later field is drawn into the next column. An empty field between two separators
                ' is still drawn and still advances the column, which keeps alignment.
                While True
                    If InStr(strLine, sep) > 0 Then
                        wStr = Microsoft.VisualBasic.Left(strLine, InStr(strLine, sep) - 1)
                        strLine = Mid(strLine, InStr(strLine, sep) + 1)
                    Else
                        If strLine = "" Then
                            Exit While
                        Else
                            wStr = strLine
                            strLine = ""
                        End If
                    End If
                    If wStr = "_CAL" Or wStr = "_TEST" Then
                        ' prtColumnName advances cnt_r by 3 through its ByRef argument, so the
                        ' following data fields print below the new headers.
                        If wStr <> typStr Then
                            typStr = wStr
                            If typStr = "_CAL" Then
                                wStr = g_ClsAppMessage.GetMessage("String512")    'Calibration Log
                                Call prtColumnName(m_LogColName, cnt_r, wStr, ofs, e, sep)
                            Else
                                wStr = g_ClsAppMessage.GetMessage("String511")    'Test Log
                                Call prtColumnName(m_LogColNameTest, cnt_r, wStr, ofs, e, sep)
                            End If
                        End If
                    Else
                        'display character of log.
                        y = e.MarginBounds.Top + (CInt(cnt_r * lineHeight))
                        ' Column ColCount takes width and alignment from m_PrintAttr(ColCount -
                        ' 1); ofs stays 0 here, so widths come from m_PrintAttr alone.
                        e.Graphics.DrawString(wStr, fntLogStrCalTest, bshFore, New System.Drawing.RectangleF(e.MarginBounds.Left + ColOfs, y, m_PrintAttr(ColCount - 1).Width + ofs, fntLogStrCalTest.GetHeight(e.Graphics)), m_PrintAttr(ColCount - 1).StrFormat)
                        ColOfs = ColOfs + (m_PrintAttr(ColCount - 1).Width + ofs)
                        ColCount = ColCount + 1
                    End If
                End While
                cnt_r = cnt_r + 1
            End While

            m_CountPage = m_CountPage + 1
            ' Peek returns -1 once the reader is exhausted, which marks this as the last page;
            ' m_CountPage has already been advanced for the next call.
            If m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            MsgStr = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Only objects created in this call are disposed. fntLogStrCalTest is the shared
            ' m_fntCalTest and stays alive for later pages.
            If Not fntTitle Is Nothing Then fntTitle.Dispose()
            If Not fntPage Is Nothing Then fntPage.Dispose()
            If Not bshFore Is Nothing Then bshFore.Dispose()
            If Not penPrint Is Nothing Then penPrint.Dispose()
            If Not penLine Is Nothing Then penLine.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Prints a section heading and its column header row, then rules a line beneath them. In total
    ''' it advances the caller's cnt_r by 3: one blank row, the heading row and the header row.
    ''' </summary>
    Private Sub prtColumnName(ByVal line As String, _
                              ByRef cnt_r As Integer, _
                              ByVal TyepStr As String, _
                              ByVal ofs As Short, _
                              ByVal e As Printing.PrintPageEventArgs, _
                              ByVal sep As String)
        Dim bshFore As SolidBrush
        Dim penLine As Pen
        Dim StrAlignNear As StringFormat
        Dim StrAlignFar As StringFormat
        Dim StrAlignCenter As StringFormat
        Dim ColCount As Integer
        Dim ColOfs As Integer
        Dim lineHeight As Integer
        Dim y As Integer
        Dim dy As Single
        Dim fntLogStrCalTest As Font
        Dim fntSpace As Font

        fntLogStrCalTest = m_fntCalTest
        bshFore = New SolidBrush(Color.Black)
        penLine = New Pen(Color.Black, 1)
        fntSpace = New Font(SystemInformation.MenuFont.Name, 3.75, FontStyle.Regular)

        ' Uses the same row height as pdcCalTest_Print, so both routines agree on row positions.
        lineHeight = fntLogStrCalTest.GetHeight(e.Graphics) + 2

        StrAlignNear = New StringFormat
        StrAlignNear.Alignment = StringAlignment.Near
        StrAlignFar = New StringFormat
        StrAlignFar.Alignment = StringAlignment.Far
        StrAlignCenter = New StringFormat
        StrAlignCenter.Alignment = StringAlignment.Center

        ' Moves down one row to leave a blank row above the heading.
        cnt_r = cnt_r + 1

        y = e.MarginBounds.Top + (CInt(cnt_r * lineHeight))
        e.Graphics.DrawString(TyepStr, fntLogStrCalTest, bshFore, e.MarginBounds.Left, y, StrAlignNear)
        dy = 0
        ColCount = 1
        ColOfs = 0
        Dim wStr As String

        ' Headers are split on sep like data rows and drawn with the same m_PrintAttr widths and
        ' formats, so each header sits over its column. The header line has no tag, so its first
        ' field uses m_PrintAttr(0). Headers are placed one font height below the heading.
        Do While True
            If InStr(line, sep) > 0 Then
                wStr = Microsoft.VisualBasic.Left(line, InStr(line, sep) - 1)
                line = Mid(line, InStr(line, sep) + 1)
            Else
                If line = "" Then
                    Exit Do
                Else
                    wStr = line
                    line = ""
                End If
            End If
            'display character of log.
            e.Graphics.DrawString(wStr, fntLogStrCalTest, bshFore, New System.Drawing.RectangleF(e.MarginBounds.Left + ColOfs, y + fntLogStrCalTest.GetHeight(e.Graphics) + dy, m_PrintAttr(ColCount - 1).Width + ofs, fntLogStrCalTest.GetHeight(e.Graphics)), m_PrintAttr(ColCount - 1).StrFormat)
            ColOfs = ColOfs + (m_PrintAttr(ColCount - 1).Width + ofs)
            ColCount = ColCount + 1
        Loop
        ' Accounts for the heading and header rows, so the caller's next row starts below them.
        cnt_r = cnt_r + 2
        y = y + fntLogStrCalTest.GetHeight(e.Graphics) * 2
        ' The rule is drawn two font heights below the heading row, across the full margin width,
        ' under the column headers.
        e.Graphics.DrawLine(penLine, e.MarginBounds.Left, y, e.MarginBounds.Right, y)
        bshFore.Dispose()
        penLine.Dispose()
        fntSpace.Dispose()
    End Sub
End Class
