''' <summary>
''' Lets the user edit a list of address patterns that is stored as one comma-separated setting and
''' shown here one pattern per line. Load turns commas into line feeds and keeps the box's
''' background color. OK checks the lines with isInvalid, turns line feeds back into commas, saves
''' through g_Setting.WriteSetting and closes. isInvalid paints each bad part red, using StartPos to
''' find where it sits in the text, and red marks stay until a click repaints the text.
''' </summary>
Public Class frmAddressGroup

    Private m_color As Color        'background color
    ''' <summary>
    ''' Set on MouseDown and read by the Click handler.
    ''' </summary>
    Private m_pos As UInt64         'cuurent curso position

#Region " Private "

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' A True result leaves the form open with the bad parts in red and saves nothing.
        If isInvalid() = True Then Exit Sub
        g_Setting.frmNetwork_AddGrourp = Replace(rtxAddressGroup.Text, vbLf, ",")
        g_Setting.WriteSetting()

        Me.Close()
    End Sub

    Private Sub frmAddressGroup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.Font = g_Setting.Font

        rtxAddressGroup.Text = Replace(g_Setting.frmNetwork_AddGrourp, ",", vbLf)
        ' Kept so that Click can paint this color over any red marks.
        m_color = rtxAddressGroup.BackColor

    End Sub

    Private Sub rtxAddressGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtxAddressGroup.Click

        'background color setting
        Dim cur_pos As Integer = rtxAddressGroup.SelectionStart
        Dim cur_len As Integer = rtxAddressGroup.SelectionLength

        ' Selecting everything lets one assignment clear all red marks; the saved start and length
        ' are then put back so the caret is not lost.
        rtxAddressGroup.SelectAll()
        rtxAddressGroup.SelectionBackColor = m_color

        rtxAddressGroup.SelectionStart = m_pos
        rtxAddressGroup.SelectionStart = cur_pos
        rtxAddressGroup.SelectionLength = cur_len
    End Sub

    Private Sub rtxAddressGroup_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles rtxAddressGroup.KeyPress

        ' Only digits, dots, the star, backspace and line breaks get through; Chr(0) swallows any
        ' other key.
        If InStr("0123456789.*" & vbBack & vbLf & vbCr, e.KeyChar) = 0 Then

            e.KeyChar = Chr(0)

        End If

    End Sub

    Private Sub rtxAddressGroup_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtxAddressGroup.MouseDown

        'set current position  
        m_pos = rtxAddressGroup.SelectionStart
    End Sub

#End Region

