Imports System.IO
Imports DockingPC2

Public Class LogImportTests
    Public Sub New()
        ' Runs before each test, since xUnit builds a new instance for every one.
        TestEnvironment.Prepare()
    End Sub

    ''' <summary>The four unused gas columns of a GX-6000 line.</summary>
    Private Shared Function Filler(ByVal mark As String) As String
        ' For example, Filler("*") gives tab * tab * tab * tab *. Added after two real values, it
        ' makes six columns, matching the six names on the GAS NAME line.
        Return vbTab & mark & vbTab & mark & vbTab & mark & vbTab & mark
    End Function

    ''' <summary>A log file as the station exports it: one calibration of a GX-6000 (six gas columns).</summary>
    Private Shared ReadOnly ExportedLog As String =
        "MODEL        :" & vbTab & "GX-6000" & vbCrLf &
        "SERIAL NO    :" & vbTab & "GX6K7001" & vbCrLf &
        "STATION ID   :" & vbTab & "DS6K00000007" & vbCrLf &
        "USER ID      :" & vbTab & "USER-07" & vbCrLf &
        "DATE TIME    :" & vbTab & "2026/11/20" & vbTab & "09:30:00" & vbCrLf &
        "ITEM         :" & vbTab & "CALIBRATION" & vbCrLf &
        "GAS NAME     :" & vbTab & "H2S" & vbTab & "O2" & vbTab & "---" & vbTab & "---" & vbTab & "---" & vbTab & "---" & vbCrLf &
        "TEST GAS     :" & vbTab & "25.0" & vbTab & "12.0" & Filler("*****") & vbCrLf &
        "BEFORE CAL   :" & vbTab & "22.0" & vbTab & "11.8" & Filler("*****") & vbCrLf &
        "AFTER CAL    :" & vbTab & "25.0" & vbTab & "12.0" & Filler("*****") & vbCrLf &
        "PASS/FAIL?   :" & vbTab & "PASS" & vbTab & "PASS" & Filler("****") & vbCrLf &
        "SENSOR LIFE  :" & vbTab & "****" & vbTab & "****" & Filler("****") & vbCrLf & vbCrLf

    <Fact> Public Sub ImportsAnExportedLogFileWithTheStationSerialFromItsName()
        Dim folder As String = Path.Combine(StartupDirectory, "usb") & "/"
        Directory.CreateDirectory(folder)
        ' The station serial in the file name, DS6K0000007, differs from the log's STATION ID
        ' line, DS6K00000007. The SERIALSM check below expects the name's value.
        File.WriteAllText(folder & "BRVLOG_DS6K0000007_01.txt", ExportedLog)

        ReadLog(folder, "BRVLOG_DS6K0000007_01.txt")

        Dim con As New General.OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Dim rs As System.Data.Common.DbDataReader = con.SelectSql("SELECT ITEM, GASNAME1, SERIALSM FROM USB WHERE SERIALNO LIKE 'GX6K7001%'")
            Assert.True(rs.Read())
            Assert.Equal("CALIBRATION", Trim(rs.GetValue(0)))
            Assert.Equal("H2S", Trim(rs.GetValue(1)))
            Assert.Equal("DS6K0000007", Trim(rs.GetValue(2)))
            ' A second Read that returns False proves the import stored exactly one row for this
            ' serial.
            Assert.False(rs.Read())
            rs.Close()
        Finally
            ' Disconnecting in Finally closes the connection even when an assertion fails.
            con.Disconnect()
        End Try
    End Sub
End Class
