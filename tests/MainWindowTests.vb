Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports DockingPC2

''' <summary>
''' The main window's jobs, driven through its own buttons, menu items and keys while a timer
''' answers the message boxes and dialogs they open, as the user would.
''' </summary>
' The main window's jobs run on a station of their own, apart from the other station jobs.
<CollectionDefinition("MainWindow")>
Public Class MainWindowCollection
    Implements ICollectionFixture(Of StationFixture)
End Class

<Collection("MainWindow")>
Public Class MainWindowTests
    Private Const ANY As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

#Region "Driving the window"
    ''' <summary>A control, menu item or field of a form (the designer's are Friend).</summary>
    Friend Shared Function Part(ByVal o As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = o.GetType().GetProperty(name, ANY)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType().GetField(name, ANY).GetValue(o)
    End Function

    Friend Shared Function Run(ByVal o As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, ANY).Invoke(o, args)
    End Function

    ''' <summary>
    ''' Runs a step while a timer answers the modal dialogs it opens, in turn; all must have come.
    ''' A dialog still open after a minute is cancelled, so that a failing step does not hang.
    ''' </summary>
    Friend Shared Sub Answering(ByVal act As Action, ByVal ParamArray answers() As Func(Of Form, Boolean))
        Dim queue As New Queue(Of Func(Of Form, Boolean))(answers)
        Dim limit As Date = Now.AddMinutes(1)
        Using tmr As New Timer With {.Interval = 300}
            AddHandler tmr.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                         If Not f.Visible OrElse Not f.Modal Then Continue For
                                         If Now > limit Then
                                             f.DialogResult = DialogResult.Cancel
                                         ElseIf queue.Count > 0 AndAlso queue.Peek()(f) Then
                                             queue.Dequeue()
                                         End If
                                     Next
                                 End Sub
            tmr.Start()
            act()
            StationFixture.WaitFor(Function() queue.Count = 0, 30)
        End Using
        Assert.Equal(0, queue.Count)
    End Sub

    ''' <summary>Answers a message box.</summary>
    Friend Shared Function Box(ByVal result As DialogResult) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.GetType().FullName <> "System.Windows.Forms.MessageBox+MessageBoxForm" Then Return False
                   f.DialogResult = result
                   Return True
               End Function
    End Function

    ''' <summary>Types a password into frmPassword and presses OK.</summary>
    Private Shared Function Password(ByVal text As String) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not TypeOf f Is frmPassword Then Return False
                   CType(Part(f, "txtPassword"), TextBox).Text = text
                   f.BeginInvoke(New Action(AddressOf CType(Part(f, "btnOK"), Button).PerformClick))
                   Return True
               End Function
    End Function

    Private Shared Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    ''' <summary>Names the file in a save dialog and presses Save.</summary>
    Private Shared Function SaveAs(ByVal file As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim names = Controls(f).OfType(Of ComboBox)().Where(Function(c) c.Text = "Sample.csv").ToList()
                   If names.Count = 0 Then Return False
                   names(0).Text = file
                   f.BeginInvoke(New Action(AddressOf Controls(f).OfType(Of Button)().First(Function(b) b.Text.Contains("Save")).PerformClick))
                   Return True
               End Function
    End Function

    Private Shared Function List() As ListView
        Return CType(Part(g_MainForm, "lvwDevice"), ListView)
    End Function

    Private Shared Function SerialOf(ByVal lvi As ListViewItem) As String
        Return Trim(lvi.SubItems(CType(Part(g_MainForm, "chdSerialNo"), ColumnHeader).Index).Text)
    End Function

    ''' <summary>Selects the device list's row of one serial number only.</summary>
    Private Shared Sub SelectRow(ByVal serial As String)
        For Each lvi As ListViewItem In List().Items
            lvi.Selected = (SerialOf(lvi) = serial)
        Next
    End Sub

    Private Shared Sub Click(ByVal name As String)
        Dim o As Object = Part(g_MainForm, name)
        If TypeOf o Is MenuItem Then CType(o, MenuItem).PerformClick() Else CType(o, Button).PerformClick()
    End Sub

    Private Shared Function Standby() As Boolean
        Return g_MainForm.Status = frmMain.EnumStatus.STANDBY
    End Function

    ''' <summary>Waits for standby with the results window of an earlier run closed by its own OK, as the user returns to standby.</summary>
    Private Sub WaitForStandby()
        m_Station.WaitForStandby()
        For Each old As frmStatus In g_MainForm.OwnedForms.OfType(Of frmStatus)().ToArray()
            CType(Part(old, "btnOK"), Button).PerformClick()
        Next
        Assert.True(StationFixture.WaitFor(Function() Standby(), 60), "not in standby")
    End Sub

    ''' <summary>
    ''' A detector with a record that is no longer docked: GX6K1003 docked, its parameters got (the
    ''' record then stays when it is taken out) and taken out again.
    ''' </summary>
    Private Function UndockedWithHistory() As String
        Dim sql As String = "SELECT COUNT(*) FROM IDS WHERE TYPE = 0 AND SERIALNO LIKE 'GX6K1003%'"
        WaitForStandby()
        If StationFixture.LogCount(sql) = 0 Then
            m_Station.Control("dock 3")
            Assert.True(StationFixture.WaitFor(Function() g_Cradles(2).Device IsNot Nothing AndAlso StationFixture.LogCount("SELECT COUNT(*) FROM LOG_HEAD WHERE SERIALNO LIKE 'GX6K1003%'") > 0 AndAlso Standby(), 240), "GX6K1003 not downloaded")
            g_MainForm.RefreshDeviceList()
            SelectRow("GX6K1003")
            Answering(Sub() Click("mniParameter"), Box(DialogResult.OK))
            Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount(sql) > 0 AndAlso Standby(), 120), "no record kept")
            m_Station.Control("undock 3")
        End If
        Assert.True(StationFixture.WaitFor(Function() g_Cradles(2).Device Is Nothing AndAlso Standby(), 60), "GX6K1003 not taken out")
        CType(Part(g_MainForm, "chkConnectedDevice"), CheckBox).Checked = False
        g_MainForm.RefreshDeviceList()
        Return "GX6K1003"
    End Function
