Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports DockingPC2

Public Class SlipTests
    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    <Fact> Public Sub AFirstStartLoadsTheCylinderListAndNoticesOfTheFilesItMakes()
        Dim folder As String = Path.Combine(StartupDirectory, "first")
        Directory.CreateDirectory(folder)
        ' A separate folder, so deleting its files leaves the main settings untouched.
        Dim first As New Setting(folder & "\Setting.ini")
        ' First without any settings file, then with Setting.ini but without CylinderList.ini.
        For Each missing As String In {"Setting.ini", "CylinderList.ini"}
            File.Delete(Path.Combine(folder, missing))
            Dim con As New General.OleDbCon(g_SysDataLocation, "", 1000, 10)
            ' Rows with a negative CYLINDERNO are those loaded from the cylinder list. They are
            ' removed before each round, so the count shows they were loaded again.
            con.ExecuteSql("DELETE FROM M_CYLINDER WHERE CYLINDERNO < 0")
            con.Disconnect()
            ' Set to 3 so that a value of 10 after reading shows the first start set the global
            ' notice period.
            g_Setting.CylinderWillExpireNotice = 3

            Assert.Equal(0, first.ReadSetting())
            ' At least 8 listed cylinders must be loaded; the message names the file that was
            ' missing.
            Assert.True(StationFixture.LogCount("SELECT COUNT(*) FROM M_CYLINDER WHERE CYLINDERNO < 0", g_SysDataLocation) >= 8, missing)
            Assert.Equal(10, CInt(g_Setting.CylinderWillExpireNotice))
        Next
    End Sub

    <Fact> Public Sub ImportsEveryRecordOfACx5LogFileWithShortSerials()
        ' Each record is a block of tab-separated lines ending in a blank line. Two calibration
        ' records with short serial numbers come first.
        Dim log As String = ""
        For Each serial As String In {"CX5S7001", "CX5S7002"}
            log &= "MODEL        :" & vbTab & "CX-5" & vbCrLf &
                "SERIAL NO    :" & vbTab & serial & vbCrLf &
                "STATION ID   :" & vbTab & "DS0500000007" & vbCrLf &
                "USER ID      :" & vbTab & "USER-07" & vbCrLf &
                "DATE TIME    :" & vbTab & "2026/11/21" & vbTab & "10:00:00" & vbCrLf &
                "ITEM         :" & vbTab & "CALIBRATION" & vbCrLf &
                "GAS NAME     :" & vbTab & "O2" & vbTab & "H2S" & vbTab & "CO" & vbCrLf &
                "TEST GAS     :" & vbTab & "12.0" & vbTab & "25.0" & vbTab & "50" & vbCrLf &
                "BEFORE CAL   :" & vbTab & "11.8" & vbTab & "22.0" & vbTab & "47" & vbCrLf &
                "AFTER CAL    :" & vbTab & "12.0" & vbTab & "25.0" & vbTab & "50" & vbCrLf &
                "PASS/FAIL?   :" & vbTab & "PASS" & vbTab & "PASS" & vbTab & "PASS" & vbCrLf &
                "SENSOR LIFE  :" & vbTab & "****" & vbTab & "****" & vbTab & "****" & vbCrLf & vbCrLf
        Next
        ' An alarm check of two gases keeps each gas's sensor life.
        log &= "MODEL        :" & vbTab & "CX-5" & vbCrLf & "SERIAL NO    :" & vbTab & "CX5A7003" & vbCrLf &
            "DATE TIME    :" & vbTab & "2026/11/22" & vbTab & "10:00:00" & vbCrLf & "ITEM         :" & vbTab & "ALARM CHECK" & vbCrLf &
            "TEST TYPE    :" & vbTab & "O2" & vbTab & "H2S" & vbCrLf & "TEST RESULT  :" & vbTab & "ALARM" & vbTab & "ALARM" & vbCrLf &
            "PASS/FAIL?   :" & vbTab & "PASS" & vbTab & "PASS" & vbCrLf & "SENSOR LIFE  :" & vbTab & "80" & vbTab & "90" & vbCrLf & vbCrLf
        Dim folder As String = Path.Combine(StartupDirectory, "usb") & "/"
        Directory.CreateDirectory(folder)
        ' The file name follows the station's log naming, and ReadLog is given the folder and the
        ' name apart.
        File.WriteAllText(folder & "BRVLOG_DS050000007_01.txt", log)

        ReadLog(folder, "BRVLOG_DS050000007_01.txt")

        Assert.Equal(2, StationFixture.LogCount("SELECT COUNT(*) FROM USB WHERE SERIALNO LIKE 'CX5S700%'"))
        ' The two gases' sensor lives land in SENSOR_LIFE2 and SENSOR_LIFE3.
        Assert.Equal(1, StationFixture.LogCount("SELECT COUNT(*) FROM USB WHERE SERIALNO LIKE 'CX5A7003%' AND SENSOR_LIFE2 = '80' AND SENSOR_LIFE3 = '90'"))
    End Sub

    <Fact> Public Sub TheCertificatePrintsAShortUnitWithoutItsBracket()
        Dim header As New LogHeader
        Dim sensors As ListView = CType(header.Controls.Find("lvwSensor", True)(0), ListView)
        ' The columns and rows of an imported log as the log viewer lays them out.
        For Each column As String In {"Gas Name", "CO(ppm)", "O2(%)", "---", "---", "---", "---"}
            sensors.Columns.Add(column)
        Next
        ' Each row is padded with four --- cells, so it has seven cells like the columns.
        For Each row As String In {"Test Gas,50,12.0", "Before Cal,47,11.8", "After Cal,50,12.0", "Pass/Fail?,PASS,PASS"}
            sensors.Items.Add(New ListViewItem((row & ",---,---,---,---").Split(","c)))
        Next
        header.BravaniaUsb = -1
        Dim certificate As New frmCertificate
        ' The certificate is put into the private field, so SDMdata writes its labels.
        GetType(LogHeader).GetField("m_frmCertificate", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(header, certificate)

        GetType(LogHeader).GetMethod("SDMdata", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(header, Nothing)

        ' The unit comes from inside the brackets of the column title and follows the value after
        ' a space. The CO(ppm) column with a test gas of 50 gives "50 ppm", and O2(%) gives "12.0
        ' %".
        Assert.Equal("50 ppm", certificate.Controls.Find("lblGas1Cons", True)(0).Text)
        Assert.Equal("12.0 %", certificate.Controls.Find("lblGas2Cons", True)(0).Text)
        certificate.Dispose()
        header.Dispose()

        ' A log of a single gas: one sensor column.
        header = New LogHeader With {.BravaniaUsb = -1}
        ' Only two columns and no placeholder cells, so a single-gas log is read too.
        sensors = CType(header.Controls.Find("lvwSensor", True)(0), ListView)
        sensors.Columns.Add("Gas Name")
        sensors.Columns.Add("CO(ppm)")
        For Each row As String In {"Test Gas,50", "Before Cal,47", "After Cal,50", "Pass/Fail?,PASS"}
            sensors.Items.Add(New ListViewItem(row.Split(","c)))
        Next
        certificate = New frmCertificate
        GetType(LogHeader).GetField("m_frmCertificate", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(header, certificate)
        GetType(LogHeader).GetMethod("SDMdata", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(header, Nothing)
        Assert.Equal("50 ppm", certificate.Controls.Find("lblGas1Cons", True)(0).Text)
        certificate.Dispose()
        header.Dispose()
    End Sub

    <Fact> Public Sub DeletingTwoDevicesDeletesTheTestHistoryOfBoth()
        ' The main window is never shown. Its status is set to STANDBY, the state the device list
        ' is used in.
        Dim main As New frmMain With {.Status = frmMain.EnumStatus.STANDBY}
        Dim devices As ListView = CType(main.Controls.Find("lvwDevice", True)(0), ListView)
        ' The list keeps a selection once it has its window, as on the shown main window.
        Assert.NotEqual(IntPtr.Zero, devices.Handle)
        Dim con As New General.OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        For Each serial As String In {"GX6K9001", "GX6K9002"}
            ' ID is 9000 and then 9001, since the count grows by one row each round.
            con.ExecuteSql("INSERT INTO IDS (ID, MODEL, SERIALNO) VALUES (?, 'GX-6000', ?)", 9000 + devices.Items.Count, serial)
            con.ExecuteSql("INSERT INTO CLATESTHIST (SERIALNO, USERID, STATIONID) VALUES (?, 'USER-09', 'STATION-09')", serial)
            ' A row of the device list: item, cradle, serial number, port, model.
            devices.Items.Add(New ListViewItem(New String() {"", "", serial, "", "GX-6000"})).Selected = True
        Next
        con.Disconnect()
        ' DeleteDevice is called with its confirmation answered. Afterwards the test history of
        ' both serial numbers must be gone.
        StationFixture.AnsweringDialogs(Sub() GetType(frmMain).GetMethod("DeleteDevice", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, Nothing))
        main.Dispose()
        Assert.Equal(0, StationFixture.LogCount("SELECT COUNT(*) FROM CLATESTHIST WHERE SERIALNO LIKE 'GX6K900%'"))
    End Sub
End Class
