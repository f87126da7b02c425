Partial Class frmBRAVANIAConfig
    Inherits System.Windows.Forms.Form

    ' Controls used by the code that the first designer file does not declare.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents chkAutoBump As System.Windows.Forms.CheckBox
    Friend WithEvents chkFastBump As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoBumpPast As System.Windows.Forms.CheckBox
    Friend WithEvents lblCalExpiration As System.Windows.Forms.Label
    Friend WithEvents nudCalExpiration As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkManualCal As System.Windows.Forms.CheckBox
    Friend WithEvents chkH2Disp As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoCalPast As System.Windows.Forms.CheckBox
    Friend WithEvents lblAutomatic As System.Windows.Forms.Label
    Friend WithEvents cmbAutomatic As System.Windows.Forms.ComboBox
    Friend WithEvents lblExecTime As System.Windows.Forms.Label
    Friend WithEvents dtpExecTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkSun As System.Windows.Forms.CheckBox
    Friend WithEvents chkMon As System.Windows.Forms.CheckBox
    Friend WithEvents chkTue As System.Windows.Forms.CheckBox
    Friend WithEvents chkWed As System.Windows.Forms.CheckBox
    Friend WithEvents chkThu As System.Windows.Forms.CheckBox
    Friend WithEvents chkFri As System.Windows.Forms.CheckBox
    Friend WithEvents chkSat As System.Windows.Forms.CheckBox
    Friend WithEvents dgvDates As System.Windows.Forms.DataGridView
    Friend WithEvents pnlDownloadInterval As System.Windows.Forms.Panel
    Friend WithEvents rdoON As System.Windows.Forms.RadioButton
    Friend WithEvents rdoOff As System.Windows.Forms.RadioButton
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents txtSubnet As System.Windows.Forms.TextBox
    Friend WithEvents txtDGateway As System.Windows.Forms.TextBox
    Friend WithEvents grpPassword As System.Windows.Forms.GroupBox
    Friend WithEvents chkPassword As System.Windows.Forms.CheckBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblOffset As System.Windows.Forms.Label
    Friend WithEvents txtXOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtYOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblRate As System.Windows.Forms.Label
    Friend WithEvents txtXrate As System.Windows.Forms.TextBox
    Friend WithEvents grpAlarmCheck As System.Windows.Forms.GroupBox
    Friend WithEvents lblVibrator As System.Windows.Forms.Label
    Friend WithEvents nudVibrator As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAlarm As System.Windows.Forms.Label
    Friend WithEvents nudAlarm As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBuzzer As System.Windows.Forms.Label
    Friend WithEvents nudBuzzer As System.Windows.Forms.NumericUpDown
    Friend WithEvents grpCylinder As System.Windows.Forms.GroupBox
    Friend WithEvents lblCylinderExpiration As System.Windows.Forms.Label
    Friend WithEvents nudCylinderExpiration As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnMail As System.Windows.Forms.Button
    Friend WithEvents colNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOnOff As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDate1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDate2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDate3 As System.Windows.Forms.DataGridViewTextBoxColumn

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The mail dialog is kept for the life of this form; btnMail fills and shows it.
        m_mailForm = New frmMail
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (m_mailForm Is Nothing) Then
                m_mailForm.Dispose()
            End If
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.grpBump = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.nudBumpAirFlush = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.nudBumpGas = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.nudBumpAirPurge = New System.Windows.Forms.NumericUpDown
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.nudTolerance = New System.Windows.Forms.NumericUpDown
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkBump2cal = New System.Windows.Forms.CheckBox
        Me.chkBump2AlarmCheck = New System.Windows.Forms.CheckBox
        Me.chkBumpPrint = New System.Windows.Forms.CheckBox
        Me.chkAutoBump = New System.Windows.Forms.CheckBox
        Me.chkFastBump = New System.Windows.Forms.CheckBox
        Me.chkAutoBumpPast = New System.Windows.Forms.CheckBox
        Me.grpCalibration = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.nudCalAirFlush = New System.Windows.Forms.NumericUpDown
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.nudCalGas = New System.Windows.Forms.NumericUpDown
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.nudCalAirPurge = New System.Windows.Forms.NumericUpDown
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblCalExpiration = New System.Windows.Forms.Label
        Me.nudCalExpiration = New System.Windows.Forms.NumericUpDown
        Me.chkCal2AlarmCheck = New System.Windows.Forms.CheckBox
        Me.chkCalprint = New System.Windows.Forms.CheckBox
        Me.chkManualCal = New System.Windows.Forms.CheckBox
        Me.chkH2Disp = New System.Windows.Forms.CheckBox
        Me.chkAutoCalPast = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.lblAutomatic = New System.Windows.Forms.Label
        Me.cmbAutomatic = New System.Windows.Forms.ComboBox
        Me.lblExecTime = New System.Windows.Forms.Label
        Me.dtpExecTime = New System.Windows.Forms.DateTimePicker
        Me.chkSun = New System.Windows.Forms.CheckBox
        Me.chkMon = New System.Windows.Forms.CheckBox
        Me.chkTue = New System.Windows.Forms.CheckBox
        Me.chkWed = New System.Windows.Forms.CheckBox
        Me.chkThu = New System.Windows.Forms.CheckBox
        Me.chkFri = New System.Windows.Forms.CheckBox
        Me.chkSat = New System.Windows.Forms.CheckBox
        Me.dgvDates = New System.Windows.Forms.DataGridView
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.cmbAutoDownload = New System.Windows.Forms.ComboBox
        Me.pnlDownloadInterval = New System.Windows.Forms.Panel
        Me.Label21 = New System.Windows.Forms.Label
        Me.nudDownLoadInterval = New System.Windows.Forms.NumericUpDown
        Me.chkClearLog = New System.Windows.Forms.CheckBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.rdoON = New System.Windows.Forms.RadioButton
        Me.rdoOff = New System.Windows.Forms.RadioButton
        Me.grpNetwork = New System.Windows.Forms.GroupBox
        Me.chkDHCP = New System.Windows.Forms.CheckBox
        Me.pnlnoDHCP = New System.Windows.Forms.Panel
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.txtSubnet = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtDGateway = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.nudPoff = New System.Windows.Forms.NumericUpDown
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.nudPoffPASS = New System.Windows.Forms.NumericUpDown
        Me.Label30 = New System.Windows.Forms.Label
        Me.grpLanguage = New System.Windows.Forms.GroupBox
        Me.cmbLanguage = New System.Windows.Forms.ComboBox
        Me.grpDate = New System.Windows.Forms.GroupBox
        Me.cmbDate = New System.Windows.Forms.ComboBox
        Me.chkTime = New System.Windows.Forms.CheckBox
        Me.grpPassword = New System.Windows.Forms.GroupBox
        Me.chkPassword = New System.Windows.Forms.CheckBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.grpTouch = New System.Windows.Forms.GroupBox
        Me.lblOffset = New System.Windows.Forms.Label
        Me.txtXOffset = New System.Windows.Forms.TextBox
        Me.txtYOffset = New System.Windows.Forms.TextBox
        Me.lblRate = New System.Windows.Forms.Label
        Me.txtXrate = New System.Windows.Forms.TextBox
        Me.txtYrate = New System.Windows.Forms.TextBox
        Me.grpAlarmCheck = New System.Windows.Forms.GroupBox
        Me.lblVibrator = New System.Windows.Forms.Label
        Me.nudVibrator = New System.Windows.Forms.NumericUpDown
        Me.lblAlarm = New System.Windows.Forms.Label
        Me.nudAlarm = New System.Windows.Forms.NumericUpDown
        Me.lblBuzzer = New System.Windows.Forms.Label
        Me.nudBuzzer = New System.Windows.Forms.NumericUpDown
        Me.grpCylinder = New System.Windows.Forms.GroupBox
        Me.lblCylinderExpiration = New System.Windows.Forms.Label
        Me.nudCylinderExpiration = New System.Windows.Forms.NumericUpDown
        Me.btnMail = New System.Windows.Forms.Button
        Me.btnImportBRAVANIAFile = New System.Windows.Forms.Button
        Me.btnExportBRAVANIAFile = New System.Windows.Forms.Button
        Me.btnUpdateBRAVANIA = New System.Windows.Forms.Button
        Me.colNo = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colOnOff = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDate1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDate2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colDate3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.grpBump.SuspendLayout()
        CType(Me.nudBumpAirFlush, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpGas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpAirPurge, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTolerance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCalibration.SuspendLayout()
        CType(Me.nudCalAirFlush, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCalGas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCalAirPurge, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCalExpiration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.dgvDates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.pnlDownloadInterval.SuspendLayout()
        CType(Me.nudDownLoadInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpNetwork.SuspendLayout()
        Me.pnlnoDHCP.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.nudPoff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPoffPASS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLanguage.SuspendLayout()
        Me.grpDate.SuspendLayout()
        Me.grpPassword.SuspendLayout()
        Me.grpTouch.SuspendLayout()
        Me.grpAlarmCheck.SuspendLayout()
        CType(Me.nudVibrator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlarm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBuzzer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCylinder.SuspendLayout()
        CType(Me.nudCylinderExpiration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Size = New System.Drawing.Size(640, 470)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grpBump)
        Me.TabPage1.Controls.Add(Me.grpCalibration)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Bump / Calibration"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox5)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Automatic / Download"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.grpNetwork)
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Controls.Add(Me.grpLanguage)
        Me.TabPage3.Controls.Add(Me.grpDate)
        Me.TabPage3.Controls.Add(Me.grpPassword)
        Me.TabPage3.Controls.Add(Me.grpTouch)
        Me.TabPage3.Controls.Add(Me.grpAlarmCheck)
        Me.TabPage3.Controls.Add(Me.grpCylinder)
        Me.TabPage3.Controls.Add(Me.btnMail)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "Station"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'grpBump
        '
        Me.grpBump.Controls.Add(Me.Label1)
        Me.grpBump.Controls.Add(Me.nudBumpAirFlush)
        Me.grpBump.Controls.Add(Me.Label5)
        Me.grpBump.Controls.Add(Me.Label2)
        Me.grpBump.Controls.Add(Me.nudBumpGas)
        Me.grpBump.Controls.Add(Me.Label6)
        Me.grpBump.Controls.Add(Me.Label3)
        Me.grpBump.Controls.Add(Me.nudBumpAirPurge)
        Me.grpBump.Controls.Add(Me.Label7)
        Me.grpBump.Controls.Add(Me.Label4)
        Me.grpBump.Controls.Add(Me.nudTolerance)
        Me.grpBump.Controls.Add(Me.Label8)
        Me.grpBump.Controls.Add(Me.chkBump2cal)
        Me.grpBump.Controls.Add(Me.chkBump2AlarmCheck)
        Me.grpBump.Controls.Add(Me.chkBumpPrint)
        Me.grpBump.Controls.Add(Me.chkAutoBump)
        Me.grpBump.Controls.Add(Me.chkFastBump)
        Me.grpBump.Controls.Add(Me.chkAutoBumpPast)
        Me.grpBump.Location = New System.Drawing.Point(8, 8)
        Me.grpBump.Size = New System.Drawing.Size(300, 420)
        Me.grpBump.Name = "grpBump"
        Me.grpBump.Text = "Bump test"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 28)
        Me.Label1.Size = New System.Drawing.Size(130, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Air flush"
        '
        'nudBumpAirFlush
        '
        Me.nudBumpAirFlush.Location = New System.Drawing.Point(150, 26)
        Me.nudBumpAirFlush.Size = New System.Drawing.Size(70, 23)
        Me.nudBumpAirFlush.Name = "nudBumpAirFlush"
        Me.nudBumpAirFlush.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(226, 28)
        Me.Label5.Size = New System.Drawing.Size(40, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "sec"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 58)
        Me.Label2.Size = New System.Drawing.Size(130, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Gas"
        '
        'nudBumpGas
        '
        Me.nudBumpGas.Location = New System.Drawing.Point(150, 56)
        Me.nudBumpGas.Size = New System.Drawing.Size(70, 23)
        Me.nudBumpGas.Name = "nudBumpGas"
        Me.nudBumpGas.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(226, 58)
        Me.Label6.Size = New System.Drawing.Size(40, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "sec"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 88)
        Me.Label3.Size = New System.Drawing.Size(130, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Air purge"
        '
        'nudBumpAirPurge
        '
        Me.nudBumpAirPurge.Location = New System.Drawing.Point(150, 86)
        Me.nudBumpAirPurge.Size = New System.Drawing.Size(70, 23)
        Me.nudBumpAirPurge.Name = "nudBumpAirPurge"
        Me.nudBumpAirPurge.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(226, 88)
        Me.Label7.Size = New System.Drawing.Size(40, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "sec"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 118)
        Me.Label4.Size = New System.Drawing.Size(130, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Tolerance"
        '
        'nudTolerance
        '
        Me.nudTolerance.Location = New System.Drawing.Point(150, 116)
        Me.nudTolerance.Size = New System.Drawing.Size(70, 23)
        Me.nudTolerance.Name = "nudTolerance"
        Me.nudTolerance.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(226, 118)
        Me.Label8.Size = New System.Drawing.Size(40, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "%"
        '
        'chkBump2cal
        '
        Me.chkBump2cal.Location = New System.Drawing.Point(12, 150)
        Me.chkBump2cal.Size = New System.Drawing.Size(280, 24)
        Me.chkBump2cal.Name = "chkBump2cal"
        Me.chkBump2cal.Text = "Calibrate when bump test fails"
        Me.chkBump2cal.UseVisualStyleBackColor = True
        '
        'chkBump2AlarmCheck
        '
        Me.chkBump2AlarmCheck.Location = New System.Drawing.Point(12, 178)
        Me.chkBump2AlarmCheck.Size = New System.Drawing.Size(280, 24)
        Me.chkBump2AlarmCheck.Name = "chkBump2AlarmCheck"
        Me.chkBump2AlarmCheck.Text = "Alarm check after bump test"
        Me.chkBump2AlarmCheck.UseVisualStyleBackColor = True
        '
        'chkBumpPrint
        '
        Me.chkBumpPrint.Location = New System.Drawing.Point(12, 206)
        Me.chkBumpPrint.Size = New System.Drawing.Size(280, 24)
        Me.chkBumpPrint.Name = "chkBumpPrint"
        Me.chkBumpPrint.Text = "Print bump test result"
        Me.chkBumpPrint.UseVisualStyleBackColor = True
        '
        'chkAutoBump
        '
        Me.chkAutoBump.Location = New System.Drawing.Point(12, 234)
        Me.chkAutoBump.Size = New System.Drawing.Size(280, 24)
        Me.chkAutoBump.Name = "chkAutoBump"
        Me.chkAutoBump.Text = "Auto bump test"
        Me.chkAutoBump.UseVisualStyleBackColor = True
        '
        'chkFastBump
        '
        Me.chkFastBump.Location = New System.Drawing.Point(12, 262)
        Me.chkFastBump.Size = New System.Drawing.Size(280, 24)
        Me.chkFastBump.Name = "chkFastBump"
        Me.chkFastBump.Text = "Fast bump test"
        Me.chkFastBump.UseVisualStyleBackColor = True
        '
        'chkAutoBumpPast
        '
        Me.chkAutoBumpPast.Location = New System.Drawing.Point(12, 290)
        Me.chkAutoBumpPast.Size = New System.Drawing.Size(280, 24)
        Me.chkAutoBumpPast.Name = "chkAutoBumpPast"
        Me.chkAutoBumpPast.Text = "Auto bump test when past due"
        Me.chkAutoBumpPast.UseVisualStyleBackColor = True
        '
        'grpCalibration
        '
        Me.grpCalibration.Controls.Add(Me.Label9)
        Me.grpCalibration.Controls.Add(Me.nudCalAirFlush)
        Me.grpCalibration.Controls.Add(Me.Label12)
        Me.grpCalibration.Controls.Add(Me.Label10)
        Me.grpCalibration.Controls.Add(Me.nudCalGas)
        Me.grpCalibration.Controls.Add(Me.Label13)
        Me.grpCalibration.Controls.Add(Me.Label11)
        Me.grpCalibration.Controls.Add(Me.nudCalAirPurge)
        Me.grpCalibration.Controls.Add(Me.Label14)
        Me.grpCalibration.Controls.Add(Me.lblCalExpiration)
        Me.grpCalibration.Controls.Add(Me.nudCalExpiration)
        Me.grpCalibration.Controls.Add(Me.chkCal2AlarmCheck)
        Me.grpCalibration.Controls.Add(Me.chkCalprint)
        Me.grpCalibration.Controls.Add(Me.chkManualCal)
        Me.grpCalibration.Controls.Add(Me.chkH2Disp)
        Me.grpCalibration.Controls.Add(Me.chkAutoCalPast)
        Me.grpCalibration.Location = New System.Drawing.Point(316, 8)
        Me.grpCalibration.Size = New System.Drawing.Size(308, 420)
        Me.grpCalibration.Name = "grpCalibration"
        Me.grpCalibration.Text = "Calibration"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(12, 28)
        Me.Label9.Size = New System.Drawing.Size(130, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Air flush"
        '
        'nudCalAirFlush
        '
        Me.nudCalAirFlush.Location = New System.Drawing.Point(150, 26)
        Me.nudCalAirFlush.Size = New System.Drawing.Size(70, 23)
        Me.nudCalAirFlush.Name = "nudCalAirFlush"
        Me.nudCalAirFlush.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(226, 28)
        Me.Label12.Size = New System.Drawing.Size(40, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "sec"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(12, 58)
        Me.Label10.Size = New System.Drawing.Size(130, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Gas"
        '
        'nudCalGas
        '
        Me.nudCalGas.Location = New System.Drawing.Point(150, 56)
        Me.nudCalGas.Size = New System.Drawing.Size(70, 23)
        Me.nudCalGas.Name = "nudCalGas"
        Me.nudCalGas.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(226, 58)
        Me.Label13.Size = New System.Drawing.Size(40, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "sec"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(12, 88)
        Me.Label11.Size = New System.Drawing.Size(130, 20)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Air purge"
        '
        'nudCalAirPurge
        '
        Me.nudCalAirPurge.Location = New System.Drawing.Point(150, 86)
        Me.nudCalAirPurge.Size = New System.Drawing.Size(70, 23)
        Me.nudCalAirPurge.Name = "nudCalAirPurge"
        Me.nudCalAirPurge.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(226, 88)
        Me.Label14.Size = New System.Drawing.Size(40, 20)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "sec"
        '
        'lblCalExpiration
        '
        Me.lblCalExpiration.Location = New System.Drawing.Point(12, 118)
        Me.lblCalExpiration.Size = New System.Drawing.Size(136, 20)
        Me.lblCalExpiration.Name = "lblCalExpiration"
        Me.lblCalExpiration.Text = "Calibration due notice (days)"
        '
        'nudCalExpiration
        '
        Me.nudCalExpiration.Location = New System.Drawing.Point(150, 116)
        Me.nudCalExpiration.Size = New System.Drawing.Size(70, 23)
        Me.nudCalExpiration.Name = "nudCalExpiration"
        Me.nudCalExpiration.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'chkCal2AlarmCheck
        '
        Me.chkCal2AlarmCheck.Location = New System.Drawing.Point(12, 150)
        Me.chkCal2AlarmCheck.Size = New System.Drawing.Size(288, 24)
        Me.chkCal2AlarmCheck.Name = "chkCal2AlarmCheck"
        Me.chkCal2AlarmCheck.Text = "Alarm check after calibration"
        Me.chkCal2AlarmCheck.UseVisualStyleBackColor = True
        '
        'chkCalprint
        '
        Me.chkCalprint.Location = New System.Drawing.Point(12, 178)
        Me.chkCalprint.Size = New System.Drawing.Size(288, 24)
        Me.chkCalprint.Name = "chkCalprint"
        Me.chkCalprint.Text = "Print calibration result"
        Me.chkCalprint.UseVisualStyleBackColor = True
        '
        'chkManualCal
        '
        Me.chkManualCal.Location = New System.Drawing.Point(12, 206)
        Me.chkManualCal.Size = New System.Drawing.Size(288, 24)
        Me.chkManualCal.Name = "chkManualCal"
        Me.chkManualCal.Text = "Manual calibration"
        Me.chkManualCal.UseVisualStyleBackColor = True
        '
        'chkH2Disp
        '
        Me.chkH2Disp.Location = New System.Drawing.Point(12, 234)
        Me.chkH2Disp.Size = New System.Drawing.Size(288, 24)
        Me.chkH2Disp.Name = "chkH2Disp"
        Me.chkH2Disp.Text = "Display H2 concentration"
        Me.chkH2Disp.UseVisualStyleBackColor = True
        '
        'chkAutoCalPast
        '
        Me.chkAutoCalPast.Location = New System.Drawing.Point(12, 262)
        Me.chkAutoCalPast.Size = New System.Drawing.Size(288, 24)
        Me.chkAutoCalPast.Name = "chkAutoCalPast"
        Me.chkAutoCalPast.Text = "Auto calibration when past due"
        Me.chkAutoCalPast.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblAutomatic)
        Me.GroupBox3.Controls.Add(Me.cmbAutomatic)
        Me.GroupBox3.Controls.Add(Me.lblExecTime)
        Me.GroupBox3.Controls.Add(Me.dtpExecTime)
        Me.GroupBox3.Controls.Add(Me.chkSun)
        Me.GroupBox3.Controls.Add(Me.chkMon)
        Me.GroupBox3.Controls.Add(Me.chkTue)
        Me.GroupBox3.Controls.Add(Me.chkWed)
        Me.GroupBox3.Controls.Add(Me.chkThu)
        Me.GroupBox3.Controls.Add(Me.chkFri)
        Me.GroupBox3.Controls.Add(Me.chkSat)
        Me.GroupBox3.Controls.Add(Me.dgvDates)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox3.Size = New System.Drawing.Size(400, 420)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Text = "Automatic operation"
        '
        'lblAutomatic
        '
        Me.lblAutomatic.Location = New System.Drawing.Point(12, 28)
        Me.lblAutomatic.Size = New System.Drawing.Size(90, 20)
        Me.lblAutomatic.Name = "lblAutomatic"
        Me.lblAutomatic.Text = "Execution"
        '
        'cmbAutomatic
        '
        Me.cmbAutomatic.Location = New System.Drawing.Point(110, 25)
        Me.cmbAutomatic.Size = New System.Drawing.Size(150, 23)
        Me.cmbAutomatic.Name = "cmbAutomatic"
        Me.cmbAutomatic.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lblExecTime
        '
        Me.lblExecTime.Location = New System.Drawing.Point(12, 58)
        Me.lblExecTime.Size = New System.Drawing.Size(90, 20)
        Me.lblExecTime.Name = "lblExecTime"
        Me.lblExecTime.Text = "Time"
        '
        'dtpExecTime
        '
        Me.dtpExecTime.Location = New System.Drawing.Point(110, 55)
        Me.dtpExecTime.Size = New System.Drawing.Size(90, 23)
        Me.dtpExecTime.Name = "dtpExecTime"
        Me.dtpExecTime.CustomFormat = "HH:mm"
        Me.dtpExecTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpExecTime.ShowUpDown = True
        '
        'chkSun
        '
        Me.chkSun.Location = New System.Drawing.Point(12, 88)
        Me.chkSun.Size = New System.Drawing.Size(52, 24)
        Me.chkSun.Name = "chkSun"
        Me.chkSun.Text = "Sun"
        Me.chkSun.UseVisualStyleBackColor = True
        '
        'chkMon
        '
        Me.chkMon.Location = New System.Drawing.Point(66, 88)
        Me.chkMon.Size = New System.Drawing.Size(52, 24)
        Me.chkMon.Name = "chkMon"
        Me.chkMon.Text = "Mon"
        Me.chkMon.UseVisualStyleBackColor = True
        '
        'chkTue
        '
        Me.chkTue.Location = New System.Drawing.Point(120, 88)
        Me.chkTue.Size = New System.Drawing.Size(52, 24)
        Me.chkTue.Name = "chkTue"
        Me.chkTue.Text = "Tue"
        Me.chkTue.UseVisualStyleBackColor = True
        '
        'chkWed
        '
        Me.chkWed.Location = New System.Drawing.Point(174, 88)
        Me.chkWed.Size = New System.Drawing.Size(52, 24)
        Me.chkWed.Name = "chkWed"
        Me.chkWed.Text = "Wed"
        Me.chkWed.UseVisualStyleBackColor = True
        '
        'chkThu
        '
        Me.chkThu.Location = New System.Drawing.Point(228, 88)
        Me.chkThu.Size = New System.Drawing.Size(52, 24)
        Me.chkThu.Name = "chkThu"
        Me.chkThu.Text = "Thu"
        Me.chkThu.UseVisualStyleBackColor = True
        '
        'chkFri
        '
        Me.chkFri.Location = New System.Drawing.Point(282, 88)
        Me.chkFri.Size = New System.Drawing.Size(52, 24)
        Me.chkFri.Name = "chkFri"
        Me.chkFri.Text = "Fri"
        Me.chkFri.UseVisualStyleBackColor = True
        '
        'chkSat
        '
        Me.chkSat.Location = New System.Drawing.Point(336, 88)
        Me.chkSat.Size = New System.Drawing.Size(52, 24)
        Me.chkSat.Name = "chkSat"
        Me.chkSat.Text = "Sat"
        Me.chkSat.UseVisualStyleBackColor = True
        '
        'dgvDates
        '
        Me.dgvDates.Location = New System.Drawing.Point(12, 120)
        Me.dgvDates.Size = New System.Drawing.Size(376, 290)
        Me.dgvDates.Name = "dgvDates"
        Me.dgvDates.AllowUserToAddRows = False
        Me.dgvDates.AllowUserToDeleteRows = False
        Me.dgvDates.RowHeadersVisible = False
        Me.dgvDates.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDates.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNo, Me.colOnOff, Me.colDate1, Me.colDate2, Me.colDate3})
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label20)
        Me.GroupBox5.Controls.Add(Me.cmbAutoDownload)
        Me.GroupBox5.Controls.Add(Me.pnlDownloadInterval)
        Me.GroupBox5.Controls.Add(Me.chkClearLog)
        Me.GroupBox5.Controls.Add(Me.Label22)
        Me.GroupBox5.Controls.Add(Me.rdoON)
        Me.GroupBox5.Controls.Add(Me.rdoOff)
        Me.GroupBox5.Location = New System.Drawing.Point(416, 8)
        Me.GroupBox5.Size = New System.Drawing.Size(208, 420)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Text = "Download"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(12, 28)
        Me.Label20.Size = New System.Drawing.Size(180, 20)
        Me.Label20.Name = "Label20"
        Me.Label20.Text = "Auto download"
        '
        'cmbAutoDownload
        '
        Me.cmbAutoDownload.Location = New System.Drawing.Point(12, 50)
        Me.cmbAutoDownload.Size = New System.Drawing.Size(180, 23)
        Me.cmbAutoDownload.Name = "cmbAutoDownload"
        Me.cmbAutoDownload.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'pnlDownloadInterval
        '
        Me.pnlDownloadInterval.Controls.Add(Me.Label21)
        Me.pnlDownloadInterval.Controls.Add(Me.nudDownLoadInterval)
        Me.pnlDownloadInterval.Location = New System.Drawing.Point(12, 80)
        Me.pnlDownloadInterval.Size = New System.Drawing.Size(188, 30)
        Me.pnlDownloadInterval.Name = "pnlDownloadInterval"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(0, 6)
        Me.Label21.Size = New System.Drawing.Size(80, 20)
        Me.Label21.Name = "Label21"
        Me.Label21.Text = "Interval"
        '
        'nudDownLoadInterval
        '
        Me.nudDownLoadInterval.Location = New System.Drawing.Point(86, 4)
        Me.nudDownLoadInterval.Size = New System.Drawing.Size(70, 23)
        Me.nudDownLoadInterval.Name = "nudDownLoadInterval"
        Me.nudDownLoadInterval.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'chkClearLog
        '
        Me.chkClearLog.Location = New System.Drawing.Point(12, 116)
        Me.chkClearLog.Size = New System.Drawing.Size(190, 24)
        Me.chkClearLog.Name = "chkClearLog"
        Me.chkClearLog.Text = "Clear logs after download"
        Me.chkClearLog.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(12, 148)
        Me.Label22.Size = New System.Drawing.Size(180, 20)
        Me.Label22.Name = "Label22"
        Me.Label22.Text = "Manual download"
        '
        'rdoON
        '
        Me.rdoON.Location = New System.Drawing.Point(12, 170)
        Me.rdoON.Size = New System.Drawing.Size(60, 24)
        Me.rdoON.Name = "rdoON"
        Me.rdoON.Text = "On"
        Me.rdoON.UseVisualStyleBackColor = True
        '
        'rdoOff
        '
        Me.rdoOff.Location = New System.Drawing.Point(80, 170)
        Me.rdoOff.Size = New System.Drawing.Size(60, 24)
        Me.rdoOff.Name = "rdoOff"
        Me.rdoOff.Text = "Off"
        Me.rdoOff.UseVisualStyleBackColor = True
        '
        'grpNetwork
        '
        Me.grpNetwork.Controls.Add(Me.chkDHCP)
        Me.grpNetwork.Controls.Add(Me.pnlnoDHCP)
        Me.grpNetwork.Location = New System.Drawing.Point(8, 8)
        Me.grpNetwork.Size = New System.Drawing.Size(300, 140)
        Me.grpNetwork.Name = "grpNetwork"
        Me.grpNetwork.Text = "Network"
        '
        'chkDHCP
        '
        Me.chkDHCP.Location = New System.Drawing.Point(12, 22)
        Me.chkDHCP.Size = New System.Drawing.Size(200, 24)
        Me.chkDHCP.Name = "chkDHCP"
        Me.chkDHCP.Text = "DHCP"
        Me.chkDHCP.UseVisualStyleBackColor = True
        '
        'pnlnoDHCP
        '
        Me.pnlnoDHCP.Controls.Add(Me.Label17)
        Me.pnlnoDHCP.Controls.Add(Me.txtIP)
        Me.pnlnoDHCP.Controls.Add(Me.Label18)
        Me.pnlnoDHCP.Controls.Add(Me.txtSubnet)
        Me.pnlnoDHCP.Controls.Add(Me.Label19)
        Me.pnlnoDHCP.Controls.Add(Me.txtDGateway)
        Me.pnlnoDHCP.Location = New System.Drawing.Point(8, 48)
        Me.pnlnoDHCP.Size = New System.Drawing.Size(284, 86)
        Me.pnlnoDHCP.Name = "pnlnoDHCP"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(4, 4)
        Me.Label17.Size = New System.Drawing.Size(120, 20)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "IP address"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(130, 2)
        Me.txtIP.Size = New System.Drawing.Size(140, 23)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.MaxLength = 15
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(4, 32)
        Me.Label18.Size = New System.Drawing.Size(120, 20)
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "Subnet mask"
        '
        'txtSubnet
        '
        Me.txtSubnet.Location = New System.Drawing.Point(130, 30)
        Me.txtSubnet.Size = New System.Drawing.Size(140, 23)
        Me.txtSubnet.Name = "txtSubnet"
        Me.txtSubnet.MaxLength = 15
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(4, 60)
        Me.Label19.Size = New System.Drawing.Size(120, 20)
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "Default gateway"
        '
        'txtDGateway
        '
        Me.txtDGateway.Location = New System.Drawing.Point(130, 58)
        Me.txtDGateway.Size = New System.Drawing.Size(140, 23)
        Me.txtDGateway.Name = "txtDGateway"
        Me.txtDGateway.MaxLength = 15
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label27)
        Me.GroupBox2.Controls.Add(Me.nudPoff)
        Me.GroupBox2.Controls.Add(Me.Label29)
        Me.GroupBox2.Controls.Add(Me.Label28)
        Me.GroupBox2.Controls.Add(Me.nudPoffPASS)
        Me.GroupBox2.Controls.Add(Me.Label30)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 152)
        Me.GroupBox2.Size = New System.Drawing.Size(300, 84)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Text = "Power saving"
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(12, 24)
        Me.Label27.Size = New System.Drawing.Size(120, 20)
        Me.Label27.Name = "Label27"
        Me.Label27.Text = "LCD off"
        '
        'nudPoff
        '
        Me.nudPoff.Location = New System.Drawing.Point(140, 22)
        Me.nudPoff.Size = New System.Drawing.Size(80, 23)
        Me.nudPoff.Name = "nudPoff"
        Me.nudPoff.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(226, 24)
        Me.Label29.Size = New System.Drawing.Size(60, 20)
        Me.Label29.Name = "Label29"
        Me.Label29.Text = "min"
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(12, 54)
        Me.Label28.Size = New System.Drawing.Size(120, 20)
        Me.Label28.Name = "Label28"
        Me.Label28.Text = "Power off"
        '
        'nudPoffPASS
        '
        Me.nudPoffPASS.Location = New System.Drawing.Point(140, 52)
        Me.nudPoffPASS.Size = New System.Drawing.Size(80, 23)
        Me.nudPoffPASS.Name = "nudPoffPASS"
        Me.nudPoffPASS.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(226, 54)
        Me.Label30.Size = New System.Drawing.Size(60, 20)
        Me.Label30.Name = "Label30"
        Me.Label30.Text = "min"
        '
        'grpLanguage
        '
        Me.grpLanguage.Controls.Add(Me.cmbLanguage)
        Me.grpLanguage.Location = New System.Drawing.Point(8, 240)
        Me.grpLanguage.Size = New System.Drawing.Size(146, 56)
        Me.grpLanguage.Name = "grpLanguage"
        Me.grpLanguage.Text = "Language"
        '
        'cmbLanguage
        '
        Me.cmbLanguage.Location = New System.Drawing.Point(8, 22)
        Me.cmbLanguage.Size = New System.Drawing.Size(130, 23)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'grpDate
        '
        Me.grpDate.Controls.Add(Me.cmbDate)
        Me.grpDate.Controls.Add(Me.chkTime)
        Me.grpDate.Location = New System.Drawing.Point(162, 240)
        Me.grpDate.Size = New System.Drawing.Size(146, 84)
        Me.grpDate.Name = "grpDate"
        Me.grpDate.Text = "Date format"
        '
        'cmbDate
        '
        Me.cmbDate.Location = New System.Drawing.Point(8, 22)
        Me.cmbDate.Size = New System.Drawing.Size(130, 23)
        Me.cmbDate.Name = "cmbDate"
        Me.cmbDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'chkTime
        '
        Me.chkTime.Location = New System.Drawing.Point(8, 52)
        Me.chkTime.Size = New System.Drawing.Size(130, 24)
        Me.chkTime.Name = "chkTime"
        Me.chkTime.Text = "Show time"
        Me.chkTime.UseVisualStyleBackColor = True
        '
        'grpPassword
        '
        Me.grpPassword.Controls.Add(Me.chkPassword)
        Me.grpPassword.Controls.Add(Me.txtPassword)
        Me.grpPassword.Location = New System.Drawing.Point(8, 328)
        Me.grpPassword.Size = New System.Drawing.Size(300, 60)
        Me.grpPassword.Name = "grpPassword"
        Me.grpPassword.Text = "Password"
        '
        'chkPassword
        '
        Me.chkPassword.Location = New System.Drawing.Point(12, 24)
        Me.chkPassword.Size = New System.Drawing.Size(130, 24)
        Me.chkPassword.Name = "chkPassword"
        Me.chkPassword.Text = "Use password"
        Me.chkPassword.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(150, 24)
        Me.txtPassword.Size = New System.Drawing.Size(80, 23)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.MaxLength = 4
        '
        'grpTouch
        '
        Me.grpTouch.Controls.Add(Me.lblOffset)
        Me.grpTouch.Controls.Add(Me.txtXOffset)
        Me.grpTouch.Controls.Add(Me.txtYOffset)
        Me.grpTouch.Controls.Add(Me.lblRate)
        Me.grpTouch.Controls.Add(Me.txtXrate)
        Me.grpTouch.Controls.Add(Me.txtYrate)
        Me.grpTouch.Location = New System.Drawing.Point(316, 8)
        Me.grpTouch.Size = New System.Drawing.Size(308, 110)
        Me.grpTouch.Name = "grpTouch"
        Me.grpTouch.Text = "Touch panel"
        '
        'lblOffset
        '
        Me.lblOffset.Location = New System.Drawing.Point(12, 28)
        Me.lblOffset.Size = New System.Drawing.Size(110, 20)
        Me.lblOffset.Name = "lblOffset"
        Me.lblOffset.Text = "Offset X / Y"
        '
        'txtXOffset
        '
        Me.txtXOffset.Location = New System.Drawing.Point(130, 26)
        Me.txtXOffset.Size = New System.Drawing.Size(70, 23)
        Me.txtXOffset.Name = "txtXOffset"
        '
        'txtYOffset
        '
        Me.txtYOffset.Location = New System.Drawing.Point(210, 26)
        Me.txtYOffset.Size = New System.Drawing.Size(70, 23)
        Me.txtYOffset.Name = "txtYOffset"
        '
        'lblRate
        '
        Me.lblRate.Location = New System.Drawing.Point(12, 62)
        Me.lblRate.Size = New System.Drawing.Size(110, 20)
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Text = "Rate X / Y"
        '
        'txtXrate
        '
        Me.txtXrate.Location = New System.Drawing.Point(130, 60)
        Me.txtXrate.Size = New System.Drawing.Size(70, 23)
        Me.txtXrate.Name = "txtXrate"
        '
        'txtYrate
        '
        Me.txtYrate.Location = New System.Drawing.Point(210, 60)
        Me.txtYrate.Size = New System.Drawing.Size(70, 23)
        Me.txtYrate.Name = "txtYrate"
        '
        'grpAlarmCheck
        '
        Me.grpAlarmCheck.Controls.Add(Me.lblVibrator)
        Me.grpAlarmCheck.Controls.Add(Me.nudVibrator)
        Me.grpAlarmCheck.Controls.Add(Me.lblAlarm)
        Me.grpAlarmCheck.Controls.Add(Me.nudAlarm)
        Me.grpAlarmCheck.Controls.Add(Me.lblBuzzer)
        Me.grpAlarmCheck.Controls.Add(Me.nudBuzzer)
        Me.grpAlarmCheck.Location = New System.Drawing.Point(316, 122)
        Me.grpAlarmCheck.Size = New System.Drawing.Size(308, 114)
        Me.grpAlarmCheck.Name = "grpAlarmCheck"
        Me.grpAlarmCheck.Text = "Alarm check threshold"
        '
        'lblVibrator
        '
        Me.lblVibrator.Location = New System.Drawing.Point(12, 24)
        Me.lblVibrator.Size = New System.Drawing.Size(120, 20)
        Me.lblVibrator.Name = "lblVibrator"
        Me.lblVibrator.Text = "Vibrator"
        '
        'nudVibrator
        '
        Me.nudVibrator.Location = New System.Drawing.Point(140, 22)
        Me.nudVibrator.Size = New System.Drawing.Size(80, 23)
        Me.nudVibrator.Name = "nudVibrator"
        Me.nudVibrator.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'lblAlarm
        '
        Me.lblAlarm.Location = New System.Drawing.Point(12, 54)
        Me.lblAlarm.Size = New System.Drawing.Size(120, 20)
        Me.lblAlarm.Name = "lblAlarm"
        Me.lblAlarm.Text = "Alarm"
        '
        'nudAlarm
        '
        Me.nudAlarm.Location = New System.Drawing.Point(140, 52)
        Me.nudAlarm.Size = New System.Drawing.Size(80, 23)
        Me.nudAlarm.Name = "nudAlarm"
        Me.nudAlarm.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'lblBuzzer
        '
        Me.lblBuzzer.Location = New System.Drawing.Point(12, 84)
        Me.lblBuzzer.Size = New System.Drawing.Size(120, 20)
        Me.lblBuzzer.Name = "lblBuzzer"
        Me.lblBuzzer.Text = "Buzzer"
        '
        'nudBuzzer
        '
        Me.nudBuzzer.Location = New System.Drawing.Point(140, 82)
        Me.nudBuzzer.Size = New System.Drawing.Size(80, 23)
        Me.nudBuzzer.Name = "nudBuzzer"
        Me.nudBuzzer.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'grpCylinder
        '
        Me.grpCylinder.Controls.Add(Me.lblCylinderExpiration)
        Me.grpCylinder.Controls.Add(Me.nudCylinderExpiration)
        Me.grpCylinder.Location = New System.Drawing.Point(316, 240)
        Me.grpCylinder.Size = New System.Drawing.Size(308, 56)
        Me.grpCylinder.Name = "grpCylinder"
        Me.grpCylinder.Text = "Cylinder"
        '
        'lblCylinderExpiration
        '
        Me.lblCylinderExpiration.Location = New System.Drawing.Point(12, 24)
        Me.lblCylinderExpiration.Size = New System.Drawing.Size(140, 20)
        Me.lblCylinderExpiration.Name = "lblCylinderExpiration"
        Me.lblCylinderExpiration.Text = "Expiry notice (days)"
        '
        'nudCylinderExpiration
        '
        Me.nudCylinderExpiration.Location = New System.Drawing.Point(160, 22)
        Me.nudCylinderExpiration.Size = New System.Drawing.Size(80, 23)
        Me.nudCylinderExpiration.Name = "nudCylinderExpiration"
        Me.nudCylinderExpiration.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        '
        'btnMail
        '
        Me.btnMail.Location = New System.Drawing.Point(316, 304)
        Me.btnMail.Size = New System.Drawing.Size(120, 30)
        Me.btnMail.Name = "btnMail"
        Me.btnMail.Text = "Mail..."
        Me.btnMail.UseVisualStyleBackColor = True
        '
        'btnImportBRAVANIAFile
        '
        Me.btnImportBRAVANIAFile.Location = New System.Drawing.Point(8, 488)
        Me.btnImportBRAVANIAFile.Size = New System.Drawing.Size(120, 32)
        Me.btnImportBRAVANIAFile.Name = "btnImportBRAVANIAFile"
        Me.btnImportBRAVANIAFile.Text = "Import..."
        Me.btnImportBRAVANIAFile.UseVisualStyleBackColor = True
        '
        'btnExportBRAVANIAFile
        '
        Me.btnExportBRAVANIAFile.Location = New System.Drawing.Point(136, 488)
        Me.btnExportBRAVANIAFile.Size = New System.Drawing.Size(120, 32)
        Me.btnExportBRAVANIAFile.Name = "btnExportBRAVANIAFile"
        Me.btnExportBRAVANIAFile.Text = "Export..."
        Me.btnExportBRAVANIAFile.UseVisualStyleBackColor = True
        '
        'btnUpdateBRAVANIA
        '
        Me.btnUpdateBRAVANIA.Location = New System.Drawing.Point(528, 488)
        Me.btnUpdateBRAVANIA.Size = New System.Drawing.Size(120, 32)
        Me.btnUpdateBRAVANIA.Name = "btnUpdateBRAVANIA"
        Me.btnUpdateBRAVANIA.Text = "Update"
        Me.btnUpdateBRAVANIA.UseVisualStyleBackColor = True
        '
        'colNo
        '
        Me.colNo.HeaderText = "No"
        Me.colNo.Name = "colNo"
        Me.colNo.Width = 40
        Me.colNo.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colNo.ReadOnly = True
        '
        'colOnOff
        '
        Me.colOnOff.HeaderText = "On/Off"
        Me.colOnOff.Name = "colOnOff"
        Me.colOnOff.Width = 110
        Me.colOnOff.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colDate1
        '
        Me.colDate1.HeaderText = "YY"
        Me.colDate1.Name = "colDate1"
        Me.colDate1.Width = 60
        Me.colDate1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colDate2
        '
        Me.colDate2.HeaderText = "MM"
        Me.colDate2.Name = "colDate2"
        Me.colDate2.Width = 60
        Me.colDate2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colDate3
        '
        Me.colDate3.HeaderText = "DD"
        Me.colDate3.Name = "colDate3"
        Me.colDate3.Width = 60
        Me.colDate3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'frmBRAVANIAConfig
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(656, 528)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnImportBRAVANIAFile)
        Me.Controls.Add(Me.btnExportBRAVANIAFile)
        Me.Controls.Add(Me.btnUpdateBRAVANIA)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBRAVANIAConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Docking Station Settings"
        CType(Me.nudCylinderExpiration, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCylinder.ResumeLayout(False)
        Me.grpCylinder.PerformLayout()
        CType(Me.nudBuzzer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlarm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVibrator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAlarmCheck.ResumeLayout(False)
        Me.grpAlarmCheck.PerformLayout()
        Me.grpTouch.ResumeLayout(False)
        Me.grpTouch.PerformLayout()
        Me.grpPassword.ResumeLayout(False)
        Me.grpPassword.PerformLayout()
        Me.grpDate.ResumeLayout(False)
        Me.grpDate.PerformLayout()
        Me.grpLanguage.ResumeLayout(False)
        Me.grpLanguage.PerformLayout()
        CType(Me.nudPoffPASS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPoff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.pnlnoDHCP.ResumeLayout(False)
        Me.pnlnoDHCP.PerformLayout()
        Me.grpNetwork.ResumeLayout(False)
        Me.grpNetwork.PerformLayout()
        CType(Me.nudDownLoadInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDownloadInterval.ResumeLayout(False)
        Me.pnlDownloadInterval.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.dgvDates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.nudCalExpiration, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCalAirPurge, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCalGas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCalAirFlush, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCalibration.ResumeLayout(False)
        Me.grpCalibration.PerformLayout()
        CType(Me.nudTolerance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpAirPurge, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpGas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpAirFlush, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBump.ResumeLayout(False)
        Me.grpBump.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