#End Region

    <Fact> Public Sub CancelTellsTheStationToStopAndReturnsToStandby()
        WaitForStandby()
        m_Station.StartJob("StartCalibration")
        Assert.True(StationFixture.WaitFor(Function() g_MainForm.Status = frmMain.EnumStatus.CALIBRATION _
            AndAlso g_Cradles(1).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Cal_Gas1, 60), "calibration did not start")
        Answering(Sub() Click("btnCancel"), Box(DialogResult.OK))
        ' The station reports the cancel it was told of before the window goes back to standby.
        Dim told As Boolean = False
        Assert.True(StationFixture.WaitFor(Function()
                                               told = told OrElse g_Cradles(1).CradleStatus = BaseCradle.EnumBRAVANIAStatus.CalCancel
                                               Return told AndAlso Standby()
                                           End Function, 60), "station told to stop: " & told)
    End Sub

    <Fact> Public Sub ClearLogsClearsTheDetectorsLogs()
        WaitForStandby()
        Dim done As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message667"), "GX6K1001", "", "")
        Dim lst As ListBox = CType(Part(g_MainForm, "lstLog"), ListBox)
        Dim before As Integer = lst.Items.Cast(Of Object)().Count(Function(i) CStr(i).EndsWith(done))
        SelectRow("GX6K1001")
        Answering(Sub() Click("mniClearLogs"), Box(DialogResult.OK))
        ' The detector confirms the clearing before the window reports it and goes back to standby.
        Assert.True(StationFixture.WaitFor(Function() lst.Items.Cast(Of Object)().Count(Function(i) CStr(i).EndsWith(done)) > before AndAlso Standby(), 90), "clearing did not end")
    End Sub

    <Fact> Public Sub GetParametersRefillsTheDetectorsParameters()
        WaitForStandby()
        Dim sql As String = "SELECT COUNT(*) FROM PARAM WHERE ID IN (SELECT ID FROM IDS WHERE SERIALNO LIKE 'GX6K1001%')"
        StationFixture.LogCount("DELETE FROM PARAM WHERE ID IN (SELECT ID FROM IDS WHERE SERIALNO LIKE 'GX6K1001%')")
        Assert.Equal(0, StationFixture.LogCount(sql))
        SelectRow("GX6K1001")
        Answering(Sub() Click("mniParameter"), Box(DialogResult.OK))
        Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount(sql) > 0 AndAlso Standby(), 120), "no parameters stored")
    End Sub

    <Fact> Public Sub DeletingADeviceAsksThePasswordAndRemovesItsHistory()
        Dim serial As String = UndockedWithHistory()
        SelectRow(serial)
        ' A wrong password is refused and the dialog stays for the right one.
        Answering(Sub() Run(g_MainForm, "frmMain_KeyDown", g_MainForm, New KeyEventArgs(Keys.Delete)),
                  Password("wrong"), Box(DialogResult.OK), Password("" & g_Setting.Password), Box(DialogResult.OK))
        Assert.Equal(0, StationFixture.LogCount("SELECT COUNT(*) FROM IDS WHERE SERIALNO LIKE '" & serial & "%'"))
        Assert.DoesNotContain(List().Items.Cast(Of ListViewItem)(), Function(i) SerialOf(i) = serial)
    End Sub

    <Fact> Public Sub DeviceListGoesToCsvClipboardAndPrintedPage()
        m_Station.WaitForStandby()
        Dim file As String = Path.Combine(Path.GetTempPath(), "devicelist" & Process.GetCurrentProcess().Id & ".csv")
        Answering(Sub() Click("btnSave"), SaveAs(file))
        Dim csv As String = IO.File.ReadAllText(file)
        Assert.Contains("GX6K1001", csv)
        Assert.Contains("GX6K1002", csv)

        Click("btnClipBoard")
        Dim text As String = Clipboard.GetText()
        Assert.Equal(csv.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Length, text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Length)
        Assert.Contains("GX6K1002", text)

        ' The print page handler reads every line of the list and draws them on the page.
        Dim reader As New StreamReader(CType(Run(g_MainForm, "MakeDeviceListStream", vbTab), Stream))
        g_MainForm.GetType().GetField("m_SRforPrint", ANY).SetValue(g_MainForm, reader)
        g_MainForm.GetType().GetField("m_CountPage", ANY).SetValue(g_MainForm, 1)
        Using page As New Bitmap(1100, 850), g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            Dim e As New Printing.PrintPageEventArgs(g, New Rectangle(10, 40, 1050, 730), New Rectangle(0, 0, 1100, 850), Nothing)
            Run(g_MainForm, "pdcDeviceList_Print", Nothing, e)
            Assert.False(e.HasMorePages)
            Assert.Equal(-1, reader.Peek())
            Dim inked As Integer = 0
            For y As Integer = 0 To page.Height - 1 Step 2
                For x As Integer = 0 To page.Width - 1 Step 2
                    If page.GetPixel(x, y).GetBrightness() < 0.5 Then inked += 1
                Next
            Next
            Assert.True(inked > 100, "nothing drawn")
        End Using
    End Sub

    <Fact> Public Sub DeviceListFiltersSwitchesViewAndSorts()
        Dim serial As String = UndockedWithHistory()
        Dim chk As CheckBox = CType(Part(g_MainForm, "chkConnectedDevice"), CheckBox)
        Assert.Contains(List().Items.Cast(Of ListViewItem)(), Function(i) SerialOf(i) = serial)
        chk.Checked = True
        Assert.DoesNotContain(List().Items.Cast(Of ListViewItem)(), Function(i) SerialOf(i) = serial)
        Assert.Contains(List().Items.Cast(Of ListViewItem)(), Function(i) SerialOf(i) = "GX6K1001")
        chk.Checked = False

        CType(Part(g_MainForm, "rdoLargeIcon"), RadioButton).Checked = True
        Assert.Equal(View.LargeIcon, List().View)
        Assert.False(CType(Part(g_MainForm, "btnPrint"), Button).Enabled)
        CType(Part(g_MainForm, "rdoDetails"), RadioButton).Checked = True
        Assert.Equal(View.Details, List().View)
        Assert.True(CType(Part(g_MainForm, "btnPrint"), Button).Enabled)

        ' Each click on the serial number column turns the order round.
        Dim col As Integer = CType(Part(g_MainForm, "chdSerialNo"), ColumnHeader).Index
        Dim serials = Function() List().Items.Cast(Of ListViewItem)().Select(Function(i) SerialOf(i)).ToList()
        Run(g_MainForm, "lvwDevice_ColumnClick", List(), New ColumnClickEventArgs(col))
        Dim first As List(Of String) = serials()
        Run(g_MainForm, "lvwDevice_ColumnClick", List(), New ColumnClickEventArgs(col))
        Dim second As List(Of String) = serials()
        Assert.True(first.Count >= 3)
        Assert.NotEqual(first, second)
        Assert.True(first.SequenceEqual(first.OrderBy(Function(s) s, StringComparer.Ordinal)) OrElse first.SequenceEqual(first.OrderByDescending(Function(s) s, StringComparer.Ordinal)))
        second.Reverse()
        Assert.Equal(first, second)

        ' A docked detector's row that names no cradle leaves the rows after it refreshed.
        Dim docked = List().Items.Cast(Of ListViewItem)().Where(Function(i) SerialOf(i) = "GX6K1001" OrElse SerialOf(i) = "GX6K1002").ToList()
        docked(0).SubItems(CType(Part(g_MainForm, "chdCradleSno"), ColumnHeader).Index).Text = ""
        docked(1).Text = ""
        Answering(Sub() g_MainForm.RefreshDeviceListStatus_())
        Assert.StartsWith("[", docked(1).Text)
    End Sub
