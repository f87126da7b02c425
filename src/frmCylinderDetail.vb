Imports System.Data.Common
Imports DockingPC2.General

''' <summary>
''' Edits one cylinder: its T_CYLINDER row (name, lot number, expiration, active, actual gas) and
''' its gases in R_GAS, in the system database. A cylinder type can be taken from the cylinder
''' list (M_CYLINDER entries with negative numbers, from CylinderList.ini). OK writes and returns
''' OK; Cancel changes nothing.
''' </summary>
Public Class frmCylinderDetail
    ''' <summary>
    ''' Passed with g_SysDataLocation to each OleDbCon this form opens, for loading, for a cylinder
    ''' list pick and for saving.
    ''' </summary>
    Private Const DB_PASSWORD As String = "YOUR_DB_PASSWORD"
    ' Stored as the expiration of a cylinder that never expires (frmCylinder shows it as "---").
    Private Const NO_EXPIRATION As Date = #12/31/2099#
    ''' <summary>
    ''' The gas grid has this many rows, ReadGas fills no more than this many, and OK writes R_GAS
    ''' only from the grid, so at most six gases are kept per cylinder.
    ''' </summary>
    Private Const MAX_GAS As Integer = 6

    ''' <summary>
    ''' Key of the T_CYLINDER row and the R_GAS rows read and written here; the row need not exist
    ''' yet, in which case OK inserts it.
    ''' </summary>
    Private m_CylinderNo As Integer
    ' Cylinder numbers (negative) of the cylinder list entries, by combo index.
    Private m_ListNo As New List(Of Integer)
    ''' <summary>
    ''' True while Load fills the controls, so cmbCylinderList_SelectedIndexChanged does not load a
    ''' cylinder type meanwhile.
    ''' </summary>
    Private m_Loading As Boolean

    Public Sub New(ByVal cylinderNo As Integer)
        InitializeComponent()
        m_CylinderNo = cylinderNo
    End Sub

    Private Sub frmCylinderDetail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dbObj As OleDbCon = Nothing
        Dim dr As DbDataReader

        Try
            m_Loading = True
            Font = g_Setting.Font
            lblCylinderNo_val.Text = CStr(m_CylinderNo)

            Try
                ' If reading the first cradle's flag throws, the actual gas check box is hidden
                ' instead of failing the load.
                chkActualGas.Visible = g_Cradles(0).ActualGasOnOffFunc
            Catch
                chkActualGas.Visible = False
            End Try

            ' The rows are created up front because ReadGas only fills existing rows by index and
            ' never adds any.
            dgvGas.Rows.Add(MAX_GAS)

            dbObj = New OleDbCon(g_SysDataLocation, DB_PASSWORD, 1000, 10)

            ' Cylinder list
            cmbCylinderList.Items.Add("")
            ' Index 0 is the blank entry with number 0, so m_ListNo stays aligned with the combo:
            ' with list entries -1 and -2, combo index 2 maps to -2 through the DESC order.
            m_ListNo.Add(0)
            dr = dbObj.SelectSql("SELECT CYLINDERNO, NAME FROM M_CYLINDER WHERE CYLINDERNO < 0 ORDER BY CYLINDERNO DESC")
            Do While dr.Read()
                m_ListNo.Add(CInt(dr.GetValue(0)))
                cmbCylinderList.Items.Add(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(1)))
            Loop
            dr.Close()

            ' This cylinder
            dr = dbObj.SelectSql("SELECT NAME, LOTNO, EXPIRATION, ACTIVE, ACTUALGAS FROM T_CYLINDER WHERE CYLINDERNO = ?", m_CylinderNo)
            If dr.Read() Then
                txtName.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(0))
                txtLotNo.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(1))
                ' A null expiration leaves the check box clear, the NO_EXPIRATION date sets it,
                ' and in both cases the picker shows today.
                If dr.GetValue(2) Is DBNull.Value OrElse CDate(dr.GetValue(2)) = NO_EXPIRATION Then
                    chkNoExpiration.Checked = (dr.GetValue(2) IsNot DBNull.Value)
                    dtpExpiration.Value = Today
                Else
                    dtpExpiration.Value = CDate(dr.GetValue(2))
                End If
                ' A null ACTIVE or ACTUALGAS reads as unchecked.
                chkActive.Checked = (dr.GetValue(3) IsNot DBNull.Value AndAlso CBool(dr.GetValue(3)))
                chkActualGas.Checked = (dr.GetValue(4) IsNot DBNull.Value AndAlso CBool(dr.GetValue(4)))
            Else
                ' No row yet, so the cylinder is new: name and lot number stay blank and OK will
                ' insert the row.
                dtpExpiration.Value = Today
            End If
            dr.Close()
            ' Set here as well because the CheckedChanged handler only runs when the check box
            ' state actually changed.
            dtpExpiration.Enabled = Not chkNoExpiration.Checked

            ReadGas(dbObj, m_CylinderNo)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            ' Runs on error too, so the connection is closed and the combo handler is no longer
            ' blocked.
            If dbObj IsNot Nothing Then dbObj.Disconnect()
            m_Loading = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills the gas grid with the R_GAS rows of cylinderNo.
    ''' </summary>
    Private Sub ReadGas(ByVal dbObj As OleDbCon, ByVal cylinderNo As Integer)
        Dim dr As DbDataReader
        Dim row As Integer = 0

        ' All rows are cleared first, so a cylinder type with fewer gases does not leave the
        ' earlier values behind.
        For Each r As DataGridViewRow In dgvGas.Rows
            r.Cells(0).Value = ""
            r.Cells(1).Value = ""
            r.Cells(2).Value = ""
        Next
        dr = dbObj.SelectSql("SELECT SYMBOL, CONCENTRATION, UNIT FROM R_GAS WHERE CYLINDERNO = ? ORDER BY NO", cylinderNo)
        Do While dr.Read() AndAlso row < MAX_GAS
            dgvGas.Rows(row).Cells(0).Value = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(0))
            dgvGas.Rows(row).Cells(1).Value = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(1))
            dgvGas.Rows(row).Cells(2).Value = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(2))
            row += 1
        Loop
        dr.Close()
    End Sub

    Private Sub cmbCylinderList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCylinderList.SelectedIndexChanged
        Dim dbObj As OleDbCon = Nothing

        ' Index 0 is the blank entry, which changes nothing.
        If m_Loading OrElse cmbCylinderList.SelectedIndex <= 0 Then Exit Sub
        Try
            dbObj = New OleDbCon(g_SysDataLocation, DB_PASSWORD, 1000, 10)
            ' Only the name and the gases are copied from the list entry; lot number, expiration
            ' and flags stay, and OK saves everything under m_CylinderNo, not under the list
            ' number.
            txtName.Text = CStr(cmbCylinderList.SelectedItem)
            ReadGas(dbObj, m_ListNo(cmbCylinderList.SelectedIndex))
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If dbObj IsNot Nothing Then dbObj.Disconnect()
        End Try
    End Sub

    Private Sub chkNoExpiration_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNoExpiration.CheckedChanged
        dtpExpiration.Enabled = Not chkNoExpiration.Checked
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim dbObj As OleDbCon = Nothing
        Dim gasCount As Integer = 0
        Dim symbol, conc, unit As String
        Dim expiration As Date

        ' Commits the cell being edited so the checks below and the save see its text.
        dgvGas.EndEdit()

        If Trim(txtName.Text) = "" Then
            MessageBox.Show("Enter the cylinder name.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtName.Focus()
            Exit Sub
        End If
        ' Rows with a blank symbol are ignored; a row with a symbol needs a numeric concentration,
        ' so "CO" with "abc" stops here, while "CO" with "50" counts.
        For Each r As DataGridViewRow In dgvGas.Rows
            symbol = Trim("" & CStr(r.Cells(0).Value))
            conc = Trim("" & CStr(r.Cells(1).Value))
            If symbol = "" Then Continue For
            If Not IsNumeric(conc) Then
                MessageBox.Show("Enter the concentration of " & symbol & " as a number.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dgvGas.CurrentCell = r.Cells(1)
                Exit Sub
            End If
            gasCount += 1
        Next
        If gasCount = 0 Then
            MessageBox.Show("Enter at least one gas.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            dgvGas.CurrentCell = dgvGas.Rows(0).Cells(0)
            Exit Sub
        End If

        ' The check box stores the fixed NO_EXPIRATION date; otherwise only the date part of the
        ' picker is kept.
        If chkNoExpiration.Checked Then
            expiration = NO_EXPIRATION
        Else
            expiration = dtpExpiration.Value.Date
        End If

        Try
            dbObj = New OleDbCon(g_SysDataLocation, DB_PASSWORD, 1000, 10)
            dbObj.BeginTrans()
            Try
                ' When the UPDATE reports zero rows the cylinder has no row yet, so it is inserted
                ' with the same values.
                If dbObj.ExecuteSql("UPDATE T_CYLINDER SET NAME = ?, LOTNO = ?, EXPIRATION = ?, ACTIVE = ?, ACTUALGAS = ? WHERE CYLINDERNO = ?", _
                        Trim(txtName.Text), Trim(txtLotNo.Text), expiration, chkActive.Checked, chkActualGas.Checked, m_CylinderNo) = 0 Then
                    dbObj.ExecuteSql("INSERT INTO T_CYLINDER (CYLINDERNO, NAME, LOTNO, EXPIRATION, ACTIVE, ACTUALGAS) VALUES (?, ?, ?, ?, ?, ?)", _
                        m_CylinderNo, Trim(txtName.Text), Trim(txtLotNo.Text), expiration, chkActive.Checked, chkActualGas.Checked)
                End If

                ' Gases are replaced, not merged: all old rows go, and the filled rows are
                ' renumbered from 1 in grid order, so gases in grid rows 1 and 3 become NO 1 and
                ' 2; Val turns the checked concentration text into a number.
                dbObj.ExecuteSql("DELETE FROM R_GAS WHERE CYLINDERNO = ?", m_CylinderNo)
                gasCount = 0
                For Each r As DataGridViewRow In dgvGas.Rows
                    symbol = Trim("" & CStr(r.Cells(0).Value))
                    conc = Trim("" & CStr(r.Cells(1).Value))
                    unit = Trim("" & CStr(r.Cells(2).Value))
                    If symbol = "" Then Continue For
                    gasCount += 1
                    dbObj.ExecuteSql("INSERT INTO R_GAS (CYLINDERNO, NO, SYMBOL, CONCENTRATION, UNIT) VALUES (?, ?, ?, ?, ?)", _
                        m_CylinderNo, gasCount, symbol, Val(conc), unit)
                Next
                dbObj.CommitTrans()
            Catch
                ' Undoes every statement of the save, then rethrows so the outer handler logs and
                ' reports it and the form stays open without DialogResult OK.
                dbObj.RollbackTrans()
                Throw
            End Try

            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If dbObj IsNot Nothing Then dbObj.Disconnect()
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
