<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkSendMail = New System.Windows.Forms.CheckBox
        Me.lblServerDomain = New System.Windows.Forms.Label
        Me.txtServerDomain = New System.Windows.Forms.TextBox
        Me.lblServerIP = New System.Windows.Forms.Label
        Me.txtServerIP = New System.Windows.Forms.TextBox
        Me.lblTimeZone = New System.Windows.Forms.Label
        Me.txtTimeZone = New System.Windows.Forms.TextBox
        Me.lblSendFrom = New System.Windows.Forms.Label
        Me.txtSendFrom = New System.Windows.Forms.TextBox
        Me.lblSendTo = New System.Windows.Forms.Label
        Me.txtSendTo = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'chkSendMail
        '
        Me.chkSendMail.AutoSize = True
        Me.chkSendMail.Location = New System.Drawing.Point(16, 14)
        Me.chkSendMail.Name = "chkSendMail"
        Me.chkSendMail.Size = New System.Drawing.Size(110, 23)
        Me.chkSendMail.TabIndex = 0
        Me.chkSendMail.Text = "Send mail"
        Me.chkSendMail.UseVisualStyleBackColor = True
        '
        'lblServerDomain
        '
        Me.lblServerDomain.Location = New System.Drawing.Point(12, 50)
        Me.lblServerDomain.Name = "lblServerDomain"
        Me.lblServerDomain.Size = New System.Drawing.Size(150, 24)
        Me.lblServerDomain.TabIndex = 1
        Me.lblServerDomain.Text = "Server domain"
        '
        'txtServerDomain
        '
        Me.txtServerDomain.Location = New System.Drawing.Point(168, 47)
        Me.txtServerDomain.MaxLength = 32
        Me.txtServerDomain.Name = "txtServerDomain"
        Me.txtServerDomain.Size = New System.Drawing.Size(340, 27)
        Me.txtServerDomain.TabIndex = 2
        '
        'lblServerIP
        '
        Me.lblServerIP.Location = New System.Drawing.Point(12, 86)
        Me.lblServerIP.Name = "lblServerIP"
        Me.lblServerIP.Size = New System.Drawing.Size(150, 24)
        Me.lblServerIP.TabIndex = 3
        Me.lblServerIP.Text = "Server IP"
        '
        'txtServerIP
        '
        Me.txtServerIP.Location = New System.Drawing.Point(168, 83)
        Me.txtServerIP.MaxLength = 15
        Me.txtServerIP.Name = "txtServerIP"
        Me.txtServerIP.Size = New System.Drawing.Size(180, 27)
        Me.txtServerIP.TabIndex = 4
        '
        'lblTimeZone
        '
        Me.lblTimeZone.Location = New System.Drawing.Point(12, 122)
        Me.lblTimeZone.Name = "lblTimeZone"
        Me.lblTimeZone.Size = New System.Drawing.Size(150, 24)
        Me.lblTimeZone.TabIndex = 5
        Me.lblTimeZone.Text = "Time zone"
        '
        'txtTimeZone
        '
        Me.txtTimeZone.Location = New System.Drawing.Point(168, 119)
        Me.txtTimeZone.MaxLength = 5
        Me.txtTimeZone.Name = "txtTimeZone"
        Me.txtTimeZone.Size = New System.Drawing.Size(80, 27)
        Me.txtTimeZone.TabIndex = 6
        '
        'lblSendFrom
        '
        Me.lblSendFrom.Location = New System.Drawing.Point(12, 158)
        Me.lblSendFrom.Name = "lblSendFrom"
        Me.lblSendFrom.Size = New System.Drawing.Size(150, 24)
        Me.lblSendFrom.TabIndex = 7
        Me.lblSendFrom.Text = "From"
        '
        'txtSendFrom
        '
        Me.txtSendFrom.Location = New System.Drawing.Point(168, 155)
        Me.txtSendFrom.MaxLength = 128
        Me.txtSendFrom.Name = "txtSendFrom"
        Me.txtSendFrom.Size = New System.Drawing.Size(340, 27)
        Me.txtSendFrom.TabIndex = 8
        '
        'lblSendTo
        '
        Me.lblSendTo.Location = New System.Drawing.Point(12, 194)
        Me.lblSendTo.Name = "lblSendTo"
        Me.lblSendTo.Size = New System.Drawing.Size(150, 24)
        Me.lblSendTo.TabIndex = 9
        Me.lblSendTo.Text = "To"
        '
        'txtSendTo
        '
        Me.txtSendTo.Location = New System.Drawing.Point(168, 191)
        Me.txtSendTo.MaxLength = 128
        Me.txtSendTo.Name = "txtSendTo"
        Me.txtSendTo.Size = New System.Drawing.Size(340, 27)
        Me.txtSendTo.TabIndex = 10
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(336, 236)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(83, 30)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(425, 236)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(83, 30)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmMail
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(524, 280)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtSendTo)
        Me.Controls.Add(Me.lblSendTo)
        Me.Controls.Add(Me.txtSendFrom)
        Me.Controls.Add(Me.lblSendFrom)
        Me.Controls.Add(Me.txtTimeZone)
        Me.Controls.Add(Me.lblTimeZone)
        Me.Controls.Add(Me.txtServerIP)
        Me.Controls.Add(Me.lblServerIP)
        Me.Controls.Add(Me.txtServerDomain)
        Me.Controls.Add(Me.lblServerDomain)
        Me.Controls.Add(Me.chkSendMail)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMail"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Mail"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkSendMail As System.Windows.Forms.CheckBox
    Friend WithEvents lblServerDomain As System.Windows.Forms.Label
    Friend WithEvents txtServerDomain As System.Windows.Forms.TextBox
    Friend WithEvents lblServerIP As System.Windows.Forms.Label
    Friend WithEvents txtServerIP As System.Windows.Forms.TextBox
    Friend WithEvents lblTimeZone As System.Windows.Forms.Label
    Friend WithEvents txtTimeZone As System.Windows.Forms.TextBox
    Friend WithEvents lblSendFrom As System.Windows.Forms.Label
    Friend WithEvents txtSendFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblSendTo As System.Windows.Forms.Label
    Friend WithEvents txtSendTo As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
