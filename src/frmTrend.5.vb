' Handles the trend window's work with its log graph and data list. Releasing the left mouse on
' the graph does one of two things: it selects the list row nearest the click, or it zooms the X
' and Y ranges to the dragged rectangle. Before a zoom, the prior ranges and scroll positions are
' saved in the graph object's Old fields, so DrawPreviousGraph can swap them back and Restore can
' reset to the Def ranges. Layout buttons re-dock the list, splitter and graph panels. Print, save
' and clipboard actions branch on rdoList: list mode exports the text built by MakeLogStream, and
' graph mode renders the graph into a bitmap through DrawGraph or prints through pdcGraph_Print.
Option Explicit On 

Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports DockingPC2.General

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region "変数定義"
    'ＭｏｕｓｅＵｐ時の座標
    'X,Y位置決定フラグ
    'グラフ
    'データリスト印刷用
#End Region

#Region "メニュー操作・ボタン操作"

#Region "ラジオボタン"
#End Region

#Region "picLogGraph クリック＆ドラッグでグラフ部に拡大"
    ''' <summary>
    ''' picLogGraph クリック＆ドラッグでグラフ部に拡大
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub picLogGraph_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseUp
        ' Acts only when the left button is released while m_IsPaint is set. m_P1 is the drag's
        ' start point and is later used as one corner of the zoom region.
        Dim P2 As Point
        Dim GraphP1 As Point
        Dim GraphP2 As Point
        Dim strTmp As String
        Try
            'LEFTボタンなら
            If e.Button = Windows.Forms.MouseButtons.Left Then
                'X,Y位置決定フラグが立っていれば
                If m_IsPaint = True Then
                    ' The flag is cleared before any branch, so a second release does nothing
                    ' until the flag is set again.
                    m_IsPaint = False
                    'ＭｏｕｓｅＵｐ位置とＭｏｕｓｅＤｗｎ位置の座標と等しければ
                    If m_P1.x = e.X And m_P1.y = e.Y Then
                        Dim lngRow As Integer
                        Dim lngColumn As Integer
                        Dim PointX As Integer
                        Dim SelLngRow As Integer
                        Dim p3 As Point

                        ' Stays 0 when the list has fewer than two rows, so a one-row list selects
                        ' its only row.
                        lngRow = 0
                        'リスト行数が2行以上なら
                        If lvwLogList.Items.Count >= 2 Then
                            'Ｘ座標の実座標を求める
                            p3 = m_Graph.TranslatePoint(m_P1, 0)
                            p3.X = Int(p3.X)

                            'クリック位置に最も近いグラフ点データのリスト行を求める
                            lngColumn = lvwLogList.Columns.Count
                            ' Finds the first row whose X is at or past the click, then picks that
                            ' row or the one before it, whichever is closer; a tie keeps the later
                            ' row. Example: for rows at X 0, 10 and 20 and a click at 13, the scan
                            ' stops at row 2, and since |20-13|=7 > |10-13|=3, row 1 is chosen.
                            ' Rows are taken to be in increasing X order.
                            For lngRow = 1 To lvwLogList.Items.Count - 1
                                PointX = CInt(lvwLogList.Items(lngRow).SubItems(lngColumn).Text)
                                If m_Graph.DataX(PointX) >= p3.X Then
                                    SelLngRow = CInt(lvwLogList.Items(lngRow - 1).SubItems(lngColumn).Text)
                                    If Math.Abs(m_Graph.DataX(PointX) - p3.X) > Math.Abs(m_Graph.DataX(SelLngRow) - p3.X) Then
                                        lngRow = lngRow - 1
                                    End If
                                    Exit For
                                End If
                            Next
                            ' If no row reaches the click X, the loop leaves lngRow at
                            ' Items.Count, and this clamps it to the last row.
                            If lngRow > lvwLogList.Items.Count - 1 Then lngRow = lvwLogList.Items.Count - 1
                        End If

                        'リスト内のリスト行数が０以上なら
                        If lvwLogList.Items.Count > 0 Then
                            ' EnsureVisible then scrolls the list so the chosen row shows.
                            lvwLogList.Items(lngRow).Selected = True
                            lvwLogList.EnsureVisible(lngRow)
                        End If
                    ElseIf m_P1.x = e.X Or m_P1.y = e.Y Then
                        '描画しない
                        Exit Sub
                    Else
                        'e.X座標をグラフ描画領域内に収める
                        If e.X < m_Graph.MarginLeft Then
                            P2.X = m_Graph.MarginLeft
                        ElseIf e.X > sender.Width - m_Graph.MarginRight Then
                            P2.X = sender.Width - m_Graph.MarginRight
                        Else
                            P2.X = e.X
                        End If

                        'e.Y座標をグラフ描画領域内に収める
                        If e.Y < m_Graph.MarginTop Then
                            P2.Y = m_Graph.MarginTop
                        ElseIf e.Y > sender.height - m_Graph.MarginBottom Then
                            P2.Y = sender.height - m_Graph.MarginBottom
                        Else
                            P2.Y = e.Y
                        End If

                        'グラフィックスオブジェクトを生成
                        Dim g As Graphics

                        '生成処理
                        g = sender.CreateGraphics
                        g.Dispose()

                        ' param is the series index passed to TranslatePoint, since each series
                        ' converts Y on its own scale.
                        Dim param As Integer, p As GRAPH.PointData


                        param = 0

                        ' This first pass only validates. If any captioned series would get a Y
                        ' span under a hundredth of its DefMaxY, the zoom is refused with
                        ' Message036 and no range changes; for example, DefMaxY 500 rejects spans
                        ' under 5. Series with an empty caption are skipped but still advance
                        ' param.
                        For Each p In m_Graph.PointDatas

                            If p.Caption <> "" Then

                                '拡大領域の左上座標をグラフ座標へ変換
                                GraphP1 = m_Graph.TranslatePoint(m_P1, param)

                                '拡大領域の右下座標をグラフ座標へ変換
                                GraphP2 = m_Graph.TranslatePoint(New Point(P2.X, P2.Y), param)

                                '拡大領域のＹ方向の大きさが基準最大値の1/100未満なら
                                If Math.Abs(GraphP2.Y - GraphP1.Y) < p.DefMaxY / 100 Then
                                    strTmp = g_ClsAppMessage.GetMessage("Message036")
                                    MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                                    ' Repaints before leaving so the graph shows the unchanged
                                    ' ranges.
                                    sender.Refresh()
                                    Exit Sub
                                End If

                            End If
                            param += 1
                        Next

                        'Ｘ座標方向の拡大領域が狭すぎる場合に
                        If Math.Abs(GraphP2.X - GraphP1.X) < (m_Graph.DataX(1) - m_Graph.DataX(0)) Then
                            'エラーメッセージを表示
                            strTmp = g_ClsAppMessage.GetMessage("Message036")
                            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                            'ピクチャボックスをリフレッシュする
                            sender.Refresh()
                            Exit Sub
                        End If


                        param = 0

                        ' This second pass applies the zoom. Each captioned series saves its
                        ' current Y range in OldMinY/OldMaxY and takes the dragged range, ordered
                        ' so MinY <= MaxY whichever way the drag went.
                        For Each p In m_Graph.PointDatas
                            If m_Graph.PointDatas(param).Caption <> "" Then

                                ' グラフ座標へ変換
                                GraphP1 = m_Graph.TranslatePoint(m_P1, param) '拡大領域の左上座標
                                '
                                GraphP2 = m_Graph.TranslatePoint(New Point(P2.X, P2.Y), param) '拡大領域の右下座標

                                '
                                If p.MaxY - p.MinY < 10 Then
                                Else
                                End If

                                '前回のＹ軸の最大値最小値を保存
                                p.OldMinY = p.MinY
                                p.OldMaxY = p.MaxY

                                '開始座標がどちらか？
                                If GraphP1.y < GraphP2.Y Then
                                    p.MinY = GraphP1.y
                                    p.MaxY = GraphP2.Y
                                Else
                                    p.MinY = GraphP2.Y
                                    p.MaxY = GraphP1.y
                                End If
                            End If
                            param += 1
                        Next

                        '前回のX軸の最大値最小値を保存

                        m_Graph.OldMinX = m_Graph.MinX
                        m_Graph.OldMaxX = m_Graph.MaxX


                        m_Graph.OldValX = hsbLogGraph.Value


                        m_Graph.OldValY = vsbLogGraph.Value

                        ' Ordering by value lets a right-to-left drag zoom the same as a
                        ' left-to-right one.
                        If GraphP1.x < GraphP2.X Then
                            m_Graph.MinX = GraphP1.x
                            m_Graph.MaxX = GraphP2.X
                        Else
                            m_Graph.MinX = GraphP2.X
                            m_Graph.MaxX = GraphP1.x
                        End If

                        'X方向スクロールバー制御
                        If m_Graph.MinX > m_Graph.DefMinX Or m_Graph.MaxX < m_Graph.DefMaxX Then
                            hsbLogGraph.LargeChange = m_Graph.MaxX - m_Graph.MinX
                            hsbLogGraph.SmallChange = CInt(hsbLogGraph.LargeChange / 10)
                            hsbLogGraph.Minimum = m_Graph.DefMinX
                            hsbLogGraph.Maximum = m_Graph.DefMaxX
                            hsbLogGraph.Value = m_Graph.MinX
                            hsbLogGraph.Enabled = True
                        Else
                            hsbLogGraph.Enabled = False
                        End If

                        'Y方向スクロールバー制御
                        If m_Graph.PointDatas(0).MinY > m_Graph.PointDatas(0).DefMinY Or m_Graph.PointDatas(0).MaxY < m_Graph.PointDatas(0).DefMaxY Then
                            vsbLogGraph.LargeChange = m_Graph.PointDatas(0).MaxY - m_Graph.PointDatas(0).MinY
                            vsbLogGraph.SmallChange = CInt(vsbLogGraph.LargeChange / 10)
                            vsbLogGraph.Minimum = m_Graph.PointDatas(0).DefMinY
                            vsbLogGraph.Maximum = m_Graph.PointDatas(0).DefMaxY
                            vsbLogGraph.Value = vsbLogGraph.Maximum - vsbLogGraph.LargeChange + 1 - m_Graph.PointDatas(0).MinY + m_Graph.PointDatas(0).DefMinY
                            vsbLogGraph.Enabled = True
                        Else
                            vsbLogGraph.Enabled = False
                        End If

                        ' Repaints with the new ranges.
                        sender.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Logs the message with its stack trace in RELEASE mode, then shows the Message000
            ' text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & Microsoft.VisualBasic.vbCrLf & ex.StackTrace)
            strTmp = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#End Region

