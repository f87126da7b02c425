' Handles keyboard and mouse input for a change-history window that shows a tree and a list, and
' turns a received hex change mask into readable change entries. F5 rebuilds the tree through
' RefreshHistoryTree while m_DoNotExec is held True, and Alt+D on either view runs the matching
' delete menu handler. Right-clicks record the node or item under the pointer in
' m_lastClickTreeNode and m_lastClickListItem, so later context-menu actions work on what was
' clicked. SerialNo and whereFrom store values for the caller in m_SerialNo and m_whereFrom.
Option Strict Off
Option Explicit On
Imports JRO
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    Private Sub frmHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then
            ' m_DoNotExec is set only for the length of the RefreshHistoryTree call and is cleared
            ' straight after it returns.
            m_DoNotExec = True
            '最新のレコードセットに置き換える
            Call RefreshHistoryTree()
            m_DoNotExec = False
        End If
    End Sub

    Private Sub tvwHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwHistory.KeyDown
        ' The = comparison binds tighter than And, so this reads as Alt held and D pressed; other
        ' Alt combinations fall through.
        If e.Alt And e.KeyCode = Keys.D Then
            ' Passes Nothing for sender and event arguments, so the shortcut runs the same handler
            ' as the tree's delete menu item.
            mniDeleteTree_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub lvwHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwHistory.KeyDown
        If e.Alt And e.KeyCode = Keys.D Then
            ' Same shortcut as on the tree, routed to the list's delete handler.
            mniDeleteList_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tvwHistory_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwHistory.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' GetNodeAt returns Nothing when the click lands on empty space, and the field then
            ' keeps that Nothing.
            m_lastClickTreeNode = tvwHistory.GetNodeAt(e.X, e.Y)
            If m_lastClickTreeNode IsNot Nothing Then
                ' The tree does not select a node on right-click by itself, so this makes the
                ' highlighted node match the one stored for the context menu.
                tvwHistory.SelectedNode = m_lastClickTreeNode 'Select the node.
            End If
        End If
    End Sub

    Private Sub lvwHistory_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwHistory.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' Unlike the tree handler, this does not change the list selection, and it stores
            ' Nothing when no item is under the pointer.
            m_lastClickListItem = Me.lvwHistory.GetItemAt(e.X, e.Y)
        End If
    End Sub

    ''' <summary>リクエスト時のシリアル番号</summary>
    Public Property SerialNo() As String
        Get
            Return m_SerialNo
        End Get
        Set(ByVal Value As String)
            m_SerialNo = Value
        End Set
    End Property

    ''' <summary>呼び出し元画面</summary>
    Public Property whereFrom() As enumWhereFrom
        Get
            Return m_whereFrom
        End Get
        Set(ByVal Value As enumWhereFrom)
            m_whereFrom = Value
        End Set
    End Property

    ''' <summary>受信データの内容から必要なものをセレクトする</summary>
    Public Sub getChangeData(ByVal dat As String, ByRef chgDat() As String, ByRef cnt As Integer)
        ' indx stays 0, so each data(indx + n) below reads data(n).
        Dim indx As Integer
        ' Only indices 8 to 15 are filled and read; they hold the eight mask bytes.
        Dim data(63) As Byte

        indx = 0
        ' Each pair of hex digits in dat becomes one byte, first pair into data(8). A pair that is
        ' not valid hex makes the CInt conversion raise an exception, so dat needs at least 16 hex
        ' characters.
        data(8) = CInt("&H" & Mid(dat, 1, 2))
        data(9) = CInt("&H" & Mid(dat, 3, 2))
        data(10) = CInt("&H" & Mid(dat, 5, 2))
        data(11) = CInt("&H" & Mid(dat, 7, 2))
        data(12) = CInt("&H" & Mid(dat, 9, 2))
        data(13) = CInt("&H" & Mid(dat, 11, 2))
        data(14) = CInt("&H" & Mid(dat, 13, 2))
        data(15) = CInt("&H" & Mid(dat, 15, 2))

        ' 64 slots, one for each of the 8 bytes times 8 bits, so even an all-set mask cannot
        ' overflow the array.
        ReDim chgDat(63)
        cnt = 0

        'ここ、もし書き込み処理順が変わったりしたら変更要
        If data(indx + 8) And &H1 Then chgDat(cnt) = "★GAS1ガスコンボ" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 8) And &H2 Then chgDat(cnt) = "GAS1 ガス名10文字" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 8) And &H4 Then chgDat(cnt) = "GAS1 フルスケール値" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 8) And &H8 Then chgDat(cnt) = "GAS1 デジット" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 8) And &H10 Then chgDat(cnt) = "GAS1 単位・小数点位置" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 8) And &H20 Then chgDat(cnt) = "GAS1 1st警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 8) And &H40 Then chgDat(cnt) = "GAS1 2nd警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 8) And &H80 Then chgDat(cnt) = "GAS1 STEL警報点" & vbTab & "変更" : cnt = cnt + 1

        ' Bits 0 to 3 of the second byte finish the GAS1 fields, and bit 4 starts the GAS2 fields.
        If data(indx + 9) And &H1 Then chgDat(cnt) = "GAS1 TWA警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 9) And &H2 Then chgDat(cnt) = "GAS1 OVER警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 9) And &H4 Then chgDat(cnt) = "GAS1 CAL濃度" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 9) And &H8 Then chgDat(cnt) = "GAS1 センサ使用開始日" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 9) And &H10 Then chgDat(cnt) = "★GAS2ガスコンボ" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 9) And &H20 Then chgDat(cnt) = "GAS2 ガス名10文字" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 9) And &H40 Then chgDat(cnt) = "GAS2 フルスケール値" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 9) And &H80 Then chgDat(cnt) = "GAS2 デジット" & vbTab & "変更" : cnt = cnt + 1

        If data(indx + 10) And &H1 Then chgDat(cnt) = "GAS2 単位・小数点位置" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 10) And &H2 Then chgDat(cnt) = "GAS2 1st警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 10) And &H4 Then chgDat(cnt) = "GAS2 2nd警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 10) And &H8 Then chgDat(cnt) = "GAS2 STEL警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 10) And &H10 Then chgDat(cnt) = "GAS2 TWA警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 10) And &H20 Then chgDat(cnt) = "GAS2 OVER警報点" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 10) And &H40 Then chgDat(cnt) = "GAS2 CAL濃度" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 10) And &H80 Then chgDat(cnt) = "GAS2 センサ使用開始日" & vbTab & "変更" : cnt = cnt + 1

        ' From this byte on, the bits cover settings for the whole device rather than a single gas
        ' channel.
        If data(indx + 11) And &H1 Then chgDat(cnt) = "仕様書番号" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 11) And &H2 Then chgDat(cnt) = "インターバル周期" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 11) And &H4 Then chgDat(cnt) = "ロガオーバライト設定" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 11) And &H8 Then chgDat(cnt) = "振動モータ" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 11) And &H10 Then chgDat(cnt) = "TWA / 積算" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 11) And &H20 Then chgDat(cnt) = "1st警報動作" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 11) And &H40 Then chgDat(cnt) = "2nd警報動作" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 11) And &H80 Then chgDat(cnt) = "警報自動停止時間" & vbTab & "変更" : cnt = cnt + 1

        If data(indx + 12) And &H1 Then chgDat(cnt) = "警報リセット時間" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 12) And &H2 Then chgDat(cnt) = "OXY 警報パターン" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 12) And &H4 Then chgDat(cnt) = "バックライト時間" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 12) And &H8 Then chgDat(cnt) = "オートゼロON/OFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 12) And &H10 Then chgDat(cnt) = "Air校正ON/OFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 12) And &H20 Then chgDat(cnt) = "校正期限設定値(日)" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 12) And &H40 Then chgDat(cnt) = "校正期限の表示ONOFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 12) And &H80 Then chgDat(cnt) = "校正期限ﾁｪｯｸ方法" & vbTab & "変更" : cnt = cnt + 1

        If data(indx + 13) And &H1 Then chgDat(cnt) = "バンプ期限設定値(日)" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 13) And &H2 Then chgDat(cnt) = "バンプ期限ON/OFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 13) And &H4 Then chgDat(cnt) = "バンプ期限切れ動作" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 13) And &H8 Then chgDat(cnt) = "BUMP機能ON/OFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 13) And &H10 Then chgDat(cnt) = "バンプ失敗後校正" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 13) And &H20 Then chgDat(cnt) = "BUMP/A-CAL失敗後動作" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 13) And &H40 Then chgDat(cnt) = "バンプ許容差％" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 13) And &H80 Then chgDat(cnt) = "バンプ時間秒" & vbTab & "変更" : cnt = cnt + 1

        If data(indx + 14) And &H1 Then chgDat(cnt) = "バンプ失敗後の校正秒" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 14) And &H2 Then chgDat(cnt) = "スパン余力値表示" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 14) And &H4 Then chgDat(cnt) = "自動校正時間 E-CAL" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 14) And &H8 Then chgDat(cnt) = "国内･輸出" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 14) And &H10 Then chgDat(cnt) = "パスワードON/OFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 14) And &H20 Then chgDat(cnt) = "保護パスワードON/OFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 14) And &H40 Then chgDat(cnt) = "パスワード番号" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 14) And &H80 Then chgDat(cnt) = "H2S用暖気時間表示(未使用)" & vbTab & "変更" : cnt = cnt + 1

        If data(indx + 15) And &H1 Then chgDat(cnt) = "H2S用暖気時間(未使用)" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 15) And &H2 Then chgDat(cnt) = "自動校正時間ONOFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 15) And &H4 Then chgDat(cnt) = "ユーザーパスワードON/OFF" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 15) And &H8 Then chgDat(cnt) = "ユーザーパスワード" & vbTab & "変更" : cnt = cnt + 1
        If data(indx + 15) And &H10 Then chgDat(cnt) = "お知らせ機能ONOFF" & vbTab & "変更" : cnt = cnt + 1
        ' This bit still adds an entry even though its label marks it as empty.
        If data(indx + 15) And &H20 Then chgDat(cnt) = "（空）" & vbTab & "変更" : cnt = cnt + 1
        ' The top two bits of the last byte record actions that were run, so their entries say 実行
        ' instead of 変更.
        If data(indx + 15) And &H40 Then chgDat(cnt) = "時計設定" & vbTab & "実行" : cnt = cnt + 1
        If data(indx + 15) And &H80 Then chgDat(cnt) = "デフォルト" & vbTab & "実行" : cnt = cnt + 1

        ' After the trim, the upper bound equals cnt, so entries are at 0 to cnt-1 and index cnt
        ' is left unset. Callers should loop on cnt, not on the array length.
        If cnt > 0 Then
            ReDim Preserve chgDat(cnt)
        Else
            ' With no bits set, the result is a one-element array holding nothing, and cnt is 0.
            ReDim chgDat(0)
        End If
    End Sub

End Class
