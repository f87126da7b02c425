Imports System.Management
Imports Microsoft.Win32
Imports System.Threading
Imports DockingPC2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnConfig = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnViewLogs = New System.Windows.Forms.Button
        Me.lvwDevice = New System.Windows.Forms.ListView
        Me.chdItem = New System.Windows.Forms.ColumnHeader
        Me.chdCradleSno = New System.Windows.Forms.ColumnHeader
        Me.chdSerialNo = New System.Windows.Forms.ColumnHeader
        Me.chdCOMM = New System.Windows.Forms.ColumnHeader
        Me.chdModel = New System.Windows.Forms.ColumnHeader
        Me.chdStatus = New System.Windows.Forms.ColumnHeader
        Me.chdStationID = New System.Windows.Forms.ColumnHeader
        Me.chdUserID = New System.Windows.Forms.ColumnHeader
        Me.chdDateTime = New System.Windows.Forms.ColumnHeader
        Me.chdNextTestDate = New System.Windows.Forms.ColumnHeader
        Me.chdNextCalDate = New System.Windows.Forms.ColumnHeader
        Me.chdCalInterval = New System.Windows.Forms.ColumnHeader
        Me.chdOxyAlarm = New System.Windows.Forms.ColumnHeader
        Me.chdAlarmLatching = New System.Windows.Forms.ColumnHeader
        Me.chdSamInterval = New System.Windows.Forms.ColumnHeader
        Me.chdIDDisp = New System.Windows.Forms.ColumnHeader
        Me.chdCalLimitDisp = New System.Windows.Forms.ColumnHeader
        Me.chdCalLimitType = New System.Windows.Forms.ColumnHeader
        Me.chdLunchBreak = New System.Windows.Forms.ColumnHeader
        Me.chdAlarmSilence = New System.Windows.Forms.ColumnHeader
        Me.chdLogOverwrite = New System.Windows.Forms.ColumnHeader
        Me.chdLoggerClear = New System.Windows.Forms.ColumnHeader
        Me.chdContrast = New System.Windows.Forms.ColumnHeader
        Me.chdBackLightTime = New System.Windows.Forms.ColumnHeader
        Me.chdDestination = New System.Windows.Forms.ColumnHeader
        Me.chdAutoZero = New System.Windows.Forms.ColumnHeader
        Me.chdLBMode = New System.Windows.Forms.ColumnHeader
        Me.chdBhTime = New System.Windows.Forms.ColumnHeader
        Me.chdBeep = New System.Windows.Forms.ColumnHeader
        Me.chdDateFormat = New System.Windows.Forms.ColumnHeader
        Me.chdLoadDate = New System.Windows.Forms.ColumnHeader
        Me.mnuMain = New System.Windows.Forms.ContextMenu
        Me.mniOpen = New System.Windows.Forms.MenuItem
        Me.mniEdit = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mniParameter = New System.Windows.Forms.MenuItem
        Me.mniDownload = New System.Windows.Forms.MenuItem
        Me.mniClearLogs = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mniPowerOff = New System.Windows.Forms.MenuItem
        Me.ilsDeviceLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ilsDeviceSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrStatusTime = New System.Windows.Forms.Timer(Me.components)
        Me.pnlCommand = New System.Windows.Forms.Panel
        Me.lblSD = New System.Windows.Forms.Label
        Me.btnAlarmCheck = New System.Windows.Forms.Button
        Me.btnBump = New System.Windows.Forms.Button
        Me.btnCalibration = New System.Windows.Forms.Button
        Me.pnlCancel = New System.Windows.Forms.Panel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lstLog = New System.Windows.Forms.ListBox
        Me.mnuLogList = New System.Windows.Forms.ContextMenu
        Me.mniAutoScroll = New System.Windows.Forms.MenuItem
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.pnlSolenoidSignal = New System.Windows.Forms.Panel
        Me.sigSolenoid7 = New Signal
        Me.sigSolenoid6 = New Signal
        Me.sigSolenoid5 = New Signal
        Me.sigSolenoid4 = New Signal
        Me.sigSolenoid3 = New Signal
        Me.sigSolenoid2 = New Signal
        Me.sigSolenoid1 = New Signal
        Me.lblSolenoid1 = New System.Windows.Forms.Label
        Me.lblSolenoid2 = New System.Windows.Forms.Label
        Me.lblSolenoid7 = New System.Windows.Forms.Label
        Me.lblSolenoid6 = New System.Windows.Forms.Label
        Me.lblSolenoid5 = New System.Windows.Forms.Label
        Me.lblSolenoid4 = New System.Windows.Forms.Label
        Me.lblSolenoid3 = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.pnlComSignal = New System.Windows.Forms.Panel
        Me.sigPort = New Signal
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblDateTime = New System.Windows.Forms.Label
        Me.pnlListType = New System.Windows.Forms.Panel
        Me.rdoLargeIcon = New System.Windows.Forms.RadioButton
        Me.rdoDetails = New System.Windows.Forms.RadioButton
        Me.chkConnectedDevice = New System.Windows.Forms.CheckBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClipBoard = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.pnlBase = New System.Windows.Forms.Panel
        Me.ttpMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnCylinders = New System.Windows.Forms.Button
        Me.btnBRAVANIA = New System.Windows.Forms.Button
        Me.pnlCommand.SuspendLayout()
        Me.pnlCancel.SuspendLayout()
        Me.pnlStatus.SuspendLayout()
        Me.pnlSolenoidSignal.SuspendLayout()
        Me.pnlComSignal.SuspendLayout()
        Me.pnlListType.SuspendLayout()
        Me.pnlBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConfig
        '
        resources.ApplyResources(Me.btnConfig, "btnConfig")
        Me.btnConfig.Name = "btnConfig"
        '
        'btnExit
        '
        resources.ApplyResources(Me.btnExit, "btnExit")
        Me.btnExit.Name = "btnExit"
        '
        'btnViewLogs
        '
        resources.ApplyResources(Me.btnViewLogs, "btnViewLogs")
        Me.btnViewLogs.Name = "btnViewLogs"
        '
        'lvwDevice
        '
        resources.ApplyResources(Me.lvwDevice, "lvwDevice")
        Me.lvwDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdItem, Me.chdCradleSno, Me.chdSerialNo, Me.chdCOMM, Me.chdModel, Me.chdStatus, Me.chdStationID, Me.chdUserID, Me.chdDateTime, Me.chdNextTestDate, Me.chdNextCalDate, Me.chdCalInterval, Me.chdOxyAlarm, Me.chdAlarmLatching, Me.chdSamInterval, Me.chdIDDisp, Me.chdCalLimitDisp, Me.chdCalLimitType, Me.chdLunchBreak, Me.chdAlarmSilence, Me.chdLogOverwrite, Me.chdLoggerClear, Me.chdContrast, Me.chdBackLightTime, Me.chdDestination, Me.chdAutoZero, Me.chdLBMode, Me.chdBhTime, Me.chdBeep, Me.chdDateFormat, Me.chdLoadDate})
        Me.lvwDevice.ContextMenu = Me.mnuMain
        Me.lvwDevice.FullRowSelect = True
        Me.lvwDevice.GridLines = True
        Me.lvwDevice.HideSelection = False
        Me.lvwDevice.LargeImageList = Me.ilsDeviceLarge
        Me.lvwDevice.Name = "lvwDevice"
        Me.lvwDevice.SmallImageList = Me.ilsDeviceSmall
        Me.lvwDevice.UseCompatibleStateImageBehavior = False
        '
        'chdItem
        '
        resources.ApplyResources(Me.chdItem, "chdItem")
        '
        'chdCradleSno
        '
        resources.ApplyResources(Me.chdCradleSno, "chdCradleSno")
        '
        'chdSerialNo
        '
        resources.ApplyResources(Me.chdSerialNo, "chdSerialNo")
        '
        'chdCOMM
        '
        resources.ApplyResources(Me.chdCOMM, "chdCOMM")
        '
        'chdModel
        '
        resources.ApplyResources(Me.chdModel, "chdModel")
        '
        'chdStatus
        '
        resources.ApplyResources(Me.chdStatus, "chdStatus")
        '
        'chdStationID
        '
        resources.ApplyResources(Me.chdStationID, "chdStationID")
        '
        'chdUserID
        '
        resources.ApplyResources(Me.chdUserID, "chdUserID")
        '
        'chdDateTime
        '
        resources.ApplyResources(Me.chdDateTime, "chdDateTime")
        '
        'chdNextTestDate
        '
        resources.ApplyResources(Me.chdNextTestDate, "chdNextTestDate")
        '
        'chdNextCalDate
        '
        resources.ApplyResources(Me.chdNextCalDate, "chdNextCalDate")
        '
        'chdCalInterval
        '
        resources.ApplyResources(Me.chdCalInterval, "chdCalInterval")
        '
        'chdOxyAlarm
        '
        resources.ApplyResources(Me.chdOxyAlarm, "chdOxyAlarm")
        '
        'chdAlarmLatching
        '
        resources.ApplyResources(Me.chdAlarmLatching, "chdAlarmLatching")
        '
        'chdSamInterval
        '
        resources.ApplyResources(Me.chdSamInterval, "chdSamInterval")
        '
        'chdIDDisp
        '
        resources.ApplyResources(Me.chdIDDisp, "chdIDDisp")
        '
        'chdCalLimitDisp
        '
        resources.ApplyResources(Me.chdCalLimitDisp, "chdCalLimitDisp")
        '
        'chdCalLimitType
        '
        resources.ApplyResources(Me.chdCalLimitType, "chdCalLimitType")
        '
        'chdLunchBreak
        '
        resources.ApplyResources(Me.chdLunchBreak, "chdLunchBreak")
        '
        'chdAlarmSilence
        '
        resources.ApplyResources(Me.chdAlarmSilence, "chdAlarmSilence")
        '
        'chdLogOverwrite
        '
        resources.ApplyResources(Me.chdLogOverwrite, "chdLogOverwrite")
        '
        'chdLoggerClear
        '
        resources.ApplyResources(Me.chdLoggerClear, "chdLoggerClear")
        '
        'chdContrast
        '
        resources.ApplyResources(Me.chdContrast, "chdContrast")
        '
        'chdBackLightTime
        '
        resources.ApplyResources(Me.chdBackLightTime, "chdBackLightTime")
        '
        'chdDestination
        '
        resources.ApplyResources(Me.chdDestination, "chdDestination")
        '
        'chdAutoZero
        '
        resources.ApplyResources(Me.chdAutoZero, "chdAutoZero")
        '
        'chdLBMode
        '
        resources.ApplyResources(Me.chdLBMode, "chdLBMode")
        '
        'chdBhTime
        '
        resources.ApplyResources(Me.chdBhTime, "chdBhTime")
        '
        'chdBeep
        '
        resources.ApplyResources(Me.chdBeep, "chdBeep")
        '
        'chdDateFormat
        '
        resources.ApplyResources(Me.chdDateFormat, "chdDateFormat")
        '
        'chdLoadDate
        '
        resources.ApplyResources(Me.chdLoadDate, "chdLoadDate")
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniOpen, Me.mniEdit, Me.MenuItem1, Me.mniParameter, Me.mniDownload, Me.mniClearLogs, Me.MenuItem2, Me.mniPowerOff})
        '
        'mniOpen
        '
        Me.mniOpen.Index = 0
        resources.ApplyResources(Me.mniOpen, "mniOpen")
        '
        'mniEdit
        '
        Me.mniEdit.Index = 1
        resources.ApplyResources(Me.mniEdit, "mniEdit")
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'mniParameter
        '
        Me.mniParameter.Index = 3
        resources.ApplyResources(Me.mniParameter, "mniParameter")
        '
        'mniDownload
        '
        Me.mniDownload.Index = 4
        resources.ApplyResources(Me.mniDownload, "mniDownload")
        '
        'mniClearLogs
        '
        Me.mniClearLogs.Index = 5
        resources.ApplyResources(Me.mniClearLogs, "mniClearLogs")
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 6
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'mniPowerOff
        '
        Me.mniPowerOff.Index = 7
        resources.ApplyResources(Me.mniPowerOff, "mniPowerOff")
        '
        'ilsDeviceLarge
        '
        Me.ilsDeviceLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ilsDeviceLarge, "ilsDeviceLarge")
        Me.ilsDeviceLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'ilsDeviceSmall
        '
        Me.ilsDeviceSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ilsDeviceSmall, "ilsDeviceSmall")
        Me.ilsDeviceSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'tmrStatusTime
        '
        Me.tmrStatusTime.Interval = 1000
        '
        'pnlCommand
        '
        resources.ApplyResources(Me.pnlCommand, "pnlCommand")
        Me.pnlCommand.BackColor = System.Drawing.SystemColors.Control
        Me.pnlCommand.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlCommand.Controls.Add(Me.lblSD)
        Me.pnlCommand.Controls.Add(Me.btnAlarmCheck)
        Me.pnlCommand.Controls.Add(Me.btnBump)
        Me.pnlCommand.Controls.Add(Me.btnCalibration)
        Me.pnlCommand.Name = "pnlCommand"
        '
        'lblSD
        '
        resources.ApplyResources(Me.lblSD, "lblSD")
        Me.lblSD.BackColor = System.Drawing.Color.Gray
        Me.lblSD.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSD.Name = "lblSD"
        '
        'btnAlarmCheck
        '
        resources.ApplyResources(Me.btnAlarmCheck, "btnAlarmCheck")
        Me.btnAlarmCheck.Name = "btnAlarmCheck"
        '
        'btnBump
        '
        resources.ApplyResources(Me.btnBump, "btnBump")
        Me.btnBump.Name = "btnBump"
        '
        'btnCalibration
        '
        resources.ApplyResources(Me.btnCalibration, "btnCalibration")
        Me.btnCalibration.Name = "btnCalibration"
        '
        'pnlCancel
        '
        resources.ApplyResources(Me.pnlCancel, "pnlCancel")
        Me.pnlCancel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlCancel.Controls.Add(Me.btnCancel)
        Me.pnlCancel.Name = "pnlCancel"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'lstLog
        '
        resources.ApplyResources(Me.lstLog, "lstLog")
        Me.lstLog.ContextMenu = Me.mnuLogList
        Me.lstLog.Name = "lstLog"
        '
        'mnuLogList
        '
        Me.mnuLogList.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniAutoScroll})
        '
        'mniAutoScroll
        '
        Me.mniAutoScroll.Checked = True
        Me.mniAutoScroll.Index = 0
        resources.ApplyResources(Me.mniAutoScroll, "mniAutoScroll")
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.pnlSolenoidSignal)
        Me.pnlStatus.Controls.Add(Me.lblStatus)
        Me.pnlStatus.Controls.Add(Me.pnlComSignal)
        Me.pnlStatus.Controls.Add(Me.lblDateTime)
        resources.ApplyResources(Me.pnlStatus, "pnlStatus")
        Me.pnlStatus.Name = "pnlStatus"
        '
        'pnlSolenoidSignal
        '
        resources.ApplyResources(Me.pnlSolenoidSignal, "pnlSolenoidSignal")
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid7)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid6)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid5)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid4)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid3)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid2)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid1)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid1)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid2)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid7)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid6)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid5)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid4)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid3)
        Me.pnlSolenoidSignal.Name = "pnlSolenoidSignal"
        '
        'sigSolenoid7
        '
        Me.sigSolenoid7.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid7, "sigSolenoid7")
        Me.sigSolenoid7.Name = "sigSolenoid7"
        Me.sigSolenoid7.d = Signal.EnumSignal.OFF
        '
        'sigSolenoid6
        '
        Me.sigSolenoid6.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid6, "sigSolenoid6")
        Me.sigSolenoid6.Name = "sigSolenoid6"
        Me.sigSolenoid6.d = Signal.EnumSignal.OFF
        '
        'sigSolenoid5
        '
        Me.sigSolenoid5.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid5, "sigSolenoid5")
        Me.sigSolenoid5.Name = "sigSolenoid5"
        Me.sigSolenoid5.d = Signal.EnumSignal.OFF
        '
        'sigSolenoid4
        '
        Me.sigSolenoid4.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid4, "sigSolenoid4")
        Me.sigSolenoid4.Name = "sigSolenoid4"
        Me.sigSolenoid4.d = Signal.EnumSignal.OFF
        '
        'sigSolenoid3
        '
        Me.sigSolenoid3.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid3, "sigSolenoid3")
        Me.sigSolenoid3.Name = "sigSolenoid3"
        Me.sigSolenoid3.d = Signal.EnumSignal.OFF
        '
        'sigSolenoid2
        '
        Me.sigSolenoid2.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid2, "sigSolenoid2")
        Me.sigSolenoid2.Name = "sigSolenoid2"
        Me.sigSolenoid2.d = Signal.EnumSignal.OFF
        '
        'sigSolenoid1
        '
        Me.sigSolenoid1.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid1, "sigSolenoid1")
        Me.sigSolenoid1.Name = "sigSolenoid1"
        Me.sigSolenoid1.d = Signal.EnumSignal.OFF
        '
        'lblSolenoid1
        '
        resources.ApplyResources(Me.lblSolenoid1, "lblSolenoid1")
        Me.lblSolenoid1.Name = "lblSolenoid1"
        '
        'lblSolenoid2
        '
        resources.ApplyResources(Me.lblSolenoid2, "lblSolenoid2")
        Me.lblSolenoid2.Name = "lblSolenoid2"
        '
        'lblSolenoid7
        '
        resources.ApplyResources(Me.lblSolenoid7, "lblSolenoid7")
        Me.lblSolenoid7.Name = "lblSolenoid7"
        '
        'lblSolenoid6
        '
        resources.ApplyResources(Me.lblSolenoid6, "lblSolenoid6")
        Me.lblSolenoid6.Name = "lblSolenoid6"
        '
        'lblSolenoid5
        '
        resources.ApplyResources(Me.lblSolenoid5, "lblSolenoid5")
        Me.lblSolenoid5.Name = "lblSolenoid5"
        '
        'lblSolenoid4
        '
        resources.ApplyResources(Me.lblSolenoid4, "lblSolenoid4")
        Me.lblSolenoid4.Name = "lblSolenoid4"
        '
        'lblSolenoid3
        '
        resources.ApplyResources(Me.lblSolenoid3, "lblSolenoid3")
        Me.lblSolenoid3.Name = "lblSolenoid3"
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.BackColor = System.Drawing.Color.Black
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.ForeColor = System.Drawing.Color.Yellow
        Me.lblStatus.Name = "lblStatus"
        '
        'pnlComSignal
        '
        Me.pnlComSignal.Controls.Add(Me.sigPort)
        Me.pnlComSignal.Controls.Add(Me.lblPort)
        resources.ApplyResources(Me.pnlComSignal, "pnlComSignal")
        Me.pnlComSignal.Name = "pnlComSignal"
        '
        'sigPort
        '
        Me.sigPort.FrameWidth = 1
        resources.ApplyResources(Me.sigPort, "sigPort")
        Me.sigPort.Name = "sigPort"
        Me.sigPort.d = Signal.EnumSignal.OFF
        '
        'lblPort
        '
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        'lblDateTime
        '
        resources.ApplyResources(Me.lblDateTime, "lblDateTime")
        Me.lblDateTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDateTime.Name = "lblDateTime"
        '
        'pnlListType
        '
        Me.pnlListType.Controls.Add(Me.rdoLargeIcon)
        Me.pnlListType.Controls.Add(Me.rdoDetails)
        resources.ApplyResources(Me.pnlListType, "pnlListType")
        Me.pnlListType.Name = "pnlListType"
        '
        'rdoLargeIcon
        '
        resources.ApplyResources(Me.rdoLargeIcon, "rdoLargeIcon")
        Me.rdoLargeIcon.Name = "rdoLargeIcon"
        '
        'rdoDetails
        '
        resources.ApplyResources(Me.rdoDetails, "rdoDetails")
        Me.rdoDetails.Name = "rdoDetails"
        '
        'chkConnectedDevice
        '
        resources.ApplyResources(Me.chkConnectedDevice, "chkConnectedDevice")
        Me.chkConnectedDevice.Name = "chkConnectedDevice"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        '
        'btnClipBoard
        '
        resources.ApplyResources(Me.btnClipBoard, "btnClipBoard")
        Me.btnClipBoard.Name = "btnClipBoard"
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        '
        'pnlBase
        '
        resources.ApplyResources(Me.pnlBase, "pnlBase")
        Me.pnlBase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlBase.Controls.Add(Me.pnlCommand)
        Me.pnlBase.Controls.Add(Me.btnClipBoard)
        Me.pnlBase.Controls.Add(Me.btnPrint)
        Me.pnlBase.Controls.Add(Me.chkConnectedDevice)
        Me.pnlBase.Controls.Add(Me.pnlCancel)
        Me.pnlBase.Controls.Add(Me.pnlListType)
        Me.pnlBase.Controls.Add(Me.lstLog)
        Me.pnlBase.Controls.Add(Me.lvwDevice)
        Me.pnlBase.Controls.Add(Me.btnSave)
        Me.pnlBase.Name = "pnlBase"
        '
        'btnCylinders
        '
        resources.ApplyResources(Me.btnCylinders, "btnCylinders")
        Me.btnCylinders.Name = "btnCylinders"
        '
        'btnBRAVANIA
        '
        resources.ApplyResources(Me.btnBRAVANIA, "btnBRAVANIA")
        Me.btnBRAVANIA.Name = "btnBRAVANIA"
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnCylinders)
        Me.Controls.Add(Me.pnlBase)
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.btnBRAVANIA)
        Me.Controls.Add(Me.btnConfig)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnViewLogs)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.pnlCommand.ResumeLayout(False)
        Me.pnlCancel.ResumeLayout(False)
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlSolenoidSignal.ResumeLayout(False)
        Me.pnlComSignal.ResumeLayout(False)
        Me.pnlListType.ResumeLayout(False)
        Me.pnlBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#Region "画面をロード"

    ''' <summary>
    ''' Handles the Load event of the frmMain control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' All load steps share one Try, so a throw at any step stops the rest; the order below
        ' also decides what each later step can rely on, such as the list being sorted before it
        ' is filled.
        Try
            ' The wait cursor is set here and is not restored anywhere in this method.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim minSize As Size
            ' The size at load becomes the minimum, so the user can enlarge the window but never
            ' shrink it below its starting size.
            minSize.Width = Me.Width
            minSize.Height = Me.Height
            Me.MinimumSize = minSize
            ' The icon and every bitmap below load from the bmp folder under the startup path, so
            ' a missing or unreadable file throws into the Catch at that point.
            Me.Icon = New System.Drawing.Icon(Application.StartupPath & "\bmp\BRAVANIA-6000.ico")

            If curCul = "ja-JP" Then
                Me.Text = "BRAVANIA-PC2 Docking Station PC Controller (Ver.06669)"
            Else
                Me.Text = "BRAVANIA-PC2 Docking Station PC Controller (Ver.06669)"
            End If
            ' Child controls that do not set their own Font take this one, as WinForms fonts are
            ' ambient.
            Me.Font = g_Setting.Font
            Me.btnBRAVANIA.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\BRAVANIA-6000_32.gif")
            Me.btnCylinders.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\MainCylinder.gif")
            Me.btnConfig.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\MainConfig.gif")
            Me.btnViewLogs.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\MainLog.gif")
            Me.btnExit.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\MainExit.gif")
            Me.btnPrint.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnPrint.gif")
            Me.btnSave.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnSave.gif")
            Me.btnClipBoard.Image = New System.Drawing.Bitmap(Application.StartupPath & "\bmp\btnClipBoard.gif")
            ' The list starts in large-icon view; only ilsDeviceLarge is filled below, so
            ' ilsDeviceSmall stays empty after the Clear.
            Me.rdoLargeIcon.Checked = True

            ' Clearing first makes the first image added here take index 0, even if ApplyResources
            ' already put images into these lists.
            Me.ilsDeviceSmall.Images.Clear()
            Me.ilsDeviceLarge.Images.Clear()

            ' Images get indexes in the order added: Cradle6K is 0, DeviceCX5_E is 11 and
            ' Device6K_2 is 12. Inserting or reordering images here shifts every later index.
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\Cradle6K.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\Cradle6K_E.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\Device6K_0.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\Device6K_1.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\Device6K_F.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\Device6K_E.gif")

            ' Indexes 6 to 11 repeat the 6K group's order of cradle, cradle E, device 0, 1, F and
            ' E for the CX5 files, while Device6K_2 sits at 12, outside the 6K group.
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\CradleCX5.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\CradleCX5_E.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\DeviceCX5_0.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\DeviceCX5_1.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\DeviceCX5_F.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\DeviceCX5_E.gif")
            g_ClsOther.AddBmpToImageList(Me.ilsDeviceLarge, Application.StartupPath & "\bmp\Device6K_2.gif")

            ' The sorter is set before the device list is first filled, so items are ordered as
            ' they are added.
            m_Comp = New General.Comparer
            Me.lvwDevice.ListViewItemSorter = m_Comp

            clearJunk("")

            ' The connection is closed in the Finally below, so it is released even when the ID
            ' query throws.
            Dim clsOleDbCon As New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            Dim strSql As String

            'g_deviceID...次に使うデバイスID
            strSql = "SELECT MAX(ID)+1 AS NEW_ID"
            strSql += " FROM IDS"
            ' MAX(ID)+1 is DBNull when IDS has no rows, so numbering starts at 1. Otherwise, a
            ' highest ID of 41 gives 42.
            Try
                If clsOleDbCon.SelectSqlScalar(strSql) Is System.DBNull.Value Then
                    g_deviceID = 1
                Else
                    ' The query runs a second time to read the value, and CInt converts it, so a
                    ' result that cannot be converted throws into the outer Catch.
                    g_deviceID = CInt(clsOleDbCon.SelectSqlScalar(strSql))
                End If
            Finally
                clsOleDbCon.Disconnect()
            End Try

            Call RefreshDeviceList()

            ' The string matches the Name that InitializeComponent gives sigSolenoid1; renaming
            ' that control without changing this argument breaks the match.
            ExclusiveSolenoid("sigSolenoid1")
            Status = frmMain.EnumStatus.STANDBY

            ' The port signal starts off, and the status starts at STANDBY just above, before the
            ' timer or worker thread runs.
            SetPortSignal = False
            ' Both buttons are enabled from g_Setting through g_MainForm rather than Me.
            g_MainForm.btnBump.Enabled = g_Setting.CanBumpTest
            g_MainForm.btnCalibration.Enabled = g_Setting.CanCalibration

            Call checkExpiration()

            ' The 1000 ms Interval comes from InitializeComponent, and ticks begin only once the
            ' list and the status are set up.
            Me.tmrStatusTime.Enabled = True
            ' SystemEvents is static, so this handler keeps a reference to the form until it is
            ' removed.
            AddHandler SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

            ' The worker thread starts last, after the timer and the power handler;
            ' CommandEnable(-1) then runs on the UI thread.
            Call StartThread()
            CommandEnable(-1)
        Catch ex As Exception
            ' Any exception is only logged, and the form still opens; the steps after the failing
            ' one (timer, power handler, worker thread) are then skipped.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

#End Region

End Class
