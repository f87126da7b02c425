Option Strict Off
Option Explicit On

Partial Public Class frmBRAVANIAConfig

    '------------------------------------------------------------------------------
    ' Mail settings (BRAVANIA-5): m_mailWrite / m_FromToWrite <-> m_mailForm
    '------------------------------------------------------------------------------

    ''' <summary>
    ''' Copies the mail settings to be written into the mail form before it is shown.
    ''' </summary>
    Private Sub MailDispSetting()
        If m_mailForm Is Nothing Then m_mailForm = New frmMail

        m_mailForm.chkSendMail.Checked = m_mailWrite.SendMail
        m_mailForm.txtServerDomain.Text = Trim("" & m_mailWrite.SeverDomain)
        m_mailForm.txtServerIP.Text = Trim("" & m_mailWrite.ServerIP)
        m_mailForm.txtTimeZone.Text = Trim("" & m_mailWrite.TimeZone)
        m_mailForm.txtSendFrom.Text = Trim("" & m_FromToWrite.SendFrom)
        m_mailForm.txtSendTo.Text = Trim("" & m_FromToWrite.SendTo)
    End Sub

    ''' <summary>
    ''' Copies the mail form back into the settings written by UpdateBRAVANIA.
    ''' </summary>
    Private Sub MailEditSetting()
        m_mailWrite.SendMail = m_mailForm.chkSendMail.Checked
        m_mailWrite.SeverDomain = Trim(m_mailForm.txtServerDomain.Text)
        m_mailWrite.ServerIP = Trim(m_mailForm.txtServerIP.Text)
        m_mailWrite.TimeZone = Trim(m_mailForm.txtTimeZone.Text)
        m_FromToWrite.SendFrom = Trim(m_mailForm.txtSendFrom.Text)
        m_FromToWrite.SendTo = Trim(m_mailForm.txtSendTo.Text)
    End Sub

End Class
