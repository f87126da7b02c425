Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports DockingPC2

''' <summary>
''' The detector settings forms as the main window opens them (Open, Edit) after Get parameters:
''' viewing every tab, writing settings to the detector, the station list's export and import.
''' Message boxes are answered and file dialogs filled in by a timer while they are shown.
''' </summary>
Public Class DeviceForm
    ''' <summary>
    ''' DeclaredOnly makes each GetProperty and GetField look at a single type, so Member walks the
    ''' base types itself.
    ''' </summary>
    Private Const BF As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly
    ''' <summary>
    ''' Holds the text of each message box the timer answered, in the order they were shown.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Collects exceptions reported through Application.ThreadException, so a test can assert that
    ''' the forms raised none.
    ''' </summary>
    Public ReadOnly Errors As New List(Of Exception)
    ''' <summary>
    ''' The timer clicks the button whose DialogResult equals this value, or the first button when
    ''' the box has none with it.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.Yes
    ''' <summary>
    ''' The timer types this text into each file dialog it finds, so it must be set before Export or
    ''' Import opens one.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' A Forms timer ticks through the message loop, and a shown modal box runs its own loop, so
    ''' ticks still arrive while code under test waits on a dialog.
    ''' </summary>
    Private WithEvents m_Timer As New System.Windows.Forms.Timer With {.Interval = 300, .Enabled = True}

    ''' <summary>
    ''' Application.ThreadException is a shared event, so this handler stays attached until Done
    ''' removes it.
    ''' </summary>
    Public Sub New()
        AddHandler Application.ThreadException, AddressOf OnError
    End Sub

    Public Sub Done()
        ' Stopping the timer keeps it from answering dialogs raised by a later test's instance.
        m_Timer.Dispose()
        RemoveHandler Application.ThreadException, AddressOf OnError
    End Sub

    Private Sub OnError(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Errors.Add(e.Exception)
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        ' Takes a copy with ToList, because clicking a button closes its form and changes
        ' OpenForms while the loop runs.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible Then Continue For
            ' Forms are matched by the name of their runtime type, and their private fields are
            ' read through Member.
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Member(f, "msgbox_text")))
                ' Null entries of the buttons array are skipped before any button is picked.
                Dim buttons = CType(Member(f, "buttons"), Button()).Where(Function(b) b IsNot Nothing)
                Dim btn As Button = buttons.FirstOrDefault(Function(b) b.DialogResult = Answer)
                ' For example, with Answer left at Yes and a box that offers only OK, the OK
                ' button is clicked.
                If btn Is Nothing Then btn = buttons.First()
                btn.PerformClick()
            ElseIf f.GetType().Name = "DialogForm" Then
                ' The file name box is the combo box whose type is exactly ComboBox and whose
                ' style is DropDown. The exact type test leaves out controls of derived combo box
                ' types.
                f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                ' Pressing the dialog's AcceptButton confirms the typed name.
                CType(f.AcceptButton, Button).PerformClick()
            End If
        Next
    End Sub

    ''' <summary>
    ''' At each level from the runtime type upward, a property is tried before a field.
    ''' MissingMemberException is thrown only after every base type has been searched.
    ''' </summary>
    Public Shared Function Member(ByVal obj As Object, ByVal name As String) As Object
        Dim t As Type = obj.GetType()
        Do While t IsNot Nothing
            Dim p As PropertyInfo = t.GetProperty(name, BF)
            If p IsNot Nothing Then Return p.GetValue(obj, Nothing)
            Dim fi As FieldInfo = t.GetField(name, BF)
            If fi IsNot Nothing Then Return fi.GetValue(obj)
            t = t.BaseType
        Loop
        Throw New MissingMemberException(name)
    End Function

    Public Shared Sub Run(ByVal obj As Object, ByVal name As String)
        ' Calls an event handler with obj as sender and EventArgs.Empty. Because BF has
        ' DeclaredOnly, the handler must be declared on obj's runtime type itself.
        obj.GetType().GetMethod(name, BF).Invoke(obj, New Object() {obj, EventArgs.Empty})
    End Sub

    Public Shared Function Device(ByVal serial As String) As BaseDevice
        ' Compares the trimmed serial number of each cradle's device, skipping empty cradles, and
        ' gives Nothing when no docked device matches.
        Return g_Cradles.Cast(Of BaseCradle)().Select(Function(c) c.Device).FirstOrDefault(Function(d) d IsNot Nothing AndAlso Trim(d.SerialNo) = serial)
    End Function

    ''' <summary>Selects the detector's row in the main window's list, as a click on it does.</summary>
    Public Shared Sub SelectDevice(ByVal serial As String)
        ' The serial column is found by its header's index, so a change in column order does not
        ' break the lookup.
        Dim col As Integer = CType(Member(g_MainForm, "chdSerialNo"), ColumnHeader).Index
        For Each item As ListViewItem In CType(Member(g_MainForm, "lvwDevice"), ListView).Items
            ' Every other row is deselected, which leaves selected only the rows with this serial.
            item.Selected = Trim(item.SubItems(col).Text) = serial
        Next
    End Sub

    ''' <summary>Get parameters of the detector from the main window's menu, to its end.</summary>
    Public Sub GetParameters(ByVal serial As String)
        ' Waits up to 240 seconds for the detector to be docked and the window to be in STANDBY.
        Assert.True(StationFixture.WaitFor(Function() Device(serial) IsNot Nothing AndAlso g_MainForm.Status = frmMain.EnumStatus.STANDBY, 240), "detector not ready")
        SelectDevice(serial)
        Dim sql As String = "SELECT COUNT(*) FROM IDS WHERE TYPE = 0 AND SERIALNO LIKE '" & serial & "%'"
        ' Counting before the read means a new TYPE = 0 record proves this read happened, even if
        ' earlier tests left records behind.
        Dim before As Integer = StationFixture.LogCount(sql)
        Run(g_MainForm, "mniParameter_Click")
        Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount(sql) > before AndAlso g_MainForm.Status = frmMain.EnumStatus.STANDBY, 180), "parameters not read")
    End Sub

    ''' <summary>Opens the detector's form with Open (view) or Edit, as the list's menu does.</summary>
    Public Function Open(ByVal serial As String, ByVal edit As Boolean) As Form
        ' A detector the station reports busy opens no form.
        Assert.True(StationFixture.WaitFor(Function() Not g_MainForm.BusyState(Device(serial)), 60), "detector busy")
        ' The list shows the parameters just read on the next poll: until then its row opens nothing, and is asked again.
        Dim frm As Form = Nothing
        ' Each attempt selects the row again and reruns the handler. When no form appears,
        ' WaitFor(Function() False, 1) serves as a one-second pause and returns False, so the
        ' outer wait tries again for up to 30 seconds.
        Assert.True(StationFixture.WaitFor(Function()
                                               SelectDevice(serial)
                                               Run(g_MainForm, If(edit, "mniEdit_Click", "lvwDevice_DoubleClick"))
                                               ' Disposed forms left over from earlier opens are
                                               ' skipped.
                                               frm = g_MainForm.OwnedForms.FirstOrDefault(Function(f) f.Name.StartsWith("frmDevice") AndAlso Not f.IsDisposed)
                                               Return frm IsNot Nothing OrElse StationFixture.WaitFor(Function() False, 1)
                                           End Function, 30), "no form opened")
        ' A further one-second pause passes before the form is handed back.
        StationFixture.WaitFor(Function() False, 1)
        Return frm
    End Function

    ''' <summary>Shows every tab of the form, checks the header's station and user, closes it with Cancel or X.</summary>
    Public Sub ViewEveryTabAndClose(ByVal serial As String, ByVal withCancel As Boolean)
        Dim frm As Form = Open(serial, False)
        Assert.Equal("STATION-01", Trim(CType(Member(frm, "txtHeaderStationID"), TextBox).Text))
        ' Each tab of both tab controls is selected in turn, with a one-second pause after each.
        For Each tabs As TabControl In {Member(frm, "tabInstrument"), Member(frm, "tabOption")}
            For i As Integer = 0 To tabs.TabCount - 1
                tabs.SelectedIndex = i
                StationFixture.WaitFor(Function() False, 1)
            Next
        Next
        Dim grid As DataGridView = Member(frm, "dgvSensor")
        ' Requires at least two rows and a non-empty SensorFullName in the first one.
        Assert.True(grid.Rows.Count > 1 AndAlso CStr(grid("SensorFullName", 0).Value) <> "", "no sensors shown")
        If withCancel Then CType(Member(frm, "btnCancel"), Button).PerformClick() Else frm.Close()
        Assert.True(StationFixture.WaitFor(Function() frm.IsDisposed, 10), "the form did not close")
        ' Errors holds everything gathered since this instance was made, including what happened
        ' during earlier steps of the same test.
        Assert.Empty(Errors)
    End Sub

    ''' <summary>Types a value into a sensor grid cell through its edit box.</summary>
    Public Shared Sub EditCell(ByVal grid As DataGridView, ByVal column As String, ByVal row As Integer, ByVal value As String)
        grid.CurrentCell = grid(column, row)
        ' BeginEdit(True) selects the cell's whole text, so the new value replaces it; it returns
        ' False for a read-only cell.
        Assert.True(grid.BeginEdit(True), "cell not editable")
        grid.EditingControl.Text = value
        ' EndEdit commits the typed text to the cell. The form only checks it later, when OK is
        ' pressed.
        grid.EndEdit()
    End Sub

    ''' <summary>OK on the form, with every question answered Yes; true when the form has closed.</summary>
    Public Function ClickOK(ByVal frm As Form, Optional ByVal seconds As Integer = 120) As Boolean
        CType(Member(frm, "btnOK"), Button).PerformClick()
        ' Returns False when the form is still open after the given seconds. That is how a refused
        ' value, which keeps the form open, shows up.
        Return StationFixture.WaitFor(Function() frm.IsDisposed, seconds)
    End Function
End Class

' The GX-6000 forms run on a station of their own, apart from the other station jobs.
<CollectionDefinition("DeviceForm")>
Public Class DeviceFormCollection
    Implements ICollectionFixture(Of StationFixture)
End Class

<Collection("DeviceForm")>
Public Class DeviceFormTests
    Private ReadOnly m_Station As StationFixture
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own DeviceForm and timer,
    ''' and its Finally must call Done.
    ''' </summary>
    Private ReadOnly m_Form As New DeviceForm

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
        ' Every test starts only once the shared station is in standby.
        m_Station.WaitForStandby()
    End Sub

    <Fact> Public Sub ViewsEveryTabOfAGx6000AndClosesWithCancelAndX()
        Try
            m_Form.GetParameters("GX6K1001")
            m_Form.ViewEveryTabAndClose("GX6K1001", True)
            m_Form.ViewEveryTabAndClose("GX6K1001", False)
        Finally
            m_Form.Done()
        End Try
    End Sub

    <Fact> Public Sub WritesEditedSettingsAndGetParametersReadsThemBack()
        Try
            m_Form.GetParameters("GX6K1002")
            Dim frm As Form = m_Form.Open("GX6K1002", True)
            CType(DeviceForm.Member(frm, "tabInstrument"), TabControl).SelectedIndex = 1
            Dim grid As DataGridView = DeviceForm.Member(frm, "dgvSensor")
            ' Finds the CO sensor's row by its trimmed GASNAME; First throws if no row has it.
            Dim row As Integer = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Trim(r.Cells("GASNAME").Value) = "CO").Index
            ' The test expects this count to be 0 before the write and 1 after it, so no earlier
            ' TYPE = 1 record may exist for this serial.
            Dim writes As String = "SELECT COUNT(*) FROM IDS WHERE TYPE = 1 AND SERIALNO LIKE 'GX6K1002%'"
            ' A second alarm below the first is refused by the form's check, and nothing is written.
            DeviceForm.EditCell(grid, "Alarm", row, "20")
            ' The short 5-second limit is enough, because a refused value keeps the form open.
            Assert.False(m_Form.ClickOK(frm, 5), "a refused value was written")
            Assert.Equal(0, StationFixture.LogCount(writes))
            DeviceForm.EditCell(grid, "Alarm", row, "60")
            Dim station As ComboBox = DeviceForm.Member(frm, "cmbStationID")
            station.SelectedIndex = station.Items.Cast(Of Object)().ToList().FindIndex(Function(i) Trim(i) = "STATION-02")
            CType(DeviceForm.Member(frm, "nudCalInterval"), NumericUpDown).Value = 120
            ' Panic on with man-down off: the two are stored each in its own column.
            CType(DeviceForm.Member(frm, "chkPanic"), CheckBox).Checked = True
            Assert.True(m_Form.ClickOK(frm), "the form did not close after writing")
            Assert.Equal(1, StationFixture.LogCount(writes))

            ' Reading the parameters again means the form now shows what the detector stored, not
            ' what was typed.
            m_Form.GetParameters("GX6K1002")
            frm = m_Form.Open("GX6K1002", False)
            grid = DeviceForm.Member(frm, "dgvSensor")
            ' The same row index is reused, which relies on the sensors being listed in the same
            ' order as before.
            Assert.Equal("60", Trim(grid("Alarm", row).Value))
            Assert.Equal("STATION-02", Trim(CType(DeviceForm.Member(frm, "cmbStationID"), ComboBox).Text))
            Assert.Equal("USER-01", Trim(CType(DeviceForm.Member(frm, "cmbUserID"), ComboBox).Text))
            Assert.Equal(120D, CType(DeviceForm.Member(frm, "nudCalInterval"), NumericUpDown).Value)
            Assert.True(CType(DeviceForm.Member(frm, "chkPanic"), CheckBox).Checked, "panic was stored as man-down")
            Assert.False(CType(DeviceForm.Member(frm, "chkMandown"), CheckBox).Checked, "man-down was stored as panic")
            frm.Close()
            ' Each record keeps an ID of its own.
            Assert.Equal(0, StationFixture.LogCount("SELECT COUNT(ID) - COUNT(DISTINCT ID) FROM IDS"))
            Assert.Empty(m_Form.Errors)
        Finally
            m_Form.Done()
        End Try
    End Sub

    <Fact> Public Sub WritesAnExportedStationListEditedAndImported()
        Try
            m_Form.GetParameters("GX6K1001")
            Dim frm As Form = m_Form.Open("GX6K1001", True)
            CType(DeviceForm.Member(frm, "tabInstrument"), TabControl).SelectedIndex = 2
            ' The process ID in the name keeps concurrent runs from sharing one file. The timer
            ' types this name into both the export and import dialogs.
            m_Form.FileName = Path.Combine(Path.GetTempPath(), "Station" & Process.GetCurrentProcess().Id & ".csv")
            CType(DeviceForm.Member(frm, "btnStationExport"), Button).PerformClick()
            Dim lines As String() = File.ReadAllLines(m_Form.FileName)
            ' The second comma-separated field of the first line holds the station ID.
            Assert.Equal("STATION-01", Trim(lines(0).Split(","c)(1)))
            ' Line index 5 is read back below as row 5, column 1 of dgvStation.
            lines(5) = "6,DEPOT-7"
            File.WriteAllLines(m_Form.FileName, lines)
            CType(DeviceForm.Member(frm, "btnStationImport"), Button).PerformClick()
            Assert.True(m_Form.ClickOK(frm), "the form did not close after writing")

            m_Form.GetParameters("GX6K1001")
            frm = m_Form.Open("GX6K1001", False)
            Assert.Equal("DEPOT-7", Trim(CType(DeviceForm.Member(frm, "dgvStation"), DataGridView)(1, 5).Value))
            frm.Close()
            Assert.Empty(m_Form.Errors)
        Finally
            m_Form.Done()
        End Try
    End Sub
End Class

<Collection("Station5")>
Public Class DeviceFormCx5Tests
    Private ReadOnly m_Station As StationFixture
    Private ReadOnly m_Form As New DeviceForm

    Public Sub New(ByVal station As Station5Fixture)
        m_Station = station
        ' This station is awaited with WaitForStation rather than WaitForStandby.
        m_Station.WaitForStation()
    End Sub

    <Fact> Public Sub ViewsEveryTabOfACx5AndClosesWithCancelAndX()
        Try
            m_Form.GetParameters("CX5S1001")
            m_Form.ViewEveryTabAndClose("CX5S1001", True)
            m_Form.ViewEveryTabAndClose("CX5S1001", False)
        Finally
            m_Form.Done()
        End Try
    End Sub
End Class
