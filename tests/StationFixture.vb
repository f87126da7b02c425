Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DockingPC2

''' <summary>
''' Runs the docking-station simulator (stubs/station.sh) on a pty of its own and the main window
''' over it, as the start command does; the program finds the station through its own COM thread.
''' </summary>
Public Class StationFixture
    Implements IDisposable

    Private m_Station As Process
    Public ReadOnly Port As String
    ''' <summary>The simulator's network address, one of its own so that runs side by side keep apart.</summary>
    Public ReadOnly IP As String = "127.0.1." & (Process.GetCurrentProcess().Id Mod 250 + 2)
    ''' <summary>Interval logs of GX6K1001 and GX6K1002 stored before this station ran (the database is shared).</summary>
    Private ReadOnly m_LogsBefore As Integer()

    Public Sub New()
        Me.New("6000", True)
    End Sub

    ''' <summary>A BRAVANIA-6000 ("6000") or BRAVANIA-5 ("5") station with three cradles.</summary>
    Protected Sub New(ByVal kind As String, ByVal downloadAtDocking As Boolean)
        TestEnvironment.Prepare()
        Port = "/tmp/dpc2test-" & Process.GetCurrentProcess().Id & "-" & kind
        g_Cradles = New Cradles
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."))
        Dim info As New ProcessStartInfo("bash", "stubs/station.sh " & kind & " 3")
        info.WorkingDirectory = root
        info.UseShellExecute = False
        info.EnvironmentVariables("BRAVANIA_PORT") = Port
        info.EnvironmentVariables("BRAVANIA_IP") = IP
        ' The port is named COM3, a link in the folder the program (here the runner) runs in.
        info.EnvironmentVariables("BRAVANIA_COMDIR") = Environment.CurrentDirectory
        m_Station = Process.Start(info)
        Assert.True(WaitFor(Function() File.Exists(Port), 30), "the simulator did not start")
        ' The station downloads each detector that docks (its "download at docking" setting).
        If downloadAtDocking Then Control("set DF 1")
        m_LogsBefore = {LogCount(IntervalLogs("GX6K1001")), LogCount(IntervalLogs("GX6K1002"))}
        Thread.Sleep(2000)
        If g_MainForm IsNot Nothing Then g_MainForm.Dispose()
        g_MainForm = New frmMain
        ' A start-up notice (cylinders about to expire) is answered with OK, as the user does.
        AnsweringDialogs(AddressOf g_MainForm.Show)
    End Sub

    ''' <summary>Runs a step while each modal dialog it opens is answered with OK, as the user does (the password dialog: user, no password).</summary>
    Friend Shared Sub AnsweringDialogs(ByVal act As Action)
        Dim done As New ManualResetEvent(False)
        Dim answer As New Thread(Sub()
                                     Do Until done.WaitOne(300)
                                         For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                             If f.Modal Then f.BeginInvoke(Sub() f.DialogResult = DialogResult.OK)
                                         Next
                                     Loop
                                 End Sub)
        answer.Start()
        act()
        done.Set()
        answer.Join()
    End Sub

    ''' <summary>Pumps the window's messages until the condition holds or the time is up.</summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(50)
        Loop While Now < limit
        Return False
    End Function

    ''' <summary>Sends a line to the simulator's control input (dock n, undock n, set ...).</summary>
    Public Sub Control(ByVal line As String)
        File.AppendAllText(Port & "-station.ctl", line & vbLf)
    End Sub

    Public Function DockedCount() As Integer
        Dim n As Integer = 0
        For Each c As BaseCradle In g_Cradles
            If c.Device IsNot Nothing Then n += 1
        Next
        Return n
    End Function

    ''' <summary>Waits until the program has registered the three cradles and the two docked detectors.</summary>
    Public Sub WaitForStation()
        Assert.True(WaitFor(Function() g_Cradles.Count = 3 AndAlso DockedCount() = 2, 300), "station or detectors not found")
    End Sub

    Private Shared Function IntervalLogs(ByVal serial As String) As String
        Return "SELECT COUNT(*) FROM LOG_HEAD WHERE TYPES = 1 AND SERIALNO LIKE '" & serial & "%'"
    End Function

    ''' <summary>Waits until both detectors are downloaded by this station and the main window is back in standby.</summary>
    Public Sub WaitForStandby()
        WaitForStation()
        Assert.True(WaitFor(Function() LogCount(IntervalLogs("GX6K1001")) > m_LogsBefore(0) _
            AndAlso LogCount(IntervalLogs("GX6K1002")) > m_LogsBefore(1) _
            AndAlso g_MainForm.Status = frmMain.EnumStatus.STANDBY, 240), "downloads did not end: " & g_MainForm.Status.ToString())
    End Sub

    ''' <summary>Starts a station job as the automatic processing does: every docked detector, no dialogs.</summary>
    Public Sub StartJob(ByVal name As String)
        GetType(frmMain).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(g_MainForm, New Object() {CInt(BaseCradle.EnumBRAVANIAStatus.Standby)})
    End Sub

    ''' <summary>A number read from the log database (or the one named).</summary>
    Public Shared Function LogCount(ByVal sql As String, Optional ByVal database As String = Nothing) As Integer
        Dim con As New General.OleDbCon(If(database, g_Setting.DataLocation), "", 1000, 10)
        Try
            Return CInt(con.SelectSqlScalar(sql))
        Finally
            con.Disconnect()
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The COM thread is ended as the main window's closing ends it.
        Dim comThread As Thread = CType(GetType(frmMain).GetField("m_COMCheckThread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(g_MainForm), Thread)
        comThread.Abort()
        ' It may be waiting on an Invoke of the window, so the window's messages are pumped meanwhile.
        WaitFor(Function() comThread.Join(50), 10)
        If Not m_Station.HasExited Then
            Process.Start("kill", "-TERM " & m_Station.Id).WaitForExit()
            m_Station.WaitForExit(10000)
        End If
    End Sub
End Class

Public Class Station5Fixture
    Inherits StationFixture

    Public Sub New()
        MyBase.New("5", False)
    End Sub
End Class

<CollectionDefinition("Station5")>
Public Class Station5Collection
    Implements ICollectionFixture(Of Station5Fixture)
End Class

<CollectionDefinition("Station")>
Public Class StationCollection
    Implements ICollectionFixture(Of StationFixture)
End Class
