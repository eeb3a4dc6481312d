' Stand-in for the Access (Jet) engine behind System.Data.OleDb, which Mono lacks. These types
' are compiled into the plug-in and take the place of System.Data's; they hand on to SQLite
' through System.Data.SQLite. A .mdb here is a SQLite file; DATE columns hold Jet's day numbers
' and come back as DateTime.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb
    Public Enum OleDbType
        SmallInt = 2
        [Integer] = 3
        [Single] = 4
        [Double] = 5
        Currency = 6
        [Date] = 7
        [Boolean] = 11
        WChar = 130
        VarChar = 200
    End Enum

    Public Class OleDbException
        Inherits Exception
        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class OleDbConnection
        Implements IDisposable
        Friend Inner As SQLiteConnection
        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
            End Get
        End Property

        Public ReadOnly Property DataSource As String
            Get
                Dim file = Regex.Match(ConnectionString, "Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
                Return file.Replace("\"c, Path.DirectorySeparatorChar)
            End Get
        End Property

        ''' <summary>Opens the file only when it is a SQLite database, as Jet refuses what is not its own.</summary>
        Public Sub Open()
            Dim file = DataSource
            If Not IO.File.Exists(file) Then Throw New OleDbException($"Could not find file '{file}'.", Nothing)
            Dim header(15) As Byte
            Using fs = IO.File.OpenRead(file)
                fs.Read(header, 0, 16)
            End Using
            If Text.Encoding.ASCII.GetString(header) <> "SQLite format 3" & vbNullChar Then
                Throw New OleDbException("Unrecognized database format '" & file & "'.", Nothing)
            End If
            JetSql.RegisterFunctions()
            Inner = New SQLiteConnection($"Data Source={file};Default Timeout=30")
            Inner.Open()
        End Sub

        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Close() : Inner.Dispose()
            Inner = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            ' Before Open, Inner is Nothing and this throws NullReferenceException, where
            ' OleDbConnection throws InvalidOperationException.
            Return New OleDbTransaction(Inner.BeginTransaction())
        End Function

        Friend Function ObjectType(name As String) As String
            Using cmd As New SQLiteCommand("SELECT type FROM sqlite_master WHERE name = ? COLLATE NOCASE", Inner)
                cmd.Parameters.Add(New SQLiteParameter With {.Value = name})
                Return TryCast(cmd.ExecuteScalar(), String)
            End Using
        End Function

        ''' <summary>Declared type of each column of a table or view, in order.</summary>
        Friend Function ColumnTypes(name As String) As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            Using cmd As New SQLiteCommand($"PRAGMA table_info([{name}])", Inner), r = cmd.ExecuteReader()
                While r.Read()
                    result.Add(New KeyValuePair(Of String, String)(CStr(r("name")), If(IsDBNull(r("type")), "", CStr(r("type")))))
                End While
            End Using
            Return result
        End Function

        Friend Shared Function TypeCode(declared As String) As OleDbType
            Dim t = declared.ToUpperInvariant()
            If t.StartsWith("DATE") OrElse t.StartsWith("TIME") Then Return OleDbType.Date
            If t.StartsWith("SHORT") OrElse t.StartsWith("SMALLINT") OrElse t.StartsWith("BYTE") Then Return OleDbType.SmallInt
            If t.StartsWith("LONG") OrElse t.StartsWith("INT") OrElse t.StartsWith("COUNTER") Then Return OleDbType.Integer
            If t.StartsWith("DOUBLE") OrElse t.StartsWith("REAL") OrElse t.StartsWith("FLOAT") OrElse t.StartsWith("NUM") OrElse
                t.StartsWith("SINGLE") OrElse t.StartsWith("DECIMAL") Then Return OleDbType.Double
            If t.StartsWith("YESNO") OrElse t.StartsWith("BIT") OrElse t.StartsWith("BOOL") Then Return OleDbType.Boolean
            Return OleDbType.WChar
        End Function

        ''' <summary>"Tables" (TABLE_NAME is column 2, TABLE_TYPE "TABLE" or "VIEW") and "Columns" (with DATA_TYPE).</summary>
        Public Function GetSchema(collectionName As String, Optional restrictionValues As String() = Nothing) As DataTable
            Dim objects As New List(Of String())
            Using cmd As New SQLiteCommand("SELECT name, type FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' ORDER BY name", Inner),
                r = cmd.ExecuteReader()
                While r.Read()
                    objects.Add({CStr(r(0)), If(CStr(r(1)) = "view", "VIEW", "TABLE")})
                End While
            End Using
            Dim dt As New DataTable(collectionName)
            For Each c In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME"}
                dt.Columns.Add(c, GetType(String))
            Next
            If collectionName.Equals("Tables", StringComparison.OrdinalIgnoreCase) Then
                dt.Columns.Add("TABLE_TYPE", GetType(String))
                ' Only the table-type restriction is honoured, and only for Tables; the real
                ' provider also filters by catalog, schema and table name, and filters the Columns
                ' collection by table and column name.
                Dim wanted = If(restrictionValues IsNot Nothing AndAlso restrictionValues.Length > 3, restrictionValues(3), Nothing)
                For Each o In objects
                    If wanted Is Nothing OrElse wanted.Equals(o(1), StringComparison.OrdinalIgnoreCase) Then dt.Rows.Add(Nothing, Nothing, o(0), o(1))
                Next
                Return dt
            End If
            ' Any collection name other than Tables gets the column listing here, where
            ' OleDbConnection throws ArgumentException for a collection it does not know.
            dt.Columns.Add("COLUMN_NAME", GetType(String))
            dt.Columns.Add("ORDINAL_POSITION", GetType(Long))
            dt.Columns.Add("DATA_TYPE", GetType(Integer))
            For Each o In objects
                Dim i = 1
                For Each col In ColumnTypes(o(0))
                    dt.Rows.Add(Nothing, Nothing, o(0), col.Key, i, CInt(TypeCode(col.Value)))
                    i += 1
                Next
            Next
            Return dt
        End Function
    End Class

    Public Class OleDbTransaction
        Implements IDisposable
        Friend ReadOnly Inner As SQLiteTransaction
        Friend Sub New(inner As SQLiteTransaction)
            Me.Inner = inner
        End Sub
        Public Sub Commit()
            Inner.Commit()
        End Sub
        Public Sub Rollback()
            Inner.Rollback()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OleDbParameter
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)
        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.Value = value}
            Add(p)
            Return p
        End Function
    End Class
End Namespace
