' Code-behind helpers for a log viewer form: numeric formatting, binary/decimal string conversion,
' decoding fixed-width Shift_JIS text from byte buffers, dialog buttons that refresh the view, and
' tab- or delimiter-separated export of calibration and concentration-check history. For export,
' btnReportCSV_Click gets a target file and delimiter, and MakeStreamData reads the selected
' history tree node to choose the sections and title. It then calls prtCalLog and/or prtTestLog,
' and MakeStream builds a memory stream. That stream is wrapped in the form field m_SRforPrint
' before pdcCalTest_Csv is called. LoData separately opens a reader for one history record by
' sequence number.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Resources
Imports DockingPC2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Values mirror the tree view's image list indexes, so a node's ImageIndex identifies its
    ''' kind; MakeStreamData relies on this mapping.
    ''' </summary>
    Private Enum EnumDataImage As Integer
        '画像コレクションのインデックス番号に合わせる
        STATION = 0           '局
        USER = 1              'ユーザ
        YEARMONTH = 2         '年月
        INTERVAL = 3          'データ
        ALARM = 4             'アラームデータ
        CALIBRATION = 5       '校正
        TEST = 6              '濃度確認
        EVNT = 7              'イベント
        INTERVAL_GRAPH = 8    '経時グラフ
        ALARM_GRAPH = 9       'アラームグラフ
        LIST = 10              'グラフ一覧
        EVENTDATA = 11         '正常動作データ
        MEMO = 12                   '機器状態メモ
        NOTE = 13                   'ノート
        BARHOLE = 14        '非検出編集
        BARHOLE_G = 15         '非検出編集
        SNAPSHOT = 16
        SNAPSHOT_G = 17
        LEAKSNAP = 18
        LEAKSNAP_G = 19
        SETTING = 20
        DEVICE6000 = 21
        DEVICE6000CL = 22
        ALARMCHECK = 23
        DEVICE6000SM = 24
        DEVICECX5 = 25
        DEVICECX5CL = 26
        DEVICECX5SM = 27
        '検知管データ
        BENZENESNAP = 28
        BENZENESNAP_G = 29
    End Enum

    Private Structure PrintAttr
        Public Width As Single                                   ' 列の幅
        Public StrFormat As System.Drawing.StringFormat          ' 文字列のアライメント
        Public ColumnName As String                              'Print Columnetの表示
    End Structure

    '----- ログ情報のタイプを管理 -----
    Private Enum enumLogType As Integer
        ALARM = 1           'アラーム
        CALIBRATION = 2     '校正
        EVNT = 3            'イベント
        INTERVAL = 4        '測定データ
        MEMO = 5            'メモ
        TEST = 6            '濃度確認
        BARHOLE = 7         '非検出
        SNAPSHOT = 8      'NOx機は濃度確認をスナップショットに記録する
        LEAKSNAP = 9
        SETTING = 10
        ALARM_CHECK = 11
        CALIBRATION_SM = 12
        TEST_SM = 13
        ALARM_CHECK_SM = 14
        BENZENESNAP = 15
    End Enum

    Public Enum enumWhereFrom As Short
        DEVICE = 1
        MAIN = 0
        RESULT = 2
    End Enum


    ''' <summary>
    ''' コードで変換
    ''' </summary>
    ''' <param name="dat">変換する数値</param>
    ''' <param name="pnt">表示する桁数</param>
    Private Function frm(ByVal dat As Single, ByVal pnt As Integer) As String

        ' pnt selects the number of decimals, with rounding by Format, e.g. frm(3.14159, 2) gives
        ' "3.14"; any pnt outside 0..3, including negatives, falls back to whole numbers.
        Select Case pnt
            Case 0
                Return Format(dat, "#0")
            Case 1
                Return Format(dat, "#0.0")
            Case 2
                Return Format(dat, "#0.00")
            Case 3
                Return Format(dat, "#0.000")
            Case Else
                '桁数指定が無効の場合
                Return Format(dat, "#0")
        End Select

    End Function

    ''' <summary>
    ''' Builds the binary string by prepending each remainder, so the most significant bit ends up
    ''' first, e.g. 6 → "0", then 3 → "10", then 1 → "110"; zero or negative input skips the loop
    ''' and yields no digits.
    ''' </summary>
    Public Function Dec2Bin(ByVal hexNum As Integer) As String
        Dim srtFurikae As String = ""
        Dim strTmpNum As Integer
        strTmpNum = hexNum
        While (strTmpNum > 0)
            If (strTmpNum Mod 2 = 0) Then        '2で割った余り
                srtFurikae = "0" & srtFurikae
            Else
                srtFurikae = "1" & srtFurikae
            End If
            ' Int floors the Double quotient, which for positive values is plain halving.
            strTmpNum = Int(strTmpNum / 2)
        End While
        Return srtFurikae
    End Function

    ''' <summary>
    ''' Reads digits left to right, doubling the total and adding one for each "1", e.g. "110" → 1,
    ''' 3, 6; any character other than "1" counts as 0, and more than 31 significant bits overflows
    ''' Integer.
    ''' </summary>
    Public Function Bin2Dec(ByVal binStr As String) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim num As Integer = 0

        j = Len(binStr)
        For i = 1 To j
            num = num * 2
            If Mid(binStr, i, 1) = "1" Then
                num = num + 1
            End If
        Next

        Return num
    End Function

    ''' <summary>
    ''' Copies ln bytes starting at st and decodes them as Shift_JIS; st + ln must stay within vData
    ''' or indexing throws, and ln = 0 produces an empty array and no characters.
    ''' </summary>
    Public Function logStr(ByVal vData() As Byte, ByVal st As Integer, ByVal ln As Integer) As String

        Dim tmp(ln - 1) As Byte
        Dim i As Integer
        For i = st To (st + ln - 1)
            ' Comparing a Byte to Nothing tests for 0, so NUL padding in the record becomes ASCII
            ' spaces instead of control characters.
            If (vData(i) = Nothing) Then
                tmp(i - st) = 32        'Nullの場合はシングルバイト空白に
            Else
                tmp(i - st) = vData(i)
            End If
        Next
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetString(tmp, 0, ln)
    End Function

    '
    ' Mouse move control
    '
    Private Sub frmLog_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Any mouse movement over the form sets the global g_ConfirmExist flag.
        g_ConfirmExist = True
    End Sub

    Private Sub btnImport2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImport2.Click
        ' Import Sub
        Dim Youtu As New frmRead
        Youtu.ShowDialog()

        ' g_isCancel is read after the modal dialog closes; the view is reloaded through
        ' rdb_CheckedChanged only when it is False.
        If g_isCancel = False Then
            rdb_CheckedChanged(sender, e)
        End If

    End Sub
    Private Sub btnNetwork_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNetwork.Click
        'Execute Network Setting sub 
        Dim Frm As New frmNetwork
        Frm.ShowDialog()

        If g_isCancel = False Then
            rdb_CheckedChanged(sender, e)
        End If

    End Sub

    Private Sub btnReportCSV_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReportCSV.Click

        ' The tab default is replaced by mdlCalibrationStation.separater() before any output is
        ' written.
        Dim separater As String = vbTab ' タブ区切り
        Dim csvFileName As String = ""  ' CSVファイル名

        Dim msg As String               ' 例外情報

        Try
            '****************************
            '保存ファイル名の取得
            '****************************
            Dim sfdSave As New SaveFileDialog
            sfdSave.FileName = ""
            sfdSave.OverwritePrompt = True  '同じ名前のファイルが存在する場合に警告
            sfdSave.Filter = "comma separated (*.csv)|*.csv"

            'ダイアログを表示して取消の場合は処理をキャンセル
            If sfdSave.ShowDialog() = DialogResult.Cancel Then
                Exit Sub
            End If
            '保存ファイル名の取得
            csvFileName = sfdSave.FileName

            'デリミタの設定
            separater = mdlCalibrationStation.separater()

            '*****************************
            ' 印刷データの作成
            '*****************************
            Dim InStream As System.IO.MemoryStream = Nothing
            ' 印刷データの作成
            InStream = MakeStreamData(separater)
            'StreamReaderオブジェクトを作成してファイルを開く
            m_SRforPrint = New System.IO.StreamReader(InStream)
            ' CSV出力処理
            pdcCalTest_Csv(csvFileName, separater)

        Catch ex As Exception
            ' Any failure while building or writing the export is logged with its stack trace and
            ' reported with the generic Message000 text; nothing is rethrown.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    '----- 印刷データ作成 -----
    Private Function MakeStreamData(ByVal sp As String) As System.IO.MemoryStream

        Dim strHistNo As String = ""  '履歴名
        Dim bCal As Boolean
        Dim bTest As Boolean
        Dim sTitle As String = ""

        'タイトルの設定
        Select Case tvwHistory.SelectedNode.ImageIndex - 2
            ' Both sides of each case are offset by the same amount, so this matches ImageIndex
            ' directly; device nodes export both sections under the String510 title with no
            ' history name.
            Case EnumDataImage.DEVICE6000 - 2, EnumDataImage.DEVICECX5 - 2
                bCal = True
                bTest = True
                strHistNo = ""
                sTitle = g_ClsAppMessage.GetMessage("String510")
            ' A top-level year-month node exports both sections with a title; a nested one takes
            ' its sections from its parent's kind, and an unrecognised parent leaves both off. The
            ' node text becomes the history name.
            Case EnumDataImage.YEARMONTH - 2
                If tvwHistory.SelectedNode.Parent Is Nothing Then
                    bCal = True
                    bTest = True
                    sTitle = g_ClsAppMessage.GetMessage("String510")
                Else
                    ' Offset by 5 on both sides, so this again compares the parent's ImageIndex
                    ' with the enum value.
                    Select Case tvwHistory.SelectedNode.Parent.ImageIndex - 5
                        Case EnumDataImage.CALIBRATION - 5
                            bCal = True
                            bTest = False
                        Case EnumDataImage.TEST - 5
                            bCal = False
                            bTest = True
                        Case Else
                            bCal = False
                            bTest = False
                    End Select
                End If
                strHistNo = tvwHistory.SelectedNode.Text
            ' Calibration only, untitled; the history name comes from the parent only when that
            ' parent is a year-month node, else it stays empty.
            Case EnumDataImage.CALIBRATION - 2  '校正
                bCal = True
                bTest = False
                sTitle = ""
                strHistNo = ""

                If (Not tvwHistory.SelectedNode.Parent Is Nothing) Then
                    If (tvwHistory.SelectedNode.Parent.ImageIndex = EnumDataImage.YEARMONTH) Then
                        strHistNo = tvwHistory.SelectedNode.Parent.Text
                    End If
                End If

            Case EnumDataImage.TEST - 2 '濃度確認
                bCal = False
                bTest = True
                sTitle = ""
                strHistNo = ""
                If (Not tvwHistory.SelectedNode.Parent Is Nothing) Then
                    If (tvwHistory.SelectedNode.Parent.ImageIndex = EnumDataImage.YEARMONTH) Then
                        strHistNo = tvwHistory.SelectedNode.Parent.Text
                    End If
                End If

        End Select

        '印刷時点での校正／濃度確認の表示項目作成
        If bCal Then
            ' The display items must be prepared before MakeStream runs. Unmatched node kinds
            ' leave both flags False and the title empty.
            prtCalLog(strHistNo)
        End If
        If bTest Then
            prtTestLog(strHistNo)
        End If
        MakeStreamData = MakeStream(sp, sTitle, bCal, bTest)

    End Function

    '----- 年月選択時に詳細データを作成 -----
    Private Sub LoData(ByVal seqno As Integer, ByVal datType As Integer, _
                    ByRef logOleDB As OleDbCon, ByRef datReader As System.Data.Common.DbDataReader)

        ' Inner errors are logged and swallowed, so datReader keeps whatever the caller passed
        ' when the query fails or datType matches neither branch; the outer Finally is empty.
        Try
            Try
                Dim SQL As String
                SQL = ""

                '汎用データの変更なので文字列のままとする
                If datType = enumLogType.CALIBRATION Then
                    ' Selects, for six gases, the low-side flag, full scale, decimal places and
                    ' unit from the calibration history table for one SEQNO; seqno is an Integer,
                    ' so it is concatenated as a bare number.
                    SQL = "SELECT "
                    SQL = SQL & " CH.GAS1LOFLAG, CH.GAS2LOFLAG, CH.GAS3LOFLAG, CH.GAS4LOFLAG, CH.GAS5LOFLAG, CH.GAS6LOFLAG, "
                    SQL = SQL & " CH.GAS1FULL_L, CH.GAS2FULL_L, CH.GAS3FULL_L, CH.GAS4FULL_L, CH.GAS5FULL_L, CH.GAS6FULL_L, "

                    '単位は汎用データから取り込む
                    '桁数を汎用データから取り込む
                    SQL = SQL & " CH.GAS1POINT_L, CH.GAS2POINT_L, CH.GAS3POINT_L, CH.GAS4POINT_L, CH.GAS5POINT_L, CH.GAS6POINT_L, "

                    SQL = SQL & " CH.GAS1UNIT_L, CH.GAS2UNIT_L, CH.GAS3UNIT_L, CH.GAS4UNIT_L, CH.GAS5UNIT_L, CH.GAS6UNIT_L "

                    SQL = SQL & " FROM CHISTORY CH"

                    SQL = SQL & " WHERE CH.SEQNO = " & seqno

                    datReader = logOleDB.SelectSql(SQL)
                ElseIf datType = enumLogType.TEST Then
                    ' Same 24 columns as the calibration query, read from the BUMP table instead.
                    SQL = "SELECT "
                    SQL = SQL & " CH.GAS1LOFLAG, CH.GAS2LOFLAG, CH.GAS3LOFLAG, CH.GAS4LOFLAG, CH.GAS5LOFLAG, CH.GAS6LOFLAG, "
                    SQL = SQL & " CH.GAS1FULL_L, CH.GAS2FULL_L, CH.GAS3FULL_L, CH.GAS4FULL_L, CH.GAS5FULL_L, CH.GAS6FULL_L, "

                    '単位は汎用データから取り込む
                    '桁数を汎用データから取り込む
                    SQL = SQL & " CH.GAS1POINT_L, CH.GAS2POINT_L, CH.GAS3POINT_L, CH.GAS4POINT_L, CH.GAS5POINT_L, CH.GAS6POINT_L, "

                    SQL = SQL & " CH.GAS1UNIT_L, CH.GAS2UNIT_L, CH.GAS3UNIT_L, CH.GAS4UNIT_L, CH.GAS5UNIT_L, CH.GAS6UNIT_L "

                    SQL = SQL & " FROM BUMP CH"

                    SQL = SQL & " WHERE CH.SEQNO = " & seqno

                    datReader = logOleDB.SelectSql(SQL)
                End If
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            End Try
        Finally
        End Try

    End Sub
End Class
