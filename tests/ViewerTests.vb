Imports System.IO
Imports System.Windows.Forms
Imports DockingPC2

''' <summary>Answers modal dialogs (message boxes, file dialogs, the program's own) by a timer, as each opens.</summary>
Public MustInherit Class DialogTests
    Implements IDisposable

    ''' <summary>
    ''' Drives the program's windows through their own buttons while modal dialogs are answered from
    ''' a queue of steps. A test calls Answer before the click that opens a dialog, because that
    ''' click does not return until the dialog closes. The WinForms timer keeps ticking inside the
    ''' dialog's modal loop, takes the last modal, visible form not already being answered, and
    ''' hands it the next step through BeginInvoke. Steps are taken in the order dialogs appear, and
    ''' an exception in a step is kept and thrown from Dispose.
    ''' </summary>
    Private ReadOnly m_Answers As New Queue(Of Action(Of Form))
    ''' <summary>
    ''' Holds the dialogs whose step is queued or running, so a dialog opened from within that step
    ''' is the one the next tick answers.
    ''' </summary>
    Private ReadOnly m_Answered As New List(Of Form)
    ''' <summary>
    ''' A System.Windows.Forms timer, so its ticks run on the UI thread, including while a
    ''' ShowDialog pumps its modal loop.
    ''' </summary>
    Private WithEvents m_Timer As New Timer With {.Interval = 150}
    Private m_Failure As Exception

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
        ' xUnit disposes the test class after each test, so a failed step fails that test.
        If m_Failure IsNot Nothing Then Throw m_Failure
    End Sub

    ''' <summary>
    ''' Answers the modal dialogs that open next, one step each: a button's text clicks it, "text|Button"
    ''' first types text into the dialog's entry field (a password, a file name), an action does its own.
    ''' </summary>
    Protected Sub Answer(ByVal ParamArray steps() As Object)
        For Each s As Object In steps
            If TypeOf s Is String Then
                ' "path|Save" splits into the text and the button caption; a plain "Cancel" gives
                ' one part, which is used only as the caption.
                Dim parts() As String = CStr(s).Split("|"c)
                m_Answers.Enqueue(Sub(f)
                                      ' The entry field is the first TextBox not inside a
                                      ' ComboBox, or an editable DropDown ComboBox, in depth-first
                                      ' order; First throws when there is none, and the tick
                                      ' records that as the failure.
                                      If parts.Length = 2 Then Controls(f).First(Function(c) (TypeOf c Is TextBox AndAlso Not TypeOf c.Parent Is ComboBox) OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)).Text = parts(0)
                                      CType(Controls(f).First(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = parts.Last()), Button).PerformClick()
                                  End Sub)
            Else
                Dim act As [Delegate] = CType(s, [Delegate])
                ' Any other step must be a delegate with one parameter; DynamicInvoke passes it
                ' the dialog.
                m_Answers.Enqueue(Sub(f) act.DynamicInvoke(f))
            End If
        Next
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        ' The last match in Application.OpenForms is the most recently opened, so a dialog opened
        ' over another is answered first.
        Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not m_Answered.Contains(f))
        ' With no dialog or no step left, the tick does nothing, and the timer keeps running for
        ' the next Answer.
        If dialog Is Nothing OrElse m_Answers.Count = 0 Then Return
        m_Answered.Add(dialog)
        ' Acted on from the message queue, so that the timer goes on answering the dialogs this opens.
        Dim act As Action(Of Form) = m_Answers.Dequeue()
        dialog.BeginInvoke(New MethodInvoker(Sub()
                                                 Try
                                                     act(dialog)
                                                 Catch ex As Exception
                                                     m_Failure = ex
                                                     ' Closing the failed dialog ends its ShowDialog, so
                                                     ' the test goes on and reaches Dispose instead of
                                                     ' waiting on it.
                                                     dialog.Close()
                                                 End Try
                                                 ' A dialog still open after its step takes the next step that is due.
                                                 m_Answered.Remove(dialog)
                                             End Sub))
    End Sub

    Private Shared Function Controls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    Protected Shared Function Ctl(Of T As Control)(ByVal form As Control, ByVal name As String) As T
        ' Searches all descendants by name and takes the first match; a missing name throws
        ' IndexOutOfRangeException and a wrong type throws InvalidCastException.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function
End Class

''' <summary>
''' The log viewer with its reports, snapshots and certificate, the cylinders and the station
''' settings, driven through their own buttons over the simulator.
''' </summary>
<Collection("Station")>
Public Class ViewerTests
    Inherits DialogTests

    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

    ''' <summary>Raises a control's event as the user's action would (OnDoubleClick, OnKeyDown).</summary>
    Private Shared Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>Calls a member the program keeps to itself (a station read).</summary>
    Private Shared Function Internal(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' Both InvokeMethod and GetProperty are given, so the name may be a method or a
        ' parameterised property; the caller converts the returned Object.
        Return target.GetType().InvokeMember(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.GetProperty, Nothing, target, args)
    End Function

    ''' <summary>Opens the log viewer from the main window and selects serial\type\month (by-serial grouping).</summary>
    Private Function OpenLog(ByVal serial As String, ByVal type As String) As frmLog
        m_Station.WaitForStandby()
        ' The viewer opens as an owned, modeless window: the click returns, and the viewer is then
        ' found among the main window's owned forms.
        Ctl(Of Button)(g_MainForm, "btnViewLogs").PerformClick()
        Dim log As frmLog = g_MainForm.OwnedForms.OfType(Of frmLog).First()
        log.SelectDevice("", True)
        Dim tree As TreeView = Ctl(Of TreeView)(log, "tvwHistory")
        ' Root nodes carry the trimmed serial and their children the message text of the type key;
        ' the first child of the type node is the month selected.
        Dim typeNode As TreeNode = tree.Nodes.Cast(Of TreeNode).First(Function(n) Trim(n.Text) = serial).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = g_ClsAppMessage.GetMessage(type))
        tree.SelectedNode = typeNode.Nodes(0)
        Return log
    End Function

    ''' <summary>Waits for standby and returns from a results window left by a station job, as the user does.</summary>
    Private Sub Standby()
        m_Station.WaitForStandby()
        ' Closes each frmStatus results window with its OK, so the main window's buttons are used
        ' from a clear standby.
        For Each result As frmStatus In g_MainForm.OwnedForms.OfType(Of frmStatus).ToList()
            Ctl(Of Button)(result, "btnOK").PerformClick()
        Next
    End Sub

    Private Shared Function NewFile(ByVal extension As String) As String
        ' A 32-digit GUID name under the test folder, so each test writes a file of its own.
        Return Path.Combine(StartupDirectory, Guid.NewGuid().ToString("N") & extension)
    End Function

    <Fact> Public Sub LogViewerListsADownloadedDetectorAndCopiesTheListAsCsvAndText()
        Dim log As frmLog = OpenLog("GX6K1001", "String061")
        Dim list As ListView = Ctl(Of ListView)(log, "lvwHistory")
        Assert.NotEqual(0, list.Items.Count)
        Assert.Equal("GX6K1001", Trim(list.Items(0).SubItems(1).Text))

        Dim csv As String = NewFile(".csv")
        Answer(csv & "|Save")
        Ctl(Of Button)(log, "btnSave").PerformClick()
        Assert.True(File.ReadAllLines(csv).Length > list.Items.Count, "rows missing from the CSV")
        Assert.Contains(list.Items(0).SubItems(5).Text, File.ReadAllText(csv))

        Ctl(Of Button)(log, "btnClipBoard").PerformClick()
        Assert.Contains(list.Items(0).SubItems(5).Text & vbTab, Clipboard.GetText())
        log.Close()
    End Sub

    <Fact> Public Sub LogViewerDeletesAHistoryEntryOnlyPastThePassword()
        Dim log As frmLog = OpenLog("GX6K1002", "String065")
        Dim list As ListView = Ctl(Of ListView)(log, "lvwHistory")
        Dim before As Integer = list.Items.Count
        Assert.NotEqual(0, before)
        list.Items(0).Selected = True
        Dim altD As New KeyEventArgs(Keys.D Or Keys.Alt)

        Answer("Cancel")
        Raise(list, "OnKeyDown", altD)
        Assert.Equal(before, list.Items.Count)

        ' Two steps: the password prompt gets the configured password and OK, then the box that
        ' follows gets OK.
        Answer(g_Setting.Password & "|OK", "OK")
        list.Items(0).Selected = True
        Raise(list, "OnKeyDown", altD)
        Dim tree As TreeView = Ctl(Of TreeView)(log, "tvwHistory")
        Dim leaf As TreeNode = tree.SelectedNode
        ' Selecting the parent and then the leaf again reloads the list, since setting the node
        ' that is already selected raises no selection change.
        tree.SelectedNode = leaf.Parent
        tree.SelectedNode = leaf
        Assert.Equal(before - 1, list.Items.Count)

        ' Deleting a month of snapshots keeps a benzene snapshot of that month, which shares the
        ' SNAPSHOT table.
        Dim con As New General.OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        ' The new TYPES 16 head with key 9101 copies serial, model and date from the earliest
        ' TYPES 11 head of GX6K1002, so it falls in that snapshot month; the ? takes the NAMES
        ' value as an OleDb positional parameter.
        con.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, SERIALNO, TYPES, MODEL, DATES, NAMES) SELECT 9101, SERIALNO, 16, MODEL, DATES, ? FROM LOG_HEAD" &
                       " WHERE SEQNO = (SELECT MIN(SEQNO) FROM LOG_HEAD WHERE TYPES = 11 AND SERIALNO LIKE 'GX6K1002%')", "bnz_GX6K1002")
        ' The snapshot uses 9101 both as its own key and as RELNO, which joins it to the new head;
        ' 9101 must not already be a key in either table.
        con.ExecuteSql("INSERT INTO SNAPSHOT (SEQNO, RELNO, SERIALNO, DATES) SELECT 9101, 9101, SERIALNO, DATES FROM LOG_HEAD WHERE SEQNO = 9101")
        con.Disconnect()
        Dim benzene As String = "SELECT COUNT(*) FROM SNAPSHOT s, LOG_HEAD h WHERE s.RELNO = h.SEQNO AND h.TYPES = 16 AND h.SERIALNO LIKE 'GX6K1002%'"
        Dim benzeneBefore As Integer = StationFixture.LogCount(benzene)
        Assert.NotEqual(0, benzeneBefore)
        ' The type node itself is selected, not a month under it, so the delete takes the first
        ' entry listed at that level.
        tree.SelectedNode = tree.Nodes.Cast(Of TreeNode).First(Function(n) Trim(n.Text) = "GX6K1002").Nodes.Cast(Of TreeNode).First(Function(n) n.Text = g_ClsAppMessage.GetMessage("String070"))
        list.Items(0).Selected = True
        Answer(g_Setting.Password & "|OK", "OK")
        Raise(list, "OnKeyDown", altD)
        Assert.Equal(0, StationFixture.LogCount("SELECT COUNT(*) FROM SNAPSHOT s, LOG_HEAD h WHERE s.RELNO = h.SEQNO AND h.TYPES = 11 AND h.SERIALNO LIKE 'GX6K1002%'"))
        Assert.Equal(benzeneBefore, StationFixture.LogCount(benzene))
        log.Close()
    End Sub

    <Fact> Public Sub CalibrationReportIsWrittenAsCsv()
        Dim log As frmLog = OpenLog("GX6K1001", "String063")
        Dim csv As String = NewFile(".csv")
        Answer(csv & "|Save")
        Ctl(Of Button)(log, "btnReportCSV").PerformClick()
        Dim text As String = File.ReadAllText(csv)
        Assert.Contains(g_ClsAppMessage.GetMessage("String512"), text)
        Assert.Contains("GX6K1001", text)
        log.Close()
    End Sub

    <Fact> Public Sub SnapshotViewerSavesItsSamplesAsCsv()
        Dim log As frmLog = OpenLog("GX6K1001", "String070")
        Dim list As ListView = Ctl(Of ListView)(log, "lvwHistory")
        list.Items(0).Selected = True
        Raise(list, "OnDoubleClick", EventArgs.Empty)
        ' Double-clicking a snapshot row opens frmSnap without blocking; Single also requires it
        ' to be the only one open.
        Dim snap As frmSnap = Application.OpenForms.OfType(Of frmSnap).Single()
        Dim samples As ListView = Ctl(Of ListView)(snap, "lvwLogList")
        Assert.NotEqual(0, samples.Items.Count)

        Dim csv As String = NewFile(".csv")
        Answer(csv & "|Save")
        Ctl(Of Button)(snap, "btnSave").PerformClick()
        Dim lines() As String = File.ReadAllLines(csv)
        Assert.True(lines.Length > samples.Items.Count, "samples missing from the CSV")
        ' Samples are written in list order, so the text of the last sample is on the file's last
        ' line.
        Assert.Contains(samples.Items(samples.Items.Count - 1).Text, lines.Last())
        snap.Close()
        log.Close()
    End Sub

    <Fact> Public Sub IssuedCertificateIsStoredWithItsNumber()
        Dim log As frmLog = OpenLog("GX6K1001", "String063")
        Dim list As ListView = Ctl(Of ListView)(log, "lvwHistory")
        list.Items(0).Selected = True
        Dim count As String = "SELECT COUNT(*) FROM T_CERTIFICATE"
        Dim before As Integer = StationFixture.LogCount(count)
        Dim number As String = ""
        ' The certificate dialog, then the error box should no printer answer.
        Answer(Sub(f)
                   ' Runs inside the certificate dialog's modal loop; number is read only after
                   ' the click returns and the dialog is gone.
                   number = Ctl(Of Label)(f, "lblNumber_val").Text
                   Ctl(Of TextBox)(f, "txtLABO_NAME").Text = "Test laboratory"
                   Ctl(Of Button)(f, "btnOK").PerformClick()
               End Sub, "OK")
        Ctl(Of Button)(log, "btnCertificate").PerformClick()
        Assert.Equal(before + 1, StationFixture.LogCount(count))
        Dim dash As Integer = number.LastIndexOf("-")
        ' The number is split at its last dash: for "A-B-12", the prefix A-B must be in
        ' CERTIFICATE and 12 in C_NUMBER.
        Assert.Equal(1, StationFixture.LogCount("SELECT COUNT(*) FROM T_CERTIFICATE WHERE LABO_NAME = 'Test laboratory' AND CERTIFICATE = '" & number.Substring(0, dash) & "' AND C_NUMBER = " & CInt(number.Substring(dash + 1))))
        log.Close()
    End Sub

    <Fact> Public Sub SavedCylinderIsStoredAndWrittenToTheStationAndAnEmptyNameIsRefused()
        Standby()
        Dim refused As Boolean
        Answer(Sub(f)
                   Dim list As ListView = Ctl(Of ListView)(f, "lvwCylinder")
                   ' Picks cylinder 02 and clicks Edit, which opens the edit dialog that the next
                   ' step answers while this step is still running.
                   list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "02").Selected = True
                   Ctl(Of Button)(f, "btnEdit").PerformClick()
               End Sub,
               Sub(f)
                   Ctl(Of TextBox)(f, "txtName").Text = ""
                   Ctl(Of Button)(f, "btnOK").PerformClick()
                   ' A refused OK leaves DialogResult at None; an accepted one would set it and
                   ' close the dialog.
                   refused = (f.DialogResult = DialogResult.None)
                   Ctl(Of TextBox)(f, "txtName").Text = "TEST CYL"
                   Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvGas")
                   grid.Rows(0).Cells(0).Value = "CO"
                   grid.Rows(0).Cells(1).Value = "50"
                   grid.Rows(0).Cells(2).Value = "ppm"
                   ' The remaining steps answer, in order, the box after saving, the cylinder
                   ' list's OK and the Yes question that follows.
                   Ctl(Of Button)(f, "btnOK").PerformClick()
               End Sub, "OK",
               Sub(f) Ctl(Of Button)(f, "btnOK").PerformClick(), "Yes")
        Ctl(Of Button)(g_MainForm, "btnCylinders").PerformClick()
        Assert.True(refused, "a cylinder without a name was saved")
        ' Both rows are in the system database, hence its path as the second argument; list item
        ' 02 is CYLINDERNO 2.
        Assert.Equal(1, StationFixture.LogCount("SELECT COUNT(*) FROM T_CYLINDER WHERE CYLINDERNO = 2 AND NAME = 'TEST CYL'", g_SysDataLocation))
        Assert.Equal(1, StationFixture.LogCount("SELECT COUNT(*) FROM R_GAS WHERE CYLINDERNO = 2 AND SYMBOL = 'CO'", g_SysDataLocation))
        ' The station read of inlet 2 must return 0, and the data then held for that inlet must
        ' name CO, so the cylinder reached the station.
        Assert.Equal(0, CInt(Internal(g_Cradles(0), "InletRead", 2)))
        Assert.Equal("CO", Trim(Internal(g_Cradles(0), "InletData", 2).GI(0).Name))
    End Sub

    <Fact> Public Sub ChangedStationSettingIsWrittenToTheStationAndReadBack()
        Standby()
        Dim wanted As Integer
        Answer(Sub(f)
                   Dim nud As NumericUpDown = Ctl(Of NumericUpDown)(f, "nudBumpGas")
                   ' The value moves one step away from the Maximum, so it both changes and stays
                   ' in range: at a Maximum of 60 it becomes 59.
                   wanted = If(nud.Value < nud.Maximum, nud.Value + 1, nud.Value - 1)
                   nud.Value = wanted
                   Ctl(Of Button)(f, "btnUpdateBRAVANIA").PerformClick()
               End Sub)
        Ctl(Of Button)(g_MainForm, "btnBRAVANIA").PerformClick()
        ' The setting is read back from the station, which must return 0, and the cradle's
        ' property must then hold the new value.
        Assert.Equal(0, CInt(Internal(g_Cradles(0), "BumpTestGasTimeRead")))
        Assert.Equal(wanted, g_Cradles(0).BumpTestGasTime)
    End Sub

    <Fact> Public Sub StationSettingsFileExportsAndImportsBack()
        Standby()
        Dim file As String = NewFile(".bravania")
        Dim exported, imported As Decimal
        Dim datesBefore, datesAfter As Integer
        Answer(Sub(f)
                   Dim nud As NumericUpDown = Ctl(Of NumericUpDown)(f, "nudCalGas")
                   exported = nud.Value
                   datesBefore = Ctl(Of DataGridView)(f, "dgvDates").Rows.Count
                   Ctl(Of Button)(f, "btnExportBRAVANIAFile").PerformClick()
                   ' Moves the value one step off the Minimum so the import has a value to
                   ' restore; the later Save and Open steps answer the file dialogs this step
                   ' opens while it still runs.
                   nud.Value = If(exported = nud.Minimum, exported + 1, exported - 1)
                   Ctl(Of Button)(f, "btnImportBRAVANIAFile").PerformClick()
                   imported = nud.Value
                   datesAfter = Ctl(Of DataGridView)(f, "dgvDates").Rows.Count
                   ' Closing the settings dialog ends its modal loop, so the main window's click
                   ' returns.
                   f.Close()
               End Sub, file & "|Save", file & "|Open")
        Ctl(Of Button)(g_MainForm, "btnBRAVANIA").PerformClick()
        Assert.True(IO.File.Exists(file), "no settings file written")
        Assert.Equal(exported, imported)
        ' The imported dates take the place of those in the grid.
        Assert.Equal(datesBefore, datesAfter)
    End Sub
