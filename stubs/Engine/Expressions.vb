' A small working stand-in for the outside optimization engine, written for this project: this part
' reads objective and constraint expressions and computes them with the NCalc package.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports NCalc
Imports NCalc.Handlers

Namespace com.qualavan.optquest

    ''' <summary>
    ''' One expression: an objective (one part), or a constraint (two or three parts joined by
    ''' &lt;=, &gt;= or =, one of which may be a list of bounds such as (20, 15, 10)). Names in
    ''' brackets, nested ones too ([X[03]]), become the parameters [v0], [v1], ... for NCalc.
    ''' </summary>
    Friend Class Formula
        Friend Vars As New List(Of COptQuestVariable)
        Friend Bounds As Double() = Nothing
        Friend BoundIndex As Integer
        Private m_parts As New List(Of Expression)   ' Nothing stands for the bounds list
        Private m_ops As New List(Of Char)           ' "<" means left <= right, ">" left >= right, "="
        Private m_what, m_text As String

        Private Shared ReadOnly Handlers As New Dictionary(Of String, ExpressionFunction)
        Private Shared ReadOnly Rnd As New Random()

        Shared Sub New()
            Add("Abs", 1, Function(a) Math.Abs(a(0)))
            Add("Acos", 1, Function(a) Math.Acos(a(0)))
            Add("Asin", 1, Function(a) Math.Asin(a(0)))
            Add("Atan", 1, Function(a) Math.Atan(a(0)))
            Add("Atan2", 2, Function(a) Math.Atan2(a(0), a(1)))
            Add("Ceil", 1, Function(a) Math.Ceiling(a(0)))
            Add("Cos", 1, Function(a) Math.Cos(a(0)))
            Add("Cosh", 1, Function(a) Math.Cosh(a(0)))
            Add("Exp", 1, Function(a) Math.Exp(a(0)))
            Add("Floor", 1, Function(a) Math.Floor(a(0)))
            Add("Log", 1, Function(a) Math.Log(a(0)))
            Add("Log10", 1, Function(a) Math.Log10(a(0)))
            Add("Max", -1, Function(a) System.Linq.Enumerable.Max(a))
            Add("Min", -1, Function(a) System.Linq.Enumerable.Min(a))
            Add("Mod", 2, Function(a) a(0) - a(1) * Math.Floor(a(0) / a(1)))
            Add("Pow", 2, Function(a) Math.Pow(a(0), a(1)))
            Add("Sin", 1, Function(a) Math.Sin(a(0)))
            Add("Sinh", 1, Function(a) Math.Sinh(a(0)))
            Add("Sqrt", 1, Function(a) Math.Sqrt(a(0)))
            Add("Tan", 1, Function(a) Math.Tan(a(0)))
            Add("Tanh", 1, Function(a) Math.Tanh(a(0)))
            Add("Pi", 0, Function(a) Math.PI)
            Add("E", 0, Function(a) Math.E)
            Add("Rand", 0, Function(a) Rnd.NextDouble())
            Add("DtoR", 1, Function(a) a(0) * Math.PI / 180)
            Add("RtoD", 1, Function(a) a(0) * 180 / Math.PI)
        End Sub

        ' n < 0: one or more arguments.
        Private Shared Sub Add(ByVal name As String, ByVal n As Integer, ByVal f As Func(Of Double(), Double))
            Handlers(name.ToLowerInvariant()) = Function(d As FunctionData)
                                                    If If(n < 0, d.Count = 0, d.Count <> n) Then
                                                        Throw New ArgumentException(name & " takes " & If(n < 0, "one or more", n.ToString()) & " argument(s)")
                                                    End If
                                                    Dim a(d.Count - 1) As Double
                                                    For i As Integer = 0 To d.Count - 1
                                                        a(i) = Convert.ToDouble(d.Evaluate(i), CultureInfo.InvariantCulture)
                                                    Next
                                                    Return f(a)
                                                End Function
        End Sub

        Friend Sub New(ByVal text As String, ByVal opt As COptQuestOptimization, ByVal isConstraint As Boolean, ByVal what As String)
            m_what = what
            m_text = text
            If opt Is Nothing Then Fail("is not part of an optimization")
            If text Is Nothing OrElse text.Trim().Length = 0 Then Fail("has no expression")
            Dim src As String = Rewrite(text, opt)

            ' Split at the comparisons that stand outside parentheses.
            Dim pieces As New List(Of String)
            Dim depth As Integer = 0, start As Integer = 0, i As Integer = 0
            While i < src.Length
                Dim ch As Char = src(i)
                If ch = "("c Then depth += 1
                If ch = ")"c Then depth -= 1
                If depth = 0 AndAlso (ch = "<"c OrElse ch = ">"c OrElse ch = "="c) Then
                    pieces.Add(src.Substring(start, i - start))
                    Dim op As String = src.Substring(i, If(i + 1 < src.Length AndAlso "<>=".IndexOf(src(i + 1)) >= 0, 2, 1))
                    Select Case op
                        Case "<", "<=", "=<" : m_ops.Add("<"c)
                        Case ">", ">=", "=>" : m_ops.Add(">"c)
                        Case "=", "==" : m_ops.Add("="c)
                        Case Else : Fail("has an unknown comparison " & op)
                    End Select
                    i += op.Length
                    start = i
                Else
                    i += 1
                End If
            End While
            pieces.Add(src.Substring(start))

            If Not isConstraint AndAlso m_ops.Count > 0 Then Fail("must not hold a comparison")
            If isConstraint AndAlso m_ops.Count = 0 Then Fail("needs <=, >= or =")
            If m_ops.Count > 2 OrElse (m_ops.Count = 2 AndAlso m_ops(0) <> m_ops(1)) Then Fail("has too many comparisons")

            For Each p As String In pieces
                If Regex.IsMatch(p, "^\s*\([^(),]*(,[^(),]*)+\)\s*$") Then
                    If Bounds IsNot Nothing Then Fail("has more than one list of bounds")
                    Dim items As String() = p.Trim().Trim("("c, ")"c).Split(","c)
                    ReDim Bounds(items.Length - 1)
                    For k As Integer = 0 To items.Length - 1
                        If Not Double.TryParse(items(k), NumberStyles.Float, CultureInfo.InvariantCulture, Bounds(k)) Then Fail("has a bound that is not a number: " & items(k).Trim())
                    Next
                    m_parts.Add(Nothing)
                Else
                    Dim e As New Expression(p)
                    If p.Trim().Length = 0 OrElse e.HasErrors() Then Fail("cannot be read" & If(e.Error Is Nothing, "", ": " & e.Error.Message.TrimEnd("."c)))
                    For Each kv As KeyValuePair(Of String, ExpressionFunction) In Handlers
                        e.Functions(kv.Key) = kv.Value
                    Next
                    m_parts.Add(e)
                    Dim ones(Vars.Count - 1) As Double
                    For k As Integer = 0 To ones.Length - 1 : ones(k) = 1 : Next
                    Try
                        Calc(e, ones)
                    Catch ex As Exception
                        Fail("cannot be computed: " & ex.GetBaseException().Message)
                    End Try
                End If
            Next
        End Sub

        Private Sub Fail(ByVal msg As String)
            Throw New COptQuestException(COptQuestException.ERR_EXPRESSION, m_what & " " & msg & ": '" & m_text & "'")
        End Sub

        ''' <summary>Bracketed names to [v#], function names to the registered ones, ^ to power.</summary>
        Private Function Rewrite(ByVal t As String, ByVal opt As COptQuestOptimization) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < t.Length
                Dim ch As Char = t(i)
                Dim j As Integer = i + 1
                If ch = "["c Then
                    Dim depth As Integer = 1
                    While j < t.Length AndAlso depth > 0
                        If t(j) = "["c Then depth += 1
                        If t(j) = "]"c Then depth -= 1
                        j += 1
                    End While
                    If depth > 0 Then Fail("has a [ without its ]")
                    Dim name As String = t.Substring(i, j - i)
                    Dim v As COptQuestVariable = opt.FindVariable(name)
                    If v Is Nothing Then Fail("names an unknown control or response " & name)
                    If Not Vars.Contains(v) Then Vars.Add(v)
                    sb.Append("[v").Append(Vars.IndexOf(v)).Append("]")
                ElseIf Char.IsDigit(ch) OrElse ch = "."c Then
                    While j < t.Length AndAlso (Char.IsDigit(t(j)) OrElse t(j) = "."c)
                        j += 1
                    End While
                    Dim m As Match = Regex.Match(t.Substring(j), "^[eE][+-]?\d+")
                    j += m.Length
                    sb.Append(t, i, j - i)
                ElseIf Char.IsLetter(ch) OrElse ch = "_"c Then
                    While j < t.Length AndAlso (Char.IsLetterOrDigit(t(j)) OrElse t(j) = "_"c)
                        j += 1
                    End While
                    Dim id As String = t.Substring(i, j - i).ToLowerInvariant()
                    If Not Handlers.ContainsKey(id) Then Fail("uses an unknown name " & t.Substring(i, j - i) & " (controls and responses go in brackets)")
                    sb.Append(id)
                    If t.Substring(j).TrimStart().StartsWith("(") = False Then sb.Append("()")
                ElseIf ch = "^"c Then
                    sb.Append("**")
                Else
                    sb.Append(ch)
                End If
                i = j
            End While
            Return sb.ToString()
        End Function

        Private Function Calc(ByVal e As Expression, ByVal x As Double()) As Double
            For k As Integer = 0 To x.Length - 1
                e.Parameters("v" & k) = x(k)
            Next
            Return Convert.ToDouble(e.Evaluate(), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Each part's value for the given values; a missing value is a fault.</summary>
        Friend Function Values(ByVal vals As Dictionary(Of COptQuestVariable, Double)) As Double()
            Dim x(Vars.Count - 1) As Double
            For k As Integer = 0 To x.Length - 1
                If Not vals.TryGetValue(Vars(k), x(k)) Then Fail("has no value for " & Vars(k).Name)
            Next
            Dim r(m_parts.Count - 1) As Double
            For p As Integer = 0 To r.Length - 1
                r(p) = If(m_parts(p) Is Nothing, Bounds(BoundIndex), Calc(m_parts(p), x))
            Next
            Return r
        End Function

        ''' <summary>How far the values break the constraint; 0 when it holds.</summary>
        Friend Function Violation(ByVal vals As Dictionary(Of COptQuestVariable, Double)) As Double
            Dim r As Double() = Values(vals)
            Dim total As Double = 0
            For k As Integer = 0 To m_ops.Count - 1
                Dim d As Double = If(m_ops(k) = "<"c, r(k) - r(k + 1), If(m_ops(k) = ">"c, r(k + 1) - r(k), Math.Abs(r(k) - r(k + 1))))
                If Double.IsNaN(d) Then
                    total += 1.0E+300
                ElseIf d > 0.000001 * (1 + Math.Max(Math.Abs(r(k)), Math.Abs(r(k + 1)))) Then
                    total += d
                End If
            Next
            Return total
        End Function

        Friend Function HasUser() As Boolean
            Return Vars.Exists(Function(v) v.Kind = COptQuestVariable.USER)
        End Function

        ''' <summary>Affine when f(x) + f(y) = 2 f((x + y) / 2) at a few random points.</summary>
        Friend Function IsLinear() As Boolean
            Dim r As New Random(7)
            Try
                For Each e As Expression In m_parts
                    If e Is Nothing Then Continue For
                    For t As Integer = 1 To 3
                        Dim x(Vars.Count - 1), y(Vars.Count - 1), m(Vars.Count - 1) As Double
                        For k As Integer = 0 To x.Length - 1
                            x(k) = r.NextDouble() * 4 - 2
                            y(k) = r.NextDouble() * 4 - 2
                            m(k) = (x(k) + y(k)) / 2
                        Next
                        Dim fx As Double = Calc(e, x), fy As Double = Calc(e, y)
                        If Not (Math.Abs(fx + fy - 2 * Calc(e, m)) <= 0.000000001 * (1 + Math.Abs(fx) + Math.Abs(fy))) Then Return False
                    Next
                Next
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
    End Class

End Namespace
