''' <summary>
''' Dialog for entering a name and an IP address. Callers may set strName and strIPAddress before
''' showing it to fill the boxes. OK copies the box text back into those fields, while Cancel closes
''' the dialog and leaves them unchanged.
''' </summary>
Public Class frmAddIP
    Friend strName As String
    Friend strIPAddress As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        strName = txtName.Text
        strIPAddress = txtIPAddress.Text
        Me.Close()
    End Sub

    Private Sub frmAddIP_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        txtName.Text = strName
        txtIPAddress.Text = strIPAddress
    End Sub

    Private Sub txtIPAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIPAddress.TextChanged

    End Sub
End Class
