Partial Class frmDevice6000
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txtHeaderUserID = New System.Windows.Forms.TextBox
        Me.txtHeaderDateTime = New System.Windows.Forms.TextBox
        Me.tabInstrument = New System.Windows.Forms.TabControl
        Me.tpgParameterSetting = New System.Windows.Forms.TabPage
        Me.tabOption = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.pnlOption1 = New System.Windows.Forms.Panel
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.pnlOxyAlarm = New System.Windows.Forms.Panel
        Me.rdoH_HH = New System.Windows.Forms.RadioButton
        Me.rdoL_H = New System.Windows.Forms.RadioButton
        Me.Label21 = New System.Windows.Forms.Label
        Me.rdoL_LL = New System.Windows.Forms.RadioButton
        Me.pnlCheck = New System.Windows.Forms.Panel
        Me.chkPumpDisp = New System.Windows.Forms.CheckBox
        Me.chkDemanZero = New System.Windows.Forms.CheckBox
        Me.chkDispSpace = New System.Windows.Forms.CheckBox
        Me.chkLogaClear = New System.Windows.Forms.CheckBox
        Me.chkLunchBreak = New System.Windows.Forms.CheckBox
        Me.chkIDDisp = New System.Windows.Forms.CheckBox
        Me.chkAlarmSilence = New System.Windows.Forms.CheckBox
        Me.chkAutoZero = New System.Windows.Forms.CheckBox
        Me.chkAlarmLatching = New System.Windows.Forms.CheckBox
        Me.chkCalLimitDisp = New System.Windows.Forms.CheckBox
        Me.chkLogOverwirte = New System.Windows.Forms.CheckBox
        Me.pnlCalLimit = New System.Windows.Forms.Panel
        Me.cmbCalChk = New System.Windows.Forms.ComboBox
        Me.lblCalChk = New System.Windows.Forms.Label
        Me.rdoCalLimitTypeDisable = New System.Windows.Forms.RadioButton
        Me.rdoCalLimitTypeEnable = New System.Windows.Forms.RadioButton
        Me.rdoCalLimitTypeNone = New System.Windows.Forms.RadioButton
        Me.Label24 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.pnlOption2 = New System.Windows.Forms.Panel
        Me.cmbLangauge = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtMaintePasswd = New System.Windows.Forms.TextBox
        Me.chkPasswdProtection = New System.Windows.Forms.CheckBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.chkEnableMaintePasswd = New System.Windows.Forms.CheckBox
        Me.txtUserPasswd = New System.Windows.Forms.TextBox
        Me.chkEnablePasswd = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.nudBhTime = New System.Windows.Forms.NumericUpDown
        Me.Label26 = New System.Windows.Forms.Label
        Me.chkLeakCO = New System.Windows.Forms.CheckBox
        Me.chkLeakBuzzer = New System.Windows.Forms.CheckBox
        Me.cmbLBmode = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.chkInverse = New System.Windows.Forms.CheckBox
        Me.chkBeep = New System.Windows.Forms.CheckBox
        Me.chkPeakBar = New System.Windows.Forms.CheckBox
        Me.nudConfirmation = New System.Windows.Forms.NumericUpDown
        Me.nudContrast = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.nudBacklight = New System.Windows.Forms.NumericUpDown
        Me.Label29 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.pnlOption3 = New System.Windows.Forms.Panel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.nudCalAfterBump = New System.Windows.Forms.NumericUpDown
        Me.Label31 = New System.Windows.Forms.Label
        Me.chkCalAfterBump = New System.Windows.Forms.CheckBox
        Me.nudBumpThreshold = New System.Windows.Forms.NumericUpDown
        Me.Label33 = New System.Windows.Forms.Label
        Me.nudBumpTime = New System.Windows.Forms.NumericUpDown
        Me.Label34 = New System.Windows.Forms.Label
        Me.chkBumpFunction = New System.Windows.Forms.CheckBox
        Me.chkBumpRemainder = New System.Windows.Forms.CheckBox
        Me.nudBumpInterval = New System.Windows.Forms.NumericUpDown
        Me.Label35 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.cmbBmpChk = New System.Windows.Forms.ComboBox
        Me.lblBmpChk = New System.Windows.Forms.Label
        Me.rdoBumpLimitTypeDisable = New System.Windows.Forms.RadioButton
        Me.rdoBumpLimitTypeEnable = New System.Windows.Forms.RadioButton
        Me.rdoBumpLimitTypeNone = New System.Windows.Forms.RadioButton
        Me.Label30 = New System.Windows.Forms.Label
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.pnlOption4 = New System.Windows.Forms.Panel
        Me.cmbDestination = New System.Windows.Forms.ComboBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.cmbDateForm = New System.Windows.Forms.ComboBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.chkAlarm = New System.Windows.Forms.CheckBox
        Me.chkCSA = New System.Windows.Forms.CheckBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.chkInert = New System.Windows.Forms.CheckBox
        Me.nudMandown3 = New System.Windows.Forms.NumericUpDown
        Me.chkDESAuto = New System.Windows.Forms.CheckBox
        Me.nudMandown2 = New System.Windows.Forms.NumericUpDown
        Me.chkKeySound = New System.Windows.Forms.CheckBox
        Me.nudMandown1 = New System.Windows.Forms.NumericUpDown
        Me.txtInertAlarm = New System.Windows.Forms.TextBox
        Me.chkMandown = New System.Windows.Forms.CheckBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.chkPanic = New System.Windows.Forms.CheckBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.txtInertWarning = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.pnlOption5 = New System.Windows.Forms.Panel
        Me.chkCalInitialGo = New System.Windows.Forms.CheckBox
        Me.chkBumpInitialGo = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtMemo = New System.Windows.Forms.TextBox
        Me.pnlParameterSetting2 = New System.Windows.Forms.Panel
        Me.Label8 = New System.Windows.Forms.Label
        Me.pnlROM = New System.Windows.Forms.Panel
        Me.txtRomNo = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtCradleRomNo = New System.Windows.Forms.TextBox
        Me.txtSUM = New System.Windows.Forms.TextBox
        Me.txtCradleSUM = New System.Windows.Forms.TextBox
        Me.txtHeaderSNO = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.txtOperator = New System.Windows.Forms.TextBox
        Me.pnlParameterSetting1 = New System.Windows.Forms.Panel
        Me.cmbUserID = New System.Windows.Forms.ComboBox
        Me.cmbStationID = New System.Windows.Forms.ComboBox
        Me.nudSamInterval = New System.Windows.Forms.NumericUpDown
        Me.nudCalInterval = New System.Windows.Forms.NumericUpDown
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtSerialNo = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.tpgSensorSetting = New System.Windows.Forms.TabPage
        Me.cmbUnit = New System.Windows.Forms.ComboBox
        Me.grpPID = New System.Windows.Forms.GroupBox
        Me.txtPID_FULL = New System.Windows.Forms.TextBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.txtPID_FC = New System.Windows.Forms.TextBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.txtPIDNo = New System.Windows.Forms.TextBox
        Me.txtPID_F = New System.Windows.Forms.TextBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.cmbSensorOnOff = New System.Windows.Forms.ComboBox
        Me.cmbSensor = New System.Windows.Forms.ComboBox
        Me.dgvSensor = New System.Windows.Forms.DataGridView
        Me.tpgStationUser = New System.Windows.Forms.TabPage
        Me.dgvStation = New System.Windows.Forms.DataGridView
        Me.No = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Station = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnUserImport = New System.Windows.Forms.Button
        Me.btnStationImport = New System.Windows.Forms.Button
        Me.btnUserExport = New System.Windows.Forms.Button
        Me.btnStationExport = New System.Windows.Forms.Button
        Me.dgvUser = New System.Windows.Forms.DataGridView
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txtHeaderModel = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtHeaderSerialNo = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtHeaderStationID = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtHeaderLoadDate = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnViewLogs = New System.Windows.Forms.Button
        Me.tmrSave = New System.Windows.Forms.Timer(Me.components)
        Me.lblSpaceCount = New System.Windows.Forms.Label
        Me.chkSensorLifeWarning = New System.Windows.Forms.CheckBox
        Me.tabInstrument.SuspendLayout()
        Me.tpgParameterSetting.SuspendLayout()
        Me.tabOption.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.pnlOption1.SuspendLayout()
        Me.pnlOxyAlarm.SuspendLayout()
        Me.pnlCheck.SuspendLayout()
        Me.pnlCalLimit.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.pnlOption2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.nudBhTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudConfirmation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudContrast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBacklight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.pnlOption3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.nudCalAfterBump, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.pnlOption4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.nudMandown3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMandown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMandown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.pnlOption5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlParameterSetting2.SuspendLayout()
        Me.pnlROM.SuspendLayout()
        Me.pnlParameterSetting1.SuspendLayout()
        CType(Me.nudSamInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCalInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgSensorSetting.SuspendLayout()
        Me.grpPID.SuspendLayout()
        CType(Me.dgvSensor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgStationUser.SuspendLayout()
        CType(Me.dgvStation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtHeaderUserID
        '
        Me.txtHeaderUserID.Location = New System.Drawing.Point(360, 47)
        Me.txtHeaderUserID.Name = "txtHeaderUserID"
        Me.txtHeaderUserID.ReadOnly = True
        Me.txtHeaderUserID.Size = New System.Drawing.Size(152, 27)
        Me.txtHeaderUserID.TabIndex = 2
        Me.txtHeaderUserID.TabStop = False
        '
        'txtHeaderDateTime
        '
        Me.txtHeaderDateTime.Location = New System.Drawing.Point(600, 16)
        Me.txtHeaderDateTime.Name = "txtHeaderDateTime"
        Me.txtHeaderDateTime.ReadOnly = True
        Me.txtHeaderDateTime.Size = New System.Drawing.Size(168, 27)
        Me.txtHeaderDateTime.TabIndex = 5
        Me.txtHeaderDateTime.TabStop = False
        '
        'tabInstrument
        '
        Me.tabInstrument.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabInstrument.Controls.Add(Me.tpgParameterSetting)
        Me.tabInstrument.Controls.Add(Me.tpgSensorSetting)
        Me.tabInstrument.Controls.Add(Me.tpgStationUser)
        Me.tabInstrument.Location = New System.Drawing.Point(8, 90)
        Me.tabInstrument.Name = "tabInstrument"
        Me.tabInstrument.SelectedIndex = 0
        Me.tabInstrument.Size = New System.Drawing.Size(852, 458)
        Me.tabInstrument.TabIndex = 0
        '
        'tpgParameterSetting
        '
        Me.tpgParameterSetting.Controls.Add(Me.tabOption)
        Me.tpgParameterSetting.Controls.Add(Me.Panel1)
        Me.tpgParameterSetting.Controls.Add(Me.pnlParameterSetting2)
        Me.tpgParameterSetting.Controls.Add(Me.pnlParameterSetting1)
        Me.tpgParameterSetting.Location = New System.Drawing.Point(4, 28)
        Me.tpgParameterSetting.Name = "tpgParameterSetting"
        Me.tpgParameterSetting.Size = New System.Drawing.Size(844, 426)
        Me.tpgParameterSetting.TabIndex = 0
        Me.tpgParameterSetting.Text = "Parameter"
        Me.tpgParameterSetting.UseVisualStyleBackColor = True
        '
        'tabOption
        '
        Me.tabOption.Controls.Add(Me.TabPage1)
        Me.tabOption.Controls.Add(Me.TabPage2)
        Me.tabOption.Controls.Add(Me.TabPage3)
        Me.tabOption.Controls.Add(Me.TabPage4)
        Me.tabOption.Controls.Add(Me.TabPage5)
        Me.tabOption.Location = New System.Drawing.Point(0, 190)
        Me.tabOption.Name = "tabOption"
        Me.tabOption.SelectedIndex = 0
        Me.tabOption.Size = New System.Drawing.Size(832, 240)
        Me.tabOption.TabIndex = 22
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.pnlOption1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(824, 208)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Option 1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'pnlOption1
        '
        Me.pnlOption1.Controls.Add(Me.GroupBox3)
        Me.pnlOption1.Controls.Add(Me.pnlOxyAlarm)
        Me.pnlOption1.Controls.Add(Me.pnlCheck)
        Me.pnlOption1.Controls.Add(Me.pnlCalLimit)
        Me.pnlOption1.Enabled = False
        Me.pnlOption1.Location = New System.Drawing.Point(3, 6)
        Me.pnlOption1.Name = "pnlOption1"
        Me.pnlOption1.Size = New System.Drawing.Size(830, 212)
        Me.pnlOption1.TabIndex = 24
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(5, 89)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(800, 4)
        Me.GroupBox3.TabIndex = 23
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "GroupBox1"
        '
        'pnlOxyAlarm
        '
        Me.pnlOxyAlarm.Controls.Add(Me.rdoH_HH)
        Me.pnlOxyAlarm.Controls.Add(Me.rdoL_H)
        Me.pnlOxyAlarm.Controls.Add(Me.Label21)
        Me.pnlOxyAlarm.Controls.Add(Me.rdoL_LL)
        Me.pnlOxyAlarm.Location = New System.Drawing.Point(65, 7)
        Me.pnlOxyAlarm.Name = "pnlOxyAlarm"
        Me.pnlOxyAlarm.Size = New System.Drawing.Size(340, 79)
        Me.pnlOxyAlarm.TabIndex = 16
        '
        'rdoH_HH
        '
        Me.rdoH_HH.AutoSize = True
        Me.rdoH_HH.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoH_HH.Location = New System.Drawing.Point(151, 52)
        Me.rdoH_HH.Name = "rdoH_HH"
        Me.rdoH_HH.Size = New System.Drawing.Size(162, 23)
        Me.rdoH_HH.TabIndex = 4
        Me.rdoH_HH.Text = "Both Alarms Rising"
        '
        'rdoL_H
        '
        Me.rdoL_H.AutoSize = True
        Me.rdoL_H.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoL_H.Location = New System.Drawing.Point(152, 5)
        Me.rdoL_H.Name = "rdoL_H"
        Me.rdoL_H.Size = New System.Drawing.Size(152, 23)
        Me.rdoL_H.TabIndex = 3
        Me.rdoL_H.Text = "Falling and Rising"
        '
        'Label21
        '
        Me.Label21.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label21.Location = New System.Drawing.Point(0, 5)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(170, 24)
        Me.Label21.TabIndex = 2
        Me.Label21.Text = "OXY Alarm Pattern"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoL_LL
        '
        Me.rdoL_LL.AutoSize = True
        Me.rdoL_LL.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoL_LL.Location = New System.Drawing.Point(152, 29)
        Me.rdoL_LL.Name = "rdoL_LL"
        Me.rdoL_LL.Size = New System.Drawing.Size(165, 23)
        Me.rdoL_LL.TabIndex = 1
        Me.rdoL_LL.Text = "Both Alarms Falling"
        '
        'pnlCheck
        '
        Me.pnlCheck.Controls.Add(Me.chkPumpDisp)
        Me.pnlCheck.Controls.Add(Me.chkDemanZero)
        Me.pnlCheck.Controls.Add(Me.chkDispSpace)
        Me.pnlCheck.Controls.Add(Me.chkLogaClear)
        Me.pnlCheck.Controls.Add(Me.chkLunchBreak)
        Me.pnlCheck.Controls.Add(Me.chkIDDisp)
        Me.pnlCheck.Controls.Add(Me.chkAlarmSilence)
        Me.pnlCheck.Controls.Add(Me.chkAutoZero)
        Me.pnlCheck.Controls.Add(Me.chkAlarmLatching)
        Me.pnlCheck.Controls.Add(Me.chkCalLimitDisp)
        Me.pnlCheck.Controls.Add(Me.chkLogOverwirte)
        Me.pnlCheck.Location = New System.Drawing.Point(65, 96)
        Me.pnlCheck.Name = "pnlCheck"
        Me.pnlCheck.Size = New System.Drawing.Size(757, 96)
        Me.pnlCheck.TabIndex = 18
        '
        'chkPumpDisp
        '
        Me.chkPumpDisp.AutoSize = True
        Me.chkPumpDisp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkPumpDisp.Location = New System.Drawing.Point(582, 65)
        Me.chkPumpDisp.Name = "chkPumpDisp"
        Me.chkPumpDisp.Size = New System.Drawing.Size(158, 23)
        Me.chkPumpDisp.TabIndex = 29
        Me.chkPumpDisp.Text = "Pump OFF Display"
        '
        'chkDemanZero
        '
        Me.chkDemanZero.AutoSize = True
        Me.chkDemanZero.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDemanZero.Location = New System.Drawing.Point(346, 65)
        Me.chkDemanZero.Name = "chkDemanZero"
        Me.chkDemanZero.Size = New System.Drawing.Size(232, 23)
        Me.chkDemanZero.TabIndex = 28
        Me.chkDemanZero.Text = "Zero Adjustment on demand"
        '
        'chkDispSpace
        '
        Me.chkDispSpace.AutoSize = True
        Me.chkDispSpace.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDispSpace.Location = New System.Drawing.Point(582, 8)
        Me.chkDispSpace.Name = "chkDispSpace"
        Me.chkDispSpace.Size = New System.Drawing.Size(149, 23)
        Me.chkDispSpace.TabIndex = 27
        Me.chkDispSpace.Text = "Data Log Remain"
        '
        'chkLogaClear
        '
        Me.chkLogaClear.AutoSize = True
        Me.chkLogaClear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkLogaClear.Location = New System.Drawing.Point(346, 35)
        Me.chkLogaClear.Name = "chkLogaClear"
        Me.chkLogaClear.Size = New System.Drawing.Size(153, 23)
        Me.chkLogaClear.TabIndex = 27
        Me.chkLogaClear.Text = "Data Log Memory"
        '
        'chkLunchBreak
        '
        Me.chkLunchBreak.AutoSize = True
        Me.chkLunchBreak.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkLunchBreak.Location = New System.Drawing.Point(151, 35)
        Me.chkLunchBreak.Name = "chkLunchBreak"
        Me.chkLunchBreak.Size = New System.Drawing.Size(114, 23)
        Me.chkLunchBreak.TabIndex = 14
        Me.chkLunchBreak.Text = "Lunch Break"
        '
        'chkIDDisp
        '
        Me.chkIDDisp.AutoSize = True
        Me.chkIDDisp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkIDDisp.Location = New System.Drawing.Point(4, 66)
        Me.chkIDDisp.Name = "chkIDDisp"
        Me.chkIDDisp.Size = New System.Drawing.Size(132, 23)
        Me.chkIDDisp.TabIndex = 13
        Me.chkIDDisp.Text = "User/StationID"
        '
        'chkAlarmSilence
        '
        Me.chkAlarmSilence.AutoSize = True
        Me.chkAlarmSilence.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAlarmSilence.Location = New System.Drawing.Point(4, 36)
        Me.chkAlarmSilence.Name = "chkAlarmSilence"
        Me.chkAlarmSilence.Size = New System.Drawing.Size(125, 23)
        Me.chkAlarmSilence.TabIndex = 12
        Me.chkAlarmSilence.Text = "Alarm Silence"
        '
        'chkAutoZero
        '
        Me.chkAutoZero.AutoSize = True
        Me.chkAutoZero.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAutoZero.Location = New System.Drawing.Point(151, 65)
        Me.chkAutoZero.Name = "chkAutoZero"
        Me.chkAutoZero.Size = New System.Drawing.Size(161, 23)
        Me.chkAutoZero.TabIndex = 7
        Me.chkAutoZero.Text = "Auto Fresh Air Adj"
        '
        'chkAlarmLatching
        '
        Me.chkAlarmLatching.AutoSize = True
        Me.chkAlarmLatching.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAlarmLatching.Location = New System.Drawing.Point(4, 8)
        Me.chkAlarmLatching.Name = "chkAlarmLatching"
        Me.chkAlarmLatching.Size = New System.Drawing.Size(135, 23)
        Me.chkAlarmLatching.TabIndex = 4
        Me.chkAlarmLatching.Text = "Alarm Latching"
        '
        'chkCalLimitDisp
        '
        Me.chkCalLimitDisp.AutoSize = True
        Me.chkCalLimitDisp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkCalLimitDisp.Location = New System.Drawing.Point(152, 8)
        Me.chkCalLimitDisp.Name = "chkCalLimitDisp"
        Me.chkCalLimitDisp.Size = New System.Drawing.Size(123, 23)
        Me.chkCalLimitDisp.TabIndex = 1
        Me.chkCalLimitDisp.Text = "Cal Reminder"
        '
        'chkLogOverwirte
        '
        Me.chkLogOverwirte.AutoSize = True
        Me.chkLogOverwirte.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkLogOverwirte.Location = New System.Drawing.Point(346, 7)
        Me.chkLogOverwirte.Name = "chkLogOverwirte"
        Me.chkLogOverwirte.Size = New System.Drawing.Size(165, 23)
        Me.chkLogOverwirte.TabIndex = 6
        Me.chkLogOverwirte.Text = "Data Log Overwrite"
        '
        'pnlCalLimit
        '
        Me.pnlCalLimit.Controls.Add(Me.cmbCalChk)
        Me.pnlCalLimit.Controls.Add(Me.lblCalChk)
        Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeDisable)
        Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeEnable)
        Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeNone)
        Me.pnlCalLimit.Controls.Add(Me.Label24)
        Me.pnlCalLimit.Location = New System.Drawing.Point(411, 7)
        Me.pnlCalLimit.Name = "pnlCalLimit"
        Me.pnlCalLimit.Size = New System.Drawing.Size(404, 79)
        Me.pnlCalLimit.TabIndex = 17
        '
        'cmbCalChk
        '
        Me.cmbCalChk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCalChk.FormattingEnabled = True
        Me.cmbCalChk.Items.AddRange(New Object() {"4GAS", "ALL"})
        Me.cmbCalChk.Location = New System.Drawing.Point(146, 48)
        Me.cmbCalChk.Name = "cmbCalChk"
        Me.cmbCalChk.Size = New System.Drawing.Size(64, 27)
        Me.cmbCalChk.TabIndex = 6
        '
        'lblCalChk
        '
        Me.lblCalChk.AutoSize = True
        Me.lblCalChk.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCalChk.Location = New System.Drawing.Point(16, 51)
        Me.lblCalChk.Name = "lblCalChk"
        Me.lblCalChk.Size = New System.Drawing.Size(109, 19)
        Me.lblCalChk.TabIndex = 5
        Me.lblCalChk.Text = "Cal Check Gas"
        Me.lblCalChk.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoCalLimitTypeDisable
        '
        Me.rdoCalLimitTypeDisable.AutoSize = True
        Me.rdoCalLimitTypeDisable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCalLimitTypeDisable.Location = New System.Drawing.Point(216, 28)
        Me.rdoCalLimitTypeDisable.Name = "rdoCalLimitTypeDisable"
        Me.rdoCalLimitTypeDisable.Size = New System.Drawing.Size(127, 23)
        Me.rdoCalLimitTypeDisable.TabIndex = 1
        Me.rdoCalLimitTypeDisable.Text = "Must Calibrate"
        '
        'rdoCalLimitTypeEnable
        '
        Me.rdoCalLimitTypeEnable.AutoSize = True
        Me.rdoCalLimitTypeEnable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCalLimitTypeEnable.Location = New System.Drawing.Point(216, 4)
        Me.rdoCalLimitTypeEnable.Name = "rdoCalLimitTypeEnable"
        Me.rdoCalLimitTypeEnable.Size = New System.Drawing.Size(130, 23)
        Me.rdoCalLimitTypeEnable.TabIndex = 0
        Me.rdoCalLimitTypeEnable.Text = "Confirm to Cal"
        '
        'rdoCalLimitTypeNone
        '
        Me.rdoCalLimitTypeNone.AutoSize = True
        Me.rdoCalLimitTypeNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCalLimitTypeNone.Location = New System.Drawing.Point(216, 52)
        Me.rdoCalLimitTypeNone.Name = "rdoCalLimitTypeNone"
        Me.rdoCalLimitTypeNone.Size = New System.Drawing.Size(145, 23)
        Me.rdoCalLimitTypeNone.TabIndex = 2
        Me.rdoCalLimitTypeNone.Text = "Notification Only"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label24.Location = New System.Drawing.Point(16, 9)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(124, 19)
        Me.Label24.TabIndex = 4
        Me.Label24.Text = "Cal past due Act"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.pnlOption2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 28)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(824, 208)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Option 2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'pnlOption2
        '
        Me.pnlOption2.Controls.Add(Me.cmbLangauge)
        Me.pnlOption2.Controls.Add(Me.Label9)
        Me.pnlOption2.Controls.Add(Me.txtMaintePasswd)
        Me.pnlOption2.Controls.Add(Me.chkPasswdProtection)
        Me.pnlOption2.Controls.Add(Me.Label39)
        Me.pnlOption2.Controls.Add(Me.chkEnableMaintePasswd)
        Me.pnlOption2.Controls.Add(Me.txtUserPasswd)
        Me.pnlOption2.Controls.Add(Me.chkEnablePasswd)
        Me.pnlOption2.Controls.Add(Me.Panel2)
        Me.pnlOption2.Controls.Add(Me.chkInverse)
        Me.pnlOption2.Controls.Add(Me.chkBeep)
        Me.pnlOption2.Controls.Add(Me.chkPeakBar)
        Me.pnlOption2.Controls.Add(Me.nudConfirmation)
        Me.pnlOption2.Controls.Add(Me.nudContrast)
        Me.pnlOption2.Controls.Add(Me.Label5)
        Me.pnlOption2.Controls.Add(Me.nudBacklight)
        Me.pnlOption2.Controls.Add(Me.Label29)
        Me.pnlOption2.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOption2.Enabled = False
        Me.pnlOption2.Location = New System.Drawing.Point(3, 3)
        Me.pnlOption2.Name = "pnlOption2"
        Me.pnlOption2.Size = New System.Drawing.Size(818, 198)
        Me.pnlOption2.TabIndex = 18
        '
        'cmbLangauge
        '
        Me.cmbLangauge.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLangauge.FormattingEnabled = True
        Me.cmbLangauge.Items.AddRange(New Object() {"ENGLISH", "JAPANESE", "ITALIAN", "SPANISH", "GERMAN", "FRENCH", "PORTUGUESE", "RUSSIAN", "KOREAN"})
        Me.cmbLangauge.Location = New System.Drawing.Point(104, 12)
        Me.cmbLangauge.Name = "cmbLangauge"
        Me.cmbLangauge.Size = New System.Drawing.Size(159, 27)
        Me.cmbLangauge.TabIndex = 59
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label9.Location = New System.Drawing.Point(19, 15)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(77, 19)
        Me.Label9.TabIndex = 58
        Me.Label9.Text = "Language"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaintePasswd
        '
        Me.txtMaintePasswd.Location = New System.Drawing.Point(482, 151)
        Me.txtMaintePasswd.Name = "txtMaintePasswd"
        Me.txtMaintePasswd.Size = New System.Drawing.Size(56, 27)
        Me.txtMaintePasswd.TabIndex = 57
        Me.txtMaintePasswd.Text = "9999"
        '
        'chkPasswdProtection
        '
        Me.chkPasswdProtection.AutoSize = True
        Me.chkPasswdProtection.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkPasswdProtection.Location = New System.Drawing.Point(285, 129)
        Me.chkPasswdProtection.Name = "chkPasswdProtection"
        Me.chkPasswdProtection.Size = New System.Drawing.Size(171, 23)
        Me.chkPasswdProtection.TabIndex = 56
        Me.chkPasswdProtection.Text = "Password Protection"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label39.Location = New System.Drawing.Point(773, 155)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(36, 19)
        Me.Label39.TabIndex = 34
        Me.Label39.Text = "min"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnableMaintePasswd
        '
        Me.chkEnableMaintePasswd.AutoSize = True
        Me.chkEnableMaintePasswd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkEnableMaintePasswd.Location = New System.Drawing.Point(285, 155)
        Me.chkEnableMaintePasswd.Name = "chkEnableMaintePasswd"
        Me.chkEnableMaintePasswd.Size = New System.Drawing.Size(191, 23)
        Me.chkEnableMaintePasswd.TabIndex = 56
        Me.chkEnableMaintePasswd.Text = "Maintenance Protection"
        '
        'txtUserPasswd
        '
        Me.txtUserPasswd.Location = New System.Drawing.Point(482, 101)
        Me.txtUserPasswd.Name = "txtUserPasswd"
        Me.txtUserPasswd.Size = New System.Drawing.Size(56, 27)
        Me.txtUserPasswd.TabIndex = 57
        Me.txtUserPasswd.Text = "9999"
        '
        'chkEnablePasswd
        '
        Me.chkEnablePasswd.AutoSize = True
        Me.chkEnablePasswd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkEnablePasswd.Location = New System.Drawing.Point(285, 103)
        Me.chkEnablePasswd.Name = "chkEnablePasswd"
        Me.chkEnablePasswd.Size = New System.Drawing.Size(179, 23)
        Me.chkEnablePasswd.TabIndex = 56
        Me.chkEnablePasswd.Text = "User Mode Protection"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.nudBhTime)
        Me.Panel2.Controls.Add(Me.Label26)
        Me.Panel2.Controls.Add(Me.chkLeakCO)
        Me.Panel2.Controls.Add(Me.chkLeakBuzzer)
        Me.Panel2.Controls.Add(Me.cmbLBmode)
        Me.Panel2.Controls.Add(Me.Label25)
        Me.Panel2.Location = New System.Drawing.Point(282, 14)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(527, 81)
        Me.Panel2.TabIndex = 52
        '
        'nudBhTime
        '
        Me.nudBhTime.Increment = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nudBhTime.Location = New System.Drawing.Point(188, 43)
        Me.nudBhTime.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudBhTime.Minimum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudBhTime.Name = "nudBhTime"
        Me.nudBhTime.Size = New System.Drawing.Size(72, 27)
        Me.nudBhTime.TabIndex = 41
        Me.nudBhTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBhTime.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label26.Location = New System.Drawing.Point(18, 43)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(147, 19)
        Me.Label26.TabIndex = 20
        Me.Label26.Text = "BH Measuring Time"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkLeakCO
        '
        Me.chkLeakCO.AutoSize = True
        Me.chkLeakCO.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkLeakCO.Location = New System.Drawing.Point(309, 39)
        Me.chkLeakCO.Name = "chkLeakCO"
        Me.chkLeakCO.Size = New System.Drawing.Size(169, 23)
        Me.chkLeakCO.TabIndex = 48
        Me.chkLeakCO.Text = "Leak Check with CO"
        '
        'chkLeakBuzzer
        '
        Me.chkLeakBuzzer.AutoSize = True
        Me.chkLeakBuzzer.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkLeakBuzzer.Location = New System.Drawing.Point(309, 2)
        Me.chkLeakBuzzer.Name = "chkLeakBuzzer"
        Me.chkLeakBuzzer.Size = New System.Drawing.Size(158, 23)
        Me.chkLeakBuzzer.TabIndex = 48
        Me.chkLeakBuzzer.Text = "Leak Check Buzzer"
        '
        'cmbLBmode
        '
        Me.cmbLBmode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLBmode.FormattingEnabled = True
        Me.cmbLBmode.Items.AddRange(New Object() {"OFF", "LEAK CHECK ONLY", "BAR HOLE ONLY", "LC & BH"})
        Me.cmbLBmode.Location = New System.Drawing.Point(101, 1)
        Me.cmbLBmode.Name = "cmbLBmode"
        Me.cmbLBmode.Size = New System.Drawing.Size(159, 27)
        Me.cmbLBmode.TabIndex = 19
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label25.Location = New System.Drawing.Point(18, 2)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(69, 19)
        Me.Label25.TabIndex = 18
        Me.Label25.Text = "LB Mode"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkInverse
        '
        Me.chkInverse.AutoSize = True
        Me.chkInverse.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkInverse.Location = New System.Drawing.Point(23, 126)
        Me.chkInverse.Name = "chkInverse"
        Me.chkInverse.Size = New System.Drawing.Size(143, 23)
        Me.chkInverse.TabIndex = 50
        Me.chkInverse.Text = "LCD Auto Invert"
        '
        'chkBeep
        '
        Me.chkBeep.AutoSize = True
        Me.chkBeep.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBeep.Location = New System.Drawing.Point(591, 155)
        Me.chkBeep.Name = "chkBeep"
        Me.chkBeep.Size = New System.Drawing.Size(120, 23)
        Me.chkBeep.TabIndex = 50
        Me.chkBeep.Text = "Confirmation"
        '
        'chkPeakBar
        '
        Me.chkPeakBar.AutoSize = True
        Me.chkPeakBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkPeakBar.Location = New System.Drawing.Point(23, 155)
        Me.chkPeakBar.Name = "chkPeakBar"
        Me.chkPeakBar.Size = New System.Drawing.Size(145, 23)
        Me.chkPeakBar.TabIndex = 49
        Me.chkPeakBar.Text = "Peak Bar Display"
        '
        'nudConfirmation
        '
        Me.nudConfirmation.Location = New System.Drawing.Point(724, 151)
        Me.nudConfirmation.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudConfirmation.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudConfirmation.Name = "nudConfirmation"
        Me.nudConfirmation.Size = New System.Drawing.Size(43, 27)
        Me.nudConfirmation.TabIndex = 33
        Me.nudConfirmation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudConfirmation.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'nudContrast
        '
        Me.nudContrast.Location = New System.Drawing.Point(191, 88)
        Me.nudContrast.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudContrast.Name = "nudContrast"
        Me.nudContrast.Size = New System.Drawing.Size(72, 27)
        Me.nudContrast.TabIndex = 33
        Me.nudContrast.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudContrast.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(19, 86)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(102, 19)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "LCD Contrast"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudBacklight
        '
        Me.nudBacklight.Location = New System.Drawing.Point(191, 55)
        Me.nudBacklight.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBacklight.Name = "nudBacklight"
        Me.nudBacklight.Size = New System.Drawing.Size(72, 27)
        Me.nudBacklight.TabIndex = 33
        Me.nudBacklight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBacklight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label29.Location = New System.Drawing.Point(19, 53)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(116, 19)
        Me.Label29.TabIndex = 34
        Me.Label29.Text = "Backlight Delay"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.pnlOption3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 28)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(824, 208)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Option 3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'pnlOption3
        '
        Me.pnlOption3.AutoSize = True
        Me.pnlOption3.Controls.Add(Me.GroupBox2)
        Me.pnlOption3.Controls.Add(Me.chkBumpFunction)
        Me.pnlOption3.Controls.Add(Me.chkBumpRemainder)
        Me.pnlOption3.Controls.Add(Me.nudBumpInterval)
        Me.pnlOption3.Controls.Add(Me.Label35)
        Me.pnlOption3.Controls.Add(Me.Panel5)
        Me.pnlOption3.Enabled = False
        Me.pnlOption3.Location = New System.Drawing.Point(-3, -2)
        Me.pnlOption3.Name = "pnlOption3"
        Me.pnlOption3.Size = New System.Drawing.Size(830, 212)
        Me.pnlOption3.TabIndex = 25
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.nudCalAfterBump)
        Me.GroupBox2.Controls.Add(Me.Label31)
        Me.GroupBox2.Controls.Add(Me.chkCalAfterBump)
        Me.GroupBox2.Controls.Add(Me.nudBumpThreshold)
        Me.GroupBox2.Controls.Add(Me.Label33)
        Me.GroupBox2.Controls.Add(Me.nudBumpTime)
        Me.GroupBox2.Controls.Add(Me.Label34)
        Me.GroupBox2.Location = New System.Drawing.Point(30, 117)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(770, 83)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Bump Test Parameter"
        '
        'nudCalAfterBump
        '
        Me.nudCalAfterBump.Increment = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudCalAfterBump.Location = New System.Drawing.Point(682, 48)
        Me.nudCalAfterBump.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nudCalAfterBump.Minimum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.nudCalAfterBump.Name = "nudCalAfterBump"
        Me.nudCalAfterBump.Size = New System.Drawing.Size(72, 27)
        Me.nudCalAfterBump.TabIndex = 21
        Me.nudCalAfterBump.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudCalAfterBump.Value = New Decimal(New Integer() {90, 0, 0, 0})
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label31.Location = New System.Drawing.Point(332, 53)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(324, 19)
        Me.Label31.TabIndex = 22
        Me.Label31.Text = "Calibration Time(sec) after Bump Test Failed"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkCalAfterBump
        '
        Me.chkCalAfterBump.AutoSize = True
        Me.chkCalAfterBump.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkCalAfterBump.Location = New System.Drawing.Point(16, 52)
        Me.chkCalAfterBump.Name = "chkCalAfterBump"
        Me.chkCalAfterBump.Size = New System.Drawing.Size(268, 23)
        Me.chkCalAfterBump.TabIndex = 20
        Me.chkCalAfterBump.Text = "Calibration after Bump Test Failed"
        '
        'nudBumpThreshold
        '
        Me.nudBumpThreshold.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudBumpThreshold.Location = New System.Drawing.Point(682, 15)
        Me.nudBumpThreshold.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudBumpThreshold.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudBumpThreshold.Name = "nudBumpThreshold"
        Me.nudBumpThreshold.Size = New System.Drawing.Size(72, 27)
        Me.nudBumpThreshold.TabIndex = 18
        Me.nudBumpThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBumpThreshold.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label33
        '
        Me.Label33.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label33.Location = New System.Drawing.Point(428, 19)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(228, 27)
        Me.Label33.TabIndex = 19
        Me.Label33.Text = "Bump Test Threshold(%)"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nudBumpTime
        '
        Me.nudBumpTime.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudBumpTime.Location = New System.Drawing.Point(237, 19)
        Me.nudBumpTime.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.nudBumpTime.Minimum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudBumpTime.Name = "nudBumpTime"
        Me.nudBumpTime.Size = New System.Drawing.Size(72, 27)
        Me.nudBumpTime.TabIndex = 16
        Me.nudBumpTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBumpTime.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label34
        '
        Me.Label34.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label34.Location = New System.Drawing.Point(34, 19)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(178, 27)
        Me.Label34.TabIndex = 17
        Me.Label34.Text = "Bump Test Time(Sec)"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkBumpFunction
        '
        Me.chkBumpFunction.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBumpFunction.Location = New System.Drawing.Point(27, 7)
        Me.chkBumpFunction.Name = "chkBumpFunction"
        Me.chkBumpFunction.Size = New System.Drawing.Size(252, 24)
        Me.chkBumpFunction.TabIndex = 21
        Me.chkBumpFunction.Text = "Bump Test Function"
        '
        'chkBumpRemainder
        '
        Me.chkBumpRemainder.AutoSize = True
        Me.chkBumpRemainder.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBumpRemainder.Location = New System.Drawing.Point(46, 42)
        Me.chkBumpRemainder.Name = "chkBumpRemainder"
        Me.chkBumpRemainder.Size = New System.Drawing.Size(225, 23)
        Me.chkBumpRemainder.TabIndex = 18
        Me.chkBumpRemainder.Text = "Bump Test Time Remaining"
        '
        'nudBumpInterval
        '
        Me.nudBumpInterval.Location = New System.Drawing.Point(265, 72)
        Me.nudBumpInterval.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudBumpInterval.Name = "nudBumpInterval"
        Me.nudBumpInterval.Size = New System.Drawing.Size(72, 27)
        Me.nudBumpInterval.TabIndex = 19
        Me.nudBumpInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBumpInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label35.Location = New System.Drawing.Point(62, 72)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(183, 19)
        Me.Label35.TabIndex = 20
        Me.Label35.Text = "Bump Test Interval(Day)"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.cmbBmpChk)
        Me.Panel5.Controls.Add(Me.lblBmpChk)
        Me.Panel5.Controls.Add(Me.rdoBumpLimitTypeDisable)
        Me.Panel5.Controls.Add(Me.rdoBumpLimitTypeEnable)
        Me.Panel5.Controls.Add(Me.rdoBumpLimitTypeNone)
        Me.Panel5.Controls.Add(Me.Label30)
        Me.Panel5.Location = New System.Drawing.Point(388, 36)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(412, 80)
        Me.Panel5.TabIndex = 17
        '
        'cmbBmpChk
        '
        Me.cmbBmpChk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBmpChk.FormattingEnabled = True
        Me.cmbBmpChk.Items.AddRange(New Object() {"4GAS", "ALL"})
        Me.cmbBmpChk.Location = New System.Drawing.Point(138, 46)
        Me.cmbBmpChk.Name = "cmbBmpChk"
        Me.cmbBmpChk.Size = New System.Drawing.Size(64, 27)
        Me.cmbBmpChk.TabIndex = 8
        '
        'lblBmpChk
        '
        Me.lblBmpChk.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblBmpChk.Location = New System.Drawing.Point(0, 46)
        Me.lblBmpChk.Name = "lblBmpChk"
        Me.lblBmpChk.Size = New System.Drawing.Size(133, 24)
        Me.lblBmpChk.TabIndex = 7
        Me.lblBmpChk.Text = "Bump Check Gas"
        Me.lblBmpChk.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoBumpLimitTypeDisable
        '
        Me.rdoBumpLimitTypeDisable.AutoSize = True
        Me.rdoBumpLimitTypeDisable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoBumpLimitTypeDisable.Location = New System.Drawing.Point(213, 28)
        Me.rdoBumpLimitTypeDisable.Name = "rdoBumpLimitTypeDisable"
        Me.rdoBumpLimitTypeDisable.Size = New System.Drawing.Size(141, 23)
        Me.rdoBumpLimitTypeDisable.TabIndex = 1
        Me.rdoBumpLimitTypeDisable.Text = "Must Bump Test"
        '
        'rdoBumpLimitTypeEnable
        '
        Me.rdoBumpLimitTypeEnable.AutoSize = True
        Me.rdoBumpLimitTypeEnable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoBumpLimitTypeEnable.Location = New System.Drawing.Point(213, 4)
        Me.rdoBumpLimitTypeEnable.Name = "rdoBumpLimitTypeEnable"
        Me.rdoBumpLimitTypeEnable.Size = New System.Drawing.Size(184, 23)
        Me.rdoBumpLimitTypeEnable.TabIndex = 0
        Me.rdoBumpLimitTypeEnable.Text = "Confirm to Bump Test"
        '
        'rdoBumpLimitTypeNone
        '
        Me.rdoBumpLimitTypeNone.AutoSize = True
        Me.rdoBumpLimitTypeNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoBumpLimitTypeNone.Location = New System.Drawing.Point(213, 52)
        Me.rdoBumpLimitTypeNone.Name = "rdoBumpLimitTypeNone"
        Me.rdoBumpLimitTypeNone.Size = New System.Drawing.Size(145, 23)
        Me.rdoBumpLimitTypeNone.TabIndex = 2
        Me.rdoBumpLimitTypeNone.Text = "Notification Only"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label30.Location = New System.Drawing.Point(0, 4)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(178, 19)
        Me.Label30.TabIndex = 4
        Me.Label30.Text = "Bump Test past due Act"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.pnlOption4)
        Me.TabPage4.Location = New System.Drawing.Point(4, 28)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(824, 208)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Option 4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'pnlOption4
        '
        Me.pnlOption4.AutoSize = True
        Me.pnlOption4.Controls.Add(Me.cmbDestination)
        Me.pnlOption4.Controls.Add(Me.Label23)
        Me.pnlOption4.Controls.Add(Me.cmbDateForm)
        Me.pnlOption4.Controls.Add(Me.Panel3)
        Me.pnlOption4.Controls.Add(Me.Label28)
        Me.pnlOption4.Controls.Add(Me.chkInert)
        Me.pnlOption4.Controls.Add(Me.nudMandown3)
        Me.pnlOption4.Controls.Add(Me.chkDESAuto)
        Me.pnlOption4.Controls.Add(Me.nudMandown2)
        Me.pnlOption4.Controls.Add(Me.chkKeySound)
        Me.pnlOption4.Controls.Add(Me.nudMandown1)
        Me.pnlOption4.Controls.Add(Me.txtInertAlarm)
        Me.pnlOption4.Controls.Add(Me.chkMandown)
        Me.pnlOption4.Controls.Add(Me.Label27)
        Me.pnlOption4.Controls.Add(Me.chkPanic)
        Me.pnlOption4.Controls.Add(Me.Label20)
        Me.pnlOption4.Controls.Add(Me.txtInertWarning)
        Me.pnlOption4.Controls.Add(Me.Label18)
        Me.pnlOption4.Controls.Add(Me.Label10)
        Me.pnlOption4.Controls.Add(Me.Label16)
        Me.pnlOption4.Enabled = False
        Me.pnlOption4.Location = New System.Drawing.Point(4, 3)
        Me.pnlOption4.Name = "pnlOption4"
        Me.pnlOption4.Size = New System.Drawing.Size(820, 202)
        Me.pnlOption4.TabIndex = 61
        '
        'cmbDestination
        '
        Me.cmbDestination.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDestination.FormattingEnabled = True
        Me.cmbDestination.Items.AddRange(New Object() {"Japan", "Other"})
        Me.cmbDestination.Location = New System.Drawing.Point(600, 94)
        Me.cmbDestination.Name = "cmbDestination"
        Me.cmbDestination.Size = New System.Drawing.Size(128, 27)
        Me.cmbDestination.TabIndex = 58
        Me.cmbDestination.Visible = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label23.Location = New System.Drawing.Point(506, 94)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(88, 19)
        Me.Label23.TabIndex = 57
        Me.Label23.Text = "Destination"
        Me.Label23.Visible = False
        '
        'cmbDateForm
        '
        Me.cmbDateForm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDateForm.FormattingEnabled = True
        Me.cmbDateForm.Items.AddRange(New Object() {"DD/MM/YYYY", "MM/DD/YYYY", "YYYY/MM/DD"})
        Me.cmbDateForm.Location = New System.Drawing.Point(352, 146)
        Me.cmbDateForm.Name = "cmbDateForm"
        Me.cmbDateForm.Size = New System.Drawing.Size(124, 27)
        Me.cmbDateForm.TabIndex = 58
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkAlarm)
        Me.Panel3.Controls.Add(Me.chkCSA)
        Me.Panel3.Location = New System.Drawing.Point(482, 141)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(308, 38)
        Me.Panel3.TabIndex = 56
        Me.Panel3.Visible = False
        '
        'chkAlarm
        '
        Me.chkAlarm.AutoSize = True
        Me.chkAlarm.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAlarm.Location = New System.Drawing.Point(25, 6)
        Me.chkAlarm.Name = "chkAlarm"
        Me.chkAlarm.Size = New System.Drawing.Size(136, 23)
        Me.chkAlarm.TabIndex = 53
        Me.chkAlarm.Text = "Alarm Function"
        '
        'chkCSA
        '
        Me.chkCSA.AutoSize = True
        Me.chkCSA.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkCSA.Location = New System.Drawing.Point(168, 6)
        Me.chkCSA.Name = "chkCSA"
        Me.chkCSA.Size = New System.Drawing.Size(112, 23)
        Me.chkCSA.TabIndex = 53
        Me.chkCSA.Text = "CSA Setting"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label28.Location = New System.Drawing.Point(250, 149)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(96, 19)
        Me.Label28.TabIndex = 57
        Me.Label28.Text = "Date Format"
        '
        'chkInert
        '
        Me.chkInert.AutoSize = True
        Me.chkInert.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkInert.Location = New System.Drawing.Point(254, 38)
        Me.chkInert.Name = "chkInert"
        Me.chkInert.Size = New System.Drawing.Size(127, 23)
        Me.chkInert.TabIndex = 53
        Me.chkInert.Text = "Inert Function"
        '
        'nudMandown3
        '
        Me.nudMandown3.Location = New System.Drawing.Point(158, 152)
        Me.nudMandown3.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nudMandown3.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMandown3.Name = "nudMandown3"
        Me.nudMandown3.Size = New System.Drawing.Size(56, 27)
        Me.nudMandown3.TabIndex = 60
        Me.nudMandown3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudMandown3.Value = New Decimal(New Integer() {75, 0, 0, 0})
        '
        'chkDESAuto
        '
        Me.chkDESAuto.AutoSize = True
        Me.chkDESAuto.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDESAuto.Location = New System.Drawing.Point(504, 60)
        Me.chkDESAuto.Name = "chkDESAuto"
        Me.chkDESAuto.Size = New System.Drawing.Size(132, 23)
        Me.chkDESAuto.TabIndex = 53
        Me.chkDESAuto.Text = "IR Auto Range"
        '
        'nudMandown2
        '
        Me.nudMandown2.Location = New System.Drawing.Point(158, 119)
        Me.nudMandown2.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nudMandown2.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMandown2.Name = "nudMandown2"
        Me.nudMandown2.Size = New System.Drawing.Size(56, 27)
        Me.nudMandown2.TabIndex = 60
        Me.nudMandown2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudMandown2.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'chkKeySound
        '
        Me.chkKeySound.AutoSize = True
        Me.chkKeySound.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkKeySound.Location = New System.Drawing.Point(504, 32)
        Me.chkKeySound.Name = "chkKeySound"
        Me.chkKeySound.Size = New System.Drawing.Size(94, 23)
        Me.chkKeySound.TabIndex = 53
        Me.chkKeySound.Text = "Key Tone"
        '
        'nudMandown1
        '
        Me.nudMandown1.Location = New System.Drawing.Point(158, 86)
        Me.nudMandown1.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nudMandown1.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMandown1.Name = "nudMandown1"
        Me.nudMandown1.Size = New System.Drawing.Size(56, 27)
        Me.nudMandown1.TabIndex = 60
        Me.nudMandown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudMandown1.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'txtInertAlarm
        '
        Me.txtInertAlarm.Location = New System.Drawing.Point(399, 94)
        Me.txtInertAlarm.Name = "txtInertAlarm"
        Me.txtInertAlarm.Size = New System.Drawing.Size(56, 27)
        Me.txtInertAlarm.TabIndex = 59
        Me.txtInertAlarm.Text = "5.0"
        Me.txtInertAlarm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkMandown
        '
        Me.chkMandown.AutoSize = True
        Me.chkMandown.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkMandown.Location = New System.Drawing.Point(24, 60)
        Me.chkMandown.Name = "chkMandown"
        Me.chkMandown.Size = New System.Drawing.Size(103, 23)
        Me.chkMandown.TabIndex = 53
        Me.chkMandown.Text = "Man Down"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label27.Location = New System.Drawing.Point(20, 94)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(98, 19)
        Me.Label27.TabIndex = 57
        Me.Label27.Text = "Man Down 1"
        '
        'chkPanic
        '
        Me.chkPanic.AutoSize = True
        Me.chkPanic.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkPanic.Location = New System.Drawing.Point(24, 31)
        Me.chkPanic.Name = "chkPanic"
        Me.chkPanic.Size = New System.Drawing.Size(65, 23)
        Me.chkPanic.TabIndex = 53
        Me.chkPanic.Text = "Panic"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label20.Location = New System.Drawing.Point(20, 127)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(98, 19)
        Me.Label20.TabIndex = 57
        Me.Label20.Text = "Man Down 2"
        '
        'txtInertWarning
        '
        Me.txtInertWarning.Location = New System.Drawing.Point(399, 61)
        Me.txtInertWarning.Name = "txtInertWarning"
        Me.txtInertWarning.Size = New System.Drawing.Size(56, 27)
        Me.txtInertWarning.TabIndex = 59
        Me.txtInertWarning.Text = "2.5"
        Me.txtInertWarning.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label18.Location = New System.Drawing.Point(20, 154)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(132, 19)
        Me.Label18.TabIndex = 57
        Me.Label18.Text = "Man Down Alarm"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label10.Location = New System.Drawing.Point(304, 64)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(68, 19)
        Me.Label10.TabIndex = 57
        Me.Label10.Text = "Warning"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label16.Location = New System.Drawing.Point(308, 94)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(52, 19)
        Me.Label16.TabIndex = 57
        Me.Label16.Text = "Alarm"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.pnlOption5)
        Me.TabPage5.Location = New System.Drawing.Point(4, 28)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(824, 208)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Option 5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'pnlOption5
        '
        Me.pnlOption5.Controls.Add(Me.chkSensorLifeWarning)
        Me.pnlOption5.Controls.Add(Me.chkCalInitialGo)
        Me.pnlOption5.Controls.Add(Me.chkBumpInitialGo)
        Me.pnlOption5.Enabled = False
        Me.pnlOption5.Location = New System.Drawing.Point(4, 3)
        Me.pnlOption5.Name = "pnlOption5"
        Me.pnlOption5.Size = New System.Drawing.Size(816, 202)
        Me.pnlOption5.TabIndex = 0
        '
        'chkCalInitialGo
        '
        Me.chkCalInitialGo.AutoSize = True
        Me.chkCalInitialGo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkCalInitialGo.Location = New System.Drawing.Point(32, 55)
        Me.chkCalInitialGo.Name = "chkCalInitialGo"
        Me.chkCalInitialGo.Size = New System.Drawing.Size(326, 23)
        Me.chkCalInitialGo.TabIndex = 76
        Me.chkCalInitialGo.Text = "Automatic start after successful calibration"
        Me.chkCalInitialGo.UseVisualStyleBackColor = True
        '
        'chkBumpInitialGo
        '
        Me.chkBumpInitialGo.AutoSize = True
        Me.chkBumpInitialGo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBumpInitialGo.Location = New System.Drawing.Point(32, 24)
        Me.chkBumpInitialGo.Name = "chkBumpInitialGo"
        Me.chkBumpInitialGo.Size = New System.Drawing.Size(324, 23)
        Me.chkBumpInitialGo.TabIndex = 75
        Me.chkBumpInitialGo.Text = "Automatic start after successful bump test"
        Me.chkBumpInitialGo.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtMemo)
        Me.Panel1.Location = New System.Drawing.Point(308, 112)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(520, 72)
        Me.Panel1.TabIndex = 20
        '
        'txtMemo
        '
        Me.txtMemo.Location = New System.Drawing.Point(4, 0)
        Me.txtMemo.MaxLength = 1024
        Me.txtMemo.Multiline = True
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.ReadOnly = True
        Me.txtMemo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMemo.Size = New System.Drawing.Size(504, 69)
        Me.txtMemo.TabIndex = 19
        '
        'pnlParameterSetting2
        '
        Me.pnlParameterSetting2.Controls.Add(Me.Label8)
        Me.pnlParameterSetting2.Controls.Add(Me.pnlROM)
        Me.pnlParameterSetting2.Controls.Add(Me.Label22)
        Me.pnlParameterSetting2.Controls.Add(Me.txtOperator)
        Me.pnlParameterSetting2.Enabled = False
        Me.pnlParameterSetting2.Location = New System.Drawing.Point(308, 8)
        Me.pnlParameterSetting2.Name = "pnlParameterSetting2"
        Me.pnlParameterSetting2.Size = New System.Drawing.Size(520, 104)
        Me.pnlParameterSetting2.TabIndex = 18
        '
        'Label8
        '
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(212, 76)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 27)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Memo"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlROM
        '
        Me.pnlROM.Controls.Add(Me.txtRomNo)
        Me.pnlROM.Controls.Add(Me.Label7)
        Me.pnlROM.Controls.Add(Me.Label19)
        Me.pnlROM.Controls.Add(Me.txtCradleRomNo)
        Me.pnlROM.Controls.Add(Me.txtSUM)
        Me.pnlROM.Controls.Add(Me.txtCradleSUM)
        Me.pnlROM.Controls.Add(Me.txtHeaderSNO)
        Me.pnlROM.Location = New System.Drawing.Point(4, 4)
        Me.pnlROM.Name = "pnlROM"
        Me.pnlROM.Size = New System.Drawing.Size(512, 68)
        Me.pnlROM.TabIndex = 17
        Me.pnlROM.Visible = False
        '
        'txtRomNo
        '
        Me.txtRomNo.Location = New System.Drawing.Point(368, 4)
        Me.txtRomNo.Multiline = True
        Me.txtRomNo.Name = "txtRomNo"
        Me.txtRomNo.ReadOnly = True
        Me.txtRomNo.Size = New System.Drawing.Size(68, 27)
        Me.txtRomNo.TabIndex = 13
        Me.txtRomNo.TabStop = False
        '
        'Label7
        '
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(318, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 27)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Unit"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label19
        '
        Me.Label19.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label19.Location = New System.Drawing.Point(216, 36)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(145, 27)
        Me.Label19.TabIndex = 12
        Me.Label19.Text = "Docking Module"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCradleRomNo
        '
        Me.txtCradleRomNo.Location = New System.Drawing.Point(368, 36)
        Me.txtCradleRomNo.Multiline = True
        Me.txtCradleRomNo.Name = "txtCradleRomNo"
        Me.txtCradleRomNo.ReadOnly = True
        Me.txtCradleRomNo.Size = New System.Drawing.Size(68, 27)
        Me.txtCradleRomNo.TabIndex = 13
        Me.txtCradleRomNo.TabStop = False
        Me.txtCradleRomNo.Text = "-----"
        '
        'txtSUM
        '
        Me.txtSUM.Location = New System.Drawing.Point(436, 4)
        Me.txtSUM.Multiline = True
        Me.txtSUM.Name = "txtSUM"
        Me.txtSUM.ReadOnly = True
        Me.txtSUM.Size = New System.Drawing.Size(68, 27)
        Me.txtSUM.TabIndex = 13
        Me.txtSUM.TabStop = False
        '
        'txtCradleSUM
        '
        Me.txtCradleSUM.Location = New System.Drawing.Point(436, 36)
        Me.txtCradleSUM.Multiline = True
        Me.txtCradleSUM.Name = "txtCradleSUM"
        Me.txtCradleSUM.ReadOnly = True
        Me.txtCradleSUM.Size = New System.Drawing.Size(68, 27)
        Me.txtCradleSUM.TabIndex = 13
        Me.txtCradleSUM.TabStop = False
        Me.txtCradleSUM.Text = "----"
        '
        'txtHeaderSNO
        '
        Me.txtHeaderSNO.Location = New System.Drawing.Point(4, 4)
        Me.txtHeaderSNO.Name = "txtHeaderSNO"
        Me.txtHeaderSNO.ReadOnly = True
        Me.txtHeaderSNO.Size = New System.Drawing.Size(188, 27)
        Me.txtHeaderSNO.TabIndex = 13
        Me.txtHeaderSNO.TabStop = False
        '
        'Label22
        '
        Me.Label22.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label22.Location = New System.Drawing.Point(296, 76)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(72, 27)
        Me.Label22.TabIndex = 15
        Me.Label22.Text = "Operator"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label22.Visible = False
        '
        'txtOperator
        '
        Me.txtOperator.Location = New System.Drawing.Point(372, 76)
        Me.txtOperator.MaxLength = 40
        Me.txtOperator.Name = "txtOperator"
        Me.txtOperator.Size = New System.Drawing.Size(136, 27)
        Me.txtOperator.TabIndex = 16
        Me.txtOperator.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOperator.Visible = False
        '
        'pnlParameterSetting1
        '
        Me.pnlParameterSetting1.Controls.Add(Me.cmbUserID)
        Me.pnlParameterSetting1.Controls.Add(Me.cmbStationID)
        Me.pnlParameterSetting1.Controls.Add(Me.nudSamInterval)
        Me.pnlParameterSetting1.Controls.Add(Me.nudCalInterval)
        Me.pnlParameterSetting1.Controls.Add(Me.Label11)
        Me.pnlParameterSetting1.Controls.Add(Me.Label12)
        Me.pnlParameterSetting1.Controls.Add(Me.Label14)
        Me.pnlParameterSetting1.Controls.Add(Me.txtSerialNo)
        Me.pnlParameterSetting1.Controls.Add(Me.Label6)
        Me.pnlParameterSetting1.Controls.Add(Me.Label15)
        Me.pnlParameterSetting1.Enabled = False
        Me.pnlParameterSetting1.Location = New System.Drawing.Point(8, 8)
        Me.pnlParameterSetting1.Name = "pnlParameterSetting1"
        Me.pnlParameterSetting1.Size = New System.Drawing.Size(296, 176)
        Me.pnlParameterSetting1.TabIndex = 0
        '
        'cmbUserID
        '
        Me.cmbUserID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUserID.FormattingEnabled = True
        Me.cmbUserID.Location = New System.Drawing.Point(104, 70)
        Me.cmbUserID.Name = "cmbUserID"
        Me.cmbUserID.Size = New System.Drawing.Size(188, 27)
        Me.cmbUserID.TabIndex = 10
        '
        'cmbStationID
        '
        Me.cmbStationID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStationID.FormattingEnabled = True
        Me.cmbStationID.Location = New System.Drawing.Point(104, 39)
        Me.cmbStationID.Name = "cmbStationID"
        Me.cmbStationID.Size = New System.Drawing.Size(189, 27)
        Me.cmbStationID.TabIndex = 9
        '
        'nudSamInterval
        '
        Me.nudSamInterval.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudSamInterval.Location = New System.Drawing.Point(160, 136)
        Me.nudSamInterval.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.nudSamInterval.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudSamInterval.Name = "nudSamInterval"
        Me.nudSamInterval.Size = New System.Drawing.Size(72, 27)
        Me.nudSamInterval.TabIndex = 4
        Me.nudSamInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudSamInterval.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'nudCalInterval
        '
        Me.nudCalInterval.Location = New System.Drawing.Point(160, 104)
        Me.nudCalInterval.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nudCalInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCalInterval.Name = "nudCalInterval"
        Me.nudCalInterval.Size = New System.Drawing.Size(72, 27)
        Me.nudCalInterval.TabIndex = 3
        Me.nudCalInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudCalInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label11.Location = New System.Drawing.Point(4, 136)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(156, 27)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Interval Time(Sec)"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label12.Location = New System.Drawing.Point(4, 104)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(156, 27)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Cal Interval(Day)"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label14.Location = New System.Drawing.Point(4, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 27)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Serial No."
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSerialNo
        '
        Me.txtSerialNo.Location = New System.Drawing.Point(104, 8)
        Me.txtSerialNo.MaxLength = 20
        Me.txtSerialNo.Name = "txtSerialNo"
        Me.txtSerialNo.Size = New System.Drawing.Size(188, 27)
        Me.txtSerialNo.TabIndex = 0
        Me.txtSerialNo.Text = "99999888889999900000"
        '
        'Label6
        '
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(4, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 27)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Station ID"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label15
        '
        Me.Label15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label15.Location = New System.Drawing.Point(4, 72)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 27)
        Me.Label15.TabIndex = 4
        Me.Label15.Text = "User ID"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tpgSensorSetting
        '
        Me.tpgSensorSetting.Controls.Add(Me.cmbUnit)
        Me.tpgSensorSetting.Controls.Add(Me.grpPID)
        Me.tpgSensorSetting.Controls.Add(Me.cmbSensorOnOff)
        Me.tpgSensorSetting.Controls.Add(Me.cmbSensor)
        Me.tpgSensorSetting.Controls.Add(Me.dgvSensor)
        Me.tpgSensorSetting.Location = New System.Drawing.Point(4, 22)
        Me.tpgSensorSetting.Name = "tpgSensorSetting"
        Me.tpgSensorSetting.Size = New System.Drawing.Size(844, 432)
        Me.tpgSensorSetting.TabIndex = 1
        Me.tpgSensorSetting.Text = "Sensor"
        Me.tpgSensorSetting.UseVisualStyleBackColor = True
        Me.tpgSensorSetting.Visible = False
        '
        'cmbUnit
        '
        Me.cmbUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUnit.FormattingEnabled = True
        Me.cmbUnit.Location = New System.Drawing.Point(82, 141)
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.Size = New System.Drawing.Size(74, 27)
        Me.cmbUnit.TabIndex = 10
        '
        'grpPID
        '
        Me.grpPID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpPID.Controls.Add(Me.txtPID_FULL)
        Me.grpPID.Controls.Add(Me.Label36)
        Me.grpPID.Controls.Add(Me.Label32)
        Me.grpPID.Controls.Add(Me.txtPID_FC)
        Me.grpPID.Controls.Add(Me.Label37)
        Me.grpPID.Controls.Add(Me.txtPIDNo)
        Me.grpPID.Controls.Add(Me.txtPID_F)
        Me.grpPID.Controls.Add(Me.Label40)
        Me.grpPID.Location = New System.Drawing.Point(28, 274)
        Me.grpPID.Name = "grpPID"
        Me.grpPID.Size = New System.Drawing.Size(787, 121)
        Me.grpPID.TabIndex = 9
        Me.grpPID.TabStop = False
        Me.grpPID.Text = "PID Information"
        '
        'txtPID_FULL
        '
        Me.txtPID_FULL.Enabled = False
        Me.txtPID_FULL.Location = New System.Drawing.Point(151, 66)
        Me.txtPID_FULL.Name = "txtPID_FULL"
        Me.txtPID_FULL.Size = New System.Drawing.Size(542, 27)
        Me.txtPID_FULL.TabIndex = 6
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(26, 69)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(116, 19)
        Me.Label36.TabIndex = 7
        Me.Label36.Text = "GAS Full Name"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(255, 31)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(136, 19)
        Me.Label32.TabIndex = 7
        Me.Label32.Text = "Chemical Formula"
        '
        'txtPID_FC
        '
        Me.txtPID_FC.Enabled = False
        Me.txtPID_FC.Location = New System.Drawing.Point(610, 28)
        Me.txtPID_FC.Name = "txtPID_FC"
        Me.txtPID_FC.Size = New System.Drawing.Size(83, 27)
        Me.txtPID_FC.TabIndex = 6
        Me.txtPID_FC.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(26, 31)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(60, 19)
        Me.Label37.TabIndex = 7
        Me.Label37.Text = "PID No"
        '
        'txtPIDNo
        '
        Me.txtPIDNo.Enabled = False
        Me.txtPIDNo.Location = New System.Drawing.Point(151, 28)
        Me.txtPIDNo.Name = "txtPIDNo"
        Me.txtPIDNo.Size = New System.Drawing.Size(43, 27)
        Me.txtPIDNo.TabIndex = 6
        Me.txtPIDNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPID_F
        '
        Me.txtPID_F.Enabled = False
        Me.txtPID_F.Location = New System.Drawing.Point(397, 28)
        Me.txtPID_F.Name = "txtPID_F"
        Me.txtPID_F.Size = New System.Drawing.Size(130, 27)
        Me.txtPID_F.TabIndex = 6
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(544, 31)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(68, 19)
        Me.Label40.TabIndex = 7
        Me.Label40.Text = "Modulus"
        '
        'cmbSensorOnOff
        '
        Me.cmbSensorOnOff.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSensorOnOff.FormattingEnabled = True
        Me.cmbSensorOnOff.Location = New System.Drawing.Point(385, 81)
        Me.cmbSensorOnOff.Name = "cmbSensorOnOff"
        Me.cmbSensorOnOff.Size = New System.Drawing.Size(115, 27)
        Me.cmbSensorOnOff.TabIndex = 5
        Me.cmbSensorOnOff.Visible = False
        '
        'cmbSensor
        '
        Me.cmbSensor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSensor.FormattingEnabled = True
        Me.cmbSensor.Location = New System.Drawing.Point(118, 81)
        Me.cmbSensor.Name = "cmbSensor"
        Me.cmbSensor.Size = New System.Drawing.Size(115, 27)
        Me.cmbSensor.TabIndex = 5
        Me.cmbSensor.Visible = False
        '
        'dgvSensor
        '
        Me.dgvSensor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvSensor.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvSensor.Location = New System.Drawing.Point(28, 15)
        Me.dgvSensor.Name = "dgvSensor"
        Me.dgvSensor.RowTemplate.Height = 28
        Me.dgvSensor.Size = New System.Drawing.Size(787, 253)
        Me.dgvSensor.TabIndex = 3
        '
        'tpgStationUser
        '
        Me.tpgStationUser.Controls.Add(Me.dgvStation)
        Me.tpgStationUser.Controls.Add(Me.btnUserImport)
        Me.tpgStationUser.Controls.Add(Me.btnStationImport)
        Me.tpgStationUser.Controls.Add(Me.btnUserExport)
        Me.tpgStationUser.Controls.Add(Me.btnStationExport)
        Me.tpgStationUser.Controls.Add(Me.dgvUser)
        Me.tpgStationUser.Location = New System.Drawing.Point(4, 22)
        Me.tpgStationUser.Name = "tpgStationUser"
        Me.tpgStationUser.Size = New System.Drawing.Size(844, 432)
        Me.tpgStationUser.TabIndex = 2
        Me.tpgStationUser.Text = "Station & User"
        Me.tpgStationUser.UseVisualStyleBackColor = True
        '
        'dgvStation
        '
        Me.dgvStation.AllowUserToAddRows = False
        Me.dgvStation.AllowUserToDeleteRows = False
        Me.dgvStation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgvStation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvStation.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.No, Me.Station})
        Me.dgvStation.Location = New System.Drawing.Point(72, 4)
        Me.dgvStation.MultiSelect = False
        Me.dgvStation.Name = "dgvStation"
        Me.dgvStation.ReadOnly = True
        Me.dgvStation.RowHeadersVisible = False
        Me.dgvStation.RowTemplate.Height = 21
        Me.dgvStation.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvStation.Size = New System.Drawing.Size(270, 385)
        Me.dgvStation.TabIndex = 10
        '
        'No
        '
        Me.No.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.No.Frozen = True
        Me.No.HeaderText = "No"
        Me.No.MinimumWidth = 50
        Me.No.Name = "No"
        Me.No.ReadOnly = True
        Me.No.Width = 54
        '
        'Station
        '
        Me.Station.HeaderText = "Station"
        Me.Station.MinimumWidth = 200
        Me.Station.Name = "Station"
        Me.Station.ReadOnly = True
        Me.Station.Width = 200
        '
        'btnUserImport
        '
        Me.btnUserImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUserImport.Enabled = False
        Me.btnUserImport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUserImport.Location = New System.Drawing.Point(702, 351)
        Me.btnUserImport.Name = "btnUserImport"
        Me.btnUserImport.Size = New System.Drawing.Size(57, 38)
        Me.btnUserImport.TabIndex = 15
        Me.btnUserImport.Text = "Import  csv file"
        Me.btnUserImport.UseVisualStyleBackColor = True
        '
        'btnStationImport
        '
        Me.btnStationImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnStationImport.Enabled = False
        Me.btnStationImport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStationImport.Location = New System.Drawing.Point(348, 351)
        Me.btnStationImport.Name = "btnStationImport"
        Me.btnStationImport.Size = New System.Drawing.Size(57, 38)
        Me.btnStationImport.TabIndex = 13
        Me.btnStationImport.Text = "Import  csv file"
        Me.btnStationImport.UseVisualStyleBackColor = True
        '
        'btnUserExport
        '
        Me.btnUserExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUserExport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUserExport.Location = New System.Drawing.Point(702, 307)
        Me.btnUserExport.Name = "btnUserExport"
        Me.btnUserExport.Size = New System.Drawing.Size(57, 38)
        Me.btnUserExport.TabIndex = 14
        Me.btnUserExport.Text = "Export csv file"
        Me.btnUserExport.UseVisualStyleBackColor = True
        '
        'btnStationExport
        '
        Me.btnStationExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnStationExport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStationExport.Location = New System.Drawing.Point(348, 307)
        Me.btnStationExport.Name = "btnStationExport"
        Me.btnStationExport.Size = New System.Drawing.Size(57, 38)
        Me.btnStationExport.TabIndex = 12
        Me.btnStationExport.Text = "Export csv file"
        Me.btnStationExport.UseVisualStyleBackColor = True
        '
        'dgvUser
        '
        Me.dgvUser.AllowUserToAddRows = False
        Me.dgvUser.AllowUserToDeleteRows = False
        Me.dgvUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgvUser.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUser.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        Me.dgvUser.Location = New System.Drawing.Point(426, 4)
        Me.dgvUser.MultiSelect = False
        Me.dgvUser.Name = "dgvUser"
        Me.dgvUser.ReadOnly = True
        Me.dgvUser.RowHeadersVisible = False
        Me.dgvUser.RowTemplate.Height = 21
        Me.dgvUser.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvUser.Size = New System.Drawing.Size(270, 385)
        Me.dgvUser.TabIndex = 11
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.DataGridViewTextBoxColumn1.Frozen = True
        Me.DataGridViewTextBoxColumn1.HeaderText = "No"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 50
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 54
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "User"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 200
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 200
        '
        'txtHeaderModel
        '
        Me.txtHeaderModel.Location = New System.Drawing.Point(84, 48)
        Me.txtHeaderModel.Name = "txtHeaderModel"
        Me.txtHeaderModel.ReadOnly = True
        Me.txtHeaderModel.Size = New System.Drawing.Size(188, 27)
        Me.txtHeaderModel.TabIndex = 7
        Me.txtHeaderModel.TabStop = False
        '
        'Label2
        '
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(4, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 27)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Model"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(4, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Serial No."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtHeaderSerialNo
        '
        Me.txtHeaderSerialNo.Location = New System.Drawing.Point(84, 16)
        Me.txtHeaderSerialNo.Name = "txtHeaderSerialNo"
        Me.txtHeaderSerialNo.ReadOnly = True
        Me.txtHeaderSerialNo.Size = New System.Drawing.Size(188, 27)
        Me.txtHeaderSerialNo.TabIndex = 0
        Me.txtHeaderSerialNo.TabStop = False
        '
        'Label4
        '
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(276, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 27)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "User ID"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(516, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 27)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Date Time"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtHeaderStationID
        '
        Me.txtHeaderStationID.Location = New System.Drawing.Point(360, 16)
        Me.txtHeaderStationID.Name = "txtHeaderStationID"
        Me.txtHeaderStationID.ReadOnly = True
        Me.txtHeaderStationID.Size = New System.Drawing.Size(152, 27)
        Me.txtHeaderStationID.TabIndex = 1
        Me.txtHeaderStationID.TabStop = False
        '
        'Label13
        '
        Me.Label13.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label13.Location = New System.Drawing.Point(276, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(84, 27)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Station ID"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(764, 549)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 32)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'txtHeaderLoadDate
        '
        Me.txtHeaderLoadDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHeaderLoadDate.Location = New System.Drawing.Point(604, 50)
        Me.txtHeaderLoadDate.Name = "txtHeaderLoadDate"
        Me.txtHeaderLoadDate.ReadOnly = True
        Me.txtHeaderLoadDate.Size = New System.Drawing.Size(164, 20)
        Me.txtHeaderLoadDate.TabIndex = 11
        Me.txtHeaderLoadDate.TabStop = False
        Me.txtHeaderLoadDate.Text = "2002/12/31"
        '
        'Label17
        '
        Me.Label17.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label17.Location = New System.Drawing.Point(516, 52)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(84, 20)
        Me.Label17.TabIndex = 10
        Me.Label17.Text = "Load Date"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(660, 549)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 32)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnViewLogs
        '
        Me.btnViewLogs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewLogs.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnViewLogs.Location = New System.Drawing.Point(772, 8)
        Me.btnViewLogs.Name = "btnViewLogs"
        Me.btnViewLogs.Size = New System.Drawing.Size(88, 80)
        Me.btnViewLogs.TabIndex = 16
        Me.btnViewLogs.Text = "Logs"
        Me.btnViewLogs.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblSpaceCount
        '
        Me.lblSpaceCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSpaceCount.AutoSize = True
        Me.lblSpaceCount.Location = New System.Drawing.Point(497, 558)
        Me.lblSpaceCount.Name = "lblSpaceCount"
        Me.lblSpaceCount.Size = New System.Drawing.Size(114, 19)
        Me.lblSpaceCount.TabIndex = 17
        Me.lblSpaceCount.Text = "(Left space 20)"
        '
        'chkSensorLifeWarning
        '
        Me.chkSensorLifeWarning.AutoSize = True
        Me.chkSensorLifeWarning.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkSensorLifeWarning.Location = New System.Drawing.Point(30, 84)
        Me.chkSensorLifeWarning.Name = "chkSensorLifeWarning"
        Me.chkSensorLifeWarning.Size = New System.Drawing.Size(164, 23)
        Me.chkSensorLifeWarning.TabIndex = 76
        Me.chkSensorLifeWarning.Text = "Sensor life warning"
        Me.chkSensorLifeWarning.UseVisualStyleBackColor = True
        '
        'frmDevice6000
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 20)
        Me.ClientSize = New System.Drawing.Size(868, 586)
        Me.Controls.Add(Me.lblSpaceCount)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tabInstrument)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtHeaderLoadDate)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnViewLogs)
        Me.Controls.Add(Me.txtHeaderModel)
        Me.Controls.Add(Me.txtHeaderSerialNo)
        Me.Controls.Add(Me.txtHeaderUserID)
        Me.Controls.Add(Me.txtHeaderStationID)
        Me.Controls.Add(Me.txtHeaderDateTime)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.KeyPreview = True
        Me.Name = "frmDevice6000"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Device"
        Me.tabInstrument.ResumeLayout(False)
        Me.tpgParameterSetting.ResumeLayout(False)
        Me.tabOption.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.pnlOption1.ResumeLayout(False)
        Me.pnlOxyAlarm.ResumeLayout(False)
        Me.pnlOxyAlarm.PerformLayout()
        Me.pnlCheck.ResumeLayout(False)
        Me.pnlCheck.PerformLayout()
        Me.pnlCalLimit.ResumeLayout(False)
        Me.pnlCalLimit.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.pnlOption2.ResumeLayout(False)
        Me.pnlOption2.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.nudBhTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudConfirmation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudContrast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBacklight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.pnlOption3.ResumeLayout(False)
        Me.pnlOption3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.nudCalAfterBump, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.pnlOption4.ResumeLayout(False)
        Me.pnlOption4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.nudMandown3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMandown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMandown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.pnlOption5.ResumeLayout(False)
        Me.pnlOption5.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlParameterSetting2.ResumeLayout(False)
        Me.pnlParameterSetting2.PerformLayout()
        Me.pnlROM.ResumeLayout(False)
        Me.pnlROM.PerformLayout()
        Me.pnlParameterSetting1.ResumeLayout(False)
        Me.pnlParameterSetting1.PerformLayout()
        CType(Me.nudSamInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCalInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgSensorSetting.ResumeLayout(False)
        Me.grpPID.ResumeLayout(False)
        Me.grpPID.PerformLayout()
        CType(Me.dgvSensor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgStationUser.ResumeLayout(False)
        CType(Me.dgvStation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ' Controls and container the designer code above creates.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents txtHeaderUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderDateTime As System.Windows.Forms.TextBox
    Friend WithEvents tabOption As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlOxyAlarm As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents pnlCheck As System.Windows.Forms.Panel
    Friend WithEvents chkLunchBreak As System.Windows.Forms.CheckBox
    Friend WithEvents chkIDDisp As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtRomNo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtCradleRomNo As System.Windows.Forms.TextBox
    Friend WithEvents txtSUM As System.Windows.Forms.TextBox
    Friend WithEvents txtCradleSUM As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderSNO As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnUserExport As System.Windows.Forms.Button
    Friend WithEvents btnStationExport As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtHeaderModel As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderStationID As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtHeaderLoadDate As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lblSpaceCount As System.Windows.Forms.Label

    ''' <summary>
    ''' Opens the form for the IDS row id. RefreshDevice builds its query from m_ID when the form loads.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_ID = id
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
