' Shows the header of one log record with its sensor list, and prints it either as a plain report
' or as a one-page certificate. For the report, MakeLogStream or MakeLogStream_SM writes the
' form's labels, text boxes and list view into a MemoryStream as separator-joined lines. The click
' handler wraps that stream in m_SRforPrint, and the PrintPage handler with DrawReportHeader or
' DrawReportHeader_SM reads the lines back in the same order, so each writer and its reader must
' change together. For the certificate, btnCertificate_Click creates m_frmCertificate,
' CertificateSet fills it from the list view and the T_CERTIFICATE table, shows it and saves the
' edits, and Certificate_Print draws the page from that dialog's controls. The public properties
' LogType, SEQNO, RELNO, Model and BravaniaUsb decide which lines are written, which table layout
' is drawn and which database row is used.
Imports System.Data.OleDb
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Threading

''' <summary>
''' Every print and certificate path reads the current Text of the form's controls when the button
''' is clicked, so the output matches what is on screen rather than data kept in fields.
''' </summary>
Public Class LogHeader

#Region "変数宣言"
    ''' <summary>
    ''' Reader over the stream built by MakeLogStream or MakeLogStream_SM. The print buttons assign
    ''' it and the PrintPage handlers consume it line by line. Each ReadLine moves forward, so the
    ''' handlers depend on the exact line order the writer produced.
    ''' </summary>
    Private m_SRforPrint As StreamReader
    ''' <summary>
    ''' Chooses the heading text in MakeLogStream, whether a sample-interval row is written, and
    ''' which column layout DrawReportHeader uses.
    ''' </summary>
    Private m_LogType As Integer

    ''' <summary>
    ''' Holds the certificate dialog only while btnCertificate_Click runs. CertificateSet fills it
    ''' and Certificate_Print reads its controls; it is set to Nothing in that handler's Finally
    ''' block.
    ''' </summary>
    Private m_frmCertificate As frmCertificate
    ''' <summary>
    ''' Together with m_RELNO, this is the key of the T_CERTIFICATE row that CertificateSet reads,
    ''' updates or inserts.
    ''' </summary>
    Private m_SEQNO As Integer
    Private m_RELNO As Integer
    ''' <summary>
    ''' New String(6) {} gives seven slots, indices 0 to 6. Warning and Alarm index these arrays
    ''' directly, so an index outside 0..6 throws IndexOutOfRangeException.
    ''' </summary>
    Private m_alarm() As String = New String(6) {}
    Private m_warning() As String = New String(6) {}
    Private m_Model As String
    ''' <summary>
    ''' Kept as a Boolean but exposed through BravaniaUsb as an Integer; CertificateSet uses it to
    ''' choose between SDMdata and PCorGXdata.
    ''' </summary>
    Private m_BravaniaUsb As Boolean

#End Region

#Region "クラス初期処理"
    ''' <summary>
    ''' The form's controls exist only after InitializeComponent, so any setup that touches them
    ''' must follow that call.
    ''' </summary>
    Sub New()

        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
