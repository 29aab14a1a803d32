' Stand-in for ContourComponents.OLAP (an OLAP cube library that no registry serves): the formula
' language of cube facts, parsed and computed over the rows of a cell, as the callers in src/ use it.

Namespace ContourComponents.OLAP

    ''' <summary>A computed fact value; an invalid one is shown empty.</summary>
    Public Class CalcResult
        Public ReadOnly Property IsValid As Boolean
        Public ReadOnly Property Value As Double
        Friend Sub New(ByVal v As Double?)
            IsValid = v.HasValue
            If v.HasValue Then Value = v.Value
        End Sub
    End Class

    Friend Class FormulaNode
        Friend Kind As Char ' N number, V name, U unary, B binary, C call
        Friend Text As String
        Friend Number As Double
        Friend Args As New List(Of FormulaNode)
    End Class

    ''' <summary>Where a formula is computed: the fixed dim values of a cell and the axes they came from.</summary>
    Friend Class CalcEnv
        Friend View As ContourView
        Friend Coords As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend RowDims As New List(Of String)
        Friend ColDims As New List(Of String)
        Friend FactName As String
        Friend Params As Dictionary(Of String, Double?)

        Friend Function Copy() As CalcEnv
            Dim e As New CalcEnv With {.View = View, .FactName = FactName, .Params = Params}
            For Each kv In Coords
                e.Coords(kv.Key) = kv.Value
            Next
            e.RowDims.AddRange(RowDims)
            e.ColDims.AddRange(ColDims)
            Return e
        End Function

        Friend Function Without(ByVal names As IEnumerable(Of String)) As CalcEnv
            Dim e = Copy()
            For Each n In names.ToList()
                e.Coords.Remove(n)
                e.RowDims.Remove(n)
                e.ColDims.Remove(n)
            Next
            Return e
        End Function

        Friend ReadOnly Property Cube As ContourCube
            Get
                Return View.Cube
            End Get
        End Property

        Friend Function Rows() As List(Of DataRow)
            Return View.RowsAt(Coords)
        End Function
    End Class

    Friend Module Formula
        Private ReadOnly cache As New Dictionary(Of String, FormulaNode)
        Private ReadOnly aggregates As String() = {"SUM", "MIN", "MAX", "COUNT", "AVG"}
        Private ReadOnly builtins As String() = {"IF", "SUM", "MIN", "MAX", "COUNT", "AVG", "PERCENTSTOSUBTOTAL", "PERCENTSTOTOTAL", "PERCENTSTOGRANDTOTAL", "RANKDOWN", "RANKUP", "SAFEVALOFPREV"}

        Friend Function Parse(ByVal text As String) As FormulaNode
            If text Is Nothing Then text = ""
            Dim node As FormulaNode = Nothing
            If cache.TryGetValue(text, node) Then Return node
            Dim p As New Parser(text)
            node = p.Expression()
            If p.Peek() <> "" Then Throw New FormatException("Unexpected '" & p.Peek() & "' in formula: " & text)
            cache(text) = node
            Return node
        End Function

        Friend Function FindFunction(ByVal cube As ContourCube, ByVal name As String) As CalcFunction
            Return cube.CalcContext.Functions.FirstOrDefault(Function(f) SameName(f.FunctionName, name))
        End Function

        ''' <summary>Throws when a name or function of the formula resolves to nothing in the cube.</summary>
        Friend Sub Check(ByVal node As FormulaNode, ByVal cube As ContourCube, ByVal params As List(Of String))
            Select Case node.Kind
                Case "V"c
                    If node.Text.ToLower() = "$self" OrElse params.Any(Function(p) SameName(p, node.Text)) Then Return
                    If cube.Facts.Find(node.Text) Is Nothing AndAlso cube.BaseFacts.Find(node.Text) Is Nothing Then
                        Throw New ArgumentException("Unknown name in formula: " & node.Text)
                    End If
                Case "C"c
                    Dim name = node.Text.ToUpper()
                    Dim fn = FindFunction(cube, node.Text)
                    If fn IsNot Nothing Then
                        If fn.Parameters.Count <> node.Args.Count Then Throw New ArgumentException("Wrong argument count for " & node.Text)
                        Check(Parse(fn.Body), cube, fn.Parameters)
                    ElseIf Not builtins.Contains(name) Then
                        Throw New ArgumentException("Unknown function in formula: " & node.Text)
                    End If
                    For i = 0 To node.Args.Count - 1
                        If name = "SAFEVALOFPREV" AndAlso i >= 2 Then
                            If cube.Dims.Find(node.Args(i).Text) Is Nothing Then Throw New ArgumentException("Unknown dimension in formula: " & node.Args(i).Text)
                        Else
                            Check(node.Args(i), cube, params)
                        End If
                    Next
                Case Else
                    For Each a In node.Args
                        Check(a, cube, params)
                    Next
            End Select
        End Sub

        ''' <summary>The value of a cube fact in a cell; Nothing when it cannot be computed.</summary>
        Friend Function FactValue(ByVal fact As CubeFact, ByVal env As CalcEnv) As Double?
            Try
                Dim e = env.Copy()
                e.FactName = fact.Name
                e.Params = Nothing
                Return Eval(Parse(fact.Formula), e)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Function Column(ByVal node As FormulaNode, ByVal env As CalcEnv) As String
            Dim name = If(node.Text.ToLower() = "$self", env.FactName, node.Text)
            Dim bf = env.Cube.BaseFacts.Find(name)
            If bf IsNot Nothing Then Return bf.SrcName
            If env.Cube.Table.Columns.Contains(name) Then Return name
            Throw New ArgumentException("No column for " & name)
        End Function

        Private Function Aggregate(ByVal rows As List(Of DataRow), ByVal col As String, ByVal how As String) As Double?
            Dim values = rows.Select(Function(r) r(col)).Where(Function(v) Not TypeOf v Is DBNull).ToList()
            If values.Count = 0 Then Return Nothing
            If how = "COUNT" Then Return values.Count
            Dim nums = values.Select(Function(v) CDbl(v)).ToList()
            Select Case how
                Case "MIN" : Return nums.Min()
                Case "MAX" : Return nums.Max()
                Case "AVG" : Return nums.Average()
            End Select
            Return nums.Sum()
        End Function

        Friend Function Eval(ByVal node As FormulaNode, ByVal env As CalcEnv) As Double?
            Select Case node.Kind
                Case "N"c
                    Return node.Number
                Case "V"c
                    Return NameValue(node.Text, env)
                Case "U"c
                    Dim v = Eval(node.Args(0), env)
                    If Not v.HasValue Then Return Nothing
                    If node.Text = "-" Then Return -v.Value
                    If node.Text = "%" Then Return Math.Abs(v.Value)
                    Return v
                Case "B"c
                    Dim a = Eval(node.Args(0), env)
                    Dim b = Eval(node.Args(1), env)
                    If Not a.HasValue OrElse Not b.HasValue Then Return Nothing
                    Select Case node.Text
                        Case "+" : Return a + b
                        Case "-" : Return a - b
                        Case "*" : Return a * b
                        Case "/" : If b.Value = 0 Then Return Nothing Else Return a / b
                        Case "=" : Return If(a.Value = b.Value, 1, 0)
                        Case "!=" : Return If(a.Value <> b.Value, 1, 0)
                        Case "<" : Return If(a.Value < b.Value, 1, 0)
                        Case ">" : Return If(a.Value > b.Value, 1, 0)
                        Case "<=" : Return If(a.Value <= b.Value, 1, 0)
                        Case ">=" : Return If(a.Value >= b.Value, 1, 0)
                    End Select
                Case "C"c
                    Return CallValue(node, env)
            End Select
            Return Nothing
        End Function

        Private Function NameValue(ByVal name As String, ByVal env As CalcEnv) As Double?
            If env.Params IsNot Nothing Then
                For Each kv In env.Params
                    If SameName(kv.Key, name) Then Return kv.Value
                Next
            End If
            If name.ToLower() = "$self" OrElse SameName(name, env.FactName) Then
                Dim own = env.Cube.BaseFacts.Find(env.FactName)
                If own Is Nothing Then Throw New ArgumentException("No base fact " & env.FactName)
                Return BaseValue(own, env)
            End If
            Dim fact = env.Cube.Facts.Find(name)
            If fact IsNot Nothing Then Return FactValue(fact, env)
            Dim bf = env.Cube.BaseFacts.Find(name)
            If bf IsNot Nothing Then Return BaseValue(bf, env)
            Throw New ArgumentException("Unknown name " & name)
        End Function

        Private Function BaseValue(ByVal bf As CubeBaseFact, ByVal env As CalcEnv) As Double?
            Return Aggregate(env.Rows(), bf.SrcName, bf.Aggregator.ToString().ToUpper())
        End Function

        Private Function CallValue(ByVal node As FormulaNode, ByVal env As CalcEnv) As Double?
            Dim name = node.Text.ToUpper()
            If aggregates.Contains(name) Then Return Aggregate(env.Rows(), Column(node.Args(0), env), name)
            Select Case name
                Case "IF"
                    Dim c = Eval(node.Args(0), env)
                    If Not c.HasValue Then Return Nothing
                    Return Eval(node.Args(If(c.Value <> 0, 1, 2)), env)
                Case "PERCENTSTOSUBTOTAL", "PERCENTSTOTOTAL", "PERCENTSTOGRANDTOTAL"
                    Dim removed As New List(Of String)
                    If name = "PERCENTSTOSUBTOTAL" AndAlso env.RowDims.Count > 0 Then removed.Add(env.RowDims.Last())
                    If name <> "PERCENTSTOSUBTOTAL" Then removed.AddRange(env.ColDims)
                    If name = "PERCENTSTOGRANDTOTAL" Then removed.AddRange(env.RowDims)
                    Dim part = Eval(node.Args(0), env)
                    Dim whole = Eval(node.Args(0), env.Without(removed))
                    If Not part.HasValue OrElse Not whole.HasValue OrElse whole.Value = 0 Then Return Nothing
                    Return part / whole
                Case "RANKDOWN", "RANKUP"
                    Dim mine = Eval(node.Args(0), env)
                    If Not mine.HasValue Then Return Nothing
                    If env.RowDims.Count = 0 Then Return 1
                    Dim inner = env.RowDims.Last()
                    Dim parent = env.Without({inner})
                    Dim d = env.Cube.Dims.Find(inner)
                    Dim rank = 1
                    For Each v In d.TypedValues(parent.Rows())
                        Dim sibling = env.Copy()
                        sibling.Coords(inner) = v
                        Dim other = Eval(node.Args(0), sibling)
                        If other.HasValue AndAlso If(name = "RANKDOWN", other.Value > mine.Value, other.Value < mine.Value) Then rank += 1
                    Next
                    Return rank
                Case "SAFEVALOFPREV"
                    Dim fallback = Eval(node.Args(1), env)
                    Dim yearDim = env.Cube.Dims.Find(node.Args(2).Text)
                    If yearDim Is Nothing OrElse Not env.Coords.ContainsKey(yearDim.Name) Then Return fallback
                    Dim years = yearDim.TypedValues(env.View.VisibleRows())
                    Dim here = years.FindIndex(Function(y) KeyText(y) = KeyText(env.Coords(yearDim.Name)))
                    If here <= 0 Then Return fallback
                    Dim prev = env.Copy()
                    prev.Coords(yearDim.Name) = years(here - 1)
                    Dim v = Eval(node.Args(0), prev)
                    Return If(v.HasValue, v, fallback)
            End Select
            Dim fn = FindFunction(env.Cube, node.Text)
            If fn Is Nothing Then Throw New ArgumentException("Unknown function " & node.Text)
            Dim bound As New Dictionary(Of String, Double?)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To fn.Parameters.Count - 1
                bound(fn.Parameters(i)) = Eval(node.Args(i), env)
            Next
            Dim inside = env.Copy()
            inside.Params = bound
            Return Eval(Parse(fn.Body), inside)
        End Function

        ''' <summary>A recursive-descent parser of the formula text.</summary>
        Private Class Parser
            Private ReadOnly tokens As New List(Of String)
            Private pos As Integer

            Friend Sub New(ByVal text As String)
                Dim i = 0
                While i < text.Length
                    Dim c = text(i)
                    If Char.IsWhiteSpace(c) Then
                        i += 1
                    ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < text.Length AndAlso Char.IsDigit(text(i + 1))) Then
                        Dim j = i
                        While j < text.Length AndAlso (Char.IsDigit(text(j)) OrElse text(j) = "."c)
                            j += 1
                        End While
                        tokens.Add(text.Substring(i, j - i))
                        i = j
                    ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "$"c Then
                        Dim j = i
                        While j < text.Length AndAlso (Char.IsLetterOrDigit(text(j)) OrElse text(j) = "_"c OrElse text(j) = "$"c)
                            j += 1
                        End While
                        tokens.Add(text.Substring(i, j - i))
                        i = j
                    ElseIf i + 1 < text.Length AndAlso {"!=", "<=", ">="}.Contains(text.Substring(i, 2)) Then
                        tokens.Add(text.Substring(i, 2))
                        i += 2
                    ElseIf "+-*/%(),=<>".Contains(c) Then
                        tokens.Add(c.ToString())
                        i += 1
                    Else
                        Throw New FormatException("Unexpected character '" & c & "' in formula: " & text)
                    End If
                End While
            End Sub

            Friend Function Peek() As String
                Return If(pos < tokens.Count, tokens(pos), "")
            End Function

            Private Function Take(Optional ByVal expected As String = Nothing) As String
                Dim t = Peek()
                If t = "" OrElse (expected IsNot Nothing AndAlso t <> expected) Then
                    Throw New FormatException("Formula: expected " & If(expected, "a term") & If(t = "", " at the end", " before '" & t & "'"))
                End If
                pos += 1
                Return t
            End Function

            Private Shared Function Binary(ByVal op As String, ByVal a As FormulaNode, ByVal b As FormulaNode) As FormulaNode
                Dim n As New FormulaNode With {.Kind = "B"c, .Text = op}
                n.Args.Add(a)
                n.Args.Add(b)
                Return n
            End Function

            Friend Function Expression() As FormulaNode
                Dim a = Additive()
                If {"=", "!=", "<", ">", "<=", ">="}.Contains(Peek()) Then
                    Dim op = Take()
                    a = Binary(op, a, Additive())
                End If
                Return a
            End Function

            Private Function Additive() As FormulaNode
                Dim a = Multiplicative()
                While Peek() = "+" OrElse Peek() = "-"
                    Dim op = Take()
                    a = Binary(op, a, Multiplicative())
                End While
                Return a
            End Function

            Private Function Multiplicative() As FormulaNode
                Dim a = Unary()
                While Peek() = "*" OrElse Peek() = "/"
                    Dim op = Take()
                    a = Binary(op, a, Unary())
                End While
                Return a
            End Function

            Private Function Unary() As FormulaNode
                If Peek() = "-" OrElse Peek() = "%" OrElse Peek() = "+" Then
                    Dim n As New FormulaNode With {.Kind = "U"c, .Text = Take()}
                    n.Args.Add(Unary())
                    Return n
                End If
                Return Primary()
            End Function

            Private Function Primary() As FormulaNode
                Dim t = Take()
                If t = "(" Then
                    Dim inner = Expression()
                    Take(")")
                    Return inner
                End If
                If Char.IsDigit(t(0)) OrElse t(0) = "."c Then
                    Return New FormulaNode With {.Kind = "N"c, .Number = Double.Parse(t, Globalization.CultureInfo.InvariantCulture)}
                End If
                If Not (Char.IsLetter(t(0)) OrElse t(0) = "_"c OrElse t(0) = "$"c) Then Throw New FormatException("Formula: unexpected '" & t & "'")
                If Peek() <> "(" Then Return New FormulaNode With {.Kind = "V"c, .Text = t}
                Take("(")
                Dim n As New FormulaNode With {.Kind = "C"c, .Text = t}
                If Peek() <> ")" Then
                    n.Args.Add(Expression())
                    While Peek() = ","
                        Take()
                        n.Args.Add(Expression())
                    End While
                End If
                Take(")")
                Return n
            End Function
        End Class
    End Module

End Namespace
