' Part of the host library stand-in: the formula language of filters, schema columns, cursor
' fields and list formulas (properties with type suffixes, And/Or/Not, comparisons, arithmetic,
' iif, exists and FindContainer("overlay").Property).
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Talbenor.SIS.GisLink.Library
    Friend Class Expression
        Private ReadOnly _tokens As New List(Of String)
        Private _pos As Integer
        Private _doc As MapDocument
        Private _item As MapItem
        Private Shared ReadOnly TokenPattern As New Regex(
            "\s*(?:(?<t>\d+(?:\.\d*)?(?:[eE][-+]?\d+)?|\.\d+)|(?<t>'[^']*'|""[^""]*"")|(?<t>[A-Za-z_][A-Za-z_0-9]*[&$#@]?)|(?<t><>|<=|>=|[-+*/=<>(),.&]))")

        Public Sub New(text As String)
            For Each m As Match In TokenPattern.Matches(text)
                _tokens.Add(m.Groups("t").Value)
            Next
        End Sub

        Public Function Evaluate(doc As MapDocument, item As MapItem) As Object
            _doc = doc : _item = item : _pos = 0
            If _tokens.Count = 0 Then Return Nothing
            Return ParseOr()
        End Function

        Public Shared Function IsTrue(value As Object) As Boolean
            If value Is Nothing Then Return False
            If TypeOf value Is String Then Return value <> ""
            Return CDbl(value) <> 0
        End Function

        Private Function Peek() As String
            Return If(_pos < _tokens.Count, _tokens(_pos), "")
        End Function

        Private Function Accept(word As String) As Boolean
            If String.Equals(Peek(), word, StringComparison.OrdinalIgnoreCase) Then _pos += 1 : Return True
            Return False
        End Function

        Private Function ParseOr() As Object
            Dim left = ParseAnd()
            While Accept("Or")
                Dim right = ParseAnd()
                left = If(IsTrue(left) OrElse IsTrue(right), -1, 0)
            End While
            Return left
        End Function

        Private Function ParseAnd() As Object
            Dim left = ParseNot()
            While Accept("And")
                Dim right = ParseNot()
                left = If(IsTrue(left) AndAlso IsTrue(right), -1, 0)
            End While
            Return left
        End Function

        Private Function ParseNot() As Object
            If Accept("Not") Then Return If(IsTrue(ParseNot()), 0, -1)
            Return ParseComparison()
        End Function

        Private Function ParseComparison() As Object
            Dim left = ParseAdditive()
            Dim op = Peek()
            If op = "=" OrElse op = "<>" OrElse op = "<" OrElse op = ">" OrElse op = "<=" OrElse op = ">=" Then
                _pos += 1
                Dim right = ParseAdditive()
                If left Is Nothing OrElse right Is Nothing Then Return 0
                Dim c As Integer
                If IsNumber(left) AndAlso IsNumber(right) Then
                    c = CDbl(left).CompareTo(CDbl(right))
                Else
                    c = String.Compare(CStr(left), CStr(right), StringComparison.OrdinalIgnoreCase)
                End If
                Dim result As Boolean
                Select Case op
                    Case "=" : result = c = 0
                    Case "<>" : result = c <> 0
                    Case "<" : result = c < 0
                    Case ">" : result = c > 0
                    Case "<=" : result = c <= 0
                    Case Else : result = c >= 0
                End Select
                Return If(result, -1, 0)
            End If
            Return left
        End Function

        Private Shared Function IsNumber(value As Object) As Boolean
            If TypeOf value Is String Then
                Dim d As Double
                Return Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, d)
            End If
            Return Not TypeOf value Is Date
        End Function

        Private Function ParseAdditive() As Object
            Dim left = ParseMultiplicative()
            Do
                Dim op = Peek()
                If op <> "+" AndAlso op <> "-" AndAlso op <> "&" Then Return left
                _pos += 1
                Dim right = ParseMultiplicative()
                If op = "&" OrElse (op = "+" AndAlso (TypeOf left Is String OrElse TypeOf right Is String)) Then
                    left = CStr(left) & CStr(right)
                ElseIf left Is Nothing OrElse right Is Nothing Then
                    left = Nothing
                ElseIf op = "+" Then
                    left = CDbl(left) + CDbl(right)
                Else
                    left = CDbl(left) - CDbl(right)
                End If
            Loop
        End Function

        Private Function ParseMultiplicative() As Object
            Dim left = ParseUnary()
            Do
                Dim op = Peek()
                If op <> "*" AndAlso op <> "/" Then Return left
                _pos += 1
                Dim right = ParseUnary()
                If left Is Nothing OrElse right Is Nothing Then
                    left = Nothing
                ElseIf op = "*" Then
                    left = CDbl(left) * CDbl(right)
                Else
                    left = CDbl(left) / CDbl(right)
                End If
            Loop
        End Function

        Private Function ParseUnary() As Object
            If Accept("-") Then
                Dim v = ParseUnary()
                Return If(v Is Nothing, Nothing, -CDbl(v))
            End If
            Return ParsePrimary()
        End Function

        Private Function ParseArguments() As List(Of Object)
            Dim args As New List(Of Object)
            Accept("(")
            If Accept(")") Then Return args
            Do
                args.Add(ParseOr())
            Loop While Accept(",")
            Accept(")")
            Return args
        End Function

        Private Function ParsePrimary() As Object
            Dim t = Peek()
            _pos += 1
            If t = "(" Then
                Dim v = ParseOr()
                Accept(")")
                Return v
            End If
            If t.StartsWith("'") OrElse t.StartsWith("""") Then Return t.Substring(1, t.Length - 2)
            If t.Length > 0 AndAlso (Char.IsDigit(t(0)) OrElse t(0) = "."c) Then
                Return Double.Parse(t, CultureInfo.InvariantCulture)
            End If
            If Peek() = "(" Then
                Dim args = ParseArguments()
                Select Case t.ToLowerInvariant()
                    Case "iif"
                        Return If(IsTrue(args(0)), args(1), args(2))
                    Case "exists"
                        Return If(_item IsNot Nothing AndAlso _item.HasProperty(CStr(args(0))), -1, 0)
                    Case "findcontainer"
                        Dim container = _doc.FindContainer(CStr(args(0)), _item)
                        If Accept(".") Then
                            Dim prop = Peek()
                            _pos += 1
                            Return If(container Is Nothing, Nothing, container.GetValue(prop))
                        End If
                        Return If(container Is Nothing, Nothing, CObj(container.Id))
                    Case Else
                        Return Nothing
                End Select
            End If
            Return If(_item Is Nothing, Nothing, _item.GetValue(t))
        End Function
    End Class
End Namespace
