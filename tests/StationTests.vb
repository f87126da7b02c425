Imports System.Windows.Forms
Imports DockingPC2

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
    End Sub

    <Theory>
    <InlineData("StartCalibration", "CHISTORY")>
    <InlineData("StartBump", "BUMP")>
    <InlineData("StartAlarmCheck", "ALARM_CHECK")>
    Public Sub RunsAStationJobToItsResultsInTheDatabase(ByVal job As String, ByVal table As String)
        m_Station.WaitForStandby()
        Dim sql As String = "SELECT COUNT(*) FROM " & table & " WHERE SERIALNO LIKE 'GX6K1002%'"
        Dim before As Integer = StationFixture.LogCount(sql)
        m_Station.StartJob(job)
        Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount(sql) > before, 120), job & " stored no result")
        Assert.True(StationFixture.WaitFor(Function() g_MainForm.Status = frmMain.EnumStatus.STANDBY, 60), job & " did not end")
    End Sub

    <Fact> Public Sub AnswersTheNetworkPingAsADockingStation()
        Assert.Equal(PingBravaniaStatus.IsBravania, PingBRAVANIA("127.0.0.1"))
    End Sub

    <Fact> Public Sub F12CompactsTheLogDatabaseAndKeepsItsRecords()
        m_Station.WaitForStandby()
        Dim sql As String = "SELECT COUNT(*) FROM LOG_HEAD"
        Dim before As Integer = StationFixture.LogCount(sql)
        GetType(frmMain).GetMethod("frmMain_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(g_MainForm, New Object() {g_MainForm, New KeyEventArgs(Keys.F12)})
        Assert.True(IO.File.Exists(g_Setting.DataLocation & ".old"))
        Assert.Equal(before, StationFixture.LogCount(sql))
    End Sub
End Class
