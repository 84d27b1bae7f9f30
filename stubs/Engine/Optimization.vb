' A small working stand-in for the outside optimization engine, written for this project: it tries the
' suggested solutions, then new trial solutions within the variables' bounds and types (random ones and
' neighbours of the best), has the subclass evaluate each replication, and keeps and ranks the results.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq

Namespace com.qualavan.optquest

    ''' <summary>
    ''' Termination reasons: 1 iteration limit, 2 stopped by StopOptimization, 4 no improvement for
    ''' AUTOSTOP solutions, 5 every solution of a (discrete) space tried.
    ''' </summary>
    Public Class COptQuestOptimization
        Private Const AUTOSTOP As Integer = 100
        Private m_license As Integer
        Private m_vars As New List(Of COptQuestVariable)
        Private m_dec, m_perm As List(Of COptQuestVariable)
        Private m_cons As New List(Of COptQuestStringConstraint)
        Private m_obj As COptQuestObjective
        Private m_sugg As New List(Of COptQuestSolution)
        Private m_sols As New List(Of COptQuestSolution)
        Private m_ranked As List(Of COptQuestSolution)
        Private m_seen As New HashSet(Of String)
        Private m_cur As COptQuestSolution
        Private m_rnd As New Random(1)
        Private m_iter As Integer = -1, m_maxIter As Integer = Integer.MaxValue, m_reason As Integer
        Private m_nextSugg, m_sinceBest, m_mode As Integer      ' mode 1: more replications, 2: rank and select
        Private m_minRep As Integer = 1, m_maxRep As Integer = 1, m_dbSize As Integer = 1000
        Private m_addIter, m_addReps, m_addSols, m_rsSols As Integer
        Private m_tol, m_rsProb, m_rsZone As Double
        Private m_useReps, m_useInfeasibility, m_autoStop, m_userStop, m_last, m_stop As Boolean
        Private m_csv As String

        Public Sub New()
        End Sub

#Region "Problem definition"
        Public Sub SetLicenseID(ByVal id As Integer)
            ' The ID is only stored, and nothing in this stub reads it, so no licence check or
            ' licence limit applies here, unlike the OptQuest engine, which needs a valid licence
            ' ID to run.
            m_license = id
        End Sub

        Public Sub AddVariable(ByVal v As COptQuestVariable)
            m_vars.Add(v)
        End Sub

        Public Sub AddConstraint(ByVal c As COptQuestStringConstraint)
            c.Opt = Me
            m_cons.Add(c)
        End Sub

        Public Sub AddObjective(ByVal o As COptQuestObjective)
            o.Opt = Me
            o.Reset()
            m_obj = o
        End Sub

        Public Function CreateSolution() As COptQuestSolution
            Return New COptQuestSolution()
        End Function

        Public Sub AddSuggestedSolution(ByVal s As COptQuestSolution)
            m_sugg.Add(s)
        End Sub

        ''' <summary>Throws COptQuestException for the first expression that is wrong.</summary>
        Public Sub CheckOptimization()
            For Each c As COptQuestStringConstraint In m_cons
                c.CheckExpression()
            Next
            Dim f As Formula = If(m_obj Is Nothing, Nothing, m_obj.F)
        End Sub

        Friend Function FindVariable(ByVal name As String) As COptQuestVariable
            Return m_vars.Find(Function(v) String.Equals(v.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
#End Region

#Region "Options"
        Public Sub SetObjPrecision(ByVal tol As Double)
            m_tol = tol
        End Sub

        Public Sub SetUseInfeasibilityIndex(ByVal b As Boolean)
            m_useInfeasibility = b
        End Sub

        Public Sub SetUseReplications(ByVal b As Boolean)
            m_useReps = b
        End Sub

        Public Sub SetMinimumReplications(ByVal n As Integer)
            m_minRep = n
        End Sub

        Public Sub SetMaximumReplications(ByVal n As Integer)
            m_maxRep = n
        End Sub

        Public Function GetMaximumReplications() As Integer
            Return m_maxRep
        End Function

        Public Sub SetMaximumIterations(ByVal n As Integer)
            m_maxIter = n
        End Sub

        Public Sub SetAutoStop(ByVal b As Boolean)
            m_autoStop = b
        End Sub

        Public Sub SetUserControlledStop(ByVal b As Boolean)
            m_userStop = b
        End Sub

        Public Function GetDataBaseSize() As Integer
            Return m_dbSize
        End Function

        Public Sub SetDataBaseSize(ByVal n As Integer)
            m_dbSize = n
        End Sub

        ''' <summary>Starts the CSV file: a header, then a line per evaluated solution.</summary>
        Public Sub LogSolutions(ByVal csvPath As String)
            File.WriteAllText(csvPath, "Iteration,Replications,Objective,StdDev,Feasible" & _
                String.Concat(m_vars.Select(Function(v) ",""" & v.Name & """")) & Environment.NewLine)
            m_csv = csvPath
        End Sub

        Public Sub SetAdditionalIterations(ByVal n As Integer)
            m_addIter = n
            m_addReps = 0
        End Sub

        Public Sub SetAdditionalReplications(ByVal n As Integer)
            m_addReps = n
        End Sub

        Public Sub SetAdditionalReplicationsSolutions(ByVal n As Integer)
            m_addSols = n
        End Sub

        Public Sub SetRankAndSelectionSolutions(ByVal n As Integer)
            m_rsSols = n
        End Sub

        Public Sub SetRankAndSelectionCorrectProbability(ByVal p As Double)
            m_rsProb = p
        End Sub

        Public Sub SetRankAndSelectionIndifferenceZone(ByVal z As Double)
            m_rsZone = z
        End Sub

        ''' <summary>Ends the search after the current solution (its replications so far).</summary>
        Public Sub StopOptimization()
            m_stop = True
        End Sub
#End Region

#Region "State"
        Public Function GetTerminationReason() As Integer
            Return m_reason
        End Function

        Public Function IsAdditionalReplicationsMode() As Boolean
            Return m_mode = 1
        End Function

        Public Function IsRankAndSelectionMode() As Boolean
            Return m_mode = 2
        End Function

        Public Function GetEvaluateException() As Integer
            Return COptQuestException.ERR_EVALUATE
        End Function

        Public Function GetCurrentSolution() As COptQuestSolution
            Return m_cur
        End Function

        Public Function GetBestSolution() As COptQuestSolution
            Return GetNthBestSolution(1)
        End Function

        ''' <summary>1 is the best: feasible ones first by objective, then the least infeasible.</summary>
        Public Function GetNthBestSolution(ByVal n As Integer) As COptQuestSolution
            If m_ranked Is Nothing Then
                m_ranked = New List(Of COptQuestSolution)(m_sols)
                m_ranked.Sort(AddressOf Compare)
            End If
            Return If(n >= 1 AndAlso n <= m_ranked.Count, m_ranked(n - 1), Nothing)
        End Function

        Public Function IsBestFeasible() As Boolean
            Dim b As COptQuestSolution = GetBestSolution()
            Return b IsNot Nothing AndAlso b.Infeas = 0
        End Function

        ''' <summary>-1 until a search has started.</summary>
        Public Function GetNumberofCompletedIterations() As Integer
            Return m_iter
        End Function

        Public Function IsLastReplication() As Boolean
            Return m_last
        End Function
#End Region

#Region "Callbacks"
        ''' <summary>Runs one replication of the solution and stores the responses in it.</summary>
        Public Overridable Sub Evaluate(ByVal sol As COptQuestSolution)
        End Sub

        Public Overridable Sub MonitorStatus(ByVal sol As COptQuestSolution)
        End Sub

        Public Overridable Sub EfficientFrontier(ByVal sol As COptQuestSolution)
        End Sub
#End Region

#Region "Runs"
        ''' <summary>With a constraint whose bound varies, searches once per bound and reports each
        ''' bound's best to EfficientFrontier.</summary>
        Public Sub Optimize()
            m_dec = m_vars.FindAll(Function(v) v.Kind <> COptQuestVariable.USER)
            m_perm = m_vars.FindAll(Function(v) v.Kind = COptQuestVariable.PERM)
            m_iter = 0
            m_stop = False
            Dim vc As COptQuestStringConstraint = m_cons.LastOrDefault(Function(c) c.IsVariable())
            If vc Is Nothing Then
                Search(m_maxIter)
                Return
            End If
            For b As Integer = 0 To vc.F.Bounds.Length - 1
                vc.F.BoundIndex = b
                For Each s As COptQuestSolution In m_sols
                    Judge(s)
                Next
                m_ranked = Nothing
                Search(CInt(Math.Min(CLng(m_iter) + m_maxIter, Integer.MaxValue)))
                EfficientFrontier(GetBestSolution())
                If m_stop Then Exit For
            Next
        End Sub

        ''' <summary>More iterations of the same search, or (after SetAdditionalReplications) more
        ''' replications of the best solutions, whose replication numbers go on from those done.</summary>
        Public Sub OptimizeAdditional()
            m_stop = False
            If m_addReps <= 0 Then
                Search(CInt(Math.Min(CLng(m_iter) + m_addIter, Integer.MaxValue)))
                Return
            End If
            m_mode = 1
            Try
                For Each s As COptQuestSolution In Ranked().Take(m_addSols).ToList()
                    For k As Integer = 1 To m_addReps
                        Replicate(s)
                        m_last = k = m_addReps OrElse m_stop
                        Finish(s)
                        MonitorStatus(s)
                        If m_stop Then Exit Sub
                    Next
                Next
            Finally
                m_mode = 0
                m_addReps = 0
            End Try
        End Sub

        ''' <summary>Replicates the best solutions until, with the set probability, the leader is
        ''' ahead of each other one (allowing the indifference zone), or all reach the maximum. The
        ''' compared ones then rank first, until the next run ranks all solutions again.</summary>
        Public Sub RankAndSelect()
            m_stop = False
            m_mode = 2
            Try
                Dim cand As List(Of COptQuestSolution) = Ranked().Take(m_rsSols).ToList()
                Dim z As Double = NormInv(Math.Pow(m_rsProb, 1.0 / Math.Max(1, cand.Count - 1)))
                Do Until m_stop
                    Dim more As List(Of COptQuestSolution) = cand.FindAll(Function(s) s.Rep < m_maxRep)
                    If more.Count = 0 OrElse Separated(cand, z) Then Exit Do
                    For Each s As COptQuestSolution In more
                        Replicate(s)
                        m_last = True
                        Finish(s)
                        MonitorStatus(s)
                        If m_stop Then Exit For
                    Next
                Loop
                cand.Sort(AddressOf Compare)
                m_ranked = cand.Concat(Ranked().Except(cand)).ToList()
            Finally
                m_mode = 0
            End Try
        End Sub

        Private Function Separated(ByVal cand As List(Of COptQuestSolution), ByVal z As Double) As Boolean
            If cand.Exists(Function(s) s.Rep < 2) Then Return False
            cand.Sort(AddressOf Compare)
            Dim b As COptQuestSolution = cand(0)
            For Each s As COptQuestSolution In cand.Skip(1)
                If s.Infeas = b.Infeas AndAlso Score(b) - Score(s) + m_rsZone < z * Math.Sqrt(b.Sd ^ 2 / b.Rep + s.Sd ^ 2 / s.Rep) Then Return False
            Next
            Return True
        End Function

        Private Sub Search(ByVal limit As Integer)
            m_sinceBest = 0
            Do
                If m_iter >= limit Then
                    m_reason = 1
                ElseIf m_stop Then
                    m_reason = 2
                ElseIf m_autoStop AndAlso m_sinceBest >= AUTOSTOP Then
                    m_reason = 4
                Else
                    Dim s As COptQuestSolution = NextTrial()
                    If s IsNot Nothing Then
                        RunSolution(s)
                        Continue Do
                    End If
                    m_reason = 5
                End If
                Exit Do
            Loop
        End Sub

        ''' <summary>Fixed replications, or from the minimum to the maximum until the objective's
        ''' confidence interval is narrow enough.</summary>
        Private Sub RunSolution(ByVal s As COptQuestSolution)
            s.Iter = m_iter + 1
            Do
                Replicate(s)
                m_last = Not m_useReps OrElse s.Rep >= m_maxRep OrElse m_stop OrElse (s.Rep >= m_minRep AndAlso Confident(s))
                If m_last Then
                    Dim prev As COptQuestSolution = GetBestSolution()
                    m_iter += 1
                    m_sols.Add(s)
                    s.Reason = If(m_stop, "Stopped", If(s.Rep >= m_maxRep, "Maximum replications", "Confidence level reached"))
                    Finish(s)
                    If prev Is Nothing OrElse (GetBestSolution() Is s AndAlso (s.Infeas < prev.Infeas OrElse Math.Abs(s.Obj - prev.Obj) > m_tol)) Then
                        m_sinceBest = 0
                    Else
                        m_sinceBest += 1
                    End If
                    WriteCsv(s)
                End If
                MonitorStatus(s)
            Loop Until m_last
        End Sub

        Private Sub Replicate(ByVal s As COptQuestSolution)
            s.Rep += 1
            m_cur = s
            Evaluate(s)
            Dim o As Double = 0
            Try
                If m_obj IsNot Nothing Then o = m_obj.F.Values(s.Vals)(0)
            Catch ex As COptQuestException
                o = Double.NaN
            End Try
            s.Objs.Add(o)
            For Each v As COptQuestVariable In m_vars
                If v.Kind = COptQuestVariable.USER Then
                    Dim sum As Double
                    s.Sums.TryGetValue(v, sum)
                    s.Sums(v) = sum + s.GetVariableValue(v)
                End If
            Next
        End Sub

        ''' <summary>Means over the replications, the objective's deviation, and feasibility.</summary>
        Private Sub Finish(ByVal s As COptQuestSolution)
            Dim n As Integer = s.Objs.Count
            s.Obj = s.Objs.Average()
            s.Sd = If(n < 2, 0, Math.Sqrt(s.Objs.Sum(Function(x) (x - s.Obj) ^ 2) / (n - 1)))
            For Each kv As KeyValuePair(Of COptQuestVariable, Double) In s.Sums
                s.Vals(kv.Key) = kv.Value / n
            Next
            Judge(s)
            m_ranked = Nothing
        End Sub

        Private Sub Judge(ByVal s As COptQuestSolution)
            s.Infeas = 0
            For Each c As COptQuestStringConstraint In m_cons
                Try
                    s.Infeas += c.F.Violation(s.Vals)
                Catch ex As COptQuestException
                    s.Infeas += 1.0E+300
                End Try
            Next
        End Sub

        Private Function Confident(ByVal s As COptQuestSolution) As Boolean
            If m_obj Is Nothing OrElse m_obj.ConfType <> 2 OrElse s.Rep < 2 Then Return False
            Finish(s)
            Dim p As Double = {0.8, 0.9, 0.95, 0.98, 0.99, 0.999}(Math.Min(5, Math.Max(0, m_obj.ConfLevel - 1)))
            Return NormInv(1 - (1 - p) / 2) * s.Sd / Math.Sqrt(s.Rep) <= m_obj.ConfError * Math.Abs(s.Obj)
        End Function

        ''' <summary>Standard normal quantile for p in (0.5, 1) (Abramowitz and Stegun 26.2.23).</summary>
        Private Shared Function NormInv(ByVal p As Double) As Double
            Dim t As Double = Math.Sqrt(-2 * Math.Log(1 - Math.Min(p, 0.9999999)))
            Return t - (2.515517 + 0.802853 * t + 0.010328 * t * t) / (1 + 1.432788 * t + 0.189269 * t * t + 0.001308 * t * t * t)
        End Function

        Private Function Score(ByVal s As COptQuestSolution) As Double
            If Double.IsNaN(s.Obj) Then Return Double.NegativeInfinity
            Return If(m_obj IsNot Nothing AndAlso m_obj.Maximize, s.Obj, -s.Obj)
        End Function

        Private Function Compare(ByVal a As COptQuestSolution, ByVal b As COptQuestSolution) As Integer
            Dim c As Integer = a.Infeas.CompareTo(b.Infeas)
            If c = 0 Then c = Score(b).CompareTo(Score(a))
            If c = 0 Then c = a.Iter.CompareTo(b.Iter)
            Return c
        End Function

        Private Function Ranked() As List(Of COptQuestSolution)
            GetNthBestSolution(1)
            Return m_ranked
        End Function

        Private Sub WriteCsv(ByVal s As COptQuestSolution)
            If m_csv Is Nothing Then Return
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            File.AppendAllText(m_csv, String.Join(",", New String() {s.Iter.ToString(), s.Rep.ToString(), s.Obj.ToString("R", inv), _
                s.Sd.ToString("R", inv), If(s.Infeas = 0, "1", "0")}.Concat(m_vars.Select(Function(v) s.GetVariableValue(v).ToString("R", inv)))) & Environment.NewLine)
        End Sub
#End Region

#Region "Trial solutions"
        ''' <summary>Suggested solutions first (each once), then new ones that keep the constraints
        ''' on controls only; Nothing when the space holds no untried solution.</summary>
        Private Function NextTrial() As COptQuestSolution
            While m_nextSugg < m_sugg.Count
                Dim s As COptQuestSolution = Fill(m_sugg(m_nextSugg).Vals)
                m_nextSugg += 1
                If m_seen.Add(Key(s)) Then Return s
            End While
            Dim size As Double = SpaceSize()
            If m_seen.Count >= size Then Return Nothing
            For t As Integer = 1 To 2000
                Dim best As COptQuestSolution = GetBestSolution()
                Dim s As COptQuestSolution = If(best Is Nothing OrElse m_rnd.NextDouble() < 0.3, Fill(Nothing), Neighbour(best))
                If m_seen.Add(Key(s)) AndAlso ControlsFeasible(s) Then Return s
            Next
            If size > 100000 OrElse m_perm.Count > 0 Then Return Nothing
            For i As Integer = 0 To CInt(size) - 1
                Dim x As New Dictionary(Of COptQuestVariable, Double)
                Dim r As Integer = i
                For Each v As COptQuestVariable In m_dec
                    Dim c As Integer = CInt(Count(v))
                    x(v) = v.Lb + (r Mod c) * v.Stp
                    r \= c
                Next
                Dim s As COptQuestSolution = Fill(x)
                If m_seen.Add(Key(s)) AndAlso ControlsFeasible(s) Then Return s
            Next
            Return Nothing
        End Function

        Private Function Count(ByVal v As COptQuestVariable) As Double
            If v.Kind = COptQuestVariable.CONT Then Return Double.PositiveInfinity
            Return Math.Max(1, Math.Floor((v.Ub - v.Lb) / v.Stp + 0.000000001) + 1)
        End Function

        Private Function SpaceSize() As Double
            Dim size As Double = 1
            For Each v As COptQuestVariable In m_dec
                If v.Kind <> COptQuestVariable.PERM Then size *= Count(v)
            Next
            For k As Integer = 2 To m_perm.Count
                size *= k
            Next
            Return size
        End Function

        ''' <summary>A solution from the given values (missing ones at random), put on each variable's
        ''' grid and bounds; the permutation variables get 1..k in the order of their values.</summary>
        Private Function Fill(ByVal x As Dictionary(Of COptQuestVariable, Double)) As COptQuestSolution
            Dim s As New COptQuestSolution()
            For Each v As COptQuestVariable In m_dec
                Dim a As Double
                If x Is Nothing OrElse Not x.TryGetValue(v, a) Then
                    a = If(v.Kind = COptQuestVariable.DISC, v.Lb + m_rnd.Next(CInt(Math.Min(Count(v), Integer.MaxValue))) * v.Stp, v.Lb + m_rnd.NextDouble() * (v.Ub - v.Lb))
                End If
                If v.Kind = COptQuestVariable.CONT Then a = Math.Min(v.Ub, Math.Max(v.Lb, a))
                If v.Kind = COptQuestVariable.DISC Then a = Math.Round(v.Lb + Math.Min(Count(v) - 1, Math.Max(0, Math.Round((a - v.Lb) / v.Stp))) * v.Stp, 10)
                s.Vals(v) = a
            Next
            Dim order As List(Of COptQuestVariable) = m_perm.OrderBy(Function(v) s.Vals(v)).ToList()
            For i As Integer = 0 To order.Count - 1
                s.Vals(order(i)) = i + 1
            Next
            Return s
        End Function

        ''' <summary>Moves one or more variables of the base solution; the steps shrink while the
        ''' best does not improve.</summary>
        Private Function Neighbour(ByVal b As COptQuestSolution) As COptQuestSolution
            Dim x As New Dictionary(Of COptQuestVariable, Double)(b.Vals)
            Dim scale As Double = Math.Max(0.002, 0.25 * Math.Pow(0.5, m_sinceBest \ 15))
            Dim pick As Integer = m_rnd.Next(m_dec.Count)
            For i As Integer = 0 To m_dec.Count - 1
                If i <> pick AndAlso m_rnd.NextDouble() >= 1.0 / m_dec.Count Then Continue For
                Dim v As COptQuestVariable = m_dec(i)
                Dim g As Double = Math.Sqrt(-2 * Math.Log(1 - m_rnd.NextDouble())) * Math.Cos(2 * Math.PI * m_rnd.NextDouble())
                Select Case v.Kind
                    Case COptQuestVariable.CONT
                        x(v) += g * scale * (v.Ub - v.Lb)
                    Case COptQuestVariable.DISC
                        Dim d As Double = Math.Round(g * scale * Count(v))
                        x(v) += If(d = 0, If(m_rnd.Next(2) = 0, -1, 1), d) * v.Stp
                    Case COptQuestVariable.PERM
                        Dim w As COptQuestVariable = m_perm(m_rnd.Next(m_perm.Count))
                        Dim t As Double = x(w)
                        x(w) = x(v)
                        x(v) = t
                End Select
            Next
            Return Fill(x)
        End Function

        Private Function Key(ByVal s As COptQuestSolution) As String
            Return String.Join("|", m_dec.Select(Function(v) s.Vals(v).ToString("R", CultureInfo.InvariantCulture)))
        End Function

        Private Function ControlsFeasible(ByVal s As COptQuestSolution) As Boolean
            For Each c As COptQuestStringConstraint In m_cons
                If Not c.F.HasUser() AndAlso c.F.Violation(s.Vals) > 0 Then Return False
            Next
            Return True
        End Function
#End Region

    End Class

End Namespace
