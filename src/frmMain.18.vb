Option Strict Off
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Under Mono a closed MessageBox (also MsgBox) stays in the OwnedForms of the form that was
    ''' active, hidden. On Windows a message box is no owned form, and btnConfig, btnCylinders and
    ''' the other OwnedForms checks count only the forms this program opens. So when the main
    ''' window is idle again, such leftover boxes are taken off the list (Activated is not raised
    ''' without a window manager).
    ''' </summary>
    Private Sub frmMain_LoadOwnedBoxes(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler Application.Idle, AddressOf RemoveClosedMessageBoxes
    End Sub

    Private Sub RemoveClosedMessageBoxes(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each frm As Form In Me.OwnedForms
            If Not frm.Visible AndAlso frm.GetType().FullName = "System.Windows.Forms.MessageBox+MessageBoxForm" Then
                Me.RemoveOwnedForm(frm)
            End If
        Next
    End Sub

    ' btnCylinders' own setting (CommandEnable_, EnableMenu_). Under Mono a modal form such as
    ' frmCylinder disables its owner through Enabled, so btnCylinders.Enabled reads False while it is
    ' open; on Windows only the window is disabled and the button still tells whether an operation runs.
    Private m_CylindersEnabled As Boolean = True

    Friend ReadOnly Property CylindersEnabled() As Boolean
        Get
            Return m_CylindersEnabled
        End Get
    End Property

End Class