End Class

''' <summary>
''' Uses the BRAVANIA-5 fixture, where the station does not download at docking, so only the station
''' and its detectors are awaited.
''' </summary>
<Collection("Station5")>
Public Class StationMailTests
    Inherits DialogTests

    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As Station5Fixture)
        m_Station = station
    End Sub

    <Fact> Public Sub MailDialogRequiresTheServerDomainWhenMailIsSent()
        m_Station.WaitForStation()
        Dim refused, accepted As Boolean
        Answer(Sub(f)
                   Dim mail As Button = Ctl(Of Button)(f, "btnMail")
                   ' The Mail button's tab page is brought forward first, since PerformClick does
                   ' nothing for a button that cannot be selected, such as one on a hidden page.
                   CType(mail.Parent.Parent, TabControl).SelectedTab = CType(mail.Parent, TabPage)
                   mail.PerformClick()
                   f.Close()
               End Sub,
               Sub(f)
                   Ctl(Of CheckBox)(f, "chkSendMail").Checked = True
                   Ctl(Of TextBox)(f, "txtServerIP").Text = "127.0.0.1"
                   Ctl(Of TextBox)(f, "txtServerDomain").Text = ""
                   Ctl(Of TextBox)(f, "txtSendFrom").Text = "station@localhost"
                   Ctl(Of TextBox)(f, "txtSendTo").Text = "user@localhost"
                   Ctl(Of Button)(f, "btnOK").PerformClick()
                   ' With sending on and no server domain, DialogResult must stay None; once a
                   ' domain is filled in, OK closes the dialog with OK.
                   refused = (f.DialogResult = DialogResult.None)
                   Ctl(Of TextBox)(f, "txtServerDomain").Text = "localhost"
                   Ctl(Of Button)(f, "btnOK").PerformClick()
                   accepted = (f.DialogResult = DialogResult.OK)
               End Sub, "OK")
        Ctl(Of Button)(g_MainForm, "btnBRAVANIA").PerformClick()
        Assert.True(refused, "mail settings without a server domain were taken")
        Assert.True(accepted, "complete mail settings were refused")
    End Sub
End Class
