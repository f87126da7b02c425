' Shows one device's sensor table on a form with a parameter tab and a sensor tab. Load resets the
' tabs, calls RefreshDevice and then initSensor. initSensor reads one PORT row for m_ID, has
' SensorSetup build a 14-column grid, adds one row per sensor and locks and shades selected cells.
' Closing asks for confirmation while either modify flag is set. Option Strict Off lets the
' reader's Object values be compared with and assigned to strings below.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports DockingPC2.General

Partial Public Class frmDeviceCX5
    Inherits System.Windows.Forms.Form

#Region "Members"
    ''' <summary>
    ''' Key of the PORT row that initSensor reads, also exposed read-only through Id.
    ''' </summary>
    Private m_ID As Integer
    ''' <summary>
    ''' Either this or m_IsModifyComment being True makes Closing ask for confirmation.
    ''' </summary>
    Private m_IsModify As Boolean
    Private m_IsModifyComment As Boolean
    ''' <summary>
    ''' Cleared at the start of Load and set at its end, so it is True only once loading has
    ''' finished.
    ''' </summary>
    Private m_DoneFormLoad As Boolean

    Friend WithEvents tabInstrument As System.Windows.Forms.TabControl
    Friend WithEvents tpgSensorSetting As System.Windows.Forms.TabPage
    Friend WithEvents tpgParameterSetting As System.Windows.Forms.TabPage
    Friend WithEvents btnViewLogs As System.Windows.Forms.Button
    Friend WithEvents txtHeaderSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents chkBumpFunction As System.Windows.Forms.CheckBox
#End Region

