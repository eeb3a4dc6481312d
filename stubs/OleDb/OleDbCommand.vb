' Part of the Access engine stand-in: commands and readers. Statements are translated from Jet
' SQL first; values come back with the CLR types Jet gives (DATE as DateTime, LONG as Integer,
' SHORT as Short, YESNO as Boolean, COUNT as Integer). ALTER TABLE ... ADD CONSTRAINT is answered 0
' and does nothing: no constraint is added.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb
    Public Class OleDbCommand
        Implements IDisposable
        Public Property CommandText As String = ""
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(commandText As String, Optional connection As OleDbConnection = Nothing)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        ''' <summary>
        ''' Disposing the command does nothing in this stub; each SQLiteCommand it makes is disposed
        ''' by Run or by the reader that holds it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function Make(sql As String) As SQLiteCommand
            If Connection Is Nothing OrElse Connection.Inner Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim cmd As New SQLiteCommand(sql, Connection.Inner)
            ' A command with no Transaction still runs inside any transaction open on the
            ' connection here, where OleDbCommand throws InvalidOperationException when the
            ' connection has a pending transaction that the command was not given.
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Inner
            For Each p In Parameters
                Dim value = p.Value
                ' A string parameter shaped as d/m/yyyy or h:mm:ss is bound as a day number here,
                ' whatever column it meets, so it is stored as a number even in a TEXT column;
                ' OleDb passes the string, and Jet converts it only for a date column.
                If TypeOf value Is String AndAlso Regex.IsMatch(value, "^\d{1,2}/\d{1,2}/\d{4}(\s+\d{1,2}:\d{2}(:\d{2})?)?$|^\d{1,2}:\d{2}:\d{2}$") Then
                    value = JetSql.ParseJetDate(value, True)
                End If
                cmd.Parameters.Add(New SQLiteParameter With {.Value = If(value, DBNull.Value)})
            Next
            Return cmd
        End Function

        Private Function Run(sql As String) As Integer
            Using cmd = Make(sql)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Dim sql = JetSql.Translate(CommandText).TrimEnd(";"c, " "c)
            If Regex.IsMatch(sql, "^ALTER\s+TABLE\s+\S+\s+ADD\s+CONSTRAINT\b", RegexOptions.IgnoreCase) Then Return 0
            Dim drop = Regex.Match(sql, "^DROP\s+TABLE\s+(\[[^\]]+\]|\S+)\s*$", RegexOptions.IgnoreCase)
            If drop.Success AndAlso Connection.ObjectType(drop.Groups(1).Value.Trim("["c, "]"c)) = "view" Then
                Return Run("DROP VIEW " & drop.Groups(1).Value)
            End If
            Dim into = Regex.Match(sql, "^SELECT\s+(.*?)\s+INTO\s+(\[[^\]]+\]|\S+)\s+(FROM\s.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If into.Success Then Return MakeTable(into.Groups(2).Value.Trim("["c, "]"c), "SELECT " & into.Groups(1).Value & " " & into.Groups(3).Value)
            Dim rows = Run(sql)
            Dim create = Regex.Match(CommandText, "^\s*CREATE\s+TABLE\s+(\[[^\]]+\]|[^\s(]+)", RegexOptions.IgnoreCase)
            If create.Success Then
                Dim table = create.Groups(1).Value.Trim("["c, "]"c)
                For Each col In JetSql.CounterColumns(CommandText)
                    ' Each new row gets the column's current maximum plus one, so after the
                    ' highest rows are deleted their numbers are given out again, unlike a Jet
                    ' AutoNumber, which does not reuse a deleted number before the database is
                    ' compacted.
                    Run($"CREATE TRIGGER [{table}_{col}_counter] AFTER INSERT ON [{table}] WHEN NEW.[{col}] IS NULL " &
                        $"BEGIN UPDATE [{table}] SET [{col}] = (SELECT IFNULL(MAX([{col}]), 0) + 1 FROM [{table}]) WHERE rowid = NEW.rowid; END")
                Next
            End If
            Return rows
        End Function

        ''' <summary>Jet's make-table query: a new table with the declared types of the query's columns.</summary>
        Private Function MakeTable(table As String, query As String) As Integer
            Dim view = "MakeTable_" & Guid.NewGuid().ToString("N")
            Run($"CREATE TEMP VIEW [{view}] AS {query}")
            Try
                Dim columns = Connection.ColumnTypes(view).Select(Function(c) $"[{c.Key}] {If(c.Value = "", "", c.Value)}" &
                    If(OleDbConnection.TypeCode(c.Value) = OleDbType.WChar AndAlso c.Value <> "", " COLLATE NOCASE", ""))
                Run($"CREATE TABLE [{table}] ({String.Join(", ", columns)})")
                Return Run($"INSERT INTO [{table}] SELECT * FROM [{view}]")
            Finally
                Run($"DROP VIEW [{view}]")
            End Try
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim sql = JetSql.Translate(CommandText)
            Return New OleDbDataReader(Make(sql), Connection, sql)
        End Function

        Public Function ExecuteScalar() As Object
            Using r = ExecuteReader()
                If Not r.Read() Then Return Nothing
                Return r(0)
            End Using
        End Function
    End Class

    Public Class OleDbDataReader
        Implements IDisposable
        Private ReadOnly _command As SQLiteCommand
        Private ReadOnly _reader As SQLiteDataReader
        Private ReadOnly _types As New List(Of OleDbType?)
        Private ReadOnly _names As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(command As SQLiteCommand, connection As OleDbConnection, sql As String)
            _command = command
            _reader = command.ExecuteReader()
            Dim items = SelectItems(sql)
            For i = 0 To _reader.FieldCount - 1
                ' SQLite names a repeated column "VehicleClass:1"; Jet answers to "VehicleClass".
                For Each name In {_reader.GetName(i), Regex.Replace(_reader.GetName(i), ":\d+$", "")}
                    If Not _names.ContainsKey(name) Then _names(name) = i
                Next
                Dim declared = ""
                Try
                    declared = _reader.GetDataTypeName(i)
                Catch ex As Exception
                End Try
                Dim aggregate = If(i < items.Count, Regex.Match(items(i), "^(MIN|MAX)\s*\(\s*(?:\[?\w+\]?\.)?\[?(\w+)\]?\s*\)", RegexOptions.IgnoreCase), Nothing)
                ' A column of a derived table that is the Min or Max of a date, e.g. "TEMP.minOfAssigned".
                Dim fromDerived = If(i < items.Count AndAlso declared = "", Regex.Match(sql,
                    "\b(MIN|MAX)\s*\(\s*(?:\[?\w+\]?\.)?\[?(\w+)\]?\s*\)\s+AS\s+\[?" &
                    Regex.Escape(Regex.Match(items(i), "(\w+)\]?(?:\s+AS\s+\[?\w+\]?)?$", RegexOptions.IgnoreCase).Groups(1).Value) & "\b",
                    RegexOptions.IgnoreCase), Nothing)
                If fromDerived IsNot Nothing AndAlso fromDerived.Success AndAlso Not (aggregate IsNot Nothing AndAlso aggregate.Success) Then aggregate = fromDerived
                If aggregate IsNot Nothing AndAlso aggregate.Success Then
                    _types.Add(If(IsDateColumn(connection, aggregate.Groups(2).Value), OleDbType.Date, CType(Nothing, OleDbType?)))
                ElseIf declared <> "" AndAlso Not Regex.IsMatch(items.ElementAtOrDefault(i) & "", "^(COUNT|SUM|AVG|STDEV)\s*\(", RegexOptions.IgnoreCase) Then
                    _types.Add(OleDbConnection.TypeCode(declared))
                Else
                    _types.Add(Nothing)
                End If
            Next
        End Sub

        Private Shared Function IsDateColumn(connection As OleDbConnection, column As String) As Boolean
            Using cmd As New SQLiteCommand("SELECT name FROM sqlite_master WHERE type = 'table'", connection.Inner), r = cmd.ExecuteReader()
                Dim tables As New List(Of String)
                While r.Read() : tables.Add(CStr(r(0))) : End While
                r.Close()
                Return tables.Any(Function(t) connection.ColumnTypes(t).Any(Function(c) c.Key.Equals(column, StringComparison.OrdinalIgnoreCase) AndAlso
                                                                                OleDbConnection.TypeCode(c.Value) = OleDbType.Date))
            End Using
        End Function

        ''' <summary>The top-level items of the statement's select list.</summary>
        Private Shared Function SelectItems(sql As String) As List(Of String)
            Dim result As New List(Of String)
            Dim m = Regex.Match(sql, "^\s*SELECT\s+(DISTINCT\s+)?", RegexOptions.IgnoreCase)
            If Not m.Success Then Return result
            Dim depth = 0, start = m.Length
            For p = m.Length To sql.Length - 1
                Dim c = sql(p)
                If c = "("c Then depth += 1
                If c = ")"c Then depth -= 1
                If depth = 0 AndAlso (c = ","c OrElse String.Compare(sql, p, " FROM ", 0, 6, True) = 0) Then
                    result.Add(sql.Substring(start, p - start).Trim())
                    If c <> ","c Then Exit For
                    start = p + 1
                End If
            Next
            Return result
        End Function

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return _reader.HasRows
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _reader.FieldCount
            End Get
        End Property

        Public Function GetOrdinal(name As String) As Integer
            Dim i As Integer
            If _names.TryGetValue(name, i) Then Return i
            Dim dot = name.LastIndexOf("."c)
            If dot >= 0 AndAlso _names.TryGetValue(name.Substring(dot + 1), i) Then Return i
            Throw New IndexOutOfRangeException(name)
        End Function

        ''' <summary>The value as SQLite stores it, before any conversion by declared type.</summary>
        Friend Shared Function RawValue(reader As SQLiteDataReader, ordinal As Integer) As Object
            Select Case reader.GetFieldAffinity(ordinal)
                Case TypeAffinity.Null : Return DBNull.Value
                Case TypeAffinity.Int64 : Return reader.GetInt64(ordinal)
                Case TypeAffinity.Double : Return reader.GetDouble(ordinal)
                Case TypeAffinity.Text : Return reader.GetString(ordinal)
                Case Else : Return reader.GetValue(ordinal)
            End Select
        End Function

        Public Function GetValue(ordinal As Integer) As Object
            Dim v = RawValue(_reader, ordinal)
            If Convert.IsDBNull(v) Then Return v
            Dim t = _types(ordinal)
            If Not t.HasValue Then
                If TypeOf v Is Long AndAlso CLng(v) <= Integer.MaxValue AndAlso CLng(v) >= Integer.MinValue Then Return CInt(v)
                Return v
            End If
            Select Case t.Value
                Case OleDbType.Date
                    If TypeOf v Is String Then
                        Dim d = JetSql.ParseJetDate(v, True)
                        Return If(d.HasValue, Date.FromOADate(d.Value), v)
                    End If
                    Return Date.FromOADate(Convert.ToDouble(v))
                Case OleDbType.SmallInt
                    If TypeOf v Is String Then Return v
                    Return Convert.ToInt16(v)
                Case OleDbType.Integer
                    If TypeOf v Is String Then Return v
                    Dim l = Convert.ToDouble(v)
                    If l > Integer.MaxValue OrElse l < Integer.MinValue Then Return Convert.ToInt64(v)
                    Return Convert.ToInt32(v)
                Case OleDbType.Double
                    If TypeOf v Is String Then Return v
                    Return Convert.ToDouble(v)
                Case OleDbType.Boolean
                    If TypeOf v Is String Then Return v
                    Return Convert.ToDouble(v) <> 0
                Case Else
                    If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
                    If TypeOf v Is Byte() Then Return v
                    Return Convert.ToString(v, CultureInfo.InvariantCulture)
            End Select
        End Function

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return _reader.IsClosed
            End Get
        End Property

        Public Sub Close()
            _reader.Close()
            _command.Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class
End Namespace
