<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNetwork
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
        Me.lvwStation = New System.Windows.Forms.ListView
        Me.chdName = New System.Windows.Forms.ColumnHeader
        Me.chdIPAddress = New System.Windows.Forms.ColumnHeader
        Me.chdID = New System.Windows.Forms.ColumnHeader
        Me.chdStatus = New System.Windows.Forms.ColumnHeader
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnEdit = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnSearch = New System.Windows.Forms.Button
        Me.btnAddressGroup = New System.Windows.Forms.Button
        Me.chkTest = New System.Windows.Forms.CheckBox
        Me.chkLog = New System.Windows.Forms.CheckBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnRead = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lvwStation
        '
        Me.lvwStation.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdName, Me.chdIPAddress, Me.chdID, Me.chdStatus})
        Me.lvwStation.FullRowSelect = True
        Me.lvwStation.HideSelection = False
        Me.lvwStation.Location = New System.Drawing.Point(12, 12)
        Me.lvwStation.MultiSelect = False
        Me.lvwStation.Name = "lvwStation"
        Me.lvwStation.Size = New System.Drawing.Size(560, 260)
        Me.lvwStation.TabIndex = 0
        Me.lvwStation.UseCompatibleStateImageBehavior = False
        Me.lvwStation.View = System.Windows.Forms.View.Details
        '
        'chdName
        '
        Me.chdName.Text = "Name"
        Me.chdName.Width = 160
        '
        'chdIPAddress
        '
        Me.chdIPAddress.Text = "IP Address"
        Me.chdIPAddress.Width = 140
        '
        'chdID
        '
        Me.chdID.Text = "ID"
        Me.chdID.Width = 130
        '
        'chdStatus
        '
        Me.chdStatus.Text = "Status"
        Me.chdStatus.Width = 120
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(584, 12)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(150, 30)
        Me.btnAdd.TabIndex = 1
        Me.btnAdd.Text = "Add..."
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Location = New System.Drawing.Point(584, 48)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(150, 30)
        Me.btnEdit.TabIndex = 2
        Me.btnEdit.Text = "Edit..."
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(584, 84)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(150, 30)
        Me.btnDelete.TabIndex = 3
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(584, 136)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(150, 30)
        Me.btnSearch.TabIndex = 4
        Me.btnSearch.Text = "Search..."
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'btnAddressGroup
        '
        Me.btnAddressGroup.Location = New System.Drawing.Point(584, 172)
        Me.btnAddressGroup.Name = "btnAddressGroup"
        Me.btnAddressGroup.Size = New System.Drawing.Size(150, 30)
        Me.btnAddressGroup.TabIndex = 5
        Me.btnAddressGroup.Text = "Address group..."
        Me.btnAddressGroup.UseVisualStyleBackColor = True
        '
        'chkTest
        '
        Me.chkTest.AutoSize = True
        Me.chkTest.Location = New System.Drawing.Point(12, 284)
        Me.chkTest.Name = "chkTest"
        Me.chkTest.Size = New System.Drawing.Size(200, 23)
        Me.chkTest.TabIndex = 6
        Me.chkTest.Text = "Import test results"
        Me.chkTest.UseVisualStyleBackColor = True
        '
        'chkLog
        '
        Me.chkLog.AutoSize = True
        Me.chkLog.Location = New System.Drawing.Point(260, 284)
        Me.chkLog.Name = "chkLog"
        Me.chkLog.Size = New System.Drawing.Size(260, 23)
        Me.chkLog.TabIndex = 7
        Me.chkLog.Text = "Keep received file in log folder"
        Me.chkLog.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 320)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(514, 24)
        Me.lblStatus.TabIndex = 8
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(532, 316)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(98, 30)
        Me.btnRead.TabIndex = 9
        Me.btnRead.Text = "Read"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(636, 316)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(98, 30)
        Me.btnClose.TabIndex = 10
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmNetwork
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(746, 358)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.chkLog)
        Me.Controls.Add(Me.chkTest)
        Me.Controls.Add(Me.btnAddressGroup)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lvwStation)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNetwork"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Network"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwStation As System.Windows.Forms.ListView
    Friend WithEvents chdName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdIPAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents btnAddressGroup As System.Windows.Forms.Button
    Friend WithEvents chkTest As System.Windows.Forms.CheckBox
    Friend WithEvents chkLog As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
