Imports System.Reflection
Imports System.Windows.Forms
Imports DockingPC2

''' <summary>
''' Drives the main window over the BRAVANIA-6000 simulator and checks the results in the shared log
''' database, polling through StationFixture.WaitFor. Each test first waits for the station and its
''' two docked detectors, and the job tests also wait for both downloads and standby. Counts are
''' taken before a job and compared after it, because earlier tests and runs leave rows behind.
''' Private members of the program are reached by reflection.
''' </summary>
<Collection("Station")>
Public Class StationTests
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

    <Fact> Public Sub FindsTheStationAndListsTheDockedDetectors()
        m_Station.WaitForStation()
        Assert.Equal("BRAVANIA-6000", g_Cradles(0).Model)
        Assert.IsType(Of GX6000)(g_Cradles(0).Device)
        Assert.Equal("GX6K1001", Trim(g_Cradles(0).Device.SerialNo))
    End Sub

    <Fact> Public Sub DownloadsTheLogsOfADockedDetectorIntoTheDatabase()
        m_Station.WaitForStation()
        Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount("SELECT COUNT(*) FROM LOG_HEAD WHERE SERIALNO LIKE 'GX6K1001%' AND TYPES = 1") > 0, 180), "no interval log downloaded")

        ' An interval log's trailer whose average, maximum and minimum carry the FF FF limit code.
        Dim dev As New GX6000
        ' 41 bytes filled with one filler value, so only the positions set below carry meaning to
        ' SetTrailer.
        Dim trailer(40) As Byte
        For i As Integer = 0 To 40
            trailer(i) = &HDD
        Next
        trailer(4) = Asc(" ")
        For Each i As Integer In {5, 6, 7, 8, 15, 16}
            trailer(i) = &HFF
        Next
        trailer(23) = 0
        trailer(24) = Asc("f")
        dev.SetTrailer(trailer, 0, Nothing)
        ' Reads element 0 of the private GasLists array; its Avr, Max and Min fields must equal
        ' -101.0 as a Single, since a boxed Single compares equal only to a Single.
        Dim gas As Object = CType(GetType(GX6000).GetField("GasLists", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dev), Array).GetValue(0)
        For Each limit As String In {"Avr", "Max", "Min"}
            Assert.Equal(-101.0F, gas.GetType().GetField(limit).GetValue(gas))
        Next

        ' A history file that cannot be read, outside a transaction of the caller's, leaves none open.
        Dim con As New General.OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        ' A missing history file makes the private read return -9; the BeginTrans and
        ' RollbackTrans that follow are the check that the read left this connection free to open
        ' a transaction.
        Assert.Equal(-9, GetType(GX6000).GetMethod("CalibrationHistoryFileRead", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dev, New Object() {"", #12/31/1899#, #12/31/1899#, con, "/nonexistent/CAL.HST", False}))
        con.BeginTrans()
        con.RollbackTrans()
        con.Disconnect()
    End Sub

    <Theory>
    <InlineData("StartCalibration", "CHISTORY")>
    <InlineData("StartBump", "BUMP")>
    <InlineData("StartAlarmCheck", "ALARM_CHECK")>
    Public Sub RunsAStationJobToItsResultsInTheDatabase(ByVal job As String, ByVal table As String)
        m_Station.WaitForStandby()
        Dim sql As String = "SELECT COUNT(*) FROM " & table & " WHERE SERIALNO LIKE 'GX6K1002%'"
        ' Rows from earlier runs stay in the shared database, so the job must raise this count,
        ' not merely make it nonzero.
        Dim before As Integer = StationFixture.LogCount(sql)
        m_Station.StartJob(job)
        Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount(sql) > before, 120), job & " stored no result")
        ' A result row can be stored before the job is over, so the return to standby is awaited
        ' on its own.
        Assert.True(StationFixture.WaitFor(Function() g_MainForm.Status = frmMain.EnumStatus.STANDBY, 60), job & " did not end")
    End Sub

    <Fact> Public Sub ReadsTheStationOverTheNetworkUnderItsSerialAndTheDetectors()
        Assert.Equal(PingBravaniaStatus.IsBravania, PingBRAVANIA(m_Station.IP))
        ' The station holds the results of a run; they are read as frmNetwork reads a registered station.
        m_Station.WaitForStandby()
        Dim bumps As Integer = StationFixture.LogCount("SELECT COUNT(*) FROM BUMP")
        m_Station.StartJob("StartBump")
        Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount("SELECT COUNT(*) FROM BUMP") > bumps AndAlso g_MainForm.Status = frmMain.EnumStatus.STANDBY, 180), "no bump test")
        Dim ini As New IniFile
        ' Registers one remote station named Station at the simulator's own address, with a tab
        ' between name and address.
        ini.WriteValueToIniFile("Remote", "Count", "1", g_Setting.IniFileName)
        ini.WriteValueToIniFile("Remote", "1", "Station" & vbTab & m_Station.IP, g_Setting.IniFileName)
        Dim frm As New frmNetwork
        frm.Show()
        ' The read goes through the form's own controls: the first listed station is selected,
        ' chkTest is checked, then Read is clicked.
        CType(frm.Controls.Find("lvwStation", True)(0), ListView).Items(0).Selected = True
        CType(frm.Controls.Find("chkTest", True)(0), CheckBox).Checked = True
        CType(frm.Controls.Find("btnRead", True)(0), Button).PerformClick()
        ' Two rows are expected, one for each detector that WaitForStation found docked, each
        ' under a serial that also heads a downloaded log.
        frm.Close()
        ' Stored under the station's full serial, each detector under the serial its downloads carry.
        Assert.Equal(2, StationFixture.LogCount("SELECT COUNT(*) FROM USB WHERE SERIALSM = 'DS6K0000001' AND SERIALNO IN (SELECT SERIALNO FROM LOG_HEAD)"))
    End Sub

    <Fact> Public Sub F12CompactsTheLogDatabaseAndKeepsItsRecords()
        m_Station.WaitForStandby()
        Dim sql As String = "SELECT COUNT(*) FROM LOG_HEAD"
        Dim before As Integer = StationFixture.LogCount(sql)
        GetType(frmMain).GetMethod("frmMain_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(g_MainForm, New Object() {g_MainForm, New KeyEventArgs(Keys.F12)})
        ' Compacting leaves the former database beside the new one with .old appended, and the
        ' count of log heads stays the same.
        Assert.True(IO.File.Exists(g_Setting.DataLocation & ".old"))
        Assert.Equal(before, StationFixture.LogCount(sql))
    End Sub
End Class
