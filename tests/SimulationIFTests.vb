Imports System.Linq
Imports com.qualavan.optquest

''' <summary>The program's link to the simulation host (SimulationIF), on the host stand-in's sample models.</summary>
Public Class SimulationIFTests

    ''' <summary>
    ''' Connect comes before Init, and after both calls LoadFailed shows whether the model was
    ''' accepted; the refusal test relies on nothing more than this.
    ''' </summary>
    Private Shared Function Attach(ByVal p As ProblemDefinition) As SimulationIF
        Dim sim As New SimulationIF(p)
        sim.Connect()
        sim.Init()
        Return sim
    End Function

    ''' <summary>Loads the model, includes what may be included (not whole arrays), and returns a trial runner.</summary>
    Private Shared Function Trials(ByVal p As ProblemDefinition, ByVal sim As SimulationIF) As Func(Of Double, Integer, Double())
        ' LoadModelData fills the problem's decision and output variables from the model. Each
        ' control then gets a continuous OptQuest variable over its own bounds and each output
        ' gets a user-controlled one, all set before SimulationInit.
        sim.LoadModelData()
        For Each v As DecisionVariable In p.DecisionVars
            v.Included = v.AllowInclude
            v.OptQuestVar = New COptQuestContinuousVariable(v.Name, v.LowerBound, v.UpperBound)
        Next
        For Each o As OutputVariable In p.OutputVars
            o.Included = o.SimulationOutput.AllowInclude
            o.OptQuestVar = New COptQuestUserControlledVariable(o.Name)
        Next
        sim.SimulationInit()
        ' One COptQuestOptimization is shared by every call of the returned runner and only
        ' creates its solutions.
        Dim opt As New COptQuestOptimization()
        ' The runner sets Teller to the given value and every other control to its suggested
        ' value, and pushes these to the simulation. It calls InitforMoreReplications with rep - 1
        ' before RunSimulation(rep), so run(2, 1) passes 0 and then 1. Outputs come back in
        ' OutputVars order.
        Return Function(teller As Double, rep As Integer) As Double()
                   Dim s As COptQuestSolution = opt.CreateSolution()
                   For Each v As DecisionVariable In p.DecisionVars
                       s.SetVariableValue(v.OptQuestVar, If(v.Name = "Teller", teller, v.SuggestedValue))
                   Next
                   sim.SetVariableValues(s)
                   sim.InitforMoreReplications(rep - 1)
                   sim.RunSimulation(rep)
                   sim.GetOutputVariableValues(s)
                   Return p.OutputVars.Cast(Of OutputVariable).Select(Function(o) s.GetVariableValue(o.OptQuestVar)).ToArray()
               End Function
    End Function

    <Fact>
    Public Sub LoadsTheModelAndRunsTrialsThatFollowControlsAndReplications()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As New ProblemDefinition
                                   Dim sim As SimulationIF = Attach(p)
                                   ' The bank model loads with three controls in a fixed order and
                                   ' with fixed categories. Teller has bounds 1 to 3 and suggested
                                   ' value 2, Staff is an array whose first dimension ends at 3,
                                   ' and the outputs have five data types.
                                   Assert.True(sim.DemoVersion)
                                   Dim run As Func(Of Double, Integer, Double()) = Trials(p, sim)
                                   Assert.False(p.LoadFailed)
                                   Assert.EndsWith("Bank.xml", p.ModelName)
                                   Dim vars As DecisionVariable() = p.DecisionVars.Cast(Of DecisionVariable).ToArray()
                                   Assert.Equal({"Teller", "MaxQueue", "Staff[1..3]"}, vars.Select(Function(v) v.Name))
                                   Assert.Equal({"Resources", "User Specified", "Shifts"}, vars.Select(Function(v) v.SimulationVar.Category))
                                   Assert.Equal({1.0, 3.0, 2.0}, {vars(0).LowerBound, vars(0).UpperBound, vars(0).SuggestedValue})
                                   Assert.Equal(3, vars(2).SimulationVar.Dim1UpperLimit)
                                   Dim outs As OutputVariable() = p.OutputVars.Cast(Of OutputVariable).ToArray()
                                   Assert.Equal({"WaitTime", "Count", "Utilization", "Cost", "Variable"}, outs.Select(Function(o) o.SimulationOutput.DataType))

                                   ' The same Teller value and replication give identical outputs,
                                   ' so a trial is repeatable. Teller 3 lowers the first output
                                   ' compared with Teller 2, and replication 2 differs from
                                   ' replication 1.
                                   Dim a As Double() = run(2, 1)
                                   Assert.Equal(a, run(2, 1))
                                   Assert.True(run(3, 1)(0) < a(0))
                                   Assert.NotEqual(a, run(2, 2))
                                   Assert.False(sim.SimulationError)
                                   Assert.Empty(Messages)
                                   ' The model is read late-bound as Object, and after
                                   ' ResetSimulation its maximum replications property reads 10.
                                   Dim model As Object = GetMember(sim, "_oModel")
                                   sim.ResetSimulation()
                                   Assert.Equal(10, model.SIMAN.RunMaximumReplications)
                               End Sub)
    End Sub

    <Theory>
    <InlineData(Nothing, "No simulation model is open")>
    <InlineData("BankLarge.xml", "limits of the demo version")>
    Public Sub InitRefusesAMissingModelOrOneOverTheDemoLimit(ByVal model As String, ByVal message As String)
        ' Both an absent model and the larger sample are refused: LoadFailed is set and a message
        ' names the reason.
        OnUiThread(model, Sub()
                              Dim p As New ProblemDefinition
                              Attach(p)
                              Assert.True(p.LoadFailed)
                              Assert.Contains(Messages, Function(m) m.Contains(message))
                          End Sub)
    End Sub

    <Fact>
    Public Sub ASimulationErrorEndsTheReplication()
        Dim file As String = Path.Combine(TempFolder(), "BankError.xml")
        ' A copy of Bank.xml gets a simanerror attribute on its Model element. A single trial on
        ' that copy sets SimulationError and reports the error in a message.
        IO.File.WriteAllText(file, IO.File.ReadAllText(SampleFile("Bank.xml")).Replace("<Model ", "<Model simanerror=""0"" "))
        OnUiThread(file, Sub()
                             Dim p As New ProblemDefinition
                             Dim sim As SimulationIF = Attach(p)
                             Trials(p, sim)(2, 1)
                             Assert.True(sim.SimulationError)
                             Assert.Contains(Messages, Function(m) m.Contains("simulation reported an error"))
                         End Sub)
    End Sub
End Class
