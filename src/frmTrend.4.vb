' Draws a trend graph of the form's log data and lets the user drag a selection rectangle over it.
' The Paint handler gives the shared m_Graph object the paint surface and size, then calls
' DrawGraph. DrawGraph draws graduations, labels, the frame, one line per checked series, a
' header, a footer, the list cursor and, optionally, event markers whose text may come from the
' database. MouseDown stores the anchor corner and sets m_IsPaint, which MouseMove requires, so a
' drag only tracks after a valid press. Errors are logged through g_AppLog; the handlers show a
' generic message, except that a failure inside DrawGraph hides the graph instead.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    Private Sub picLogGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picLogGraph.Paint
        Dim msg As String
        Try
            ' All drawing goes through m_Graph, so the surface and size must be set before
            ' DrawGraph runs. The sender's Width and Height are read late-bound, which Option
            ' Strict Off permits.
            m_Graph.Graphics = e.Graphics
            m_Graph.Height = sender.Height
            m_Graph.Width = sender.Width

            Try
                Call DrawGraph(False)
            Catch ex As Exception
                ' If DrawGraph throws, the graph area is dropped: the list takes the full width,
                ' all graph controls are disabled, and the error is logged. Only errors
                ' outside DrawGraph reach the outer handler.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & _
                                                                       ex.StackTrace)
                ' Widening the list takes over the space of the hidden graph panel, and disabling
                ' the graph radio button and the four direction buttons leaves no control on the
                ' form that acts on the graph.
                pnlList.Width = pnlListAndGraph.Width
                pnlGraph.Visible = False
                rdoGraph.Enabled = False
                btnLeftRight.Enabled = False
                btnRightLeft.Enabled = False
                btnUpDown.Enabled = False
                btnDownUp.Enabled = False
            End Try

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & _
                                                                   ex.StackTrace)
            ' Errors outside DrawGraph, such as assigning the paint surface, are logged and then
            ' reported with the generic Message000 text.
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)

        End Try
    End Sub

    ' Purpose   : Draw the graph
    '
    ' Relation  : None
    Private Sub DrawGraph(ByVal forPrint As Boolean)
        Dim dataIndex As Integer
        Dim gasValueInt As Integer
        Dim gasValue As String
        Dim rowIndex As Integer
        Dim columnIndex As Integer
        Dim cursorGasValueInt As Integer
        Dim db As General.OleDbCon
        Dim sql As String
        Dim reader As System.Data.Common.DbDataReader
        Dim comment As String

        ' forPrint only changes the ruler and frame colour: black when true, gray otherwise.
        ' Colour, dash style and width are state on m_Graph's shared pen and brush, so each block
        ' sets what the following draw call reads.
        If forPrint = True Then
            m_Graph.Pen.Color = Color.Black
        Else
            m_Graph.Pen.Color = Color.Gray
        End If

        ' Draw ruler
        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        ' The dash style is set before each draw call because the same pen serves rulers, labels,
        ' frame and series lines.
        m_Graph.DrawGraphYGraduation()

        ' Draw Y label
        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        ' Each checked box chkDataN gets a Y label for series N, filled with TrendColor N+1. The
        ' same mapping is used for the lines and the event markers below.
        If chkData0.Checked = True Then
            m_Graph.Brush.Color = g_Setting.TrendColor1
            m_Graph.DrawGraphYLabel(0)
        End If
        If chkData1.Checked = True Then
            m_Graph.Brush.Color = g_Setting.TrendColor2
            m_Graph.DrawGraphYLabel(1)
        End If
        If chkData2.Checked = True Then
            m_Graph.Brush.Color = g_Setting.TrendColor3
            m_Graph.DrawGraphYLabel(2)
        End If
        If chkData3.Checked = True Then
            m_Graph.Brush.Color = g_Setting.TrendColor4
            m_Graph.DrawGraphYLabel(3)
        End If
        If chkData4.Checked = True Then
            m_Graph.Brush.Color = g_Setting.TrendColor5
            m_Graph.DrawGraphYLabel(4)
        End If
        If chkData5.Checked = True Then
            m_Graph.Brush.Color = g_Setting.TrendColor6
            m_Graph.DrawGraphYLabel(5)
        End If
        ' The brush is reset to black so brush-based drawing after this point does not inherit the
        ' last series colour.
        m_Graph.Brush.Color = Color.Black

        ' Draw ruler
        If forPrint = True Then
            m_Graph.Pen.Color = Color.Black
        Else
            m_Graph.Pen.Color = Color.Gray
        End If

        ' Draw X-axis label
        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        m_Graph.DrawGraphXLabel()

        ' Draw frame line
        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        m_Graph.DrawGraphFrameLine()

        If forPrint = True Then
            m_Graph.Pen.Width = 2
        Else
            m_Graph.Pen.Width = 2
        End If

        ' Series lines are drawn after the frame and labels, so they lie on top of them, each at
        ' pen width 2 in its trend colour.
        If chkData0.Checked = True Then
            m_Graph.Pen.Color = g_Setting.TrendColor1
            m_Graph.DrawGraphLine(0)
        End If
        If chkData1.Checked = True Then
            m_Graph.Pen.Color = g_Setting.TrendColor2
            m_Graph.DrawGraphLine(1)
        End If
        If chkData2.Checked = True Then
            m_Graph.Pen.Color = g_Setting.TrendColor3
            m_Graph.DrawGraphLine(2)
        End If
        If chkData3.Checked = True Then
            m_Graph.Pen.Color = g_Setting.TrendColor4
            m_Graph.DrawGraphLine(3)
        End If
        If chkData4.Checked = True Then
            m_Graph.Pen.Color = g_Setting.TrendColor5
            m_Graph.DrawGraphLine(4)
        End If
        If chkData5.Checked = True Then
            m_Graph.Pen.Color = g_Setting.TrendColor6
            m_Graph.DrawGraphLine(5)
        End If
        ' In GDI+, a zero-width pen draws one pixel wide, so the cursor and later outlines are
        ' thin.
        m_Graph.Pen.Width = 0

        ' Print header
        comment = g_ClsAppMessage.GetMessage("String151")
        ' The header reads String151, then the serial number in brackets, then String152 when
        ' m_LogType is 0 and String153 for any other value.
        comment = comment & " (" & m_LogSerialNo & ")"
        comment = comment & " - "
        If m_LogType = 0 Then
            comment = comment & g_ClsAppMessage.GetMessage("String152")
        Else
            comment = comment & g_ClsAppMessage.GetMessage("String153")
        End If
        m_Graph.DrawGraphHeader(comment)

        ' Print footer
        comment = g_ClsAppMessage.GetMessage("String154")
        ' The footer spans the first and last entries of DataDate in "G" format. An empty DataDate
        ' throws here, which Paint's inner handler turns into a hidden graph.
        comment = comment & Format(m_Graph.DataDate(0), "G")
        comment = comment & " " & g_ClsAppMessage.GetMessage("String155") & " "
        comment = comment & Format(m_Graph.DataDate(m_Graph.DataDate.GetUpperBound(0)), "G")
        m_Graph.DrawGraphFooter(comment)

        ' Draw the cursor
        If lvwLogList.SelectedItems.Count > 0 AndAlso lvwLogList.SelectedItems(0).Tag = 0 Then
            columnIndex = lvwLogList.Columns.Count
            cursorGasValueInt = CInt(lvwLogList.SelectedItems(0).SubItems(columnIndex).Text)
            m_Graph.Pen.Color = Color.Red
            m_Graph.DrawCursor(cursorGasValueInt)
        End If

        ' Draw Event
        If chkEvent.Checked = True Then
            ' db starts as Nothing so the Finally can tell whether a connection was made. One
            ' connection serves every lookup in the loop and is disconnected even when a lookup
            ' throws.
            db = Nothing
            Try
                db = New General.OleDbCon _
                    (g_Setting.DataLocation, _
                     "<db-password>", _
                     1000, 10)

                ' Each point up to DataUBound is visited, and points whose DataType is 0 carry no
                ' event and are skipped.
                For dataIndex = 0 To m_Graph.DataUBound

                    ' View event work
                    If m_Graph.DataType(dataIndex) = 0 Then Continue For

                    ' Gas value 1
                    If chkData0.Checked = True Then
                        rowIndex = 1
                        ' DataY is stored multiplied by DataMagnification. The division yields a
                        ' Double, which the Integer assignment rounds to nearest with ties to
                        ' even: DataY -1820 at magnification 10 gives -182, and 1825 gives 182.5,
                        ' stored as 182.
                        gasValueInt = m_Graph.PointDatas(rowIndex - 1).DataY(dataIndex) / m_Graph.DataMagnification
                        ' Series 1 skips -1, -173, -174 and -175, while series 2 to 6 skip only
                        ' -1. Any other value gets a marker in the series colour.
                        If gasValueInt <> -1 And _
                           gasValueInt <> -173 And _
                           gasValueInt <> -174 And _
                           gasValueInt <> -175 Then
                            m_Graph.Brush.Color = g_Setting.TrendColor1
                            If gasValueInt = -182 Then
                                ' For -182, the marker text is COMMONDATA of the INTERVAL_EVENT
                                ' row whose SEQNO matches this point, and only the first row read
                                ' is used. If no row comes back, GetValue throws, DrawGraph ends,
                                ' and Paint hides the graph.
                                sql = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                sql = sql & " WHERE SEQNO = " & m_Graph.DataSEQNO(dataIndex)
                                reader = db.SelectSql(sql)
                                reader.Read()
                                gasValue = reader.GetValue(0)
                                reader.Close()
                            Else
                                ' Every value other than -182 that reaches this point is turned
                                ' into text by GasValueAtFormat with a second argument of 0.
                                gasValue = g_ClsOther.GasValueAtFormat(gasValueInt, 0)
                            End If
                            ' Markers sit at the point's X position with the same fixed arguments
                            ' for every series, so the checked series at one point all pass
                            ' identical position arguments.
                            m_Graph.DrawEvent _
                                (m_Graph.DataX(dataIndex), 4, 6, gasValue, 0)
                        End If
                    End If

                    ' Gas value 2
                    If chkData1.Checked = True Then
                        ' Same steps as series 1, using PointDatas index 1 and TrendColor2.
                        rowIndex = 2
                        gasValueInt = m_Graph.PointDatas(rowIndex - 1).DataY(dataIndex) / m_Graph.DataMagnification
                        If gasValueInt <> -1 Then
                            m_Graph.Brush.Color = g_Setting.TrendColor2
                            If gasValueInt = -182 Then
                                sql = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                sql = sql & " WHERE SEQNO = " & m_Graph.DataSEQNO(dataIndex)
                                reader = db.SelectSql(sql)
                                reader.Read()
                                gasValue = reader.GetValue(0)
                                reader.Close()
                            Else
                                gasValue = g_ClsOther.GasValueAtFormat(gasValueInt, 0)
                            End If
                            m_Graph.DrawEvent _
                                (m_Graph.DataX(dataIndex), 4, 6, gasValue, 0)
                        End If
                    End If

                    ' Gas value 3
                    If chkData2.Checked = True Then
                        rowIndex = 3
                        gasValueInt = m_Graph.PointDatas(rowIndex - 1).DataY(dataIndex) / m_Graph.DataMagnification
                        If gasValueInt <> -1 Then
                            m_Graph.Brush.Color = g_Setting.TrendColor3
                            If gasValueInt = -182 Then
                                sql = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                sql = sql & " WHERE SEQNO = " & m_Graph.DataSEQNO(dataIndex)
                                reader = db.SelectSql(sql)
                                reader.Read()
                                gasValue = reader.GetValue(0)
                                reader.Close()
                            Else
                                gasValue = g_ClsOther.GasValueAtFormat(gasValueInt, 0)
                            End If
                            m_Graph.DrawEvent _
                                (m_Graph.DataX(dataIndex), 4, 6, gasValue, 0)
                        End If
                    End If

                    ' Gas value 4
                    If chkData3.Checked = True Then
                        rowIndex = 4
                        gasValueInt = m_Graph.PointDatas(rowIndex - 1).DataY(dataIndex) / m_Graph.DataMagnification
                        If gasValueInt <> -1 Then
                            m_Graph.Brush.Color = g_Setting.TrendColor4
                            If gasValueInt = -182 Then
                                sql = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                sql = sql & " WHERE SEQNO = " & m_Graph.DataSEQNO(dataIndex)
                                reader = db.SelectSql(sql)
                                reader.Read()
                                gasValue = reader.GetValue(0)
                                reader.Close()
                            Else
                                gasValue = g_ClsOther.GasValueAtFormat(gasValueInt, 0)
                            End If
                            m_Graph.DrawEvent _
                                (m_Graph.DataX(dataIndex), 4, 6, gasValue, 0)
                        End If
                    End If

                    ' Gas value 5
                    If chkData4.Checked = True Then
                        rowIndex = 5
                        gasValueInt = m_Graph.PointDatas(rowIndex - 1).DataY(dataIndex) / m_Graph.DataMagnification
                        If gasValueInt <> -1 Then
                            m_Graph.Brush.Color = g_Setting.TrendColor5
                            If gasValueInt = -182 Then
                                sql = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                sql = sql & " WHERE SEQNO = " & m_Graph.DataSEQNO(dataIndex)
                                reader = db.SelectSql(sql)
                                reader.Read()
                                gasValue = reader.GetValue(0)
                                reader.Close()
                            Else
                                gasValue = g_ClsOther.GasValueAtFormat(gasValueInt, 0)
                            End If
                            m_Graph.DrawEvent _
                                (m_Graph.DataX(dataIndex), 4, 6, gasValue, 0)
                        End If
                    End If

                    ' Gas value 6
                    If chkData5.Checked = True Then
                        rowIndex = 6
                        gasValueInt = m_Graph.PointDatas(rowIndex - 1).DataY(dataIndex) / m_Graph.DataMagnification
                        If gasValueInt <> -1 Then
                            m_Graph.Brush.Color = g_Setting.TrendColor6
                            If gasValueInt = -182 Then
                                sql = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                sql = sql & " WHERE SEQNO = " & m_Graph.DataSEQNO(dataIndex)
                                reader = db.SelectSql(sql)
                                reader.Read()
                                gasValue = reader.GetValue(0)
                                reader.Close()
                            Else
                                gasValue = g_ClsOther.GasValueAtFormat(gasValueInt, 0)
                            End If
                            m_Graph.DrawEvent _
                                (m_Graph.DataX(dataIndex), 4, 6, gasValue, 0)
                        End If
                    End If
                Next

            Finally
                ' Disconnect runs only if the constructor returned, so a failed connect is not
                ' disconnected.
                If Not db Is Nothing Then db.Disconnect()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A drag starts only on a left press inside the plot area bounded by the four margins. Other
    ''' presses leave m_IsPaint and the stored corners as they were.
    ''' </summary>
    Private Sub picLogGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseDown
        Dim msg As String

        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then

                ' Check range
                If e.X < m_Graph.MarginLeft Or _
                   e.X > (sender.Width - m_Graph.MarginRight) Or _
                   e.Y < m_Graph.MarginTop Or _
                   e.Y > (sender.height - m_Graph.MarginBottom) Then

                    Exit Try
                End If

                ' Both corners start at the press point, so the first rectangle that MouseMove
                ' redraws has zero size.
                m_P1.X = e.X
                m_P1.Y = e.Y
                m_P2.X = e.X
                m_P2.Y = e.Y
                m_IsPaint = True

            End If

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & _
                                                                   ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Tracks the drag rectangle while the left button is held, but only after MouseDown has set
    ''' m_IsPaint.
    ''' </summary>
    Private Sub picLogGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseMove
        Dim msg As String
        Dim g As Graphics
        Dim hdc As IntPtr
        Dim p As Point

        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If m_IsPaint = True Then

                    ' Check range
                    If e.X < m_Graph.MarginLeft Then
                        p.X = m_Graph.MarginLeft
                    ElseIf e.X > (sender.Width - m_Graph.MarginRight) Then
                        p.X = sender.Width - m_Graph.MarginRight
                    Else
                        p.X = e.X
                    End If
                    If e.Y < m_Graph.MarginTop Then
                        p.Y = m_Graph.MarginTop
                    ElseIf e.Y > (sender.height - m_Graph.MarginBottom) Then
                        p.Y = sender.height - m_Graph.MarginBottom
                    Else
                        p.Y = e.Y
                    End If
                    ' Drawing goes straight onto the control through a GDI device context, outside
                    ' Paint, so the rectangle is not part of the painted graph.
                    g = sender.CreateGraphics()
                    Try
                        hdc = g.GetHdc()
                        ' The raster mode and stock object chosen here govern how both outlines
                        ' combine with the pixels already there. The previous rectangle, from m_P1
                        ' to m_P2, is drawn again before the one to the new corner.
                        SetROP2(hdc, 7)
                        SelectObject(hdc, GetStockObject(3))
                        Rectangle(hdc, m_P1.X, m_P1.Y, m_P2.X, m_P2.Y)
                        Rectangle(hdc, m_P1.X, m_P1.Y, p.X, p.Y)
                        ' A different stock object is selected before the device context is handed
                        ' back.
                        SelectObject(hdc, GetStockObject(4))
                        g.ReleaseHdc(hdc)
                        ' Zeroing hdc after the release keeps the Finally from releasing it a
                        ' second time. If a GDI call throws first, the Finally releases it and
                        ' still disposes g.
                        hdc = IntPtr.Zero
                        ' The stored corner becomes the rectangle that the next move redraws
                        ' first.
                        m_P2.X = p.X
                        m_P2.Y = p.Y
                    Finally
                        If hdc <> IntPtr.Zero Then g.ReleaseHdc(hdc)
                        g.Dispose()
                    End Try

                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & _
                                                                   ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)

        End Try
    End Sub

End Class