End Class

' The automatic work may switch its detectors off when it ends, so it runs on a station of its own.
<CollectionDefinition("AutomaticWork")>
Public Class AutomaticWorkCollection
    Implements ICollectionFixture(Of StationFixture)
End Class

<Collection("AutomaticWork")>
Public Class AutomaticWorkTests
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

    <Fact> Public Sub OverdueCalibrationIsStartedByThePollingAndStored()
        m_Station.WaitForStandby()
        Dim sql As String = "SELECT COUNT(*) FROM CHISTORY WHERE SERIALNO LIKE 'GX6K1002%'"
        Dim before As Integer = StationFixture.LogCount(sql)
        ' The download at docking stores the detector's own calibration history too: the run is known by its saved line.
        Dim lst As ListBox = CType(MainWindowTests.Part(g_MainForm, "lstLog"), ListBox)
        Dim saved = Function() lst.Items.Cast(Of Object)().Count(Function(i) CStr(i).EndsWith(g_ClsAppMessage.GetMessage("Message063")))
        Dim runs As Integer = saved()
        Dim auto As Boolean = g_Setting.AutoCalibration, every As Boolean = g_Setting.AutoCalibrationEveryTime
        Dim wait As Integer = g_Setting.WaitingTimeForAutoProcess
        ' Every docked detector is overdue; the polling thread checks one when it docks.
        g_Setting.AutoCalibration = True
        g_Setting.AutoCalibrationEveryTime = True
        g_Setting.WaitingTimeForAutoProcess = 0
        Try
            m_Station.Control("undock 2")
            Assert.True(StationFixture.WaitFor(Function() g_Cradles(1).Device Is Nothing, 60), "not taken out")
            m_Station.Control("dock 2")
            Assert.True(StationFixture.WaitFor(Function() saved() > runs AndAlso StationFixture.LogCount(sql) > before AndAlso g_MainForm.Status = frmMain.EnumStatus.STANDBY, 300), "no automatic calibration stored")
        Finally
            g_Setting.AutoCalibration = auto
            g_Setting.AutoCalibrationEveryTime = every
            g_Setting.WaitingTimeForAutoProcess = wait
        End Try
    End Sub
