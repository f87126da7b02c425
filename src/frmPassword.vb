''' <summary>
''' Password prompt.
''' New(): the program password (g_Setting.Password, M_RIGHTUSE OBJECT='Password'). The right
''' password returns Yes (administrator), an empty entry returns OK (user), anything else is refused.
''' New(password): the station password read from the cradle. Only that password passes (OK).
''' Cancel always returns Cancel.
''' </summary>
Public Class frmPassword
    Private m_StationPassword As String
    Private m_IsStation As Boolean

    Public Sub New()
        InitializeComponent()
        m_IsStation = False
        m_StationPassword = ""
    End Sub

    Public Sub New(ByVal password As String)
        InitializeComponent()
        m_IsStation = True
        m_StationPassword = Trim("" & password)
        ' The station password is 4 characters (BaseCradle PasswordSetRead).
        txtPassword.MaxLength = 4
    End Sub

    Private Sub frmPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        If m_IsStation Then
            lblPassword.Text = "Docking station password"
        Else
            lblPassword.Text = "Administrator password (leave empty for user)"
        End If
        txtPassword.Text = ""
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strInput As String = txtPassword.Text

        If m_IsStation Then
            If strInput = m_StationPassword Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub
            End If
        Else
            If strInput = ("" & g_Setting.Password) Then
                Me.DialogResult = Windows.Forms.DialogResult.Yes
                Exit Sub
            ElseIf strInput = "" Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub
            End If
        End If

        ' Wrong password: the dialog stays open.
        MessageBox.Show("The password is incorrect.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        txtPassword.Text = ""
        txtPassword.Focus()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
