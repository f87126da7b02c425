Imports DockingPC2

''' <summary>
''' Checks that, over the BRAVANIA-5 simulator, cradle 0 reports that model and a docked CX5 with
''' trimmed serial CX5S1001, and that each of the three cradles becomes a CradleCX5.
''' </summary>
<Collection("Station5")>
Public Class Station5Tests
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As Station5Fixture)
        m_Station = station
    End Sub

    <Fact> Public Sub FindsABravania5StationWithItsCx5Detectors()
        m_Station.WaitForStation()
        Assert.Equal("BRAVANIA-5", g_Cradles(0).Model)
        For i As Integer = 0 To 2
            Assert.IsType(Of CradleCX5)(g_Cradles(i))
        Next
        Assert.IsType(Of CX5)(g_Cradles(0).Device)
        Assert.Equal("CX5S1001", Trim(g_Cradles(0).Device.SerialNo))
    End Sub
End Class
