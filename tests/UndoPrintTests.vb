Imports System.Linq

''' <summary>Undo with the toolbar's drop-down of ten entries, and Print of a window without a grid.</summary>
Public Class UndoPrintTests

    ''' <summary>The texts of the undo drop-down's items that are shown.</summary>
    Private Shared Function UndoMenu(ByVal main As ExplorerForm) As String()
        ' Only the visible items count, so the result holds exactly the entries the drop-down
        ' currently offers, newest first (see the expected order in the first test).
        Return CType(GetMember(main, "UndoContextMenu"), ContextMenu).MenuItems.Cast(Of MenuItem).Where(Function(m) m.Visible).Select(Function(m) m.Text).ToArray()
    End Function

    ''' <summary>A constraint C, then its expression saved in the editor once for each bound given.</summary>
    Private Shared Function EditConstraint(ByVal main As ExplorerForm, ByVal ParamArray bounds() As Integer) As Constraint
        ' Click returns the main window's active child, here the constraint editor the menu
        ' opened; it is reused for every pass below.
        Dim f As ConstraintForm = Click(main, "MenuAddConstraint")
        ' The test takes the first constraint as the one the menu just added.
        Dim con As Constraint = main.OptProblem.Constraints(0)
        For Each b As Integer In bounds
            ' Reopening the editor on the same constraint before each OK makes every pass record
            ' its own "Modify C" entry.
            main.EditConstraint(con)
            Pump()
            f.ConstraintName = "C"
            ' With bounds 0 to 11 the saved expressions run from "[Teller] >= 0" to "[Teller] >=
            ' 11".
            f.Expression = "[Teller] >= " & b
            Click(f, "BtnOK")
        Next
        Return con
    End Function

    <Fact>
    Public Sub UndoDropDown_ListsEachEditAndDelete_AndItemKUndoesEntryKDroppingTheNewerOnes()
        OnUiThread("Bank.xml", Sub()
                                   ' Passing True selects all Controls, so Teller and MaxQueue can
                                   ' be edited below.
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   Dim teller As DecisionVariable = main.OptProblem.FindVariableByName("Teller")
                                   main.EditVariable(teller)
                                   Pump()
                                   GetMember(main.ActiveMdiChild, "NumericHighBound").Text = "5"
                                   Click(main.ActiveMdiChild, "BtnOK")
                                   Assert.Equal(5.0, teller.UpperBound)
                                   Dim f As ObjectiveEditor = Click(main, "MenuAddObjective")
                                   f.ConstraintName = "Cost"
                                   Click(f, "SumAllBtn")
                                   ' After OK the active child is the objectives list, whose
                                   ' DeleteBtn removes the new objective.
                                   Dim list As Form = Click(f, "BtnOK")
                                   Dim cost As Objective = main.OptProblem.Objectives(0)
                                   Click(list, "DeleteBtn")
                                   Assert.Equal(0, main.OptProblem.Objectives.Count)
                                   ' The objective's creation is listed under its name before the
                                   ' rename, NewObjective, not Cost.
                                   Assert.Equal({"Delete Cost", "Modify NewObjective", "Modify Teller"}, UndoMenu(main))

                                   Click(main, "UndoItem1")
                                   ' Undoing the delete puts back the same Objective instance, not
                                   ' a copy.
                                   Assert.Same(cost, main.OptProblem.Objectives(0))
                                   Assert.Equal({"Modify NewObjective", "Modify Teller"}, UndoMenu(main))
                                   Click(main, "UndoItem2")
                                   Assert.Equal(3.0, teller.UpperBound)
                                   ' Undoing entry 2 drops the newer "Modify NewObjective" entry
                                   ' without reverting it, so the objective keeps the name Cost.
                                   Assert.Equal("Cost", cost.Name)
                                   Assert.Empty(UndoMenu(main))
                               End Sub)
    End Sub

    <Fact>
    Public Sub Undo_KeepsTheTenNewestEntries_AndWithNoneLeftTheUndoButtonChangesNothing()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   ' Twelve edits leave the ten newest, for bounds 2 to 11.
                                   ' Undoing the oldest one kept (bound 2) restores what preceded
                                   ' it, "[Teller] >= 1".
                                   Dim con As Constraint = EditConstraint(main, Enumerable.Range(0, 12).ToArray())
                                   Assert.Equal(Enumerable.Repeat("Modify C", 10), UndoMenu(main))
                                   Click(main, "UndoItem10")
                                   Assert.Equal("[Teller] >= 1", con.Expression)
                                   Assert.Empty(UndoMenu(main))
                                   ' The toolbar handler is invoked directly with the Undo button.
                                   ' With an empty history it must neither change the expression
                                   ' nor raise a message box (Messages stays empty).
                                   CallMember(main, "ToolBarMain_ButtonClick", GetMember(main, "ToolBarMain"), New ToolBarButtonClickEventArgs(GetMember(main, "UndoButton")))
                                   Assert.Equal("[Teller] >= 1", con.Expression)
                                   Assert.Empty(Messages)
                               End Sub)
    End Sub

    <Fact>
    Public Sub Print_OfAWindowWithoutAGrid_SaysThereIsNothingToPrint()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   ' Top-level node 5 opens a window that has no grid.
                                   Show(main, 5)
                                   Dim previewed As Boolean
                                   ' If a modal Print Preview appears, this timer flags it and
                                   ' closes it, so the Print click cannot block the thread.
                                   Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
                                   AddHandler closer.Tick, Sub()
                                                               For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(p) p.Modal AndAlso p.Text = "Print Preview").ToArray()
                                                                   previewed = True
                                                                   f.Close()
                                                               Next
                                                           End Sub
                                   closer.Start()
                                   Click(main, "MenuPrint")
                                   closer.Stop()
                                   Assert.False(previewed)
                                   ' The only message box expected is the STR_NOPRINT text.
                                   ' OnUiThread's answering timer records it in Messages.
                                   Assert.Equal({Strings("ArenaExplorerFormStrings", "STR_NOPRINT")}, Messages)
                               End Sub)
    End Sub
End Class
