' Shows the rows of one stored log in a list view and lets the user print them, save them as a
' file or copy them to the clipboard. The caller sets the Log properties before the form loads.
' The Load handler then picks one of three fill routines by LogType (1, 0 or any other value).
' Each routine reads LOG_HEAD for column labels, works out a time window and fills lvwLogList from
' the matching table. Print, save and clipboard all start from MakeLogStream, which turns the
' current list into separated text lines, so they export what is on screen. Printing hands that
' text to a PrintDocument whose per-page handler, chosen by the same LogType test, keeps its
' reader, page counters and repeated header text in form fields between page events.
Imports System.IO
Imports System.Drawing.Printing

''' <summary>
''' LogType decides the layout in three places: the Load dispatch, MakeLogStream's title and
''' btnPrint's choice of page handler. All three test 1, then 0, and treat every other value alike,
''' so a new type has to be added to each of them.
''' </summary>
Public Class frmSnap

#Region " <整理番号1=""P-2.00 0-00"" >  Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' Matched against LOG_HEAD.SEQNO in the header queries that build the gas column labels; it is
    ''' concatenated into the SQL text as a number.
    ''' </summary>
    Public Property LogID() As Integer
        Set(ByVal Value As Integer)
            m_LogID = Value
        End Set
        Get
            Return m_LogID
        End Get
    End Property
    ''' <summary>
    ''' Used for the window title, the serial number box and the SerialNo filter of every data
    ''' query, where single quotes are doubled before it is placed in the SQL text.
    ''' </summary>
    Public Property LogSerialNo() As String
        Set(ByVal Value As String)
            m_LogSerialNo = Value
        End Set
        Get
            Return m_LogSerialNo
        End Get
    End Property
    Public Property LogSamID() As String
        Set(ByVal Value As String)
            m_LogSamID = Value
        End Set
        Get
            Return m_LogSamID
        End Get
    End Property
    ''' <summary>
    ''' Goes into the window title, the first line of the exported text and, for type 0 and the
    ''' other types, the Model filter of the power-event searches.
    ''' </summary>
    Public Property LogModel() As String
        Set(ByVal Value As String)
            m_LogModel = Value
        End Set
        Get
            Return m_LogModel
        End Get
    End Property
    ''' <summary>
    ''' 1 selects the leak layout, 0 the normal snapshot layout, and any other value the benzene
    ''' layout. It must be set before the form loads, because the Load handler reads it once to fill
    ''' the list.
    ''' </summary>
    Public Property LogType() As Integer
        Set(ByVal Value As Integer)
            m_LogType = Value
        End Set
        Get
            Return m_LogType
        End Get
    End Property
    ''' <summary>
    ''' Reference time of the sample: the power-event searches look for events strictly before and
    ''' after it, and when no event is found before it, it becomes both ends of the time range.
    ''' </summary>
    Public Property LogSamDate() As Date
        Set(ByVal Value As Date)
            m_LogSamDate = Value
        End Set
        Get
            Return m_LogSamDate
        End Get
    End Property
#End Region

    Private m_LogID As Integer
    Private m_LogSerialNo As String
    Private m_LogSamID As String
    Private m_LogModel As String
    Private m_LogType As Integer
    Private m_LogSamDate As Date
    ''' <summary>
    ''' Start and end of the inclusive Dates range used by the data query. The normal and benzene
    ''' routines derive them from power events; the leak routine reads them right after its PonPoff
    ''' call.
    ''' </summary>
    Private m_LogStart As Date
    Private m_LogEnd As Date

    ''' <summary>
    ''' Reader over the text from MakeLogStream. The page handlers read it line by line across
    ''' several PrintPage events, so its position is the only record of how far printing has
    ''' reached.
    ''' </summary>
    Private m_SRforPrint As System.IO.StreamReader
    ''' <summary>
    ''' Reset to 1 by btnPrint before every print job. The handlers treat 1 as the first page, where
    ''' they count pages and read the header lines, and add one after each page.
    ''' </summary>
    Private m_CountPage As Integer   '印刷ページカウンタ
    ''' <summary>
    ''' Set on the first page from a line count, then only read when drawing the n / total caption.
    ''' </summary>
    Private m_TotalPage As Integer   '総印刷ページ数
    ''' <summary>
    ''' Title and print time are captured on the first page and redrawn unchanged at the top of
    ''' every later page.
    ''' </summary>
    Private m_HeaderTitle As String = ""
    Private m_HeaderDateTime As String = ""

    ''' <summary>
    ''' Column-name line of the exported text. It is read once on the first page and reused, so
    ''' continuation pages repeat the column headings without touching the reader.
    ''' </summary>
    Private m_LogColName As String = ""

    Private m_DoNotExec As Boolean = True

    ''' <summary>
    ''' Builds a tab-separated copy of the list, opens a reader over it and starts a PrintDocument.
    ''' The drawing itself happens in the PrintPage handler picked below, one call per page.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Dim ms As MemoryStream
        Dim prtdoc As PrintDocument
        Dim prtname As String
        Dim msg As String

        Try
            msg = g_ClsAppMessage.GetMessage("Message037")
            ' Cancel on the confirmation ends the handler before any stream or document is
            ' created.
            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Return
            End If

            '***************************************************
            'プリンタデバイスを取得する
            '***************************************************

            If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
                ' The configured printer is used only when ExistPrinter reports it. Otherwise
                ' prtname stays empty, PrinterName is never set, and the PrintDocument keeps its
                ' default printer.
                prtname = g_Setting.Printer
            Else
                prtname = ""
            End If

            ' Tab is the separator here whatever the save separator is, because the page handlers
            ' split every line on vbTab.
            ms = MakeLogStream(vbTab)
            ' The reader is kept in a field rather than a local, because the page handlers go on
            ' reading from it after this method has started the print.
            m_SRforPrint = New System.IO.StreamReader(ms)


            prtdoc = New PrintDocument

            If prtname <> "" Then
                prtdoc.PrinterSettings.PrinterName = prtname
            End If
            ' Margins are in hundredths of an inch. The page handlers lay out rows inside the
            ' resulting MarginBounds, so a larger top or bottom margin means fewer rows per page.
            prtdoc.DefaultPageSettings.Margins.Left = 10
            prtdoc.DefaultPageSettings.Margins.Right = 40
            prtdoc.DefaultPageSettings.Margins.Top = 40
            prtdoc.DefaultPageSettings.Margins.Bottom = 80
            prtdoc.DefaultPageSettings.Landscape = True   ' 水平方向の印刷

            ' Must be 1 before Print starts. Each handler recognises the first page by this value
            ' and only then counts pages, rewinds the reader and reads the title and header lines.
            m_CountPage = 1   '印刷ページカウンタ
            prtdoc.DocumentName = Application.ProductName

            ' The handler chosen must match the column layout the list was filled with, since each
            ' handler draws columns at fixed x offsets of its own.
            If m_LogType = 1 Then
                AddHandler prtdoc.PrintPage, AddressOf pdcListLeak_Print
            ElseIf m_LogType = 0 Then
                AddHandler prtdoc.PrintPage, AddressOf pdcListSnap_Print
            Else
                AddHandler prtdoc.PrintPage, AddressOf pdcListBenzene_Print
            End If

            Try
                ' Print raises the PrintPage events before it returns, so all pages have been
                ' drawn by the time control comes back here.
                prtdoc.Print()
            Catch ex As System.ComponentModel.Win32Exception
                ' A Win32Exception thrown while printing is caught here and only its error code
                ' goes to the debug output. Unlike other errors, it is neither logged nor shown to
                ' the user.
                System.Diagnostics.Debug.WriteLine(ex.ErrorCode)
            End Try

        Catch ex As System.Exception
            ' Any other failure is written to the application log with its stack trace and
            ' reported with the generic Message000 text. The other handlers of the form use the
            ' same pattern.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the list as text after the user picks a file name. The shared separater value is used
    ''' here instead of the tab that printing and the clipboard use.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim msg As String

        Try
            Dim SFD As New System.Windows.Forms.SaveFileDialog

            ' Proposes a name and a csv filter. OverwritePrompt makes the dialog ask before an
            ' existing file is chosen, and FileMode.Create below then truncates that file.
            SFD.FileName = "Sample.csv"
            SFD.OverwritePrompt = True
            SFD.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"

            If SFD.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Return
            End If

            Dim fs As FileStream

            Dim ms As MemoryStream = MakeLogStream(separater)
            Dim sr As IO.StreamReader = New IO.StreamReader(ms)

            Dim wData As String
            ' The whole export is read into one string first, decoded from the UTF-8 that
            ' MakeLogStream's writer produced.
            wData = sr.ReadToEnd
            sr.Close()

            fs = New FileStream(SFD.FileName, FileMode.Create)
            ' Encoding.Default is the system's ANSI code page, so the saved file is written in
            ' that encoding rather than in the UTF-8 used inside the memory stream.
            Dim w As StreamWriter = New StreamWriter(fs, System.Text.Encoding.Default)
            w.Write(wData)
            ' Closing the writer flushes it and also closes the FileStream underneath it.
            w.Close()

        Catch ex As System.Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the list as tab-separated text, the same content that printing reads.
    ''' </summary>
    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Dim msg As String

        Try

            Dim ms As MemoryStream = MakeLogStream(vbTab)
            Dim sr As IO.StreamReader = New IO.StreamReader(ms)

            Dim wData As String
            wData = sr.ReadToEnd
            sr.Close()

            ' Passing True asks Windows to keep the data on the clipboard after this program
            ' exits.
            System.Windows.Forms.Clipboard.SetDataObject(wData, True)

        Catch ex As System.Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

