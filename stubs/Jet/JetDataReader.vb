' Stand-in for the Jet OLE DB data reader: reads the rows of an SQLite query and returns the
' values as Jet would (dates stored as text come back as Date, NULL as DBNull).
Imports System.Collections
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Jet

    Public Class JetDataReader
        Inherits DbDataReader

        Private m_Cmd As SqliteCommand
        Private m_Reader As SqliteDataReader
        Private Shared ReadOnly s_Stored As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$")

        Friend Sub New(ByVal cmd As SqliteCommand, ByVal reader As SqliteDataReader)
            m_Cmd = cmd
            m_Reader = reader
        End Sub

        ' A stored date text is returned as a Date.
        Private Shared Function FromStore(ByVal v As Object) As Object
            Dim s As String = TryCast(v, String)
            ' Any text value of exactly this shape comes back as a Date, even from a text column,
            ' whereas the Jet provider returns the String of a Text field unchanged.
            If s IsNot Nothing AndAlso s.Length = 19 AndAlso s_Stored.IsMatch(s) Then
                Dim d As Date
                If Date.TryParseExact(s, JetSql.StoreDateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            End If
            Return v
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return FromStore(m_Reader.GetValue(ordinal))
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        ' Column names compare without regard to case, as in Jet.
        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            ' Only a case-insensitive match is tried and the first such column wins, while the
            ' OleDb reader first looks for an exact-case match.
            For i As Integer = 0 To m_Reader.FieldCount - 1
                If String.Equals(m_Reader.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return m_Reader.GetName(ordinal)
        End Function

        Public Overrides Function Read() As Boolean
            Return m_Reader.Read()
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return m_Reader.IsDBNull(ordinal)
        End Function

        Public Overrides ReadOnly Property HasRows() As Boolean
            Get
                Return m_Reader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount() As Integer
            Get
                Return m_Reader.FieldCount
            End Get
        End Property

        Public Overrides Sub Close()
            If Not m_Reader Is Nothing Then m_Reader.Close()
            If Not m_Cmd Is Nothing Then m_Cmd.Dispose() : m_Cmd = Nothing
        End Sub

        Public Overrides ReadOnly Property IsClosed() As Boolean
            Get
                Return m_Reader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected() As Integer
            Get
                Return m_Reader.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides Function NextResult() As Boolean
            ' Always False, so no later result set is ever reached, unlike the OleDb reader, which
            ' moves to the next result when the command returned more than one.
            Return False
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return m_Reader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return m_Reader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return m_Reader.GetSchemaTable()
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            ' The typed getters go through Convert, so -1/0 or date text are accepted, while the
            ' OleDb reader does no conversion and throws InvalidCastException on a mismatched
            ' type.
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return m_Reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return m_Reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return m_Reader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return Convert.ToString(GetValue(ordinal))
        End Function

    End Class

End Namespace
