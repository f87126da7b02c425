' Stand-in for the Microsoft Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): a connection to the
' database file named in the connection, a command and a reader. The file is an SQLite database
' (it keeps the .mdb name) run through Mono.Data.Sqlite; the Jet SQL is translated by JetSql.
' No database password is checked.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Jet

    Public Class JetConnection
        Implements IDisposable

        Private m_Conn As SqliteConnection
        Private m_DataSource As String
        Private m_BusyTimeout As Integer = 1000

        ' connection: a Jet connection string ("Provider=...;Data Source=x.mdb;...") or a file path
        Public Sub New(ByVal connection As String)
            m_DataSource = DataSourceOf(connection)
        End Sub

        Public ReadOnly Property DataSource() As String
            Get
                Return m_DataSource
            End Get
        End Property

        ' Milliseconds a statement waits for a lock held by another connection.
        Public Property BusyTimeout() As Integer
            Get
                Return m_BusyTimeout
            End Get
            Set(ByVal value As Integer)
                m_BusyTimeout = value
                If Not m_Conn Is Nothing Then RunRaw("PRAGMA busy_timeout = " & CStr(value))
            End Set
        End Property

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return Not m_Conn Is Nothing AndAlso m_Conn.State = ConnectionState.Open
            End Get
        End Property

        ' Opens the file. Like Jet it fails when the file does not exist.
        Public Sub Open()
            If Not File.Exists(m_DataSource) Then
                Throw New FileNotFoundException("Could not find file '" & m_DataSource & "'.", m_DataSource)
            End If
            ' Write-ahead logging lets readers go on while another connection writes, as Jet's page
            ' locks do; it is named here because the connection would otherwise switch it off.
            Dim c As New SqliteConnection("Data Source=" & m_DataSource & ";Version=3;Journal Mode=WAL;Default Timeout=" & CStr(Math.Max(1, m_BusyTimeout \ 1000)) & ";")
            Try
                c.Open()
                m_Conn = c
                RunRaw("PRAGMA busy_timeout = " & CStr(m_BusyTimeout))
            Catch
                m_Conn = Nothing
                c.Dispose()
                Throw
            End Try
        End Sub

        Public Sub Close()
            If Not m_Conn Is Nothing Then
                m_Conn.Close()
                m_Conn.Dispose()
                m_Conn = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ' A command for Jet SQL; values() fill the "?" placeholders in order.
        Public Function CreateCommand(ByVal sql As String, ByVal ParamArray values() As Object) As JetCommand
            Return New JetCommand(Me, sql, values)
        End Function

        Friend ReadOnly Property Inner() As SqliteConnection
            Get
                If m_Conn Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
                Return m_Conn
            End Get
        End Property

        ' Runs SQLite SQL as it is (no Jet translation).
        Public Function RunRaw(ByVal sql As String) As Integer
            Using cmd As SqliteCommand = Inner.CreateCommand()
                cmd.CommandText = sql
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ' True when ex says the file is locked by another connection.
        Public Shared Function IsLocked(ByVal ex As Exception) As Boolean
            Dim sx As SqliteException = TryCast(ex, SqliteException)
            If sx Is Nothing Then Return False
            Dim code As Integer = CInt(sx.ErrorCode)
            Return code = 5 OrElse code = 6 OrElse sx.Message.IndexOf("locked", StringComparison.OrdinalIgnoreCase) >= 0 _
                OrElse sx.Message.IndexOf("busy", StringComparison.OrdinalIgnoreCase) >= 0
        End Function

        ' The file named by "Data Source=" (or the text itself), with this system's separators.
        Public Shared Function DataSourceOf(ByVal connection As String) As String
            Dim path As String = connection
            For Each part As String In connection.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(part.Substring(0, eq).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    path = part.Substring(eq + 1).Trim()
                End If
            Next
            Return LocalPath(path)
        End Function

        Public Shared Function LocalPath(ByVal path As String) As String
            If path Is Nothing Then Return path
            path = path.Trim().Trim(""""c)
            If IO.Path.DirectorySeparatorChar <> "\"c Then path = path.Replace("\"c, IO.Path.DirectorySeparatorChar)
            Return path
        End Function

        ' Makes the database file from an SQL script when the file is missing. Returns True when
        ' the file was made.
        Public Shared Function CreateFromScript(ByVal dbPath As String, ByVal scriptPath As String) As Boolean
            dbPath = LocalPath(dbPath)
            scriptPath = LocalPath(scriptPath)
            If File.Exists(dbPath) Then Return False
            Dim dir As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(dbPath))
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Dim script As String = File.ReadAllText(scriptPath)
            ' Built under a temporary name, so a failed script leaves no half-made file.
            Dim tmp As String = dbPath & ".new"
            If File.Exists(tmp) Then File.Delete(tmp)
            Using c As New SqliteConnection("Data Source=" & tmp & ";Version=3;")
                c.Open()
                Using cmd As SqliteCommand = c.CreateCommand()
                    cmd.CommandText = "BEGIN;" & vbLf & script & vbLf & ";COMMIT;"
                    cmd.ExecuteNonQuery()
                End Using
                c.Close()
            End Using
            SqliteConnection.ClearAllPools()
            File.Move(tmp, dbPath)
            Return True
        End Function

        ' A .NET value as SQLite stores it: dates as sortable text, Booleans as -1/0.
        Friend Shared Function ToStore(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Date Then Return CDate(value).ToString(JetSql.StoreDateFormat, CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
            Return value
        End Function

    End Class

    Public Class JetCommand

        Private m_Connection As JetConnection
        Private m_Sql As String
        Private m_Values() As Object

        Friend Sub New(ByVal connection As JetConnection, ByVal sql As String, ByVal values() As Object)
            m_Connection = connection
            m_Sql = sql
            m_Values = values
        End Sub

        Private Function Build() As SqliteCommand
            Dim cmd As SqliteCommand = m_Connection.Inner.CreateCommand()
            cmd.CommandText = JetSql.Translate(m_Sql)
            If Not m_Values Is Nothing Then
                For Each v As Object In m_Values
                    Dim p As SqliteParameter = cmd.CreateParameter()
                    p.Value = JetConnection.ToStore(v)
                    cmd.Parameters.Add(p)
                Next
            End If
            Return cmd
        End Function

        ' Rows affected.
        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = Build()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As JetDataReader
            Dim cmd As SqliteCommand = Build()
            Return New JetDataReader(cmd, cmd.ExecuteReader())
        End Function

        ' The first column of the first row; Nothing when there is no row, DBNull when it is NULL.
        Public Function ExecuteScalar() As Object
            Using r As JetDataReader = ExecuteReader()
                If r.Read() Then Return r.GetValue(0)
                Return Nothing
            End Using
        End Function

    End Class

End Namespace
