Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes a separator line into today's log file (log\BRAVANIAyyyyMMdd.log, the file
    ''' WriteLogList saves to), so a newly connected station is easy to find in it. Like
    ''' WriteLogList it writes only when LogListSaveFile is on, and a failure is swallowed.
    ''' </summary>
    Public Sub LogMark()
        Const FUN_NAME As String = "WriteLogList"

        ' Same lock as WriteLogList, so the mark never lands inside another line.
        System.Threading.Monitor.Enter(FUN_NAME)
        Try
            If g_Setting.LogListSaveFile = True Then
                Dim FilePath As String = StartupDirectory & "\" & "log\BRAVANIA" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                Dim sw As StreamWriter = New StreamWriter(New FileStream(FilePath, FileMode.Append), System.Text.Encoding.Default)
                sw.WriteLine(Format(Now, "G") & " " & "".PadRight(60, "-"c))
                sw.Close()
            End If
        Catch ex As Exception

        Finally
            System.Threading.Monitor.Exit(FUN_NAME)
        End Try
    End Sub

End Class
