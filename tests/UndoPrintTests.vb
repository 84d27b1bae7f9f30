Imports System.Data
Imports System.Drawing
Imports System.Linq

''' <summary>Undo with the toolbar's drop-down of ten entries, and Print (print preview) of the list windows.</summary>
Public Class UndoPrintTests

    Private Shared Function Click(ByVal target As Object, ByVal name As String) As Form
        GetMember(target, name).PerformClick()
        Pump()
        Return If(TypeOf target Is ExplorerForm, CType(target, Form), CType(target, Form).MdiParent).ActiveMdiChild
    End Function

    ''' <summary>The texts of the undo drop-down's items that are shown.</summary>
    Private Shared Function UndoMenu(ByVal main As ExplorerForm) As String()
        Return CType(GetMember(main, "UndoContextMenu"), ContextMenu).MenuItems.Cast(Of MenuItem).Where(Function(m) m.Visible).Select(Function(m) m.Text).ToArray()
    End Function

    ''' <summary>A constraint C, then its expression saved in the editor once for each bound given.</summary>
    Private Shared Function EditConstraint(ByVal main As ExplorerForm, ByVal ParamArray bounds() As Integer) As Constraint
        Dim f As ConstraintForm = Click(main, "MenuAddConstraint")
        Dim con As Constraint = main.OptProblem.Constraints(0)
        For Each b As Integer In bounds
            main.EditConstraint(con)
            Pump()
            f.ConstraintName = "C"
            f.Expression = "[Teller] >= " & b
            Click(f, "BtnOK")
        Next
        Return con
    End Function

    <Fact>
    Public Sub UndoDropDown_ListsEachEditAndDelete_AndItemKUndoesEntryKDroppingTheNewerOnes()
        OnUiThread("Bank.xml", Sub()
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
                                   Dim list As Form = Click(f, "BtnOK")
                                   Dim cost As Objective = main.OptProblem.Objectives(0)
                                   Click(list, "DeleteBtn")
                                   Assert.Equal(0, main.OptProblem.Objectives.Count)
                                   Assert.Equal({"Delete Cost", "Modify NewObjective", "Modify Teller"}, UndoMenu(main))

                                   Click(main, "UndoItem1")
                                   Assert.Same(cost, main.OptProblem.Objectives(0))
                                   Assert.Equal({"Modify NewObjective", "Modify Teller"}, UndoMenu(main))
                                   Click(main, "UndoItem2")
                                   Assert.Equal(3.0, teller.UpperBound)
                                   Assert.Equal("Cost", cost.Name)
                                   Assert.Empty(UndoMenu(main))
                               End Sub)
    End Sub

    <Fact>
    Public Sub Undo_KeepsTheTenNewestEntries_AndWithNoneLeftTheUndoButtonChangesNothing()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   Dim con As Constraint = EditConstraint(main, Enumerable.Range(0, 12).ToArray())
                                   Assert.Equal(Enumerable.Repeat("Modify C", 10), UndoMenu(main))
                                   Click(main, "UndoItem10")
                                   Assert.Equal("[Teller] >= 1", con.Expression)
                                   Assert.Empty(UndoMenu(main))
                                   CallMember(main, "ToolBarMain_ButtonClick", GetMember(main, "ToolBarMain"), New ToolBarButtonClickEventArgs(GetMember(main, "UndoButton")))
                                   Assert.Equal("[Teller] >= 1", con.Expression)
                                   Assert.Empty(Messages)
                               End Sub)
    End Sub

    ''' <summary>Shows the window of tree node i and prints it through File > Print; returns the preview's first
    ''' page (Nothing: no preview was shown), after closing the preview.</summary>
    Private Shared Function Print(ByVal main As ExplorerForm, ByVal node As Integer) As Bitmap
        Dim tree As TreeView = GetMember(main, "TreeView1")
        tree.SelectedNode = tree.Nodes(node)
        Pump()
        Dim page As Bitmap = Nothing
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(p) p.Modal AndAlso p.Text = "Print Preview").ToArray()
                                        page = New Bitmap(f.Controls(0).Controls.OfType(Of PictureBox).First().Image)
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        Click(main, "MenuPrint")
        closer.Stop()
        Return page
    End Function

    <Fact>
    Public Sub Print_PreviewsEachListWindowsRowsUnderThePageHeader()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   EditConstraint(main, 1)
                                   Dim f As Form = Click(main, "MenuAddObjective")
                                   Click(f, "SumAllBtn")
                                   Click(f, "BtnOK")
                                   Click(Click(main, "MenuAddSuggSolution"), "BtnOK")
                                   Dim gray As Integer = Color.Gray.ToArgb()
                                   For node As Integer = 0 To 4
                                       Dim page As Bitmap = Print(main, node)
                                       ' The table's ruled lines: one above the column headers and one under each row.
                                       Dim lines As Integer() = Enumerable.Range(0, page.Height).Where(Function(y) Enumerable.Range(101, 4).All(Function(x) page.GetPixel(x, y).ToArgb() = gray)).ToArray()
                                       Dim rows As Integer = CType(GetMember(main.ActiveMdiChild, "m_GridData"), DataTable).Rows.Count
                                       Assert.True(rows > 0 AndAlso lines.Length = rows + 2, "rows of node " & node)
                                       Assert.True(Enumerable.Range(100, lines(0) - 100).Any(Function(y) Enumerable.Range(100, 100).Any(Function(x) page.GetPixel(x, y).R < 100)), "page header")
                                   Next
                                   Assert.Empty(Messages)
                               End Sub)
    End Sub

    <Fact>
    Public Sub Print_OfAWindowWithoutAGrid_SaysThereIsNothingToPrint()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem(True)
                                   Assert.Null(Print(main, 5))
                                   Assert.Equal({New Resources.ResourceManager("QualaVan.OptQuestNETApp.ArenaExplorerFormStrings", GetType(ExplorerForm).Assembly).GetString("STR_NOPRINT")}, Messages)
                               End Sub)
    End Sub
End Class
