Imports System.Data.SqlServerCe
Imports System.Globalization

Namespace Data

    ''' <summary>
    ''' Table and column names of the local observation log and the statements run against it.
    ''' The {0}… placeholders take values already made into SQL literals by AsValueString.
    ''' </summary>
    Public Module SqlCeStatements
        ''' <summary>
        ''' The statements below repeat this name literally, so a rename must change them too.
        ''' </summary>
        Public Const SQLTABLENAMEOBBSLOG As String = "TagObservationLog"
        ''' <summary>
        ''' The column returned by the INFORMATION_SCHEMA queries, read by name from each result
        ''' row.
        ''' </summary>
        Public Const SQLTABLEFIELDTABLENAME As String = "TABLE_NAME"
        Public Const SQLTABLEFIELDTAGEPC As String = "TagEPC"
        Public Const SQLTABLEFIELDPORTAL As String = "Portal"
        Public Const SQLTABLEFIELDSTATIONNAME As String = "StationName"
        Public Const SQLTABLEFIELDANTENNA As String = "Antenna"
        Public Const SQLTABLEFIELDOBSTYPE As String = "ObsType"
        Public Const SQLTABLEFIELDUSERID As String = "UserId"
        Public Const SQLTABLEFIELDERRORCODE As String = "ErrorCode"
        Public Const SQLTABLEFIELDCODE1 As String = "Code1"

        ''' <summary>
        ''' Turned into text with the invariant culture, so the date separators and digits do not
        ''' depend on the machine's locale.
        ''' </summary>
        Public Const SQL_DATETIME_FORMAT As String = "yyyy-MM-dd HH:mm:ss.fff"
        Public Const SQL_LIST_TABLES As String = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES"
        Public Const SQL_INFO_TABLES As String = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = {0}"
        Public Const SQL_SELECT_CT_ALL As String = "SELECT COUNT(*) FROM TagObservationLog"
        Public Const SQL_SELECT_CT_EPC As String = "SELECT COUNT(*) FROM TagObservationLog WHERE TagEPC = {0}"
        Public Const SQL_INSERT_OBS As String = "INSERT INTO TagObservationLog (Timestamp, TagEPC, Portal, StationName, Antenna, ObsType, UserId, ErrorCode, Code1) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8})"
        ''' <summary>
        ''' Because IdentKey is an increasing identity, this returns the oldest remaining row, or no
        ''' row on an empty table.
        ''' </summary>
        Public Const SQL_SELECT_NEXT_OBS As String = "SELECT TOP 1 * FROM TagObservationLog ORDER BY IdentKey"
        Public Const SQL_DELETE_IDENT As String = "DELETE FROM TagObservationLog WHERE IdentKey = {0}"
    End Module

    ''' <summary>
    ''' Holds one open connection to a compact database file and runs statements on it.
    ''' </summary>
    Public Class SqlCeConnectionManager

        ''' <summary>
        ''' At most one connection is held. OpenDatabase replaces it and CloseDatabase disposes it.
        ''' </summary>
        Private _conn As SqlCeConnection

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _conn IsNot Nothing AndAlso _conn.State = ConnectionState.Open
            End Get
        End Property

        Public Function OpenDatabase(ConnectString As String) As Boolean
            ' Any previous connection is closed first. A failing Open throws to the caller.
            CloseDatabase()
            _conn = New SqlCeConnection(ConnectString)
            _conn.Open()
            Return IsOpen
        End Function

        Public Sub CloseDatabase()
            If _conn IsNot Nothing Then
                _conn.Close()
                _conn.Dispose()
                _conn = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The caller owns the returned reader and must close it.
        ''' </summary>
        Public Function ExecuteQuery(Sql As String) As SqlCeDataReader
            Return New SqlCeCommand(Sql, _conn).ExecuteReader()
        End Function

        Public Function ExecuteNonQuery(Sql As String) As Integer
            Return New SqlCeCommand(Sql, _conn).ExecuteNonQuery()
        End Function

        ''' <summary>
        ''' The first column of the first row as an Integer; 0 when there is none.
        ''' </summary>
        Public Function ExecuteSingleIntegerQuery(Sql As String) As Integer
            ' ExecuteScalar gives Nothing when there are no rows, and GetIntegerValue maps that or
            ' DBNull to 0.
            Return GetIntegerValue(New SqlCeCommand(Sql, _conn).ExecuteScalar(), 0)
        End Function

        Public Function ExecuteCountQuery(Sql As String) As Integer
            Return ExecuteSingleIntegerQuery(Sql)
        End Function

        ''' <summary>
        ''' A quoted text literal cut to MaxLength; with EmptyAsNull, Nothing or "" gives NULL.
        ''' </summary>
        Public Shared Function AsValueString(Value As String, MaxLength As Integer, EmptyAsNull As Boolean) As String
            ' The text is cut before quotes are doubled, so the stored value keeps at most
            ' MaxLength characters. For example, "a'b" with MaxLength 2 becomes "a'", which is
            ' written as 'a'''.
            If String.IsNullOrEmpty(Value) Then Return If(EmptyAsNull, "NULL", "''")
            If Value.Length > MaxLength Then Value = Value.Substring(0, MaxLength)
            Return "'" & Value.Replace("'", "''") & "'"
        End Function

        Public Shared Function AsValueString(Value As Date, Format As String, EmptyAsNull As Boolean) As String
            ' Date.MinValue counts as empty only when EmptyAsNull is set. Otherwise it is written
            ' as a normal literal.
            If EmptyAsNull AndAlso Value = Date.MinValue Then Return "NULL"
            Return "'" & Value.ToString(Format, CultureInfo.InvariantCulture) & "'"
        End Function

        Public Shared Function AsValueString(Value As Integer) As String
            ' The invariant culture keeps the digits plain, so -5 gives -5.
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function GetStringValue(Value As Object, DefaultValue As String, Optional Trim As Boolean = False) As String
            ' Nothing and DBNull both give DefaultValue. Trimming is applied only when asked for.
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return DefaultValue
            Return If(Trim, Value.ToString().Trim(), Value.ToString())
        End Function

        Public Shared Function GetIntegerValue(Value As Object, DefaultValue As Integer) As Integer
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return DefaultValue
            ' Accepts any numeric type Convert can handle. A value outside the Integer range
            ' throws OverflowException.
            Return Convert.ToInt32(Value, CultureInfo.InvariantCulture)
        End Function

        Public Shared Function GetDateValue(Value As Object, DefaultValue As Date) As Date
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return DefaultValue
            ' A Date is returned as it is. Anything else is parsed as text with the invariant
            ' culture, and unparsable text throws FormatException.
            If TypeOf Value Is Date Then Return CDate(Value)
            Return Date.Parse(Value.ToString(), CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