#Region " <整理番号2=""P-2.00 0-00"" >  印刷・変換処理 "

    Private Function MakeLogStream(ByVal sep As String) As MemoryStream
        Dim ms As MemoryStream = New MemoryStream
        ' The StreamWriter uses its default UTF-8 encoding, which the StreamReader wrapped around
        ' the returned stream reads back.
        Dim sw As StreamWriter = New StreamWriter(ms)
        Dim col, item As Object
        Dim text_sep As String = ""
        Dim i As Integer
        Dim logTitleName As String

        ' Picks the type title the same way as the Load handler's window title: String133 for type
        ' 1, String134 for type 0 and String135 otherwise.
        If m_LogType = 1 Then
            logTitleName = g_ClsAppMessage.GetMessage("String133")
        ElseIf m_LogType = 0 Then
            logTitleName = g_ClsAppMessage.GetMessage("String134")
        Else
            logTitleName = g_ClsAppMessage.GetMessage("String135")
        End If

        sw.Write(m_LogModel & " " & logTitleName)
        sw.Write(vbCrLf)

        sw.Write(g_ClsAppMessage.GetMessage("String141"))
        sw.Write(sep)
        sw.Write(g_ClsAppMessage.GetMessage("String142"))
        sw.Write(vbCrLf)

        sw.Write(lblDateTime.Text)
        sw.Write(sep)
        sw.Write(txtDateTime.Text)
        sw.Write(vbCrLf)

        sw.Write(lblSerialNo.Text)
        sw.Write(sep)
        sw.Write(txtSerialNo.Text)
        sw.Write(vbCrLf)

        ' text_sep starts empty and becomes sep after the first field. Fields are therefore
        ' separated, with nothing before the first or after the last; with a tab, headings A, B
        ' and C become A, tab, B, tab, C.
        text_sep = ""
        For Each col In lvwLogList.Columns
            sw.Write(text_sep)
            sw.Write(CType(col, ColumnHeader).Text)
            text_sep = sep
        Next
        sw.Write(vbCrLf)

        For Each item In lvwLogList.Items
            text_sep = ""
            ' Each item is written with exactly as many fields as there are columns, so every item
            ' needs at least that many subitems or SubItems(i) throws. The fill routines add one
            ' cell per column, blanks included.
            For i = 0 To lvwLogList.Columns.Count - 1
                sw.Write(text_sep)
                sw.Write(CType(item, ListViewItem).SubItems(i).Text)
                text_sep = sep
            Next i
            sw.Write(vbCrLf)
        Next item

        ' The writer is flushed rather than closed, because closing it would also close the
        ' MemoryStream being returned. The rewind makes the first read start at the title line.
        sw.Flush()
        ms.Seek(0, SeekOrigin.Begin)
        Return ms
    End Function

    ' リーク試験記録の印刷用描画処理
    Private Sub pdcListLeak_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Draws one page of the leak layout each time PrintPage fires; page 1 also counts pages,
        ' rewinds the reader and draws the report header. Rows sit on a grid of stdHight-high
        ' lines from MarginBounds.Top. Row 0 holds the title and print time, row 1 the n / total
        ' caption. On page 1 the report header block follows, on later pages the column headings
        ' come straight after. Data rows then fill the page until linesPerPage rows are used.
        Dim msg As String

        Try
            Dim cnt As Integer   ' 行カウンタ

            Dim titleFont As Font
            Dim headerFont As Font
            Dim printFont As Font
            Dim printBrush As SolidBrush
            Dim thinPen As Pen = New Pen(Color.Black, 1)
            Dim thickPen As Pen = New Pen(Color.Black, 2)
            Dim strFormat As StringFormat   ' 印刷方法
            Dim strFormatRight As StringFormat   ' 印刷方法

            Dim stTop As Integer    ' 印刷開始上端座標

            Dim str_upper As String
            ' Every line of the export is split on tabs, which is why btnPrint builds the stream
            ' with vbTab.
            Dim splitStr = vbTab

            '**********************************************
            ' データの解析
            '**********************************************
            Dim wD2 As String   ' データ
            Dim s2 As String
            Dim cntras As Integer   ' 行カウンタ

            ' Set below as MarginBounds.Height \ stdHight, so 730 / 16 = 45.6 gives 45 rows.
            Dim linesPerPage As Integer        '  一頁当たりの行数
            Dim stdHight As Integer            '　基本タイトル幅
            Dim estimateTotalRows As Integer

            '**********************************************
            ' フォントの作成
            '**********************************************
            titleFont = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            ' All three fonts take their face from the system menu font and differ only in size
            ' and weight. printFont also sets the row height, so a larger size means fewer rows
            ' per page.
            headerFont = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            printFont = New Font(SystemInformation.MenuFont.Name, 9)

            '**********************************************
            ' ブラシの作成
            '**********************************************
            printBrush = New SolidBrush(Color.Black)

            '**********************************************
            ' 印刷方式の定義
            '**********************************************
            strFormat = New StringFormat
            strFormat.Alignment = StringAlignment.Near

            strFormatRight = New StringFormat
            ' Far alignment makes the x coordinate the right edge of the text. The date, the page
            ' caption and the right-aligned columns end flush at fixed positions this way.
            strFormatRight.Alignment = StringAlignment.Far

            '**********************************************
            ' 行幅の定義
            '**********************************************
            stdHight = printFont.GetHeight(e.Graphics) + 2

            '**********************************************
            ' 一頁に印刷できる行数の解析
            '**********************************************
            linesPerPage = e.MarginBounds.Height \ stdHight

            '**********************************************
            ' 行カウンタ
            '**********************************************
            cnt = 0

            '初めて
            If m_CountPage = 1 Then
                '行数の算出
                wD2 = m_SRforPrint.ReadLine()  ' ヘッドデータ行を捨てる

                ' The count loop below reads every remaining line, headers included, so totalCount
                ' covers all lines after the title. estimateTotalRows starts at 5 for the title
                ' and header rows. It gains 4 for each further page the loop predicts, the rows a
                ' continuation page spends on its own title, caption and headings.
                m_TotalPage = 1      '　総ページの初期化
                Dim totalCount As Integer
                totalCount = 0
                estimateTotalRows = 0
                estimateTotalRows = estimateTotalRows + 3   ' タイトル
                estimateTotalRows = estimateTotalRows + 3   ' ヘッダー部分
                estimateTotalRows = estimateTotalRows - 1   ' 開始行数調整
                cntras = estimateTotalRows
                Do
                    wD2 = m_SRforPrint.ReadLine()   ' データ
                    If wD2 Is Nothing Then Exit Do
                    totalCount = totalCount + 1     ' 行をカウント
                    cntras = cntras + 1
                    ' cntras simulates the row counter: a page counts as full once cntras passes
                    ' linesPerPage - 1, but only while Peek shows more text, so a list ending
                    ' exactly at a page break adds no empty page. The next simulated page restarts
                    ' at 5.
                    If cntras > linesPerPage - 1 And m_SRforPrint.Peek > -1 Then
                        estimateTotalRows = estimateTotalRows + 3  ' 継続ページ
                        estimateTotalRows = estimateTotalRows + 1  ' リスト項目
                        cntras = 5
                        m_TotalPage = m_TotalPage + 1 '　総ページのカウント
                    End If

                Loop

                ' -Int(-x) rounds up, since Int rounds toward minus infinity. Take linesPerPage 45
                ' and 100 list items: totalCount is 104 (three header lines, the headings line and
                ' 100 rows). The loop adds two pages, so estimateTotalRows is 13. 117 / 45 = 2.6
                ' and Int(-2.6) = -3, giving 3 pages. This result replaces the count kept inside
                ' the loop.
                m_TotalPage = (-Int(-(totalCount + estimateTotalRows) / linesPerPage))
                ' The loop read to the end, leaving nothing buffered in the reader. The next
                ' ReadLine therefore reads from the rewound stream and gets the title line again.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                ' タイトルの設定
                m_HeaderTitle = m_SRforPrint.ReadLine()  ' タイトル
                ' Format "G" gives the general date with long time of the current culture. Taking
                ' it once keeps the same time on every page.
                m_HeaderDateTime = Format(Now, "G")    ' 印刷処理中の時刻を採用
            End If

            ' タイトルを印刷する。
            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight

            '**********************************************
            ' タイトルを印刷
            '**********************************************
            e.Graphics.DrawString(m_HeaderTitle, titleFont, printBrush, e.MarginBounds.Left, stTop, strFormat)

            '**********************************************
            ' 日付を印刷
            '**********************************************
            e.Graphics.DrawString(m_HeaderDateTime, headerFont, printBrush, e.MarginBounds.Right, stTop, strFormatRight)
            cnt = cnt + 1

            ' ページカウントの印字
            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight
            ' Shows a caption such as 2 / 3. m_CountPage is incremented only after the page is
            ' drawn, so here it is the number of the page being drawn.
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, headerFont, printBrush, e.MarginBounds.Right, stTop, strFormatRight)
            ' Skipping two rows leaves a blank row under the caption, so headings or the report
            ' header start at row 3.
            cnt = cnt + 2

            '**********************************************
            'リストタイトル抽出
            '**********************************************
            If m_CountPage = 1 Then
                ' DrawReportHeader reads the three header lines and advances cnt by 6 through its
                ' ByRef parameter. On page 1 the headings therefore land on row 9 instead of row
                ' 3.
                DrawReportHeader(cnt, e)  'ヘッダー

                ' This read must come after DrawReportHeader, because the headings line follows
                ' the three header lines in the stream.
                m_LogColName = m_SRforPrint.ReadLine()  ' 属性（カラム名）を読み込み
            End If

            str_upper = m_LogColName

            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight

            ' Left takes the text before the first tab and Mid drops it together with the tab,
            ' peeling off one field per pair. A line with no tab left makes InStr return 0, so
            ' Left gets -1 and throws. The Catch then reports it, and HasMorePages stays False,
            ' ending the print. The leak list has at least six columns, enough tabs for these five
            ' fixed fields.
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            ' The first field, the row number, is right aligned to end 40 units from the left
            ' margin; the other fixed fields start at fixed offsets.
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 40, stTop, strFormatRight)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 50, stTop, strFormat)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 150, stTop, strFormat)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 270, stTop, strFormat)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 350, stTop, strFormat)

            '項目
            cntras = 1
            ' Remaining fields are gas columns, right-aligned with right edges at Left + 500 + 100
            ' × cntras, that is 600 and 700 from the margin. A field with no tab after it is the
            ' last one. An empty remainder ends the loop, so a trailing empty field is not drawn.
            Do

                '**********************************************
                ' データの解析
                '**********************************************
                If InStr(str_upper, splitStr, vbBinaryCompare) > 0 Then
                    s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                    str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                Else
                    If str_upper = "" Then
                        Exit Do
                    Else
                        s2 = str_upper
                        str_upper = ""
                    End If
                End If

                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 500 + 100 * cntras, stTop, strFormatRight)
                cntras = cntras + 1
            Loop


            cnt = cnt + 1
            ' The thin rule under the headings sits one font height below the top of their row,
            ' inside the stdHight spacing.
            stTop = stTop + printFont.GetHeight(e.Graphics)

            '列間の罫線
            e.Graphics.DrawLine(thinPen, e.MarginBounds.Left, stTop, e.MarginBounds.Right, stTop)

            '**********************************************
            ' 一頁内の行印刷
            '**********************************************
            Do While (cnt < linesPerPage)

                '**********************************************
                ' データの行読み込み
                '**********************************************
                str_upper = m_SRforPrint.ReadLine()
                ' Nothing means the text is used up. str_upper stays Nothing, which the
                ' HasMorePages test below reads as the end of the job.
                If str_upper Is Nothing Then Exit Do

                '*******************************************
                ' y座標の定義
                '**********************************************
                stTop = e.MarginBounds.Top + cnt * stdHight

                ' Data lines are split exactly like the headings, with the same five fixed fields
                ' followed by the gas fields.
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 40, stTop, strFormatRight)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 50, stTop, strFormat)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 150, stTop, strFormat)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 290, stTop, strFormat)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 350, stTop, strFormat)

                '項目
                cntras = 1
                Do

                    '**********************************************
                    ' データの解析
                    '**********************************************
                    If InStr(str_upper, splitStr, vbBinaryCompare) > 0 Then
                        s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                        str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                    Else
                        If str_upper = "" Then
                            Exit Do
                        Else
                            s2 = str_upper
                            str_upper = ""
                        End If
                    End If


                    e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 500 + 100 * cntras, stTop, strFormatRight)
                    cntras = cntras + 1
                Loop
                cnt = cnt + 1

            Loop

            ' Incremented before HasMorePages is decided, so the next PrintPage call draws the
            ' next page number and skips the first-page block.
            m_CountPage = m_CountPage + 1

            ' More pages are requested only when the last read returned a line and Peek still sees
            ' text. If the rows end exactly at the bottom of a page, Peek is -1 and no blank page
            ' follows.
            If Not str_upper Is Nothing And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False

            End If
        Catch ex As System.Exception
            ' On any error HasMorePages keeps its default False, so printing stops after this
            ' page; the message box appears in the middle of the print job.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub

    ' ノーマル試験記録の印刷用描画処理
    Private Sub pdcListSnap_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Draws one page of the normal snapshot layout. Paging, header handling and the row loop
        ' work as in the leak handler. The differences are four fixed fields and up to six gas
        ' fields right-aligned at Left + 400 + 110 × cntras. Both the value row and the status row
        ' of each snapshot pass through here as two consecutive printed lines.
        Dim msg As String

        Try
            Dim cnt As Integer   ' 行カウンタ

            Dim titleFont As Font
            Dim headerFont As Font
            Dim printFont As Font
            Dim printBrush As SolidBrush
            Dim thinPen As Pen = New Pen(Color.Black, 1)
            Dim thickPen As Pen = New Pen(Color.Black, 2)
            Dim strFormat As StringFormat   ' 印刷方法
            Dim strFormatRight As StringFormat   ' 印刷方法

            Dim stTop As Integer    ' 印刷開始上端座標

            Dim str_upper As String
            Dim splitStr = vbTab

            '**********************************************
            ' データの解析
            '**********************************************
            Dim wD2 As String   ' データ
            Dim s2 As String
            Dim cntras As Integer   ' 行カウンタ

            Dim linesPerPage As Integer        '  一頁当たりの行数
            Dim stdHight As Integer            '　基本タイトル幅
            Dim estimateTotalRows As Integer

            '**********************************************
            ' フォントの作成
            '**********************************************
            titleFont = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            headerFont = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            printFont = New Font(SystemInformation.MenuFont.Name, 9)

            '**********************************************
            ' ブラシの作成
            '**********************************************
            printBrush = New SolidBrush(Color.Black)

            '**********************************************
            ' 印刷方式の定義
            '**********************************************
            strFormat = New StringFormat
            strFormat.Alignment = StringAlignment.Near

            strFormatRight = New StringFormat
            strFormatRight.Alignment = StringAlignment.Far

            '**********************************************
            ' 行幅の定義
            '**********************************************
            stdHight = printFont.GetHeight(e.Graphics) + 2

            '**********************************************
            ' 一頁に印刷できる行数の解析
            '**********************************************
            linesPerPage = e.MarginBounds.Height \ stdHight

            '**********************************************
            ' 行カウンタ
            '**********************************************
            cnt = 0

            '初めて
            If m_CountPage = 1 Then
                '行数の算出
                wD2 = m_SRforPrint.ReadLine()  ' ヘッドデータ行を捨てる

                ' Same estimate as the leak handler. For 30 snapshots (60 list rows) and 45 rows
                ' per page, totalCount is 64. One continuation page adds 4 to the starting 5, and
                ' 73 / 45 = 1.62 rounds up to 2 pages.
                m_TotalPage = 1      '　総ページの初期化
                Dim totalCount As Integer
                totalCount = 0
                estimateTotalRows = 0
                estimateTotalRows = estimateTotalRows + 3   ' タイトル
                estimateTotalRows = estimateTotalRows + 3   ' ヘッダー部分
                estimateTotalRows = estimateTotalRows - 1   ' 開始行数調整
                cntras = estimateTotalRows
                Do
                    wD2 = m_SRforPrint.ReadLine()   ' データ
                    If wD2 Is Nothing Then Exit Do
                    totalCount = totalCount + 1     ' 行をカウント
                    cntras = cntras + 1
                    If cntras > linesPerPage - 1 And m_SRforPrint.Peek > -1 Then
                        estimateTotalRows = estimateTotalRows + 3  ' 継続ページ
                        estimateTotalRows = estimateTotalRows + 1  ' リスト項目
                        cntras = 5
                        m_TotalPage = m_TotalPage + 1 '　総ページのカウント
                    End If

                Loop

                m_TotalPage = (-Int(-(totalCount + estimateTotalRows) / linesPerPage))
                ' Rewinds to the title line. The count loop has emptied the reader's buffer, so
                ' the next ReadLine reads from the new position.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                ' タイトルの設定
                m_HeaderTitle = m_SRforPrint.ReadLine()  ' タイトル
                m_HeaderDateTime = Format(Now, "G")    ' 印刷処理中の時刻を採用
            End If


            ' タイトルを印刷する。
            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight

            '**********************************************
            ' タイトルを印刷
            '**********************************************
            e.Graphics.DrawString(m_HeaderTitle, titleFont, printBrush, e.MarginBounds.Left, stTop, strFormat)

            '**********************************************
            ' 日付を印刷
            '**********************************************
            e.Graphics.DrawString(m_HeaderDateTime, headerFont, printBrush, e.MarginBounds.Right, stTop, strFormatRight)
            cnt = cnt + 1

            ' ページカウントの印字
            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, headerFont, printBrush, e.MarginBounds.Right, stTop, strFormatRight)
            cnt = cnt + 2


            '**********************************************
            'リストタイトル抽出
            '**********************************************
            If m_CountPage = 1 Then
                ' After drawing the header block, cnt has moved from 3 to 9 through the ByRef
                ' parameter.
                DrawReportHeader(cnt, e)  'ヘッダー

                m_LogColName = m_SRforPrint.ReadLine()  ' 属性（カラム名）を読み込み
            End If

            str_upper = m_LogColName

            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight

            ' Four fixed fields: the row number right-aligned at +40, then the next three fields
            ' left-aligned at +50, +150 and +270. With four fixed and six gas columns, each line
            ' carries enough tabs for these splits.
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 40, stTop, strFormatRight)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 50, stTop, strFormat)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 150, stTop, strFormat)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 270, stTop, strFormat)

            '項目
            cntras = 1
            Do

                '**********************************************
                ' データの解析
                '**********************************************
                If InStr(str_upper, splitStr, vbBinaryCompare) > 0 Then
                    s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                    str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                Else
                    If str_upper = "" Then
                        Exit Do
                    Else
                        s2 = str_upper
                        str_upper = ""
                    End If
                End If

                ' Gas fields 1 to 6 put their right edges at 510, 620 and so on up to 1060 from
                ' the left margin.
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 400 + 110 * cntras, stTop, strFormatRight)
                cntras = cntras + 1
            Loop


            cnt = cnt + 1
            stTop = stTop + printFont.GetHeight(e.Graphics)

            '列間の罫線
            e.Graphics.DrawLine(thinPen, e.MarginBounds.Left, stTop, e.MarginBounds.Right, stTop)

            '**********************************************
            ' 一頁内の行印刷
            '**********************************************
            Do While (cnt < linesPerPage)

                '**********************************************
                ' データの行読み込み
                '**********************************************
                str_upper = m_SRforPrint.ReadLine()
                If str_upper Is Nothing Then Exit Do

                '*******************************************
                ' y座標の定義
                '**********************************************
                stTop = e.MarginBounds.Top + cnt * stdHight

                ' Status rows go through the same splits; their four fixed fields are empty
                ' strings, since those lines begin with four separators.
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 40, stTop, strFormatRight)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 50, stTop, strFormat)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 150, stTop, strFormat)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 270, stTop, strFormat)

                '項目
                cntras = 1
                Do

                    '**********************************************
                    ' データの解析
                    '**********************************************
                    If InStr(str_upper, splitStr, vbBinaryCompare) > 0 Then
                        s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                        str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                    Else
                        If str_upper = "" Then
                            Exit Do
                        Else
                            s2 = str_upper
                            str_upper = ""
                        End If
                    End If


                    e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 400 + 110 * cntras, stTop, strFormatRight)
                    cntras = cntras + 1
                Loop
                cnt = cnt + 1

            Loop

            m_CountPage = m_CountPage + 1

            If Not str_upper Is Nothing And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch ex As System.Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub

    ' ベンゼン試験記録の印刷用描画処理
    Private Sub pdcListBenzene_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Draws one page of the benzene layout with the same paging as the other two handlers.
        ' Four fixed fields are followed by the status text and, when a gas is shown, its value.
        ' These are drawn left-aligned from Left + 400 + 150 × cntras, at 550 and 700 from the
        ' margin.
        Dim msg As String

        Try
            Dim cnt As Integer   ' 行カウンタ

            Dim titleFont As Font
            Dim headerFont As Font
            Dim printFont As Font
            Dim printBrush As SolidBrush
            Dim thinPen As Pen = New Pen(Color.Black, 1)
            Dim thickPen As Pen = New Pen(Color.Black, 2)
            Dim strFormat As StringFormat   ' 印刷方法
            Dim strFormatRight As StringFormat   ' 印刷方法

            Dim stTop As Integer    ' 印刷開始上端座標

            Dim str_upper As String
            Dim splitStr = vbTab

            '**********************************************
            ' データの解析
            '**********************************************
            Dim wD2 As String   ' データ
            Dim s2 As String
            Dim cntras As Integer   ' 行カウンタ

            Dim linesPerPage As Integer        '  一頁当たりの行数
            Dim stdHight As Integer            '　基本タイトル幅
            Dim estimateTotalRows As Integer

            '**********************************************
            ' フォントの作成
            '**********************************************
            titleFont = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            headerFont = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            printFont = New Font(SystemInformation.MenuFont.Name, 9)

            '**********************************************
            ' ブラシの作成
            '**********************************************
            printBrush = New SolidBrush(Color.Black)

            '**********************************************
            ' 印刷方式の定義
            '**********************************************
            strFormat = New StringFormat
            strFormat.Alignment = StringAlignment.Near

            strFormatRight = New StringFormat
            strFormatRight.Alignment = StringAlignment.Far

            '**********************************************
            ' 行幅の定義
            '**********************************************
            stdHight = printFont.GetHeight(e.Graphics) + 2

            '**********************************************
            ' 一頁に印刷できる行数の解析
            '**********************************************
            linesPerPage = e.MarginBounds.Height \ stdHight

            '**********************************************
            ' 行カウンタ
            '**********************************************
            cnt = 0

            '初めて
            If m_CountPage = 1 Then
                '行数の算出
                wD2 = m_SRforPrint.ReadLine()  ' ヘッドデータ行を捨てる

                ' Same estimate again. The benzene list has one line per record, so 60 records at
                ' 45 rows per page give totalCount 64, one added page and 73 / 45 rounded up to 2.
                m_TotalPage = 1      '　総ページの初期化
                Dim totalCount As Integer
                totalCount = 0
                estimateTotalRows = 0
                estimateTotalRows = estimateTotalRows + 3   ' タイトル
                estimateTotalRows = estimateTotalRows + 3   ' ヘッダー部分
                estimateTotalRows = estimateTotalRows - 1   ' 開始行数調整
                cntras = estimateTotalRows
                Do
                    wD2 = m_SRforPrint.ReadLine()   ' データ
                    If wD2 Is Nothing Then Exit Do
                    totalCount = totalCount + 1     ' 行をカウント
                    cntras = cntras + 1
                    If cntras > linesPerPage - 1 And m_SRforPrint.Peek > -1 Then
                        estimateTotalRows = estimateTotalRows + 3  ' 継続ページ
                        estimateTotalRows = estimateTotalRows + 1  ' リスト項目
                        cntras = 5
                        m_TotalPage = m_TotalPage + 1 '　総ページのカウント
                    End If

                Loop

                m_TotalPage = (-Int(-(totalCount + estimateTotalRows) / linesPerPage))
                ' Rewinds to the title line, which is read next as the header title.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                ' タイトルの設定
                m_HeaderTitle = m_SRforPrint.ReadLine()  ' タイトル
                m_HeaderDateTime = Format(Now, "G")    ' 印刷処理中の時刻を採用
            End If


            ' タイトルを印刷する。
            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight

            '**********************************************
            ' タイトルを印刷
            '**********************************************
            e.Graphics.DrawString(m_HeaderTitle, titleFont, printBrush, e.MarginBounds.Left, stTop, strFormat)

            '**********************************************
            ' 日付を印刷
            '**********************************************
            e.Graphics.DrawString(m_HeaderDateTime, headerFont, printBrush, e.MarginBounds.Right, stTop, strFormatRight)
            cnt = cnt + 1

            ' ページカウントの印字
            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, headerFont, printBrush, e.MarginBounds.Right, stTop, strFormatRight)
            cnt = cnt + 2


            '**********************************************
            'リストタイトル抽出
            '**********************************************
            If m_CountPage = 1 Then
                DrawReportHeader(cnt, e)  'ヘッダー

                m_LogColName = m_SRforPrint.ReadLine()  ' 属性（カラム名）を読み込み
            End If

            str_upper = m_LogColName

            '**********************************************
            ' y座標の定義
            '**********************************************
            stTop = e.MarginBounds.Top + cnt * stdHight

            ' Fixed fields at +40 (right-aligned), +50, +150 and +270. With five or six columns
            ' every line has at least four tabs, enough for these splits.
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 40, stTop, strFormatRight)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 50, stTop, strFormat)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 150, stTop, strFormat)
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 270, stTop, strFormat)

            '項目
            cntras = 1
            Do

                '**********************************************
                ' データの解析
                '**********************************************
                If InStr(str_upper, splitStr, vbBinaryCompare) > 0 Then
                    s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                    str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                Else
                    If str_upper = "" Then
                        Exit Do
                    Else
                        s2 = str_upper
                        str_upper = ""
                    End If
                End If

                ' Unlike the other two layouts these fields are left-aligned, so x marks where
                ' each field starts.
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 400 + 150 * cntras, stTop, strFormat)
                cntras = cntras + 1
            Loop


            cnt = cnt + 1
            stTop = stTop + printFont.GetHeight(e.Graphics)

            '列間の罫線
            e.Graphics.DrawLine(thinPen, e.MarginBounds.Left, stTop, e.MarginBounds.Right, stTop)

            '**********************************************
            ' 一頁内の行印刷
            '**********************************************
            Do While (cnt < linesPerPage)

                '**********************************************
                ' データの行読み込み
                '**********************************************
                str_upper = m_SRforPrint.ReadLine()
                If str_upper Is Nothing Then Exit Do

                '*******************************************
                ' y座標の定義
                '**********************************************
                stTop = e.MarginBounds.Top + cnt * stdHight

                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 40, stTop, strFormatRight)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 50, stTop, strFormat)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 150, stTop, strFormat)
                s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 270, stTop, strFormat)

                '項目
                cntras = 1
                Do

                    '**********************************************
                    ' データの解析
                    '**********************************************
                    If InStr(str_upper, splitStr, vbBinaryCompare) > 0 Then
                        s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
                        str_upper = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
                    Else
                        If str_upper = "" Then
                            Exit Do
                        Else
                            s2 = str_upper
                            str_upper = ""
                        End If
                    End If


                    e.Graphics.DrawString(s2, printFont, printBrush, e.MarginBounds.Left + 400 + 150 * cntras, stTop, strFormat)
                    cntras = cntras + 1
                Loop
                cnt = cnt + 1

            Loop

            m_CountPage = m_CountPage + 1

            ' Same end-of-job test as in the other handlers: a line was read and Peek still sees
            ' text.
            If Not str_upper Is Nothing And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch ex As System.Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub


    Private Sub DrawReportHeader(ByRef cnt_r As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim headerFont As Font
        Dim thinPen As Pen
        Dim thickPen As Pen
        Dim printBrush As SolidBrush
        Dim strFormat As StringFormat
        Dim strFormatRight As StringFormat
        Dim stTop, stdHight As Integer
        Dim splitStr = vbTab
        Dim s2 As String, str_upper As String
        Dim cnt As Integer

        ' Same face and 9-point size as the handlers' printFont, so stdHight here equals their row
        ' height and the block lines up with the caller's grid.
        headerFont = New Font(SystemInformation.MenuFont.Name, 9) 'タイトル用
        printBrush = New SolidBrush(Color.Black)
        thinPen = New Pen(Color.Black, 1)   ' 細線（罫線用）
        thickPen = New Pen(Color.Black, 2)  ' 太線（罫線用）
        strFormat = New StringFormat
        strFormat.Alignment = StringAlignment.Near

        strFormatRight = New StringFormat
        strFormatRight.Alignment = StringAlignment.Far

        ' ヘッダーテーブル最初の２行
        stdHight = headerFont.GetHeight(e.Graphics) + 2     ' 行幅の定義

        ' The reader must stand just after the title line. The calling handler reads the title
        ' before this call and the headings line right after it.
        str_upper = m_SRforPrint.ReadLine()

        stTop = e.MarginBounds.Top + cnt_r * stdHight
        ' A line without a tab would give Left a length of -1 and throw into the caller's Catch.
        ' MakeLogStream writes a separator in each of these three lines.
        s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
        e.Graphics.DrawString(s2, headerFont, printBrush, e.MarginBounds.Left, stTop, strFormat)
        s2 = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
        e.Graphics.DrawString(s2, headerFont, printBrush, e.MarginBounds.Left + 300, stTop, strFormat)

        cnt_r = cnt_r + 1

        stTop = stTop + headerFont.GetHeight(e.Graphics)
        ' Thin rule under the first header line, one font height below the top of that line.
        e.Graphics.DrawLine(thinPen, e.MarginBounds.Left, stTop, e.MarginBounds.Right, stTop)    '横罫線の印字

        ' ヘッダー部
        For cnt = 1 To 2
            ' First pass reads the date-range line, second pass the serial-number line.
            str_upper = m_SRforPrint.ReadLine()

            stTop = e.MarginBounds.Top + cnt_r * stdHight
            s2 = Strings.Left(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) - 1)
            e.Graphics.DrawString(s2, headerFont, printBrush, e.MarginBounds.Left, stTop, strFormat)
            s2 = Mid(str_upper, InStr(str_upper, splitStr, vbBinaryCompare) + 1)
            e.Graphics.DrawString(s2, headerFont, printBrush, e.MarginBounds.Left + 300, stTop, strFormat)

            cnt_r = cnt_r + 1
        Next

        ' The extra row makes room for the thick rule drawn below, and the final +2 leaves a gap
        ' before the headings.
        cnt_r = cnt_r + 1

        stTop = stTop + headerFont.GetHeight(e.Graphics) * 2    ' 太線のため、2行の位置に印字する。
        e.Graphics.DrawLine(thickPen, e.MarginBounds.Left, stTop, e.MarginBounds.Right, stTop)  '横罫線の印字

        cnt_r = cnt_r + 2
    End Sub

