' Fills the trend form's header menu from one LOG_HEAD row, selected by m_LogID, and keeps a row
' of checkboxes packed side by side on resize. mnuHeaderSetup reads the row and picks the first
' gas with a positive ratio. It writes that gas's name and ratio, plus the LEL, ppm and volume
' limits, into the menu captions. A missing row or any error leaves those captions blank, and
' Finally disconnects the connection whenever one was created.
Option Strict Off
Option Explicit On

Imports DockingPC2.General
Partial Public Class frmTrend
	Inherits System.Windows.Forms.Form

	Structure POINTAPI
		Dim X As Integer
		Dim Y As Integer
	End Structure

    Private Sub mnuHeaderSetup()
        Dim cn As OleDbCon = Nothing
        Dim rs As System.Data.Common.DbDataReader
        Dim sql As String
        Dim i As Integer
        Dim j As Int16
        Dim strData As String

        Try
            cn = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            ' The GetValue indexes below depend on this column order: 0-5 are the limits, 6-11 the
            ' ratios and 12-17 the names.
            sql = "SELECT "
            sql &= "LEL_LO ,"
            sql &= "LEL_HI ,"
            sql &= "PPM_LO ,"
            sql &= "PPM_HI ,"
            sql &= "VOL_LO ,"
            sql &= "VOL_HI ,"
            sql &= "GAS1RATIO ,GAS2RATIO ,GAS3RATIO ,GAS4RATIO ,GAS5RATIO ,GAS6RATIO ,"
            sql &= "GAS1NAME ,GAS2NAME ,GAS3NAME ,GAS4NAME ,GAS5NAME ,GAS6NAME "

            sql &= " FROM LOG_HEAD"
            sql &= " WHERE SEQNO = " & m_LogID

            rs = cn.SelectSql(sql)

            If rs.Read = True Then
                ' Scans the ratio columns for the first positive one; when none is positive, j
                ' ends at 12 and the next line raises an error so the Catch blanks the menu.
                For j = 6 To 11
                    If rs.GetValue(j) > 0 Then Exit For
                Next
                If j > 11 Then Err.Raise(vbObjectError + 513, , "blank")
                ' i is the gas number 1-6, so its ratio is at column i+5 and its name six columns
                ' later; e.g. GAS3RATIO first positive gives j=8, i=3, ratio column 8, name column
                ' 14.
                i = j - 5
                MenuItem1.Text = ">>> " & rs.GetValue(i + 5 + 6) & " <<<"
                MenuItem2.Text = "Ratio " & rs.GetValue(i + 5)

                ' Either of these two values is shown as asterisks instead of a number, and the
                ' same check repeats for each limit column.
                If rs.GetValue(0) = -121 Or rs.GetValue(0) = -101 Then
                    strData = "*****"
                Else
                    strData = Format(rs.GetValue(0), "#0")
                End If
                ' Pads the value on the left to ten characters, right-aligning it after the label.
                MenuItem4.Text = "LEL 1st " & strData.PadLeft(10, " "c)

                If rs.GetValue(1) = -121 Or rs.GetValue(1) = -101 Then
                    strData = "*****"
                Else
                    strData = Format(rs.GetValue(1), "#0")
                End If
                MenuItem5.Text = "LEL 2nd " & strData.PadLeft(10, " "c)

                If rs.GetValue(2) = -121 Or rs.GetValue(2) = -101 Then
                    strData = "*****"
                Else
                    strData = Format(rs.GetValue(2), "#0")
                End If
                MenuItem6.Text = "ppm 1st " & strData.PadLeft(10, " "c)

                If rs.GetValue(3) = -121 Or rs.GetValue(3) = -101 Then
                    strData = "*****"
                Else
                    strData = Format(rs.GetValue(3), "#0")
                End If
                MenuItem7.Text = "ppm 2nd " & strData.PadLeft(10, " "c)

                If rs.GetValue(4) = -121 Or rs.GetValue(4) = -101 Then
                    strData = "*****"
                Else
                    ' Volume limits keep two decimals, while LEL and ppm are rounded to whole
                    ' numbers.
                    strData = Format(rs.GetValue(4), "#0.00")
                End If
                MenuItem8.Text = "vol 1st " & strData.PadLeft(10, " "c)

                If rs.GetValue(5) = -121 Or rs.GetValue(5) = -101 Then
                    strData = "*****"
                Else
                    strData = Format(rs.GetValue(5), "#0.00")
                End If
                MenuItem9.Text = "vol 2nd " & strData.PadLeft(10, " "c)
            Else
                ' With no matching row, the captions are cleared instead of keeping their earlier
                ' text.
                MenuItem1.Text = ""
                MenuItem2.Text = ""
                MenuItem4.Text = ""
                MenuItem5.Text = ""
                MenuItem6.Text = ""
                MenuItem7.Text = ""
                MenuItem8.Text = ""
                MenuItem9.Text = ""
            End If
            rs.Close()

        Catch ex As Exception
            ' The error is logged, and then the captions are cleared just as for a missing row.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            MenuItem1.Text = ""
            MenuItem2.Text = ""
            MenuItem4.Text = ""
            MenuItem5.Text = ""
            MenuItem6.Text = ""
            MenuItem7.Text = ""
            MenuItem8.Text = ""
            MenuItem9.Text = ""
            Exit Sub
        Finally
            If Not cn Is Nothing Then
                cn.Disconnect()
            End If
        End Try

    End Sub

    Private Sub frmTrend_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        g_ConfirmExist = True
    End Sub

    Private Sub frmTrend_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Each Left is set from the box before it, so these lines must run in this order; chkData0
        ' keeps its own position.
        chkData1.Left = chkData0.Left + chkData0.Width
        chkData2.Left = chkData1.Left + chkData1.Width
        chkData3.Left = chkData2.Left + chkData2.Width
        chkData4.Left = chkData3.Left + chkData3.Width
        chkData5.Left = chkData4.Left + chkData4.Width
    End Sub
#Region " Windows Form Designer generated code "
#End Region
End Class
