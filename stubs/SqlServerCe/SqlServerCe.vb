' Stand-in for System.Data.SqlServerCe (Windows only): the engine, connection, command and reader
' that TagObservationStore and RenleTro.Data call, handing on to Debian's Mono.Data.Sqlite. It
' translates only what SQLite lacks: IDENTITY(1,1) keys, INFORMATION_SCHEMA.TABLES and TOP n.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeEngine : Implements IDisposable
        Private ReadOnly _connectionString As String

        Public Sub New(ConnectionString As String)
            _connectionString = ConnectionString
        End Sub

        Public Sub CreateDatabase()
            Dim file As String = New SqliteConnectionStringBuilder(_connectionString).DataSource
            ' SQL Server Compact also refuses an existing file, but it throws SqlCeException; here
            ' the error is an InvalidOperationException, so a Catch for SqlCeException does not
            ' see it.
            If IO.File.Exists(file) Then Throw New InvalidOperationException("The database file already exists: " & file)
            SqliteConnection.CreateFile(file)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlCeConnection : Implements IDisposable
        Friend ReadOnly Inner As SqliteConnection

        Public Sub New(ConnectionString As String)
            Inner = New SqliteConnection(ConnectionString)
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand(Nothing, Me)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeCommand : Implements IDisposable
        Public Property CommandText As String
        Public Property Connection As SqlCeConnection

        Public Sub New(CommandText As String, Connection As SqlCeConnection)
            Me.CommandText = CommandText
            Me.Connection = Connection
        End Sub

        ''' <summary>
        ''' Rewrites the SQL Server Compact forms SQLite does not know.
        ''' </summary>
        Public Shared Function Translate(Sql As String) As String
            ' Only an int key with seed and step 1,1 followed by PRIMARY KEY is rewritten; any
            ' other IDENTITY form reaches SQLite as written.
            Sql = Regex.Replace(Sql, "\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            Sql = Regex.Replace(Sql, "\bINFORMATION_SCHEMA\.TABLES\b", "(SELECT name AS TABLE_NAME FROM sqlite_master WHERE type = 'table')", RegexOptions.IgnoreCase)
            ' Only a TOP at the very start of the statement becomes a LIMIT appended at the end:
            ' "SELECT TOP (5) Name FROM T;" gives "SELECT Name FROM T LIMIT 5". A TOP inside a
            ' subquery reaches SQLite unchanged.
            Dim top As Match = Regex.Match(Sql, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase)
            If top.Success Then Sql = "SELECT " & Sql.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(1).Value
            Return Sql
        End Function

        Private Function Prepare() As SqliteCommand
            Return New SqliteCommand(Translate(CommandText), Connection.Inner)
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = Prepare()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd = Prepare()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Return New SqlCeDataReader(Prepare().ExecuteReader())
        End Function

        ''' <summary>
        ''' Empty, because no SQLite command lives between calls: each Execute method builds its own
        ''' from CommandText and Connection when it is called.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Reads through the SQLite reader it wraps.
    ''' </summary>
    Public Class SqlCeDataReader : Inherits DbDataReader
        Private ReadOnly r As SqliteDataReader

        Friend Sub New(Reader As SqliteDataReader)
            r = Reader
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return r(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides Sub Close()
            r.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return r.GetBoolean(i)
        End Function
        Public Overrides Function GetByte(i As Integer) As Byte
            Return r.GetByte(i)
        End Function
        Public Overrides Function GetBytes(i As Integer, o As Long, buf As Byte(), bo As Integer, len As Integer) As Long
            Return r.GetBytes(i, o, buf, bo, len)
        End Function
        Public Overrides Function GetChar(i As Integer) As Char
            Return r.GetChar(i)
        End Function
        Public Overrides Function GetChars(i As Integer, o As Long, buf As Char(), bo As Integer, len As Integer) As Long
            Return r.GetChars(i, o, buf, bo, len)
        End Function
        Public Overrides Function GetDataTypeName(i As Integer) As String
            Return r.GetDataTypeName(i)
        End Function
        Public Overrides Function GetDateTime(i As Integer) As Date
            Return r.GetDateTime(i)
        End Function
        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return r.GetDecimal(i)
        End Function
        Public Overrides Function GetDouble(i As Integer) As Double
            Return r.GetDouble(i)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return r.GetEnumerator()
        End Function
        Public Overrides Function GetFieldType(i As Integer) As Type
            Return r.GetFieldType(i)
        End Function
        Public Overrides Function GetFloat(i As Integer) As Single
            Return r.GetFloat(i)
        End Function
        Public Overrides Function GetGuid(i As Integer) As Guid
            Return r.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(i As Integer) As Short
            Return r.GetInt16(i)
        End Function
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return r.GetInt32(i)
        End Function
        Public Overrides Function GetInt64(i As Integer) As Long
            Return r.GetInt64(i)
        End Function
        Public Overrides Function GetName(i As Integer) As String
            Return r.GetName(i)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetString(i As Integer) As String
            Return r.GetString(i)
        End Function
        Public Overrides Function GetValue(i As Integer) As Object
            Return r.GetValue(i)
        End Function
        Public Overrides Function GetValues(values As Object()) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return r.IsDBNull(i)
        End Function
    End Class

End Namespace