End Class

' Exit ends the program's window, so it runs on a BRAVANIA-5 station of its own.
<CollectionDefinition("Exit")>
Public Class ExitCollection
    Implements ICollectionFixture(Of Station5Fixture)
End Class

<Collection("Exit")>
Public Class MainWindowExitTests
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As Station5Fixture)
        m_Station = station
    End Sub

    <Fact> Public Sub ExitAsksAndTurnsThePcDisplayOff()
        m_Station.WaitForStation()
        Assert.True(StationFixture.WaitFor(Function() g_Cradles(0).isPCDisp, 60), "PC display never on")
        ' Cancel keeps the window.
        MainWindowTests.Answering(Sub() CType(MainWindowTests.Part(g_MainForm, "btnExit"), Button).PerformClick(), MainWindowTests.Box(DialogResult.Cancel))
        Assert.True(g_MainForm.Visible)
        MainWindowTests.Answering(Sub() CType(MainWindowTests.Part(g_MainForm, "btnExit"), Button).PerformClick(), MainWindowTests.Box(DialogResult.OK))
        Assert.False(g_MainForm.Visible)
        ' The station shows its ready detectors as its own again, not under the PC.
        MainWindowTests.Run(g_Cradles(0), "MasterControlerStatusRead")
        Assert.Equal("20", g_Cradles(0).MasterControler.Status.LocalStatus(0))
    End Sub
End Class