#Region "コントロールの操作処理(ファイル)"
    ''' <summary>
    ''' picLogGraphサイズを変更した時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub picLogGraph_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles picLogGraph.Layout
        ' Repaints whenever the picture box lays out, such as after a resize, so the graph is
        ' redrawn at its current size.
        sender.Refresh()
    End Sub
#End Region

#Region "拡大ボタン処理"
    ''' <summary>
    ''' データリストを左に拡大
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnLeftRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeftRight.Click
        'ＩｍｇＦｒａｍｅ(グラフ部を包含)を隠す
        pnlListAndGraph.Visible = False
        'データリストをグラフ部の左側に配置
        pnlList.Dock = DockStyle.Left
        'データリスト幅をグラフ部の半分
        pnlList.Width = CInt(pnlListAndGraph.Width / 2)
        'スプリッタをグラフ部の左側に配置
        splGraph.Dock = DockStyle.Left
        'データグラフをグラフ部全体に設定
        pnlGraph.Dock = DockStyle.Fill

        ' WinForms docks controls from the back of the z-order forward. Sending the splitter and
        ' then the list to the back makes the list dock to the left edge first, the splitter
        ' beside it, and the filled graph panel take the rest. The container stays hidden while
        ' the panels are rearranged.
        splGraph.SendToBack()
        pnlList.SendToBack()

        'グラフ部を再表示
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' グラフを左に拡大
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnRightLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightLeft.Click
        'ＩｍｇＦｒａｍｅ(グラフ部を包含)を隠す
        pnlListAndGraph.Visible = False
        'データグラフをグラフ部の左側に配置
        pnlGraph.Dock = DockStyle.Left
        'データグラフ幅をグラフ部の半分に設定
        pnlGraph.Width = CInt(pnlListAndGraph.Width / 2)
        'スプリッタをグラフ部の左側に配置
        splGraph.Dock = DockStyle.Left
        'データリストをグラフ部全体に設定
        pnlList.Dock = DockStyle.Fill

        ' Follows the same z-order rule with the panels swapped: the graph panel docks first on
        ' the left, and the list fills what remains.
        splGraph.SendToBack()
        pnlGraph.SendToBack()

        'グラフ部を再表示
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' データリストを上に拡大
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnUpDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpDown.Click
        'ＩｍｇＦｒａｍｅ(グラフ部を包含)を隠す
        pnlListAndGraph.Visible = False
        'データリストをグラフ部の上方に配置
        pnlList.Dock = DockStyle.Top
        'データリスト高さをグラフ部の半分に設定
        pnlList.Height = CInt(pnlListAndGraph.Height / 2)
        'スプリッタをグラフ部の上方に配置
        splGraph.Dock = DockStyle.Top
        'データグラフをグラフ部全体に設定
        pnlGraph.Dock = DockStyle.Fill

        ' Follows the same order as the left-right layout but docks to the top, with the list
        ' panel taking half the container's height.
        splGraph.SendToBack()
        pnlList.SendToBack()

        'グラフ部を再表示
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' グラフを上に拡大
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnDownUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownUp.Click
        'ＩｍｇＦｒａｍｅ(グラフ部を包含)を隠す
        pnlListAndGraph.Visible = False
        'データグラフをグラフ部の上方に配置
        pnlGraph.Dock = DockStyle.Top
        'データグラフ高さをグラフ部の半分に設定
        pnlGraph.Height = CInt(pnlListAndGraph.Height / 2)
        'スプリッタをグラフ部の上方に配置
        splGraph.Dock = DockStyle.Top
        'データリストをグラフ部全体に設定
        pnlList.Dock = DockStyle.Fill

        ' Docks the graph panel first at the top, then the splitter, and the list fills the rest.
        splGraph.SendToBack()
        pnlGraph.SendToBack()

        'グラフ部を再表示
        pnlListAndGraph.Visible = True
    End Sub
