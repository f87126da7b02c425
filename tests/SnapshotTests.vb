Imports DockingPC2

''' <summary>
''' Waits up to 180 seconds until the shared log database holds a PEAK leak check of GX6K1001 with
''' its gas values and a snapshot of it, joined to its log head, carrying C6H6 at 0.42; the LIKE
''' patterns match the serial however it is padded.
''' </summary>
<Collection("Station")>
Public Class SnapshotTests
    Private ReadOnly m_Station As StationFixture

    Public Sub New(ByVal station As StationFixture)
        m_Station = station
    End Sub

    <Fact> Public Sub DownloadStoresTheLeakCheckAndTheBenzeneRecord()
        m_Station.WaitForStation()
        Assert.True(StationFixture.WaitFor(Function() StationFixture.LogCount("SELECT COUNT(*) FROM LEAK WHERE SERIALNO LIKE 'GX6K1001%' AND MODE = 'PEAK' AND GAS1VAL = 3.6 AND GAS4VAL = 42") > 0 _
            AndAlso StationFixture.LogCount("SELECT COUNT(*) FROM SNAPSHOT s, LOG_HEAD h WHERE s.RELNO = h.SEQNO AND h.TYPES = 16 AND h.LUNCHBREAK = 4" _
                & " AND s.SERIALNO LIKE 'GX6K1001%' AND s.GAS5NAME = 'C6H6' AND s.GAS5VAL = 0.42") > 0, 180), "leak check or benzene record not stored")
    End Sub
End Class
