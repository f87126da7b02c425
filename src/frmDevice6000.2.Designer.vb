Partial Class frmDevice6000
    Inherits System.Windows.Forms.Form

    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView
End Class
