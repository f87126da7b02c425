Imports System.Windows.Forms
Imports DockingPC2

''' <summary>
''' Each test gets a new instance, so the constructor prepares the shared globals before every test.
''' The class has no Collection attribute and so uses no StationFixture. Each test inserts its own
''' rows and deletes them again in its Finally block.
''' </summary>
Public Class ResultsWindowTests
    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    <Fact> Public Sub ListsTheFailedGasesOfTheLatestBumpTestByName()
        Dim con As New General.OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        ' A later run than any the station tests store; two of its three sensors failed.
        con.ExecuteSql("INSERT INTO BUMP (CRADLE, SERIALNO, USERID, DATE_PC, PROCESS_ERR, GAS1NAME, GAS1FULL, GAS1POINT, GAS1UNIT, GAS1JUDGE, " &
                       "GAS2NAME, GAS2FULL, GAS2POINT, GAS2UNIT, GAS2JUDGE, GAS3NAME, GAS3FULL, GAS3POINT, GAS3UNIT, GAS3JUDGE) " &
                       "VALUES (?, ?, ?, ?, 0, ?, 25, 1, ?, 1, ?, 50, 0, ?, 2, ?, 50, 0, ?, 1)",
                       "1", "GX6K9001", "USER-09", #12/1/2098 10:00:00 AM#, "H2S", "ppm", "CH4", "%LEL", "CO", "ppm")
        Try
            Dim frm As New frmStatus
            ' The list is filled from the database by RefreshResult. It is expected to hold a
            ' single row, the latest bump test, which the late date of the inserted record makes
            ' this one.
            frm.RefreshResult(0)
            ' Controls.Find with True also searches nested containers. The (0) takes the first
            ' match and throws if no control of that name exists.
            Dim lvw As ListView = CType(frm.Controls.Find("lvwBump", True)(0), ListView)
            Assert.Equal(1, lvw.Items.Count)
            ' The row lists only gases whose JUDGE is 1, so the CH4 gas judged 2 is left out. Each
            ' gas shows its full value with POINT decimals and its unit: H2S is 25 with one
            ' decimal, giving 25.0ppm, and CO is 50 with none, giving 50ppm.
            Assert.Equal("H2S(25.0ppm), CO(50ppm)", lvw.Items(0).SubItems(3).Text)
            frm.Dispose()
        Finally
            ' The delete is keyed on the serial number, so the inserted row goes even when an
            ' assertion fails.
            con.ExecuteSql("DELETE FROM BUMP WHERE SERIALNO = ?", "GX6K9001")
            con.Disconnect()
        End Try
    End Sub

    <Fact> Public Sub ItsRowOpensTheLogOnThatRecord()
        Dim con As New General.OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        ' A failed bump test as the station stores it: padded serial number, its log head of type 3.
        Dim serial As String = "GX6K9001".PadRight(20)
        ' The log head and the bump row share SEQNO 9001 and the same padded serial number, which
        ' ties the row to this log head. The log head's time is an hour earlier than the bump
        ' row's.
        con.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, SERIALNO, TYPES, MODEL, DATES) VALUES (9001, ?, 3, 'GX-6000', ?)", serial, #12/1/2098 9:00:00 AM#)
        con.ExecuteSql("INSERT INTO BUMP (SEQNO, RELNO, CRADLE, SERIALNO, USERID, STATIONID, DATES, DATE_PC, PROCESS_ERR, GAS1NAME, GAS1FULL, GAS1POINT, GAS1UNIT, GAS1JUDGE) " &
                       "VALUES (9001, 9001, ?, ?, ?, ?, ?, ?, 0, ?, 25, 1, ?, 1)", "DS6K00000001", serial, "USER-09", "STATION-09", #12/1/2098 10:00:00 AM#, #12/1/2098 10:00:00 AM#, "H2S", "ppm")
        Try
            ' The log window is looked for among the main window's owned forms, so a live main
            ' window is needed; a disposed one left by an earlier test is replaced.
            If g_MainForm Is Nothing OrElse g_MainForm.IsDisposed Then g_MainForm = New frmMain
            Dim frm As New frmStatus
            frm.RefreshResult(0)
            Dim lvw As ListView = CType(frm.Controls.Find("lvwBump", True)(0), ListView)
            ' The list keeps a selection once it has its window, as on the shown results window.
            Assert.NotEqual(IntPtr.Zero, lvw.Handle)
            lvw.Items(0).Selected = True
            ' An error box is answered, so that a fault fails the test rather than waiting.
            StationFixture.AnsweringDialogs(Sub() GetType(ListView).GetMethod("OnItemActivate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lvw, {EventArgs.Empty}))
            ' The activation opened a log window owned by the main window; First throws if none
            ' was opened.
            Dim log As frmLog = g_MainForm.OwnedForms.OfType(Of frmLog).First()
            ' The history tree has moved to the year/month node under its root, the month of the
            ' record.
            Assert.Equal(g_ClsAppMessage.GetMessage("String064") & "\2098/12", CType(log.Controls.Find("tvwHistory", True)(0), TreeView).SelectedNode.FullPath)
            ' A bump test row shows its record in the header and then gives up its selection, as a click on it does.
            Assert.Equal(serial, log.Controls.Find("txtSerialNo", True)(0).Text)
            ' CDate parses the shown text, so the check holds whatever the display format. The
            ' expected time is the bump row's, not the log head's.
            Assert.Equal(#12/1/2098 10:00:00 AM#, CDate(log.Controls.Find("txtDateTime", True)(0).Text))
            log.Close()
            frm.Dispose()
        Finally
            ' The bump row and its log head are both removed by their shared SEQNO.
            con.ExecuteSql("DELETE FROM BUMP WHERE SEQNO = 9001")
            con.ExecuteSql("DELETE FROM LOG_HEAD WHERE SEQNO = 9001")
            con.Disconnect()
        End Try
    End Sub
End Class

''' <summary>
''' The Station collection shares one StationFixture with the other station tests. This test reads
''' an interval log (type 1) that the station has already stored for the serial number.
''' </summary>
<Collection("Station")>
Public Class TrendTests
    Private ReadOnly m_Station As StationFixture
    ''' <summary>
    ''' Counts the message boxes closed by the timer; the zoom test expects none.
    ''' </summary>
    Private m_Boxes As Integer

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

    ''' <summary>Closes any message box the program opens meanwhile, counting them.</summary>
    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        ' ToList copies the open forms first, because closing one during the loop would change
        ' Application.OpenForms.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' A message box is recognised by its type name.
            If f.GetType().Name.Contains("MessageBox") Then m_Boxes += 1 : f.Close()
        Next
    End Sub

    ''' <summary>
    ''' Calls a protected mouse handler of the control by name with a left-button event at x, y. The
    ''' control then reacts as to a real mouse without the cursor moving.
    ''' </summary>
    Private Shared Sub Mouse(ByVal ctl As Control, ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(ctl, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    <Fact> Public Sub ZoomsTheTrendGraphOnTheDraggedBox()
        m_Station.WaitForStandby()
        Dim con As New General.OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        ' The trailing % matches the serial number whether or not it is stored padded.
        Dim rs As System.Data.Common.DbDataReader = con.SelectSql("SELECT NAMES, SERIALNO FROM LOG_HEAD WHERE TYPES = 1 AND SERIALNO LIKE ?", "GX6K1001%")
        ' Fails unless the station has already stored an interval log for that serial number.
        Assert.True(rs.Read())
        ' Opened as the log window opens an interval trend.
        Dim frm As New frmTrend
        ' The log properties and the serial text box are set before Show, because the form reads
        ' them when it loads.
        frm.LogSamID = rs.GetValue(0)
        frm.LogSerialNo = rs.GetValue(1)
        frm.LogModel = "GX-6000"
        frm.LogType = 0
        frm.Controls.Find("txtSerialNo", True)(0).Text = rs.GetValue(1)
        rs.Close()
        con.Disconnect()
        ' A Windows Forms timer ticks on this thread's message loop, including that of a modal
        ' box. So every 200 ms, during DoEvents or while a box blocks, CloseMessageBoxes closes
        ' it.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, AddressOf CloseMessageBoxes
        timer.Start()
        Try
            frm.Show()
            Application.DoEvents()
            Dim pic As Control = frm.Controls.Find("picLogGraph", True)(0)
            ' The picture's right edge must lie within the panel's client width, so the whole
            ' graph is visible before dragging.
            Assert.InRange(pic.Right, 0, frm.Controls.Find("pnlGraph", True)(0).ClientSize.Width)
            ' The private m_Graph field gives the margins and axis ranges the drag and the check
            ' need.
            Dim graph As General.Graph = CType(GetType(frmTrend).GetField("m_Graph", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), General.Graph)
            ' The drag runs from 10 pixels inside the left margin to 10 inside the right one. With
            ' margins of 50 and a 600-pixel picture, x runs from 60 to 540.
            Dim x1 As Integer = graph.MarginLeft + 10, x2 As Integer = pic.Width - graph.MarginRight - 10
            Mouse(pic, "OnMouseDown", x1, graph.MarginTop + 10)
            ' The box goes from near the plot's top to near its bottom, moving in 20-pixel steps
            ' as a dragging mouse would.
            For x As Integer = x1 To x2 Step 20
                Mouse(pic, "OnMouseMove", x, pic.Height - graph.MarginBottom - 10)
            Next
            Mouse(pic, "OnMouseUp", x2, pic.Height - graph.MarginBottom - 10)
            Application.DoEvents()
            Assert.Equal(0, m_Boxes)
            ' Zoomed means the shown X range is strictly narrower than the default at both ends.
            Assert.True(graph.MinX > graph.DefMinX AndAlso graph.MaxX < graph.DefMaxX, "the graph was not zoomed: " & graph.MinX & ".." & graph.MaxX)
        Finally
            ' The timer is stopped in Finally, so it closes no boxes during later tests.
            timer.Stop()
            frm.Close()
        End Try
    End Sub
End Class

''' <summary>The cancels run on a station and main window of their own, apart from the other station jobs.</summary>
<CollectionDefinition("Cancel")>
Public Class CancelCollection
    Implements ICollectionFixture(Of StationFixture)