#End Region

    ''' <summary>
    ''' MakeLogStream and DrawReportHeader both read this, so it must be set before either print
    ''' button is used.
    ''' </summary>
    Public Property LogType() As Integer
        Get
            LogType = m_LogType
        End Get
        Set(ByVal Value As Integer)
            m_LogType = Value
        End Set
    End Property
    ''' <summary>
    ''' Concatenated into the WHERE clause and the INSERT in CertificateSet as a plain number.
    ''' </summary>
    Public Property SEQNO() As Integer
        Get
            SEQNO = m_SEQNO
        End Get
        Set(ByVal Value As Integer)
            m_SEQNO = Value
        End Set
    End Property
    ''' <summary>
    ''' Paired with SEQNO to pick the T_CERTIFICATE row; both are written as new-row values when a
    ''' certificate is inserted.
    ''' </summary>
    Public Property RELNO() As Integer
        Get
            RELNO = m_RELNO
        End Get
        Set(ByVal Value As Integer)
            m_RELNO = Value
        End Set
    End Property
    ''' <summary>
    ''' Because this is the Default property, an expression such as header(2) reads or writes
    ''' m_warning(2). Valid indices are 0 to 6.
    ''' </summary>
    Default Public Property Warning(ByVal idx As Integer) As String
        Get
            Warning = m_warning(idx)
        End Get
        Set(ByVal Value As String)
            m_warning(idx) = Value
        End Set
    End Property
    ''' <summary>
    ''' Same indexing rule as Warning, but not the default member, so it must be named:
    ''' header.Alarm(i).
    ''' </summary>
    Public Property Alarm(ByVal idx As Integer) As String
        Get
            Alarm = m_alarm(idx)
        End Get
        Set(ByVal Value As String)
            m_alarm(idx) = Value
        End Set
    End Property
    ''' <summary>
    ''' Copied into the certificate's model label by CertificateSet.
    ''' </summary>
    Public Property Model() As String
        Get
            Model = m_Model
        End Get
        Set(ByVal Value As String)
            m_Model = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns CInt of a Boolean, which in Visual Basic is -1 for True and 0 for False.
    ''' The setter turns any nonzero Integer into True. Example: assigning 1 stores True, and
    ''' reading it back gives -1.
    ''' </summary>
    Public Property BravaniaUsb() As Integer
        Get
            BravaniaUsb = CInt(m_BravaniaUsb)
        End Get
        Set(ByVal Value As Integer)
            m_BravaniaUsb = CBool(Value)
        End Set
    End Property

#Region "印刷処理"
    ''' <summary>
    ''' Asks for confirmation, picks a printer, builds the tab-separated stream and prints one page
    ''' through pdcList_Print. Cancelling the question exits before any stream or document is
    ''' created.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim msg As String
        Dim mem As MemoryStream
        Dim pd As PrintDocument
        Dim PrinterName As String

        Try
            msg = g_ClsAppMessage.GetMessage("Message037")

            ' Only Cancel aborts; OK continues to printing.
            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel _
            , MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            ' If the configured printer cannot be found, PrinterName stays empty and the
            ' PrintDocument keeps the system default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                PrinterName = g_Setting.Printer
            Else
                PrinterName = ""
            End If

            ' vbTab is required because DrawReportHeader splits every line on vbTab. A tab typed
            ' into any label, text box or list cell would shift the fields that follow it.
            mem = MakeLogStream(vbTab)
            ' The reader starts at position 0 because MakeLogStream seeks back before returning.
            m_SRforPrint = New StreamReader(mem)

            pd = New PrintDocument()

            If PrinterName <> "" Then
                pd.PrinterSettings.PrinterName = PrinterName
            End If
            ' PrintDocument margins are in hundredths of an inch, so the left margin is 0.1 inch
            ' and the bottom margin is 0.8 inch.
            pd.DefaultPageSettings.Margins.Left = 10
            pd.DefaultPageSettings.Margins.Right = 40
            pd.DefaultPageSettings.Margins.Top = 40
            pd.DefaultPageSettings.Margins.Bottom = 80
            pd.DefaultPageSettings.Landscape = False

            pd.DocumentName = Application.ProductName
            ' A new PrintDocument is created on each click, so the handler is attached only once
            ' per document.
            AddHandler pd.PrintPage, AddressOf pdcList_Print
            ' A Win32Exception from Print is caught and dropped here, so no error box appears for
            ' it; any other exception goes to the outer Catch, which logs it and shows Message000.
            Try
                pd.Print()
            Catch ex As Win32Exception
            End Try

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the comma-separated stream used by btnPrintDetail_Click. The layout is the heading
    ''' line, the line of two messages, the date, serial, station and user rows, the column-header
    ''' line, one line per list item, and a final empty line. Unlike MakeLogStream it has only two
    ''' heading choices and never writes a sample-interval row, so DrawReportHeader_SM always reads
    ''' exactly four label rows.
    ''' </summary>
    Private Function MakeLogStream_SM(ByVal sep As String) As System.IO.MemoryStream
        Dim mem As New MemoryStream
        ' The writer is not disposed, because disposing a StreamWriter also closes the
        ' MemoryStream that the caller still needs to read.
        Dim sw As New StreamWriter(mem)
        Dim SensorType, Separate As String
        Dim SI As Integer

        ' Only SYS_WARNING gets String512; every other log type, SAMPLING included, gets
        ' String511.
        If m_LogType = EnumLogType.SYS_WARNING Then
            SensorType = g_ClsAppMessage.GetMessage("String512")
        Else
            SensorType = g_ClsAppMessage.GetMessage("String511")
        End If
        sw.Write(SensorType)
        sw.Write(vbNewLine)

        ' This line of two messages is what DrawReportHeader_SM reads first, as its 'Operator'
        ' row.
        sw.Write(g_ClsAppMessage.GetMessage("String141"))
        sw.Write(sep)
        sw.Write(g_ClsAppMessage.GetMessage("String142"))
        sw.Write(vbNewLine)

        sw.Write(lblDateTime.Text)
        sw.Write(sep)
        sw.Write(txtDateTime.Text)
        sw.Write(vbNewLine)

        sw.Write(lblSerialNo.Text)
        sw.Write(sep)
        sw.Write(txtSerialNo.Text)
        sw.Write(vbNewLine)

        sw.Write(lblStationID.Text)
        sw.Write(sep)
        sw.Write(txtStationID.Text)
        sw.Write(vbNewLine)

        sw.Write(lblUserID.Text)
        sw.Write(sep)
        sw.Write(txtUserID.Text)
        sw.Write(vbNewLine)

        ' Separate starts empty and becomes sep after the first column, so there is no leading
        ' separator. Example with ",": columns A, B, C give "A,B,C".
        Separate = ""
        For Each head As ColumnHeader In lvwSensor.Columns
            sw.Write(Separate)
            sw.Write(head.Text)
            Separate = sep
        Next
        sw.Write(vbNewLine)

        For Each lvi As ListViewItem In lvwSensor.Items
            Separate = ""
            ' Walks the column count, not the item's own subitem count, so each item must have at
            ' least as many subitems as there are columns, or SubItems(SI) throws.
            For SI = 0 To lvwSensor.Columns.Count - 1
                sw.Write(Separate)
                sw.Write(lvi.SubItems(SI).Text)
                Separate = sep
            Next
            sw.Write(vbNewLine)
        Next
        ' The empty line marks the end of the table for the readers, which stop when ReadLine
        ' returns "". A row whose text is entirely empty, such as a one-column row with a blank
        ' cell, would end the table early in the same way.
        sw.Write(vbNewLine)

        ' Flush pushes the writer's buffered text into mem; without it the reader could see a
        ' truncated or empty stream. Seeking to 0 lets the StreamReader start at the heading line.
        sw.Flush()
        mem.Seek(0, SeekOrigin.Begin)

        Return mem

    End Function

    ''' <summary>
    ''' Builds the tab-separated stream for btnPrint_Click. The line order matches DrawReportHeader:
    ''' the heading, the line of two messages, the date, an interval row for SAMPLING only, then
    ''' serial, station, user, the column headers, the item lines and a closing empty line.
    ''' </summary>
    Private Function MakeLogStream(ByVal sep As String) As System.IO.MemoryStream
        Dim mem As New MemoryStream
        Dim sw As New StreamWriter(mem)
        Dim SensorType, Separate As String
        Dim SI As Integer

        ' SYS_WARNING, SYS_MESSEGE and SAMPLING use plain message text. MARK, KEYDATAS and any
        ' other value have their text wrapped in square brackets.
        Select Case m_LogType
            Case EnumLogType.SYS_WARNING
                SensorType = g_ClsAppMessage.GetMessage("String512")
            Case EnumLogType.SYS_MESSEGE
                SensorType = g_ClsAppMessage.GetMessage("String511")
            Case EnumLogType.SAMPLING
                SensorType = g_ClsAppMessage.GetMessage("String514")
            Case EnumLogType.MARK
                SensorType = "[" & g_ClsAppMessage.GetMessage("String070") & "]"
            Case EnumLogType.KEYDATAS
                SensorType = "[" & g_ClsAppMessage.GetMessage("String080") & "]"
            Case Else
                SensorType = "[" & g_ClsAppMessage.GetMessage("String238") & "]"
        End Select
        sw.Write(SensorType)
        sw.Write(vbNewLine)

        sw.Write(g_ClsAppMessage.GetMessage("String141"))
        sw.Write(sep)
        sw.Write(g_ClsAppMessage.GetMessage("String142"))
        sw.Write(vbNewLine)

        sw.Write(lblDateTime.Text)
        sw.Write(sep)
        sw.Write(txtDateTime.Text)
        sw.Write(vbNewLine)

        ' This optional row is why DrawReportHeader reads five label rows for SAMPLING and four
        ' for the rest; the two conditions must stay in step.
        If m_LogType = EnumLogType.SAMPLING Then
            sw.Write(lblSampleInterval.Text)
            sw.Write(sep)
            sw.Write(txtSampleInterval.Text)
            sw.Write(vbNewLine)
        End If

        sw.Write(lblSerialNo.Text)
        sw.Write(sep)
        sw.Write(txtSerialNo.Text)
        sw.Write(vbNewLine)

        sw.Write(lblStationID.Text)
        sw.Write(sep)
        sw.Write(txtStationID.Text)
        sw.Write(vbNewLine)

        sw.Write(lblUserID.Text)
        sw.Write(sep)
        sw.Write(txtUserID.Text)
        sw.Write(vbNewLine)

        ' Same joining rule as in MakeLogStream_SM: no separator before the first column header.
        Separate = ""
        For Each head As ColumnHeader In lvwSensor.Columns
            sw.Write(Separate)
            sw.Write(head.Text)
            Separate = sep
        Next
        sw.Write(vbNewLine)

        For Each lvi As ListViewItem In lvwSensor.Items
            Separate = ""
            For SI = 0 To lvwSensor.Columns.Count - 1
                sw.Write(Separate)
                sw.Write(lvi.SubItems(SI).Text)
                Separate = sep
            Next
            sw.Write(vbNewLine)
        Next
        ' Terminates the table for DrawReportHeader's Do loop.
        sw.Write(vbNewLine)

        sw.Flush()
        mem.Seek(0, SeekOrigin.Begin)

        Return mem

    End Function

    ''' <summary>
    ''' Prints the first stream line as a 14-point bold title at the top left, with the current date
    ''' and time right-aligned at the top right, then hands the rest of the page to
    ''' DrawReportHeader. HasMorePages is never set, so the report is always a single page.
    ''' </summary>
    Private Sub pdcList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim cnt_r As Integer = 0
        Dim Fnt_Header1 As Font = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
        Dim Fnt_Header2 As Font = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
        Dim Fnt_Detail As Font = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Regular)
        Dim sb As SolidBrush = New SolidBrush(Color.Black)
        Dim StringFormatLeft As New StringFormat
        StringFormatLeft.Alignment = StringAlignment.Near
        Dim StringFormatRight As New StringFormat
        StringFormatRight.Alignment = StringAlignment.Far
        ' The row height is the 11-point font's height plus 2, in the Graphics object's current
        ' units.
        Dim hei As Integer = CInt(Fnt_Detail.GetHeight(e.Graphics) + 2)
        Dim S_Title As String
        Dim S_Text As String

        S_Title = m_SRforPrint.ReadLine()
        ' "G" formats with the current culture's short date and long time pattern.
        S_Text = Format(Now, "G")
        e.Graphics.DrawString(S_Title, Fnt_Header1, sb, e.MarginBounds.Left, e.MarginBounds.Top + cnt_r * hei, StringFormatLeft)
        e.Graphics.DrawString(S_Text, Fnt_Header2, sb, e.MarginBounds.Right, e.MarginBounds.Top + cnt_r * hei, StringFormatRight)
        ' Skips four rows before the header block. DrawReportHeader multiplies cnt_r by its own
        ' row height, which is based on Me.Font, so these four rows are measured in the form
        ' font's height, not in hei from this method.
        cnt_r = cnt_r + 4

        Call DrawReportHeader(cnt_r, e)

    End Sub

    ''' <summary>
    ''' Reads the rest of the stream and draws it. First comes the two-message line as a left/right
    ''' pair, then a thin rule, then pw label/value rows, a blank row, and the table lines until an
    ''' empty line, with a thin rule under the first table line and a thick rule after the last one.
    ''' cnt_r is ByRef, so the caller gets back the next free row.
    ''' </summary>
    Private Sub DrawReportHeader(ByRef cnt_r As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim sb As SolidBrush = New SolidBrush(Color.Black)
        Dim i As Integer
        Dim hei As Integer
        Dim spc As String
        Dim pw As Integer
        Dim once As Boolean
        Dim ft As Font
        Dim strLine As String
        Dim S_item As String
        Dim posY As Integer
        Dim penThin As Pen = New Pen(Color.Black, 1)
        Dim penThick As Pen = New Pen(Color.Black, 2)
        ft = Me.Font
        Dim StringFormatLeft As New StringFormat
        StringFormatLeft.Alignment = StringAlignment.Near
        Dim StringFormatRight As New StringFormat
        StringFormatRight.Alignment = StringAlignment.Far
        ' The row height comes from the form's own font plus 2, so changing the form font changes
        ' the report's line spacing.
        hei = CInt(ft.GetHeight(e.Graphics) + 2)
        spc = vbTab

        'Operator
        strLine = m_SRforPrint.ReadLine
        ' Each row's Y position is the top margin plus cnt_r times hei, so rows are placed on a
        ' fixed grid rather than from measured text.
        posY = e.MarginBounds.Top + cnt_r * hei
        ' Splits on the first tab. Example: "Serial<tab>1234" gives InStr = 7, Left(…, 6) =
        ' "Serial" and Mid(…, 8) = "1234". A line with no tab makes InStr return 0, and Left with
        ' length -1 throws ArgumentException, so every label row must contain a tab.
        S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
        e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left, posY, StringFormatLeft)
        S_item = Mid(strLine, InStr(strLine, spc) + 1)
        e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 300, posY, StringFormatLeft)
        cnt_r = cnt_r + 1

        'Line
        posY = CInt(posY + ft.GetHeight(e.Graphics))
        ' Draws the rule one font height below the top of the row just printed, so it sits under
        ' the text rather than on it.
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, posY, e.MarginBounds.Right, posY)

        ' Draw Header
        pw = 4
        ' SAMPLING adds the sample-interval row that MakeLogStream writes only for that type.
        If m_LogType = EnumLogType.SAMPLING Then pw = 5 'Sampling Log
        For i = 1 To pw
            strLine = m_SRforPrint.ReadLine
            posY = e.MarginBounds.Top + cnt_r * hei
            S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left, posY, StringFormatLeft)
            S_item = Mid(strLine, InStr(strLine, spc) + 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 300, posY, StringFormatLeft)
            cnt_r = cnt_r + 1
        Next
        ' Draw Heading
        cnt_r = cnt_r + 1
        ' once marks the first table line, which is the column-header line, so the thin rule is
        ' drawn only under it.
        once = True
        Do While True
            strLine = m_SRforPrint.ReadLine
            ' ReadLine returns Nothing at the end of the stream, and Visual Basic treats Nothing =
            ' "" as True, so the loop also ends if the closing empty line is missing.
            If strLine = "" Then Exit Do

            ' The two = operators run left to right: (m_LogType = SAMPLING) = False, which is True
            ' for every type except SAMPLING.
            If m_LogType = EnumLogType.SAMPLING = False Then
                posY = e.MarginBounds.Top + cnt_r * hei
                ' Non-SAMPLING rows are consumed field by field. The first field is left-aligned
                ' at the margin and the second is right-aligned so it ends at Left + 220. Each
                ' Strings.Left call needs another tab in the remaining text, or it throws as in
                ' the label rows.
                S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                strLine = Mid(strLine, InStr(strLine, spc) + 1)
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left, posY, StringFormatLeft)
                S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                strLine = Mid(strLine, InStr(strLine, spc) + 1)
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 220, posY, StringFormatRight)
                ' Compares the numeric values of EnumLogType, so the order of that enum decides
                ' whether a row gets four columns or three. Example of the four-column case:
                ' "X<tab>12<tab>3<tab>4" draws X at the margin and 12, 3 and 4 ending at 220, 340
                ' and 460.
                If m_LogType < EnumLogType.SAMPLING Then
                    S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                    strLine = Mid(strLine, InStr(strLine, spc) + 1)
                    e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 340, posY, StringFormatRight)
                    S_item = strLine
                    e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 460, posY, StringFormatRight)
                Else
                    ' For other non-SAMPLING types, everything after the second tab, including any
                    ' further tabs, is drawn as one field ending at Left + 340.
                    S_item = strLine
                    e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 340, posY, StringFormatRight)
                End If
            Else
                ' SAMPLING rows use five fields: the first left-aligned, then four right-aligned
                ' ending at 180, 280, 530 and 780, with the rest of the line after the fourth tab
                ' as the last field. Each row therefore needs at least four tabs.
                posY = e.MarginBounds.Top + cnt_r * hei
                S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                strLine = Mid(strLine, InStr(strLine, spc) + 1)
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left, posY, StringFormatLeft)
                S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                strLine = Mid(strLine, InStr(strLine, spc) + 1)
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 180, posY, StringFormatRight)
                S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                strLine = Mid(strLine, InStr(strLine, spc) + 1)
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 280, posY, StringFormatRight)
                S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                strLine = Mid(strLine, InStr(strLine, spc) + 1)
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 530, posY, StringFormatRight)
                S_item = strLine
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 780, posY, StringFormatRight)
            End If

            ' On the first pass posY is moved down one font height for the rule. The thick rule
            ' after the loop measures from posY, so when the header is the only table line it
            ' lands one height lower than after a data row.
            If once Then
                ' draw thin line at the 2nd line
                posY = CInt(posY + ft.GetHeight(e.Graphics))
                e.Graphics.DrawLine(penThin, e.MarginBounds.Left, posY, e.MarginBounds.Right, posY)
                once = False
            End If

            cnt_r = cnt_r + 1

        Loop
        ' draw thick line at the end of heading
        posY = CInt(posY + ft.GetHeight(e.Graphics) * 2)
        ' posY still holds the last row's top, so the thick rule falls two font heights below it.
        e.Graphics.DrawLine(penThick, e.MarginBounds.Left, posY, e.MarginBounds.Right, posY)

        ' The extra two rows are returned through the ByRef cnt_r; pdcList_Print does not use the
        ' value afterwards.
        cnt_r = cnt_r + 2

    End Sub
