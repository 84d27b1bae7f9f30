Imports System.Linq
Imports com.qualavan.optquest

''' <summary>
''' Options, a run with its progress window, Stop, the best solutions with one solution's details
''' and more iterations, and Print, through the main window on a saved bank problem: Teller (1..6)
''' and MaxQueue (0..20), cost minimized with at least 300 customers served.
''' </summary>
Public Class RunTests

    ''' <summary>
    ''' Options are set through the Options form and saved with SaveOptFile, then read back into a
    ''' separate ProblemDefinition so the checks see what the file stored rather than the live form.
    ''' The confidence level is set on the problem before the form opens and is never changed in the
    ''' form, so its check shows that untouched values also survive the save.
    ''' </summary>
    <Fact>
    Public Sub Options_AreSetInTheFormAndKeptInTheSavedFile()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = BankProblem(50)
                                   p.Options.ConfidenceLevelPercent = Options.ConfidenceLevelType.PCT90
                                   Dim main As ArenaExplorerForm = OpenProblem(p)
                                   Dim f As Form = Show(main, "m_OptionsNodeIndex")
                                   ' With the iteration count unchecked, turning suggested
                                   ' solutions on and then off again leaves the iteration box
                                   ' disabled. The count is switched back on only after that is
                                   ' checked.
                                   GetMember(f, "ChkNumIterations").Checked = False
                                   GetMember(f, "ChkSuggestedSols").Checked = True
                                   GetMember(f, "ChkSuggestedSols").Checked = False
                                   Assert.False(GetMember(f, "NumIterations").Enabled)
                                   GetMember(f, "ChkNumIterations").Checked = True
                                   GetMember(f, "NumIterations").Value = 40
                                   GetMember(f, "ChkAutomaticStop").Checked = True
                                   ' Choosing varying replications enables the minimum box and
                                   ' disables the fixed count, so here the inputs of the two modes
                                   ' are not editable together.
                                   GetMember(f, "RadioVaryReps").Checked = True
                                   Assert.True(GetMember(f, "NumMinReps").Enabled)
                                   Assert.False(GetMember(f, "NumFixedReps").Enabled)
                                   GetMember(f, "NumMinReps").Value = 4
                                   GetMember(f, "NumMaxReps").Value = 9
                                   ' The form takes a percentage: the 5 entered here is read back
                                   ' below as the fraction 0.05, compared to six decimal places.
                                   GetMember(f, "NumCIPct").Value = 5
                                   Dim log As String = Path.Combine(TempFolder(), "solutions.log")
                                   GetMember(f, "TextSolutionsFile").Text = log
                                   ' The file at main.CurrentFile is parsed right after saving, so
                                   ' every value asserted below has been written and read again.
                                   CallMember(main, "SaveOptFile")
                                   Dim saved As New ProblemDefinition
                                   OptFile.ReadOptFile(main.CurrentFile, saved)
                                   With saved.Options
                                       Assert.Equal({40, 4, 9}, {.NumIterations, .NumMinimumReplications, .NumMaximumReplications})
                                       Assert.True(.IterationCountStop AndAlso .AutoStop AndAlso .Valid)
                                       Assert.Equal(Options.ErrorControlType.VARYREPLICATIONS, .ErrorControl)
                                       Assert.Equal(Options.ConfidenceLevelType.PCT90, .ConfidenceLevelPercent)
                                       Assert.Equal(0.05, .ConfidenctErrorPct, 6)
                                       Assert.Equal(log, .SolutionLogFilePath)
                                   End With

                                   ' Switching to fixed replications disables the minimum box
                                   ' again. The second save is read into the same object, and the
                                   ' new mode and the count 7 replace the earlier values.
                                   GetMember(f, "RadioFixedReps").Checked = True
                                   Assert.False(GetMember(f, "NumMinReps").Enabled)
                                   GetMember(f, "NumFixedReps").Value = 7
                                   CallMember(main, "SaveOptFile")
                                   OptFile.ReadOptFile(main.CurrentFile, saved)
                                   Assert.Equal(Options.ErrorControlType.FIXEDREPLICATIONS, saved.Options.ErrorControl)
                                   Assert.Equal(7, saved.Options.NumFixedReplications)
                               End Sub)
    End Sub

    ''' <summary>
    ''' A 30-iteration run is started from the Options form's optimize button, and it has finished
    ''' by the time Click returns. The progress window, the improvements grid, both log files and
    ''' the window shown afterwards are therefore all checked once the run is over.
    ''' </summary>
    <Fact>
    Public Sub Run_FillsTheProgressWindow_EndsWithTheBestFeasibleSolution_AndWritesTheLogs()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = OpenProblem(BankProblem(30))
                                   Click(Show(main, "m_OptionsNodeIndex"), "BtnOptimize")
                                   Dim opt As Optimization = GetMember(main, "m_opt")
                                   ' The form behind the solutions node must be of the progress
                                   ' window class.
                                   Dim progress As Form = NodeForm(main, "m_SolutionsNodeIndex")
                                   Assert.IsType(Of ArenaSolutionForm)(progress)
                                   Assert.Equal(30, opt.GetNumberofCompletedIterations())
                                   Assert.True(opt.IsBestFeasible())
                                   ' The status is compared with a resource string looked up by
                                   ' key, not with literal text.
                                   Assert.Equal(Strings("ArenaSolutionFormStrings", "STR_OPT_COMPLETE"), GetMember(progress, "TextStatus").Text)
                                   Assert.Equal("30", GetMember(progress, "TextIterations").Text)
                                   ' Newest improvement first, down to the first solution tried.
                                   Dim improved As DataRow() = Rows(progress)
                                   ' The top row holds the best solution's iteration and the
                                   ' bottom row holds iteration 1, so the first solution tried is
                                   ' listed as an improvement here.
                                   Assert.Equal(opt.GetBestSolution().GetIteration(), CInt(improved.First()(0)))
                                   Assert.Equal(1, CInt(improved.Last()(0)))
                                   ' Column 1, read from top to bottom, must already be in
                                   ' ascending order, which means each newer improvement has a
                                   ' lower cost. For example, costs of 900, 950 and 1200 from top
                                   ' to bottom pass, while 950 followed by 900 would fail.
                                   Assert.Equal(improved.Select(Function(r) CDbl(r(1))).OrderBy(Function(x) x), improved.Select(Function(r) CDbl(r(1))))
                                   ' Each improvement row carries four columns.
                                   Assert.Equal(4, improved.First().ItemArray.Length)

                                   ' The log path comes from the problem's options, and the log's
                                   ' text must name the objective. The CSV file of the same name
                                   ' has 31 lines for 30 iterations: one per iteration plus one
                                   ' more.
                                   Dim log As String = main.OptProblem.Options.SolutionLogFilePath
                                   Assert.Contains("Objective:  Cost: [Total Cost]", File.ReadAllText(log))
                                   Assert.Equal(31, File.ReadAllLines(Path.ChangeExtension(log, ".csv")).Length)
                                   ' After the run, the post-optimization form is the active
                                   ' window and no run is marked as in progress.
                                   Assert.IsType(Of ArenaPostOptimizationForm)(main.ActiveMdiChild)
                                   Assert.False(main.OptInProgress)
                               End Sub)
    End Sub

    ''' <summary>
    ''' With RunSuggestedSolutions set, the 50 iterations in the options are not used. The three
    ''' included solutions, with Teller 1, 2 and 3, plus the controls' own values give 4 completed
    ''' iterations. The sorted Teller values read from the listed rows must be 1, 2, 3 and 6.
    ''' </summary>
    <Fact>
    Public Sub RunOnlySuggestedSolutions_EvaluatesTheControlsOwnValuesAndEveryIncludedSolution()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = BankProblem(50)
                                   For teller As Integer = 1 To 3
                                       Dim ss As SuggestedSolution = p.AddSuggestedSolution()
                                       ss.Included = True
                                       ss.SetValue(p.FindVariableByName("Teller"), teller)
                                       ss.SetValue(p.FindVariableByName("MaxQueue"), 5)
                                       ' Each suggested solution is checked against the bounds of
                                       ' Teller (1..6) and MaxQueue (0..20) before the run.
                                       Assert.True(ss.ValidBounds())
                                   Next
                                   p.Options.RunSuggestedSolutions = True
                                   Dim main As ArenaExplorerForm = OpenProblem(p)
                                   Click(Show(main, "m_OptionsNodeIndex"), "BtnOptimize")
                                   Assert.Equal(4, CType(GetMember(main, "m_opt"), Optimization).GetNumberofCompletedIterations())
                                   Assert.Equal({1.0, 2.0, 3.0, 6.0}, Rows(main.ActiveMdiChild).Select(Function(r) CDbl(r("Teller"))).OrderBy(Function(x) x))
                               End Sub)
    End Sub

    ''' <summary>
    ''' Without an objective, the start menu is refused with STR_NOOBJECTIVE. No Optimization object
    ''' is created, and the solutions node index stays at -1.
    ''' </summary>
    <Fact>
    Public Sub Run_WithoutAnObjective_IsRefused()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = OpenProblem(BankProblem(10, withObjective:=False))
                                   Click(main, "MenuStartOpt")
                                   Assert.Contains(Strings("ArenaExplorerFormStrings", "STR_NOOBJECTIVE"), Messages)
                                   Assert.Null(GetMember(main, "m_opt"))
                                   Assert.Equal(-1, GetMember(main, "m_SolutionsNodeIndex"))
                               End Sub)
    End Sub

    ''' <summary>
    ''' Each invalid setting is tried in turn, and a valid value is restored before the next one, so
    ''' only one fault is present at a time.
    ''' </summary>
    <Fact>
    Public Sub InvalidOptions_AreMarkedAndTheRunIsRefused()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = OpenProblem(BankProblem(10))
                                   Dim f As Form = Show(main, "m_OptionsNodeIndex")
                                   Dim errors As ErrorProvider = GetMember(f, "ErrProvider")
                                   ' The captured messages are cleared first, so exactly one
                                   ' STR_BADOPTIONS message is expected per attempt. The error
                                   ' text must sit on the named control, no run object may appear,
                                   ' and the optimize button must stay enabled for another try.
                                   Dim refused = Sub(control As String, key As String)
                                                     Messages.Clear()
                                                     Click(f, "BtnOptimize")
                                                     Assert.Equal(Strings("ArenaOptionsFormStrings", key), errors.GetError(GetMember(f, control)))
                                                     Assert.Equal({Strings("ArenaExplorerFormStrings", "STR_BADOPTIONS")}, Messages)
                                                     Assert.Null(GetMember(main, "m_opt"))
                                                     Assert.True(GetMember(f, "BtnOptimize").Enabled)
                                                 End Sub
                                   ' With neither an iteration count nor a manual stop there is no
                                   ' stop condition, and the error is placed on ChkManualStop.
                                   GetMember(f, "ChkNumIterations").Checked = False
                                   refused("ChkManualStop", "STR_STOPERROR")
                                   GetMember(f, "ChkNumIterations").Checked = True

                                   GetMember(f, "RadioVaryReps").Checked = True
                                   ' A minimum and maximum of 6 replications each are refused,
                                   ' with the error on the maximum box. Fixed replications are
                                   ' then chosen again so this fault does not carry over to the
                                   ' next check.
                                   GetMember(f, "NumMinReps").Value = 6
                                   GetMember(f, "NumMaxReps").Value = 6
                                   refused("NumMaxReps", "STR_MAXREPSERROR")
                                   GetMember(f, "RadioFixedReps").Checked = True

                                   ' An empty log file path is refused with the directory error,
                                   ' which is placed on the label rather than on the text box.
                                   GetMember(f, "TextSolutionsFile").Text = ""
                                   refused("LblLogFile", "STR_DIRERROR")
                                   ' Running only suggested solutions, with none there, leaves no stop option.
                                   GetMember(f, "ChkNumIterations").Checked = False
                                   GetMember(f, "ChkSuggestedSols").Checked = True
                                   ' SaveOptions copies the form into the problem without clicking
                                   ' optimize, so ValidOptions is tested directly.
                                   CallMember(f, "SaveOptions")
                                   Assert.False(main.OptProblem.ValidOptions())
                               End Sub)
    End Sub

    <Fact>
    Public Sub Stop_EndsTheRunEarly_AndTheBestSoFarIsShown()
        OnUiThread("Bank.xml", Sub()
                                   ' The run is set to 1000 iterations so it is still going when
                                   ' the timer fires. Answer is set to Yes to confirm the stop
                                   ' question, whose text is the only message expected.
                                   Dim main As ArenaExplorerForm = OpenProblem(BankProblem(1000))
                                   Answer = DialogResult.Yes
                                   ' A Windows Forms timer ticks on the UI message loop, so its
                                   ' handler can click the stop menu while the start click is
                                   ' still inside the run. The handler stops the timer first so
                                   ' the stop is sent only once.
                                   Dim stopper As New System.Windows.Forms.Timer With {.Interval = 500}
                                   AddHandler stopper.Tick, Sub()
                                                                stopper.Stop()
                                                                GetMember(main, "MenuStopOpt").PerformClick()
                                                            End Sub
                                   stopper.Start()
                                   Click(main, "MenuStartOpt")
                                   Dim opt As Optimization = GetMember(main, "m_opt")
                                   Assert.Equal({Strings("ArenaExplorerFormStrings", "STR_STOPOPT")}, Messages)
                                   ' A count between 1 and 999 shows that the run ended early,
                                   ' with at least one iteration finished before the stop.
                                   Assert.InRange(opt.GetNumberofCompletedIterations(), 1, 999)
                                   Assert.True(opt.UserStoppedOpt)
                                   ' UserStoppedOpt stays set on the optimization, while StopOpt
                                   ' on the simulation interface reads false again after the run.
                                   Assert.False(CType(GetMember(main, "m_simIF"), SimulationIF).StopOpt)
                                   Assert.Equal(Strings("ArenaSolutionFormStrings", "STR_STOPPED"), GetMember(NodeForm(main, "m_SolutionsNodeIndex"), "TextStatus").Text)
                                   ' The first row of the best-solutions list has rank 1 in column
                                   ' 0 and the best solution's iteration in column 1. The start
                                   ' menu is usable again afterwards.
                                   Dim best As DataRow = Rows(main.ActiveMdiChild).First()
                                   Assert.Equal({1, opt.GetBestSolution().GetIteration()}, {CInt(best(0)), CInt(best(1))})
                                   Assert.True(GetMember(main, "MenuStartOpt").Enabled)
                               End Sub)
    End Sub

    ''' <summary>
    ''' A 20-iteration run lists all 20 solutions ranked 1 to 20 in column 0. Each row's column 1
    ''' matches GetNthBestSolution for that rank.
    ''' </summary>
    <Fact>
    Public Sub BestSolutions_AreRanked_OneOpensItsDetails_AndMoreIterationsContinueTheSearch()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = OpenProblem(BankProblem(20))
                                   Click(main, "MenuStartOpt")
                                   Dim opt As Optimization = GetMember(main, "m_opt")
                                   Dim post As Form = main.ActiveMdiChild
                                   Dim listed As DataRow() = Rows(post)
                                   Assert.Equal(Enumerable.Range(1, 20), listed.Select(Function(r) CInt(r(0))))
                                   Assert.Equal(Enumerable.Range(1, 20).Select(Function(n) opt.GetNthBestSolution(n).GetIteration()), listed.Select(Function(r) CInt(r(1))))
                                   ' Column 3 of the top row reads "Yes", and the update-model
                                   ' button stays hidden.
                                   Assert.Equal("Yes", listed(0)(3))
                                   Assert.False(GetMember(post, "BtnUpdateModel").Visible)

                                   ' Details of the second best, then back to the list.
                                   GetMember(post, "BestGrid").Row = 1
                                   ' The grid row index is zero-based, so row 1 selects the
                                   ' solution ranked 2.
                                   Click(post, "BtnDetails")
                                   Dim details As Form = main.ActiveMdiChild
                                   Dim second As COptQuestSolution = opt.GetNthBestSolution(2)
                                   Assert.IsType(Of ArenaDisplayOneSolutionForm)(details)
                                   ' The title names the rank and the iteration; for example, a
                                   ' second-best solution found at iteration 14 gives "Rank 2,
                                   ' simulation 14".
                                   Assert.StartsWith("Rank 2, simulation " & second.GetIteration(), GetMember(details, "LabelTitle").Text)
                                   ' Each detail row is joined as name=value from columns 1 and 2.
                                   ' The objective comes first, the Customers Served response
                                   ' appears with its value, and the Served row comes last,
                                   ' reading Feasible.
                                   Dim shown As String() = Rows(details).Select(Function(r) CStr(r(1)) & "=" & CStr(r(2))).ToArray()
                                   Assert.Equal("Cost=" & second.GetObjectiveValue(), shown(0))
                                   Assert.Contains("Customers Served=" & second.GetVariableValue(main.OptProblem.FindOutputVariableByName("Customers Served").OptQuestVar), shown)
                                   Assert.Equal("Served=Feasible", shown.Last())
                                   ' Closing the details brings back the same best-solutions
                                   ' window, not a new one.
                                   Click(details, "BtnClose")
                                   Assert.Same(post, main.ActiveMdiChild)

                                   ' Keep the best as a suggested solution; open the refine node.
                                   GetMember(post, "BestGrid").Row = 0
                                   ' Adding row 0 as a suggested solution copies the best
                                   ' solution's Teller value into the SuggestedSolution, where it
                                   ' is read back by VarID.
                                   Click(post, "BtnAddSuggested")
                                   Dim kept As SuggestedSolution = main.OptProblem.SuggestedSolutions(0)
                                   Dim teller As DecisionVariable = main.OptProblem.FindVariableByName("Teller")
                                   Assert.Equal(opt.GetBestSolution().GetVariableValue(teller.OptQuestVar), kept.GetValue(teller.VarID))
                                   Assert.True(kept.Valid)
                                   ' Refine opens the advanced optimization form.
                                   Click(post, "BtnRefine")
                                   Assert.IsType(Of AdvancedOptimizationForm)(main.ActiveMdiChild)

                                   ' Asking for 10 more iterations from the post-run node
                                   ' continues the same Optimization from 20 to 30 completed
                                   ' iterations. It disposes that window, and the window then
                                   ' active lists 25 rows.
                                   Dim again As Form = Show(main, "m_PostOptNodeIndex")
                                   GetMember(again, "NumMore").Value = 10
                                   Click(again, "BtnMore")
                                   Assert.Equal(30, opt.GetNumberofCompletedIterations())
                                   Assert.True(again.IsDisposed)
                                   Assert.Equal(25, Rows(main.ActiveMdiChild).Length)
                               End Sub)
    End Sub

    <Fact>
    Public Sub Print_PreviewsTheProgressBestSolutionsAndDetailsGrids()
        OnUiThread("Bank.xml", Sub()
                                   ' Three prints run in order: the progress window, the details
                                   ' of the selected best solution, and then the best-solutions
                                   ' list. The expected counts are the progress rows, 6 detail
                                   ' rows and the 10 solutions from 10 iterations, with no message
                                   ' raised.
                                   Dim main As ArenaExplorerForm = OpenProblem(BankProblem(10))
                                   Click(main, "MenuStartOpt")
                                   Dim previews As New List(Of Integer)
                                   ' Every 100 ms the timer looks for a modal form titled Print
                                   ' Preview. It records how many rows the single C1TrueDBGrid in
                                   ' the active window holds, then closes the preview so that
                                   ' MenuPrint returns.
                                   Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
                                   AddHandler closer.Tick, Sub()
                                                               ' OpenForms is copied into an ArrayList first,
                                                               ' because closing a form inside the loop changes
                                                               ' that collection, and enumerating a changed
                                                               ' collection throws.
                                                               For Each f As Form In New ArrayList(Application.OpenForms)
                                                                   If f.Modal AndAlso f.Text = "Print Preview" Then
                                                                       previews.Add(CType(main.ActiveMdiChild.Controls.Cast(Of Control).OfType(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid).Single().DataSource, DataTable).Rows.Count)
                                                                       f.Close()
                                                                   End If
                                                               Next
                                                           End Sub
                                   closer.Start()
                                   Show(main, "m_SolutionsNodeIndex")
                                   Click(main, "MenuPrint")
                                   Click(Show(main, "m_PostOptNodeIndex"), "BtnDetails")
                                   Click(main, "MenuPrint")
                                   Show(main, "m_PostOptNodeIndex")
                                   Click(main, "MenuPrint")
                                   closer.Stop()
                                   Assert.Equal({Rows(NodeForm(main, "m_SolutionsNodeIndex")).Length, 6, 10}, previews)
                                   Assert.Empty(Messages)
                               End Sub)
    End Sub
End Class