End Class

''' <summary>
''' The Cancel collection gives these tests a StationFixture of their own.
''' </summary>
<Collection("Cancel")>
Public Class CancelTests
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

    ''' <summary>
    ''' Runs once for each InlineData: the job started, the status expected while it runs, and the
    ''' job name written in the log line.
    ''' </summary>
    <Theory>
    <InlineData("StartBump", frmMain.EnumStatus.BUMP, "Bump Test")>
    <InlineData("StartCalibration", frmMain.EnumStatus.CALIBRATION, "Calibration")>
    Public Sub LogsWhichJobWasCancelled(ByVal job As String, ByVal running As frmMain.EnumStatus, ByVal name As String)
        m_Station.WaitForStandby()
        Dim lst As ListBox = CType(g_MainForm.Controls.Find("lstLog", True)(0), ListBox)
        ' The log list is cleared first, so the cancel line found belongs to this run.
        lst.Items.Clear()
        m_Station.StartJob(job)
        Assert.True(StationFixture.WaitFor(Function() g_MainForm.Status = running, 60), job & " did not start")
        ' Ctrl+Shift+Q cancels the running job.
        GetType(frmMain).GetMethod("frmMain_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(g_MainForm, New Object() {g_MainForm, New KeyEventArgs(Keys.Control Or Keys.Shift Or Keys.Q)})
        ' For the bump case, waits up to 30 for a line ending in " Bump Test was cancelled."
        Assert.True(StationFixture.WaitFor(Function() lst.Items.Cast(Of Object)().Any(Function(i) i.ToString().EndsWith(" " & name & " was cancelled.")), 30), "no cancel line for " & name)
    End Sub
End Class
