' Declares the controls of a device settings form as Friend WithEvents fields, so any code in the
' same assembly can read and set them, and handlers bound with a Handles clause follow the control
' when a field is assigned a new instance.
Imports System
Imports System.Management
Imports System.IO.Ports

Partial Public Class frmDevice6000

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Each check box reports its state through Checked, and a CheckedChanged handler bound by
    ''' Handles runs when code changes Checked as well as on a user click.
    ''' </summary>
    Friend WithEvents chkAlarmSilence As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoZero As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmLatching As System.Windows.Forms.CheckBox
    Friend WithEvents chkCalLimitDisp As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogOverwirte As System.Windows.Forms.CheckBox
    Friend WithEvents pnlCalLimit As System.Windows.Forms.Panel
    ''' <summary>
    ''' When one of these radio buttons is selected in place of another in the same container,
    ''' CheckedChanged is raised for both buttons, so a shared handler must test Checked before
    ''' acting.
    ''' </summary>
    Friend WithEvents rdoCalLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents pnlOption2 As System.Windows.Forms.Panel

    Friend WithEvents Label25 As System.Windows.Forms.Label
    ''' <summary>
    ''' SelectedIndex is -1 while no item is chosen, so code reading this combo box must handle that
    ''' case before indexing its items.
    ''' </summary>
    Friend WithEvents cmbLBmode As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    ''' <summary>
    ''' Value is a Decimal that must stay within Minimum and Maximum, because assigning a number
    ''' outside that range throws ArgumentOutOfRangeException; clamp any value loaded from a device
    ''' first.
    ''' </summary>
    Friend WithEvents nudBacklight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents chkLogaClear As System.Windows.Forms.CheckBox
    Friend WithEvents nudBhTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents rdoL_H As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents pnlOption3 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents rdoBumpLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents nudCalAfterBump As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents chkCalAfterBump As System.Windows.Forms.CheckBox
    Friend WithEvents nudBumpThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents nudBumpTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents chkBumpFunction As System.Windows.Forms.CheckBox
    Friend WithEvents chkBumpRemainder As System.Windows.Forms.CheckBox
    Friend WithEvents nudBumpInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents chkDemanZero As System.Windows.Forms.CheckBox
    Friend WithEvents chkBeep As System.Windows.Forms.CheckBox
    Friend WithEvents chkPeakBar As System.Windows.Forms.CheckBox
    Friend WithEvents chkLeakBuzzer As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmbSensor As System.Windows.Forms.ComboBox
    Friend WithEvents lblCalChk As System.Windows.Forms.Label
    ''' <summary>
    ''' Each combo box and the label beside it are separate controls, so hiding or disabling one
    ''' leaves the other unchanged.
    ''' </summary>
    Friend WithEvents cmbCalChk As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBmpChk As System.Windows.Forms.ComboBox
    Friend WithEvents lblBmpChk As System.Windows.Forms.Label
    Friend WithEvents rdoH_HH As System.Windows.Forms.RadioButton
    Friend WithEvents chkPumpDisp As System.Windows.Forms.CheckBox
#End Region

End Class
