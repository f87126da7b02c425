Imports System.IO
Imports DockingPC2.General

''' <summary>
''' Imports the log files the docking station exported to a drive (USB memory) or folder. The
''' chosen folder is kept in g_Drive; each checked file goes through mdlSMUSBVIEW.ReadLog into
''' the log database. g_isCancel stays True unless something was read, so frmLog refreshes its
''' tree only then.
''' </summary>
Public Class frmRead

    Private Sub frmRead_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        g_isCancel = True
        If g_Drive <> "" Then
            txtFolder.Text = g_Drive
            ListFiles()
        End If
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        If txtFolder.Text <> "" AndAlso Directory.Exists(txtFolder.Text) Then fbdFolder.SelectedPath = txtFolder.Text
        If fbdFolder.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtFolder.Text = fbdFolder.SelectedPath
            ListFiles()
        End If
    End Sub

    Private Sub txtFolder_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolder.Validated
        ListFiles()
    End Sub

    ''' <summary>
    ''' Lists the files of the chosen folder, all checked.
    ''' </summary>
    Private Sub ListFiles()
        clbFiles.Items.Clear()
        lblStatus.Text = ""
        Try
            If Trim(txtFolder.Text) = "" OrElse Not Directory.Exists(txtFolder.Text) Then Exit Sub
            Dim files() As String = Directory.GetFiles(txtFolder.Text)
            Array.Sort(files)
            For Each f As String In files
                clbFiles.Items.Add(Path.GetFileName(f), True)
            Next
            lblStatus.Text = CStr(files.Length) & " file(s)"
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        Dim folder As String = Trim(txtFolder.Text)
        Dim count As Integer = 0

        If folder = "" OrElse Not Directory.Exists(folder) Then
            MessageBox.Show("Choose the drive or folder holding the log files.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtFolder.Focus()
            Exit Sub
        End If
        If clbFiles.CheckedItems.Count = 0 Then
            MessageBox.Show("Check the files to import.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' ReadLog joins the drive and the file name, so the drive ends with a separator.
        If Not folder.EndsWith(Path.DirectorySeparatorChar) Then folder &= Path.DirectorySeparatorChar
        g_Drive = folder

        Try
            Cursor.Current = Cursors.WaitCursor
            btnRead.Enabled = False
            For Each item As Object In clbFiles.CheckedItems
                lblStatus.Text = CStr(item)
                lblStatus.Refresh()
                mdlSMUSBVIEW.ReadLog(g_Drive, CStr(item))
                count += 1
            Next
            If count > 0 Then g_isCancel = False
            lblStatus.Text = CStr(count) & " file(s) read"
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            btnRead.Enabled = True
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
