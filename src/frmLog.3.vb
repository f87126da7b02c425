Imports System.Data.SqlClient
Imports System.Math


Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLog))
        Me.lvwHistory = New System.Windows.Forms.ListView()
        Me.mnuList = New System.Windows.Forms.ContextMenu()
        Me.mniDeleteList = New System.Windows.Forms.MenuItem()
        Me.ilsHistory = New System.Windows.Forms.ImageList(Me.components)
        Me.tvwHistory = New System.Windows.Forms.TreeView()
        Me.mnuTree = New System.Windows.Forms.ContextMenu()
        Me.mniDeleteTree = New System.Windows.Forms.MenuItem()
        Me.pnlCondition = New System.Windows.Forms.Panel()
        Me.grpBase = New System.Windows.Forms.GroupBox()
        Me.rdbType = New System.Windows.Forms.RadioButton()
        Me.rdbDate = New System.Windows.Forms.RadioButton()
        Me.chkSerialNo = New System.Windows.Forms.CheckBox()
        Me.chkStationID = New System.Windows.Forms.CheckBox()
        Me.chkUserID = New System.Windows.Forms.CheckBox()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.lvwPrintTest = New System.Windows.Forms.ListView()
        Me.chdSno = New System.Windows.Forms.ColumnHeader()
        Me.chdStn = New System.Windows.Forms.ColumnHeader()
        Me.chdUser = New System.Windows.Forms.ColumnHeader()
        Me.chdMdl = New System.Windows.Forms.ColumnHeader()
        Me.chdDt = New System.Windows.Forms.ColumnHeader()
        Me.chdJdg = New System.Windows.Forms.ColumnHeader()
        Me.chdBumpItem = New System.Windows.Forms.ColumnHeader()
        Me.chdBumpCh1 = New System.Windows.Forms.ColumnHeader()
        Me.chdBumpCh2 = New System.Windows.Forms.ColumnHeader()
        Me.chdBumpCh3 = New System.Windows.Forms.ColumnHeader()
        Me.chdBumpCh4 = New System.Windows.Forms.ColumnHeader()
        Me.chdBumpCh5 = New System.Windows.Forms.ColumnHeader()
        Me.chdBumpCh6 = New System.Windows.Forms.ColumnHeader()
        Me.lvwPrint = New System.Windows.Forms.ListView()
        Me.chdSerialNo = New System.Windows.Forms.ColumnHeader()
        Me.chdStationID = New System.Windows.Forms.ColumnHeader()
        Me.chdUserID = New System.Windows.Forms.ColumnHeader()
        Me.chdModel = New System.Windows.Forms.ColumnHeader()
        Me.chdDate = New System.Windows.Forms.ColumnHeader()
        Me.chdJudge = New System.Windows.Forms.ColumnHeader()
        Me.chdItem = New System.Windows.Forms.ColumnHeader()
        Me.chdCh1 = New System.Windows.Forms.ColumnHeader()
        Me.chdCh2 = New System.Windows.Forms.ColumnHeader()
        Me.chdCh3 = New System.Windows.Forms.ColumnHeader()
        Me.chdCh4 = New System.Windows.Forms.ColumnHeader()
        Me.chdCh5 = New System.Windows.Forms.ColumnHeader()
        Me.chdCh6 = New System.Windows.Forms.ColumnHeader()
        Me.splListDetail = New System.Windows.Forms.Splitter()
        Me.pnlDetail = New System.Windows.Forms.Panel()
        Me.pnlBase = New System.Windows.Forms.Panel()
        Me.splLeftRight = New System.Windows.Forms.Splitter()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnClipBoard = New System.Windows.Forms.Button()
        Me.pnlButton = New System.Windows.Forms.Panel()
        Me.btnReport = New System.Windows.Forms.Button()
        Me.mnuHeader = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.btnNetwork = New System.Windows.Forms.Button()
        Me.btnImport2 = New System.Windows.Forms.Button()
        Me.grpBRAVANIA6000 = New System.Windows.Forms.GroupBox()
        Me.btnReportCSV = New System.Windows.Forms.Button()
        Me.lhdHeader = New DockingPC2.LogHeader()
        Me.pnlCondition.SuspendLayout()
        Me.grpBase.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        Me.pnlDetail.SuspendLayout()
        Me.pnlBase.SuspendLayout()
        Me.pnlButton.SuspendLayout()
        Me.grpBRAVANIA6000.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwHistory
        '
        Me.lvwHistory.ContextMenu = Me.mnuList
        resources.ApplyResources(Me.lvwHistory, "lvwHistory")
        Me.lvwHistory.FullRowSelect = True
        Me.lvwHistory.MultiSelect = False
        Me.lvwHistory.Name = "lvwHistory"
        Me.lvwHistory.SmallImageList = Me.ilsHistory
        Me.lvwHistory.UseCompatibleStateImageBehavior = False
        Me.lvwHistory.View = System.Windows.Forms.View.Details
        '
        'mnuList
        '
        Me.mnuList.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniDeleteList})
        '
        'mniDeleteList
        '
        Me.mniDeleteList.Index = 0
        resources.ApplyResources(Me.mniDeleteList, "mniDeleteList")
        '
        'ilsHistory
        '
        Me.ilsHistory.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ilsHistory, "ilsHistory")
        Me.ilsHistory.TransparentColor = System.Drawing.Color.Transparent
        '
        'tvwHistory
        '
        resources.ApplyResources(Me.tvwHistory, "tvwHistory")
        Me.tvwHistory.ContextMenu = Me.mnuTree
        Me.tvwHistory.FullRowSelect = True
        Me.tvwHistory.HideSelection = False
        Me.tvwHistory.ImageList = Me.ilsHistory
        Me.tvwHistory.ItemHeight = 18
        Me.tvwHistory.Name = "tvwHistory"
        '
        'mnuTree
        '
        Me.mnuTree.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniDeleteTree})
        '
        'mniDeleteTree
        '
        Me.mniDeleteTree.Index = 0
        resources.ApplyResources(Me.mniDeleteTree, "mniDeleteTree")
        '
        'pnlCondition
        '
        resources.ApplyResources(Me.pnlCondition, "pnlCondition")
        Me.pnlCondition.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlCondition.Controls.Add(Me.grpBase)
        Me.pnlCondition.Controls.Add(Me.chkSerialNo)
        Me.pnlCondition.Controls.Add(Me.chkStationID)
        Me.pnlCondition.Controls.Add(Me.chkUserID)
        Me.pnlCondition.Name = "pnlCondition"
        '
        'grpBase
        '
        Me.grpBase.Controls.Add(Me.rdbType)
        Me.grpBase.Controls.Add(Me.rdbDate)
        resources.ApplyResources(Me.grpBase, "grpBase")
        Me.grpBase.Name = "grpBase"
        Me.grpBase.TabStop = False
        '
        'rdbType
        '
        Me.rdbType.Checked = True
        resources.ApplyResources(Me.rdbType, "rdbType")
        Me.rdbType.Name = "rdbType"
        Me.rdbType.TabStop = True
        '
        'rdbDate
        '
        resources.ApplyResources(Me.rdbDate, "rdbDate")
        Me.rdbDate.Name = "rdbDate"
        '
        'chkSerialNo
        '
        Me.chkSerialNo.Checked = True
        Me.chkSerialNo.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkSerialNo, "chkSerialNo")
        Me.chkSerialNo.Name = "chkSerialNo"
        '
        'chkStationID
        '
        resources.ApplyResources(Me.chkStationID, "chkStationID")
        Me.chkStationID.Name = "chkStationID"
        '
        'chkUserID
        '
        resources.ApplyResources(Me.chkUserID, "chkUserID")
        Me.chkUserID.Name = "chkUserID"
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.tvwHistory)
        Me.pnlLeft.Controls.Add(Me.pnlCondition)
        resources.ApplyResources(Me.pnlLeft, "pnlLeft")
        Me.pnlLeft.Name = "pnlLeft"
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.lvwPrintTest)
        Me.pnlRight.Controls.Add(Me.lvwPrint)
        Me.pnlRight.Controls.Add(Me.lvwHistory)
        Me.pnlRight.Controls.Add(Me.splListDetail)
        Me.pnlRight.Controls.Add(Me.pnlDetail)
        resources.ApplyResources(Me.pnlRight, "pnlRight")
        Me.pnlRight.Name = "pnlRight"
        '
        'lvwPrintTest
        '
        Me.lvwPrintTest.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdSno, Me.chdStn, Me.chdUser, Me.chdMdl, Me.chdDt, Me.chdJdg, Me.chdBumpItem, Me.chdBumpCh1, Me.chdBumpCh2, Me.chdBumpCh3, Me.chdBumpCh4, Me.chdBumpCh5, Me.chdBumpCh6})
        resources.ApplyResources(Me.lvwPrintTest, "lvwPrintTest")
        Me.lvwPrintTest.Name = "lvwPrintTest"
        Me.lvwPrintTest.UseCompatibleStateImageBehavior = False
        Me.lvwPrintTest.View = System.Windows.Forms.View.Details
        '
        'chdSno
        '
        resources.ApplyResources(Me.chdSno, "chdSno")
        '
        'chdStn
        '
        resources.ApplyResources(Me.chdStn, "chdStn")
        '
        'chdUser
        '
        resources.ApplyResources(Me.chdUser, "chdUser")
        '
        'chdMdl
        '
        resources.ApplyResources(Me.chdMdl, "chdMdl")
        '
        'chdDt
        '
        resources.ApplyResources(Me.chdDt, "chdDt")
        '
        'chdJdg
        '
        resources.ApplyResources(Me.chdJdg, "chdJdg")
        '
        'chdBumpItem
        '
        resources.ApplyResources(Me.chdBumpItem, "chdBumpItem")
        '
        'chdBumpCh1
        '
        resources.ApplyResources(Me.chdBumpCh1, "chdBumpCh1")
        '
        'chdBumpCh2
        '
        resources.ApplyResources(Me.chdBumpCh2, "chdBumpCh2")
        '
        'chdBumpCh3
        '
        resources.ApplyResources(Me.chdBumpCh3, "chdBumpCh3")
        '
        'chdBumpCh4
        '
        resources.ApplyResources(Me.chdBumpCh4, "chdBumpCh4")
        '
        'chdBumpCh5
        '
        resources.ApplyResources(Me.chdBumpCh5, "chdBumpCh5")
        '
        'chdBumpCh6
        '
        resources.ApplyResources(Me.chdBumpCh6, "chdBumpCh6")
        '
        'lvwPrint
        '
        Me.lvwPrint.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdSerialNo, Me.chdStationID, Me.chdUserID, Me.chdModel, Me.chdDate, Me.chdJudge, Me.chdItem, Me.chdCh1, Me.chdCh2, Me.chdCh3, Me.chdCh4, Me.chdCh5, Me.chdCh6})
        resources.ApplyResources(Me.lvwPrint, "lvwPrint")
        Me.lvwPrint.Name = "lvwPrint"
        Me.lvwPrint.UseCompatibleStateImageBehavior = False
        Me.lvwPrint.View = System.Windows.Forms.View.Details
        '
        'chdSerialNo
        '
        resources.ApplyResources(Me.chdSerialNo, "chdSerialNo")
        '
        'chdStationID
        '
        resources.ApplyResources(Me.chdStationID, "chdStationID")
        '
        'chdUserID
        '
        resources.ApplyResources(Me.chdUserID, "chdUserID")
        '
        'chdModel
        '
        resources.ApplyResources(Me.chdModel, "chdModel")
        '
        'chdDate
        '
        resources.ApplyResources(Me.chdDate, "chdDate")
        '
        'chdJudge
        '
        resources.ApplyResources(Me.chdJudge, "chdJudge")
        '
        'chdItem
        '
        resources.ApplyResources(Me.chdItem, "chdItem")
        '
        'chdCh1
        '
        resources.ApplyResources(Me.chdCh1, "chdCh1")
        '
        'chdCh2
        '
        resources.ApplyResources(Me.chdCh2, "chdCh2")
        '
        'chdCh3
        '
        resources.ApplyResources(Me.chdCh3, "chdCh3")
        '
        'chdCh4
        '
        resources.ApplyResources(Me.chdCh4, "chdCh4")
        '
        'chdCh5
        '
        resources.ApplyResources(Me.chdCh5, "chdCh5")
        '
        'chdCh6
        '
        resources.ApplyResources(Me.chdCh6, "chdCh6")
        '
        'splListDetail
        '
        resources.ApplyResources(Me.splListDetail, "splListDetail")
        Me.splListDetail.Name = "splListDetail"
        Me.splListDetail.TabStop = False
        '
        'pnlDetail
        '
        resources.ApplyResources(Me.pnlDetail, "pnlDetail")
        Me.pnlDetail.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlDetail.Controls.Add(Me.lhdHeader)
        Me.pnlDetail.Name = "pnlDetail"
        '
        'pnlBase
        '
        resources.ApplyResources(Me.pnlBase, "pnlBase")
        Me.pnlBase.Controls.Add(Me.pnlRight)
        Me.pnlBase.Controls.Add(Me.splLeftRight)
        Me.pnlBase.Controls.Add(Me.pnlLeft)
        Me.pnlBase.Name = "pnlBase"
        '
        'splLeftRight
        '
        resources.ApplyResources(Me.splLeftRight, "splLeftRight")
        Me.splLeftRight.Name = "splLeftRight"
        Me.splLeftRight.TabStop = False
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        '
        'btnClipBoard
        '
        resources.ApplyResources(Me.btnClipBoard, "btnClipBoard")
        Me.btnClipBoard.Name = "btnClipBoard"
        '
        'pnlButton
        '
        Me.pnlButton.Controls.Add(Me.btnSave)
        Me.pnlButton.Controls.Add(Me.btnClipBoard)
        Me.pnlButton.Controls.Add(Me.btnPrint)
        resources.ApplyResources(Me.pnlButton, "pnlButton")
        Me.pnlButton.Name = "pnlButton"
        '
        'btnReport
        '
        resources.ApplyResources(Me.btnReport, "btnReport")
        Me.btnReport.Name = "btnReport"
        '
        'mnuHeader
        '
        Me.mnuHeader.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem10, Me.MenuItem4, Me.MenuItem5, Me.MenuItem6, Me.MenuItem7, Me.MenuItem8, Me.MenuItem9})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 2
        resources.ApplyResources(Me.MenuItem10, "MenuItem10")
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        resources.ApplyResources(Me.MenuItem4, "MenuItem4")
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        resources.ApplyResources(Me.MenuItem5, "MenuItem5")
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 5
        resources.ApplyResources(Me.MenuItem6, "MenuItem6")
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 6
        resources.ApplyResources(Me.MenuItem7, "MenuItem7")
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 7
        resources.ApplyResources(Me.MenuItem8, "MenuItem8")
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 8
        resources.ApplyResources(Me.MenuItem9, "MenuItem9")
        '
        'btnNetwork
        '
        resources.ApplyResources(Me.btnNetwork, "btnNetwork")
        Me.btnNetwork.Name = "btnNetwork"
        '
        'btnImport2
        '
        resources.ApplyResources(Me.btnImport2, "btnImport2")
        Me.btnImport2.Name = "btnImport2"
        '
        'grpBRAVANIA6000
        '
        Me.grpBRAVANIA6000.Controls.Add(Me.btnNetwork)
        Me.grpBRAVANIA6000.Controls.Add(Me.btnImport2)
        resources.ApplyResources(Me.grpBRAVANIA6000, "grpBRAVANIA6000")
        Me.grpBRAVANIA6000.Name = "grpBRAVANIA6000"
        Me.grpBRAVANIA6000.TabStop = False
        '
        'btnReportCSV
        '
        resources.ApplyResources(Me.btnReportCSV, "btnReportCSV")
        Me.btnReportCSV.Name = "btnReportCSV"
        Me.btnReportCSV.UseVisualStyleBackColor = True
        '
        'lhdHeader
        '
        resources.ApplyResources(Me.lhdHeader, "lhdHeader")
        Me.lhdHeader.LogType = 0
        Me.lhdHeader.Model = Nothing
        Me.lhdHeader.Name = "lhdHeader"
        Me.lhdHeader.RELNO = 0
        Me.lhdHeader.BravaniaUsb = 0
        Me.lhdHeader.SEQNO = 0
        '
        'frmLog
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.grpBRAVANIA6000)
        Me.Controls.Add(Me.pnlButton)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.pnlBase)
        Me.Controls.Add(Me.btnReport)
        Me.Controls.Add(Me.btnReportCSV)
        Me.Name = "frmLog"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.pnlCondition.ResumeLayout(False)
        Me.grpBase.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.pnlRight.ResumeLayout(False)
        Me.pnlDetail.ResumeLayout(False)
        Me.pnlBase.ResumeLayout(False)
        Me.pnlButton.ResumeLayout(False)
        Me.grpBRAVANIA6000.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Runs once when the form loads. It sets the cursor, size limit, icon and fonts, loads the
    ''' button images, rebuilds the shared image list, disables the button panel and attaches the
    ''' header menu. Only after all of that does it call initialView and clear m_DoNotExec.
    ''' </summary>
    Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cursor.Current returns to the default once the form goes back to processing messages, so
        ' this wait cursor lasts only through the load work below.
        Cursor.Current = Cursors.WaitCursor
        ' Lock the minimum size to the size the form has at load, after its resources are applied,
        ' so the user cannot shrink it below the designed layout.
        MinimumSize = New Size(Width, Height)
        ' The icon and button images are read from the bmp folder under the startup path; a
        ' missing or unreadable file throws here and aborts the load.
        Icon = New Icon(Application.StartupPath & "\bmp\History.ico")
        ' Child controls that have no Font of their own inherit this one through the form's
        ' ambient font.
        Font = g_Setting.Font
        ' Set the font on the header as well, so it follows the setting even if it carries a Font
        ' of its own.
        lhdHeader.Font = g_Setting.Font

        ' Each New Bitmap reads its file from disk, and GDI+ keeps that file open for as long as
        ' the bitmap exists.
        btnPrint.Image = New Bitmap(Application.StartupPath & "\bmp\btnPrint.gif")
        ' Report and print share one picture, but each button gets its own Bitmap instance read
        ' from the same file.
        btnReport.Image = New Bitmap(Application.StartupPath & "\bmp\btnPrint.gif")

        ' These read from the same bmp folder as the icon, so a missing file fails the load in the
        ' same way.
        btnSave.Image = New Bitmap(Application.StartupPath & "\bmp\btnSave.gif")
        btnClipBoard.Image = New Bitmap(Application.StartupPath & "\bmp\btnClipBoard.gif")

        ' The tree and the history list share this image list, so an image's index is its position
        ' in the order added below. The list is cleared first so the additions start at index 0.
        ' For example, TreeStation is 0, TreeTest is 6 and LeakSnap is 19. Inserting or removing a
        ' file shifts every later index.
        ilsHistory.Images.Clear()
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeStation.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeUser.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeYearMonth.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeInterval.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeAlarm.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeCalibration.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeTest.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeEvent.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeIntervalGraph.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeAlarmGraph.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeList.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeEventData.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeMemo.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeNote.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeBarHole.gif")
        ' The list mixes tree and non-tree images: TreeBarHole is 14 and barhole is 15,
        ' TreeSnapShot is 16 and SnapShot is 17, and TreeLeakSnap is 18.
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\barhole.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeSnapShot.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\SnapShot.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\TreeLeakSnap.gif")
        g_ClsOther.AddBmpToImageList(ilsHistory, Application.StartupPath & "\bmp\LeakSnap.gif")

        ' Appended after the first twenty images, so TreeSetting is index 20 and BenzeneSnap is
        ' index 29.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeSetting.gif"))
        ' With two String operands, + joins them just as & does above. TreeDevice6000 lands at
        ' index 21 and TreeDevice6000CL at 22.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeDevice6000.gif"))
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeDevice6000CL.gif"))

        ' TreeAlarmCheck takes index 23, between the two 6000 variants. As a result,
        ' TreeDevice6000SM is 24 rather than following 22.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeAlarmCheck.gif"))
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeDevice6000SM.gif"))
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeDeviceCX5.gif"))
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeDeviceCX5CL.gif"))
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\TreeDeviceCX5SM.gif"))
        ' The CX5 images take 25 to 27, which leaves C6H6 at 28, just before BenzeneSnap.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\C6H6.gif"))
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, (Application.StartupPath + "\bmp\BenzeneSnap.gif"))

        ' Save, print and clipboard start disabled and stay that way until other code enables this
        ' panel.
        pnlButton.Enabled = False
        ' The header's context menu is assigned here rather than in InitializeComponent.
        lhdHeader.ContextMenu = mnuHeader

        ' Called last, so the image list is already complete and the button panel already disabled
        ' while the view is built.
        initialView()
        ' Cleared after initialView returns, so any True value set while the view is being built
        ' does not persist.
        m_DoNotExec = False

    End Sub

End Class