#End Region

#Region "Logヘッダー部の表示"
    ''' <summary>
    ''' Scales the header controls from a 520-pixel design width. swId is the extra width given to
    ''' each text box and the shift applied to the right-hand controls. Example: width 780 gives w =
    ''' 1.5 and swId = 64, so the three boxes become 192 wide, lblDateTime moves to X = 288 and
    ''' txtDateTime to X = 392. At width 520, swId is 0 and the design layout stays unchanged.
    ''' </summary>
    Private Sub LogHeader_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim w As Single
        Dim pt As Point
        Dim sz As Size
        Dim swId As Integer

        'ヘッダーの長さ、位置の調整
        w = Me.Size.Width / 520
        ' The Single result is converted to Integer when assigned, so it is rounded. A form
        ' narrower than 520 makes swId negative; for example 260 gives -64, which shrinks the
        ' boxes to 64.
        swId = 128 * w - 128

        sz.Width = 128 + swId
        ' Only the width changes; each height is copied from the control so it stays as designed.
        sz.Height = txtSerialNo.Size.Height
        txtSerialNo.Size = sz

        sz.Width = 128 + swId
        sz.Height = txtStationID.Size.Height
        txtStationID.Size = sz
        sz.Width = 128 + swId
        sz.Height = txtUserID.Size.Height
        txtUserID.Size = sz

        ' X values 224 and 328 are the design-width positions, and the same offset keeps the
        ' right-hand group aligned with the widened text boxes.
        pt.X = 224 + swId
        pt.Y = Me.lblDateTime.Location.Y
        Me.lblDateTime.Location = pt

        pt.X = 328 + swId
        pt.Y = Me.txtDateTime.Location.Y
        Me.txtDateTime.Location = pt

        pt.X = 224 + swId
        ' Only X moves for the panels; their Y positions are kept.
        pt.Y = Me.pnlHistoryDetailTrend.Location.Y
        Me.pnlHistoryDetailTrend.Location = pt

        pt.X = 224 + swId
        pt.Y = Me.pnlOperator.Location.Y
        Me.pnlOperator.Location = pt

    End Sub
#End Region

