''' <summary>
''' Calibration certificate dialog. LogHeader fills the labels and text boxes, shows it, and on
''' OK saves the text boxes to T_CERTIFICATE and prints in English (rdoEng) or Portuguese, with
''' the texts left aligned (rdoLeft) or centred. Cancel means no save and no print.
''' </summary>
Public Class frmCertificate

    Private Sub frmCertificate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The last language chosen is kept in the settings ("en-US" or "pt-BR").
        If g_Setting.LastCertificateType = "en-US" Then
            rdoEng.Checked = True
        Else
            rdoPor.Checked = True
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strType As String = IIf(rdoEng.Checked, "en-US", "pt-BR")
        If strType <> g_Setting.LastCertificateType Then
            g_Setting.LastCertificateType = strType
            g_Setting.WriteSetting()
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
