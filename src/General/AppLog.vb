Imports System.IO

Namespace General

    ''' <summary>
    ''' The program's own log. Lines go to a daily file StartupDirectory\log\AppLogyyyyMMdd.log.
    ''' RELEASE, SECONDARY and WARN lines are always written; DEBUG lines only while Mode is DEBUG
    ''' (Ctrl+D on the main window). Worker threads write too, so every write holds a lock.
    ''' </summary>
    Public Class AppLog

        Public Enum EnumLogMode As Short
            RELEASE = 0
            ' Also passed to WriteLogList as its mode 1 (shown in the log list).
            SECONDARY = 1
            DEBUG = 2
            WARN = 3
        End Enum

        Private m_Mode As EnumLogMode = EnumLogMode.RELEASE
        Private ReadOnly m_Lock As New Object

        Public Sub New()

        End Sub

        Public Property Mode() As EnumLogMode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As EnumLogMode)
                m_Mode = value
            End Set
        End Property

        '---------------------------------------------------
        ' Purpose: Write one line to today's log file.
        '
        ' Accepts: mode: kind of the line; DEBUG lines are dropped unless Mode is DEBUG
        '          text: the line
        '
        ' Returns: None. A failure to write is swallowed so logging never breaks the caller.
        '---------------------------------------------------
        Public Sub WriteLine(ByVal mode As EnumLogMode, ByVal text As String)
            If mode = EnumLogMode.DEBUG AndAlso m_Mode <> EnumLogMode.DEBUG Then Exit Sub

            SyncLock m_Lock
                Try
                    Dim folder As String = StartupDirectory & "\log"
                    If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
                    Dim fn As String = folder & "\AppLog" & Format(Now, "yyyyMMdd") & ".log"
                    Using sw As New StreamWriter(fn, True, System.Text.Encoding.Default)
                        sw.WriteLine(Format(Now, "yyyy/MM/dd HH:mm:ss") & " [" & mode.ToString() & "] " & text)
                    End Using
                Catch ex As Exception

                End Try
            End SyncLock
        End Sub

    End Class

End Namespace