#Region "Certificat関連"
    ''' <summary>
    ''' Fills the certificate's sensor columns when each list item is one sensor. SubItems(0) holds
    ''' the name, which is parsed for the range; SubItems(1) and SubItems(2) supply the Before and
    ''' After values, and Cons copies After. Item 0 is read without a count check, so an empty list
    ''' throws; items 1 to 5 are used only when they exist, and labels for missing sensors keep the
    ''' dialog's own text.
    ''' </summary>
    Private Sub PCorGXdata()
        Dim buf As String = ""
        Dim Unit As String = ""
        Dim MaxWork As String = ""

        ' buf and Unit are read only after PickupNumeric has run on the item text.
        g_ClsOther.PickupNumeric(lvwSensor.Items.Item(0).SubItems(0).Text, buf, Unit)
        m_frmCertificate.lblGas1.Text = buf
        ' Takes the text after the first "(". Example: buf "X(100)" gives MaxWork "100)", dropping
        ' its last character gives "100", and with Unit "u" the range becomes "0-u100". If buf has
        ' no "(", InStr is 0 and the whole buf is used minus its last character; an empty buf
        ' gives length -1 and Mid throws.
        MaxWork = Mid(buf, InStr(buf, "(") + 1)
        m_frmCertificate.lblGas1Range.Text = "0-" + Unit + Mid(MaxWork, 1, MaxWork.Length - 1)
        m_frmCertificate.lblGas1Before.Text = lvwSensor.Items.Item(0).SubItems(1).Text
        m_frmCertificate.lblGas1After.Text = lvwSensor.Items.Item(0).SubItems(2).Text
        ' Cons repeats the After value in this layout; there is no separate source for it.
        m_frmCertificate.lblGas1Cons.Text = m_frmCertificate.lblGas1After.Text

        ' Each further block repeats the item-0 logic for the next item, up to six in total,
        ' matching the six gas columns in Certificate_Print.
        If lvwSensor.Items.Count > 1 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items.Item(1).SubItems(0).Text, buf, Unit)
            m_frmCertificate.lblGas2.Text = buf
            MaxWork = Mid(buf, InStr(buf, "(") + 1)
            m_frmCertificate.lblGas2Range.Text = "0-" + Unit + Mid(MaxWork, 1, MaxWork.Length - 1)
            m_frmCertificate.lblGas2Before.Text = lvwSensor.Items.Item(1).SubItems(1).Text
            m_frmCertificate.lblGas2After.Text = lvwSensor.Items.Item(1).SubItems(2).Text
            m_frmCertificate.lblGas2Cons.Text = m_frmCertificate.lblGas2After.Text
        End If

        If lvwSensor.Items.Count > 2 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items.Item(2).SubItems(0).Text, buf, Unit)
            m_frmCertificate.lblGas3.Text = buf
            MaxWork = Mid(buf, InStr(buf, "(") + 1)
            m_frmCertificate.lblGas3Range.Text = "0-" + Unit + Mid(MaxWork, 1, MaxWork.Length - 1)
            m_frmCertificate.lblGas3Before.Text = lvwSensor.Items.Item(2).SubItems(1).Text
            m_frmCertificate.lblGas3After.Text = lvwSensor.Items.Item(2).SubItems(2).Text
            m_frmCertificate.lblGas3Cons.Text = m_frmCertificate.lblGas3After.Text
        End If

        If lvwSensor.Items.Count > 3 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items.Item(3).SubItems(0).Text, buf, Unit)
            m_frmCertificate.lblGas4.Text = buf
            MaxWork = Mid(buf, InStr(buf, "(") + 1)
            m_frmCertificate.lblGas4Range.Text = "0-" + Unit + Mid(MaxWork, 1, MaxWork.Length - 1)
            m_frmCertificate.lblGas4Before.Text = lvwSensor.Items.Item(3).SubItems(1).Text
            m_frmCertificate.lblGas4After.Text = lvwSensor.Items.Item(3).SubItems(2).Text
            m_frmCertificate.lblGas4Cons.Text = m_frmCertificate.lblGas4After.Text
        End If

        If lvwSensor.Items.Count > 4 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items.Item(4).SubItems(0).Text, buf, Unit)
            m_frmCertificate.lblGas5.Text = buf
            MaxWork = Mid(buf, InStr(buf, "(") + 1)
            m_frmCertificate.lblGas5Range.Text = "0-" + Unit + Mid(MaxWork, 1, MaxWork.Length - 1)
            m_frmCertificate.lblGas5Before.Text = lvwSensor.Items.Item(4).SubItems(1).Text
            m_frmCertificate.lblGas5After.Text = lvwSensor.Items.Item(4).SubItems(2).Text
            m_frmCertificate.lblGas5Cons.Text = m_frmCertificate.lblGas5After.Text
        End If

        If lvwSensor.Items.Count > 5 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items.Item(5).SubItems(0).Text, buf, Unit)
            m_frmCertificate.lblGas6.Text = buf
            MaxWork = Mid(buf, InStr(buf, "(") + 1)
            m_frmCertificate.lblGas6Range.Text = "0-" + Unit + Mid(MaxWork, 1, MaxWork.Length - 1)
            m_frmCertificate.lblGas6Before.Text = lvwSensor.Items.Item(5).SubItems(1).Text
            m_frmCertificate.lblGas6After.Text = lvwSensor.Items.Item(5).SubItems(2).Text
            m_frmCertificate.lblGas6Cons.Text = m_frmCertificate.lblGas6After.Text
        End If

    End Sub

    ''' <summary>
    ''' Fills the certificate when each sensor is a list view column. Columns 1 to 6 are sensors and
    ''' column 0 is not read here. Item 0 gives Cons, item 1 Before, item 2 After or a PASS flag,
    ''' and item 4, if present, a WARN flag. Column 1 is required; columns 2 to 6 are filled only
    ''' when they exist, and each used item must have a subitem for that column.
    ''' </summary>
    Private Sub SDMdata()
        Dim buf As String = ""
        Dim Unit As String = ""
        Dim MaxWork As String = ""
        Dim Alarm As String
        Dim Before As Boolean

        ' With exactly four items, per-sensor Before and After values come from items 1 and 2.
        ' With any other count, Before is printed as "*", and After copies Cons only when item 2
        ' reads "PASS". Example: five items with item 2 "PASS" and Cons "5 X" give Before "*" and
        ' After "5 X".
        If lvwSensor.Items.Count = 4 Then
            Before = False
        Else
            Before = True
        End If
        ' The sensor name and range come from the column header text, not from an item.
        g_ClsOther.PickupNumeric(Me.lvwSensor.Columns.Item(1).Text, buf, Unit)
        Alarm = ""
        ' A fifth item is optional. When it exists and reads "WARN" in this column, " !" is
        ' appended to the sensor name.
        If (Me.lvwSensor.Items.Count >= 5) AndAlso (Me.lvwSensor.Items(4).SubItems(1).Text = "WARN") Then Alarm = " !"
        m_frmCertificate.lblGas1.Text = buf & Alarm
        ' Takes up to four characters after "(", without the closing bracket. For example
        ' "A(abcd)" gives "abcd" and "A(xy)" gives "xy".
        MaxWork = Mid(buf, InStr(buf, "(") + 1, 4).TrimEnd(")"c)
        ' Range is always "*" in this layout.
        m_frmCertificate.lblGas1Range.Text = "*"
        ' "---" marks a missing reading and is shown as "*****"; any other text gets a space and
        ' MaxWork appended.
        If Me.lvwSensor.Items(0).SubItems(1).Text <> "---" Then
            m_frmCertificate.lblGas1Cons.Text = Me.lvwSensor.Items(0).SubItems(1).Text & " " & MaxWork
        Else
            m_frmCertificate.lblGas1Cons.Text = "*****"
        End If
        ' Before = True here means the list did not have exactly four items, so no separate
        ' before-reading row is used.
        If Before Then
            m_frmCertificate.lblGas1Before.Text = "*"
            If (Me.lvwSensor.Items(2).SubItems(1).Text = "PASS") Then
                m_frmCertificate.lblGas1After.Text = m_frmCertificate.lblGas1Cons.Text
            Else
                m_frmCertificate.lblGas1After.Text = "*****"
            End If
        Else
            If Me.lvwSensor.Items(1).SubItems(1).Text <> "---" Then
                m_frmCertificate.lblGas1Before.Text = Me.lvwSensor.Items(1).SubItems(1).Text & " " & MaxWork
            Else
                m_frmCertificate.lblGas1Before.Text = "*****"
            End If
            If Me.lvwSensor.Items(2).SubItems(1).Text <> "---" Then
                m_frmCertificate.lblGas1After.Text = Me.lvwSensor.Items(2).SubItems(1).Text & " " & MaxWork
            Else
                m_frmCertificate.lblGas1After.Text = "*****"
            End If
        End If

        ' Columns 2 to 6 repeat the column-1 logic, each behind its own column-count check; Alarm
        ' is reset to "" before each WARN test so one flag does not carry over to the next sensor.
        If Me.lvwSensor.Columns.Count > 2 Then
            g_ClsOther.PickupNumeric(Me.lvwSensor.Columns.Item(2).Text, buf, Unit)
            m_frmCertificate.lblGas2Range.Text = "*"
            Alarm = ""
            If (Me.lvwSensor.Items.Count >= 5) AndAlso (Me.lvwSensor.Items(4).SubItems(2).Text = "WARN") Then Alarm = " !"
            m_frmCertificate.lblGas2.Text = buf & Alarm
            MaxWork = Mid(buf, InStr(buf, "(") + 1, 4).TrimEnd(")"c)
            If Me.lvwSensor.Items(0).SubItems(2).Text <> "---" Then
                m_frmCertificate.lblGas2Cons.Text = Me.lvwSensor.Items(0).SubItems(2).Text & " " & MaxWork
            Else
                m_frmCertificate.lblGas2Cons.Text = "*****"
            End If
            If Before Then
                m_frmCertificate.lblGas2Before.Text = "*"
                If (Me.lvwSensor.Items(2).SubItems(2).Text = "PASS") Then
                    m_frmCertificate.lblGas2After.Text = m_frmCertificate.lblGas2Cons.Text
                Else
                    m_frmCertificate.lblGas2After.Text = "*****"
                End If
            Else
                If Me.lvwSensor.Items(1).SubItems(2).Text <> "---" Then
                    m_frmCertificate.lblGas2Before.Text = Me.lvwSensor.Items(1).SubItems(2).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas2Before.Text = "*****"
                End If
                If Me.lvwSensor.Items(2).SubItems(2).Text <> "---" Then
                    m_frmCertificate.lblGas2After.Text = Me.lvwSensor.Items(2).SubItems(2).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas2After.Text = "*****"
                End If
            End If
        End If

        ' Same steps as column 2, using SubItems(3) of each row and the Gas3 labels.
        If Me.lvwSensor.Columns.Count > 3 Then
            g_ClsOther.PickupNumeric(Me.lvwSensor.Columns.Item(3).Text, buf, Unit)
            m_frmCertificate.lblGas3Range.Text = "*"
            Alarm = ""
            If (Me.lvwSensor.Items.Count >= 5) AndAlso (Me.lvwSensor.Items(4).SubItems(3).Text = "WARN") Then Alarm = " !"
            m_frmCertificate.lblGas3.Text = buf & Alarm
            MaxWork = Mid(buf, InStr(buf, "(") + 1, 4).TrimEnd(")"c)
            If Me.lvwSensor.Items(0).SubItems(3).Text <> "---" Then
                m_frmCertificate.lblGas3Cons.Text = Me.lvwSensor.Items(0).SubItems(3).Text & " " & MaxWork
            Else
                m_frmCertificate.lblGas3Cons.Text = "*****"
            End If
            If Before Then
                m_frmCertificate.lblGas3Before.Text = "*"
                If (Me.lvwSensor.Items(2).SubItems(3).Text = "PASS") Then
                    m_frmCertificate.lblGas3After.Text = m_frmCertificate.lblGas3Cons.Text
                Else
                    m_frmCertificate.lblGas3After.Text = "*****"
                End If
            Else
                If Me.lvwSensor.Items(1).SubItems(3).Text <> "---" Then
                    m_frmCertificate.lblGas3Before.Text = Me.lvwSensor.Items(1).SubItems(3).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas3Before.Text = "*****"
                End If
                If Me.lvwSensor.Items(2).SubItems(3).Text <> "---" Then
                    m_frmCertificate.lblGas3After.Text = Me.lvwSensor.Items(2).SubItems(3).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas3After.Text = "*****"
                End If
            End If
        End If

        ' Same steps, using SubItems(4) and the Gas4 labels.
        If Me.lvwSensor.Columns.Count > 4 Then
            g_ClsOther.PickupNumeric(Me.lvwSensor.Columns.Item(4).Text, buf, Unit)
            m_frmCertificate.lblGas4Range.Text = "*"
            Alarm = ""
            If (Me.lvwSensor.Items.Count >= 5) AndAlso (Me.lvwSensor.Items(4).SubItems(4).Text = "WARN") Then Alarm = " !"
            m_frmCertificate.lblGas4.Text = buf & Alarm
            MaxWork = Mid(buf, InStr(buf, "(") + 1, 4).TrimEnd(")"c)
            If Me.lvwSensor.Items(0).SubItems(4).Text <> "---" Then
                m_frmCertificate.lblGas4Cons.Text = Me.lvwSensor.Items(0).SubItems(4).Text & " " & MaxWork
            Else
                m_frmCertificate.lblGas4Cons.Text = "*****"
            End If
            If Before Then
                m_frmCertificate.lblGas4Before.Text = "*"
                If (Me.lvwSensor.Items(2).SubItems(4).Text = "PASS") Then
                    m_frmCertificate.lblGas4After.Text = m_frmCertificate.lblGas4Cons.Text
                Else
                    m_frmCertificate.lblGas4After.Text = "*****"
                End If
            Else
                If Me.lvwSensor.Items(1).SubItems(4).Text <> "---" Then
                    m_frmCertificate.lblGas4Before.Text = Me.lvwSensor.Items(1).SubItems(4).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas4Before.Text = "*****"
                End If
                If Me.lvwSensor.Items(2).SubItems(4).Text <> "---" Then
                    m_frmCertificate.lblGas4After.Text = Me.lvwSensor.Items(2).SubItems(4).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas4After.Text = "*****"
                End If
            End If
        End If

        ' Same steps, using SubItems(5) and the Gas5 labels.
        If Me.lvwSensor.Columns.Count > 5 Then
            g_ClsOther.PickupNumeric(Me.lvwSensor.Columns.Item(5).Text, buf, Unit)
            m_frmCertificate.lblGas5Range.Text = "*"
            Alarm = ""
            If (Me.lvwSensor.Items.Count >= 5) AndAlso (Me.lvwSensor.Items(4).SubItems(5).Text = "WARN") Then Alarm = " !"
            m_frmCertificate.lblGas5.Text = buf & Alarm
            MaxWork = Mid(buf, InStr(buf, "(") + 1, 4).TrimEnd(")"c)
            If Me.lvwSensor.Items(0).SubItems(5).Text <> "---" Then
                m_frmCertificate.lblGas5Cons.Text = Me.lvwSensor.Items(0).SubItems(5).Text & " " & MaxWork
            Else
                m_frmCertificate.lblGas5Cons.Text = "*****"
            End If
            If Before Then
                m_frmCertificate.lblGas5Before.Text = "*"
                If (Me.lvwSensor.Items(2).SubItems(5).Text = "PASS") Then
                    m_frmCertificate.lblGas5After.Text = m_frmCertificate.lblGas5Cons.Text
                Else
                    m_frmCertificate.lblGas5After.Text = "*****"
                End If
            Else
                If Me.lvwSensor.Items(1).SubItems(5).Text <> "---" Then
                    m_frmCertificate.lblGas5Before.Text = Me.lvwSensor.Items(1).SubItems(5).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas5Before.Text = "*****"
                End If
                If Me.lvwSensor.Items(2).SubItems(5).Text <> "---" Then
                    m_frmCertificate.lblGas5After.Text = Me.lvwSensor.Items(2).SubItems(5).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas5After.Text = "*****"
                End If
            End If
        End If

        ' Same steps, using SubItems(6) and the Gas6 labels; the dialog has no seventh sensor, so
        ' further columns are ignored.
        If Me.lvwSensor.Columns.Count > 6 Then
            g_ClsOther.PickupNumeric(Me.lvwSensor.Columns.Item(6).Text, buf, Unit)
            m_frmCertificate.lblGas6Range.Text = "*"
            Alarm = ""
            If (Me.lvwSensor.Items.Count >= 5) AndAlso (Me.lvwSensor.Items(4).SubItems(6).Text = "WARN") Then Alarm = " !"
            m_frmCertificate.lblGas6.Text = buf & Alarm
            MaxWork = Mid(buf, InStr(buf, "(") + 1, 4).TrimEnd(")"c)
            If Me.lvwSensor.Items(0).SubItems(6).Text <> "---" Then
                m_frmCertificate.lblGas6Cons.Text = Me.lvwSensor.Items(0).SubItems(6).Text & " " & MaxWork
            Else
                m_frmCertificate.lblGas6Cons.Text = "*****"
            End If
            If Before Then
                m_frmCertificate.lblGas6Before.Text = "*"
                If (Me.lvwSensor.Items(2).SubItems(6).Text = "PASS") Then
                    m_frmCertificate.lblGas6After.Text = m_frmCertificate.lblGas6Cons.Text
                Else
                    m_frmCertificate.lblGas6After.Text = "*****"
                End If
            Else
                If Me.lvwSensor.Items(1).SubItems(6).Text <> "---" Then
                    m_frmCertificate.lblGas6Before.Text = Me.lvwSensor.Items(1).SubItems(6).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas6Before.Text = "*****"
                End If
                If Me.lvwSensor.Items(2).SubItems(6).Text <> "---" Then
                    m_frmCertificate.lblGas6After.Text = Me.lvwSensor.Items(2).SubItems(6).Text & " " & MaxWork
                Else
                    m_frmCertificate.lblGas6After.Text = "*****"
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prepares and shows the certificate dialog and saves what the user enters. It copies header
    ''' values, fills the sensor labels, and loads the T_CERTIFICATE row for RELNO and SEQNO. If
    ''' there is none, it uses the row with the highest C_NUMBER as a template and takes a new
    ''' number from the M_RIGHTUSE counter. On OK it either updates the existing row or advances the
    ''' counter and inserts a new row. It returns False on Cancel, with nothing written.
    ''' </summary>
    Private Function CertificateSet() As Boolean
        Dim FirstOne As Boolean
        Dim OrgNumber As Integer
        Dim drSET As System.Data.Common.DbDataReader
        Dim sqlGS As General.OleDbCon
        Dim sqlSTR As String
        Dim sp As Integer
        Dim sqlGS_SYS As General.OleDbCon
        Dim CstNumber As String

        ' Keeps the text before the first space as the date. Example: "aaa bbb" gives InStr = 4
        ' and Mid(…, 1, 3) = "aaa". With no space, or a space in the first position, the whole
        ' text is used.
        sp = InStr(Me.txtDateTime.Text, " ")
        If sp > 1 Then
            m_frmCertificate.lblDate_val.Text = Mid(Me.txtDateTime.Text, 1, sp - 1)
        Else
            m_frmCertificate.lblDate_val.Text = Me.txtDateTime.Text
        End If
        ' The number starts empty and is replaced later from the stored row or from the counter.
        CstNumber = ""
        m_frmCertificate.lblNumber_val.Text = CstNumber
        m_frmCertificate.lblSerial_val.Text = Me.txtSerialNo.Text
        ' A fixed manufacturer text, not taken from the form or the database.
        m_frmCertificate.lblManu_val.Text = "ALTEVIO BRINEVO"
        m_frmCertificate.lblModel_val.Text = Model
        m_frmCertificate.lblStation_val.Text = Me.txtStationID.Text
        m_frmCertificate.lblUser_val.Text = Me.txtUserID.Text

        ' BravaniaUsb returns -1 for True, so any nonzero value selects the column-per-sensor layout.
        If Me.BravaniaUsb <> 0 Then
            ' Chooses the column-per-sensor layout; see BravaniaUsb for how the flag is stored.
            SDMdata()
        Else
            PCorGXdata()
        End If

        sqlGS = Nothing

        FirstOne = False

        ' This connection to g_Setting.DataLocation stays open for the final UPDATE or INSERT and
        ' is closed at the end; on Cancel the method returns before that.
        sqlGS = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)

        ' get certificate initial
        sqlSTR = "SELECT "
        ' The same nine columns are selected in both queries so the reading code below works with
        ' either result.
        sqlSTR = sqlSTR & "C_NUMBER," _
        & "CERTIFICATE," _
        & "LABO_NAME," _
        & "LABO_ADDRESS," _
        & "STANDARD," _
        & "TRACEABILITY," _
        & "ENVIRONMENTAL," _
        & "OBSERVATIONS," _
        & "EXECUTOR"
        ' First try the certificate already stored for this record.
        sqlSTR = sqlSTR & " FROM T_CERTIFICATE WHERE RELNO=" & CStr(RELNO) _
        & " AND SEQNO=" & CStr(SEQNO)
        drSET = sqlGS.SelectSql(sqlSTR)
        ' No stored certificate: load the latest one only as a template for the text fields, and
        ' mark the record as new.
        If drSET.HasRows = False Then
            ' not found data of this sequel no, try use last save 
            sqlSTR = "SELECT "
            sqlSTR = sqlSTR & "C_NUMBER," _
            & "CERTIFICATE," _
            & "LABO_NAME," _
            & "LABO_ADDRESS," _
            & "STANDARD," _
            & "TRACEABILITY," _
            & "ENVIRONMENTAL," _
            & "OBSERVATIONS," _
            & "EXECUTOR"
            sqlSTR = sqlSTR & " FROM T_CERTIFICATE WHERE C_NUMBER = (SELECT MAX(C_NUMBER) FROM T_CERTIFICATE)"
            drSET = sqlGS.SelectSql(sqlSTR)
            ' FirstOne = True means a new certificate: the number comes from the counter and
            ' saving inserts a row instead of updating.
            FirstOne = True
        End If
        ' If even the fallback finds no row, the table is empty; FirstOne is set, and the text
        ' boxes keep whatever the dialog starts with.
        If drSET.HasRows = True Then
            drSET.Read()
            ' DBNull2NullStr is applied to each text column before it goes into a text box.
            m_frmCertificate.txtLABO_NAME.Text = g_ClsStringHandler.DBNull2NullStr(drSET.GetValue(drSET.GetOrdinal("LABO_NAME")))
            m_frmCertificate.txtLABO_ADR.Text = g_ClsStringHandler.DBNull2NullStr(drSET.GetValue(drSET.GetOrdinal("LABO_ADDRESS")))
            If Not FirstOne Then
                ' Only an existing record shows its stored number, as CERTIFICATE & "-" &
                ' C_NUMBER. A template row's number is not copied, because a new number is
                ' assigned below.
                m_frmCertificate.lblNumber_val.Text = drSET.GetValue(drSET.GetOrdinal("CERTIFICATE")) & "-" & drSET.GetValue(drSET.GetOrdinal("C_NUMBER"))
            End If
            m_frmCertificate.txtSTD.Text = g_ClsStringHandler.DBNull2NullStr(drSET.GetValue(drSET.GetOrdinal("STANDARD")))
            m_frmCertificate.txtTRACE.Text = g_ClsStringHandler.DBNull2NullStr(drSET.GetValue(drSET.GetOrdinal("TRACEABILITY")))
            m_frmCertificate.txtENV.Text = g_ClsStringHandler.DBNull2NullStr(drSET.GetValue(drSET.GetOrdinal("ENVIRONMENTAL")))
            m_frmCertificate.txtOBSERV.Text = g_ClsStringHandler.DBNull2NullStr(drSET.GetValue(drSET.GetOrdinal("OBSERVATIONS")))
            m_frmCertificate.txtEXEC.Text = g_ClsStringHandler.DBNull2NullStr(drSET.GetValue(drSET.GetOrdinal("EXECUTOR")))
        Else
            FirstOne = True
        End If
        ' The first reader is closed before the reader variable is reused for the counter query.
        drSET.Close()
        sqlGS_SYS = Nothing
        If FirstOne Then
            ' The certificate counter lives in a separate database at g_SysDataLocation, in the
            ' M_RIGHTUSE row whose OBJECT is CERTIFICATE_COUNT.
            sqlGS_SYS = New General.OleDbCon(g_SysDataLocation, "DB_PASSWORD", 1000, 10)

            ' get certificate initial
            sqlSTR = "SELECT ADMIN"
            sqlSTR = sqlSTR & " FROM M_RIGHTUSE"
            sqlSTR = sqlSTR & " WHERE [OBJECT] = 'CERTIFICATE_COUNT'"
            drSET = sqlGS_SYS.SelectSql(sqlSTR)
            ' Read's result is not checked; if the counter row is missing, GetValue fails and the
            ' exception reaches the Catch in btnCertificate_Click.
            drSET.Read()
            OrgNumber = drSET.GetValue(drSET.GetOrdinal("ADMIN"))

            ' The incremented value is only shown at this point; it is written back after the user
            ' presses OK. Example: stored ADMIN 41 gives the number g_CertificateGUID & "-42".
            OrgNumber = OrgNumber + 1

            m_frmCertificate.lblNumber_val.Text = g_CertificateGUID & "-" & OrgNumber

            drSET.Close()
        End If

        ' The limits follow the number of print rows each field gets in Certificate_Print: two
        ' rows for laboratory name, address and standard, three for traceability and environment,
        ' five for observations. Example with g_MaxCharByRow = 40: 78, 117 and 196 characters.
        m_frmCertificate.txtLABO_NAME.MaxLength = g_MaxCharByRow * 2 - 2
        m_frmCertificate.txtLABO_ADR.MaxLength = g_MaxCharByRow * 2 - 2
        m_frmCertificate.txtSTD.MaxLength = g_MaxCharByRow * 2 - 2
        m_frmCertificate.txtTRACE.MaxLength = g_MaxCharByRow * 3 - 3
        m_frmCertificate.txtENV.MaxLength = g_MaxCharByRow * 3 - 3
        m_frmCertificate.txtOBSERV.MaxLength = g_MaxCharByRow * 5 - 4
        m_frmCertificate.txtEXEC.MaxLength = 26

        ' On Cancel nothing is saved, so the counter is not advanced and the number may be offered
        ' again next time.
        If m_frmCertificate.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Return False

        If FirstOne Then
            ' The counter is stored as quoted text in ADMIN before the new row is inserted.
            sqlSTR = "UPDATE M_RIGHTUSE SET "
            sqlSTR = sqlSTR & "  ADMIN = '" & CStr(OrgNumber) & "'"
            sqlSTR = sqlSTR & " WHERE [OBJECT]= 'CERTIFICATE_COUNT'"
            sqlGS_SYS.ExecuteSql(sqlSTR)

            ' The system connection is closed here; it is only opened when FirstOne is True, so
            ' this is the only path that needs to close it.
            sqlGS_SYS.Disconnect()

            ' Inserts a new row keyed by RELNO and SEQNO, with the counter value as C_NUMBER and
            ' g_CertificateGUID as CERTIFICATE, so the printed number and the stored pair match.
            sqlSTR = "INSERT INTO T_CERTIFICATE"
            sqlSTR = sqlSTR & "(RELNO, SEQNO,"
            sqlSTR = sqlSTR & " C_NUMBER, CERTIFICATE,"
            sqlSTR = sqlSTR & " LABO_NAME, LABO_ADDRESS,"
            sqlSTR = sqlSTR & " STANDARD, TRACEABILITY,"
            sqlSTR = sqlSTR & " ENVIRONMENTAL, OBSERVATIONS, EXECUTOR)"
            sqlSTR = sqlSTR & " VALUES"
            sqlSTR = sqlSTR & " (" & CStr(RELNO) & ", " & CStr(SEQNO) & ","
            sqlSTR = sqlSTR & CStr(OrgNumber) & ", '" & g_CertificateGUID & "',"
            ' Each single quote in user text is doubled to fit inside the SQL string literal.
            ' Example: it's becomes 'it''s'.
            sqlSTR = sqlSTR & " '" & m_frmCertificate.txtLABO_NAME.Text.Replace("'", "''") & "','" & m_frmCertificate.txtLABO_ADR.Text.Replace("'", "''") & "',"
            sqlSTR = sqlSTR & " '" & m_frmCertificate.txtSTD.Text.Replace("'", "''") & "','" & m_frmCertificate.txtTRACE.Text.Replace("'", "''") & "',"
            sqlSTR = sqlSTR & " '" & m_frmCertificate.txtENV.Text.Replace("'", "''") & "','" & m_frmCertificate.txtOBSERV.Text.Replace("'", "''") & "',"
            sqlSTR = sqlSTR & " '" & m_frmCertificate.txtEXEC.Text.Replace("'", "''") & "')"

        Else
            ' Existing record: only the seven text fields are updated; C_NUMBER and CERTIFICATE
            ' stay as stored.
            sqlSTR = "UPDATE T_CERTIFICATE SET "
            sqlSTR = sqlSTR & " LABO_NAME = '" & m_frmCertificate.txtLABO_NAME.Text.Replace("'", "''") & "'"
            sqlSTR = sqlSTR & " ,LABO_ADDRESS = '" & m_frmCertificate.txtLABO_ADR.Text.Replace("'", "''") & "'"
            sqlSTR = sqlSTR & " ,STANDARD = '" & m_frmCertificate.txtSTD.Text.Replace("'", "''") & "'"
            sqlSTR = sqlSTR & " ,TRACEABILITY = '" & m_frmCertificate.txtTRACE.Text.Replace("'", "''") & "'"
            sqlSTR = sqlSTR & " ,ENVIRONMENTAL = '" & m_frmCertificate.txtENV.Text.Replace("'", "''") & "'"
            sqlSTR = sqlSTR & " ,OBSERVATIONS = '" & m_frmCertificate.txtOBSERV.Text.Replace("'", "''") & "'"
            sqlSTR = sqlSTR & " ,EXECUTOR = '" & m_frmCertificate.txtEXEC.Text.Replace("'", "''") & "'"

            sqlSTR = sqlSTR & " WHERE RELNO=" & CStr(RELNO) _
                                & " AND SEQNO=" & CStr(SEQNO)
        End If

        ' One call runs whichever statement was built, INSERT or UPDATE, on the main database.
        sqlGS.ExecuteSql(sqlSTR)
        sqlGS.Disconnect()

        Return True
    End Function

    ''' <summary>
    ''' Runs the certificate flow: a fresh dialog on each click, CertificateSet to fill, show and
    ''' save it, then one printed page via Certificate_Print. Returning False from CertificateSet
    ''' exits without printing, and the Finally block still clears m_frmCertificate.
    ''' </summary>
    Private Sub btnCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCertificate.Click
        Dim msg As String
        Dim pd As PrintDocument
        Dim PrinterName As String

        Try
            ' A new dialog each time means values typed for a previous certificate do not carry
            ' over.
            m_frmCertificate = New frmCertificate

            If CertificateSet() = False Then Exit Sub

            ' Same printer choice as the report: an empty name leaves the default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                PrinterName = g_Setting.Printer
            Else
                PrinterName = ""
            End If

            pd = New PrintDocument
            If PrinterName <> "" Then
                pd.PrinterSettings.PrinterName = PrinterName
            End If
            ' Wider margins than the report (0.8 inch left and right, 1.2 top, 2.6 bottom);
            ' Certificate_Print places its title two rows above MarginBounds.Top, inside the top
            ' margin.
            pd.DefaultPageSettings.Margins.Left = 80
            pd.DefaultPageSettings.Margins.Right = 80
            pd.DefaultPageSettings.Margins.Top = 120
            pd.DefaultPageSettings.Margins.Bottom = 260
            pd.DefaultPageSettings.Landscape = False

            ' The UI culture is set before Print because Certificate_Print draws during that call.
            ' The culture it had is put back afterwards.
            Dim oldUICulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' rdoEng picks en-US; any other choice uses pt-BR. This affects the text returned by
            ' g_ClsAppMessage only if that lookup depends on the UI culture.
            If m_frmCertificate.rdoEng.Checked Then
                System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Else
                System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("pt-BR")
            End If

            pd.DocumentName = Application.ProductName
            ' Certificate_Print reads m_frmCertificate, so printing has to finish before the
            ' Finally block sets it to Nothing; Print runs synchronously here.
            AddHandler pd.PrintPage, AddressOf Certificate_Print
            Try
                pd.Print()
            Catch ex As Win32Exception
            End Try
            System.Threading.Thread.CurrentThread.CurrentUICulture = oldUICulture

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success, on Cancel and after an error, so the dialog is never kept between
            ' clicks.
            m_frmCertificate = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Draws the certificate as one page on a grid of rows of height hei, measured from
    ''' MarginBounds.Top. A 33-row box is split into a label column centred at posx1 (15% of the
    ''' width) and a value area starting at posx2 (30%), sw wide, with its centre at pitch. Rows 0
    ''' to 6 hold date, laboratory name, address and number; rows 7 to 11 hold serial, manufacturer,
    ''' model, station and user; rows 12 to 16 hold standard and traceability; rows 17 to 21 hold
    ''' the six-sensor table; rows 22 to 29 hold environment and observations; rows 30 to 32 hold
    ''' the executor. "1/1" is printed just below the box.
    ''' </summary>
    Private Sub Certificate_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim cnt_r As Integer = 1
        Dim Fnt_HeaderN0 As Font = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
        Dim Fnt_DetailN2 As Font = New Font(SystemInformation.MenuFont.Name, 9, FontStyle.Regular)
        Dim Fnt_DetailN2_num As Font = New Font(SystemInformation.MenuFont.Name, 6, FontStyle.Regular)
        Dim Fnt_HeaderN1 As Font = New Font(SystemInformation.MenuFont.Name, 8, FontStyle.Bold)
        Dim Fnt_Detail As Font = New Font(SystemInformation.MenuFont.Name, 8, FontStyle.Regular)
        Dim Fnt_Detail_num As Font = New Font(SystemInformation.MenuFont.Name, 6, FontStyle.Regular)
        Dim sb As SolidBrush = New SolidBrush(Color.Black)
        Dim wrk As Single
        Dim hei As Integer
        Dim box As Integer
        Dim penThick As Pen = New Pen(Color.Black, 2)
        Dim penThin As Pen = New Pen(Color.Black, 1)
        Dim penRed As Pen = New Pen(Color.Red, 1)
        Dim rect As RectangleF
        Dim rectTitle As RectangleF
        Dim space As Single = 2.8
        Dim spaceMargin As Single = 3
        Dim posx1 As Single
        Dim posx2 As Single
        Dim w As Single
        Dim posx4 As Single
        Dim sw As Single
        Dim pitch As Single
        Dim StringFormatLeft As New StringFormat
        StringFormatLeft.Alignment = StringAlignment.Near
        Dim StringFormatCenter As New StringFormat
        StringFormatCenter.Alignment = StringAlignment.Center
        Dim StringFormatRight As New StringFormat
        StringFormatRight.Alignment = StringAlignment.Far

        ' Row height is the 8-point bold font's height plus 5, so every position on the page
        ' scales with that font.
        hei = CInt(Fnt_HeaderN1.GetHeight(e.Graphics) + 5)

        ' 33 rows is where the last section ends, so the outer rectangle and the posx4 divider
        ' both stop at Top + box.
        box = 33 * hei
        wrk = e.MarginBounds.Top - 2 * hei
        ' The title is centred horizontally between the margins, two rows above the box, inside
        ' the top margin.
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate01"), Fnt_HeaderN0, sb, (e.MarginBounds.Right + e.MarginBounds.Left) / 2, wrk, StringFormatCenter)

        cnt_r = cnt_r + 3
        ' cnt_r is 0 from here on, so the grid starts exactly at MarginBounds.Top.
        cnt_r = 0
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawRectangle(penThick, e.MarginBounds.Left, wrk, e.MarginBounds.Width, box)

        ' Example with a MarginBounds width of 600: posx1 = Left + 90, posx2 = Left + 180, sw =
        ' 420 and pitch = posx2 + 210.
        posx1 = e.MarginBounds.Left + e.MarginBounds.Width * 0.15

        posx2 = e.MarginBounds.Left + e.MarginBounds.Width * 0.3

        sw = e.MarginBounds.Width * 0.7
        pitch = posx2 + sw / 2

        ' The thick vertical divider between the label column and the value area runs the full
        ' height of the box.
        e.Graphics.DrawLine(penThick, posx2, wrk, posx2 _
                                    , e.MarginBounds.Top + box)

        ' space adds a small gap so text does not touch the line above it.
        wrk = wrk + space


        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate02"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        e.Graphics.DrawString(m_frmCertificate.lblDate_val.Text, Fnt_DetailN2, sb, pitch _
                        , wrk, StringFormatCenter)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' Half a row plus space centres a single line of text in this two-row cell.
        wrk = wrk + hei / 2 + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate03"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        'chk length txtLABO_NAME
        If InStr(m_frmCertificate.txtLABO_NAME.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtLABO_NAME.Text) <= g_MaxCharByRow Then
            ' Short text without line breaks is drawn as one line at a point: left-aligned after
            ' spaceMargin or centred on pitch, depending on rdoLeft. Otherwise the rectangle below
            ' lets the text wrap inside the value area. Example with g_MaxCharByRow 40: 35
            ' characters fit on one line, and 45 characters wrap.
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, Fnt_DetailN2, sb, posx2 + spaceMargin _
                           , wrk, StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, Fnt_DetailN2, sb, pitch _
                            , wrk, StringFormatCenter)
            End If
        Else
            ' The rectangle starts a little above wrk, because wrk already includes the half-row
            ' offset, and is nearly two rows tall, which matches the two-row MaxLength set in
            ' CertificateSet.
            rectTitle.X = posx2 + spaceMargin
            rectTitle.Y = wrk - ((hei / 4) + space)
            rectTitle.Width = sw
            rectTitle.Height = ((hei * 2) - (hei / 4)) - space
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, Fnt_DetailN2, sb, rectTitle _
                           , StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, Fnt_DetailN2, sb, rectTitle _
                            , StringFormatCenter)
            End If
        End If

        cnt_r = cnt_r + 2
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + hei / 2 + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate04"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        'chk length txtLABO_ADR
        If InStr(m_frmCertificate.txtLABO_ADR.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtLABO_ADR.Text) <= g_MaxCharByRow Then
            ' Same one-line or wrapped rule as the laboratory name.
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, Fnt_DetailN2, sb, posx2 + spaceMargin _
                           , wrk, StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, Fnt_DetailN2, sb, pitch _
                            , wrk, StringFormatCenter)
            End If
        Else
            rectTitle.X = posx2 + spaceMargin
            rectTitle.Y = wrk - ((hei / 4) + space)
            rectTitle.Width = sw
            rectTitle.Height = ((hei * 2) - (hei / 4)) - space
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, Fnt_DetailN2, sb, rectTitle _
                           , StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, Fnt_DetailN2, sb, rectTitle _
                            , StringFormatCenter)
            End If
        End If

        cnt_r = cnt_r + 2
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + hei / 2 + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate05"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)
        ' The number is always centred, whatever rdoLeft says.
        e.Graphics.DrawString(m_frmCertificate.lblNumber_val.Text, Fnt_DetailN2, sb, pitch _
                        , wrk, StringFormatCenter)

        cnt_r = cnt_r + 2
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' The value area is split into eighths: with sw 420, w = 52.5. posx4 = posx2 + 3w is where
        ' the executor section is divided further down.
        w = sw / 8
        posx4 = posx2 + w * 3
        ' Splits rows 7 to 11 into a small caption at posx2 and the value at posx2 + w.
        e.Graphics.DrawLine(penThin, posx2 + w, wrk, posx2 + w _
                                    , e.MarginBounds.Top + 12 * hei)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate07"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)

        e.Graphics.DrawString(m_frmCertificate.lblSerial_val.Text, Fnt_DetailN2, sb, posx2 + w + spaceMargin _
                            , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        ' These inner rules start at posx2, so the label column to their left stays one merged
        ' cell for all five rows.
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate08"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)

        e.Graphics.DrawString(m_frmCertificate.lblManu_val.Text, Fnt_DetailN2, sb, posx2 + w + spaceMargin _
                            , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate09"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)

        e.Graphics.DrawString(m_frmCertificate.lblModel_val.Text, Fnt_DetailN2, sb, posx2 + w + spaceMargin _
                            , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1

        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate10"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblStation_val.Text, Fnt_DetailN2, sb, posx2 + w + spaceMargin _
                            , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1

        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate11"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblUser_val.Text, Fnt_DetailN2, sb, posx2 + w + spaceMargin _
                            , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        ' Certificate06 is placed at row 9, the middle of rows 7 to 11, to label the merged cell.
        wrk = e.MarginBounds.Top + 9 * hei + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate06"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' The caption rectangle spans the whole label column, so StringFormatCenter centres it and
        ' long captions can wrap.
        rect = New RectangleF(e.MarginBounds.Left, wrk + hei / 2 - space, posx2 - e.MarginBounds.Left _
                        , (hei * 2) - hei / 2 + space)
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate15"), Fnt_HeaderN1, sb, rect _
                     , StringFormatCenter)

        'chk length txtSTD
        If InStr(m_frmCertificate.txtSTD.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtSTD.Text) <= g_MaxCharByRow Then
            ' Same one-line or wrapped rule, with the single line placed half a row down in the
            ' two-row cell.
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, Fnt_DetailN2, sb, posx2 + spaceMargin _
                             , wrk + hei / 2 + space, StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, Fnt_DetailN2, sb, pitch _
                             , wrk + hei / 2 + space, StringFormatCenter)
            End If
        Else
            rectTitle.X = posx2 + spaceMargin
            rectTitle.Y = wrk + hei / 4
            rectTitle.Width = sw
            rectTitle.Height = (hei * 2) - (hei / 4) - space
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatCenter)
            End If
        End If

        cnt_r = cnt_r + 2
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' The caption rectangle starts one row down for English and half a row down otherwise, so
        ' each language's caption sits inside the three-row traceability cell.
        If m_frmCertificate.rdoEng.Checked Then
            Dim rectStd As RectangleF
            rectStd = New RectangleF(e.MarginBounds.Left, wrk + hei, posx2 - e.MarginBounds.Left _
                        , (hei * 3) - hei)
            e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate16"), Fnt_HeaderN1, sb, rectStd _
                         , StringFormatCenter)
        Else
            Dim rectStd As RectangleF
            rectStd = New RectangleF(e.MarginBounds.Left, wrk + hei / 2 - space, posx2 - e.MarginBounds.Left _
                        , (hei * 3) - hei / 2)
            e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate16"), Fnt_HeaderN1, sb, rectStd _
                         , StringFormatCenter)
        End If

        'chk length txtTRACE
        If InStr(m_frmCertificate.txtTRACE.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtTRACE.Text) <= g_MaxCharByRow Then
            ' A single line is drawn one row down, in the middle of the three rows; wrapped text
            ' gets a rectangle almost three rows high.
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, Fnt_DetailN2, sb, posx2 + spaceMargin _
                             , wrk + hei + space, StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, Fnt_DetailN2, sb, pitch _
                             , wrk + hei + space, StringFormatCenter)
            End If
        Else
            rectTitle.X = posx2 + spaceMargin
            rectTitle.Y = wrk + hei / 2 - space
            rectTitle.Width = sw
            rectTitle.Height = (hei * 3) - (hei / 2) + space
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatCenter)
            End If
        End If

        cnt_r = cnt_r + 3
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' The separator at posx2 + 2w leaves two eighths for the row captions and six columns, one
        ' per sensor, each w wide.
        e.Graphics.DrawLine(penThin, posx2 + w * 2, wrk, posx2 + w * 2 _
                            , e.MarginBounds.Top + 22 * hei)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate18"), Fnt_Detail_num, sb, posx2 + w _
                        , wrk, StringFormatCenter)
        ' Sensor names are centred in their columns at posx2 + k*w + w/2 for k = 2 to 7, so Gas1
        ' to Gas6 map to the six columns in order.
        e.Graphics.DrawString(m_frmCertificate.lblGas1.Text, Fnt_Detail_num, sb, posx2 + w * 2 + w / 2 _
                        , wrk, StringFormatCenter)
        e.Graphics.DrawString(m_frmCertificate.lblGas2.Text, Fnt_Detail_num, sb, posx2 + w * 3 + w / 2 _
                        , wrk, StringFormatCenter)
        e.Graphics.DrawString(m_frmCertificate.lblGas3.Text, Fnt_Detail_num, sb, posx2 + w * 4 + w / 2 _
                        , wrk, StringFormatCenter)
        e.Graphics.DrawString(m_frmCertificate.lblGas4.Text, Fnt_Detail_num, sb, posx2 + w * 5 + w / 2 _
                        , wrk, StringFormatCenter)
        e.Graphics.DrawString(m_frmCertificate.lblGas5.Text, Fnt_Detail_num, sb, posx2 + w * 6 + w / 2 _
                        , wrk, StringFormatCenter)
        e.Graphics.DrawString(m_frmCertificate.lblGas6.Text, Fnt_Detail_num, sb, posx2 + w * 7 + w / 2 _
                        , wrk, StringFormatCenter)


        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate19"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)
        ' Range, Cons, Before and After values are left-aligned from the start of each sensor
        ' column, in the same six columns as the names.
        e.Graphics.DrawString(m_frmCertificate.lblGas1Range.Text, Fnt_Detail_num, sb, posx2 + w * 2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas2Range.Text, Fnt_Detail_num, sb, posx2 + w * 3 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas3Range.Text, Fnt_Detail_num, sb, posx2 + w * 4 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas4Range.Text, Fnt_Detail_num, sb, posx2 + w * 5 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas5Range.Text, Fnt_Detail_num, sb, posx2 + w * 6 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas6Range.Text, Fnt_Detail_num, sb, posx2 + w * 7 + spaceMargin _
                        , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate20"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas1Cons.Text, Fnt_Detail_num, sb, posx2 + w * 2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas2Cons.Text, Fnt_Detail_num, sb, posx2 + w * 3 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas3Cons.Text, Fnt_Detail_num, sb, posx2 + w * 4 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas4Cons.Text, Fnt_Detail_num, sb, posx2 + w * 5 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas5Cons.Text, Fnt_Detail_num, sb, posx2 + w * 6 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas6Cons.Text, Fnt_Detail_num, sb, posx2 + w * 7 + spaceMargin _
                        , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate21"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas1Before.Text, Fnt_Detail_num, sb, posx2 + w * 2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas2Before.Text, Fnt_Detail_num, sb, posx2 + w * 3 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas3Before.Text, Fnt_Detail_num, sb, posx2 + w * 4 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas4Before.Text, Fnt_Detail_num, sb, posx2 + w * 5 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas5Before.Text, Fnt_Detail_num, sb, posx2 + w * 6 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas6Before.Text, Fnt_Detail_num, sb, posx2 + w * 7 + spaceMargin _
                        , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        wrk = wrk + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate22"), Fnt_Detail_num, sb, posx2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas1After.Text, Fnt_Detail_num, sb, posx2 + w * 2 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas2After.Text, Fnt_Detail_num, sb, posx2 + w * 3 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas3After.Text, Fnt_Detail_num, sb, posx2 + w * 4 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas4After.Text, Fnt_Detail_num, sb, posx2 + w * 5 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas5After.Text, Fnt_Detail_num, sb, posx2 + w * 6 + spaceMargin _
                        , wrk, StringFormatLeft)
        e.Graphics.DrawString(m_frmCertificate.lblGas6After.Text, Fnt_Detail_num, sb, posx2 + w * 7 + spaceMargin _
                        , wrk, StringFormatLeft)

        cnt_r = cnt_r + 1
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, posx2, wrk, e.MarginBounds.Right, wrk)

        ' Column separators at 3w to 7w run from row 17 to row 22; the separator at 2w was drawn
        ' above, and together they give the six sensor columns.
        For i As Integer = 3 To 7
            e.Graphics.DrawLine(penThin, posx2 + i * w, e.MarginBounds.Top + 17 * hei, posx2 + i * w _
                                , e.MarginBounds.Top + 22 * hei)
        Next

        ' Row 19 is the middle of the five table rows 17 to 21.
        wrk = e.MarginBounds.Top + 19 * hei + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate17"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' The caption goes one row into the three-row environment cell, which centres it.
        wrk = wrk + hei + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate23"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        'chk length txtENV
        If InStr(m_frmCertificate.txtENV.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtENV.Text) <= g_MaxCharByRow Then
            ' Same one-line or wrapped rule; the wrap rectangle moves back up one row so it covers
            ' nearly all of the three rows.
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, Fnt_DetailN2, sb, posx2 + spaceMargin _
                             , wrk, StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, Fnt_DetailN2, sb, pitch _
                             , wrk, StringFormatCenter)
            End If
        Else
            rectTitle.X = posx2 + spaceMargin
            rectTitle.Y = wrk - hei + space
            rectTitle.Width = sw
            rectTitle.Height = (hei * 3) - (hei / 2) + space
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatCenter)
            End If
        End If

        cnt_r = cnt_r + 3
        wrk = e.MarginBounds.Top + cnt_r * hei
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' Two rows down is the middle of the five-row observations cell.
        wrk = wrk + hei * 2 + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate24"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        'chk length txtOBSERV
        If InStr(m_frmCertificate.txtOBSERV.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtOBSERV.Text) <= g_MaxCharByRow Then
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, Fnt_DetailN2, sb, posx2 + spaceMargin _
                             , wrk, StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, Fnt_DetailN2, sb, pitch _
                             , wrk, StringFormatCenter)
            End If
        Else
            rectTitle.X = posx2 + spaceMargin
            ' The wrap rectangle moves up two rows to the top of the cell and is about five rows
            ' high, which matches the five-row MaxLength.
            rectTitle.Y = wrk - hei * 2 + space
            rectTitle.Width = sw
            rectTitle.Height = (hei * 5) - (hei / 2) - space
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, Fnt_DetailN2, sb, rectTitle _
                             , StringFormatCenter)
            End If

        End If


        cnt_r = cnt_r + 5
        wrk = e.MarginBounds.Top + cnt_r * hei
        ' The thick rule at row 30 closes the main body; the executor section below runs from row
        ' 30 to the bottom of the box.
        e.Graphics.DrawLine(penThick, e.MarginBounds.Left, wrk, e.MarginBounds.Right, wrk)

        ' The thick divider at posx4 separates the executor caption on the left from the executor
        ' name on the right.
        e.Graphics.DrawLine(penThick, posx4, wrk, posx4 _
                            , e.MarginBounds.Top + box)

        wrk = wrk + hei + space
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate25"), Fnt_HeaderN1, sb, posx1 _
                        , wrk, StringFormatCenter)

        cnt_r = cnt_r + 2
        wrk = e.MarginBounds.Top + cnt_r * hei
        ' A short rule is drawn on the right side only, and the executor name is printed just
        ' under it.
        e.Graphics.DrawLine(penThin, posx4, wrk, e.MarginBounds.Right, wrk)

        If m_frmCertificate.rdoLeft.Checked Then
            e.Graphics.DrawString(m_frmCertificate.txtEXEC.Text, Fnt_DetailN2, sb, posx4 + spaceMargin _
                         , wrk, StringFormatLeft)
        Else
            ' When centred, the executor name sits midway between posx4 and the right margin.
            e.Graphics.DrawString(m_frmCertificate.txtEXEC.Text, Fnt_DetailN2, sb, posx4 + (e.MarginBounds.Right - posx4) / 2 _
                        , wrk, StringFormatCenter)
        End If
        wrk = wrk + hei + space
        ' Always "1/1", because HasMorePages is never set and the certificate is one page.
        e.Graphics.DrawString("1/1", Fnt_HeaderN1, sb, e.MarginBounds.Left + e.MarginBounds.Width / 2 _
                        , wrk, StringFormatCenter)


    End Sub
