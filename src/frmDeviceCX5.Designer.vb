Partial Class frmDeviceCX5
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtStationID As System.Windows.Forms.TextBox
    Friend WithEvents cmbSensor As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents pnlOption2 As System.Windows.Forms.Panel
    Friend WithEvents rdoH_HH As System.Windows.Forms.RadioButton
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents dtpPoisonStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpO2Start As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbBumpFailAction As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents grpTWA As System.Windows.Forms.GroupBox
    Friend WithEvents rdoA1H As System.Windows.Forms.RadioButton
    Friend WithEvents rdoTWA As System.Windows.Forms.RadioButton
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents nudOneTouch As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbDestination As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents chkPasswdProtection As System.Windows.Forms.CheckBox
    Friend WithEvents txtUserPasswd As System.Windows.Forms.TextBox
    Friend WithEvents chkUserPasswd As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmLatching2nd As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmLatching As System.Windows.Forms.CheckBox
    Friend WithEvents chkSpanMargin As System.Windows.Forms.CheckBox
    Friend WithEvents nudBacklight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents chkOneTouch As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnablePasswd As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaintenancePassword As System.Windows.Forms.CheckBox
    Friend WithEvents txtMaintenancePassword As System.Windows.Forms.TextBox
    Friend WithEvents chkMentenancePassword As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbVibration As System.Windows.Forms.ComboBox
    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView
End Class
