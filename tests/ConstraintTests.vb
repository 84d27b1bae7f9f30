Imports System.Linq

''' <summary>The constraint and objective editors (ConstraintForm, ObjectiveEditor), their lists and undo.</summary>
Public Class ConstraintTests

    ''' <summary>
    ''' Only the children of the tree's root nodes are searched, so a root's own text never matches,
    ''' and Single throws unless exactly one child has that text. The mouse-down is sent 2 pixels
    ''' inside the node's bounds so the point lies on the node itself, with a click count of 1.
    ''' </summary>
    Private Shared Sub ClickTreeNode(ByVal f As ConstraintForm, ByVal text As String)
        Dim tv As TreeView = GetMember(f, "TreeView1")
        Dim b As Drawing.Rectangle = tv.Nodes.Cast(Of TreeNode).SelectMany(Function(r) r.Nodes.Cast(Of TreeNode)).Single(Function(n) n.Text = text).Bounds
        CallMember(tv, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, b.X + 2, b.Y + 2, 0))
    End Sub

    Private Shared Function ExprBox(ByVal f As ConstraintForm) As TextBox
        Return GetMember(f, "ExprTxt")
    End Function

    ''' <summary>
    ''' Calls the main form's toolbar handler directly, with the toolbar as sender and the undo
    ''' button in the event arguments, as a press of that button would. It then calls Pump before
    ''' any assertion reads the problem.
    ''' </summary>
    Private Shared Sub Undo(ByVal main As ExplorerForm)
        CallMember(main, "ToolBarMain_ButtonClick", GetMember(main, "ToolBarMain"), New ToolBarButtonClickEventArgs(GetMember(main, "UndoButton")))
        Pump()
    End Sub

    <Fact>
    Public Sub AConstraintBuiltWithTheTreeAndButtonsIsCheckedAndStoredAndABadOneIsRefused()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   Dim f As ArenaConstraintForm = Click(main, "MenuAddConstraint")
                                   ' SelectedText inserts at the caret as typing does, so the
                                   ' button and tree insertions that follow come after the 2.
                                   ExprBox(f).SelectedText = "2"
                                   Click(f, "BtnMult")
                                   ClickTreeNode(f, "MaxQueue")
                                   Click(f, "BtnPlus")
                                   ClickTreeNode(f, "Teller")
                                   Click(f, "BtnLE")
                                   ExprBox(f).SelectedText = "10"
                                   ' The expected text shows that tree clicks insert names in
                                   ' square brackets and that the operator buttons add surrounding
                                   ' spaces, in click order.
                                   Assert.Equal("2 * [MaxQueue] + [Teller] <= 10", f.Expression)
                                   Click(f, "BtnCheckExp")
                                   Assert.Contains("The expression is valid.", Messages)
                                   Click(f, "BtnOK")
                                   Dim con As Constraint = main.OptProblem.Constraints(0)
                                   Assert.Equal("2 * [MaxQueue] + [Teller] <= 10", con.Expression)
                                   ' 2 * [MaxQueue] + [Teller] is a weighted sum of controls, so
                                   ' the stored constraint must be valid, marked linear and no
                                   ' longer flagged as new.
                                   Assert.True(con.ValidExpression AndAlso con.LinearExpression AndAlso Not con.NewConstraint)
                                   Assert.IsType(Of ConstraintListForm)(main.ActiveMdiChild)

                                   ' f is used again below, so the test relies on EditConstraint
                                   ' showing the same editor instance for this constraint.
                                   main.EditConstraint(con)
                                   Pump()
                                   ' An unknown name inside Sqrt must make OK fail. The editor
                                   ' stays the active child, the error provider names [Nope] on
                                   ' the expression box, and the stored constraint's
                                   ' ValidExpression is already False.
                                   f.Expression = "Sqrt([Nope]) <= 1"
                                   Click(f, "BtnOK")
                                   Assert.Same(f, main.ActiveMdiChild)
                                   Assert.Contains("[Nope]", CType(GetMember(f, "ErrProvider"), ErrorProvider).GetError(ExprBox(f)))
                                   Assert.False(con.ValidExpression)
                               End Sub)
    End Sub

    <Fact>
    Public Sub ADoubleClickOnATreeItemInsertsItsNameOnce()
        OnUiThread("Bank.xml", Sub()
                                   Dim f As ArenaConstraintForm = Click(NewProblem(True), "MenuAddConstraint")
                                   Dim tv As TreeView = GetMember(f, "TreeView1")
                                   ' This is the first child of the first root node. The expected
                                   ' expression equals its Tag, not its Text.
                                   Dim item As TreeNode = tv.Nodes(0).Nodes(0)
                                   ' Two mouse-downs with click counts 1 and then 2 are what a
                                   ' double click delivers. The name must appear only once, so the
                                   ' second event must not insert it again.
                                   For clicks As Integer = 1 To 2
                                       CallMember(tv, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, clicks, item.Bounds.X + 2, item.Bounds.Y + 2, 0))
                                   Next
                                   Assert.Equal(CStr(item.Tag), f.Expression)
                               End Sub)
    End Sub

    <Fact>
    Public Sub ObjectivesAreAddedWithTheirGoalOneIsSelectedActiveAndOneDeleted()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   For Each name As String In {"A", "B"}
                                       ' An objective editor shows the minimize choice and hides
                                       ' BtnLE, since an objective takes no relational operator.
                                       ' SumAllBtn fills in the sum of all controls, which is
                                       ' "[MaxQueue] + [Teller]" for Bank.xml.
                                       Dim f As ArenaObjectiveEditor = Click(main, "MenuAddObjective")
                                       Assert.True(CType(GetMember(f, "MinimizeBtn"), RadioButton).Visible)
                                       Assert.False(CType(GetMember(f, "BtnLE"), Button).Visible)
                                       f.ConstraintName = name
                                       Click(f, "SumAllBtn")
                                       Click(f, "MinimizeBtn")
                                       Click(f, "BtnOK")
                                   Next
                                   Dim objs As Objective() = main.OptProblem.Objectives.Cast(Of Objective).ToArray()
                                   Assert.All(objs, Sub(o) Assert.True(o.Expression = "[MaxQueue] + [Teller]" AndAlso o.ValidExpression AndAlso Not o.Maximize))
                                   Dim list As ObjectiveListForm = main.ActiveMdiChild
                                   Dim grid As Object = GetMember(list, "ObjectiveListGrid")
                                   ' First throws if every objective is active, so the test relies
                                   ' on at least one of the two being added inactive. Its index in
                                   ' objs is used as the grid row, which assumes the grid lists
                                   ' objectives in collection order.
                                   grid.Row = Array.IndexOf(objs, objs.First(Function(o) Not o.Active))
                                   CallMember(grid, "EditCell", GetMember(list, "SelectColumn"), True)
                                   list.UpdateIncludes()
                                   ' After that row is ticked in the select column and
                                   ' UpdateIncludes runs, exactly one objective is active.
                                   Assert.Single(objs, Function(o) o.Active)
                                   Click(list, "DeleteBtn")
                                   Assert.Equal(1, main.OptProblem.Objectives.Count)
                               End Sub)
    End Sub

    <Fact>
    Public Sub UndoRestoresTheValuesBeforeAnEditAndADeletedConstraint()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   Dim f As ArenaConstraintForm = Click(main, "MenuAddConstraint")
                                   ' The expression is set through the Expression property,
                                   ' skipping the tree and the buttons.
                                   f.Expression = "[Teller] >= 1"
                                   Click(f, "BtnOK")
                                   Dim con As Constraint = main.OptProblem.Constraints(0)
                                   main.EditConstraint(con)
                                   Pump()
                                   f.Expression = "[Teller] >= 2"
                                   Click(f, "BtnOK")
                                   Assert.Equal("[Teller] >= 2", con.Expression)
                                   ' Undo must restore the earlier text on the same Constraint
                                   ' object; con itself is read back.
                                   Undo(main)
                                   Assert.Equal("[Teller] >= 1", con.Expression)
                                   ' After the undo, the active child is the constraint list, and
                                   ' its delete button removes the only row.
                                   Click(main.ActiveMdiChild, "DeleteBtn")
                                   Assert.Equal(0, main.OptProblem.Constraints.Count)
                                   Undo(main)
                                   ' Same checks that undoing the delete puts back the very object
                                   ' that was removed.
                                   Assert.Same(con, main.OptProblem.Constraints(0))
                               End Sub)
    End Sub

    <Fact>
    Public Sub LeavingAChangedEditorAsksAndNoDropsANewConstraintWhileCancelKeepsAnOldOne()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   Dim f As ArenaConstraintForm = Click(main, "MenuAddConstraint")
                                   f.Expression = "[Teller] >= 1"
                                   Click(f, "BtnOK")
                                   Dim con As Constraint = main.OptProblem.Constraints(0)
                                   ' This opens an editor for a new constraint; its return value
                                   ' is not kept, so f still refers to the first editor.
                                   Click(main, "MenuAddConstraint")
                                   ' Answer is set beforehand so that the save question raised by
                                   ' the next call gets No.
                                   Answer = DialogResult.No
                                   ' Switching the editor to con leaves the unsaved new
                                   ' constraint. The question is shown, and No drops that
                                   ' constraint, so con stays the only one.
                                   main.EditConstraint(con)
                                   Pump()
                                   Assert.Contains("Do you want to save your changes?", Messages)
                                   Assert.Equal({con}, main.OptProblem.Constraints.Cast(Of Constraint))
                                   ' f edits con here, so the test assumes the same editor
                                   ' instance now shows it. Cancel must leave con's expression at
                                   ' ">= 1".
                                   f.Expression = "[Teller] >= 3"
                                   Click(f, "BtnCancel")
                                   Assert.Equal({con}, main.OptProblem.Constraints.Cast(Of Constraint))
                                   Assert.Equal("[Teller] >= 1", con.Expression)
                               End Sub)
    End Sub

    <Fact>
    Public Sub TheListMarksAnInvalidIncludedConstraintThoughTheCurrentRowIsExcluded()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   For Each expr As String In {"[Nope] >= 1", "[Teller] >= 1"}
                                       Dim f As ArenaConstraintForm = Click(main, "MenuAddConstraint")
                                       ' A gets the invalid expression with the unknown name
                                       ' [Nope]; B gets the valid one.
                                       f.ConstraintName = If(expr.Contains("Nope"), "A", "B")
                                       f.Expression = expr
                                       Click(f, "BtnOK")
                                   Next
                                   Dim list As ConstraintListForm = main.ActiveMdiChild
                                   Dim grid As Object = GetMember(list, "ConstraintListGrid")
                                   ' Row 1 is unticked in the include column. By the test's name
                                   ' it is the valid constraint, so the grid's error must come
                                   ' from the other constraint, which is invalid and still
                                   ' included.
                                   grid.Row = 1
                                   CallMember(grid, "EditCell", GetMember(list, "IncludeColumn"), False)
                                   Pump()
                                   Assert.NotEqual("", CType(GetMember(list, "ErrorProvider1"), ErrorProvider).GetError(grid))
                               End Sub)
    End Sub
End Class