#End Region

#Region "印刷処理（センサー）"
    ''' <summary>
    ''' Prints the sensor report with comma separators: MakeLogStream_SM builds the stream and
    ''' pdcList_Print_SM with DrawReportHeader_SM draws it. Apart from the separator and those two
    ''' methods, the flow and page settings match btnPrint_Click.
    ''' </summary>
    Private Sub btnPrintDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintDetail.Click
        Dim msg As String
        Dim mem As MemoryStream
        Dim pd As PrintDocument
        Dim PrinterName As String

        Try
            msg = g_ClsAppMessage.GetMessage("Message037")

            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel _
            , MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                PrinterName = g_Setting.Printer
            Else
                PrinterName = ""
            End If

            ' "," must match spc in DrawReportHeader_SM. A comma inside any label, text box or
            ' cell text moves every later field one column to the right.
            mem = MakeLogStream_SM(",")
            m_SRforPrint = New StreamReader(mem)

            pd = New PrintDocument()

            If PrinterName <> "" Then
                pd.PrinterSettings.PrinterName = PrinterName
            End If
            pd.DefaultPageSettings.Margins.Left = 10
            pd.DefaultPageSettings.Margins.Right = 40
            pd.DefaultPageSettings.Margins.Top = 40
            pd.DefaultPageSettings.Margins.Bottom = 80
            pd.DefaultPageSettings.Landscape = False

            pd.DocumentName = Application.ProductName
            ' The Win32Exception catch below works as in btnPrint_Click.
            AddHandler pd.PrintPage, AddressOf pdcList_Print_SM
            Try
                pd.Print()
            Catch ex As Win32Exception
            End Try

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Same title and date-time line as pdcList_Print, followed by the comma-based body.
    ''' HasMorePages is not set, so this is a single page too.
    ''' </summary>
    Private Sub pdcList_Print_SM(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim cnt_r As Integer = 0
        Dim Fnt_Header1 As Font = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
        Dim Fnt_Header2 As Font = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
        Dim Fnt_Detail As Font = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Regular)
        Dim sb As SolidBrush = New SolidBrush(Color.Black)
        Dim StringFormatLeft As New StringFormat
        StringFormatLeft.Alignment = StringAlignment.Near
        Dim StringFormatRight As New StringFormat
        StringFormatRight.Alignment = StringAlignment.Far
        Dim hei As Integer = CInt(Fnt_Detail.GetHeight(e.Graphics) + 2)
        Dim S_Title As String
        Dim S_Text As String

        S_Title = m_SRforPrint.ReadLine()
        S_Text = Format(Now, "G")
        e.Graphics.DrawString(S_Title, Fnt_Header1, sb, e.MarginBounds.Left, e.MarginBounds.Top + cnt_r * hei, StringFormatLeft)
        e.Graphics.DrawString(S_Text, Fnt_Header2, sb, e.MarginBounds.Right, e.MarginBounds.Top + cnt_r * hei, StringFormatRight)
        ' Four rows measured in Me.Font height, as in pdcList_Print.
        cnt_r = cnt_r + 4

        Call DrawReportHeader_SM(cnt_r, e)

    End Sub

    ''' <summary>
    ''' Comma-based version of DrawReportHeader, with a fixed four label rows (date, serial, station
    ''' and user) and a table of up to seven columns. The first field is left-aligned and the others
    ''' are centred at 150, 270, 390, 510, 630 and 750 from the left margin.
    ''' </summary>
    Private Sub DrawReportHeader_SM(ByRef cnt_r As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Const spc As String = ","
        Dim sb As SolidBrush = New SolidBrush(Color.Black)
        Dim i As Integer
        Dim once As Boolean
        Dim ft As Font
        Dim strLine As String
        Dim hei As Integer
        Dim penThin As Pen = New Pen(Color.Black, 1)
        Dim penThick As Pen = New Pen(Color.Black, 2)
        ft = Me.Font
        Dim StringFormatLeft As New StringFormat
        StringFormatLeft.Alignment = StringAlignment.Near
        Dim StringFormatRight As New StringFormat
        StringFormatRight.Alignment = StringAlignment.Far
        Dim StringFormatCenter As New StringFormat
        StringFormatCenter.Alignment = StringAlignment.Center
        hei = CInt(ft.GetHeight(e.Graphics) + 2)
        Dim S_item As String
        Dim posY As Integer

        'Operator
        strLine = m_SRforPrint.ReadLine
        ' The first line read here is the line of two messages written after the heading by
        ' MakeLogStream_SM; it must contain a comma, or Strings.Left gets length -1 and throws.
        posY = e.MarginBounds.Top + cnt_r * hei
        S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
        e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left, posY, StringFormatLeft)
        S_item = Mid(strLine, InStr(strLine, spc) + 1)
        e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 300, posY, StringFormatLeft)
        cnt_r = cnt_r + 1

        'Line
        posY = CInt(posY + ft.GetHeight(e.Graphics))
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, posY, e.MarginBounds.Right, posY)

        ' Draw Header
        For i = 1 To 4
            ' Exactly four rows, matching MakeLogStream_SM, which never writes a sample-interval
            ' row.
            strLine = m_SRforPrint.ReadLine
            posY = e.MarginBounds.Top + cnt_r * hei
            S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left, posY, StringFormatLeft)
            S_item = Mid(strLine, InStr(strLine, spc) + 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 300, posY, StringFormatLeft)
            cnt_r = cnt_r + 1
        Next
        ' Draw Heading
        cnt_r = cnt_r + 1
        ' As in DrawReportHeader, once puts the thin rule under the column-header line only.
        once = True
        Do While True
            strLine = m_SRforPrint.ReadLine
            ' Stops at the empty line after the items, or at end of stream, where ReadLine returns
            ' Nothing and Nothing = "" is True.
            If strLine = "" Then Exit Do

            posY = e.MarginBounds.Top + cnt_r * hei
            ' The first four fields are taken without checking for a comma, so every table line
            ' needs at least four commas. Example: "A,1,2,3" fails at the fourth split because
            ' InStr returns 0.
            S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
            strLine = Mid(strLine, InStr(strLine, spc) + 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left, posY, StringFormatLeft)
            S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
            strLine = Mid(strLine, InStr(strLine, spc) + 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 150, posY, StringFormatCenter)
            S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
            strLine = Mid(strLine, InStr(strLine, spc) + 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 270, posY, StringFormatCenter)
            S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
            strLine = Mid(strLine, InStr(strLine, spc) + 1)
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 390, posY, StringFormatCenter)

            ' A nonzero InStr converts to True. If there is no fifth comma, the remaining text is
            ' the last field and strLine is cleared, so the optional columns are skipped.
            If InStr(strLine, spc) Then
                S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                strLine = Mid(strLine, InStr(strLine, spc) + 1)
            Else
                S_item = strLine
                strLine = ""
            End If
            e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 510, posY, StringFormatCenter)

            ' The sixth column is drawn only when text remains. Example: "A,1,2,3,4,5,6" puts 4 at
            ' 510, 5 at 630 and 6 at 750, while "A,1,2,3,4" stops after 510.
            If strLine <> "" Then
                If InStr(strLine, spc) Then
                    S_item = Strings.Left(strLine, InStr(strLine, spc) - 1)
                    strLine = Mid(strLine, InStr(strLine, spc) + 1)
                Else
                    S_item = strLine
                    strLine = ""
                End If
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 630, posY, StringFormatCenter)
            End If

            ' Everything left after the sixth field, commas included, is drawn as one item at 750.
            ' Example: "A,1,2,3,4,5,6,7" prints "6,7" there.
            If strLine <> "" Then
                S_item = strLine
                e.Graphics.DrawString(S_item, ft, sb, e.MarginBounds.Left + 750, posY, StringFormatCenter)
            End If


            If once Then
                ' draw thin line at the 2nd line
                posY = CInt(posY + ft.GetHeight(e.Graphics))
                ' As in DrawReportHeader, posY moves down here, so the closing thick rule lands
                ' one height lower when the header is the only table line.
                e.Graphics.DrawLine(penThin, e.MarginBounds.Left, posY, e.MarginBounds.Right, posY)
                once = False
            End If

            cnt_r = cnt_r + 1

        Loop
        ' draw thick line at the end of heading
        posY = CInt(posY + ft.GetHeight(e.Graphics) * 2)
        ' The thick rule is drawn two font heights below the last row's top.
        e.Graphics.DrawLine(penThick, e.MarginBounds.Left, posY, e.MarginBounds.Right, posY)

        ' The extra two rows are returned through ByRef cnt_r; pdcList_Print_SM does not use them.
        cnt_r = cnt_r + 2

    End Sub

#End Region

End Class
