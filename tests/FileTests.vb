Imports System.Linq

''' <summary>Problem files: the .opt file written and read back, the legacy text format, and their error paths.</summary>
Public Class FileTests

    ''' <summary>
    ''' Builds a problem that touches each part the .opt writer stores: an included, bounded
    ''' control, a constraint, a minimized objective, a suggested solution and two options. It
    ''' writes the problem, reads it into a fresh ProblemDefinition and compares the two part by
    ''' part.
    ''' </summary>
    <Fact>
    Public Sub AProblemSavedAndReadBackKeepsEveryPart()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As New ProblemDefinition
                                   Dim sim As New SimulationIF(p)
                                   ' Connect, Init and then LoadModelData run before the lookup of
                                   ' "Teller", so p holds the model's controls and responses by
                                   ' the time FindVariableByName searches them.
                                   sim.Connect()
                                   sim.Init()
                                   sim.LoadModelData()
                                   Dim teller As DecisionVariable = p.FindVariableByName("Teller")
                                   teller.Included = True
                                   teller.UpperBound = 4
                                   Dim con As Constraint = p.AddConstraint()
                                   con.Expression = "[Teller] <= 3"
                                   Dim obj As Objective = p.AddObjective()
                                   ' The objective names the fourth output variable (index 3) by
                                   ' its bracketed name, so the round trip is checked against
                                   ' whatever text that gives, not a fixed string.
                                   obj.Expression = p.OutputVars(3).BracketedName
                                   obj.Maximize = False
                                   Dim sol As SuggestedSolution = p.AddSuggestedSolution()
                                   sol.SetValue(teller, 2)
                                   p.Options.NumIterations = 42
                                   p.Options.ErrorControl = Options.ErrorControlType.VARYREPLICATIONS

                                   Dim file As String = Path.Combine(TempFolder(), "bank.opt")
                                   OptFile.WriteOptFile(file, p)
                                   ' back starts as Nothing and only ReadOptFile can fill it;
                                   ' every assertion below reads through it.
                                   Dim back As ProblemDefinition = Nothing
                                   OptFile.ReadOptFile(file, back)

                                   Assert.Equal(p.DecisionVars.Count, back.DecisionVars.Count)
                                   Dim t As DecisionVariable = back.FindVariableByName("Teller")
                                   Assert.True(t.Included)
                                   Assert.Equal(4.0, t.UpperBound)
                                   ' The test never sets Category; it comes from the model load,
                                   ' so this checks that the reader also restores the link to the
                                   ' simulation variable.
                                   Assert.Equal("Resources", t.SimulationVar.Category)
                                   Assert.Equal(p.OutputVars.Count, back.OutputVars.Count)
                                   Assert.Equal("[Teller] <= 3", back.Constraints(0).Expression)
                                   Assert.Equal(obj.Expression, back.Objectives(0).Expression)
                                   Assert.False(back.Objectives(0).Maximize)
                                   ' The value is looked up by the VarID of the variable read
                                   ' back, so IDs have to agree between the written and the read
                                   ' problem.
                                   Assert.Equal(2.0, back.SuggestedSolutions(0).GetValue(t.VarID))
                                   Assert.Equal(42, back.Options.NumIterations)
                                   Assert.Equal(Options.ErrorControlType.VARYREPLICATIONS, back.Options.ErrorControl)
                               End Sub)
    End Sub

    ''' <summary>
    ''' Nothing is passed in place of a model file, so every value asserted here comes from the
    ''' checked-in legacy file alone.
    ''' </summary>
    <Fact>
    Public Sub ALegacyFileGivesControlsConstraintObjectiveAndOptions()
        OnUiThread(Nothing, Sub()
                                Dim p As New ProblemDefinition
                                Dim legacy As New VB6File()
                                legacy.ReadVB6File(Path.Combine(Root, "tests", "data", "Legacy.opt"), p)

                                Assert.True(p.VB6OptFile)
                                ' The cast gives a typed array whose order is checked: Teller
                                ' first, then the array element Delay[3].
                                Dim vars As DecisionVariable() = p.DecisionVars.Cast(Of DecisionVariable).ToArray()
                                Assert.Equal({"Teller", "Delay[3]"}, vars.Select(Function(v) v.Name))
                                Assert.Equal(DecisionVariable.VariableType.VARDISCRETE, vars(0).Type)
                                ' The four values are, in order, lower bound 1, suggested value 2,
                                ' upper bound 5 and discrete step 1.
                                Assert.Equal({1.0, 2.0, 5.0, 1.0}, {vars(0).LowerBound, vars(0).SuggestedValue, vars(0).UpperBound, vars(0).DiscreteStepSize})
                                Assert.Equal(SimulationVariable.SimulationVariableType.RESOURCE, vars(0).SimulationVar.ControlType)
                                Assert.Equal(3, vars(1).SimulationVar.Dim1)
                                ' The texts are compared exactly, spacing included; the third
                                ' keeps the list-of-bounds form (20, 15, 10) as text.
                                Assert.Equal({"2 * [Teller] + 3 * [Delay[3]]<=10", "[WaitTime] <= 5", "[Cost] <= (20, 15, 10)"}, p.Constraints.Cast(Of Constraint).Select(Function(c) c.Expression))
                                ' The first constraint gets the name "Constraint1" because none is
                                ' given to it in the legacy file.
                                Assert.Equal("Constraint1", p.Constraints(0).Name)
                                Assert.Equal("[Throughput[01,02]]", p.Objectives(0).Expression)
                                Assert.True(p.Objectives(0).Maximize)
                                Assert.True(p.Options.AutoStop)
                                Assert.Equal(0.5, p.Options.Tolerance)
                                Assert.Equal(Options.ErrorControlType.VARYREPLICATIONS, p.Options.ErrorControl)
                                Assert.Equal({3, 8}, {p.Options.NumMinimumReplications, p.Options.NumMaximumReplications})
                            End Sub)
    End Sub

    <Fact>
    Public Sub OpeningATextFileSaysItCouldNotBeReadAndBringsBackTheStartUpPage()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim file As String = Path.Combine(TempFolder(), "notes.txt")
                                   IO.File.WriteAllText(file, "just some notes" & vbLf)
                                   CallMember(main, "LoadOptFile", file)
                                   ' Only the start is compared, so any text after the
                                   ' STR_FILEREADERR resource, such as details of the failure,
                                   ' does not matter.
                                   Assert.Contains(Messages, Function(m) m.StartsWith(Strings("ArenaExplorerFormStrings", "STR_FILEREADERR")))
                                   ' A start-up page has to exist again after the failed load.
                                   Assert.NotNull(GetMember(main, "m_StartUpForm"))
                               End Sub)
    End Sub

    <Fact>
    Public Sub AFirstStartWithNoConfigFileShowsTheStartUpPage()
        OnUiThread("Bank.xml", Sub()
                                   ' The test depends on no config file existing beforehand;
                                   ' starting the main window is what creates it (checked after
                                   ' the start).
                                   Assert.False(IO.File.Exists(ConfigSettings.ConfigFilePath))
                                   StartMainWindow()
                                   Assert.Contains(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is StartUpForm)
                                   Assert.True(IO.File.Exists(ConfigSettings.ConfigFilePath))
                               End Sub)
    End Sub
End Class
