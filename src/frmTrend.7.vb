' Prints a trend report header and handles the trend form's graph scrolling, list and checkbox
' refreshes, header toggling and closing. DrawReportHeader pulls lines in sequence from the shared
' reader m_SRforPrint: one title line, six label/value lines, then column lines until an empty
' line. Each line is cut at the separator into fields that are drawn at fixed horizontal offsets.
' The scroll handlers shift the graph's X window or each named series' Y window, then repaint
' picLogGraph. The handlers for the list and the Event checkbox repaint picLogGraph, and the
' handler for the only-event checkbox reloads the list.
Imports System.Drawing.Printing

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form


#Region "Member Variables"

#End Region

    ''' <summary>
    ''' Advances cnt_r by reference, so the caller continues drawing rows where the header ends. The
    ''' reader must be positioned at the header's first line, because each call consumes the whole
    ''' header block.
    ''' </summary>
    Private Sub DrawReportHeader(ByRef cnt_r As Integer, ByVal e As PrintPageEventArgs, ByVal sep As String)
        Dim i As Integer
        Dim firstLineItemTop As Boolean
        Dim str, str1 As String
        Dim recty As Integer

        Dim fontHeader As Font = New Font(SystemInformation.MenuFont.Name, 8)
        Dim fontData As Font = New Font(SystemInformation.MenuFont.Name, 6)
        Dim brushPrint As SolidBrush = New SolidBrush(Color.Black)
        Dim penPrint As Pen = New Pen(Color.Black, 1.0F)
        Dim penPrint2 As Pen = New Pen(Color.Black, 2.0F)
        Dim sf As StringFormat = New StringFormat()
        Dim sf2 As StringFormat = New StringFormat()
        sf.Alignment = StringAlignment.Near
        sf2.Alignment = StringAlignment.Far
        ' Each row's top is the top margin plus cnt_r times this height, which includes 2 pixels
        ' of spacing. The smaller font's height only offsets the second line of a split label.
        Dim itemHeight As Integer = CInt(fontHeader.GetHeight(e.Graphics) + 2)
        Dim itemHeightSub As Integer = CInt(fontData.GetHeight(e.Graphics))

        'read the first line of the header
        str = m_SRforPrint.ReadLine


        'print the title
        recty = e.MarginBounds.Top + CInt(cnt_r * itemHeight)
        ' InStr is 1-based and returns 0 when the separator is missing, so every header line needs
        ' the separator or Left receives a negative length and raises an error. With "Title|Value"
        ' and "|", InStr gives 6, Left takes "Title" and Mid from 7 gives "Value".
        str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
        e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left, recty, sf)
        str1 = Mid(str, InStr(str, sep) + 1)
        e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 300, recty, sf)
        cnt_r += 1
        ' The underline sits one font height below the title's top, not a full row height.
        recty = CInt(recty + (fontHeader.GetHeight(e.Graphics)))
        e.Graphics.DrawLine(penPrint, e.MarginBounds.Left, recty, e.MarginBounds.Right, recty)

        For i = 1 To 6
            str = m_SRforPrint.ReadLine
            recty = e.MarginBounds.Top + CInt(cnt_r * itemHeight)
            str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
            e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left, recty, sf)
            str1 = Mid(str, InStr(str, sep) + 1)
            e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 300, recty, sf)
            cnt_r += 1
        Next
        ' Leaves one blank row between the fixed lines and the column list.
        cnt_r += 1


        firstLineItemTop = True
        'Print each column of the header
        Do
            str = m_SRforPrint.ReadLine
            ' ReadLine returns Nothing at end of stream, and in Visual Basic Nothing compares
            ' equal to "", so the end of the stream also ends the loop.
            If str = "" Then Exit Do

            recty = e.MarginBounds.Top + CInt(cnt_r * itemHeight)
            str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
            str = Mid(str, InStr(str, sep) + 1)
            ' Labels containing ")/(" are drawn in the small font on two lines. The part up to and
            ' including the first "/" goes on the first line, and the rest is shifted 18 right and
            ' one small line down. "(A)/(B)" gives "(A)/" and "(B)".
            If InStr(str1, ")/(") <> 0 Then
                Dim str_atas As String = Mid(str1, InStr(str1, "/") + 1)
                str1 = Mid(str1, 1, InStr(str1, "/"))

                e.Graphics.DrawString(str1, fontData, brushPrint, e.MarginBounds.Left, recty, sf)
                e.Graphics.DrawString(str_atas, fontData, brushPrint, e.MarginBounds.Left + 18, recty + itemHeightSub - 4, sf)

            Else
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left, recty, sf)
            End If
            str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
            str = Mid(str, InStr(str, sep) + 1)
            ' sf2 aligns far, so these x offsets mark each field's right edge rather than its left
            ' edge.
            e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 160, recty, sf2)

            str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
            str = Mid(str, InStr(str, sep) + 1)
            e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 220, recty, sf2)

            str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
            str = Mid(str, InStr(str, sep) + 1)
            e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 280, recty, sf2)

            ' Log type 1 has at most two more fields, and the last is optional. Other types have
            ' six more fields, and the final one takes the whole remainder.
            If m_LogType = 1 Then
                If InStr(str, sep) = 0 Then str1 = str Else str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 340, recty, sf2)

                If InStr(str, sep) <> 0 Then
                    str1 = Mid(str, InStr(str, sep) + 1)
                    e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 400, recty, sf2)
                End If
            Else
                str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
                str = Mid(str, InStr(str, sep) + 1)
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 290, recty, sf)

                str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
                str = Mid(str, InStr(str, sep) + 1)
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 420, recty, sf)

                str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
                str = Mid(str, InStr(str, sep) + 1)
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 610, recty, sf2)

                str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
                str = Mid(str, InStr(str, sep) + 1)
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 670, recty, sf2)

                str1 = Microsoft.VisualBasic.Left(str, InStr(str, sep) - 1)
                str = Mid(str, InStr(str, sep) + 1)
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 730, recty, sf2)

                str1 = str
                e.Graphics.DrawString(str1, fontHeader, brushPrint, e.MarginBounds.Left + 790, recty, sf2)
            End If

            ' Only the first column row, the heading, gets an underline.
            If firstLineItemTop Then
                recty = CInt(recty + (fontHeader.GetHeight(e.Graphics)))
                e.Graphics.DrawLine(penPrint, e.MarginBounds.Left, recty, e.MarginBounds.Right, recty)
                firstLineItemTop = False
            End If
            cnt_r += 1
        Loop

        ' recty is still the top of the last row, so the thick closing line lands two font heights
        ' below it. Two rows are then reserved.
        recty = CInt(recty + (fontHeader.GetHeight(e.Graphics) * 2))
        e.Graphics.DrawLine(penPrint2, e.MarginBounds.Left, recty, e.MarginBounds.Right, recty)
        cnt_r += 2

        ' The fonts, brush, pens and formats are created on every call, so they are released here.
        fontHeader.Dispose()
        fontData.Dispose()
        brushPrint.Dispose()
        penPrint.Dispose()
        penPrint2.Dispose()
        sf.Dispose()
        sf2.Dispose()
    End Sub

#Region "Control Events"

    Private Sub hsbLogGraph_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) _
                Handles hsbLogGraph.Scroll
        ' An event that reports the current value again causes no change.
        If sender.Value = e.NewValue Then Exit Sub

        Dim t_Diff As Integer
        ' MinX and MaxX move by the same amount, so the window keeps its width. With MinX 100 and
        ' a new value of 130, both limits move by 30.
        t_Diff = e.NewValue - m_Graph.MinX
        m_Graph.MinX += t_Diff
        m_Graph.MaxX += t_Diff

        picLogGraph.Refresh()
    End Sub

    Private Sub vsbLogGraph_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) _
                Handles vsbLogGraph.Scroll
        If sender.Value = e.NewValue Then Exit Sub

        Dim t_NewMinY As Integer
        Dim t_Diff As Integer

        'Calculate New Position
        t_NewMinY = vsbLogGraph.Maximum - vsbLogGraph.LargeChange + 1 - e.NewValue

        ' The vertical bar's value grows downward, so the new minimum is counted from the bottom.
        ' With Maximum 100, LargeChange 10 and value 0 it is 91. Only series with a caption move.
        For Each t_PointData As General.Graph.PointData In m_Graph.PointDatas
            If t_PointData.Caption <> "" Then
                ' Scales the offset by this series' default span relative to the first series.
                ' With spans of 100 and 50, an offset of 40 becomes 20.
                Dim t_NewMin As Integer = CInt(t_NewMinY / (m_Graph.PointDatas(0).DefMaxY - m_Graph.PointDatas(0).DefMinY) * (t_PointData.DefMaxY - t_PointData.DefMinY))

                'Calculate Difference
                t_Diff = t_NewMin - t_PointData.MinY

                'Increment the Ys
                t_PointData.MinY += t_Diff + t_PointData.DefMinY
                ' After these additions MinY equals the scaled offset plus DefMinY, and MaxY moves
                ' by the same amount, so the span is preserved.
                t_PointData.MaxY += t_Diff + t_PointData.DefMinY
            End If
        Next t_PointData

        picLogGraph.Refresh()
    End Sub

    Private Sub lvwLogList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles lvwLogList.SelectedIndexChanged

        picLogGraph.Refresh()

    End Sub

    Private Sub chkOnlyEvent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles chkOnlyEvent.CheckedChanged
        Try
            ' Failures are logged with their stack trace, and the user only sees the generic
            ' Message000 text.
            CopyLogDataFromGraphClsToListView()

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

            Dim message As String = g_ClsAppMessage.GetMessage("Message000")

            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try


    End Sub

    Private Sub chkEvent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles chkEvent.CheckedChanged

        ' Repainting lets the graph pick up the new checkbox state.
        picLogGraph.Refresh()

    End Sub

#End Region

#Region "View Header"

    Private Sub btnHeader_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles btnHeader.Click

        ' The panel and its splitter are toggled together so they stay in the same visibility
        ' state.
        pnlHeader.Visible = Not pnlHeader.Visible
        splHeader.Visible = Not splHeader.Visible

    End Sub

#End Region

#Region "Form"

    Private Sub frmTrend_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        ' Releases the form's resources as soon as it closes.
        Me.Dispose()

    End Sub

#End Region

End Class
