Imports System.Data
Imports System.Linq

''' <summary>The Suggested Solutions node (SuggestedSolutionsForm) and the solution editor (SolutionEditorForm).</summary>
Public Class SuggestedSolutionsTests

    ''' <summary>A new problem with the controls given included through the Controls list, whose boxes are copied to the controls on leaving it.</summary>
    Private Shared Function NewProblemWith(ByVal ParamArray controls() As String) As ArenaExplorerForm
        Dim main As ArenaExplorerForm = NewProblem()
        Include(main, controls)
        Return main
    End Function

    Private Shared Sub Include(ByVal main As ArenaExplorerForm, ByVal ParamArray controls() As String)
        ' Node 0 holds the controls list. Each row's Tag cell gives its DecisionVariable, and a
        ' row whose name matches has its Include cell set to True through the grid's EditCell.
        Dim vars As Form = Show(main, 0)
        Dim grid As Object = GetMember(vars, "VarListGrid")
        ' The loop indexes over the rows of the backing DataTable, and the same index is used for
        ' the Tag cell and to select the grid row.
        For i As Integer = 0 To CType(GetMember(vars, "m_GridData"), DataTable).Rows.Count - 1
            If controls.Contains(CType(grid.Columns(GetMember(vars, "TagColumn")).CellValue(i), DecisionVariable).Name) Then
                grid.Row = i
                CallMember(grid, "EditCell", GetMember(vars, "IncludeColumn"), True)
            End If
        Next
    End Sub

    ''' <summary>The editor's value boxes by control name.</summary>
    Private Shared Function Boxes(ByVal editor As SolutionEditorForm) As Dictionary(Of String, TextBox)
        ' Each box's Tag holds its DecisionVariable. ToDictionary throws if two boxes carry the
        ' same control name.
        Return CType(GetMember(editor, "ValuesPanel"), Panel).Controls.OfType(Of TextBox).ToDictionary(Function(b) CType(b.Tag, DecisionVariable).Name)
    End Function

    <Fact>
    Public Sub ASolutionIsAddedWithValuesListedWithItsFeasibilityExcludedDeletedAndUndone()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblemWith("Teller", "MaxQueue")
                                   Dim p As ProblemDefinition = main.OptProblem
                                   Dim list As SuggestedSolutionsForm = Show(main, 4)
                                   ' The constraint Teller <= 2 makes the later solution with
                                   ' Teller 3 infeasible, which shows in the list's status column.
                                   Dim con As Constraint = p.AddConstraint()
                                   con.Expression = "[Teller] <= 2" : con.Included = True
                                   p.ValidateConstraint(con)
                                   Assert.IsType(Of ArenaSuggestedSolutionsForm)(list)
                                   ' The list's columns follow the included controls only: Teller
                                   ' and MaxQueue appear, and the Staff array, which was not
                                   ' included, does not.
                                   Dim cols As DataColumnCollection = CType(GetMember(list, "m_GridData"), DataTable).Columns
                                   Assert.True(cols.Contains("Teller") AndAlso cols.Contains("MaxQueue") AndAlso Not cols.Contains("Staff[1..3]"))

                                   ' Add creates the SuggestedSolution at once, marked
                                   ' NewSolution, before the editor is confirmed.
                                   Click(list, "AddBtn")
                                   Dim editor As SolutionEditorForm = main.ActiveMdiChild
                                   Assert.IsType(Of ArenaSolutionEditorForm)(editor)
                                   Dim sol As SuggestedSolution = p.SuggestedSolutions(0)
                                   CType(GetMember(editor, "NameText"), TextBox).Text = "Trial"
                                   ' The value 7 is above Teller's upper bound of 3, so OK is
                                   ' refused with STR_BADVALUE. The editor stays active and the
                                   ' solution stays new.
                                   Boxes(editor)("Teller").Text = "7"
                                   Click(editor, "BtnOK")
                                   Assert.Equal(Strings("ArenaSolutionEditorFormStrings", "STR_BADVALUE"), Messages.Last())
                                   Assert.True(sol.NewSolution)
                                   Assert.Same(editor, main.ActiveMdiChild)

                                   ' The values 3 and 10.5 are within bounds, so OK clears
                                   ' NewSolution and returns to the list. The list shows one row
                                   ' with the name, the infeasible status and both values.
                                   Boxes(editor)("Teller").Text = "3"
                                   Boxes(editor)("MaxQueue").Text = "10.5"
                                   Click(editor, "BtnOK")
                                   Assert.False(sol.NewSolution)
                                   Assert.True(sol.Valid)
                                   Assert.Same(list, main.ActiveMdiChild)
                                   Dim row As DataRow = Rows(list).Single()
                                   Assert.Equal("Trial", row(1))
                                   Assert.Equal(Strings("ArenaSuggestedSolutionsFormStrings", "STR_INFEASIBLE"), row(2))
                                   Assert.Equal({3.0, 10.5}, {row("Teller"), row("MaxQueue")})
                                   ' NumUserSolutions counts included suggested solutions; it
                                   ' drops to 0 below once the include box is unchecked.
                                   Assert.Equal(1, p.NumUserSolutions)

                                   Dim grid As Object = GetMember(list, "SolutionListGrid")
                                   Dim view As DataGridView = GetMember(grid, "View")
                                   ' The include checkbox in column 0 of row 0 is unchecked, and
                                   ' the count is read only after node 5 has been shown.
                                   view.CurrentCell = view(1, 0)
                                   CallMember(grid, "EditCell", 0, False)
                                   Show(main, 5)
                                   Assert.Equal(0, p.NumUserSolutions)

                                   list = Show(main, 4)
                                   ' Delete empties both the grid and the collection. Undo puts
                                   ' back the same object, at index 0 and in column 3 of the row.
                                   Click(list, "DeleteBtn")
                                   Assert.Empty(Rows(list))
                                   Assert.Equal(0, p.SuggestedSolutions.Count)
                                   Click(main, "UndoItem1")
                                   Assert.Same(sol, Rows(list).Single()(3))
                                   Assert.Same(sol, p.SuggestedSolutions(0))

                                   ' The problem is saved and reloaded through LoadRecentFile. The
                                   ' row comes back excluded and named Trial, with the values 3
                                   ' and 10.5.
                                   Dim file As String = Path.Combine(TempFolder(), "bank.opt")
                                   main.CurrentFile = file
                                   CType(GetMember(main, "MenuSave"), MenuItem).PerformClick()
                                   CallMember(main, "LoadRecentFile", file)
                                   Pump()
                                   row = Rows(Show(main, 4)).Single()
                                   Assert.Equal({False, "Trial", 3.0, 10.5}, {row(0), row(1), row("Teller"), row("MaxQueue")})
                               End Sub)
    End Sub

    <Fact>
    Public Sub ANewSolutionLeftByCancelOrNoIsDropped_AndUndoPutsBackAnEditedOnesValues()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblemWith("Teller")
                                   Dim p As ProblemDefinition = main.OptProblem
                                   Dim list As SuggestedSolutionsForm = Show(main, 4)
                                   ' Cancel on a new solution removes it, leaving no suggested
                                   ' solutions.
                                   Click(list, "AddBtn")
                                   Click(main.ActiveMdiChild, "BtnCancel")
                                   Assert.Equal(0, p.SuggestedSolutions.Count)

                                   Click(list, "AddBtn")
                                   ' Answering No to STR_CONFIRMSAVE, which is asked on leaving an
                                   ' unconfirmed new solution for node 5, also drops that
                                   ' solution.
                                   Answer = DialogResult.No
                                   Show(main, 5)
                                   Assert.Equal(Strings("ArenaSolutionEditorFormStrings", "STR_CONFIRMSAVE"), Messages.Last())
                                   Assert.Equal(0, p.SuggestedSolutions.Count)

                                   list = Show(main, 4)
                                   Click(list, "AddBtn")
                                   ' Clicking OK on an untouched editor keeps Teller's suggested
                                   ' value of 2. EditSuggestedSolution then reopens the editor for
                                   ' the same object, and the edit to 1 reaches both the solution
                                   ' and the list row.
                                   Click(main.ActiveMdiChild, "BtnOK")
                                   Dim sol As SuggestedSolution = p.SuggestedSolutions(0)
                                   Dim teller As Long = p.FindVariableByName("Teller").VarID
                                   Assert.Equal(2.0, sol.GetValue(teller))
                                   main.EditSuggestedSolution(sol)
                                   Pump()
                                   Dim editor As SolutionEditorForm = main.ActiveMdiChild
                                   Boxes(editor)("Teller").Text = "1"
                                   Click(editor, "BtnOK")
                                   Assert.Equal(1.0, sol.GetValue(teller))
                                   Assert.Equal(1.0, Rows(list).Single()("Teller"))
                                   ' Undone after another control is included, with the list not shown.
                                   Include(main, "MaxQueue")
                                   ' The list is not shown when Undo runs, yet both the solution
                                   ' and the list row return to 2, even though a MaxQueue column
                                   ' was added in between.
                                   Show(main, 5)
                                   Click(main, "UndoItem1")
                                   Assert.Equal(2.0, sol.GetValue(teller))
                                   Assert.Equal(2.0, Rows(list).Single()("Teller"))
                               End Sub)
    End Sub
    <Fact>
    Public Sub TheOptionsWindowShownAgainCountsTheIncludedSolutions()
        OnUiThread("Bank.xml", Sub()
                                   ' The options window is shown twice. With no solution included,
                                   ' the suggested-solutions checkbox is disabled. After an
                                   ' included solution is added, showing node 5 again enables the
                                   ' same checkbox, and its text carries the count "(1)".
                                   Dim main As ArenaExplorerForm = NewProblemWith("Teller")
                                   Dim chk As CheckBox = CType(GetMember(Show(main, 5), "ChkSuggestedSols"), CheckBox)
                                   Assert.False(chk.Enabled)
                                   Show(main, 4)
                                   main.OptProblem.AddSuggestedSolution().Included = True
                                   Show(main, 5)
                                   Assert.True(chk.Enabled)
                                   Assert.Contains("(1)", chk.Text)
                               End Sub)
    End Sub

    <Fact>
    Public Sub ABestSolutionAddedToAListBuiltBeforeTheControlsWereIncludedGetsTheirColumns()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   ' The list is built at node 4 before Teller is included. A
                                   ' 3-iteration run on Total Cost follows, and adding its best as
                                   ' a suggested solution must still give the list a Teller column
                                   ' holding that solution's value.
                                   Dim list As SuggestedSolutionsForm = Show(main, 4)
                                   Include(main, "Teller")
                                   Dim p As ProblemDefinition = main.OptProblem
                                   p.FindOutputVariableByName("Total Cost").Included = True
                                   Dim ob As Objective = p.AddObjective()
                                   ob.Expression = "[Total Cost]" : ob.Active = True
                                   p.ValidateObjective(ob)
                                   p.Options.NumIterations = 3
                                   Click(main, "MenuStartOpt")
                                   Click(main.ActiveMdiChild, "BtnAddSuggested")
                                   Dim teller As DecisionVariable = p.FindVariableByName("Teller")
                                   Assert.Equal(p.SuggestedSolutions(0).GetValue(teller.VarID), Rows(list).Single()("Teller"))
                               End Sub)
    End Sub

    <Fact>
    Public Sub SuggestedSolutions_AreJudgedOnTheControlConstraints()
        OnUiThread("Bank.xml", Sub()
                                   Dim p As ProblemDefinition = BankProblem(1)
                                   Dim c As Constraint = p.AddConstraint()
                                   ' The constraint uses controls only. Teller 6 with MaxQueue 15
                                   ' gives 21, which breaks the limit of 20, so validation marks
                                   ' the solution INFEASIBLE; with MaxQueue 10 the sum is 16 and
                                   ' the constraint holds.
                                   c.Expression = "[Teller] + [MaxQueue] <= 20" : c.Included = True
                                   Dim ss As SuggestedSolution = p.AddSuggestedSolution()
                                   ss.Included = True
                                   For Each d As DecisionVariable In p.DecisionVars
                                       ' Only included controls get a value: 6 for Teller and 15
                                       ' for every other included control.
                                       If d.Included Then ss.SetValue(d, If(d.Name = "Teller", 6, 15))
                                   Next
                                   Assert.True(ss.ValidBounds())
                                   p.ValidateUserSolutions()
                                   Assert.Equal(SuggestedSolution.ConstraintFeasibleType.INFEASIBLE, ss.ConstraintFeasible)
                                   ss.SetValue(p.FindVariableByName("MaxQueue"), 10)
                                   Assert.True(ss.ValidBounds())
                                   p.ValidateUserSolutions()
                                   ' The control constraint holds; the one on a response waits for a run.
                                   Assert.Equal(SuggestedSolution.ConstraintFeasibleType.UNDETERMINED, ss.ConstraintFeasible)
                                   Dim queue As DecisionVariable = p.FindVariableByName("MaxQueue")
                                   ' MaxQueue is made discrete with a step of 0.1, and a value of
                                   ' 0.3 still passes ValidBounds.
                                   queue.Type = DecisionVariable.VariableType.VARDISCRETE : queue.DiscreteStepSize = 0.1
                                   ss.SetValue(queue, 0.3)
                                   Assert.True(ss.ValidBounds())
                               End Sub)
    End Sub
End Class
