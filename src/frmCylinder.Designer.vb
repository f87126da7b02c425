<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCylinder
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
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lvwCylinder As System.Windows.Forms.ListView
    Friend WithEvents chdCylinderNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLotNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdName As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents chdActive As System.Windows.Forms.ColumnHeader
    Friend WithEvents tmrSave As System.Windows.Forms.Timer
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents chkReset As System.Windows.Forms.CheckBox
    Friend WithEvents chdActualGas As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdExpiration As System.Windows.Forms.ColumnHeader

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCylinder))
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lvwCylinder = New System.Windows.Forms.ListView
        Me.chdCylinderNo = New System.Windows.Forms.ColumnHeader
        Me.chdName = New System.Windows.Forms.ColumnHeader
        Me.chdLotNo = New System.Windows.Forms.ColumnHeader
        Me.chdExpiration = New System.Windows.Forms.ColumnHeader
        Me.chdActive = New System.Windows.Forms.ColumnHeader
        Me.chdActualGas = New System.Windows.Forms.ColumnHeader
        Me.btnEdit = New System.Windows.Forms.Button
        Me.btnClear = New System.Windows.Forms.Button
        Me.tmrSave = New System.Windows.Forms.Timer(Me.components)
        Me.btnOK = New System.Windows.Forms.Button
        Me.chkReset = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'lvwCylinder
        '
        resources.ApplyResources(Me.lvwCylinder, "lvwCylinder")
        Me.lvwCylinder.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdCylinderNo, Me.chdName, Me.chdLotNo, Me.chdExpiration, Me.chdActive, Me.chdActualGas})
        Me.lvwCylinder.FullRowSelect = True
        Me.lvwCylinder.GridLines = True
        Me.lvwCylinder.HideSelection = False
        Me.lvwCylinder.MultiSelect = False
        Me.lvwCylinder.Name = "lvwCylinder"
        Me.lvwCylinder.UseCompatibleStateImageBehavior = False
        Me.lvwCylinder.View = System.Windows.Forms.View.Details
        '
        'chdCylinderNo
        '
        resources.ApplyResources(Me.chdCylinderNo, "chdCylinderNo")
        '
        'chdName
        '
        resources.ApplyResources(Me.chdName, "chdName")
        '
        'chdLotNo
        '
        resources.ApplyResources(Me.chdLotNo, "chdLotNo")
        '
        'chdExpiration
        '
        resources.ApplyResources(Me.chdExpiration, "chdExpiration")
        '
        'chdActive
        '
        resources.ApplyResources(Me.chdActive, "chdActive")
        '
        'chdActualGas
        '
        resources.ApplyResources(Me.chdActualGas, "chdActualGas")
        '
        'btnEdit
        '
        resources.ApplyResources(Me.btnEdit, "btnEdit")
        Me.btnEdit.Name = "btnEdit"
        '
        'btnClear
        '
        resources.ApplyResources(Me.btnClear, "btnClear")
        Me.btnClear.Name = "btnClear"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'chkReset
        '
        resources.ApplyResources(Me.chkReset, "chkReset")
        Me.chkReset.Name = "chkReset"
        Me.chkReset.UseVisualStyleBackColor = True
        '
        'frmCylinder
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.chkReset)
        Me.Controls.Add(Me.lvwCylinder)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnClear)
        Me.Name = "frmCylinder"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
