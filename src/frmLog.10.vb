' Shows a filterable history tree and list, jumps to a device or a dated entry, and exports the
' current list by printing, saving to CSV or copying to the clipboard. initialView and
' SelectDevice set the grouping checkboxes and rebuild the tree, and SelectCalTestLog picks a tree
' node and matching list rows. When btnReport is enabled, each export handler hands off to the
' report routines; otherwise it goes through MakeHistoryStream, which turns the selected tree path
' and lvwHistory into separated text. For printing, btnPrint_Click must fill m_PrintAttr and
' m_SRforPrint and set m_CountPage to 1 before Print, because pdcHistory_Print reads those fields
' page by page.
Imports System.IO
Imports System.Drawing.Printing

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "Member"

#End Region

#Region "InitialView of history tree, selected history"
    ''' <summary>
    ''' Forces serial-number grouping and can rebuild the tree first. It then selects and expands
    ''' each top-level node whose text equals sno, so the last match stays selected. With no match,
    ''' the selection is left as it was.
    ''' </summary>
    Public Sub SelectDevice(ByVal sno As String, ByVal refresh As Boolean)

        chkSerialNo.Checked = True
        chkStationID.Checked = False
        chkUserID.Checked = False

        If refresh Then
            ' The checkbox changes above run before m_DoNotExec is raised. Only the rebuild itself
            ' runs with the flag set to True.
            m_DoNotExec = True
            RefreshHistoryTree()
            m_DoNotExec = False
        End If

        ' Only root nodes are compared, so child nodes are never searched.
        For Each tndSerialNo As TreeNode In tvwHistory.Nodes
            If tndSerialNo.Text = sno Then
                tvwHistory.SelectedNode = tndSerialNo
                tndSerialNo.Expand()
            End If
        Next
    End Sub
    ''' <summary>
    ''' InitialView of history tree
    ''' </summary>
    Public Sub initialView()
        ' m_DoNotExec stays True from before the first checkbox change until after the tree
        ' refresh. MAIN restores the saved settings, DEVICE forces serial-number grouping only,
        ' and RESULT clears all three boxes. Any other m_whereFrom leaves the boxes untouched.
        m_DoNotExec = True
        ' Checkbox
        If m_whereFrom = enumWhereFrom.MAIN Then
            chkSerialNo.Checked = g_Setting.frmLog_chkSerialNo
            chkStationID.Checked = g_Setting.frmLog_chkStationID
            chkUserID.Checked = g_Setting.frmLog_chkUserID
        ElseIf m_whereFrom = enumWhereFrom.DEVICE Then
            chkSerialNo.Checked = True
            chkStationID.Checked = False
            chkUserID.Checked = False
        ElseIf m_whereFrom = enumWhereFrom.RESULT Then
            chkSerialNo.Checked = False
            chkStationID.Checked = False
            chkUserID.Checked = False
        End If

        ' With no grouping box checked, grpBase is shown and date is selected, but from MAIN the
        ' saved rdbType value replaces that choice. Otherwise grpBase is hidden and rdbType is
        ' forced. For example, coming from DEVICE, chkSerialNo is True, so grpBase hides.
        If Not chkSerialNo.Checked And Not chkStationID.Checked And Not chkUserID.Checked Then
            grpBase.Visible = True
            rdbDate.Checked = True
            If m_whereFrom = enumWhereFrom.MAIN Then
                rdbType.Checked = g_Setting.frmLog_rdbType
            End If
        Else
            grpBase.Visible = False
            rdbType.Checked = True
        End If

        ' Treeview
        RefreshHistoryTree()

        m_DoNotExec = False
    End Sub
    ''' <summary>
    ''' Works on the tree as it currently is, because nothing here rebuilds it. It selects the root
    ''' named nodeName, then that root's year-month child, then sorts the list newest-first and
    ''' selects the matching rows.
    ''' </summary>
    Public Sub SelectCalTestLog(ByVal serialNo As String, ByVal nodeName As String, ByVal dt As Date)
        ' The year-month text is a four-digit year, a slash and a two-digit month, which must
        ' match the child node text exactly.
        Dim sYM As String = Format(dt, "yyyy/MM")  ' Make year-month YYYY/MM

        chkSerialNo.Checked = False
        chkStationID.Checked = False
        chkUserID.Checked = False
        rdbType.Checked = True

        'tvwHistory 
        For Each tndDevice As TreeNode In tvwHistory.Nodes
            If tndDevice.Text = nodeName Then
                tvwHistory.SelectedNode = tndDevice
                For Each tndYM As TreeNode In tndDevice.Nodes
                    If tndYM.Text = sYM Then
                        tvwHistory.SelectedNode = tndYM
                        Exit For
                    End If
                Next
                ' The search stops after the first root with a matching name, whether or not a
                ' year-month child was found.
                Exit For
            End If
        Next

        With lvwHistory
            .BeginUpdate()
            ' Column 5 holds the date-time, so it is compared as a date rather than as text.
            .ListViewItemSorter = m_Comp.Sorter(5, General.Comparer.SortOrder.Descending, General.Comparer.SortType.ByDateTime)
            .Sort()
            .EndUpdate()
        End With

        For Each lvi As ListViewItem In lvwHistory.Items
            ' CDate parses column 5 with the current culture, so a non-date cell throws. Every row
            ' whose serial and exact date-time match is selected, which can be more than one.
            If lvi.SubItems(1).Text = serialNo And CDate(lvi.SubItems(5).Text) = dt Then
                lvi.Selected = True
            End If
        Next
    End Sub
#End Region

#Region "lvwHistory Event"
    ''' <summary>
    ''' Sorts column 0 as a decimal when the list has more than one column, column 5 as a date-time,
    ''' and every other column as a string.
    ''' </summary>
    Private Sub lvwHistory_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwHistory.ColumnClick
        Try
            ' A list whose first header equals that message text is never sorted. sender is
            ' late-bound here.
            If sender.Columns(0).Text = g_ClsAppMessage.GetMessage("String141") Then
                ' Do not sort by SerialNo. because reply doesn't return
                ' SerialNo., So this list could not be sortedg. 
                Exit Sub
            End If
            sender.BeginUpdate()
            Dim oSortType As General.Comparer.SortType
            If lvwHistory.Columns.Count > 1 AndAlso e.Column = 0 Then
                oSortType = General.Comparer.SortType.ByDecimal
            ElseIf e.Column = 5 Then
                oSortType = General.Comparer.SortType.ByDateTime
            Else
                oSortType = General.Comparer.SortType.ByString
            End If

            ' The new direction is the Not of the Mode the current comparer reports for this
            ' column, so repeated clicks alternate. This needs ListViewItemSorter to already be a
            ' General.Comparer; otherwise the failure lands in the Catch below.
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, CType(Not CType(Me.lvwHistory.ListViewItemSorter, General.Comparer).Mode(e.Column), General.Comparer.SortOrder), oSortType)
            sender.Sort()
            sender.EndUpdate()
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

#Region "Closing procedure"
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Settings are written back only for MAIN, the one source whose checkbox values
        ' initialView reads from g_Setting.
        If m_whereFrom = enumWhereFrom.MAIN Then
            WriteCurrentValue()
        End If

        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs on every close, not only on btnClose. It detaches from Owner, disposes the form and
    ''' then has the main form reload its device list.
    ''' </summary>
    Private Sub frmHistory_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Owner.RemoveOwnedForm(Me)
        Me.Dispose()
        g_MainForm.RefreshDeviceList()
    End Sub
#End Region


#Region "Print, Save, Cliboard"
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Try
            ' An enabled btnReport means report output is active, so printing is delegated to the
            ' report handler.
            If btnReport.Enabled Then
                btnReport_Click(sender, e)
            Else
                ' Check that OK to cancel this action.
                Dim strMessage As String = g_ClsAppMessage.GetMessage("Message037")
                Dim result As Integer = MessageBox.Show(strMessage, Application.ProductName, _
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

                ' If result is Cancel, exit.
                If result = DialogResult.Cancel Then
                    Exit Sub
                End If

                Dim PrinterName As String
                ' Falls back to an empty name, which leaves the PrintDocument on its default
                ' printer.
                If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
                    PrinterName = g_Setting.Printer
                Else
                    PrinterName = ""
                End If
                Dim StrFmtLeft, StrFmtRight, StrFmtCent As StringFormat
                StrFmtLeft = New StringFormat
                StrFmtLeft.Alignment = StringAlignment.Near
                StrFmtRight = New StringFormat
                StrFmtRight.Alignment = StringAlignment.Far
                StrFmtCent = New StringFormat
                StrFmtCent.Alignment = StringAlignment.Center

                ' Screen column widths are scaled to the print font. Example: a 100-wide column
                ' with a form font of 9 and m_fntNormalSize of 12 prints 133.33 wide.
                Dim fntRatio As Single = m_fntNormalSize / Font.Size
                ' pdcHistory_Print indexes this array by field position. Each printed line must
                ' therefore have no more tab-separated fields than lvwHistory has columns.
                ReDim m_PrintAttr(0 To lvwHistory.Columns.Count - 1)
                For inti As Short = 0 To lvwHistory.Columns.Count - 1
                    m_PrintAttr(inti).Width = lvwHistory.Columns(inti).Width * fntRatio
                    Select Case lvwHistory.Columns(inti).TextAlign
                        Case HorizontalAlignment.Center
                            m_PrintAttr(inti).StrFormat = StrFmtCent
                        Case HorizontalAlignment.Left
                            m_PrintAttr(inti).StrFormat = StrFmtLeft
                        Case HorizontalAlignment.Right
                            m_PrintAttr(inti).StrFormat = StrFmtRight
                    End Select
                Next

                ' The tab-separated text stays open in m_SRforPrint, which each PrintPage call
                ' keeps reading.
                Dim mstrmLog As MemoryStream = MakeHistoryStream("" & vbTab & "")
                m_SRforPrint = New StreamReader(mstrmLog)
                Dim pdcHistory As New PrintDocument()
                If PrinterName <> "" Then
                    pdcHistory.PrinterSettings.PrinterName = PrinterName
                End If
                pdcHistory.DefaultPageSettings.Margins.Left = 10
                pdcHistory.DefaultPageSettings.Margins.Right = 40
                pdcHistory.DefaultPageSettings.Margins.Top = 40
                pdcHistory.DefaultPageSettings.Margins.Bottom = 80
                pdcHistory.DefaultPageSettings.Landscape = False
                ' A page count of 1 tells pdcHistory_Print to count the total pages and read the
                ' headers on its first call.
                m_CountPage = 1
                pdcHistory.DocumentName = Application.ProductName
                AddHandler pdcHistory.PrintPage, AddressOf Me.pdcHistory_Print
                ' A Win32Exception from Print is dropped with no message. Any other exception
                ' reaches the outer Catch.
                Try
                    pdcHistory.Print()
                Catch ex As System.ComponentModel.Win32Exception

                End Try
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' When report output is active, saving goes to the report CSV handler instead.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            If btnReport.Enabled Then
                btnReportCSV_Click(sender, e)
            Else
                ' Open dialog box
                Dim dlgSave As New SaveFileDialog
                dlgSave.FileName = "Sample.csv"
                dlgSave.OverwritePrompt = True
                dlgSave.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
                If dlgSave.ShowDialog = DialogResult.Cancel Then
                    Exit Sub
                End If

                ' The whole text is read into memory, then written with the system default ANSI
                ' encoding. FileMode.Create replaces any existing file.
                Dim memStream As MemoryStream = MakeHistoryStream(separater)
                Dim stsrI As New StreamReader(memStream)
                Dim strData As String = stsrI.ReadToEnd
                stsrI.Close()

                Using stmO2File As New FileStream(dlgSave.FileName, FileMode.Create)
                    Using stswO2File As New StreamWriter(stmO2File, System.Text.Encoding.Default)
                        stswO2File.Write(strData)
                        stswO2File.Close()
                    End Using
                End Using
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnClipBoard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        ' This empty stream is replaced in both branches.
        Dim memHistory As New MemoryStream
        ' Tab-separated text is used in both branches so it pastes as columns.
        Dim strsep As String = "" & vbTab & ""
        Try
            If btnReport.Enabled Then
                ' m_SRforPrint is loaded from MakeStreamData before pdcCalTest_CsvMemory is
                ' called.
                Dim msm As MemoryStream = MakeStreamData(strsep)
                m_SRforPrint = New StreamReader(msm)
                memHistory = pdcCalTest_CsvMemory(strsep)
            Else
                memHistory = MakeHistoryStream("" & vbTab & "")
            End If

            Dim rsV As New StreamReader(memHistory)
            Dim strData As String = rsV.ReadToEnd
            rsV.Close()
            ' Passing True keeps the text on the clipboard after the application exits.
            Clipboard.SetDataObject(strData, True)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the title from the selected node up to its root, joining names with three spaces.
    ''' Example: child "A" under root "R" gives "R   A". With no selection, the title is empty. The
    ''' title and list are then passed to ListView2Stream with sep.
    ''' </summary>
    Private Function MakeHistoryStream(ByVal sep As String) As MemoryStream
        Dim strTitle As String = ""
        'MMO 0000260, Add title
        Dim treeNode As TreeNode = tvwHistory.SelectedNode
        Dim strSpace As String = ""
        While Not treeNode Is Nothing
            strTitle = treeNode.Text & strSpace & strTitle
            treeNode = treeNode.Parent
            strSpace = "   "
        End While

        Dim memStream As MemoryStream = g_ClsOther.ListView2Stream(lvwHistory, strTitle, sep)

        Return memStream
    End Function

    ''' <summary>
    ''' PrintDocument calls this once per page. Each page draws the title, the print time, "page /
    ''' total", the column header row and a rule, then as many data rows as fit. The stream layout
    ''' is a title line, a column-name line and then data lines.
    ''' </summary>
    Private Sub pdcHistory_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim fntHeaderTInt As Font = Nothing
        Dim fntHeaderDInt As Font = Nothing
        Dim fntData As Font = Nothing
        Dim Red As SolidBrush = Nothing
        Dim penLine As Pen = Nothing
        Dim penOut As Pen = Nothing
        Try
            fntHeaderTInt = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            fntHeaderDInt = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim fntFSize As Single
            ' Lists with more than seven columns use an 8-point font and a narrower column gap.
            If lvwHistory.Columns.Count > 7 Then   ' Change font for many columns.
                fntFSize = 8.0
            Else
                fntFSize = m_fntNormalSize
            End If
            fntData = New Font(Font.Name, fntFSize, FontStyle.Regular)
            Red = New SolidBrush(Color.Black)
            penLine = New Pen(Color.Black, 1)
            penOut = New Pen(Color.Black, 2)

            ' Initial in first
            Dim inp1Column As Integer
            Dim i As Integer, inj As Short
            Dim intTab As Integer
            Dim intLinesOfPage As Integer
            Dim strPrintData As String
            Dim strPrintLine As String
            Dim strLF As String
            Dim strCH As String
            Dim StrFmtLeft, StrFmtRight As StringFormat
            Dim intYPos As Integer
            Dim intXPos As Integer
            Dim intXOffset As Integer

            StrFmtLeft = New StringFormat
            StrFmtLeft.Alignment = StringAlignment.Near
            StrFmtRight = New StringFormat
            StrFmtRight.Alignment = StringAlignment.Far

            strLF = "" & vbTab & ""

            ' Rows are spaced by font height plus 2. Example: a 980-high margin area with a
            ' 16-high row gives 61 rows per page.
            inp1Column = CInt(fntData.GetHeight(e.Graphics) + 2.0F)
            intLinesOfPage = e.MarginBounds.Height \ inp1Column
            i = 0
            ' inj is added to every column width as the gap between columns, and it is halved
            ' again for wide lists.
            inj = CShort(fntData.Height / 2) 'ADD--2010.01.27--Only add column interval
            'Dim used as column between interval for C/T Value 
            If lvwHistory.Columns.Count > 7 Then
                inj = CShort(inj / 2)
            End If
            strPrintLine = ""

            ' The first call skips the title and column-name lines and counts the remaining data
            ' lines. It then rewinds so the header lines can be read for real.
            If m_CountPage = 1 Then
                Dim strp As String
                ' Total 
                strp = m_SRforPrint.ReadLine
                strp = m_SRforPrint.ReadLine  ' Read title 
                m_TotalPage = 1
                Dim intData As Integer = 0, intLineC As Integer = 0
                intLineC += 3 + 1
                intTab = intLineC
                ' The loop charges four header rows for each extra page, and the ceiling formula
                ' below sets the final total. Example: 100 data rows at 61 rows per page give
                ' intLineC 8, and ceiling(108 / 61) is 2 pages.
                Do
                    strp = m_SRforPrint.ReadLine
                    If strp Is Nothing Then Exit Do
                    intData += 1
                    intTab += 1
                    If intTab > intLinesOfPage - 1 _
                         And m_SRforPrint.Peek() > -1 Then
                        intLineC += 3 + 1
                        intTab = 5
                        m_TotalPage += 1
                    End If
                Loop
                ' Caution: Need to buffering tvwHistory. Because This method is 
                '   low speed.
                m_TotalPage = CInt(-Int(-((intData + intLineC) / intLinesOfPage)))

                ' Seek first position
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                ' create header 
                m_HeaderTitle = m_SRforPrint.ReadLine()
                ' The time is taken once, so every page shows the same print time.
                m_HeaderDateTime = Format(Now, "G")
            End If

            ' The title and time share row 0, and the page number takes row 1.
            intYPos = e.MarginBounds.Top + (i * inp1Column)
            e.Graphics.DrawString(m_HeaderTitle, fntHeaderTInt, _
                Red, e.MarginBounds.Left, intYPos, StrFmtLeft)    ' header title

            e.Graphics.DrawString(m_HeaderDateTime, fntHeaderDInt, _
                Red, e.MarginBounds.Right, intYPos, StrFmtRight)  ' header datetime

            i += 1
            intYPos = e.MarginBounds.Top + (i * inp1Column)
            e.Graphics.DrawString(CStr(m_CountPage) & " / " & CStr(m_TotalPage), fntHeaderDInt, _
                Red, e.MarginBounds.Right, intYPos, StrFmtRight)  ' PAGE 

            ' Row 2 is left blank, so the column headers print on row 3.
            i += 2
            If m_CountPage = 1 Then
                ' This is History list: need to add column header for other columns.
                m_LogColName = m_SRforPrint.ReadLine
            End If
            ' The column-name line is stored in a field so every page can repeat it.
            strPrintLine = m_LogColName  ' Column name
            intYPos = e.MarginBounds.Top + (i * inp1Column)
            intTab = 1
            intXOffset = 0

            While True
                ' Fields are split at each tab, and Mid skips exactly one character because the
                ' separator is a single tab. When the text runs out, the loop ends, so a trailing
                ' empty field is not drawn.
                If InStr(strPrintLine, strLF, CompareMethod.Binary) > 0 Then
                    strCH = Strings.Left(strPrintLine, InStr(strPrintLine, strLF, CompareMethod.Binary) - 1)
                    strPrintLine = Mid(strPrintLine, InStr(strPrintLine, strLF, CompareMethod.Binary) + 1)
                Else
                    If strPrintLine = "" Then
                        Exit While
                    End If
                    strCH = strPrintLine  ' End of this line.
                    strPrintLine = ""
                End If

                'Print Name col.
                If m_PrintAttr(intTab - 1).Width > 0 Then
                    e.Graphics.DrawString(strCH, fntData, Red, New RectangleF _
                       (e.MarginBounds.Left + intXOffset, intYPos _
                        , m_PrintAttr(intTab - 1).Width + inj, fntData.GetHeight(e.Graphics)), _
                        m_PrintAttr(intTab - 1).StrFormat)
                End If
                intXOffset = CInt(intXOffset + (m_PrintAttr(intTab - 1).Width + inj))
                intTab += 1
            End While
            i += 1

            ' Reference 7 line, This program is schedule 70 column list
            intYPos = CInt(intYPos + fntData.GetHeight(e.Graphics)) ' Line start here
            e.Graphics.DrawLine(penLine, e.MarginBounds.Left, intYPos, e.MarginBounds.Right, intYPos)


            ' Data rows fill the page from the current row, stopping early at the end of the
            ' stream.
            Do While i < intLinesOfPage
                strPrintLine = m_SRforPrint.ReadLine
                If strPrintLine Is Nothing Then Exit Do
                intYPos = e.MarginBounds.Top + (i * inp1Column)
                intTab = 1
                intXOffset = 0

                While True
                    If InStr(strPrintLine, strLF, CompareMethod.Binary) > 0 Then
                        strCH = Strings.Left(strPrintLine, InStr(strPrintLine, strLF, CompareMethod.Binary) - 1)
                        strPrintLine = Mid(strPrintLine, InStr(strPrintLine, strLF, CompareMethod.Binary) + 1)
                    Else
                        If strPrintLine = "" Then
                            Exit While
                        End If
                        strCH = strPrintLine  ' End of this line.
                        strPrintLine = ""
                    End If

                    'Print Name 
                    If m_PrintAttr(intTab - 1).Width > 0 Then
                        e.Graphics.DrawString(strCH, fntData, Red, New RectangleF _
                           (e.MarginBounds.Left + intXOffset, intYPos _
                            , m_PrintAttr(intTab - 1).Width + inj, fntData.GetHeight(e.Graphics)), _
                            m_PrintAttr(intTab - 1).StrFormat)
                    End If
                    intXOffset = CInt(intXOffset + (m_PrintAttr(intTab - 1).Width + inj))
                    intTab += 1
                End While

                i += 1
            Loop

            m_CountPage += 1
            ' Another page is requested only if the last read returned a line and the reader still
            ' has characters.
            If Not strPrintLine Is Nothing And m_SRforPrint.Peek() > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

        Catch ex As Exception
            ' After an error, HasMorePages stays at its default of False, so printing stops after
            ' this page.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Every drawing object is released on each page, even after an error.
            If fntHeaderTInt IsNot Nothing Then fntHeaderTInt.Dispose()
            If fntHeaderDInt IsNot Nothing Then fntHeaderDInt.Dispose()
            If fntData IsNot Nothing Then fntData.Dispose()
            If Red IsNot Nothing Then Red.Dispose()
            If penLine IsNot Nothing Then penLine.Dispose()
            If penOut IsNot Nothing Then penOut.Dispose()
        End Try
    End Sub

#End Region

End Class