#Region "Form Event"
    Private Sub frmInstrumentSummary_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        m_DoneFormLoad = False
        Cursor.Current = Cursors.WaitCursor
        ' The size at load time becomes the minimum, so the form cannot shrink below its starting
        ' layout.
        Me.MinimumSize = New Size(Me.Width, Me.Height)
        Me.Font = g_Setting.Font

        btnViewLogs.Image = New Bitmap(Application.StartupPath + "\bmp\MainLog.gif")
        'initialise tabs
        tabInstrument.TabPages.Clear()
        ' Clearing and re-adding the pages fixes their order: parameters first, sensors second.
        tabInstrument.TabPages.Add(tpgParameterSetting)
        tabInstrument.TabPages.Add(tpgSensorSetting)


        'popup from devices everigthing ready for the tab setting
        RefreshDevice() 'with g_devices, selected item device
        ' SensorSetup, called from here, reads chkBumpFunction.Checked, so the checkbox state must
        ' already be set by this point.
        initSensor()
        ' This needs at least one row from initSensor. If the load failed in the Catch, the grid
        ' is empty and no cell is selected.
        If dgvSensor.Rows.Count > 0 Then dgvSensor.CurrentCell = dgvSensor.Item(1, 0)

        Me.Icon = New Icon(Application.StartupPath + "\bmp\CX5.ico")
        ' The caption copies the header serial number, so that box must be filled before this
        ' line.
        Me.Text = txtHeaderSerialNo.Text
        Cursor.Current = Cursors.Default
        m_DoneFormLoad = True
    End Sub

    Private Sub frmDevice_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel keeps the form open by setting e.Cancel; OK lets it close.
        If m_IsModify Or m_IsModifyComment Then
            Dim str As String = g_ClsAppMessage.GetMessage("Message056")
            Dim result As DialogResult = MessageBox.Show(str, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
            End If
        End If
    End Sub
#End Region

    Public ReadOnly Property Id() As Integer
        Get
            Return m_ID
        End Get
    End Property

#Region "Sensor"
    ''' <summary>
    ''' Fills dgvSensor with one row for each of intNOS sensors from a single PORT row; any
    ''' exception is logged and reported with Message000.
    ''' </summary>
    Private Sub initSensor()
        Dim drGas As System.Data.Common.DbDataReader = Nothing
        Dim strSQL As String
        ' Number of sensors; both the column list and the row loop depend on it.
        Dim intNOS As Integer = 3
        Dim MsgTemp As String
        Dim con As OleDbCon = Nothing

        Try
            'ALL SENSOR
            'Get data from database
            con = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            ' Adds 13 columns per sensor with no comma after the last BUMP_DATE, giving 39
            ' columns. Values are read by position, so sensor n starts at ordinal (n-1)*13:
            ' GASNAME1 is 0 and GASNAME2 is 13.
            strSQL = "SELECT "
            For n As Integer = 1 To intNOS
                strSQL = strSQL + "GASNAME" & n & ","
                strSQL = strSQL + "FULL_SCALE" & n & ","
                strSQL = strSQL + "POINT" & n & ","
                strSQL = strSQL + "DIGIT" & n & ","
                strSQL = strSQL + "UNIT" & n & ","
                strSQL = strSQL + "WARNING" & n & ","
                strSQL = strSQL + "ALARM" & n & ","
                strSQL = strSQL + "STEL" & n & ","
                strSQL = strSQL + "TWA" & n & ","
                strSQL = strSQL + "AUTO_CAL" & n & ","
                strSQL = strSQL + "CAL_DATE" & n & ","
                strSQL = strSQL + "SENSOR_TYPE" & n & ","
                strSQL = strSQL + "BUMP_DATE" & n & IIf(n = intNOS, "", ",")
            Next
            strSQL = strSQL + " FROM PORT"
            strSQL = strSQL + "  WHERE ID = " + m_ID.ToString
            drGas = con.SelectSql(strSQL)
            ' Only the first row is used; if none exists, the GetValue calls below throw and the
            ' Catch reports it.
            drGas.Read()

            'ALL SENSOR
            SensorSetup()

            'add rows
            Const FIELD_SIZE As Integer = 13
            ' SensorSetup must run first, because this array takes its length (14) from the column
            ' count set there.
            Dim str(dgvSensor.Columns.Count - 1) As String
            Dim I As Integer

            For I = 0 To intNOS - 1
                ' A null, empty or "---" gas name marks an unused sensor slot, shown as
                ' "---(---)".
                If g_ClsStringHandler.DBNull2NullStr(drGas.GetValue(I * FIELD_SIZE)) = "" _
                    OrElse drGas.GetValue(I * FIELD_SIZE) = "---" Then
                    str(0) = "---(---)"
                Else
                    ' For I = 1 this reads the name at 13, full scale at 14, decimal point at 15
                    ' and unit code at 17, giving "name(full scale unit)".
                    str(0) = drGas.GetValue(I * FIELD_SIZE) & "(" & g_ClsOther.GasValueAtFormat(CSng(drGas.GetValue(I * FIELD_SIZE + 1)), drGas.GetValue(I * FIELD_SIZE + 2)) _
                    & g_ClsOther.CodeUnitStr(CInt(drGas.GetValue(I * FIELD_SIZE + 4))) & ")"
                End If
                ' Offsets 5 to 8 are warning, alarm, STEL and TWA, each formatted with the decimal
                ' point at offset 2.
                str(1) = g_ClsOther.GasValueAtFormat(CSng(drGas.GetValue(I * FIELD_SIZE + 5)), drGas.GetValue(I * FIELD_SIZE + 2)) 'Warning
                str(2) = g_ClsOther.GasValueAtFormat(CSng(drGas.GetValue(I * FIELD_SIZE + 6)), drGas.GetValue(I * FIELD_SIZE + 2)) 'Alarm
                str(3) = g_ClsOther.GasValueAtFormat(CSng(drGas.GetValue(I * FIELD_SIZE + 7)), drGas.GetValue(I * FIELD_SIZE + 2)) 'STEL
                str(4) = g_ClsOther.GasValueAtFormat(CSng(drGas.GetValue(I * FIELD_SIZE + 8)), drGas.GetValue(I * FIELD_SIZE + 2)) 'TWA
                If str(0) = "---(---)" Then
                    ' Unused slots get -121 passed through the formatter in place of the auto-cal
                    ' value and the calibration date.
                    str(5) = g_ClsOther.GasValueAtFormat(-121, drGas.GetValue(I * FIELD_SIZE + 2)) 'AutoCal
                    str(6) = g_ClsOther.GasValueAtFormat(-121, drGas.GetValue(I * FIELD_SIZE + 2)) 'Last Calibration Date
                Else
                    str(5) = g_ClsOther.GasValueAtFormat(CSng(drGas.GetValue(I * FIELD_SIZE + 9)), drGas.GetValue(I * FIELD_SIZE + 2)) 'AutoCal
                    str(6) = Format(drGas.GetValue(I * FIELD_SIZE + 10), "G") 'Last Calibration Date
                End If

                ' Columns 7 to 12 keep the raw database values in cells that SensorSetup hides.
                str(7) = drGas.GetValue(I * FIELD_SIZE + 1) 'Full Scale
                str(8) = drGas.GetValue(I * FIELD_SIZE + 2) 'Decimal point
                str(9) = drGas.GetValue(I * FIELD_SIZE + 3) 'Accu digit
                str(10) = drGas.GetValue(I * FIELD_SIZE + 4) 'Unit
                str(11) = drGas.GetValue(I * FIELD_SIZE + 11) 'Sensor type
                str(12) = drGas.GetValue(I * FIELD_SIZE + 0) 'Gas name
                ' The third sensor (I = 2) always gets the -121 form in the bump date, whatever
                ' its name.
                If str(0) = "---(---)" Or I = 2 Then
                    str(13) = g_ClsOther.GasValueAtFormat(-121, drGas.GetValue(I * FIELD_SIZE + 2)) 'Last Bump Test Date
                Else
                    str(13) = Format(drGas.GetValue(I * FIELD_SIZE + 12), "G") 'Last Bump Test Date
                End If
                dgvSensor.Rows.Add(str)
            Next

            'H2
            If g_Cradles.Count > 0 Then
                ' The third row is hidden, not removed, so row indexes still match sensor
                ' positions.
                If Not g_Cradles(0).H2Disp Then dgvSensor.Rows(2).Visible = False
            End If

            drGas.Close()
            cmbSensor.Visible = False

            Dim x As Integer

            ' Per-cell ReadOnly keeps these cells locked even if the grid-wide flag is cleared,
            ' and the header back colour shows which ones they are. Columns 0, 6 and 13 are locked
            ' in every row, 3 and 4 from the second row on, and 0 to 2 in the third row.
            For x = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(x).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                dgvSensor.Rows(x).Cells(6).ReadOnly = True
                dgvSensor.Rows(x).Cells(6).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                If x >= 1 Then
                    dgvSensor.Rows(x).Cells(3).ReadOnly = True
                    dgvSensor.Rows(x).Cells(3).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    dgvSensor.Rows(x).Cells(4).ReadOnly = True
                    dgvSensor.Rows(x).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If
                If x = 2 Then
                    dgvSensor.Rows(x).Cells(0).ReadOnly = True
                    dgvSensor.Rows(x).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    dgvSensor.Rows(x).Cells(1).ReadOnly = True
                    dgvSensor.Rows(x).Cells(1).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    dgvSensor.Rows(x).Cells(2).ReadOnly = True
                    dgvSensor.Rows(x).Cells(2).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If
                dgvSensor.Rows(x).Cells(13).ReadOnly = True
                dgvSensor.Rows(x).Cells(13).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
            Next

            ' Leaving here skips the Catch; the Finally still disconnects.
            Exit Sub
        Catch ex As Exception
            ' Rows already added before the failure remain in the grid.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            MsgTemp = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MsgTemp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on both the success and the failure path, so the connection is always released.
            If Not con Is Nothing Then
                con.Disconnect()
                con = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the grid's behaviour and columns; initSensor calls it before adding any row.
    ''' </summary>
    Private Sub SensorSetup()
        Dim i As Integer
        With dgvSensor
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .ReadOnly = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Creates the 14 columns. Their names match the SQL field names, and the order matches
            ' the str indexes in initSensor.
            .ColumnCount = 14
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
            .Columns(7).Name = "FULL_SCALE"
            .Columns(8).Name = "POINT"
            .Columns(9).Name = "DIGIT"
            .Columns(10).Name = "UNIT"
            .Columns(11).Name = "SENSOR_TYPE"
            .Columns(12).Name = "GASNAME"
            .Columns(13).Name = "BUMP_DATE"
            .Columns(13).HeaderText = "Last Bump test"

            ' Count - 2 is 12, so only columns 7 to 12 are hidden; the bump date column depends on
            ' the checkbox below.
            For i = 7 To .Columns.Count - 2
                .Columns(i).Visible = False
            Next

            If Not chkBumpFunction.Checked Then .Columns(13).Visible = False

            ' Sorting is disabled so row order stays the sensor order, which the row-index rules
            ' in initSensor rely on.
            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End With
    End Sub

#End Region

End Class
