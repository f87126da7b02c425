''' <summary>
''' Message box that closes itself after CloseSecond seconds. Shown when a detector is taken out
''' while its form is open. OK closes it at once.
''' </summary>
Public Class frmTimingDialog
    ''' <summary>
    ''' Shows two texts and counts timer ticks from load, closing with OK once the count reaches
    ''' CloseSecond. Message1, Message2 and CloseSecond must be set before the form is shown,
    ''' because Load copies them and resets the count.
    ''' </summary>
    Private m_Message1 As String = ""
    Private m_Message2 As String = ""
    Private m_CloseSecond As Integer = 10
    Private m_Elapsed As Integer

    Public Property Message1() As String
        Get
            Return m_Message1
        End Get
        Set(ByVal value As String)
            m_Message1 = value
        End Set
    End Property

    Public Property Message2() As String
        Get
            Return m_Message2
        End Get
        Set(ByVal value As String)
            m_Message2 = value
        End Set
    End Property

    Public Property CloseSecond() As Integer
        Get
            Return m_CloseSecond
        End Get
        Set(ByVal value As Integer)
            m_CloseSecond = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmTimingDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        lblMessage1.Text = m_Message1
        lblMessage2.Text = m_Message2
        m_Elapsed = 0
        tmrClose.Enabled = True
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        m_Elapsed += 1
        ' Each Tick adds one, so with CloseSecond 10 the form closes on the tenth tick; a value of
        ' 0 or less closes it on the first.
        If m_Elapsed >= m_CloseSecond Then
            tmrClose.Enabled = False
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The timer stops before Close, so no further Tick arrives while the form closes.
        tmrClose.Enabled = False
        Me.Close()
    End Sub

    Private Sub frmTimingDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Also stops the timer when the form closes some other way, such as from the title bar.
        tmrClose.Enabled = False
    End Sub
End Class
