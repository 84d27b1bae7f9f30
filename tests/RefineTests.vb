Imports System.Data
Imports System.Linq

''' <summary>
''' Refine (additional replications, rank and select) and the efficient frontier, run through the
''' main window on the bank model: Teller (1..6) and MaxQueue (0..20), cost minimized.
''' </summary>
Public Class RefineTests

    ''' <summary>Opens the bank problem (two replications a solution) in the main window and runs it (Run > Start).</summary>
    Private Shared Function RunBank(ByVal iterations As Integer, ByVal constraint As String, Optional ByVal iterationStop As Boolean = True) As ArenaExplorerForm
        ' All options are set before OpenProblem, so the run started by the menu uses two fixed
        ' replications and the chosen iteration stop.
        Dim p As ProblemDefinition = BankProblem(iterations, constraint)
        p.Options.IterationCountStop = iterationStop
        p.Options.NumFixedReplications = 2
        Dim main As ArenaExplorerForm = OpenProblem(p)
        ' The results are read right after this returns, so the tests rely on the run being
        ' finished when Click comes back.
        Click(main, "MenuStartOpt")
        Return main
    End Function

    ''' <summary>Clicks Refine on the best solutions page and picks an option on the Refine page.</summary>
    Private Shared Function Refine(ByVal main As ExplorerForm, ByVal radio As String) As AdvancedOptimizationForm
        ' Refine is a button on the best-solutions page; the Refine page is then found at
        ' m_AdvOptNodeIndex.
        Click(NodeForm(main, "m_PostOptNodeIndex"), "BtnRefine")
        Dim adv As AdvancedOptimizationForm = NodeForm(main, "m_AdvOptNodeIndex")
        CType(GetMember(adv, radio), RadioButton).PerformClick()
        Return adv
    End Function

    Private Shared Function Box(ByVal adv As AdvancedOptimizationForm, ByVal name As String) As NumericUpDown
        Return GetMember(adv, name)
    End Function

    <Fact>
    Public Sub MoreReplicationsOfTheThreeBestFillTheProgressFormAndTheBestSolutionsShowTheNewMeans()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = RunBank(10, "[Customers Served] >= 300")
                                   Dim adv As AdvancedOptimizationForm = Refine(main, "RadioReplications")
                                   ' Asks for up to 4 more replications on each of the 3 best
                                   ' solutions.
                                   Box(adv, "NumMaxReps").Value = 4
                                   Box(adv, "NumRepSolutions").Value = 3
                                   ' Snapshot of the best solutions before refining, used to
                                   ' compare the means afterwards.
                                   Dim before As DataRow() = Rows(NodeForm(main, "m_PostOptNodeIndex"))
                                   CType(GetMember(adv, "BtnRunAdv"), Button).PerformClick()

                                   Dim progress As Form = NodeForm(main, "m_SolutionsNodeIndex")
                                   Assert.IsType(Of AddReplicationsForm)(progress)
                                   Assert.True(progress.Visible)
                                   Assert.StartsWith("Additional replications complete", CType(GetMember(progress, "LblStatus"), Label).Text)
                                   Dim reps As DataRow() = Rows(progress)
                                   ' Column 1 identifies the solution; the progress page lists the
                                   ' first three of the earlier best, in the same order.
                                   Assert.Equal(before.Take(3).Select(Function(r) r(1)), reps.Select(Function(r) r(1)))
                                   ' Each solution ends with 6 replications: the 2 fixed per
                                   ' solution from RunBank plus 4 more.
                                   Assert.All(reps, Sub(r) Assert.Equal(6, r(2)))
                                   Dim best As DataRow() = Rows(NodeForm(main, "m_PostOptNodeIndex"))
                                   For Each r As DataRow In reps
                                       ' The new mean in column 3 of the progress page becomes the
                                       ' mean in column 2 of the best-solutions page, and it
                                       ' differs from the earlier mean.
                                       Assert.Equal(r(3), best.First(Function(b) b(1).Equals(r(1)))(2))
                                       Assert.NotEqual(r(3), before.First(Function(b) b(1).Equals(r(1)))(2))
                                   Next
                                   ' After refining, the More button on the best-solutions page is
                                   ' disabled.
                                   Assert.False(CType(GetMember(NodeForm(main, "m_PostOptNodeIndex"), "BtnMore"), Button).Enabled)
                               End Sub)
    End Sub

    <Fact>
    Public Sub RankAndSelectAmongTheFiveBestPutsTheSelectedBestOnTop_IgnoringALetterInACountBox()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = RunBank(150, "[Customers Served] >= 300")
                                   Dim before As DataRow() = Rows(NodeForm(main, "m_PostOptNodeIndex"))
                                   Dim adv As AdvancedOptimizationForm = Refine(main, "RadioRankSelect")
                                   Dim count As NumericUpDown = Box(adv, "NumRSSolCount")
                                   ' Keys go to the NumericUpDown's inner TextBox: "x" is refused
                                   ' (Handled), while "5" and backspace, ChrW(8), pass through.
                                   Dim typing As Control = count.Controls.Cast(Of Control).First(Function(c) TypeOf c Is TextBox)
                                   For Each key As Char In {"x"c, "5"c, ChrW(8)}
                                       Dim e As New KeyPressEventArgs(key)
                                       CallMember(typing, "OnKeyPress", e)
                                       Assert.Equal(key = "x"c, e.Handled)
                                   Next
                                   count.Value = 5
                                   Box(adv, "NumRSReps").Value = 12
                                   ' Where the decimal mark is a comma, a typed period is refused and the listed "99.9%" still reads as 99.9.
                                   Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                                   ' The current culture is switched to de-DE so the zone box
                                   ' expects a comma as decimal mark.
                                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                                   CType(GetMember(adv, "IZone"), Control).Text = "0.5"
                                   ' Index 5 picks the entry asserted below as 99.9 / 100.
                                   CType(GetMember(adv, "ComboProb"), ComboBox).SelectedIndex = 5
                                   CType(GetMember(adv, "BtnRunAdv"), Button).PerformClick()
                                   ' The run with "0.5" is refused, so the solutions node still
                                   ' does not hold a RankAndSelectForm.
                                   Assert.IsNotType(Of RankAndSelectForm)(NodeForm(main, "m_SolutionsNodeIndex"))
                                   CType(GetMember(adv, "IZone"), Control).Text = "0,5"
                                   CType(GetMember(adv, "BtnRunAdv"), Button).PerformClick()
                                   ' The original culture is put back before the checks that
                                   ' follow.
                                   Threading.Thread.CurrentThread.CurrentCulture = culture
                                   Dim engine As Object = GetMember(main, "m_opt")
                                   ' The zone is stored as 0.5 and the probability as a fraction,
                                   ' 0.999.
                                   Assert.Equal({0.5, 99.9 / 100}, {GetMember(engine, "m_rsZone"), GetMember(engine, "m_rsProb")})

                                   Dim rs As Form = NodeForm(main, "m_SolutionsNodeIndex")
                                   Assert.IsType(Of RankAndSelectForm)(rs)
                                   Dim compared As DataRow() = Rows(rs)
                                   Assert.Equal(5, compared.Length)
                                   ' Each of the 5 compared solutions has between 3 and 12
                                   ' replications.
                                   Assert.All(compared, Sub(r) Assert.InRange(CInt(r(2)), 3, 12))
                                   Dim top As DataRow = Rows(NodeForm(main, "m_PostOptNodeIndex"))(0)
                                   ' With cost minimized, the row with the lowest mean (column 3)
                                   ' is the selected one; it goes on top of the best solutions
                                   ' with its mean in column 2.
                                   Dim selected As DataRow = compared.OrderBy(Function(r) CDbl(r(3))).First()
                                   Assert.Equal(selected(1), top(1))
                                   Assert.Equal(selected(3), top(2))
                                   ' A solution left out keeps its fewer replications, and here a lower mean than the selected one.
                                   Assert.Contains(before.Skip(5), Function(r) CDbl(r(2)) < CDbl(selected(3)))
                                   ' The status label names the selected solution's iteration.
                                   Assert.Contains("iteration " & CStr(top(1)), CType(GetMember(rs, "LblStatus"), Label).Text)
                               End Sub)
    End Sub

    <Fact>
    Public Sub RefineDefaultsAfterARunOfOneSolutionStayWithinTheCountBoxes()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = RunBank(1, "[Customers Served] >= 300")
                                   Dim adv As AdvancedOptimizationForm = Refine(main, "RadioRankSelect")
                                   ' With only one solution found, the count of solutions to
                                   ' refine defaults to 1, while the rank-and-select boxes still
                                   ' show 5 and 12.
                                   Assert.Equal(1D, Box(adv, "NumRepSolutions").Value)
                                   Assert.Equal(5D, Box(adv, "NumRSSolCount").Value)
                                   Assert.Equal(12D, Box(adv, "NumRSReps").Value)
                                   Dim best As Double = CDbl(Rows(NodeForm(main, "m_PostOptNodeIndex"))(0)(2))
                                   ' The zone default is 1% of the best mean, formatted with two
                                   ' decimals in the current culture; a best mean of 250 gives
                                   ' "2.50".
                                   Assert.Equal((best * 0.01).ToString("F2"), CType(GetMember(adv, "IZone"), Control).Text)
                               End Sub)
    End Sub

    <Fact>
    Public Sub ThreeBoundsOfAConstraintGiveAFrontierOfThreePoints()
        OnUiThread("Bank.xml", Sub()
                                   ' The three bounds (350, 300, 250) each give one point on the
                                   ' frontier, listed in that order, and every point is marked
                                   ' "Yes" in column 3.
                                   Dim main As ArenaExplorerForm = RunBank(10, "(350, 300, 250) <= [Customers Served]")
                                   Dim ef As Form = NodeForm(main, "m_EFNodeIndex")
                                   Assert.IsType(Of EfficientFrontierForm)(ef)
                                   Dim points As DataRow() = Rows(ef)
                                   Assert.Equal({"350", "300", "250"}, points.Select(Function(r) r(1)))
                                   Assert.All(points, Sub(r) Assert.Equal("Yes", r(3)))
                                   ' Each looser bound keeps every solution found before, so its best costs no more.
                                   Dim costs As Double() = points.Select(Function(r) CDbl(r(2))).ToArray()
                                   ' Costs may not rise down the list: the 350 point costs at
                                   ' least as much as the 300 point, which costs at least as much
                                   ' as the 250 point. Equal costs pass because the sort keeps
                                   ' their order.
                                   Assert.Equal(costs.OrderByDescending(Function(x) x), costs)
                                   ' Show displays the frontier page at the window's ChildSize.
                                   Show(main, "m_EFNodeIndex")
                                   Assert.True(ef.Visible)
                                   Assert.Equal(main.ChildSize, ef.Size)
                               End Sub)
    End Sub

    <Fact>
    Public Sub VaryingBoundsWithoutAnIterationLimitAreRefused()
        OnUiThread("Bank.xml", Sub()
                                   ' With IterationCountStop off, the run with varying bounds is
                                   ' refused with STR_ERRVARBOUNDS and no frontier page is made.
                                   Dim main As ArenaExplorerForm = RunBank(10, "(350, 300, 250) <= [Customers Served]", False)
                                   Assert.Contains(Strings("ArenaExplorerFormStrings", "STR_ERRVARBOUNDS"), Messages)
                                   Assert.Null(NodeForm(main, "m_EFNodeIndex"))
                               End Sub)
    End Sub
End Class