#End Region

    ''' <summary>
    ''' Runs once when the form opens. It sizes and decorates the form, builds the title from the
    ''' Log properties and fills the list with the routine matching LogType.
    ''' </summary>
    Private Sub frmSnap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_DoNotExec = True  ' 初回更新だけ実行

        Cursor.Current = Cursors.WaitCursor

        '***************************************************
        '画面サイズの設定を行う
        '***************************************************
        Dim size As New Size
        ' The form's designed size becomes its minimum, so the user can enlarge the form but not
        ' shrink it below that size.
        size.Width = Me.Width
        size.Height = Me.Height
        Me.MinimumSize = size

        'イメージの設定
        Me.Icon = New System.Drawing.Icon(Application.StartupPath & _
                                            "\bmp\Leak.ico")

        '***************************************************
        'フォントの設定を行う
        '***************************************************
        Me.Font = g_Setting.Font


        ' Button images are read from files in the bmp folder beside the executable each time the
        ' form loads.
        btnPrint.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnPrint.gif")
        btnSave.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnSave.gif")
        btnClipBoard.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnClipBoard.gif")

        Dim logTitleName As String

        ' Chooses the type title the same way as MakeLogStream. The window title becomes the
        ' model, that title and the serial number joined with spaces.
        If m_LogType = 1 Then
            logTitleName = g_ClsAppMessage.GetMessage("String133")
        ElseIf m_LogType = 0 Then
            logTitleName = g_ClsAppMessage.GetMessage("String134")
        Else
            logTitleName = g_ClsAppMessage.GetMessage("String135")
        End If

        Me.Text = m_LogModel & " " & logTitleName
        Me.Text = Me.Text & " " & m_LogSerialNo

        ' This dispatch must agree with btnPrint's handler choice: 1 leak, 0 normal, anything else
        ' benzene.
        Select Case m_LogType
            Case 1
                LeakSnap()
            Case 0
                NormalSnap()
            Case Else
                BenzeneSnap()
        End Select

    End Sub
    ' リーク試験用
    Private Sub LeakSnap()
        ' Fills the list for a leak log. LOG_HEAD supplies the labels of gas 1 and, if enabled,
        ' gas 4. The time window is read after the PonPoff call, and the Leak table supplies one
        ' row per record in date order.
        Dim flg_ As Boolean
        Dim str_ As String, label_ As String
        Dim item_ As ListViewItem

        ' conn_ starts as Nothing, so the Finally block only disconnects a connection that was
        ' actually created.
        Dim conn_ As General.OleDbCon = Nothing

        Dim sql_get, sql_get_l As String
        Const c_rekName = "<DB_PASSWORD>"

        Dim conn_r As General.OleDbCon = Nothing

        label_ = ""
        str_ = ""

        Try

            ' BeginUpdate suspends repainting while columns and rows are rebuilt. Both the normal
            ' path and the Catch call EndUpdate.
            lvwLogList.BeginUpdate()

            '***************************************************
            'データベースコネクション生成
            '***************************************************
            conn_ = New General.OleDbCon(g_Setting.DataLocation, c_rekName, 1000, 10)
            '■ログ情報取得

            'ログヘッダ取得
            sql_get = ""
            sql_get = sql_get & "SELECT "
            sql_get = sql_get & " GAS1FULL AS FULLSCALE ,"
            sql_get = sql_get & " GAS1NAME AS SENSOR ,"
            sql_get = sql_get & " GAS1UNIT AS UNIT ,"
            sql_get = sql_get & " GAS1POINT AS POINT, "
            sql_get = sql_get & " GAS4FULL ,"
            sql_get = sql_get & " GAS4NAME ,"
            sql_get = sql_get & " GAS4UNIT ,"
            sql_get = sql_get & " GAS4POINT, "
            sql_get = sql_get & " GAS4ENABLE"
            sql_get = sql_get & " FROM LOG_HEAD"

            ' Fields of the header row by position: 0 to 3 are gas 1 full scale, name, unit and
            ' point; 4 to 7 the same for gas 4; 8 its enable flag.
            sql_get = sql_get & " WHERE SEQNO = " & m_LogID

            Dim dataReader1 As System.Data.Common.DbDataReader

            dataReader1 = conn_.SelectSql(sql_get)

            ' Only the first header row is read. The label takes the form name(full scale and
            ' unit), with the full scale formatted by the pattern GasValueFormat returns for the
            ' point field.
            dataReader1.Read()
            str_ = dataReader1.GetValue(1) & "(" _
            & Format(dataReader1.GetValue(0), g_ClsOther.GasValueFormat(dataReader1.GetValue(3))) _
            & dataReader1.GetValue(2) & ")"
            ' A nonzero GAS4ENABLE adds a seventh column for gas 4 and a matching cell in every
            ' row, so columns and cells stay in step.
            flg_ = IIf((dataReader1.GetValue(8) <> 0), True, False)
            If flg_ Then label_ = dataReader1.GetValue(5) & "(" _
            & Format(dataReader1.GetValue(4), g_ClsOther.GasValueFormat(dataReader1.GetValue(7))) _
            & dataReader1.GetValue(6) & ")"

            dataReader1.Close()

            ' Clearing both collections rebuilds the list from scratch each time the routine runs.
            lvwLogList.Columns.Clear()
            lvwLogList.Items.Clear()

            ' The cells added below follow this column order: row number, USERID, STATIONID, MODE,
            ' DATES, gas 1 and optionally gas 4.
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage(""), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(str_, 100, HorizontalAlignment.Left)
            If flg_ Then lvwLogList.Columns.Add(label_, 100, HorizontalAlignment.Left)

            ' ログ時間取得
            Call PonPoff(m_LogModel, m_LogSerialNo, m_LogSamDate, m_LogStart, m_LogEnd)

            '***************************************************
            'サンプリング日付、シリアル番号を表示
            '***************************************************
            Me.txtSerialNo.Text = m_LogSerialNo
            ' m_LogStart and m_LogEnd are read right after the PonPoff call, which receives them
            ' together with the model, serial and sample date. The box shows them as start - end
            ' in general date format.
            Me.txtDateTime.Text = Format(m_LogStart, "G") & " - " & Format(m_LogEnd, "G")

            sql_get = "SELECT "
            sql_get = sql_get & " USERID ,"
            sql_get = sql_get & " STATIONID ,"
            sql_get = sql_get & " MODE ,"
            sql_get = sql_get & " DATES ,"
            sql_get = sql_get & " GAS1VAL,"
            sql_get = sql_get & " GAS1NAME,"
            sql_get = sql_get & " GAS1FULL,"
            sql_get = sql_get & " GAS1DESIT,"
            sql_get = sql_get & " GAS1POINT,"
            sql_get = sql_get & " GAS1UNIT,"
            sql_get = sql_get & " GAS4VAL,"
            sql_get = sql_get & " GAS4NAME,"
            sql_get = sql_get & " GAS4FULL,"
            sql_get = sql_get & " GAS4DESIT,"
            sql_get = sql_get & " GAS4POINT,"
            sql_get = sql_get & " GAS4UNIT "
            sql_get = sql_get & " FROM Leak WHERE "
            sql_get = sql_get & " SerialNo = '" & Replace(m_LogSerialNo, "'", "''") & "'"
            ' Both ends are inclusive and written between # signs in the LocaleDateFormat pattern,
            ' the date literal syntax of Access SQL.
            sql_get = sql_get & " AND Dates >= #" & Format(m_LogStart, LocaleDateFormat) & "# AND Dates <= #" & Format(m_LogEnd, LocaleDateFormat) & "#"
            sql_get = sql_get & " ORDER BY Dates;"

            dataReader1 = conn_.SelectSql(sql_get)

            Dim index As Short

            ' index numbers the rows from 1. It is a Short, so going past 32767 overflows into the
            ' Catch, keeping the rows added so far.
            index = 1
            While dataReader1.Read() = True

                item_ = lvwLogList.Items.Add(CStr(index))

                ' UseItemStyleForSubItems stays at its default True here, so the yellow background
                ' covers the whole row of a BASE record.
                If (dataReader1.GetValue(2) = "BASE") Then item_.BackColor = Color.Yellow

                item_.SubItems.Add(dataReader1.GetValue(0))
                item_.SubItems.Add(dataReader1.GetValue(1))
                item_.SubItems.Add(dataReader1.GetValue(2))
                item_.SubItems.Add(dataReader1.GetValue(3))

                ' Gas fields by position: 4, 6, 8 and 9 are gas 1 value, full scale, point and
                ' unit; 10, 12, 14 and 15 the same for gas 4. CheckGasFullScale_ decides the text
                ' from value and full scale. Only a numeric result is reformatted with the point
                ' setting and given the unit; any other result is shown as returned.
                str_ = g_ClsOther.CheckGasFullScale_(dataReader1.GetValue(4), dataReader1.GetValue(6))
                If IsNumeric(str_) Then
                    str_ = g_ClsOther.GasValueAtFormat(dataReader1.GetValue(4), dataReader1.GetValue(8))
                    str_ = str_ & dataReader1.GetValue(9)
                End If

                item_.SubItems.Add(str_)

                If flg_ Then
                    str_ = g_ClsOther.CheckGasFullScale_(dataReader1.GetValue(10), dataReader1.GetValue(12))
                    If IsNumeric(str_) Then
                        str_ = g_ClsOther.GasValueAtFormat(dataReader1.GetValue(10), dataReader1.GetValue(14))
                        str_ = str_ & dataReader1.GetValue(15)
                    End If
                    item_.SubItems.Add(str_)

                End If
                index = index + 1
            End While

            dataReader1.Close()


            '列幅自動設定
            Dim cntCol As Integer

            ' Width -2 asks the ListView to size each column to its heading, with the last column
            ' filling the remaining width.
            For cntCol = 0 To lvwLogList.Columns.Count - 1
                lvwLogList.Columns(cntCol).Width = -2
            Next

            lvwLogList.EndUpdate()

        Catch ex As Exception
            ' On failure the error is only logged, and the list keeps whatever columns and rows
            ' were added before it.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            lvwLogList.EndUpdate()

        Finally
            If Not conn_ Is Nothing Then
                conn_.Disconnect()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list for a normal snapshot log with two list rows per SNAPSHOT record: one holds
    ''' formatted gas values, the other, unnumbered, each gas's status text and colour. Columns are
    ''' four fixed ones plus one per row of the six-part header query. The time window comes from
    ''' power events around the sample date.
    ''' </summary>
    Private Sub NormalSnap()
        Dim str_ As String, label_ As String
        Dim item_ As ListViewItem

        Dim conn_ As General.OleDbCon = Nothing

        Dim sql_get, sql_get_l As String
        Const c_rekName = "<DB_PASSWORD>"

        Dim conn_r As General.OleDbCon = Nothing

        label_ = ""
        str_ = ""

        Try

            lvwLogList.BeginUpdate()

            lvwLogList.Columns.Clear()
            lvwLogList.Items.Clear()

            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left)

            '***************************************************
            'データベースコネクション生成
            '***************************************************
            conn_ = New General.OleDbCon(g_Setting.DataLocation, c_rekName, 1000, 10)
            '■ログ情報取得

            'ログヘッダ取得
            sql_get = ""
            sql_get_l = ""
            ' Builds six SELECTs joined by UNION ALL, one per gas; for cnt = 2 the part selects
            ' GAS2FULL, GAS2NAME, GAS2UNIT and GAS2POINT under common aliases plus 2 AS GASNO.
            ' sql_get_l is empty before the first part, so UNION ALL appears only between parts,
            ' and ORDER BY GASNO returns gases 1 to 6 in order.
            For cnt = 1 To 6
                sql_get = sql_get & sql_get_l
                sql_get = sql_get & "SELECT "
                sql_get = sql_get & " GAS" & cnt & "FULL AS FULLSCALE ,"
                sql_get = sql_get & " GAS" & cnt & "NAME AS SENSOR ,"
                sql_get = sql_get & " GAS" & cnt & "UNIT AS UNIT, "
                sql_get = sql_get & " GAS" & cnt & "POINT AS POINT, "
                sql_get = sql_get & cnt & " AS GASNO "
                sql_get = sql_get & " FROM LOG_HEAD"

                sql_get = sql_get & " WHERE SEQNO = " & m_LogID
                sql_get_l = " UNION ALL "
            Next

            sql_get = sql_get & " ORDER BY GASNO"

            Dim dataReader1 As System.Data.Common.DbDataReader
            Dim index As Short

            dataReader1 = conn_.SelectSql(sql_get)

            While dataReader1.Read() = True

                ' A blank or --- sensor name still gets a ---(---) column, keeping the gas columns
                ' in step with the six value cells each row adds.
                If Trim(dataReader1.GetValue(1)) = "" OrElse dataReader1.GetValue(1) = "---" Then
                    str_ = "---(---)"
                Else
                    str_ = dataReader1.GetValue(1) & "(" _
                    & Format(dataReader1.GetValue(0), g_ClsOther.GasValueFormat(dataReader1.GetValue(3))) _
                    & dataReader1.GetValue(2) & ")"
                End If

                lvwLogList.Columns.Add(str_, 100, HorizontalAlignment.Left)
            End While

            dataReader1.Close()

            ' ログ時間取得
            '20081125 パワーオンイベントは基本的には２件分取得する
            'しかし、入力（判定）されていない場合もあるのできちんと出ない場合がある
            'その分の検索をしておく
            '見つかれば従来どおりstart endを取得
            '見つからない場合はsamdateをstart endとする
            sql_get = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
            ' Start of the window: the latest event with Types 7 and a nonzero Power_Type strictly
            ' before the sample date, for the same serial and model. Sorting descending puts it in
            ' the first row.
            sql_get = sql_get & " And SerialNo='" & Replace(m_LogSerialNo, "'", "''") & "' And Types=" & 7      'パワーオンイベント
            sql_get = sql_get & " And Model = '" & Replace(m_LogModel, "'", "''") & "'"
            sql_get = sql_get & " And p.Dates < #" & Format(m_LogSamDate, LocaleDateFormat) & "#"
            sql_get = sql_get & " And Power_Type <> 0"
            sql_get = sql_get & " ORDER BY p.Dates DESC;"

            dataReader1 = conn_.SelectSql(sql_get)
            ' With no start event, start and end both equal the sample date, so the data query
            ' then matches only records stamped at exactly that time.
            If dataReader1.HasRows Then
                dataReader1.Read()
                m_LogStart = dataReader1.GetValue(0)
                dataReader1.Close()

                sql_get = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
                sql_get = sql_get & " And SerialNo='" & Replace(m_LogSerialNo, "'", "''") & "' And Types=" & 7      'パワーオンイベント
                sql_get = sql_get & " And Model = '" & Replace(m_LogModel, "'", "''") & "'"
                ' End of the window: the earliest Types 7 event with Power_Type 0 strictly after
                ' the sample date; without one, the sample date closes the window.
                sql_get = sql_get & " And p.Dates > #" & Format(m_LogSamDate, LocaleDateFormat) & "#"
                sql_get = sql_get & " And Power_Type = 0 "
                sql_get = sql_get & " ORDER BY p.Dates ;"
                dataReader1 = conn_.SelectSql(sql_get)
                If dataReader1.HasRows Then
                    dataReader1.Read()
                    m_LogEnd = dataReader1.GetValue(0)
                Else
                    m_LogEnd = m_LogSamDate
                End If
                dataReader1.Close()

            Else
                dataReader1.Close()

                m_LogStart = m_LogSamDate
                m_LogEnd = m_LogSamDate
            End If

            '***************************************************
            'サンプリング日付、シリアル番号を表示
            '***************************************************
            Me.txtSerialNo.Text = m_LogSerialNo
            Me.txtDateTime.Text = Format(m_LogStart, "G") & " - " & Format(m_LogEnd, "G")

            ' Result layout: 0 USERID, 1 STATIONID, 2 DATES, then fourteen fields per gas from
            ' position 3 in the order written here. Field k (0 to 13) of a gas therefore sits at
            ' dev_cnt × 14 + 3 + k.
            sql_get = "SELECT"
            sql_get = sql_get & " s.USERID ,"
            sql_get = sql_get & " s.STATIONID ,"
            sql_get = sql_get & " s.DATES ,"

            For cnt = 1 To 6
                sql_get = sql_get & " s.GAS" & cnt & "NAME,"
                sql_get = sql_get & " s.GAS" & cnt & "FULL,"
                sql_get = sql_get & " s.GAS" & cnt & "DESIT,"
                sql_get = sql_get & " s.GAS" & cnt & "POINT,"
                sql_get = sql_get & " s.GAS" & cnt & "UNIT,"
                sql_get = sql_get & " s.GAS" & cnt & "VAL,"
                sql_get = sql_get & " h.GAS" & cnt & "LOFLAG,"
                sql_get = sql_get & " h.GAS" & cnt & "FULL_L,"
                sql_get = sql_get & " h.GAS" & cnt & "DESIT_L,"
                sql_get = sql_get & " h.GAS" & cnt & "POINT_L,"
                sql_get = sql_get & " h.GAS" & cnt & "UNIT_L,"
                sql_get = sql_get & " h.GAS" & cnt & "CHANGE,"
                sql_get = sql_get & " h.GAS" & cnt & "FACTOR,"
                sql_get = sql_get & " s.GAS" & cnt & "STS" & IIf(cnt = 6, "", ",")
            Next

            sql_get = sql_get & " FROM SNAPSHOT s, LOG_HEAD h"
            ' Snapshot rows are joined to their LOG_HEAD row through RELNO, which is where the h.
            ' fields of each gas come from.
            sql_get = sql_get & " WHERE s.SerialNo = '" & Replace(m_LogSerialNo, "'", "''") & "'"
            sql_get = sql_get & " AND s.RELNO = h.SEQNO "
            sql_get = sql_get & " AND s.Dates >= #" & Format(m_LogStart, LocaleDateFormat) & "#"
            sql_get = sql_get & " AND s.Dates <= #" & Format(m_LogEnd, LocaleDateFormat) & "#"
            sql_get = sql_get & "ORDER BY s.Dates"

            dataReader1 = conn_.SelectSql(sql_get)

            index = 1
            Dim dev_cnt, col_index As Integer
            ' Stride of the per-gas block. It must stay equal to the fourteen fields the query
            ' adds per gas, or every offset below shifts.
            col_index = 14

            While dataReader1.Read() = True
                item_ = lvwLogList.Items.Add(CStr(index))
                item_.UseItemStyleForSubItems = False

                item_.SubItems.Add(dataReader1.GetValue(0))
                item_.SubItems.Add(dataReader1.GetValue(1))
                item_.SubItems.Add(dataReader1.GetValue(2))

                For dev_cnt = 0 To 5
                    ' Offsets from dev_cnt × 14: +8 value, +6 point, +4 full scale, +12 and +10
                    ' the _L point and full scale, +16 status masked with &H40, +7 and +13 the two
                    ' units. For gas 2 (dev_cnt 1), the value is field 22 and the status field 30.
                    str_ = g_ClsOther.RangeFormat( _
                    dataReader1.GetValue(dev_cnt * col_index + 8), _
                    dataReader1.GetValue(dev_cnt * col_index + 6), _
                    dataReader1.GetValue(dev_cnt * col_index + 4), _
                    dataReader1.GetValue(dev_cnt * col_index + 12), _
                    dataReader1.GetValue(dev_cnt * col_index + 10), _
                    dataReader1.GetValue(dev_cnt * col_index + 16) And &H40, _
                    dataReader1.GetValue(dev_cnt * col_index + 7), _
                    dataReader1.GetValue(dev_cnt * col_index + 13), _
                    "")


                    item_.SubItems.Add(str_)
                Next

                ' The second row carries no number, so index counts records, not list rows. Its
                ' three blank cells after the empty first cell keep the status cells under the gas
                ' columns.
                item_ = lvwLogList.Items.Add("")
                ' With UseItemStyleForSubItems off, the BackColor set on each cell below is shown
                ' instead of the row's colour.
                item_.UseItemStyleForSubItems = False

                item_.SubItems.Add("")
                item_.SubItems.Add("")
                item_.SubItems.Add("")

                Dim dataSts As Integer
                Dim coloredItem As ListViewItem.ListViewSubItem

                For dev_cnt = 0 To 5
                    ' The raw status field goes through SnapDataSts. The result feeds
                    ' GasValueAtFormat, with the point field, for the cell text, and EventColor
                    ' for the cell background.
                    dataSts = g_ClsOther.SnapDataSts(dataReader1.GetValue(dev_cnt * col_index + 16))
                    coloredItem = item_.SubItems.Add(g_ClsOther.GasValueAtFormat(dataSts, dataReader1.GetValue(dev_cnt * col_index + 6)))
                    coloredItem.BackColor = g_ClsOther.EventColor(dataSts)
                Next

                index = index + 1
            End While

            dataReader1.Close()

            '列幅自動設定
            Dim cntCol As Integer

            For cntCol = 0 To lvwLogList.Columns.Count - 1
                lvwLogList.Columns(cntCol).Width = -2
            Next

            lvwLogList.EndUpdate()

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            lvwLogList.EndUpdate()

        Finally
            If Not conn_ Is Nothing Then
                conn_.Disconnect()
            End If
        End Try

    End Sub

    ' ベンゼン試験用
    ' 測定したガスのみを選別して表示する
    Private Sub BenzeneSnap()

        ' Fills the list with benzene records: five fixed columns, a column for gas cnt2,
        ' and in each row the cells of gas cnt2.
        Dim str_ As String, label_ As String
        Dim item_ As ListViewItem

        Dim conn_ As General.OleDbCon = Nothing

        Dim sql_get, sql_get_l As String
        Const c_rekName = "<DB_PASSWORD>"

        Dim conn_r As General.OleDbCon = Nothing

        label_ = ""
        str_ = ""

        Try

            lvwLogList.BeginUpdate()

            lvwLogList.Columns.Clear()
            lvwLogList.Items.Clear()

            ' Five fixed headings: the four shared with the normal layout and String071, which
            ' heads the status text cell.
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left)
            lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String071"), 200, HorizontalAlignment.Left)

            '***************************************************
            'データベースコネクション生成
            '***************************************************
            conn_ = New General.OleDbCon(g_Setting.DataLocation, c_rekName, 1000, 10)
            '■ログ情報取得

            'ログヘッダ取得
            sql_get = ""
            sql_get_l = ""
            ' Same six-part UNION ALL as in NormalSnap, one row per gas in GASNO order.
            For cnt = 1 To 6
                sql_get = sql_get & sql_get_l
                sql_get = sql_get & "SELECT "
                sql_get = sql_get & " GAS" & cnt & "FULL AS FULLSCALE ,"
                sql_get = sql_get & " GAS" & cnt & "NAME AS SENSOR ,"
                sql_get = sql_get & " GAS" & cnt & "UNIT AS UNIT, "
                sql_get = sql_get & " GAS" & cnt & "POINT AS POINT, "
                sql_get = sql_get & cnt & " AS GASNO "
                sql_get = sql_get & " FROM LOG_HEAD"

                sql_get = sql_get & " WHERE SEQNO = " & m_LogID
                sql_get_l = " UNION ALL "
            Next

            sql_get = sql_get & " ORDER BY GASNO"

            Dim dataReader1 As System.Data.Common.DbDataReader
            Dim index As Short
            Dim cnt2 As Integer

            dataReader1 = conn_.SelectSql(sql_get)

            ' index counts header rows here, numbering the gases 1 to 6, and is set back to 1
            ' before the data rows.
            index = 1

            While dataReader1.Read() = True

                If Trim(dataReader1.GetValue(1)) = "" OrElse dataReader1.GetValue(1) = "---" Then
                    str_ = "---(---)"
                Else
                    str_ = dataReader1.GetValue(1) & "(" _
                    & Format(dataReader1.GetValue(0), g_ClsOther.GasValueFormat(dataReader1.GetValue(3))) _
                    & dataReader1.GetValue(2) & ")"
                End If

                ' Each gas with a real name overwrites label_ and cnt2, so the last named gas
                ' wins; with names on gases 2 and 5, cnt2 ends as 5. cnt2 keeps its default 0 when
                ' every name is blank or ---.
                If str_ <> "---(---)" Then
                    label_ = str_
                    cnt2 = index
                End If
                index = index + 1
            End While

            dataReader1.Close()

            ' The gas column is added only when some gas was named, matching the value cell each
            ' row then adds.
            If cnt2 > 0 Then lvwLogList.Columns.Add(label_, 100, HorizontalAlignment.Left)

            ' ログ時間取得
            '20081125 パワーオンイベントは基本的には２件分取得する
            'しかし、入力（判定）されていない場合もあるのできちんと出ない場合がある
            'その分の検索をしておく
            '見つかれば従来どおりstart endを取得
            '見つからない場合はsamdateをstart endとする
            sql_get = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
            ' Same power-event window as NormalSnap. Start is the latest nonzero Power_Type event
            ' before the sample date, end the earliest Power_Type 0 event after it. The sample
            ' date fills in for whichever is missing.
            sql_get = sql_get & " And SerialNo='" & Replace(m_LogSerialNo, "'", "''") & "' And Types=" & 7      'パワーオンイベント
            sql_get = sql_get & " And Model = '" & Replace(m_LogModel, "'", "''") & "'"
            sql_get = sql_get & " And p.Dates < #" & Format(m_LogSamDate, LocaleDateFormat) & "#"
            sql_get = sql_get & " And Power_Type <> 0"
            sql_get = sql_get & " ORDER BY p.Dates DESC;"

            dataReader1 = conn_.SelectSql(sql_get)
            If dataReader1.HasRows Then
                dataReader1.Read()
                m_LogStart = dataReader1.GetValue(0)
                dataReader1.Close()

                sql_get = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
                sql_get = sql_get & " And SerialNo='" & Replace(m_LogSerialNo, "'", "''") & "' And Types=" & 7      'パワーオンイベント
                sql_get = sql_get & " And Model = '" & Replace(m_LogModel, "'", "''") & "'"
                sql_get = sql_get & " And p.Dates > #" & Format(m_LogSamDate, LocaleDateFormat) & "#"
                sql_get = sql_get & " And Power_Type = 0 "
                sql_get = sql_get & " ORDER BY p.Dates ;"
                dataReader1 = conn_.SelectSql(sql_get)
                If dataReader1.HasRows Then
                    dataReader1.Read()
                    m_LogEnd = dataReader1.GetValue(0)
                Else
                    m_LogEnd = m_LogSamDate
                End If
                dataReader1.Close()

            Else
                dataReader1.Close()

                m_LogStart = m_LogSamDate
                m_LogEnd = m_LogSamDate
            End If

            '***************************************************
            'サンプリング日付、シリアル番号を表示
            '***************************************************
            Me.txtSerialNo.Text = m_LogSerialNo
            Me.txtDateTime.Text = Format(m_LogStart, "G") & " - " & Format(m_LogEnd, "G")

            ' h.LUNCHBREAK at position 3 shifts every gas field one place later than in
            ' NormalSnap, so here field k of a gas sits at dev_cnt × 14 + 4 + k.
            sql_get = "SELECT"
            sql_get = sql_get & " s.USERID ,"
            sql_get = sql_get & " s.STATIONID ,"
            sql_get = sql_get & " s.DATES ,"
            sql_get = sql_get & " h.LUNCHBREAK,"        ' ベンゼン試験のガス項目の数

            For cnt = 1 To 6
                sql_get = sql_get & " s.GAS" & cnt & "NAME,"
                sql_get = sql_get & " s.GAS" & cnt & "FULL,"
                sql_get = sql_get & " s.GAS" & cnt & "DESIT,"
                sql_get = sql_get & " s.GAS" & cnt & "POINT,"
                sql_get = sql_get & " s.GAS" & cnt & "UNIT,"
                sql_get = sql_get & " s.GAS" & cnt & "VAL,"
                sql_get = sql_get & " h.GAS" & cnt & "LOFLAG,"
                sql_get = sql_get & " h.GAS" & cnt & "FULL_L,"
                sql_get = sql_get & " h.GAS" & cnt & "DESIT_L,"
                sql_get = sql_get & " h.GAS" & cnt & "POINT_L,"
                sql_get = sql_get & " h.GAS" & cnt & "UNIT_L,"
                sql_get = sql_get & " h.GAS" & cnt & "CHANGE,"
                sql_get = sql_get & " h.GAS" & cnt & "FACTOR,"
                sql_get = sql_get & " s.GAS" & cnt & "STS" & IIf(cnt = 6, "", ",")
            Next

            sql_get = sql_get & " FROM SNAPSHOT s, LOG_HEAD h"
            sql_get = sql_get & " WHERE s.SerialNo = '" & Replace(m_LogSerialNo, "'", "''") & "'"
            sql_get = sql_get & " AND s.RELNO = h.SEQNO "
            sql_get = sql_get & " AND s.Dates >= #" & Format(m_LogStart, LocaleDateFormat) & "#"
            sql_get = sql_get & " AND s.Dates <= #" & Format(m_LogEnd, LocaleDateFormat) & "#"
            sql_get = sql_get & " ORDER BY s.Dates"


            dataReader1 = conn_.SelectSql(sql_get)

            index = 1

            ' 次元カウント
            Dim dev_cnt, col_index As Integer
            col_index = 14

            While dataReader1.Read() = True
                item_ = lvwLogList.Items.Add(CStr(index))
                item_.UseItemStyleForSubItems = False

                item_.SubItems.Add(dataReader1.GetValue(0))
                item_.SubItems.Add(dataReader1.GetValue(1))
                item_.SubItems.Add(dataReader1.GetValue(2))

                For dev_cnt = 0 To 5
                    ' Only the chosen gas produces cells. dev_cnt is 0-based while cnt2 counts
                    ' from 1, so cnt2 = 3 selects dev_cnt 2, whose value is field 37 and status
                    ' field 45.
                    If dev_cnt + 1 = cnt2 Then
                        ' Same argument order as in NormalSnap with every offset one higher: value
                        ' +9, point +7, full scale +5, the _L point and full scale +13 and +11,
                        ' status +17 masked with &H40, units +8 and +14.
                        str_ = g_ClsOther.RangeFormat( _
                        dataReader1.GetValue(dev_cnt * col_index + 9), _
                        dataReader1.GetValue(dev_cnt * col_index + 7), _
                        dataReader1.GetValue(dev_cnt * col_index + 5), _
                        dataReader1.GetValue(dev_cnt * col_index + 13), _
                        dataReader1.GetValue(dev_cnt * col_index + 11), _
                        dataReader1.GetValue(dev_cnt * col_index + 17) And &H40, _
                        dataReader1.GetValue(dev_cnt * col_index + 8), _
                        dataReader1.GetValue(dev_cnt * col_index + 14), _
                        "")

                        ' Field 3 is LUNCHBREAK: a value of 4 puts String116 in the status cell,
                        ' any other value String045.
                        If CInt(dataReader1.GetValue(3)) = 4 Then
                            item_.SubItems.Add(g_ClsAppMessage.GetMessage("String116"))
                        Else
                            item_.SubItems.Add(g_ClsAppMessage.GetMessage("String045"))
                        End If

                        ' The value cell follows the status cell, matching the order of the
                        ' String071 column and the gas column.
                        item_.SubItems.Add(str_)
                    End If
                Next
                ' With no named gas, a blank cell stays under the String071 column.
                If cnt2 = 0 Then item_.SubItems.Add("")

                index = index + 1
            End While

            dataReader1.Close()

            '列幅自動設定
            Dim cntCol As Integer

            For cntCol = 0 To lvwLogList.Columns.Count - 1
                lvwLogList.Columns(cntCol).Width = -2
            Next

            lvwLogList.EndUpdate()

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            lvwLogList.EndUpdate()

        Finally
            If Not conn_ Is Nothing Then
                conn_.Disconnect()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Every mouse move over the form's own surface sets the global g_ConfirmExist flag to True;
    ''' moves over child controls raise their own events instead.
    ''' </summary>
    Private Sub frmSnap_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        g_ConfirmExist = True
    End Sub
End Class
