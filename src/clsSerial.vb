''' <summary>
''' Opens the serial port with DTR and RTS raised, logs the result, and keeps its own reference to
''' the base stream. SerialOpen logs any open failure and does not rethrow it, so callers must check
''' IsOpen. nowOpen records a successful SerialOpen. When disposing, Dispose uses it to close the
''' saved stream only if the port was opened here but no longer reports open. Then it calls the base
''' Dispose and ignores exceptions from both steps.
''' </summary>
Public Class clsSerial
    Inherits System.IO.Ports.SerialPort

    Private nowOpen As Boolean = False
    Private SafeBaseStream As System.IO.Stream = Nothing

    Public Sub SerialOpen()
        Try
            Open()
            DtrEnable = True
            RtsEnable = True
            nowOpen = True
            SafeBaseStream = BaseStream
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, PortName & " Open")
        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "In clsSerial Dispose " & nowOpen & " - " & disposing & " - " & IsOpen)
        If nowOpen And Not IsOpen Then
            Try
                nowOpen = False

                If disposing Then
                    SafeBaseStream.Close()
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "SafeBaseStream.Close ")
                End If

            Catch ex As UnauthorizedAccessException

            Catch ex As Exception

            End Try
        End If

        Try
            MyBase.Dispose(disposing)
        Catch ex As UnauthorizedAccessException

        Catch ex As Exception

        End Try
    End Sub
End Class
