<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCylinderDetail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblCylinderNo = New System.Windows.Forms.Label
        Me.lblCylinderNo_val = New System.Windows.Forms.Label
        Me.lblCylinderList = New System.Windows.Forms.Label
        Me.cmbCylinderList = New System.Windows.Forms.ComboBox
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblLotNo = New System.Windows.Forms.Label
        Me.txtLotNo = New System.Windows.Forms.TextBox
        Me.lblExpiration = New System.Windows.Forms.Label
        Me.dtpExpiration = New System.Windows.Forms.DateTimePicker
        Me.chkNoExpiration = New System.Windows.Forms.CheckBox
        Me.chkActive = New System.Windows.Forms.CheckBox
        Me.chkActualGas = New System.Windows.Forms.CheckBox
        Me.dgvGas = New System.Windows.Forms.DataGridView
        Me.colSymbol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colConcentration = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colUnit = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.dgvGas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCylinderNo
        '
        Me.lblCylinderNo.Location = New System.Drawing.Point(12, 15)
        Me.lblCylinderNo.Name = "lblCylinderNo"
        Me.lblCylinderNo.Size = New System.Drawing.Size(140, 24)
        Me.lblCylinderNo.TabIndex = 0
        Me.lblCylinderNo.Text = "Cylinder No."
        '
        'lblCylinderNo_val
        '
        Me.lblCylinderNo_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCylinderNo_val.Location = New System.Drawing.Point(158, 12)
        Me.lblCylinderNo_val.Name = "lblCylinderNo_val"
        Me.lblCylinderNo_val.Size = New System.Drawing.Size(60, 27)
        Me.lblCylinderNo_val.TabIndex = 1
        Me.lblCylinderNo_val.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCylinderList
        '
        Me.lblCylinderList.Location = New System.Drawing.Point(12, 51)
        Me.lblCylinderList.Name = "lblCylinderList"
        Me.lblCylinderList.Size = New System.Drawing.Size(140, 24)
        Me.lblCylinderList.TabIndex = 2
        Me.lblCylinderList.Text = "Cylinder list"
        '
        'cmbCylinderList
        '
        Me.cmbCylinderList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCylinderList.Location = New System.Drawing.Point(158, 48)
        Me.cmbCylinderList.Name = "cmbCylinderList"
        Me.cmbCylinderList.Size = New System.Drawing.Size(420, 27)
        Me.cmbCylinderList.TabIndex = 3
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(12, 87)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(140, 24)
        Me.lblName.TabIndex = 4
        Me.lblName.Text = "Name"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(158, 84)
        Me.txtName.MaxLength = 100
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(420, 27)
        Me.txtName.TabIndex = 5
        '
        'lblLotNo
        '
        Me.lblLotNo.Location = New System.Drawing.Point(12, 123)
        Me.lblLotNo.Name = "lblLotNo"
        Me.lblLotNo.Size = New System.Drawing.Size(140, 24)
        Me.lblLotNo.TabIndex = 6
        Me.lblLotNo.Text = "Lot No."
        '
        'txtLotNo
        '
        Me.txtLotNo.Location = New System.Drawing.Point(158, 120)
        Me.txtLotNo.MaxLength = 50
        Me.txtLotNo.Name = "txtLotNo"
        Me.txtLotNo.Size = New System.Drawing.Size(240, 27)
        Me.txtLotNo.TabIndex = 7
        '
        'lblExpiration
        '
        Me.lblExpiration.Location = New System.Drawing.Point(12, 159)
        Me.lblExpiration.Name = "lblExpiration"
        Me.lblExpiration.Size = New System.Drawing.Size(140, 24)
        Me.lblExpiration.TabIndex = 8
        Me.lblExpiration.Text = "Expiration"
        '
        'dtpExpiration
        '
        Me.dtpExpiration.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpExpiration.Location = New System.Drawing.Point(158, 156)
        Me.dtpExpiration.Name = "dtpExpiration"
        Me.dtpExpiration.Size = New System.Drawing.Size(160, 27)
        Me.dtpExpiration.TabIndex = 9
        '
        'chkNoExpiration
        '
        Me.chkNoExpiration.AutoSize = True
        Me.chkNoExpiration.Location = New System.Drawing.Point(330, 158)
        Me.chkNoExpiration.Name = "chkNoExpiration"
        Me.chkNoExpiration.Size = New System.Drawing.Size(140, 23)
        Me.chkNoExpiration.TabIndex = 10
        Me.chkNoExpiration.Text = "No expiration"
        Me.chkNoExpiration.UseVisualStyleBackColor = True
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.Location = New System.Drawing.Point(158, 194)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(80, 23)
        Me.chkActive.TabIndex = 11
        Me.chkActive.Text = "Active"
        Me.chkActive.UseVisualStyleBackColor = True
        '
        'chkActualGas
        '
        Me.chkActualGas.AutoSize = True
        Me.chkActualGas.Location = New System.Drawing.Point(330, 194)
        Me.chkActualGas.Name = "chkActualGas"
        Me.chkActualGas.Size = New System.Drawing.Size(120, 23)
        Me.chkActualGas.TabIndex = 12
        Me.chkActualGas.Text = "Actual gas"
        Me.chkActualGas.UseVisualStyleBackColor = True
        '
        'dgvGas
        '
        Me.dgvGas.AllowUserToAddRows = False
        Me.dgvGas.AllowUserToDeleteRows = False
        Me.dgvGas.AllowUserToResizeRows = False
        Me.dgvGas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvGas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSymbol, Me.colConcentration, Me.colUnit})
        Me.dgvGas.Location = New System.Drawing.Point(12, 230)
        Me.dgvGas.Name = "dgvGas"
        Me.dgvGas.RowHeadersVisible = False
        Me.dgvGas.Size = New System.Drawing.Size(566, 190)
        Me.dgvGas.TabIndex = 13
        '
        'colSymbol
        '
        Me.colSymbol.HeaderText = "Gas"
        Me.colSymbol.MaxInputLength = 10
        Me.colSymbol.Name = "colSymbol"
        Me.colSymbol.Width = 180
        '
        'colConcentration
        '
        Me.colConcentration.HeaderText = "Concentration"
        Me.colConcentration.MaxInputLength = 10
        Me.colConcentration.Name = "colConcentration"
        Me.colConcentration.Width = 200
        '
        'colUnit
        '
        Me.colUnit.HeaderText = "Unit"
        Me.colUnit.MaxInputLength = 10
        Me.colUnit.Name = "colUnit"
        Me.colUnit.Width = 160
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(402, 432)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(85, 30)
        Me.btnOK.TabIndex = 14
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(493, 432)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(85, 30)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmCylinderDetail
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(590, 484)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dgvGas)
        Me.Controls.Add(Me.chkActualGas)
        Me.Controls.Add(Me.chkActive)
        Me.Controls.Add(Me.chkNoExpiration)
        Me.Controls.Add(Me.dtpExpiration)
        Me.Controls.Add(Me.lblExpiration)
        Me.Controls.Add(Me.txtLotNo)
        Me.Controls.Add(Me.lblLotNo)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.cmbCylinderList)
        Me.Controls.Add(Me.lblCylinderList)
        Me.Controls.Add(Me.lblCylinderNo_val)
        Me.Controls.Add(Me.lblCylinderNo)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCylinderDetail"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cylinder"
        CType(Me.dgvGas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCylinderNo As System.Windows.Forms.Label
    Friend WithEvents lblCylinderNo_val As System.Windows.Forms.Label
    Friend WithEvents lblCylinderList As System.Windows.Forms.Label
    Friend WithEvents cmbCylinderList As System.Windows.Forms.ComboBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblLotNo As System.Windows.Forms.Label
    Friend WithEvents txtLotNo As System.Windows.Forms.TextBox
    Friend WithEvents lblExpiration As System.Windows.Forms.Label
    Friend WithEvents dtpExpiration As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkNoExpiration As System.Windows.Forms.CheckBox
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents chkActualGas As System.Windows.Forms.CheckBox
    Friend WithEvents dgvGas As System.Windows.Forms.DataGridView
    Friend WithEvents colSymbol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colConcentration As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUnit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