#Region " Function "
    ''' <summary>
    ''' Returns True when any non-empty line breaks the pattern of three numbers from 0 to 254 and
    ''' then a star, as in "192.168.1.*". Each bolValid flag starts True (bad) and is cleared only
    ''' when its part passes, so a missing part stays bad: "192.168.1" leaves bolValid(3) True.
    ''' </summary>
    Private Function isInvalid() As Boolean

        Dim rtn As Boolean = False
        Try


            Dim strFull() As String = Split(rtxAddressGroup.Text, vbLf)
            Dim i As Integer
            For i = 0 To strFull.Length - 1

                Dim j As Integer

                If strFull(i) <> "" Then

                    Dim strItem() As String = Split(CStr(strFull(i)), ".")
                    ' At least four slots, so a short line still has flags for its missing parts.
                    Dim bolValid(Math.Max(3, strItem.Length - 1)) As Boolean

                    For j = 0 To Math.Max(3, strItem.Length - 1)        'check 4 item at lest

                        bolValid(j) = True
                    Next j


                    For j = 0 To strItem.Length - 1

                        ' The fourth part passes only when it is exactly "*"; a number there is
                        ' marked.
                        If j = 3 Then

                            If strItem(j) = "*" Then
                                bolValid(j) = False
                            Else
                                ' An empty part has no text to paint, so the character before it
                                ' is marked instead.
                                If strItem(j) <> "" Then

                                    rtxAddressGroup.SelectionStart = StartPos(strFull, i, strItem, j)

                                Else
                                    'before item at lest
                                    rtxAddressGroup.SelectionStart = StartPos(strFull, i, strItem, j) - 1
                                End If

                                rtxAddressGroup.SelectionLength = Math.Max(Len(strItem(j)), 1)
                                rtxAddressGroup.SelectionBackColor = Color.Red
                                rtxAddressGroup.SelectionLength = 0
                            End If

                        ElseIf j < 3 Then

                            If strItem(j) <> "" AndAlso IsNumeric(strItem(j)) = True Then

                                ' 255 fails as well, so "10.0.0.*" passes and "10.255.0.*" marks
                                ' "255".
                                If CDbl(strItem(j)) > 254 Then

                                    rtxAddressGroup.SelectionStart = StartPos(strFull, i, strItem, j)
                                    rtxAddressGroup.SelectionLength = Len(strItem(j))
                                    rtxAddressGroup.SelectionBackColor = Color.Red
                                    rtxAddressGroup.SelectionLength = 0
                                Else
                                    bolValid(j) = False
                                End If

                            Else

                                If strItem(j) <> "" Then

                                    rtxAddressGroup.SelectionStart = StartPos(strFull, i, strItem, j)
                                Else
                                    'before item at lest
                                    rtxAddressGroup.SelectionStart = Math.Max(StartPos(strFull, i, strItem, j) - 1, 0)
                                End If

                                rtxAddressGroup.SelectionLength = Math.Max(Len(strItem(j)), 1)
                                rtxAddressGroup.SelectionBackColor = Color.Red
                                rtxAddressGroup.SelectionLength = 0
                            End If

                        Else                                'j>3

                            ' Parts after the fourth are always marked and their flags never
                            ' cleared, so "1.2.3.*.4" fails.
                            If strItem(j) <> "" Then

                                rtxAddressGroup.SelectionStart = StartPos(strFull, i, strItem, j)
                            Else
                                'before item at lest
                                rtxAddressGroup.SelectionStart = Math.Max(StartPos(strFull, i, strItem, j) - 1, 0)
                            End If

                            rtxAddressGroup.SelectionLength = Math.Max(Len(strItem(j)), 1)
                            rtxAddressGroup.SelectionBackColor = Color.Red
                            rtxAddressGroup.SelectionLength = 0
                        End If

                    Next

                    'item last < 4
                    If strItem.Length < 4 Then

                        ' After the loop j equals strItem.Length, so j - 1 is the last part, which
                        ' shows where the line stops short.
                        If strItem(j - 1) <> "" Then

                            rtxAddressGroup.SelectionStart = StartPos(strFull, i, strItem, j - 1)
                        Else
                            'before item at lest
                            rtxAddressGroup.SelectionStart = Math.Max(StartPos(strFull, i, strItem, j - 1) - 1, 0)
                        End If

                        rtxAddressGroup.SelectionLength = IIf(Len(strItem(j - 1)) = 0, 1, Len(strItem(j - 1)))
                        rtxAddressGroup.SelectionBackColor = Color.Red
                        rtxAddressGroup.SelectionLength = 0
                    End If

                    For j = 0 To Math.Max(3, strItem.Length - 1)

                        If bolValid(j) = True Then

                            rtn = True

                        End If

                    Next j

                End If
            Next i

            isInvalid = rtn

        Catch ex As Exception

            ' The function then returns its default False, so btnOK goes on to save.
            MsgBox(ex.Message)
        End Try
    End Function

    Private Function StartPos(ByVal ar As Array, ByVal cur_i As Integer, ByVal ar1 As Array, ByVal cur_j As Integer) As UInt64

        'return start pos of err point

        Dim i, j As Integer
        Dim rtn As UInt64 = 0

        For i = 0 To cur_i - 1
            rtn = rtn + Len(ar(i)) + 1
        Next i

        For j = 0 To cur_j - 1
            rtn = rtn + Len(ar1(j)) + 1
        Next j

        StartPos = rtn
    End Function

#End Region

End Class
