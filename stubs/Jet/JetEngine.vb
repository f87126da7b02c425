' Stand-in for JRO.JetEngine (Microsoft Jet and Replication Objects, COM): CompactDatabase
' writes a compacted copy of the database file named in the source connection string to the
' file named in the destination connection string (SQLite VACUUM INTO).
Imports System.IO
Imports Mono.Data.Sqlite

Namespace JRO

    Public Class JetEngine

        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Dim src As String = Jet.JetConnection.DataSourceOf(SourceConnection)
            Dim dst As String = Jet.JetConnection.DataSourceOf(Destconnection)
            If Not File.Exists(src) Then Throw New FileNotFoundException("Could not find file '" & src & "'.", src)
            If File.Exists(dst) Then Throw New IOException("Database '" & dst & "' already exists.")
            ' Opened in the mode the program's connections use, so that no other connection has to
            ' be closed for it.
            Using c As New SqliteConnection("Data Source=" & src & ";Version=3;Journal Mode=WAL;")
                c.Open()
                Using cmd As SqliteCommand = c.CreateCommand()
                    cmd.CommandText = "PRAGMA busy_timeout = 10000"
                    cmd.ExecuteNonQuery()
                    ' The write-ahead log is folded into the file and emptied, so the file can be
                    ' moved afterwards without a stale log beside it.
                    cmd.CommandText = "PRAGMA wal_checkpoint(TRUNCATE)"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "VACUUM INTO ?"
                    Dim p As SqliteParameter = cmd.CreateParameter()
                    p.Value = dst
                    cmd.Parameters.Add(p)
                    cmd.ExecuteNonQuery()
                End Using
                c.Close()
            End Using
            SqliteConnection.ClearAllPools()
        End Sub

    End Class

End Namespace
