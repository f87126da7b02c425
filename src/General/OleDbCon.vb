Option Explicit On

Imports System.Data.Common
Imports System.Globalization
Imports Jet

Namespace General
''' <summary>
''' One connection to a database file (the log database or the system database). The
''' constructor opens it; Disconnect closes it. SQL text is written in the Jet dialect.
''' </summary>
Public Class OleDbCon

    Private m_Conn As JetConnection
    Private m_WaitingTime As Long
    Private m_ReconnectCount As Integer
    ' Open savepoints of Begin (sub transactions).
    Private m_SubTrans As Integer = 0

    ''' <summary>
    ''' Opens dataSource. While the file is locked by another user it waits waitingTime ms and
    ''' tries again, reconnectCount times, then throws. The password is not checked.
    ''' </summary>
    Public Sub New(ByVal dataSource As String, ByVal password As String, ByVal waitingTime As Long, ByVal reconnectCount As Integer)
        m_WaitingTime = waitingTime
        m_ReconnectCount = reconnectCount
        Dim tries As Integer = 0
        Do
            Dim conn As New JetConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dataSource)
            ' A statement waits as long as the connection would be retried.
            conn.BusyTimeout = CInt(Math.Max(waitingTime, 1) * Math.Max(reconnectCount, 1))
            Try
                conn.Open()
                m_Conn = conn
                Exit Do
            Catch ex As Exception
                conn.Close()
                tries += 1
                If Not JetConnection.IsLocked(ex) OrElse tries > reconnectCount Then Throw
                System.Threading.Thread.Sleep(CInt(waitingTime))
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Runs a query and returns its reader. values fill the "?" placeholders in order.
    ''' </summary>
    Public Function SelectSql(ByVal sql As String, ByVal ParamArray values() As Object) As DbDataReader
        Return m_Conn.CreateCommand(sql, values).ExecuteReader()
    End Function

    ''' <summary>
    ''' The first column of the first row: Nothing when there is no row, DBNull.Value when NULL.
    ''' </summary>
    Public Function SelectSqlScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Return m_Conn.CreateCommand(sql, values).ExecuteScalar()
    End Function

    ''' <summary>
    ''' Runs an INSERT, UPDATE or DELETE and returns the number of rows affected.
    ''' </summary>
    Public Function ExecuteSql(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Return m_Conn.CreateCommand(sql, values).ExecuteNonQuery()
    End Function

    Public Sub BeginTrans()
        m_Conn.RunRaw("BEGIN IMMEDIATE")
        m_SubTrans = 0
    End Sub

    Public Sub CommitTrans()
        m_Conn.RunRaw("COMMIT")
        m_SubTrans = 0
    End Sub

    Public Sub RollbackTrans()
        m_Conn.RunRaw("ROLLBACK")
        m_SubTrans = 0
    End Sub

    ''' <summary>
    ''' Opens a sub transaction inside the open transaction (a transaction of its own when none
    ''' is open). It is closed by CommitSubTrans or RollbackSubTrans.
    ''' </summary>
    Public Sub Begin()
        m_SubTrans += 1
        m_Conn.RunRaw("SAVEPOINT SUBTRANS" & CStr(m_SubTrans))
    End Sub

    Public Sub CommitSubTrans()
        If m_SubTrans <= 0 Then Exit Sub
        m_Conn.RunRaw("RELEASE SUBTRANS" & CStr(m_SubTrans))
        m_SubTrans -= 1
    End Sub

    ''' <summary>
    ''' Undoes the work of the sub transaction only; the outer transaction stays open. Does
    ''' nothing when no sub transaction is open.
    ''' </summary>
    Public Sub RollbackSubTrans()
        If m_SubTrans <= 0 Then Exit Sub
        m_Conn.RunRaw("ROLLBACK TO SUBTRANS" & CStr(m_SubTrans))
        m_Conn.RunRaw("RELEASE SUBTRANS" & CStr(m_SubTrans))
        m_SubTrans -= 1
    End Sub

    ''' <summary>
    ''' Closes the connection. An open transaction is rolled back.
    ''' </summary>
    Public Sub Disconnect()
        If Not m_Conn Is Nothing Then
            m_Conn.Close()
            m_Conn = Nothing
        End If
        m_SubTrans = 0
    End Sub

    ''' <summary>
    ''' Makes the database file dbPath from the SQL script scriptPath when the file is missing.
    ''' </summary>
    Public Shared Function CreateDatabase(ByVal dbPath As String, ByVal scriptPath As String) As Boolean
        Return JetConnection.CreateFromScript(dbPath, scriptPath)
    End Function

    '--- values as complete Jet SQL literals ---

    Public Function Val2SqlStr(ByVal value As String) As String
        If value Is Nothing Then Return "''"
        Return "'" & value.Replace("'", "''") & "'"
    End Function

    Public Function Val2SqlStr(ByVal value As Date) As String
        Return "#" & value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
    End Function

    Public Function Val2SqlStr(ByVal value As Boolean) As String
        Return If(value, "True", "False")
    End Function

    Public Function Val2SqlStr(ByVal value As Integer) As String
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

    Public Function Val2SqlStr(ByVal value As Short) As String
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

    Public Function Val2SqlStr(ByVal value As Long) As String
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

    Public Function Val2SqlStr(ByVal value As Single) As String
        Return value.ToString("R", CultureInfo.InvariantCulture)
    End Function

    Public Function Val2SqlStr(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return "NULL"
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.String, TypeCode.Char
                Return Val2SqlStr(CStr(value))
            Case TypeCode.DateTime
                Return Val2SqlStr(CDate(value))
            Case TypeCode.Boolean
                Return Val2SqlStr(CBool(value))
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                Return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture)
            Case TypeCode.Single
                Return Val2SqlStr(CSng(value))
            Case TypeCode.Double
                Return CDbl(value).ToString("R", CultureInfo.InvariantCulture)
            Case TypeCode.Decimal
                Return CDec(value).ToString(CultureInfo.InvariantCulture)
            Case Else
                Return Val2SqlStr(value.ToString())
        End Select
    End Function

End Class
End Namespace
