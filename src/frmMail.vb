''' <summary>
''' Mail settings of a BRAVANIA-5 station (commands 51 and 52). frmBRAVANIAConfig fills the
''' controls with MailDispSetting before ShowDialog and reads them back with MailEditSetting
''' after OK.
''' </summary>
Public Class frmMail

    Private Sub frmMail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        SetEnabled()
    End Sub

    Private Sub chkSendMail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSendMail.CheckedChanged
        SetEnabled()
    End Sub

    Private Sub SetEnabled()
        txtServerDomain.Enabled = chkSendMail.Checked
        txtServerIP.Enabled = chkSendMail.Checked
        txtTimeZone.Enabled = chkSendMail.Checked
        txtSendFrom.Enabled = chkSendMail.Checked
        txtSendTo.Enabled = chkSendMail.Checked
    End Sub

    Private Sub txtServerIP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtServerIP.KeyPress
        ' Only digits, dots and backspace, as for the station's own address.
        If (e.KeyChar = vbBack) OrElse (e.KeyChar >= "0" And e.KeyChar <= "9") OrElse e.KeyChar = "." Then
        Else
            e.KeyChar = ControlChars.NullChar
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim msg As String = ""

        ' The server address is always sent, so it must be four numbers even with mail off.
        If Not IsIPAddress(txtServerIP.Text) Then
            msg = "Enter the server IP address as four numbers from 0 to 255 (e.g. 192.168.000.001)."
            txtServerIP.Focus()
        ElseIf chkSendMail.Checked Then
            If Trim(txtServerDomain.Text) = "" Then
                msg = "Enter the server domain."
                txtServerDomain.Focus()
            ElseIf Trim(txtSendFrom.Text) = "" Then
                msg = "Enter the sender address."
                txtSendFrom.Focus()
            ElseIf Trim(txtSendTo.Text) = "" Then
                msg = "Enter the recipient address."
                txtSendTo.Focus()
            End If
        End If

        If msg <> "" Then
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Zero fill each part, as the station address boxes do.
        Dim parts() As String = Split(Trim(txtServerIP.Text), ".")
        txtServerIP.Text = parts(0).PadLeft(3, "0"c) & "." & parts(1).PadLeft(3, "0"c) & "." _
                         & parts(2).PadLeft(3, "0"c) & "." & parts(3).PadLeft(3, "0"c)

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Function IsIPAddress(ByVal text As String) As Boolean
        Dim parts() As String = Split(Trim(text), ".")
        If parts.Length <> 4 Then Return False
        For Each part As String In parts
            If part = "" OrElse part.Length > 3 OrElse Not IsNumeric(part) Then Return False
            If CInt(part) > 255 Then Return False
        Next
        Return True
    End Function
End Class
