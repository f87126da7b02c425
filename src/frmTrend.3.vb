' Sets up a form that shows one trend log as both a graph and a list, filling them from a database
' and a binary trend file. The Load handler first calls getData(True), which reads each sensor's
' ranges, units and captions from LOG_HEAD into m_Graph.PointDatas and records the log's folder in
' m_folder. Only after that can it build the .Das path and pass it to GetLogDataFile. When that
' call returns True, CopyLogDataFromGraphClsToListView turns the graph's sample arrays into list
' rows, so it runs only after the file load. m_LogType 0 selects the interval layout and any other
' value the alarm layout.
#Region " Imports "

Imports System.IO

#End Region

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region " Windows Form デザイナで生成されたコード "

#End Region

#Region " 宣言 "

#Region " Private Const "
#End Region

#End Region

    ''' <summary>
    ''' Runs the load sequence in order: styling, getData, the trend file, then the list and the
    ''' sensor check boxes. If m_folder is empty after getData, or the file step returns False, the
    ''' form is closed instead of being filled.
    ''' </summary>
    Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim GetInfoFromGasTheme As Boolean
        Dim FixSize As Size

        ' m_DoNotExec stays True while the controls below are filled in. It is cleared only in the
        ' success branch, after the list and check boxes are set but before the graph-unit radio
        ' buttons are checked.
        m_DoNotExec = True

        Cursor.Current = Cursors.WaitCursor

        'Set the minimum size allow to resize this form
        FixSize.Width = Me.Width
        FixSize.Height = Me.Height
        ' The size at load becomes the minimum, so the window can be enlarged but never shrunk
        ' below its initial size.
        Me.MinimumSize = FixSize

        Dim FileName As String
        Dim Path As String
        Dim LogFilePath As String
        Dim Digit As Integer

        ' Log type 0 gets the interval icon and every other value gets the alarm icon. The same
        ' test picks the title text and the event check boxes further down.
        If Me.m_LogType = 0 Then
            Me.Icon = New Icon(Application.StartupPath & "\bmp\Interval.ico")
        Else
            Me.Icon = New Icon(Application.StartupPath & "\bmp\Alarm.ico")
        End If

        Me.Font = mdlCalibrationStation.g_Setting.Font
        Me.lhdHeader.Font = mdlCalibrationStation.g_Setting.Font
        Me.btnPrint.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnPrint.gif")
        Me.btnSave.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnSave.gif")
        Me.btnClipBoard.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnClipBoard.gif")
        Me.btnHeader.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\LogHeader.gif")
        Me.btnLeftRight.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\LogPlacement1.gif")
        Me.btnRightLeft.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\LogPlacement2.gif")
        Me.btnUpDown.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\LogPlacement3.gif")
        Me.btnDownUp.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\LogPlacement4.gif")

        Me.btnRestore.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\LogGraphRestore.gif")
        Me.btnPrevious.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\LogGraphPrevious.gif")

        ' The list panel starts at half the shared panel's width. CInt rounds half to even, so a
        ' width of 801 gives 400.
        Me.pnlList.Width = CInt(Me.pnlListAndGraph.Width / 2)

        If Me.m_LogType = 0 Then
            FileName = mdlCalibrationStation.g_ClsAppMessage.GetMessage("String131")
        Else
            FileName = mdlCalibrationStation.g_ClsAppMessage.GetMessage("String132")
        End If

        '作成した日時をタイトルにする
        Me.Text = Me.m_LogModel & " " & FileName
        ' The title is made of the model, the log-kind text, the serial number and the sample date
        ' in general format ("G"), separated by single spaces.
        Me.Text = Me.Text & " " & Me.m_LogSerialNo & " " & Format(Me.m_LogSamDate, "G")

        'グラフ数値単位のデフォルト値設定
        Me.m_CurrentGraphUnitIR = -173

        ' Readings in the graph are kept multiplied by this factor. getData scales the Y bounds by
        ' it, and the list divides stored values back by it.
        Me.m_Graph.DataMagnification = DATABUFF

        'デフォルトグラフデータロード
        Call getData(True)

        ' getData sets m_folder from the FOLDERID column of the last LOG_HEAD row read, and clears
        ' it when it fails on this first load. An empty value skips the file step and so closes
        ' the form.
        If Me.m_folder <> "" Then
            LogFilePath = Me.lhdHeader.txtSerialNo.Text

            ' The path is the data file's main name plus "_Trend", then the header serial, the
            ' converted folder, and the sample ID with ".Das". ValideName turns characters such as
            ' \ / : * ? into "_", so a serial "AB/12" becomes the folder "AB_12".
            Path = mdlCalibrationStation.g_ClsStringHandler.GetMainFileName(mdlCalibrationStation.g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(LogFilePath)) & "\" & mdlCalibrationStation.g_ClsOther.SwitchRL(Me.m_folder) & "\" & modTrendFile.ValideName(Me.m_LogSamID) & ".Das"
            GetInfoFromGasTheme = Me.GetLogDataFile(Path)
        End If
        ' GetInfoFromGasTheme starts False, so a missing folder and a failed file load both end in
        ' Close.
        If GetInfoFromGasTheme = False Then
            Me.Close()
        Else
            Call CopyLogDataFromGraphClsToListView()

            Me.m_Graph.MarginLeft = 120
            Me.m_Graph.MarginRight = 120
            Me.m_Graph.MarginTop = 40
            Me.m_Graph.MarginBottom = 40
            Me.m_Graph.StrFormatYLabel.Alignment = System.Drawing.StringAlignment.Far

            'Sensor 1
            If Me.m_Graph.PointDatas.Count >= 1 And Me.m_Graph.PointDatas(0).Enable = True Then
                ' A sensor's check box is used only when the graph has that many sensors and the
                ' sensor is enabled. It then starts checked, with the sensor caption as its text.
                Me.chkData0.Enabled = True
                Me.chkData0.Checked = True
                Me.chkData0.Text = Me.m_Graph.PointDatas(0).Caption
                Me.chkData0.AutoSize = True
                Me.chkData0.Refresh()
            Else
                Me.chkData0.Visible = False
            End If

            'Sensor 2
            Me.chkData1.Left = Me.chkData0.Left + Me.chkData0.Width
            ' The boxes are chained left to right on chkData0's row, each starting at the previous
            ' box's Left plus Width. A box that is made invisible still adds its width to that
            ' sum.
            Me.chkData1.Top = Me.chkData0.Top

            If Me.m_Graph.PointDatas.Count >= 2 AndAlso Me.m_Graph.PointDatas(1).Enable = True Then
                Me.chkData1.Enabled = True
                Me.chkData1.Checked = True
                Me.chkData1.Text = Me.m_Graph.PointDatas(1).Caption
                Me.chkData1.AutoSize = True
            Else
                Me.chkData1.Visible = False
            End If

            'Sensor 3
            Me.chkData2.Left = Me.chkData1.Left + Me.chkData1.Width
            Me.chkData2.Top = Me.chkData0.Top

            If Me.m_Graph.PointDatas.Count >= 3 AndAlso Me.m_Graph.PointDatas(2).Enable = True Then
                Me.chkData2.Enabled = True
                Me.chkData2.Checked = True
                Me.chkData2.Text = Me.m_Graph.PointDatas(2).Caption
                Me.chkData2.AutoSize = True
            Else
                Me.chkData2.Visible = False
            End If

            'Sensor 4
            Me.chkData3.Left = Me.chkData2.Left + Me.chkData2.Width
            Me.chkData3.Top = Me.chkData0.Top

            If Me.m_Graph.PointDatas.Count >= 4 AndAlso Me.m_Graph.PointDatas(3).Enable = True Then
                Me.chkData3.Enabled = True
                Me.chkData3.Checked = True
                Me.chkData3.Text = Me.m_Graph.PointDatas(3).Caption
                Me.chkData3.AutoSize = True
            Else
                Me.chkData3.Visible = False
            End If

            'Sensor 5
            Me.chkData4.Left = Me.chkData3.Left + Me.chkData3.Width
            Me.chkData4.Top = Me.chkData0.Top

            If Me.m_Graph.PointDatas.Count >= 5 AndAlso Me.m_Graph.PointDatas(4).Enable = True Then
                Me.chkData4.Enabled = True
                Me.chkData4.Checked = True
                Me.chkData4.Text = Me.m_Graph.PointDatas(4).Caption
                Me.chkData4.AutoSize = True
            Else
                Me.chkData4.Visible = False
            End If

            'Sensor 6
            Me.chkData5.Left = Me.chkData4.Left + Me.chkData4.Width
            Me.chkData5.Top = Me.chkData0.Top

            If Me.m_Graph.PointDatas.Count >= 6 AndAlso Me.m_Graph.PointDatas(5).Enable = True Then
                Me.chkData5.Enabled = True
                Me.chkData5.Checked = True
                Me.chkData5.Text = Me.m_Graph.PointDatas(5).Caption
                Me.chkData5.AutoSize = True
            Else
                Me.chkData5.Visible = False
            End If

            ' Each existing sensor gets a fixed PosX: positive for sensors 1 to 3 and negative for
            ' sensors 4 to 6. The Count checks stop a graph with fewer sensors from indexing past
            ' its end.
            If Me.m_Graph.PointDatas.Count >= 1 Then Me.m_Graph.PointDatas(0).PosX = 35
            If Me.m_Graph.PointDatas.Count >= 2 Then Me.m_Graph.PointDatas(1).PosX = 70
            If Me.m_Graph.PointDatas.Count >= 3 Then Me.m_Graph.PointDatas(2).PosX = 115

            'Sensor 4
            If Me.m_Graph.PointDatas.Count >= 4 Then Me.m_Graph.PointDatas(3).PosX = -90

            'Sensor 5
            If Me.m_Graph.PointDatas.Count >= 5 Then Me.m_Graph.PointDatas(4).PosX = -45

            'Sensor 6
            If Me.m_Graph.PointDatas.Count >= 6 Then Me.m_Graph.PointDatas(5).PosX = -2

            ' The default, current and old X bounds all start at the first and last sample,
            ' DataX(0) and DataX(DataUBound), so the graph opens at the full span. The old cursor
            ' values restart at 0.
            Me.m_Graph.DefMinX = Me.m_Graph.DataX(0)
            Me.m_Graph.DefMaxX = Me.m_Graph.DataX(Me.m_Graph.DataUBound)
            Me.m_Graph.MinX = Me.m_Graph.DataX(0)
            Me.m_Graph.MaxX = Me.m_Graph.DataX(Me.m_Graph.DataUBound)

            Me.m_Graph.OldMinX = Me.m_Graph.DataX(0)
            Me.m_Graph.OldMaxX = Me.m_Graph.DataX(Me.m_Graph.DataUBound)
            Me.m_Graph.OldValX = 0
            Me.m_Graph.OldValY = 0

            Dim IRZeroExist As Boolean
            Dim CATExist As Boolean

            IRZeroExist = False
            CATExist = False
            ' IRZeroExist becomes True when any sensor has a FACTOR other than -101 and a
            ' non-empty UNIT_L that differs from UNIT_H. Without such a sensor, grpIR is hidden.
            For Digit = 0 To Me.m_Graph.PointDatas.Count - 1
                If Me.m_Graph.PointDatas(Digit).FACTOR <> -101 Then
                    If Me.m_Graph.PointDatas(Digit).UNIT_L <> "" AndAlso Me.m_Graph.PointDatas(Digit).UNIT_H <> Me.m_Graph.PointDatas(Digit).UNIT_L Then
                        IRZeroExist = True
                    End If
                End If
            Next

            If Not CATExist Then grpCAT.Visible = False
            If Not IRZeroExist Then grpIR.Visible = False

            ' The sample count shows the rows actually in the list. This can be fewer than the
            ' samples in the graph when chkOnlyEvent filters rows or empty interval rows are
            ' dropped.
            Me.lhdHeader.txtSampleCount.Text = Me.lvwLogList.Items.Count
            Me.lhdHeader.ContextMenu = Me.mnuHeader

            Me.m_DoNotExec = False

            'グラフの単位設定
            If Me.m_CurrentGraphUnit1st = -173 Then
                ' m_CurrentGraphUnit1st checks one of three radio buttons for -173, -174 or -175.
                ' Any other value leaves all three unchanged.
                Me.rdoCATGraph0.Checked = True
            ElseIf Me.m_CurrentGraphUnit1st = -174 Then
                Me.rdoCATGraph1.Checked = True
            ElseIf Me.m_CurrentGraphUnit1st = -175 Then
                Me.rdoCATGraph2.Checked = True
            End If

            ' chkOnlyEvent drives the row filter in CopyLogDataFromGraphClsToListView, so the
            ' event boxes are offered only for interval logs.
            If Me.m_LogType = 0 Then
                Me.chkOnlyEvent.Visible = True
                Me.chkEvent.Visible = True
            Else
                Me.chkOnlyEvent.Visible = False
                Me.chkEvent.Visible = False
                Me.lvwLogList.EnsureVisible(361)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the per-sensor settings for m_LogSamID from LOG_HEAD into m_Graph.PointDatas, one row
    ''' per sensor. With asNew True, a new PointData is added for each row. With False, the rows
    ''' overwrite entries 0, 1, ... in order, so the collection must already hold at least that
    ''' many. The model sets the sensor count: 6 for GX-6000 and 2 for CX-5. When no rows come back,
    ''' a message is shown and the form is closed.
    ''' </summary>
    Private Sub getData(ByVal asNew As Boolean)
        Dim SensorNumber As Integer
        Dim idx As Integer
        Dim Unit As String
        Dim Digit As Single
        Dim IntervalDigit As Single
        Dim FolderName As String
        Dim SerialNumber As String
        Dim MsgStr As String
        Dim Name As String

        Dim cnDAT As General.OleDbCon = Nothing
        Dim cnACCDB As General.OleDbCon = Nothing

        Dim drOut As System.Data.Common.DbDataReader

        Try
            ' idx counts rows read, starting at 1. So idx - 1 is the PointData index, and idx = 1
            ' after the loop means no rows were read.
            idx = 1
            Unit = ""
            FolderName = ""
            cnDAT = New General.OleDbCon(mdlCalibrationStation.g_Setting.DataLocation, "<db-password>", 1000, 10)


            If Me.m_LogModel = "GX-6000" Then
                SensorNumber = 6
            ElseIf Me.m_LogModel = "CX-5" Then
                SensorNumber = 2
            End If

            '-------------------------
            'データファイルから読み込み
            Name = ""
            Dim SensorINF As String
            SensorINF = ""

            ' Builds one SELECT per sensor over the same LOG_HEAD row, renaming the GASn columns
            ' to common names so UNION ALL can stack them. Name starts empty, so the first SELECT
            ' has no prefix and later ones get " UNION ALL ". The column order fixes the ordinals
            ' read below: 0 GASNO, 1 FULLSCALE, 2 SENSOR, 3 UNIT, 4 DIGIT, 5 FOLDERID, 6 SERIALNO,
            ' 7 RATIO, 8 LOFLAG, 9 FULL_L, 10 DESIT_L, 11 POINT_L, 12 UNIT_L, 13 CHANGE, 14
            ' FACTOR, 15 POINT, 16 ENABLE.
            For SampleNo As Integer = 1 To SensorNumber
                SensorINF = SensorINF & Name
                SensorINF = SensorINF & "SELECT " & SampleNo & " AS GASNO ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "FULL AS FULLSCALE ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "NAME AS SENSOR ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "UNIT AS UNIT ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "DESIT AS DIGIT ,"
                SensorINF = SensorINF & " FOLDERID ,"
                SensorINF = SensorINF & " SERIALNO ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "RATIO AS RATIO ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "LOFLAG AS LOFLAG ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "FULL_L AS FULL_L ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "DESIT_L AS DESIT_L ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "POINT_L AS POINT_L ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "UNIT_L AS UNIT_L ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "CHANGE AS CHANGE ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "FACTOR AS FACTOR ,"
                SensorINF = SensorINF & " GAS" & SampleNo & "POINT AS POINT, "
                SensorINF = SensorINF & " GAS" & SampleNo & "ENABLE AS ENABLE"
                SensorINF = SensorINF & " FROM LOG_HEAD"
                ' Single quotes in the sample ID are doubled so the ID stays one SQL string
                ' literal; for example, ab'c becomes ab''c.
                SensorINF = SensorINF & " WHERE [NAMES] = '" & Replace(Me.m_LogSamID, "'", "''") & "'"

                Name = " UNION ALL "
            Next SampleNo

            '複数センサーの場合の処理
            If SensorNumber > 1 Then
                ' ORDER BY GASNO sorts the stacked rows by sensor, so row n fills PointDatas(n -
                ' 1).
                SensorINF = SensorINF & " ORDER BY GASNO"
            End If

            ' m_folder is cleared before reading, so if no row comes back, Load sees an empty
            ' folder.
            Me.m_folder = ""
            drOut = cnDAT.SelectSql(SensorINF)

            While drOut.Read
                If asNew Then
                    Me.m_Graph.PointDatas.Add(New General.Graph.PointData)
                End If

                Digit = drOut.GetValue(1)
                Unit = drOut.GetValue(3)
                IntervalDigit = drOut.GetValue(4)
                Dim IntervalPoint As Integer

                IntervalPoint = drOut.GetValue(15)

                ' A sensor switches to its low-range columns (9 full scale, 12 unit, 10 digit, 11
                ' point) only when all of these hold: FACTOR is present and not -101, UNIT differs
                ' from UNIT_L, and m_CurrentGraphUnitIR is -173, the value Load sets before
                ' calling here. FULL_H, DIGIT_H, POINT_H and UNIT_H below always take the
                ' high-range columns.
                If drOut.GetValue(14) IsNot DBNull.Value AndAlso drOut.GetValue(14) <> -101 AndAlso drOut.GetValue(3) <> drOut.GetValue(12) Then
                    If Me.m_CurrentGraphUnitIR = -173 Then
                        Digit = drOut.GetValue(9)
                        Unit = drOut.GetValue(12)
                        IntervalDigit = drOut.GetValue(10)
                        IntervalPoint = drOut.GetValue(11)
                    End If
                End If

                Me.m_Graph.PointDatas(idx - 1).SensorNo = drOut.GetValue(0)
                ' The Y bounds are the full scale times the magnification, with the minimum
                ' one-thousandth of that below zero. For example, full scale 100 with a
                ' magnification of 10 gives -1 to 1000. The default, current and old bounds start
                ' equal.
                Me.m_Graph.PointDatas(idx - 1).DefMinY = -0.001 * Digit * Me.m_Graph.DataMagnification
                Me.m_Graph.PointDatas(idx - 1).DefMaxY = Digit * Me.m_Graph.DataMagnification
                Me.m_Graph.PointDatas(idx - 1).MinY = -0.001 * Digit * Me.m_Graph.DataMagnification
                Me.m_Graph.PointDatas(idx - 1).MaxY = Digit * Me.m_Graph.DataMagnification
                Me.m_Graph.PointDatas(idx - 1).OldMinY = -0.001 * Digit * Me.m_Graph.DataMagnification
                Me.m_Graph.PointDatas(idx - 1).OldMaxY = Digit * Me.m_Graph.DataMagnification

                Me.m_Graph.PointDatas(idx - 1).Caption = drOut.GetValue(2)

                Me.m_Graph.PointDatas(idx - 1).Unit = Unit
                Me.m_Graph.PointDatas(idx - 1).Digit = IntervalDigit

                ' FOLDERID and SERIALNO are read on every row, so m_folder ends up holding the
                ' last row's value.
                Me.m_folder = mdlCalibrationStation.g_ClsStringHandler.DBNull2NullStr(drOut.GetValue(5))
                SerialNumber = mdlCalibrationStation.g_ClsStringHandler.DBNull2NullStr(drOut.GetValue(6))

                Me.m_Graph.PointDatas(idx - 1).FullScale = Digit
                Me.m_Graph.PointDatas(idx - 1).Ratio = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(7))
                Me.m_Graph.PointDatas(idx - 1).LOFLAG = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(8))
                Me.m_Graph.PointDatas(idx - 1).FULL_L = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(9))
                Me.m_Graph.PointDatas(idx - 1).DIGIT_L = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(10))
                Me.m_Graph.PointDatas(idx - 1).POINT_L = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(11))
                Me.m_Graph.PointDatas(idx - 1).UNIT_L = mdlCalibrationStation.g_ClsStringHandler.DBNull2NullStr(drOut.GetValue(12))
                Me.m_Graph.PointDatas(idx - 1).CHANGE = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(13))
                ' RealFc computes FACTOR from the raw factor, the point count and the low-range
                ' point count, with DBNull read as zero.
                Me.m_Graph.PointDatas(idx - 1).FACTOR = mdlCalibrationStation.g_ClsOther.RealFc(mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(14)), mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(15)), mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(11)))
                Me.m_Graph.PointDatas(idx - 1).FULL_H = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(1))
                Me.m_Graph.PointDatas(idx - 1).DIGIT_H = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(4))
                Me.m_Graph.PointDatas(idx - 1).POINT_H = mdlCalibrationStation.g_ClsStringHandler.DBNull2Zero(drOut.GetValue(15))
                Me.m_Graph.PointDatas(idx - 1).UNIT_H = mdlCalibrationStation.g_ClsStringHandler.DBNull2NullStr(drOut.GetValue(3))
                Me.m_Graph.PointDatas(idx - 1).Point = IntervalPoint
                Me.m_Graph.PointDatas(idx - 1).Enable = CBool(drOut.GetValue(16))     'Modify 2009.12.28

                idx = idx + 1
            End While
            drOut.Close()

            ' When no row exists for this sample ID, the user gets Message035 and the form is
            ' closed.
            If idx = 1 Then '2008.02.14 データがない場合メッセージをポップにしてから終了
                MsgStr = mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message035")
                'ソフトのタイトルを表示値に変更!!
                MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
            End If
        Catch ex As Exception
            ' Errors are logged; on the first load the folder is cleared so Load closes the form.
            Call mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            If asNew Then Me.m_folder = ""

        Finally
            ' The connection is disconnected on every path, including after an error or the
            ' empty-result close.
            If Not cnDAT Is Nothing Then cnDAT.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch out of the graph's sample arrays. It adds columns for serial,
    ''' date and each enabled sensor, then one row per kept sample. Rows are numbered only as they
    ''' are kept, and a final sub-item holds the sample index IDX. In an alarm log, the row whose
    ''' date equals the header date is painted red and selected.
    ''' </summary>
    Private Sub CopyLogDataFromGraphClsToListView()
        Dim SensorCount As Integer
        Dim Serial As Integer
        Dim Digit As Integer
        Dim ColumeNumber As Integer
        Dim IDX As Integer
        Dim Data As Single
        Dim Item As ListViewItem
        Dim Result As String
        Dim SQL As String

        Dim Sensors As DockingPC2.General.Graph.PointDataCollection
        Dim SinceIRChange As Integer

        Dim cnDAT As DockingPC2.General.OleDbCon

        ' BeginUpdate holds repainting while columns and rows are rebuilt. EndUpdate below
        ' releases it before the red row is selected.
        Me.lvwLogList.BeginUpdate()

        Me.lvwLogList.Columns.Clear()
        Me.lvwLogList.Items.Clear()

        ' For any model other than GX-6000 or CX-5, SensorCount stays 0, and only the serial and
        ' date columns are built.
        If Me.m_LogModel = "GX-6000" Then
            SensorCount = 6
        ElseIf Me.m_LogModel = "CX-5" Then
            SensorCount = 2
        End If

        Me.lvwLogList.Columns.Add(mdlCalibrationStation.g_ClsAppMessage.GetMessage("String121"), 40, HorizontalAlignment.Right)
        Me.lvwLogList.Columns.Add(mdlCalibrationStation.g_ClsAppMessage.GetMessage("String122"), 160, HorizontalAlignment.Left)

        For Digit = 1 To SensorCount
            If Me.m_Graph.PointDatas(Digit - 1).Enable Then
                ' The header shows the caption followed by the high-range full scale and unit in
                ' brackets. The full scale is formatted by GasValueFormat using the high-range
                ' point count.
                Me.lvwLogList.Columns.Add(Me.m_Graph.PointDatas(Digit - 1).Caption & "(" & Format(Me.m_Graph.PointDatas(Digit - 1).FULL_H, mdlCalibrationStation.g_ClsOther.GasValueFormat(CInt(Me.m_Graph.PointDatas(Digit - 1).POINT_H))) & Me.m_Graph.PointDatas(Digit - 1).UNIT_H & ")", 80, HorizontalAlignment.Center)
            End If
        Next Digit

        cnDAT = Nothing

        Try
            ' The connection is only used for cells whose value is -182, which look up their text
            ' by sequence number.
            cnDAT = New DockingPC2.General.OleDbCon(mdlCalibrationStation.g_Setting.DataLocation, "<db-password>", 1000, 10)

            Sensors = Me.m_Graph.PointDatas
            Serial = 1
            ColumeNumber = -1
            Result = ""
            SinceIRChange = 0

            For IDX = 0 To Me.m_Graph.DataUBound
                ' With chkOnlyEvent checked, samples whose DataType is 0 are skipped entirely. All
                ' other samples go on to the checks below.
                If Not (Me.chkOnlyEvent.Checked And Me.m_Graph.DataType(IDX) = 0) Then
                    Item = Me.lvwLogList.Items.Add(Serial)
                    Item.SubItems.Add(Format$(Me.m_Graph.DataDate(IDX), "G"))

                    ' In an alarm log, the sample whose date equals the header date is marked.
                    ' Alarm-log rows are never removed below, so Serial - 1 is that row's item
                    ' index; for example, the third row gives 2.
                    If (Me.m_LogType = 1 AndAlso Me.m_Graph.DataDate(IDX) = CDate(Me.lhdHeader.txtDateTime.Text)) Then
                        Item.BackColor = Color.Red
                        ColumeNumber = Serial - 1
                    End If

                    For Digit = 1 To SensorCount
                        If Sensors(Digit - 1).Enable Then
                            Data = Sensors(Digit - 1).DataY(IDX)

                            ' The values -121, -118 and -101 are kept as they are. Any other value
                            ' is divided by the magnification, so 2500 with a magnification of 10
                            ' becomes 250.
                            If Sensors(Digit - 1).DataY(IDX) = -121 Then                            'IRからの経過時間
                            ElseIf Sensors(Digit - 1).DataY(IDX) = -118 Then
                            ElseIf Sensors(Digit - 1).DataY(IDX) = -101 Then
                            Else
                                Data = Sensors(Digit - 1).DataY(IDX) / (Me.m_Graph.DataMagnification)
                            End If

                            If Me.m_LogType = 0 Then
                                ' Per-cell colors only show when UseItemStyleForSubItems is False.
                                ' So the EventColor set below is visible in interval logs, while
                                ' alarm-log rows keep their row-wide color.
                                Item.UseItemStyleForSubItems = False
                            End If


                            Dim NotDevEnv As Boolean
                            Dim MinusSensorEnv As Boolean
                            NotDevEnv = False
                            MinusSensorEnv = False
                            ' Select Case takes the first matching case, so -137 never sets
                            ' MinusSensorEnv even though it is below -101. Outside the development
                            ' environment, -137 therefore falls to the "-----" branch. Any other
                            ' value below -101 is shown.
                            Select Case Data
                                Case -137
                                    If Not mdlCalibrationStation.g_DevEnv Then NotDevEnv = True
                                Case Is < -101
                                    MinusSensorEnv = True
                            End Select

                            ' Samples with DataType 0 use the original reading DataY_org,
                            ' formatted by RangeFormat with both ranges, their units and the
                            ' sample's low-range flag. The scaled Data above is not used for them.
                            If Me.m_Graph.DataType(IDX) = 0 Then
                                Data = Sensors(Digit - 1).DataY_org(IDX)
                                Result = mdlCalibrationStation.g_ClsOther.RangeFormat(Data, CInt(Sensors(Digit - 1).POINT_H), Sensors(Digit - 1).FULL_H, CInt(Sensors(Digit - 1).POINT_L), Sensors(Digit - 1).FULL_L, Sensors(Digit - 1).DataLo(IDX) = True, Sensors(Digit - 1).UNIT_H, Sensors(Digit - 1).UNIT_L, "")
                                Item.SubItems.Add(Result)
                            Else
                                If Data = -1 Then
                                    Item.SubItems.Add("-----")
                                ElseIf Not NotDevEnv Or MinusSensorEnv Then
                                    Dim s As System.Windows.Forms.ListViewItem.ListViewSubItem

                                    ' A -182 cell shows "S ID Change:" followed by the COMMONDATA
                                    ' of the INTERVAL_EVENT row with this sample's SEQNO. The
                                    ' reader is closed before the next cell.
                                    If Data = -182 Then
                                        Dim DR As System.Data.Common.DbDataReader

                                        SQL = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                        SQL = SQL & " WHERE SEQNO = " & Me.m_Graph.DataSEQNO(IDX)
                                        DR = cnDAT.SelectSql(SQL)
                                        DR.Read()
                                        Result = "S ID Change:" & DR.GetValue(0)
                                        DR.Close()
                                    Else
                                        Result = mdlCalibrationStation.g_ClsOther.GasValueAtFormat(Data, 0)
                                    End If

                                    s = Item.SubItems.Add(Result)

                                    ' The cell color comes from EventColor, with the value rounded
                                    ' to an integer by CInt.
                                    s.BackColor = mdlCalibrationStation.g_ClsOther.EventColor(CInt(Data))
                                Else
                                    Item.SubItems.Add("-----")
                                End If
                            End If
                        Else
                            '選択されていないセンサー：何もせず無視する
                        End If
                    Next Digit

                    Dim ZeroCount As Integer
                    ZeroCount = 0
                    ' Counts the sensor cells reading "-----", starting after the serial and date
                    ' sub-items at indexes 0 and 1.
                    For Digit = 2 To Item.SubItems.Count - 1
                        If Item.SubItems.Item(Digit).Text = "-----" Then
                            ZeroCount = ZeroCount + 1
                        End If
                    Next

                    '12項目の場合はリストビューにアイテムを追加しない(センサー1～6まで全て'-----')
                    If Me.m_LogType = 0 And ZeroCount = (Item.SubItems.Count - 2) Then
                        ' An interval row whose sensor cells are all "-----" is dropped, and
                        ' Serial is not advanced. With no enabled sensor, both counts are 0, so
                        ' every interval row is dropped.
                        Me.lvwLogList.Items.Remove(Item)
                    Else
                        ' The sample index goes in a sub-item past the last column. It records the
                        ' row's position in the graph arrays, which differs from Serial once rows
                        ' are skipped.
                        Item.SubItems.Add(CStr(IDX))
                        Serial = Serial + 1
                    End If
                End If
            Next IDX

            Me.lvwLogList.Scrollable = True

            Dim i As Integer

            For i = 0 To Me.lvwLogList.Columns.Count - 1
                ' -2 is the ListView auto-size value, so the widths follow the text instead of the
                ' fixed widths given above.
                Me.lvwLogList.Columns.Item(i).Width = -2
            Next

            Me.lvwLogList.EndUpdate()

            ' ColumeNumber stays -1 unless an alarm-log row matched the header date, so interval
            ' logs get no selection.
            If ColumeNumber > -1 Then
                Me.lvwLogList.Items(ColumeNumber).Selected = True
            End If
        Finally
            ' Disconnect runs even when building the list throws.
            If Not cnDAT Is Nothing Then cnDAT.Disconnect()
        End Try
    End Sub

End Class