#End Region

#Region "データグラフ制御"
    ''' <summary>
    ''' A change to any of the six series check boxes only repaints the graph; the checked state is
    ''' not read here.
    ''' </summary>
    Private Sub chkData_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkData0.CheckedChanged, _
                                                                                                    chkData1.CheckedChanged, _
                                                                                                    chkData2.CheckedChanged, _
                                                                                                    chkData3.CheckedChanged, _
                                                                                                    chkData4.CheckedChanged, _
                                                                                                    chkData5.CheckedChanged
        '一覧表示されているデータグラフを再描画
        picLogGraph.Refresh()
    End Sub

    ''' <summary>
    ''' Resets the X range and every series' Y range to their defaults and disables both bars. The
    ''' Old values are left as they are, so a following DrawPreviousGraph brings back the ranges
    ''' saved by the last zoom.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Dim p As GRAPH.PointData
        Dim strTmp As String
        Try
            '基本のx,y軸設定を復元する
            m_Graph.MinX = m_Graph.DefMinX
            m_Graph.MaxX = m_Graph.DefMaxX
            '全てのポイントデータの座標値を基準値に戻す
            For Each p In m_Graph.PointDatas
                p.MinY = p.DefMinY
                p.MaxY = p.DefMaxY
            Next
            'スクロールバーを不可にする
            hsbLogGraph.Enabled = False
            vsbLogGraph.Enabled = False
            '一覧表示されているデータグラフを再描画
            picLogGraph.Refresh()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strTmp = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Wraps DrawPreviousGraph so a failure is logged and shown with Message000 instead of leaving
    ''' the click handler.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        Try
            Call DrawPreviousGraph()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strTmp As String
            strTmp = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' 前の拡大状態に戻す
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DrawPreviousGraph()
        ' Undoes one step by swapping each current range with its Old counterpart instead of
        ' copying it, so two calls in a row return to the starting state. val and valX are
        ' temporaries for the swap; in the series loop, valX holds the maximum, not an X value.
        Dim p As GRAPH.PointData
        Dim val As Integer
        Dim valX As Integer

        '各ポイントのデータの座標値を１つ前の状態に戻す
        For Each p In m_Graph.PointDatas
            '現状を求める
            val = p.MinY
            valX = p.MaxY

            '１つ前の状態に戻す
            p.MinY = p.OldMinY
            p.MaxY = p.OldMaxY

            '戻す前の座標値を記録
            p.OldMinY = val
            p.OldMaxY = valX
        Next

        'X軸に対する現状を求める
        val = m_Graph.MinX
        valX = m_Graph.MaxX

        '１つ前の状態に戻す
        m_Graph.MinX = m_Graph.OldMinX
        m_Graph.MaxX = m_Graph.OldMaxX

        '1つ前の状態を記録
        m_Graph.OldMinX = val
        m_Graph.OldMaxX = valX

        'スクローバーの位置を１つ前の状態に戻す
        Dim t As Integer
        Dim v As Integer
        ' Scroll positions are swapped the same way, so OldValX and OldValY hold the positions
        ' just left.
        t = hsbLogGraph.Value
        v = vsbLogGraph.Value
        hsbLogGraph.Value = m_Graph.OldValX
        vsbLogGraph.Value = m_Graph.OldValY

        m_Graph.OldValX = t
        m_Graph.OldValY = v

        'スクローバーの操作肯否
        If m_Graph.MinX > m_Graph.DefMinX Or m_Graph.MaxX < m_Graph.DefMaxX Then
            hsbLogGraph.LargeChange = m_Graph.MaxX - m_Graph.MinX
            hsbLogGraph.SmallChange = CInt(hsbLogGraph.LargeChange / 10)
            hsbLogGraph.Enabled = True
        Else
            hsbLogGraph.Enabled = False
        End If

        ' As in the zoom, the vertical bar follows series 0 only.
        If m_Graph.PointDatas(0).MinY > m_Graph.PointDatas(0).DefMinY Or m_Graph.PointDatas(0).MaxY < m_Graph.PointDatas(0).DefMaxY Then
            vsbLogGraph.LargeChange = m_Graph.PointDatas(0).MaxY - m_Graph.PointDatas(0).MinY
            vsbLogGraph.SmallChange = CInt(vsbLogGraph.LargeChange / 10)
            vsbLogGraph.Enabled = True
        Else
            vsbLogGraph.Enabled = False
        End If

        '一覧表示されているグラフを再描画
        picLogGraph.Refresh()
    End Sub

#Region "印刷"
    ''' <summary>
    ''' Asks for confirmation with Message037, and Cancel prints nothing. The configured printer is
    ''' used only when ExistPrinter reports it exists; otherwise PrinterName is left unset and the
    ''' job goes to the default printer.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim strTmp As String
        Dim strPrinterName As String

        Try
            'メッセージ出力(操作OK?)
            strTmp = g_ClsAppMessage.GetMessage("Message037")
            If MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                'Cancelの時は処理を実行せず終了する
                Exit Sub
            End If

            '設定されたプリンターが存在すればそれを使用する
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                strPrinterName = g_Setting.Printer
            Else
                strPrinterName = ""
            End If

            'タブ区切りで出力
            Dim mstream As MemoryStream
            ' The tab-separated log text is wrapped in a reader held in m_SRforPrint. It is
            ' created for both list and graph printing.
            mstream = MakeLogStream(vbTab)
            m_SRforPrint = New StreamReader(mstream)

            If rdoList.Checked = True Then
                Dim myPd1 As New PrintDocument

                If strPrinterName <> "" Then myPd1.PrinterSettings.PrinterName = strPrinterName

                With myPd1
                    ' Margins are in hundredths of an inch: 0.1 on the left, 0.4 on the right and
                    ' top, 0.8 at the bottom. The list prints in portrait, and m_CountPage
                    ' restarts at 1 for each run.
                    .DefaultPageSettings.Margins.Left = 10
                    .DefaultPageSettings.Margins.Right = 40
                    .DefaultPageSettings.Margins.Top = 40
                    .DefaultPageSettings.Margins.Bottom = 80
                    .DefaultPageSettings.Landscape = False
                    m_CountPage = 1
                    .DocumentName = Application.ProductName
                    ' pdcList_Print is called for each page once Print starts.
                    AddHandler .PrintPage, AddressOf pdcList_Print
                End With

                Try
                    ' A Win32Exception from Print, such as when the printer cannot be reached,
                    ' goes only to debug output with its error code, and the user sees no message.
                    myPd1.Print()
                Catch ex As Win32Exception
                    Debug.WriteLine(ex.ErrorCode)
                End Try

            Else
                Dim myPD As New PrintDocument

                If strPrinterName <> "" Then myPD.PrinterSettings.PrinterName = strPrinterName


                With myPD
                    .DefaultPageSettings.Margins.Left = 10
                    .DefaultPageSettings.Margins.Right = 40
                    .DefaultPageSettings.Margins.Top = 40
                    .DefaultPageSettings.Margins.Bottom = 80
                    ' Uses the same margins as the list, but the graph keeps the printer's default
                    ' orientation.
                    AddHandler .PrintPage, AddressOf pdcGraph_Print
                End With

                '印刷
                Try
                    myPD.Print()
                Catch ex As Win32Exception
                    Debug.WriteLine(ex.ErrorCode)
                End Try
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strTmp = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try
    End Sub
#End Region

#Region "保存"
    ''' <summary>
    ''' List mode saves the log text using the separator from separater(), and graph mode saves a
    ''' bitmap of the graph. Cancelling either dialog saves nothing.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strTmp As String
        Try

            'リスト表示されていれば
            If rdoList.Checked = True Then
                Dim mstream As MemoryStream
                Dim sr As StreamReader
                Dim s As String
                Dim fs As FileStream
                Dim sw As StreamWriter

                Dim obj As New SaveFileDialog

                obj.FileName = "Sample.csv"
                obj.OverwritePrompt = True
                obj.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"

                If obj.ShowDialog() = DialogResult.Cancel Then Exit Sub

                'データリストの内容を取得
                mstream = MakeLogStream(separater())
                sr = New StreamReader(mstream)
                s = sr.ReadToEnd()
                sr.Close()

                fs = New FileStream(obj.FileName, FileMode.Create)
                ' Encoding.Default writes the text in the system's default code page.
                sw = New StreamWriter(fs, System.Text.Encoding.Default)
                sw.Write(s)
                sw.Close()
                'グラフ表示されていれば
            Else
                Dim obj As New SaveFileDialog
                Dim m_Image As Bitmap
                Dim g As Graphics

                obj.FileName = "Sample.bmp"
                obj.OverwritePrompt = True
                obj.Filter = "Bitmap files (*.bmp)|*.bmp|All files (*.*)|*.*"

                If obj.ShowDialog() = DialogResult.Cancel Then Exit Sub

                ' The graph is redrawn into an off-screen bitmap of the picture box's size, not
                ' captured from the screen. m_Graph's Graphics, Height and Width are pointed at
                ' the bitmap before DrawGraph(False).
                m_Image = New Bitmap(picLogGraph.Width, picLogGraph.Height)
                g = Graphics.FromImage(m_Image)
                g.Clear(picLogGraph.BackColor)

                m_Graph.Graphics = g
                m_Graph.Height = picLogGraph.Height
                m_Graph.Width = picLogGraph.Width
                DrawGraph(False)

                ' Saved in BMP format whatever file extension was chosen.
                m_Image.Save(obj.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                g.Dispose()
                m_Image.Dispose()
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strTmp = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try
    End Sub
#End Region

#Region "クリップボード"

    ''' <summary>
    ''' Splits the same way as saving: list mode copies tab-separated text, and graph mode copies a
    ''' freshly drawn bitmap. Passing True to SetDataObject keeps the data on the clipboard after
    ''' the application exits.
    ''' </summary>
    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Dim strTmp As String
        Try

            'ここでデータの振り分け（データリスト表示非表示）
            If rdoList.Checked = True Then
                Dim mstream As MemoryStream
                Dim sr As StreamReader
                Dim s As String

                'データリストの内容を取得
                mstream = MakeLogStream(vbTab)
                sr = New StreamReader(mstream)
                s = sr.ReadToEnd()
                sr.Close()

                Clipboard.SetDataObject(s, True)

            Else
                'グラフを画像として貼り付け
                Dim m_Image As Bitmap
                Dim g As Graphics


                ' Renders off-screen in the same way as saving, so the copied image matches the
                ' picture box's size and background color.
                m_Image = New Bitmap(picLogGraph.Width, picLogGraph.Height)
                g = Graphics.FromImage(m_Image)
                g.Clear(picLogGraph.BackColor)

                m_Graph.Graphics = g
                m_Graph.Height = picLogGraph.Height
                m_Graph.Width = picLogGraph.Width
                DrawGraph(False)

                Clipboard.SetDataObject(m_Image, True)
                g.Dispose()

            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strTmp = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try
    End Sub

#End Region

#Region "閉じる"
    ''' <summary>
    ''' Closes through the normal form close path, so FormClosing handlers still run.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        '実行終了
        Me.Close()
    End Sub
#End Region

#End Region

End Class
