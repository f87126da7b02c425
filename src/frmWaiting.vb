''' <summary>
''' Waiting form that, on load, takes the shared font, the product name as its title, and a stored
''' message.
''' </summary>
Public Class frmWaiting

    Private Sub frmWaiting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        Me.Text = Application.ProductName
        lblMsg.Text = g_ClsAppMessage.GetMessage("Message612")

    End Sub

End Class
