Imports DockingPC2

''' <summary>Detectors taken out, put back and switched off, as the main window's COM thread sees them.</summary>
<Collection("Station")>
Public Class PollingTests
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

    <Fact> Public Sub NoticesADetectorTakenOutAndDownloadsItWhenPutBack()
        m_Station.WaitForStandby()
        ' Taken out once the station reports the cradle under PC control again, as it does after the download.
        Assert.True(StationFixture.WaitFor(Function() g_Cradles(1).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol, 15), "cradle 2 not under PC control")
        m_Station.Control("undock 2")
        Assert.True(StationFixture.WaitFor(Function() g_Cradles(1).Device Is Nothing, 15), "the detector taken out is still listed")
        PutBack()
    End Sub

    <Fact> Public Sub PowerOffSwitchesTheDetectorOff()
        m_Station.WaitForStandby()
        ' What the Power off menu does once confirmed; the COM thread then sends RO,W.
        With g_Cradles(1)
            .CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
            .Control = BaseCradle.EnumControl.GoOff
            .Device.Control = BaseDevice.EnumControl.GoOff
        End With
        Assert.True(StationFixture.WaitFor(Function() g_Cradles(1).Device Is Nothing, 60), "the detector switched off is still listed")
        PutBack()
    End Sub

    ''' <summary>Docks cradle 2 again: the detector is listed and, the station downloading at docking, downloaded.</summary>
    Private Sub PutBack()
        m_Station.Control("dock 2")
        Assert.True(StationFixture.WaitFor(Function() g_MainForm.Status = frmMain.EnumStatus.DOWNLOAD, 30), "no download at docking")
        m_Station.WaitForStandby()
    End Sub
End Class
