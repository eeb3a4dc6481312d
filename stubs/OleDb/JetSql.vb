' Part of the Access engine stand-in (System.Data.OleDb on SQLite): translates the Jet SQL the
' plug-in sends into SQLite's dialect, and registers the Access functions it uses in SQL.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb
    Friend Module JetSql
        Private ReadOnly Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Private ReadOnly DayFirstDate As New Regex("'(\d{1,2})/(\d{1,2})/(\d{4})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2}))?)?'")
        Private ReadOnly QuotedTime As New Regex("'(\d{1,2}):(\d{2}):(\d{2})'")
        Private ReadOnly HashDate As New Regex("#([^#]+)#")
        Private ReadOnly TextType As New Regex("\b(TEXT|VARCHAR|CHAR|MEMO)\b(\s*\(\s*\d+\s*\))?", RegexOptions.IgnoreCase)

        Friend Function Inv(d As Double) As String
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A date or time as Jet holds it: days since 30/12/1899, the time as the fraction.</summary>
        Friend Function ParseJetDate(text As String, dayFirst As Boolean) As Double?
            Dim m = Regex.Match(text.Trim(), "^(?:(\d{1,2})/(\d{1,2})/(\d{2,4}))?\s*(?:(\d{1,2}):(\d{1,2})(?::(\d{1,2}))?)?$")
            If Not m.Success OrElse text.Trim() = "" Then Return Nothing
            Dim result = 0.0
            If m.Groups(1).Success Then
                Dim a = CInt(m.Groups(1).Value), b = CInt(m.Groups(2).Value), y = CInt(m.Groups(3).Value)
                If y < 100 Then y += If(y < 30, 2000, 1900)
                Dim day = If(dayFirst, a, b), month = If(dayFirst, b, a)
                If month > 12 Then
                    Dim t = day : day = month : month = t
                End If
                Try
                    result = New Date(y, month, day).ToOADate()
                Catch ex As ArgumentOutOfRangeException
                    Return Nothing
                End Try
            End If
            If m.Groups(4).Success Then
                result += (CInt(m.Groups(4).Value) * 3600 + CInt(m.Groups(5).Value) * 60 +
                           If(m.Groups(6).Success, CInt(m.Groups(6).Value), 0)) / 86400.0
            End If
            Return result
        End Function

        ''' <summary>Replaces the parts of a statement outside its string literals.</summary>
        Private Function OutsideQuotes(sql As String, change As Func(Of String, String)) As String
            Dim sb As New StringBuilder
            Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
            For Each part In parts
                sb.Append(If(part.StartsWith("'"), part, change(part)))
            Next
            Return sb.ToString()
        End Function

        Friend Function Translate(sql As String) As String
            Dim s = sql.Trim()
            s = HashDate.Replace(s, Function(m)
                                        Dim d = ParseJetDate(m.Groups(1).Value, False)
                                        Return If(d.HasValue, Inv(d.Value), m.Value)
                                    End Function)
            ' Every quoted d/m/yyyy text becomes a day number here, wherever it stands, so one
            ' written to a TEXT column is stored as that number; Jet keeps a string literal as
            ' text and converts it only where a date is wanted.
            s = DayFirstDate.Replace(s, Function(m) Inv(ParseJetDate(m.Value.Trim("'"c), True).GetValueOrDefault()))
            s = QuotedTime.Replace(s, Function(m) Inv(ParseJetDate(m.Value.Trim("'"c), True).GetValueOrDefault()))
            ' Jet's & joins text and takes Null as "": each operand is wrapped so SQLite's || does too.
            s = AmpersandChain.Replace(s, Function(m) String.Join(" || ", Regex.Split(m.Value, "\s&\s").Select(Function(o) $"IFNULL({o.Trim()}, '')")))
            s = OutsideQuotes(s, Function(p)
                                     p = Regex.Replace(p, "\[(\w+)\.(\w+)\]", "[$1].[$2]")
                                     Return Regex.Replace(p, "\bDELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
                                 End Function)
            ' IF EXISTS makes dropping a missing index succeed here, where Jet raises an error for
            ' an index that does not exist.
            s = Regex.Replace(s, "^DROP\s+INDEX\s+(\S+)\s+ON\s+\S+", "DROP INDEX IF EXISTS $1", Opt)
            s = TopToLimit(s)
            If Regex.IsMatch(s, "^UPDATE\s", Opt) Then s = UpdateOverJoins(s)
            If Regex.IsMatch(s, "^(CREATE\s+TABLE|ALTER\s+TABLE\s+\S+\s+ADD)", Opt) Then
                ' SQLite's NOCASE folds only the ASCII letters, so accented letters still compare
                ' by case here, unlike Jet's text comparisons, which ignore case for them too.
                s = TextType.Replace(s, "$0 COLLATE NOCASE")
                s = Regex.Replace(s, "\b(COUNTER|AUTOINCREMENT)\b", "INTEGER", RegexOptions.IgnoreCase)
            End If
            Return s
        End Function

        Private ReadOnly AmpersandChain As New Regex(
            "(?:\[[^\]]+\]|'(?:[^']|'')*'|[\w.]+)(?:\s&\s(?:\[[^\]]+\]|'(?:[^']|'')*'|[\w.]+))+")

        ''' <summary>Positions of the top-level (outside brackets, quotes and parentheses) matches of a word.</summary>
        Private Function TopLevel(s As String, pattern As String) As List(Of Integer)
            Dim result As New List(Of Integer)
            Dim depth = 0, quoted = False, bracket = False
            For p = 0 To s.Length - 1
                Dim c = s(p)
                If c = "'"c AndAlso Not bracket Then quoted = Not quoted
                If quoted Then Continue For
                If c = "["c Then bracket = True
                If c = "]"c Then bracket = False
                If bracket Then Continue For
                If c = "("c Then depth += 1
                If c = ")"c Then depth -= 1
                If depth = 0 AndAlso Regex.Match(s.Substring(p), "^" & pattern, RegexOptions.IgnoreCase).Success Then result.Add(p)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Jet's UPDATE over joined tables ("UPDATE (a INNER JOIN b ON ...) SET a.x = b.y") becomes an
        ''' UPDATE of the target table whose values come from the same joins for the same row; rows
        ''' the joins leave out are not updated. A qualified SET target loses its table name.
        ''' </summary>
        Private Function UpdateOverJoins(s As String) As String
            Dim setAt = TopLevel(s, "\sSET\s")
            If setAt.Count = 0 Then Return s
            Dim source = s.Substring(6, setAt(0) - 6).Trim()
            Dim rest = s.Substring(setAt(0) + 5)
            Dim whereAt = TopLevel(rest, "\sWHERE\s")
            Dim where = If(whereAt.Count > 0, rest.Substring(whereAt(0) + 7), "")
            Dim assignments = If(whereAt.Count > 0, rest.Substring(0, whereAt(0)), rest)
            Dim items As New List(Of String)
            Dim start = 0
            For Each comma In TopLevel(assignments, ",")
                items.Add(assignments.Substring(start, comma - start))
                start = comma + 1
            Next
            items.Add(assignments.Substring(start))
            Dim target As String = Nothing
            Dim sets As New List(Of KeyValuePair(Of String, String))
            For Each item In items
                Dim m = Regex.Match(item, "^\s*(?:(\[[^\]]+\]|\w+)\.)?(\[[^\]]+\]|\w+)\s*=\s*(.*)$", RegexOptions.Singleline)
                If Not m.Success Then Return s
                If m.Groups(1).Success Then target = m.Groups(1).Value
                sets.Add(New KeyValuePair(Of String, String)(m.Groups(2).Value, m.Groups(3).Value.Trim()))
            Next
            If Not Regex.IsMatch(source, "\bJOIN\b", RegexOptions.IgnoreCase) Then
                Return $"UPDATE {source} SET {String.Join(", ", sets.Select(Function(kv) $"{kv.Key} = {kv.Value}"))}" &
                    If(where = "", "", " WHERE " & where)
            End If
            If target Is Nothing Then Return s
            ' Inside nested joins SQLite hides rowid, so the target table brings it as a column.
            source = Regex.Replace(source, "(^|\(|\bJOIN\s)\s*" & Regex.Escape(target) & "(?=\s|\))",
                                   $"$1 (SELECT rowid AS JetRowId, * FROM {target}) AS {target}", RegexOptions.IgnoreCase)
            Dim match = $"{target}.JetRowId = UpdatedRow.rowid" & If(where = "", "", $" AND ({where})")
            Return $"UPDATE {target} AS UpdatedRow SET " &
                String.Join(", ", sets.Select(Function(kv) $"{kv.Key} = (SELECT {kv.Value} FROM {source} WHERE {match})")) &
                $" WHERE EXISTS (SELECT 1 FROM {source} WHERE {match})"
        End Function

        ''' <summary>SELECT TOP n ... becomes SELECT ... LIMIT n, at the end of that SELECT's own scope.</summary>
        Private Function TopToLimit(s As String) As String
            ' LIMIT gives exactly n rows, whereas Jet's TOP n also returns every row tied with the
            ' last one on the ORDER BY.
            Dim tops = Regex.Matches(s, "\bSELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            For i = tops.Count - 1 To 0 Step -1
                Dim m = tops(i)
                Dim depth = 0, finish = s.Length
                For p = m.Index + m.Length To s.Length - 1
                    If s(p) = "("c Then depth += 1
                    If s(p) = ")"c Then depth -= 1
                    If depth < 0 OrElse (depth = 0 AndAlso s(p) = ";"c) Then finish = p : Exit For
                Next
                s = s.Substring(0, finish).TrimEnd() & " LIMIT " & m.Groups(1).Value & " " & s.Substring(finish)
                s = s.Remove(m.Index, m.Length).Insert(m.Index, "SELECT ")
            Next
            Return s
        End Function

        ''' <summary>The COUNTER columns of a Jet CREATE TABLE: they must number themselves.</summary>
        Friend Function CounterColumns(sql As String) As List(Of String)
            Dim result As New List(Of String)
            For Each m As Match In Regex.Matches(sql, "[(,]\s*\[?(\w+)\]?\s+(COUNTER|AUTOINCREMENT)\b", RegexOptions.IgnoreCase)
                result.Add(m.Groups(1).Value)
            Next
            Return result
        End Function

        Private _registered As Boolean

        Friend Sub RegisterFunctions()
            If _registered Then Return
            _registered = True
            SQLiteFunction.RegisterFunction(GetType(StDevFunction))
            SQLiteFunction.RegisterFunction(GetType(LenFunction))
            SQLiteFunction.RegisterFunction(GetType(NowFunction))
        End Sub
    End Module

    <SQLiteFunction(Name:="STDEV", Arguments:=1, FuncType:=FunctionType.Aggregate)>
    Friend Class StDevFunction
        Inherits SQLiteFunction
        Public Overrides Sub [Step](args() As Object, stepNumber As Integer, ByRef contextData As Object)
            If contextData Is Nothing Then contextData = New List(Of Double)
            If args(0) IsNot Nothing AndAlso Not IsDBNull(args(0)) Then CType(contextData, List(Of Double)).Add(Convert.ToDouble(args(0)))
        End Sub
        Public Overrides Function Final(contextData As Object) As Object
            Dim values = TryCast(contextData, List(Of Double))
            If values Is Nothing OrElse values.Count < 2 Then Return DBNull.Value
            Dim mean = values.Average()
            Return Math.Sqrt(values.Sum(Function(v) (v - mean) ^ 2) / (values.Count - 1))
        End Function
    End Class

    <SQLiteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class LenFunction
        Inherits SQLiteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            Return Convert.ToString(args(0), CultureInfo.InvariantCulture).Length
        End Function
    End Class

    <SQLiteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class NowFunction
        Inherits SQLiteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' The time comes back as a day number (a Double), not as the Date that Access's Now()
            ' gives; the reader turns it into a DateTime only where it takes the column to hold
            ' dates.
            Return Date.Now.ToOADate()
        End Function
    End Class
End Namespace
