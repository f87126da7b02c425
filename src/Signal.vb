''' <summary>
''' Draws a round status light: a bevelled frame made of dark and light half-discs in system colors,
''' an inner disc whose color follows the current signal value, and a white highlight arc whenever
''' the light is not OFF. The signal can be set through the property or the SetStatus methods, each
''' of which stores the value and calls Refresh to repaint at once. FrameWidth sets the spacing of
''' every ring. Layout changes also repaint, so the shapes keep scaling with Width and Height.
''' </summary>
Public Class Signal

    Enum EnumSignal As Short
        OFF = 0 'Light Gray
        RED = 1
        YELLOW = 2
        BLUE = 3
        GREEN = 4
        ORANGE = 5
    End Enum

    ''' <summary>
    ''' The OFF default paints the face in the plain control color and draws no shine.
    ''' </summary>
    Property d() As EnumSignal
        Get
            Return m_Signal
        End Get
        Set(ByVal Value As EnumSignal)
            m_Signal = Value
            Me.Refresh()
        End Set
    End Property
    Private m_Signal As EnumSignal = EnumSignal.OFF

    Property FrameWidth() As Short
        Get
            Return m_FrameWidth
        End Get
        Set(ByVal Value As Short)
            m_FrameWidth = Value
            Me.Refresh()
        End Set
    End Property
    Private m_FrameWidth As Short = 1

    Sub SetStatusWhite()
        m_Signal = EnumSignal.OFF
        Me.Refresh()
    End Sub
    Sub SetStatusRed()
        m_Signal = EnumSignal.RED
        Me.Refresh()
    End Sub
    Sub SetStatusYellow()
        m_Signal = EnumSignal.YELLOW
        Me.Refresh()
    End Sub
    Sub SetStatusBlue()
        m_Signal = EnumSignal.BLUE
        Me.Refresh()
    End Sub
    Sub SetStatusGreen()
        m_Signal = EnumSignal.GREEN
        Me.Refresh()
    End Sub
    Sub SetStatusOrange()
        m_Signal = EnumSignal.ORANGE
        Me.Refresh()
    End Sub

    Private Sub StatusLight_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' The shine is inset four frame widths on each side, so eight widths must fit; with
            ' FrameWidth 1, a control narrower or shorter than 8 pixels draws nothing.
            If m_FrameWidth * 4 * 2 > Me.Width _
            Or m_FrameWidth * 4 * 2 > Me.Height Then
                Exit Sub
            End If
            Dim g As Graphics
            Dim p As Pen
            Dim B As SolidBrush
            g = e.Graphics
            'Background
            B = New SolidBrush(SystemColors.ControlDark)
            ' The pie from 135 sweeping 180 degrees covers the upper-left half, and the pie from
            ' -45 covers the lower-right half. Each half is overdrawn by a pie inset by
            ' FrameWidth, which leaves a thin ring of the first color around the edge.
            g.FillPie(B, 0, 0, Me.Width, Me.Height, 135, 180)
            B.Color = SystemColors.ControlDarkDark
            g.FillPie(B, m_FrameWidth * 1, m_FrameWidth * 1, Me.Width - (m_FrameWidth * 1 * 2), Me.Height - (m_FrameWidth * 1 * 2), 135, 180)
            B.Color = SystemColors.ControlLight
            g.FillPie(B, 0, 0, Me.Width, Me.Height, -45, 180)
            B.Color = SystemColors.ControlLightLight
            g.FillPie(B, m_FrameWidth * 1, m_FrameWidth * 1, Me.Width - (m_FrameWidth * 1 * 2), Me.Height - (m_FrameWidth * 1 * 2), -45, 180)
            Select Case m_Signal
                Case EnumSignal.OFF
                    B.Color = SystemColors.Control
                Case EnumSignal.RED
                    B.Color = Color.Red
                Case EnumSignal.YELLOW
                    B.Color = Color.Yellow
                Case EnumSignal.BLUE
                    B.Color = Color.Blue
                Case EnumSignal.GREEN
                    B.Color = Color.Lime
                Case EnumSignal.ORANGE
                    B.Color = Color.Orange
            End Select
            ' The disc is inset two frame widths, so a 20x20 control with FrameWidth 1 gets a
            ' 16x16 disc at (2,2).
            g.FillEllipse(B, m_FrameWidth * 2, m_FrameWidth * 2, Me.Width - m_FrameWidth * 2 * 2, Me.Height - m_FrameWidth * 2 * 2)
            If Not m_Signal = EnumSignal.OFF Then
                'Shine
                B.Color = Color.White
                ' The pen is FrameWidth thick, and the arc runs from 165 to 270 degrees along the
                ' upper-left edge.
                p = New Pen(Color.White, m_FrameWidth)
                g.DrawArc(p, m_FrameWidth * 4, m_FrameWidth * 4, Me.Width - m_FrameWidth * 4 * 2, Me.Height - m_FrameWidth * 4 * 2, 165, 105)
                p.Dispose()
            End If
            B.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Signal_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Me.Refresh()
    End Sub
End Class
