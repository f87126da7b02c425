Imports System.IO
Imports System.Net.Sockets
Imports DockingPC2.General

''' <summary>
''' Reads the log of a docking station over the network: the network counterpart of frmRead.
''' Lists the stations registered by IP address (frmAddIP, kept in the [Remote] section of the
''' settings file) and those found by a search (frmNetSearch over the address groups of
''' frmAddressGroup). The chosen station is checked with PingBRAVANIA and read with SendCommand
''' (TCP port 49152); the received text has the layout of the exported log files and is imported
''' with ReadLog. g_isCancel stays True unless something was imported.
''' Options: chkTest (g_Setting.frmNetwork_chkTest) imports the test results into the log
''' database; chkLog (g_Setting.frmNetwork_chkLog) keeps the received file in the log folder.
''' </summary>
Public Class frmNetwork
    ''' <summary>
    ''' Each row of lvwStation is one station, and its Tag marks whether it is registered.
    ''' ReadRegistered fills the list from the Remote section at load, and every change to a
    ''' registered row rewrites that whole section through WriteRegistered. A search drops the
    ''' unregistered rows and adds the addresses frmNetSearch returns, marking registered rows that
    ''' were found again. A read uses one TcpClient: PingBRAVANIA connects it, the IN and TL
    ''' commands then go over it in turn, and the reply data is saved as a NETLOG file under log.
    ''' That file is handed to ReadLog when chkTest is on and deleted afterwards unless chkLog is
    ''' on.
    ''' </summary>
    Private Const INI_SECTION As String = "Remote"
    ' Command asking the station for its stored test log (reply data: the lines of an exported log
    ' file). Framed like the RC/IN commands of PingBRAVANIA.
    Private Const CMD_READ_LOG As String = "TL,R,"

    ''' <summary>
    ''' Sub-item indexes in the order AddStation adds them; SubItems(0) is the item's own text, so
    ''' COL_NAME reads and writes the row's main text.
    ''' </summary>
    Private Const COL_NAME As Integer = 0
    Private Const COL_IP As Integer = 1
    Private Const COL_ID As Integer = 2
    Private Const COL_STATUS As Integer = 3

    Private Sub frmNetwork_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        ' Set before anything else, so closing the window without a successful import leaves it
        ' True for the caller.
        g_isCancel = True
        chkTest.Checked = g_Setting.frmNetwork_chkTest
        chkLog.Checked = g_Setting.frmNetwork_chkLog
        ReadRegistered()
    End Sub

#Region " Station list "
    Private Sub ReadRegistered()
        Dim ini As New IniFile
        Dim count As Integer
        Dim values() As String

        lvwStation.Items.Clear()
        Try
            ' Val turns a missing or non-numeric Count into 0, so the loop then runs no times.
            ' Each numbered value is name, Tab, address, as WriteRegistered stores it. A missing
            ' key gives "", which splits into one part and is skipped.
            count = CInt(Val(ini.ReadValueFromIniFile(INI_SECTION, "Count", "0", g_Setting.IniFileName)))
            For i As Integer = 1 To count
                values = Split(ini.ReadValueFromIniFile(INI_SECTION, CStr(i), "", g_Setting.IniFileName), vbTab)
                If values.Length >= 2 AndAlso Trim(values(1)) <> "" Then
                    AddStation(values(0), values(1), "", "", True)
                End If
            Next
        Catch ex As Exception
            ' A failure part way keeps the rows already added.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub WriteRegistered()
        Dim ini As New IniFile
        Dim i As Integer = 0

        ' Only rows whose Tag is True are written, renumbered from 1 in list order, so a deleted
        ' row leaves no gap. Count is written after them, and ReadRegistered never reads a key
        ' above it.
        For Each lvi As ListViewItem In lvwStation.Items
            If CBool(lvi.Tag) Then
                i += 1
                ini.WriteValueToIniFile(INI_SECTION, CStr(i), lvi.SubItems(COL_NAME).Text & vbTab & lvi.SubItems(COL_IP).Text, g_Setting.IniFileName)
            End If
        Next
        ini.WriteValueToIniFile(INI_SECTION, "Count", CStr(i), g_Setting.IniFileName)
    End Sub

    ''' <summary>
    ''' Tag is True for a registered station, False for one only found by a search.
    ''' </summary>
    Private Function AddStation(ByVal name As String, ByVal ip As String, ByVal id As String, ByVal status As String, ByVal registered As Boolean) As ListViewItem
        ' Items.Add puts name into SubItems(0), so the three sub-items added next land at COL_IP,
        ' COL_ID and COL_STATUS.
        Dim lvi As ListViewItem = lvwStation.Items.Add(name)
        lvi.SubItems.Add(ip)
        lvi.SubItems.Add(id)
        lvi.SubItems.Add(status)
        lvi.Tag = registered
        Return lvi
    End Function

    Private Function FindStation(ByVal ip As String) As ListViewItem
        For Each lvi As ListViewItem In lvwStation.Items
            If lvi.SubItems(COL_IP).Text = ip Then Return lvi
        Next
        Return Nothing
    End Function

    Private Function IsIPAddress(ByVal text As String) As Boolean
        Dim parts() As String = Split(Trim(text), ".")
        If parts.Length <> 4 Then Return False
        For Each part As String In parts
            If part = "" OrElse part.Length > 3 OrElse Not IsNumeric(part) Then Return False
            If CInt(part) > 255 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Shows frmAddIP; returns False when it was cancelled or the entry is refused.
    ''' </summary>
    Private Function EditStation(ByRef name As String, ByRef ip As String, ByVal current As ListViewItem) As Boolean
        ' name and ip are written back only when every check passes, so after False the caller's
        ' values are unchanged.
        Dim frm As New frmAddIP
        Try
            frm.strName = name
            frm.strIPAddress = ip
            If frm.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False
            If Trim(frm.strName) = "" Then
                MessageBox.Show("Enter the name.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If Not IsIPAddress(frm.strIPAddress) Then
                MessageBox.Show("Enter the IP address as four numbers from 0 to 255.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            ' current is the row being edited. A registered row with the same address is refused
            ' unless it is that row, while an unregistered search result with that address is
            ' allowed because btnAdd then takes it over.
            Dim other As ListViewItem = FindStation(Trim(frm.strIPAddress))
            If other IsNot Nothing AndAlso other IsNot current AndAlso CBool(other.Tag) Then
                MessageBox.Show("This IP address is already registered.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            name = Trim(frm.strName)
            ip = Trim(frm.strIPAddress)
            Return True
        Finally
            ' Disposing in Finally covers every Return above, the refused entries included.
            frm.Dispose()
        End Try
    End Function

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim name As String = ""
        Dim ip As String = ""
        ' A found station is offered for registration with its address.
        If lvwStation.SelectedItems.Count > 0 AndAlso Not CBool(lvwStation.SelectedItems(0).Tag) Then
            name = lvwStation.SelectedItems(0).SubItems(COL_NAME).Text
            ip = lvwStation.SelectedItems(0).SubItems(COL_IP).Text
        End If
        If Not EditStation(name, ip, Nothing) Then Exit Sub

        ' EditStation has already refused a registered duplicate, so a row found here is a search
        ' result; it is renamed and made registered instead of gaining a second row.
        Dim lvi As ListViewItem = FindStation(ip)
        If lvi Is Nothing Then
            lvi = AddStation(name, ip, "", "", True)
        Else
            lvi.SubItems(COL_NAME).Text = name
            lvi.Tag = True
        End If
        lvi.Selected = True
        ' Rewrites the whole Remote section, not just this entry.
        WriteRegistered()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click, lvwStation.DoubleClick
        If lvwStation.SelectedItems.Count = 0 Then Exit Sub
        Dim lvi As ListViewItem = lvwStation.SelectedItems(0)
        ' A search result is not edited in place: double-clicking it opens the add dialog with its
        ' name and address filled in.
        If Not CBool(lvi.Tag) Then
            btnAdd_Click(sender, e)
            Exit Sub
        End If
        Dim name As String = lvi.SubItems(COL_NAME).Text
        Dim ip As String = lvi.SubItems(COL_IP).Text
        If Not EditStation(name, ip, lvi) Then Exit Sub

        ' On a new address, an unregistered row already holding it is removed, so the list keeps
        ' one row per address. ID and status are cleared because they belonged to the old address.
        If ip <> lvi.SubItems(COL_IP).Text Then
            Dim found As ListViewItem = FindStation(ip)
            If found IsNot Nothing Then lvwStation.Items.Remove(found)
            lvi.SubItems(COL_ID).Text = ""
            lvi.SubItems(COL_STATUS).Text = ""
        End If
        lvi.SubItems(COL_NAME).Text = name
        lvi.SubItems(COL_IP).Text = ip
        WriteRegistered()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lvwStation.SelectedItems.Count = 0 Then Exit Sub
        If MessageBox.Show("Delete the selected station from the list?", Application.ProductName, _
                           MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' Tag is read before removal. A found-only row disappears without touching the settings
        ' file and may return at the next search.
        Dim registered As Boolean = CBool(lvwStation.SelectedItems(0).Tag)
        lvwStation.Items.Remove(lvwStation.SelectedItems(0))
        If registered Then WriteRegistered()
    End Sub
#End Region

#Region " Search "
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim frm As New frmNetSearch
        Dim lvi As ListViewItem
        Dim ip, id As String

        Try
            For Each item As ListViewItem In lvwStation.Items
                If CBool(item.Tag) Then
                    ' The registered addresses and names go to frmNetSearch before it is shown.
                    frm.regIPs.Add(item.SubItems(COL_IP).Text)
                    frm.regINs.Add(item.SubItems(COL_NAME).Text)
                End If
            Next
            ' frmNetwork_AddGrourp holds the address groups as one comma-separated text; blank
            ' entries are skipped.
            For Each grp As String In Split(g_Setting.frmNetwork_AddGrourp, ",")
                If Trim(grp) <> "" Then frm.AddressGroup.Add(Trim(grp))
            Next

            frm.ShowDialog(Me)

            ' Results of an earlier search are replaced.
            For i As Integer = lvwStation.Items.Count - 1 To 0 Step -1
                lvi = lvwStation.Items(i)
                If CBool(lvi.Tag) Then
                    lvi.SubItems(COL_STATUS).Text = ""
                Else
                    ' Walking from the end lets RemoveAt drop unregistered rows without skipping
                    ' the row that slides into the freed index. Registered rows stay, but lose
                    ' their old status.
                    lvwStation.Items.RemoveAt(i)
                End If
            Next
            ' foundIPs and foundINs are read as parallel lists; an address without a matching ID
            ' entry gets an empty ID. A new row also uses the ID as its name, and every returned
            ' address is shown with the IsBravania status.
            For i As Integer = 0 To frm.foundIPs.Count - 1
                ip = CStr(frm.foundIPs(i))
                id = ""
                If i < frm.foundINs.Count Then id = Trim("" & CStr(frm.foundINs(i)))
                lvi = FindStation(ip)
                If lvi Is Nothing Then lvi = AddStation(id, ip, id, "", False)
                lvi.SubItems(COL_ID).Text = id
                lvi.SubItems(COL_STATUS).Text = PingBravaniaMsg(PingBravaniaStatus.IsBravania)
            Next
            lblStatus.Text = CStr(frm.foundIPs.Count) & " Instrument(s) found."

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            frm.Dispose()
        End Try
    End Sub

    Private Sub btnAddressGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddressGroup.Click
        ' Nothing is read back here; btnSearch takes the groups from
        ' g_Setting.frmNetwork_AddGrourp each time it runs.
        Dim frm As New frmAddressGroup
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub
#End Region

#Region " Options "
    Private Sub chkTest_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTest.CheckedChanged
        ' Stored in M_RIGHTUSE when the log window closes (frmLog.WriteCurrentValue).
        g_Setting.frmNetwork_chkTest = chkTest.Checked
    End Sub

    Private Sub chkLog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLog.CheckedChanged
        ' Like chkTest, only g_Setting changes here; btnRead looks at the check boxes themselves.
        g_Setting.frmNetwork_chkLog = chkLog.Checked
    End Sub
#End Region

#Region " Read "
    ''' <summary>
    ''' STX "0000" command ETX checksum EOT, as PingBRAVANIA frames its commands.
    ''' </summary>
    Private Function MakeCommand(ByVal cmd As String) As String
        ' For "IN,R," the frame is STX, "0000IN,R,", ETX, then the CalcSum of all that in
        ' upper-case hex, then EOT. PadLeft keeps a small sum two digits wide, so 10 becomes "0A".
        Dim strCmd As String = "" & STX & "0000" & cmd & ETX
        Return strCmd & Hex(CalcSum(strCmd)).PadLeft(2, "0"c) & EOT
    End Function

    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        Dim lvi As ListViewItem
        Dim ip As String
        Dim sck As TcpClient = Nothing
        Dim status As PingBravaniaStatus
        Dim reply As String = ""
        Dim id As String
        Dim folder, fileName As String

        If lvwStation.SelectedItems.Count = 0 Then
            MessageBox.Show("Select the docking station to read.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' With neither box checked, the reply would be saved and deleted again with nothing
        ' imported, so the read is refused before any connection.
        If Not chkTest.Checked AndAlso Not chkLog.Checked Then
            MessageBox.Show("Check what to do with the data read.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        lvi = lvwStation.SelectedItems(0)
        ip = lvi.SubItems(COL_IP).Text

        Try
            Cursor.Current = Cursors.WaitCursor
            btnRead.Enabled = False
            lblStatus.Text = ip
            ' The exchange blocks the UI thread, so Refresh is needed for the address to appear
            ' before it starts.
            lblStatus.Refresh()

            ' The socket passed in is connected by PingBRAVANIA and left open for the reads below.
            sck = New TcpClient()
            status = PingBRAVANIA(ip, sck)
            lvi.SubItems(COL_STATUS).Text = PingBravaniaMsg(status)
            If status <> PingBravaniaStatus.IsBravania Then
                lblStatus.Text = ip & " " & PingBravaniaMsg(status)
                MessageBox.Show("The docking station at " & ip & " does not answer (" & PingBravaniaMsg(status) & ").", _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Exit Sub inside Try still runs the Finally block, so the socket is closed and
                ' the button enabled again.
                Exit Sub
            End If

            ' Station ID: 20 characters after the 10-character header, as in PingBRAVANIA.
            id = ""
            ' A failed IN exchange or a reply shorter than 30 characters leaves the ID empty.
            If SendCommand(sck, MakeCommand("IN,R,"), reply, ip) AndAlso reply.Length >= 30 Then
                id = Trim(reply.Substring(10, 20))
            End If
            lvi.SubItems(COL_ID).Text = id

            ' reply is reused and now holds the log reply. Any False from SendCommand is shown
            ' with the Timeout text.
            If Not SendCommand(sck, MakeCommand(CMD_READ_LOG), reply, ip) Then
                lblStatus.Text = ip & " " & PingBravaniaMsg(PingBravaniaStatus.Timeout)
                MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            ' ReadLog takes the station serial from characters 8-18 of the file name.
            folder = Path.Combine(StartupDirectory, "log")
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            folder &= Path.DirectorySeparatorChar
            ' The ID is padded or cut to exactly 11 characters, so the serial field has a fixed
            ' place: "AB12" becomes "AB12" plus seven blanks, and an empty ID gives eleven blanks.
            ' The time to the second keeps successive reads apart.
            fileName = "NETLOG_" & id.PadRight(11).Substring(0, 11) & "_" & Format(Now, "yyyyMMddHHmmss") & ".txt"
            ' The file is written before ReadLog runs because ReadLog takes a folder and file
            ' name, not the text.
            File.WriteAllText(folder & fileName, GetCmdData(reply), System.Text.Encoding.Default)

            If chkTest.Checked Then
                ReadLog(folder, fileName)
                ' Reached only after ReadLog returns; an exception from it skips this and the
                ' deletion below, so the file stays in the log folder.
                g_isCancel = False
            End If
            ' With only chkLog checked, the file is kept and nothing is imported.
            If Not chkLog.Checked Then File.Delete(folder & fileName)

            lblStatus.Text = ip & " read."

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            ' Runs on every exit path; sck is still Nothing only if creating the TcpClient failed.
            SockSafeClose(sck)
            btnRead.Enabled = True
            Cursor.Current = Cursors.Default
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Closing leaves g_isCancel as the reads left it, False only after an import.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
