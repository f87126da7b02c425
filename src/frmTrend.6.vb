' Builds a separated-text copy of the trend log view and prints the log either as a paged table or
' as a one-page graph with a header. MakeLogStream writes the title, the log header fields, the
' sensor table and the log list into a memory stream, one row per line. pdcList_Print reads
' tab-separated lines from m_SRforPrint across repeated PrintPage calls. It keeps its progress in
' form fields (m_CountPage, m_TotalPage, m_HeaderTitle, m_LogColName), so the first call must see
' m_CountPage equal to 1. Both print handlers draw the log information block through
' DrawReportHeader.
Option Strict Off
Option Explicit On
Imports System.IO
Partial Public Class frmTrend
	Inherits System.Windows.Forms.Form

    'Graph Calss

#Region " MethodsPrintLog "

    ''' <summary>
    ''' Returns a stream rewound to position 0, holding one text row per line with fields joined by
    ''' sep: the title line, two caption labels, six label/value pairs, the sensor table, a blank
    ''' line, then the log list.
    ''' </summary>
    Private Function MakeLogStream(ByVal sep As String) As MemoryStream
        ' create the memory stream
        Dim csv As New MemoryStream()
        ' The writer is never disposed, because disposing a StreamWriter also closes the
        ' MemoryStream that is handed back to the caller.
        Dim csvSW As New StreamWriter(csv)

        ' trace out header
        Dim sType As String
        ' Only a log type of 0 picks the first caption; every other value picks the second.
        If m_LogType = 0 Then
            sType = g_ClsAppMessage.GetMessage("String131")
        Else
            sType = g_ClsAppMessage.GetMessage("String132")
        End If
        csvSW.Write(m_LogModel & " " & sType)
        csvSW.Write(vbCrLf)

        csvSW.Write(g_ClsAppMessage.GetMessage("String141")) '"データヘッダー"
        csvSW.Write(sep)
        csvSW.Write(g_ClsAppMessage.GetMessage("String142")) '"行ヘッダー"
        csvSW.Write(vbCrLf)
        'Write LogHeader
        csvSW.Write(lhdHeader.lblDateTime.Text)
        csvSW.Write(sep)
        csvSW.Write(lhdHeader.txtDateTime.Text)
        csvSW.Write(vbCrLf)

        csvSW.Write(lhdHeader.lblSerialNo.Text)
        csvSW.Write(sep)
        csvSW.Write(lhdHeader.txtSerialNo.Text)
        csvSW.Write(vbCrLf)

        csvSW.Write(lhdHeader.lblStationID.Text)
        csvSW.Write(sep)
        csvSW.Write(lhdHeader.txtStationID.Text)
        csvSW.Write(vbCrLf)

        csvSW.Write(lhdHeader.lblUserID.Text)
        csvSW.Write(sep)
        csvSW.Write(lhdHeader.txtUserID.Text)
        csvSW.Write(vbCrLf)

        csvSW.Write(lhdHeader.lblSampleCount.Text)
        csvSW.Write(sep)
        csvSW.Write(lhdHeader.txtSampleCount.Text)
        csvSW.Write(vbCrLf)

        csvSW.Write(lhdHeader.lblSampleInterval.Text)
        csvSW.Write(sep)
        csvSW.Write(lhdHeader.txtSampleInterval.Text)
        csvSW.Write(vbCrLf)


        Dim h As ColumnHeader

        Dim colstr As String = ""
        ' colstr is empty before the first field and sep afterwards, so separators fall only
        ' between fields and no row ends with one.
        For Each h In lhdHeader.lvwSensor.Columns
            csvSW.Write(colstr)
            csvSW.Write(h.Text)
            colstr = sep
        Next
        csvSW.Write(vbCrLf)

        Dim it As ListViewItem
        Dim iCount As Integer
        ' Subitems are read by column index, so every sensor item needs at least as many subitems
        ' as the sensor list has columns.
        For Each it In lhdHeader.lvwSensor.Items
            colstr = ""
            For iCount = 0 To lhdHeader.lvwSensor.Columns.Count - 1
                csvSW.Write(colstr)
                csvSW.Write(it.SubItems(iCount).Text)
                colstr = sep
            Next
            csvSW.Write(vbCrLf)
        Next

        ' The blank line separates the sensor table from the log list in the output.
        csvSW.Write(vbCrLf)
        colstr = ""
        For Each h In lvwLogList.Columns
            csvSW.Write(colstr)
            csvSW.Write(h.Text)
            colstr = sep
        Next
        csvSW.Write(vbCrLf)

        ' Log rows use the same separator scheme as their header row above, so each row has the
        ' same number of fields as the list has columns.
        For Each it In lvwLogList.Items
            colstr = ""
            For iCount = 0 To lvwLogList.Columns.Count - 1
                csvSW.Write(colstr)
                csvSW.Write(it.SubItems(iCount).Text)
                colstr = sep
            Next
            csvSW.Write(vbCrLf)
        Next

        ' flush everything
        csvSW.Flush()
        ' Rewinding lets the caller read the text from the start without seeking.
        csv.Seek(0, SeekOrigin.Begin)
        Return csv
    End Function

    ''' <summary>
    ''' Prints one page of the log table per call; m_CountPage selects first-page work, and
    ''' e.HasMorePages asks the print system for another call.
    ''' </summary>
    Private Sub pdcList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            ' create some drawing tools
            Dim fontGraph As New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            Dim fontHead As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim fontBody As New Font(SystemInformation.MenuFont.Name, 8)
            Dim brush As New SolidBrush(Color.Black)

            Dim penLine As New Pen(Color.Black, 1)
            Dim penFrame As New Pen(Color.Black, 2)
            ' Lines are split on tabs, so the printed text must use a tab as its separator.
            Dim sep As String = ControlChars.Tab

            '==========================================================================
            ' need to set string formats so that numbers right align better
            ' default format is to left align which is better for text
            Dim formatMiddleRight As New StringFormat()
            ' Near gives left alignment, used for the title and the second column; Far
            ' right-aligns text so its right edge sits at the x position given.
            formatMiddleRight.Alignment = StringAlignment.Near
            Dim formatFarRight As New StringFormat()
            formatFarRight.Alignment = StringAlignment.Far

            'Calculate the number of lines possible in a page
            Dim fHeightLine As Integer = CInt(fontBody.GetHeight(e.Graphics) + 2)
            ' Lines per page is the margin height divided by the line height; for example, a body
            ' font 12.6 high gives CInt(14.6) = 15, and a 900-high margin then holds 60 lines.
            Dim fLengthPage As Integer = e.MarginBounds.Height \ fHeightLine

            Dim iCountLine As Integer
            Dim lineData As String '読み込んだライン格納用
            Dim leftString As String '連結される文字列の左の文字列
            Dim OutputData As String '出力用の文字列
            Dim formatOutput As StringFormat '出力位置フォーマット

            iCountLine = 0

            ' Only the first call counts the pages and reads the title, because later pages
            ' continue from wherever the reader stopped.
            If m_CountPage = 1 Then
                'Calculate total number of lines
                lineData = m_SRforPrint.ReadLine() 'discard the first blank line
                m_TotalPage = 1
                Dim iCountData As Integer = 0
                Dim iCountWork As Integer = 0
                Dim iCountLineWork As Integer
                'Calculate temporary the line number of Sensor Table
                iCountWork = iCountWork + 3 '空行 + 行タイトル + ヘッダータイトル

                'Calculate temporary the line number of Sensor Data Table
                iCountWork = iCountWork + 3 '空行 + 行タイトル + ヘッダータイトル

                ' Counting starts at 5 reserved lines: two blocks of three (blank line, row title,
                ' header title), less the discarded first line.
                iCountWork = iCountWork - 1 'minus discarded blank line 
                iCountLineWork = iCountWork

                Do
                    lineData = m_SRforPrint.ReadLine()
                    If lineData Is Nothing Then Exit Do 'if Log File name is no existent
                    iCountData = iCountData + 1
                    iCountLineWork = iCountLineWork + 1

                    'When LineCount limits to available number of the page of printing, the remainder data is carried to next page
                    If iCountLineWork > fLengthPage - 1 And m_SRforPrint.Peek > -1 Then
                        iCountWork = iCountWork + 3 '空行 + 行タイトル + ヘッダータイトル である。
                        iCountWork = iCountWork + 1 '2ページ目からは行タイトルがある
                        iCountLineWork = 5
                        m_TotalPage = m_TotalPage + 1
                    End If
                Loop
                ' -Int(-x) rounds up, which replaces the page count from the loop; for example,
                ' 100 data lines with 13 overhead lines on 50-line pages give 113 / 50 = 2.26, so
                ' 3 pages.
                m_TotalPage = CInt(-Int(-CDbl(iCountData + iCountWork) / CDbl(fLengthPage)))
                ' The stream is rewound after the counting pass so the title line can be read
                ' again for printing.
                m_SRforPrint.BaseStream.Seek(0, IO.SeekOrigin.Begin)

                'Calculate the current time
                m_HeaderTitle = m_SRforPrint.ReadLine()
                ' Format "G" gives the general short date and long time, taken once so every page
                ' shows the same print time.
                m_HeaderDateTime = Format(Now, "G")
            End If

            'Print Header Text
            Dim y As Integer = e.MarginBounds.Top + (iCountLine * fHeightLine)
            e.Graphics.DrawString(m_HeaderTitle, fontGraph, brush, _
            e.MarginBounds.Left, y, formatMiddleRight) 'setFormatTitle

            e.Graphics.DrawString(m_HeaderDateTime, fontHead, brush, _
            e.MarginBounds.Right, y, formatFarRight)
            iCountLine = iCountLine + 1

            'Print of (5 / 9)
            y = e.MarginBounds.Top + (iCountLine * fHeightLine)
            e.Graphics.DrawString(CStr(m_CountPage) & " / " & CStr(m_TotalPage), _
            fontHead, brush, e.MarginBounds.Right, y, formatFarRight)
            ' Adding 2 leaves a blank line between the page number and the content below.
            iCountLine = iCountLine + 2

            'Print Log Information    

            If m_CountPage = 1 Then
                ' The log information block appears only on the first page.
                DrawReportHeader(iCountLine, e, sep)
            End If

            'Print LogFile
            If m_CountPage = 1 Then
                'Read the column names from m_SRforPrint
                m_LogColName = m_SRforPrint.ReadLine 'read the column names from m_SRforPrint
            End If
            'Print the column names as header line
            lineData = m_LogColName
            ' lineData holds the column-name line, which is read from the stream only on page 1
            ' and cached so every later page repeats it.
            y = e.MarginBounds.Top + (iCountLine * fHeightLine)
            ' The first two fields are taken without a check, so each printed line needs at least
            ' two tabs, or Left gets a negative length.
            leftString = Microsoft.VisualBasic.Left(lineData, InStr(lineData, sep) - 1)
            lineData = Mid(lineData, InStr(lineData, sep) + 1)
            e.Graphics.DrawString(leftString, fontBody, brush, _
            e.MarginBounds.Left + 40, y, formatFarRight)
            leftString = Microsoft.VisualBasic.Left(lineData, InStr(lineData, sep) - 1)
            lineData = Mid(lineData, InStr(lineData, sep) + 1)
            e.Graphics.DrawString(leftString, fontBody, brush, _
            e.MarginBounds.Left + 60, y, formatMiddleRight)
            ' The remaining fields are right-aligned at left + 240 + 90 × n, with n counting from
            ' 1; the third field's right edge is at left + 330 and the fourth at left + 420.
            Dim iCountColumn As Integer = 1
            Do
                ' A final field without a trailing tab is printed whole; an empty remainder ends
                ' the line, so a trailing tab adds no column, while an empty field in the middle
                ' still takes a column slot.
                If InStr(lineData, sep) > 0 Then
                    leftString = Microsoft.VisualBasic.Left(lineData, InStr(lineData, sep) - 1)
                    lineData = Mid(lineData, InStr(lineData, sep) + 1)
                Else
                    If lineData = "" Then
                        Exit Do
                    Else
                        leftString = lineData
                        lineData = ""
                    End If
                End If
                e.Graphics.DrawString(leftString, fontBody, brush, _
                e.MarginBounds.Left + 240 + (90 * iCountColumn), y, formatFarRight)
                iCountColumn = iCountColumn + 1
            Loop
            iCountLine = iCountLine + 1
            ' The rule is drawn one font height below the header text, inside the header line's
            ' slot.
            y = CInt(y + fontBody.GetHeight(e.Graphics))
            e.Graphics.DrawLine(penLine, e.MarginBounds.Left, y, e.MarginBounds.Right, y)

            'Print the record data from m_SRforPrint
            Do While iCountLine < fLengthPage
                ' Records fill the page until it reaches fLengthPage lines or the reader is
                ' exhausted.
                lineData = m_SRforPrint.ReadLine
                If lineData Is Nothing Then Exit Do

                y = e.MarginBounds.Top + (iCountLine * fHeightLine)
                leftString = Microsoft.VisualBasic.Left(lineData, InStr(lineData, sep) - 1)
                lineData = Mid(lineData, InStr(lineData, sep) + 1)
                e.Graphics.DrawString(leftString, fontBody, brush, _
                e.MarginBounds.Left + 40, y, formatFarRight)
                leftString = Microsoft.VisualBasic.Left(lineData, InStr(lineData, sep) - 1)
                lineData = Mid(lineData, InStr(lineData, sep) + 1)
                e.Graphics.DrawString(leftString, fontBody, brush, _
                e.MarginBounds.Left + 60, y, formatMiddleRight)
                ' The same three-position layout as the header line keeps every data column under
                ' its title.
                iCountColumn = 1
                Do
                    If InStr(lineData, sep) > 0 Then
                        leftString = Microsoft.VisualBasic.Left(lineData, InStr(lineData, sep) - 1)
                        lineData = Mid(lineData, InStr(lineData, sep) + 1)
                    Else
                        If lineData = "" Then
                            Exit Do
                        Else
                            leftString = lineData
                            lineData = ""
                        End If
                    End If
                    e.Graphics.DrawString(leftString, fontBody, brush, _
                    e.MarginBounds.Left + 240 + (90 * iCountColumn), y, formatFarRight)
                    iCountColumn = iCountColumn + 1
                Loop
                iCountLine = iCountLine + 1
            Loop

            ' The page counter moves on before deciding about more pages, so the next call skips
            ' first-page work.
            m_CountPage = m_CountPage + 1
            'If next page exists, remain printing is continued
            If lineData IsNot Nothing And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The drawing tools are created on each call and released before it returns.
            fontGraph.Dispose()
            fontHead.Dispose()
            fontBody.Dispose()
            brush.Dispose()
            penLine.Dispose()
            penFrame.Dispose()
            formatMiddleRight.Dispose()
            formatFarRight.Dispose()
        Catch ex As Exception
            ' On any exception the error is logged and shown, and HasMorePages keeps its default
            ' of False, so the print job stops.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, _
            ex.Message & vbNewLine & ex.StackTrace)
            Dim strMsg As String
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the graph as a single page: it points m_Graph at the printer graphics, draws it, then
    ''' overlays the title, the time and the log information block.
    ''' </summary>
    Private Sub pdcGraph_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            m_Graph.Graphics = e.Graphics
            ' sender is typed Object, so these page-setting reads are late-bound, which Option
            ' Strict Off allows; the drawable size is the paper size minus the margins on each
            ' axis.
            m_Graph.Height = sender.DefaultPageSettings.PaperSize.Height - _
            (sender.DefaultPageSettings.Margins.Top + sender.DefaultPageSettings.Margins.Bottom)
            m_Graph.Width = sender.DefaultPageSettings.PaperSize.Width - _
            (sender.DefaultPageSettings.Margins.Left + sender.DefaultPageSettings.Margins.Right)

            'Set Marg Top
            Dim MarginTop As Integer = m_Graph.MarginTop
            ' A larger top margin moves the graph down to leave room for the header text; the
            ' saved value is put back after drawing so later graph drawing uses the old margin.
            m_Graph.MarginTop = 500


            Dim sep As String = ControlChars.Tab
            ' DrawGraph draws onto the printer graphics set above.
            DrawGraph(True)
            ' The transform is reset so the header text uses plain page coordinates, whatever
            ' transform the graph drawing left behind.
            e.Graphics.ResetTransform()

            ' create some drawing tools
            Dim fontGraph As New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            Dim fontHead As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim fontBody As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Regular)
            Dim brush As New SolidBrush(Color.Black)


            '==========================================================================
            ' need to set string formats so that numbers right align better
            ' default format is to left align which is better for text
            Dim formatMiddleRight As New StringFormat()
            formatMiddleRight.Alignment = StringAlignment.Near
            Dim formatFarRight As New StringFormat()
            formatFarRight.Alignment = StringAlignment.Far

            'Calculate the number of lines possible in a page
            Dim fHeightLine As Integer = CInt(fontBody.GetHeight(e.Graphics) + 2)
            Dim iCountLine As Integer


            iCountLine = 0

            'Calculate the current time
            m_HeaderTitle = m_SRforPrint.ReadLine()
            ' The title is read fresh on each call because the graph print handles only one page
            ' and never sets HasMorePages.
            m_HeaderDateTime = Format(Now, "G")

            'Print Header Text

            Dim y As Integer = e.MarginBounds.Top + (iCountLine * fHeightLine)
            e.Graphics.DrawString(m_HeaderTitle, fontGraph, brush, _
            e.MarginBounds.Left, y, formatMiddleRight)  'setFormatTitle
            e.Graphics.DrawString(m_HeaderDateTime, fontHead, brush, _
            e.MarginBounds.Right, y, formatFarRight)


            iCountLine = iCountLine + 4


            'Print Log Information
            DrawReportHeader(iCountLine, e, sep)

            ' restore MarginTop
            m_Graph.MarginTop = MarginTop
            fontGraph.Dispose()
            fontHead.Dispose()
            fontBody.Dispose()
            brush.Dispose()
            formatMiddleRight.Dispose()
            formatFarRight.Dispose()


        Catch ex As Exception
            ' Errors are logged and shown in the same way as in the list print handler.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, _
            ex.Message & vbNewLine & ex.StackTrace)
            Dim strMsg As String
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

   
#End Region

#Region " Print Graph Method "

  
#End Region

End Class
