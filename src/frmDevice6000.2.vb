' Builds the detail window for one stored instrument, identified by m_ID. On load it reads six
' sensor ports from the PORT table into the dgvSensor grid, reads user/station data from
' TABLE_DATA, and then refreshes the rest of the form. SensorSetup must define the grid's 28
' columns before any row is added. Ports fill rows 0–5. Rows 6 and 7 are extra rows for ports 5
' and 6, and the code reaches every row by its position. Closing asks for confirmation whenever
' either modify flag is set.
Imports System.ComponentModel

Partial Public Class frmDevice6000
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These designer controls are re-added to tabInstrument in a fixed order on load, so the tab
    ''' order comes from code and not from the designer.
    ''' </summary>
    Friend WithEvents tabInstrument As System.Windows.Forms.TabControl
    Friend WithEvents tpgSensorSetting As System.Windows.Forms.TabPage
    Friend WithEvents tpgParameterSetting As System.Windows.Forms.TabPage
    Friend WithEvents btnViewLogs As System.Windows.Forms.Button
    Friend WithEvents txtHeaderSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents tpgStationUser As System.Windows.Forms.TabPage

    ''' <summary>
    ''' Key of the instrument record. Both database queries concatenate it directly into their WHERE
    ''' clauses.
    ''' </summary>
    Private m_ID As Integer
    ''' <summary>
    ''' Together with m_IsModifyComment, this decides whether closing the form asks before
    ''' discarding changes.
    ''' </summary>
    Private m_IsModify As Boolean
    Private m_IsModifyComment As Boolean
    ''' <summary>
    ''' Stays False while the grid and pages are being filled, and becomes True only at the end of
    ''' the Load handler.
    ''' </summary>
    Private m_DoneFormLoad As Boolean         ' A flag for indicating that form load has done or not

    ''' <summary>
    ''' Exposes the record key that this form reads its data with.
    ''' </summary>
    Public ReadOnly Property Id() As Integer
        Get
            Return m_ID
        End Get
    End Property

    ''' <summary>
    ''' Load sequence: fix the minimum size, order the tabs, fill the sensor grid, read station/user
    ''' data, refresh the device view, then adjust the grid and caption.
    ''' </summary>
    Private Sub frmInstrumentSummary_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_DoneFormLoad = False

        Cursor.Current = Cursors.WaitCursor

        ' The minimum size is taken from the size the form has when it opens, so the user can
        ' enlarge the window but never shrink it below the initial layout.
        Dim NewSize As Size
        NewSize.Width = Me.Width
        NewSize.Height = Me.Height
        Me.MinimumSize = NewSize
        Me.Font = g_Setting.Font


        btnViewLogs.Image = New Bitmap(Application.StartupPath & "\bmp\MainLog.gif")

        ' The pages are cleared and re-added so they appear as Parameter, Sensor, then
        ' Station/User, whatever the designer order is.
        tabInstrument.TabPages.Clear()
        tabInstrument.TabPages.Add(tpgParameterSetting)
        tabInstrument.TabPages.Add(tpgSensorSetting)
        tabInstrument.TabPages.Add(tpgStationUser)


        ' initSensor has to run first, because it creates the grid columns that the column-14 and
        ' current-cell steps below depend on.
        initSensor()
        initTableData()
        RefreshDevice()

        ' Column 14 is Last Bump test. The ColumnCount guard keeps this step from failing when
        ' initSensor stopped before creating the columns.
        If Not chkBumpFunction.Checked AndAlso dgvSensor.ColumnCount > 14 Then
            dgvSensor.Columns(14).Visible = False
        End If

        ' Selects the Warning cell of the first port row, if the grid has rows and columns.
        If dgvSensor.RowCount > 0 AndAlso dgvSensor.ColumnCount > 1 Then
            dgvSensor.CurrentCell = dgvSensor.Item(1, 0)
        End If

        Me.Icon = New Icon(Application.StartupPath & "\bmp\GX-6000.ico")
        ' The caption takes whatever text the serial number box holds once all the loading calls
        ' have finished.
        Me.Text = txtHeaderSerialNo.Text

        Cursor.Current = Cursors.Default
        ' Marks the end of loading.
        m_DoneFormLoad = True
    End Sub

    ''' <summary>
    ''' OK lets the close go ahead and drops the changes. Cancel sets e.Cancel so the form stays
    ''' open.
    ''' </summary>
    Private Sub frmDevice_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Dim sMsg As String
        Dim vbret As DialogResult

        If (m_IsModify = True Or m_IsModifyComment = True) Then
            sMsg = g_ClsAppMessage.GetMessage("Message056")
            vbret = MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If vbret = DialogResult.Cancel Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the USER and STATION columns of the TABLE_DATA row for m_ID and hands them to
    ''' initStationUser. Any exception is logged with its stack trace and reported with a generic
    ''' message, and the connection is always released in Finally.
    ''' </summary>
    Private Sub initTableData()
        Dim strSql As String
        Dim dr As System.Data.Common.DbDataReader
        Dim Con As General.OleDbCon = Nothing
        Dim sMsg As String
        Dim sName As String
        Dim sSerialNumber As String

        Try
            Con = New General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            strSql = "SELECT "
            strSql = strSql & "[USER],"
            strSql = strSql & "STATION"
            strSql = strSql & " FROM TABLE_DATA"
            strSql = strSql & " WHERE "
            strSql = strSql & " ID = " & m_ID

            dr = Con.SelectSql(strSql)
            ' Read is called before HasRows is checked, so when no row matches, the method returns
            ' without filling the station/user page.
            dr.Read()


            If (dr.HasRows = False) Then
                Return
            End If
            ' Returns early when the first four characters of the USER value are "1", a tab, then
            ' "-1".
            If (Mid(dr.GetValue(0), 1, 4) = "1" & vbTab & "-1") Then
                Return
            End If

            ' The USER value goes into sSerialNumber and STATION into sName. They are passed in
            ' the order station, then user.
            sSerialNumber = dr.GetValue(0)
            sName = dr.GetValue(1)
            dr.Close()

            initStationUser(sName, sSerialNumber)

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            sMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            If Not Con Is Nothing Then
                Con.Disconnect()
                Con = Nothing
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Reads one PORT row holding 28 fields for each of 6 ports and turns each port into a 28-cell
    ''' grid row. It then appends two extra rows for ports 5 and 6 and greys or locks fixed cells.
    ''' Errors are logged and shown, and the connection is closed in Finally.
    ''' </summary>
    Private Sub initSensor()
        Dim dr As System.Data.Common.DbDataReader
        Dim Con As General.OleDbCon = Nothing
        Dim strSql, sMsg As String
        Dim intIndex, intPortIndex As Integer
        Dim itemList() As String
        Dim firstRowZero As Integer
        Dim secondRowZero As Integer
        Dim thirdRowZero As Integer
        Dim fourthRowZero As Integer
        Dim tempString As String
        Dim unit As String
        Dim newUnit As String
        Dim endPosition As Integer
        Dim afterPart As String

        Dim indx As Integer
        Dim endColumn As Integer
        Dim column As Integer
        Dim row As Integer

        Try
            Con = New General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)

            strSql = "SELECT "
            ' Field order per port: 0 GASNAME through 16 CHANNEL_MAP, then 17 FULL_SCALE_l through
            ' 25 AUTO_CALisL, 26 FACTOR, and 27 the life-warning value. Port p starts at field
            ' p*28. For example, port index 1 uses fields 28–55, with POINT at 30.
            For intIndex = 1 To 6
                strSql = strSql & "GASNAME" & intIndex & ","
                strSql = strSql & "FULL_SCALE" & intIndex & ","
                strSql = strSql & "POINT" & intIndex & ","
                strSql = strSql & "DIGIT" & intIndex & ","
                strSql = strSql & "UNIT" & intIndex & ","
                strSql = strSql & "WARNING" & intIndex & ","
                strSql = strSql & "ALARM" & intIndex & ","
                strSql = strSql & "STEL" & intIndex & ","
                strSql = strSql & "TWA" & intIndex & ","
                strSql = strSql & "AUTO_CAL" & intIndex & ","
                strSql = strSql & "CAL_DATE" & intIndex & ","
                strSql = strSql & "SENSOR_TYPE" & intIndex & ","
                strSql = strSql & "BUMP_DATE" & intIndex & ","
                strSql = strSql & "ZERO_FOLLOWER" & intIndex & ","
                strSql = strSql & "ZERO_SUPPRESS" & intIndex & ","
                strSql = strSql & "STARTDATE" & intIndex & ","
                strSql = strSql & "CHANNEL_MAP" & intIndex & ","

                'Keep the last length/stel/twa for bump
                strSql = strSql & "FULL_SCALE" & intIndex & "_l,"
                strSql = strSql & "POINT" & intIndex & "_l ,"
                strSql = strSql & "DIGIT" & intIndex & "_l ,"
                strSql = strSql & "UNIT" & intIndex & "_l ,"
                strSql = strSql & "WARNING" & intIndex & "isL ,"
                strSql = strSql & "ALARM" & intIndex & "isL ,"
                strSql = strSql & "STEL" & intIndex & "isL ,"
                strSql = strSql & "TWA" & intIndex & "isL ,"
                strSql = strSql & "AUTO_CAL" & intIndex & "isL,"
                strSql = strSql & "FACTOR" & intIndex & ","
                strSql = strSql & "GAS" & intIndex & "LIFEWARNING"

                ' Adds a comma after every port's field list except the sixth, so the select list
                ' has no trailing comma.
                strSql = strSql & IIf(intIndex = 6, "", ",")
            Next
            strSql = strSql & " FROM PORT"
            strSql = strSql & "  WHERE ID = " & m_ID

            dr = Con.SelectSql(strSql)
            dr.Read()

            ' The columns must exist before itemList is sized from the column count and before
            ' rows are added.
            Call SensorSetup()

            Const cPortNum = 6
            Const cFieldsPerPort = 28

            ReDim itemList(dgvSensor.Columns.Count - 1)
            For intPortIndex = 0 To cPortNum - 1

                ' A port whose gas name is "---" is shown as "---(---)" with no formatted range or
                ' flag.
                If (dr.GetValue(intPortIndex * cFieldsPerPort) = "---") Then
                    itemList(0) = "---(---)"
                Else
                    Dim flagAvailable As String = ""

                    ' The " !" marker is added only when field 27 is not null, is not -101, and
                    ' equals 1.
                    If ((Not dr.GetValue(intPortIndex * cFieldsPerPort + 27) Is System.DBNull.Value) _
                            AndAlso (dr.GetValue(intPortIndex * cFieldsPerPort + 27) <> -101)) Then
                        If (dr.GetValue(intPortIndex * cFieldsPerPort + 27) = 1) Then
                            flagAvailable = " !"
                        End If
                    End If

                    ' The caption is gas name, then the full scale formatted to POINT decimals,
                    ' then the unit text, all in parentheses. For example, gas G with FULL_SCALE
                    ' 100, POINT 1 and a unit code gives "G(" + formatted 100 + unit + ")".
                    itemList(0) = dr.GetValue(intPortIndex * cFieldsPerPort) & "(" _
                            & g_ClsOther.GasValueAtFormat(dr.GetValue(intPortIndex * cFieldsPerPort + 1), _
                            dr.GetValue(intPortIndex * cFieldsPerPort + 2)) _
                            & g_ClsOther.CodeUnitStr(dr.GetValue(intPortIndex * cFieldsPerPort + 4)) _
                            & ")" _
                            & flagAvailable
                End If
                ' All five threshold columns start with the port's POINT as their decimal count.
                ' Each one switches to POINT_l (field 18) when its isL flag (fields 21–25) is
                ' true. For example, with POINT 1, POINT_l 2 and only ALARMisL set, Alarm uses 2
                ' decimals and the rest use 1.
                firstRowZero = CInt(dr.GetValue(intPortIndex * cFieldsPerPort + 2))
                secondRowZero = firstRowZero
                fourthRowZero = firstRowZero
                thirdRowZero = firstRowZero
                endColumn = firstRowZero

                If (dr.GetValue(intPortIndex * cFieldsPerPort + 21)) Then
                    firstRowZero = CInt(dr.GetValue(intPortIndex * cFieldsPerPort + 18))
                End If
                If (dr.GetValue(intPortIndex * cFieldsPerPort + 22)) Then
                    secondRowZero = CInt(dr.GetValue(intPortIndex * cFieldsPerPort + 18))
                End If
                If (dr.GetValue(intPortIndex * cFieldsPerPort + 23)) Then
                    fourthRowZero = CInt(dr.GetValue(intPortIndex * cFieldsPerPort + 18))
                End If
                If (dr.GetValue(intPortIndex * cFieldsPerPort + 24)) Then
                    thirdRowZero = CInt(dr.GetValue(intPortIndex * cFieldsPerPort + 18))
                End If
                If (dr.GetValue(intPortIndex * cFieldsPerPort + 25)) Then
                    endColumn = CInt(dr.GetValue(intPortIndex * cFieldsPerPort + 18))
                End If

                itemList(1) = g_ClsOther.GasValueAtFormat(dr.GetValue(intPortIndex * cFieldsPerPort + 5), firstRowZero)

                itemList(2) = g_ClsOther.GasValueAtFormat(dr.GetValue(intPortIndex * cFieldsPerPort + 6), secondRowZero)

                ' STEL (column 3) uses the precision picked by field 23, STELisL. TWA (column 4)
                ' uses the one picked by field 24, TWAisL.
                itemList(3) = g_ClsOther.GasValueAtFormat(dr.GetValue(intPortIndex * cFieldsPerPort + 7), fourthRowZero)

                itemList(4) = g_ClsOther.GasValueAtFormat(dr.GetValue(intPortIndex * cFieldsPerPort + 8), thirdRowZero)

                ' For an empty port, Auto Cal and Last Calibration show the constant -121
                ' formatted with the port's POINT, instead of database values.
                If (dr.GetValue(intPortIndex * cFieldsPerPort) = "---") Then
                    itemList(5) = g_ClsOther.GasValueAtFormat(-121, dr.GetValue(intPortIndex * cFieldsPerPort + 2))
                    itemList(6) = g_ClsOther.GasValueAtFormat(-121, dr.GetValue(intPortIndex * cFieldsPerPort + 2))

                Else
                    itemList(5) = g_ClsOther.GasValueAtFormat(dr.GetValue(intPortIndex * cFieldsPerPort + 9), endColumn)

                    itemList(6) = Format(dr.GetValue(intPortIndex * cFieldsPerPort + 10), "G")
                End If

                ' Shows the stored channel map plus one. For example, a stored 0 appears as
                ' channel 1.
                itemList(7) = dr.GetValue(intPortIndex * cFieldsPerPort + 16) + 1
                ' Cells 8–13 and 15–27 hold the port's raw values in hidden columns. Field 27 is
                ' only used for the marker and is not stored.
                itemList(8) = dr.GetValue(intPortIndex * cFieldsPerPort + 1)
                itemList(9) = dr.GetValue(intPortIndex * cFieldsPerPort + 2)
                itemList(10) = dr.GetValue(intPortIndex * cFieldsPerPort + 3)

                itemList(11) = dr.GetValue(intPortIndex * cFieldsPerPort + 4)


                itemList(12) = dr.GetValue(intPortIndex * cFieldsPerPort + 11)

                itemList(13) = dr.GetValue(intPortIndex * cFieldsPerPort + 0)

                If (dr.GetValue(intPortIndex * cFieldsPerPort) = "---") Then
                    itemList(14) = g_ClsOther.GasValueAtFormat(-121, dr.GetValue(intPortIndex * cFieldsPerPort + 2))
                Else
                    itemList(14) = Format(dr.GetValue(intPortIndex * cFieldsPerPort + 12), "G")
                End If

                ' The zero-follower cell shows "On" only when the stored value equals 1, and "Off"
                ' for anything else.
                itemList(15) = IIf((dr.GetValue(intPortIndex * cFieldsPerPort + 13) = 1), "On", "Off")
                itemList(16) = dr.GetValue(intPortIndex * cFieldsPerPort + 14)
                itemList(17) = dr.GetValue(intPortIndex * cFieldsPerPort + 15)


                itemList(18) = dr.GetValue(intPortIndex * cFieldsPerPort + 17)

                itemList(19) = dr.GetValue(intPortIndex * cFieldsPerPort + 18)

                itemList(20) = dr.GetValue(intPortIndex * cFieldsPerPort + 19)
                itemList(21) = dr.GetValue(intPortIndex * cFieldsPerPort + 20)
                itemList(22) = dr.GetValue(intPortIndex * cFieldsPerPort + 21)
                itemList(23) = dr.GetValue(intPortIndex * cFieldsPerPort + 22)
                itemList(24) = dr.GetValue(intPortIndex * cFieldsPerPort + 23)
                itemList(25) = dr.GetValue(intPortIndex * cFieldsPerPort + 24)
                itemList(26) = dr.GetValue(intPortIndex * cFieldsPerPort + 25)
                itemList(27) = dr.GetValue(intPortIndex * cFieldsPerPort + 26)

                dgvSensor.Rows.Add(itemList)

            Next

            dr.Close()

            ' After the loop, rows 0–5 hold the six ports. Each pass adds one row, so port row 4
            ' gets row 6 and port row 5 gets row 7. That is why the styling below targets row + 2.
            For row = 4 To 5
                For indx = 0 To 27
                    ' itemList is reused, so it is blanked first. Any cell not set below stays
                    ' empty.
                    itemList(indx) = ""
                Next
                ' When FULL_SCALE_l is -101, or the alternate unit equals the main unit, the extra
                ' row stays blank and is fully greyed.
                If (dgvSensor.Rows(row).Cells("FULL_SCALE_l").Value <> -101) Then

                    If (dgvSensor.Rows(row).Cells("UNIT").Value <> dgvSensor.Rows(row).Cells("UNIT_l").Value) Then

                        tempString = ""
                        unit = ""
                        ' Only the number text returned by PickupNumeric is used, and its last
                        ' character is dropped. The first "(" is then replaced by a space and "/"
                        ' plus the alternate unit is appended. For example, text "X(100)" becomes
                        ' "X(100", and the result is "X 100/" + alternate unit.
                        g_ClsOther.PickupNumeric(dgvSensor.Rows(row).Cells("SensorFullName").Value, tempString, unit)
                        tempString = Mid(tempString, 1, Len(tempString) - 1)
                        endPosition = InStr(tempString, "(")
                        newUnit = g_ClsOther.CodeUnitStr(dgvSensor.Rows(row).Cells("UNIT_l").Value)
                        afterPart = g_ClsOther.CodeUnitStr(dgvSensor.Rows(row).Cells("UNIT").Value)
                        itemList(0) = Mid(tempString, 1, endPosition - 1) & " " & Mid(tempString, endPosition + 1) & "/" & newUnit

                        ' Columns 1–5 of the extra row name the unit each threshold is expressed
                        ' in: the alternate unit when its isL flag is set, otherwise the main
                        ' unit.
                        If (dgvSensor.Rows(row).Cells("WARNINGisL").Value) Then
                            itemList(1) = newUnit
                        Else
                            itemList(1) = afterPart
                        End If
                        If (dgvSensor.Rows(row).Cells("ALARMisL").Value) Then
                            itemList(2) = newUnit
                        Else
                            itemList(2) = afterPart
                        End If
                        If (dgvSensor.Rows(row).Cells("STELisL").Value) Then
                            itemList(3) = newUnit
                        Else
                            itemList(3) = afterPart
                        End If
                        If (dgvSensor.Rows(row).Cells("TWAisL").Value) Then
                            itemList(4) = newUnit
                        Else
                            itemList(4) = afterPart
                        End If
                        If (dgvSensor.Rows(row).Cells("AUTO_CALisL").Value) Then
                            itemList(5) = newUnit
                        Else
                            itemList(5) = afterPart
                        End If

                        dgvSensor.Rows.Add(itemList)

                        ' Only columns 6 onward are greyed here, so the caption and the five unit
                        ' cells keep the normal background.
                        For column = 6 To dgvSensor.ColumnCount - 1
                            dgvSensor.Rows(row + 2).Cells(column).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                        Next

                    Else

                        dgvSensor.Rows.Add(itemList)

                        For column = 0 To dgvSensor.ColumnCount - 1
                            dgvSensor.Rows(row + 2).Cells(column).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                        Next
                    End If
                Else

                    dgvSensor.Rows.Add(itemList)

                    For column = 0 To dgvSensor.ColumnCount - 1
                        dgvSensor.Rows(row + 2).Cells(column).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    Next
                End If
            Next

            ' Both combo boxes are hidden after the grid is filled.
            cmbUnit.Visible = False
            cmbSensor.Visible = False

            ' On every row, including the two extra rows: the caption, Last Calibration, Last Bump
            ' test and Zero Follower cells are greyed, and Last Calibration and Last Bump test are
            ' made read-only.
            For row = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(row).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                dgvSensor.Rows(row).Cells(6).ReadOnly = True
                dgvSensor.Rows(row).Cells(6).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                dgvSensor.Rows(row).Cells(14).ReadOnly = True
                dgvSensor.Rows(row).Cells(14).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                dgvSensor.Rows(row).Cells(15).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                ' For the first two ports, STEL and TWA are also locked and greyed.
                If (row < 2) Then
                    dgvSensor.Rows(row).Cells(3).ReadOnly = True
                    dgvSensor.Rows(row).Cells(3).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    dgvSensor.Rows(row).Cells(4).ReadOnly = True
                    dgvSensor.Rows(row).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If
            Next

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            sMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            If Not Con Is Nothing Then
                Con.Disconnect()
                Con = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Defines the grid's fixed shape. It has 28 columns whose positions match the 28 itemList
    ''' slots filled per port, so the names here and the indices in initSensor must stay aligned.
    ''' </summary>
    Private Sub SensorSetup()
        With Me.dgvSensor
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            ' The whole grid is read-only. The per-cell ReadOnly settings in initSensor therefore
            ' only matter if this is later switched off.
            .ReadOnly = True

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Setting ColumnCount creates plain text columns, which are then named by index. Code
            ' elsewhere reads cells by these names, for example "UNIT_l" and "WARNINGisL".
            .ColumnCount = 28
            .Columns(0).Name = "SensorFullName"
            .Columns(0).HeaderText = "Sensor"
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(0).ReadOnly = True
            .Columns(1).Name = "Warning"
            .Columns(2).Name = "Alarm"
            .Columns(3).Name = "STEL"
            .Columns(4).Name = "TWA"
            .Columns(5).Name = "AUTO_CAL"
            .Columns(5).HeaderText = "Auto Cal."

            .Columns(6).Name = "CAL_DATE"
            .Columns(6).HeaderText = "Last Calibration"
            .Columns(7).Name = "CHANNEL_MAP"
            .Columns(7).HeaderText = "Channel"
            .Columns(8).Name = "FULL_SCALE"
            .Columns(9).Name = "POINT"
            .Columns(10).Name = "DIGIT"
            .Columns(11).Name = "UNIT"
            .Columns(12).Name = "SENSOR_TYPE"
            .Columns(13).Name = "GASNAME"

            .Columns(14).Name = "BUMP_DATE"
            .Columns(14).HeaderText = "Last Bump test"

            .Columns(15).Name = "Zero Follower"
            .Columns(16).Name = "Zero Suppress"
            .Columns(17).Name = "Start Date"


            ' keep the length/point/digit/unit/stel/twa for bump
            .Columns(18).Name = "FULL_SCALE_l"
            .Columns(19).Name = "POINT_l"
            .Columns(20).Name = "DIGIT_l"
            .Columns(21).Name = "UNIT_l"
            .Columns(22).Name = "WARNINGisL"
            .Columns(23).Name = "ALARMisL"
            .Columns(24).Name = "STELisL"
            .Columns(25).Name = "TWAisL"
            .Columns(26).Name = "AUTO_CALisL"
            .Columns(27).Name = "FACTOR"

            Dim intIndex As Integer
            ' Columns 8–13 and 15–27 are hidden, leaving columns 0–7 and Last Bump test (14)
            ' visible. The Load handler may hide column 14 as well.
            For intIndex = 8 To 13
                .Columns(intIndex).Visible = False
            Next
            For intIndex = 15 To 27
                .Columns(intIndex).Visible = False
            Next

            ' Sorting is disabled so rows keep their positions. initSensor and Load address rows
            ' by index, such as row + 2 and the first row.
            For intIndex = 0 To .ColumnCount - 1
                .Columns(intIndex).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End With
    End Sub
End Class
