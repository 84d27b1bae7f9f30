Imports System.Linq
Imports com.qualavan.optquest

''' <summary>
''' The optimization engine's stand-in, driven through the program's own Optimization and
''' SimulationIF on the host stand-in's bank model: Teller (1..6 step 1, start 6) and MaxQueue
''' (0..20, start 10); cost is minimized with at least 300 customers served.
''' </summary>
Public Class EngineTests
    Private m_sim As SimulationIF
    Private m_log As String

    Private Function Bank(ByVal iterations As Integer, Optional ByVal reps As Options.ErrorControlType = Options.ErrorControlType.NONE) As ProblemDefinition
        Dim p As New ProblemDefinition()
        m_sim = New SimulationIF(p)
        m_sim.Connect() : m_sim.Init() : m_sim.LoadModelData()
        For Each d As DecisionVariable In p.DecisionVars
            If d.Name = "Teller" Then d.Included = True : d.LowerBound = 1 : d.UpperBound = 6 : d.DiscreteStepSize = 1 : d.SuggestedValue = 6
            If d.Name = "MaxQueue" Then d.Included = True : d.LowerBound = 0 : d.UpperBound = 20 : d.SuggestedValue = 10
        Next
        For Each o As OutputVariable In p.OutputVars
            o.Included = (o.Name = "Total Cost" OrElse o.Name = "Customers Served")
        Next
        AddConstraint(p, "[Teller] + [MaxQueue] <= 20")
        AddConstraint(p, "[Customers Served] >= 300")
        Dim ob As Objective = p.AddObjective()
        ob.Name = "Cost" : ob.Expression = "[Total Cost]" : ob.Maximize = False : ob.Active = True
        m_log = Path.Combine(TempFolder(), "run.log")
        p.Options.SolutionLogFilePath = m_log
        p.Options.AutoStop = False
        p.Options.IterationCountStop = True
        p.Options.NumIterations = iterations
        p.Options.ErrorControl = reps
        p.Options.NumFixedReplications = 2
        Return p
    End Function

    Private Function AddConstraint(ByVal p As ProblemDefinition, ByVal expr As String) As Constraint
        Dim c As Constraint = p.AddConstraint()
        c.Name = "C" & p.Constraints.Count : c.Expression = expr : c.Included = True
        Return c
    End Function

    Private Function Run(ByVal p As ProblemDefinition, Optional ByVal setup As Action(Of Optimization) = Nothing) As Optimization
        Dim opt As New Optimization(p, m_sim)
        opt.Setup()
        If setup IsNot Nothing Then setup(opt)
        opt.Run()
        Return opt
    End Function

    Private Function Ranked(ByVal opt As Optimization) As List(Of COptQuestSolution)
        Dim all As New List(Of COptQuestSolution)
        Do While opt.GetNthBestSolution(all.Count + 1) IsNot Nothing
            all.Add(opt.GetNthBestSolution(all.Count + 1))
        Loop
        Return all
    End Function

    Private Function Value(ByVal p As ProblemDefinition, ByVal s As COptQuestSolution, ByVal name As String) As Double
        Return s.GetVariableValue(p.DecisionVars.Cast(Of DecisionVariable)().First(Function(d) d.Name = name).OptQuestVar)
    End Function

    <Fact>
    Public Sub Run_FindsABetterFeasibleSolutionThanTheStart_AndLogsEachOne()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(40)
                                   Dim opt As Optimization = Run(p)
                                   Dim all As List(Of COptQuestSolution) = Ranked(opt)
                                   Dim best As COptQuestSolution = opt.GetBestSolution()
                                   Assert.Equal(40, all.Count)
                                   Assert.True(opt.IsBestFeasible())
                                   Assert.True(best.GetObjectiveValue() < all.First(Function(s) s.GetIteration() = 1).GetObjectiveValue())
                                   Assert.True(Value(p, best, "Teller") + Value(p, best, "MaxQueue") <= 20)
                                   For Each c As Constraint In p.Constraints
                                       Assert.True(best.IsFeasible(c.OptQuestConstraint))
                                   Next
                                   ' Infeasible solutions rank after every feasible one.
                                   Dim feasible As Boolean() = all.Select(Function(s) p.Constraints.Cast(Of Constraint)().All(Function(c) s.IsFeasible(c.OptQuestConstraint))).ToArray()
                                   Assert.Equal(feasible.OrderByDescending(Function(f) f), feasible)
                                   opt.CloseLogFile()
                                   Assert.Equal(41, File.ReadAllLines(Path.ChangeExtension(m_log, ".csv")).Length)
                               End Sub)
    End Sub

    <Theory>
    <InlineData("[Teller] + [Nope] <= 2", "[Nope]")>
    <InlineData("Sqr([Teller]) <= 2", "Sqr")>
    <InlineData("[Teller] + <= 2", "cannot be read")>
    <InlineData("[Teller] + 2", "<=")>
    <InlineData("Sqrt(1, 2) <= [Teller]", "Sqrt takes 1")>
    Public Sub BadConstraint_IsRefusedWithItsFault(ByVal expr As String, ByVal fault As String)
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(1)
                                   Dim c As Constraint = AddConstraint(p, expr)
                                   Dim ex As COptQuestException = Assert.Throws(Of COptQuestException)(Sub() p.ValidateConstraint(c))
                                   Assert.Contains(fault, ex.Description)
                                   Assert.False(c.ValidExpression)
                               End Sub)
    End Sub

    <Fact>
    Public Sub Expressions_ReadEditorFunctionsNestedNamesAndBoundLists()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(1)
                                   Dim x As DecisionVariable = p.AddVariable()
                                   x.Name = "X[03]" : x.Included = True : x.LowerBound = 0 : x.UpperBound = 1
                                   Dim cases As New Dictionary(Of String, Boolean()) From {
                                       {"2 * [Teller] + 3 * [X[03]] = 10", {True, False}},
                                       {"Sqrt([Teller]) + Pow([X[03]], 2) + Abs(Max([Teller], 1, 2)) + Mod(7, 3) + Atan2(1, 2) + DtoR(RtoD(1)) + Log(E) + Log10(Pi) + Ceil(Rand) + Floor(Exp(Sin(Cos(Tan(Sinh(Cosh(Tanh(Acos(Asin(Atan(0.5))))))))))) >= 1", {False, False}},
                                       {"[Teller] ^ 2 <= 9", {False, False}},
                                       {"(250, 300, 350) <= [Customers Served]", {True, True}}}
                                   For Each kv As KeyValuePair(Of String, Boolean()) In cases
                                       Dim c As Constraint = AddConstraint(p, kv.Key)
                                       p.ValidateConstraint(c)
                                       Assert.True(c.ValidExpression, kv.Key)
                                       Assert.Equal(kv.Value(0), c.LinearExpression)
                                       Assert.Equal(kv.Value(1), c.VaryingBounds)
                                   Next
                                   Dim ob As Objective = p.ActiveObjective()
                                   ob.Expression = "[Total Cost] <= 3"
                                   Assert.Contains("comparison", Assert.Throws(Of COptQuestException)(Sub() p.ValidateObjective(ob)).Description)
                               End Sub)
    End Sub

    <Fact>
    Public Sub SuggestedSolutions_AreJudgedOnTheControlConstraints()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(1)
                                   Dim ss As SuggestedSolution = p.AddSuggestedSolution()
                                   ss.Included = True
                                   For Each d As DecisionVariable In p.DecisionVars
                                       If d.Included Then ss.SetValue(d, If(d.Name = "Teller", 6, 15))
                                   Next
                                   Assert.True(ss.ValidBounds())
                                   p.ValidateUserSolutions()
                                   Assert.Equal(SuggestedSolution.ConstraintFeasibleType.INFEASIBLE, ss.ConstraintFeasible)
                                   For Each d As DecisionVariable In p.DecisionVars
                                       If d.Name = "MaxQueue" Then ss.SetValue(d, 10)
                                   Next
                                   Assert.True(ss.ValidBounds())
                                   p.ValidateUserSolutions()
                                   ' The control constraint holds; the one on a response waits for a run.
                                   Assert.Equal(SuggestedSolution.ConstraintFeasibleType.UNDETERMINED, ss.ConstraintFeasible)
                               End Sub)
    End Sub

    <Fact>
    Public Sub SmallDiscreteSpace_IsExhausted_SkippingControlInfeasibleTrials()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(100)
                                   Dim q As DecisionVariable = p.DecisionVars.Cast(Of DecisionVariable)().First(Function(d) d.Name = "MaxQueue")
                                   q.Type = DecisionVariable.VariableType.VARINTEGER : q.LowerBound = 10 : q.UpperBound = 12
                                   p.Constraints(0).Expression = "[Teller] + [MaxQueue] <= 15"
                                   Dim opt As Optimization = Run(p)
                                   ' The suggested start (6, 10) breaks the constraint and is still run; of the other
                                   ' 17 solutions only the 12 that keep it are.
                                   Dim all As List(Of COptQuestSolution) = Ranked(opt)
                                   Assert.Equal(13, all.Count)
                                   Assert.True(all.Where(Function(s) s.GetIteration() > 1).All(Function(s) Value(p, s, "Teller") + Value(p, s, "MaxQueue") <= 15))
                                   Assert.True(opt.OptimalSolutionFound)
                                   Assert.True(opt.IsBestFeasible())
                               End Sub)
    End Sub

    <Fact>
    Public Sub AutoStop_EndsTheRunWhenTheBestStopsImproving()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(1)
                                   p.Options.IterationCountStop = False
                                   p.Options.AutoStop = True
                                   Dim opt As Optimization = Run(p)
                                   Assert.True(opt.OptimizationAutoStopped)
                                   Assert.True(opt.GetNumberofCompletedIterations() > 100)
                               End Sub)
    End Sub

    <Fact>
    Public Sub StopOptimization_EndsTheRunAfterTheCurrentSolution()
        OnUiThread("Bank.xml", Sub()
                                   Dim calls As Integer = 0
                                   Dim opt As Optimization = Run(Bank(50), Sub(o) o.StatusSubroutine = Sub()
                                                                                                     calls += 1
                                                                                                     If calls = 10 Then o.StopOptimization()
                                                                                                 End Sub)
                                   Assert.Equal(2, opt.GetTerminationReason())
                                   Assert.InRange(opt.GetNumberofCompletedIterations(), 1, 10)
                                   Assert.NotNull(opt.GetBestSolution())
                               End Sub)
    End Sub

    <Fact>
    Public Sub Replications_AreFixedOrRunToTheConfidenceLevel()
        OnUiThread("Bank.xml", Sub()
                                   Assert.True(Ranked(Run(Bank(5, Options.ErrorControlType.FIXEDREPLICATIONS))).All(Function(s) s.GetReplication() = 2))
                                   Dim p As ProblemDefinition = Bank(5, Options.ErrorControlType.VARYREPLICATIONS)
                                   p.Options.NumMinimumReplications = 2 : p.Options.NumMaximumReplications = 8
                                   p.Options.ConfidenctErrorPct = 0.2
                                   Assert.True(Ranked(Run(p)).All(Function(s) s.GetReplication() = 2 AndAlso s.GetReplicationTerminationReasonString() = "Confidence level reached"))
                                   p = Bank(5, Options.ErrorControlType.VARYREPLICATIONS)
                                   p.Options.NumMinimumReplications = 2 : p.Options.NumMaximumReplications = 8
                                   p.Options.ConfidenctErrorPct = 0.0001
                                   Assert.True(Ranked(Run(p)).All(Function(s) s.GetReplication() = 8 AndAlso s.GetReplicationStandardDeviation() > 0))
                               End Sub)
    End Sub

    <Fact>
    Public Sub MoreIterations_ContinueTheSameSearch()
        OnUiThread("Bank.xml", Sub()
                                   Dim opt As Optimization = Run(Bank(15))
                                   Dim before As Double = opt.GetBestSolution().GetObjectiveValue()
                                   opt.RunMoreIterations(10)
                                   Assert.Equal(25, opt.GetNumberofCompletedIterations())
                                   Assert.True(opt.GetBestSolution().GetObjectiveValue() <= before)
                               End Sub)
    End Sub

    <Fact>
    Public Sub MoreReplications_AreAddedToTheBestSolutions()
        OnUiThread("Bank.xml", Sub()
                                   Dim opt As Optimization = Run(Bank(10, Options.ErrorControlType.FIXEDREPLICATIONS))
                                   Dim top As List(Of COptQuestSolution) = Ranked(opt).Take(3).ToList()
                                   Dim modes As New List(Of Boolean)
                                   opt.ReplicationDisplaySubroutine = Sub() modes.Add(opt.IsAdditionalReplicationsMode())
                                   opt.RunMoreReplications(4, 3)
                                   Assert.True(top.All(Function(s) s.GetReplication() = 6))
                                   Assert.Equal(12, modes.Count)
                                   Assert.DoesNotContain(False, modes)
                                   Assert.Equal(7, Ranked(opt).Where(Function(s) s.GetReplication() = 2).Count())
                               End Sub)
    End Sub

    <Fact>
    Public Sub RankAndSelect_ReplicatesTheCandidatesAndRanksByTheNewMeans()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(10, Options.ErrorControlType.FIXEDREPLICATIONS)
                                   p.Constraints(1).Included = False
                                   Dim opt As Optimization = Run(p)
                                   Dim top As List(Of COptQuestSolution) = Ranked(opt).Take(3).ToList()
                                   opt.RunRankAndSelect(0.5, 0.95, 12, 3)
                                   Assert.True(top.All(Function(s) s.GetReplication() > 2 AndAlso s.GetReplication() <= 12))
                                   Dim means As Double() = Ranked(opt).Where(Function(s) top.Contains(s)).Select(Function(s) s.GetObjectiveValue()).ToArray()
                                   Assert.Equal(means.OrderBy(Function(m) m), means)
                               End Sub)
    End Sub

    <Fact>
    Public Sub VaryingBounds_GiveOneFrontierPointPerBound()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = Bank(10)
                                   AddConstraint(p, "(250, 300, 350) <= [Customers Served]")
                                   Dim points As Integer = 0
                                   Dim opt As Optimization = Run(p, Sub(o) o.UpdateEF = Sub() points += 1)
                                   Assert.Equal(3, points)
                                   Assert.Equal(30, opt.GetNumberofCompletedIterations())
                               End Sub)
    End Sub
End Class
