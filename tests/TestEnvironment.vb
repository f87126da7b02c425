Imports System.IO
Imports DockingPC2
Imports DockingPC2.General

''' <summary>
''' Sets the program's globals up as Sub Main does, over a folder of its own with fresh databases
''' made from the shipped scripts.
''' </summary>
Friend Module TestEnvironment
    Private m_Ready As Boolean

    Friend Sub Prepare()
        If m_Ready Then Return
        Dim dir As String = Path.Combine(Path.GetTempPath(), "DockingPC2Tests" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(Path.Combine(dir, "log"))
        Directory.CreateDirectory(Path.Combine(dir, "DB"))
        StartupDirectory = dir
        g_AppLog = New AppLog
        g_ClsAppMessage = New AppMessage()
        g_ClsOther = New Other
        g_ClsStringHandler = New StringHandler
        g_DefLogDataLocation = StartupDirectory & "\DB\Log.mdb"
        g_SysDataLocation = StartupDirectory & "\DB\System.mdb"
        Dim scripts As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DB")
        OleDbCon.CreateDatabase(g_DefLogDataLocation, Path.Combine(scripts, "Log.sql"))
        OleDbCon.CreateDatabase(g_SysDataLocation, Path.Combine(scripts, "System.sql"))
        g_Setting = New Setting(StartupDirectory & "\Setting.ini")
        Assert.Equal(0, g_Setting.ReadSetting())
        g_Cradles = New Cradles
        m_Ready = True
    End Sub
End Module
