Imports System.Data
Imports System.Linq

''' <summary>The Responses node and its category and data-type nodes (OutputVariableListForm) and the array-element dialog.</summary>
Public Class ResponsesTests

    ''' <summary>
    ''' Reads the OutputVariable kept in each row's tag column, in grid row order.
    ''' </summary>
    Private Shared Function Outputs(ByVal f As OutputVariableListForm) As OutputVariable()
        Dim tag As Integer = GetMember(f, "TagColumn")
        Return Rows(f).Select(Function(r) CType(r(tag), OutputVariable)).ToArray()
    End Function

    Private Shared Function Names(ByVal f As OutputVariableListForm) As String()
        ' The names are sorted so the comparisons do not depend on grid order.
        Return Outputs(f).Select(Function(o) o.Name).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>Clicks the Include cell of the named response's row.</summary>
    Private Shared Sub ClickInclude(ByVal f As OutputVariableListForm, ByVal name As String)
        ' The grid is held as Object, so Row is set and EditCell is called through late binding.
        Dim grid As Object = GetMember(f, "OutputListGrid")
        ' The row index is the name's position in Outputs, which matches because Outputs keeps
        ' grid order; an unknown name gives -1.
        grid.Row = Array.FindIndex(Outputs(f), Function(o) o.Name = name)
        CallMember(grid, "EditCell", GetMember(f, "IncludeColumn"), True)
    End Sub

    Private Shared Function TreeTexts(ByVal nodes As TreeNodeCollection) As String()
        ' Flattens the whole tree depth-first, each parent's text coming before its children's.
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {n.Text}.Concat(TreeTexts(n.Nodes))).ToArray()
    End Function

    <Fact>
    Public Sub ResponsesListByCategoryAndDataTypeAndAnIncludedOneReachesTheConstraintEditor()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim responses As TreeNode = CType(GetMember(main, "TreeView1"), TreeView).Nodes(1)
                                   Dim all As OutputVariableListForm = Show(main, responses)
                                   Assert.Equal({"Customer.WaitTime", "Customers Served", "QueueLength[1..3]", "Teller.Utilization", "Total Cost"}, Names(all))
                                   ' The fourth category node and its first child each narrow the
                                   ' list.
                                   Assert.Equal({"Customers Served", "QueueLength[1..3]"}, Names(Show(main, responses.Nodes(3))))
                                   Assert.Equal({"Customers Served"}, Names(Show(main, responses.Nodes(3).Nodes(0))))
                                   ' The full list is shown again so that its page is active
                                   ' before the Include clicks.
                                   Show(main, responses)
                                   ClickInclude(all, "Total Cost")
                                   ClickInclude(all, "QueueLength[1..3]")
                                   Click(main, "MenuAddConstraint")
                                   Dim included = Outputs(all).Where(Function(o) o.Included).Select(Function(o) o.Name)
                                   ' Only Total Cost becomes included; clicking Include on the
                                   ' array row QueueLength[1..3] leaves it excluded.
                                   Assert.Equal({"Total Cost"}, included)
                                   Dim editor As ConstraintForm = Application.OpenForms.OfType(Of ConstraintForm).Single()
                                   Dim texts As String() = TreeTexts(CType(GetMember(editor, "TreeView1"), TreeView).Nodes)
                                   Assert.Contains("Total Cost", texts)
                                   ' The constraint editor's tree lists only included responses,
                                   ' so Customers Served, which was never included, is absent.
                                   Assert.DoesNotContain("Customers Served", texts)
                               End Sub)
    End Sub

    <Fact>
    Public Sub AddArrayElementAddsTheElementAsAnIncludedResponse()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim all As OutputVariableListForm = Show(main, CType(GetMember(main, "TreeView1"), TreeView).Nodes(1))
                                   Dim arr As OutputVariable = Outputs(all).Single(Function(o) o.Name = "QueueLength[1..3]")
                                   ' Selecting the array response is what shows and enables
                                   ' BtnAddArray.
                                   CallMember(all, "SelectOutputVariable", arr)
                                   Dim btn As Button = GetMember(all, "BtnAddArray")
                                   Assert.True(btn.Visible AndAlso btn.Enabled)
                                   Dim answer As New Timer With {.Interval = 100}
                                   ' The element dialog is modal, so this timer answers it: it
                                   ' stops itself first so it acts once, then sets Dimension1 to 2
                                   ' and clicks OK.
                                   AddHandler answer.Tick, Sub()
                                                               For Each f As ArenaSelectArrayElementForm In Application.OpenForms.OfType(Of ArenaSelectArrayElementForm).ToArray()
                                                                   answer.Stop()
                                                                   f.Dimension1 = 2
                                                                   CType(GetMember(f, "BtnOK"), Button).PerformClick()
                                                               Next
                                                           End Sub
                                   answer.Start()
                                   btn.PerformClick()
                                   Pump()
                                   ' The new element is named QueueLength[2], is included and has
                                   ' Dim1 = 2.
                                   Dim element As OutputVariable = Outputs(all).Single(Function(o) o.Name = "QueueLength[2]")
                                   Assert.True(element.Included)
                                   Assert.Equal(2, element.SimulationOutput.Dim1)
                                   ' Its SymbolNumber is StartIndex + 1; for example, a StartIndex
                                   ' of 10 gives 11.
                                   Assert.Equal(element.SimulationOutput.StartIndex + 1, element.SimulationOutput.SymbolNumber)
                                   ' The element is also added to the problem's own OutputVars
                                   ' collection.
                                   Assert.Contains(element, CType(GetMember(GetMember(main, "m_ProblemDefn"), "OutputVars"), OutputVariableCollection).Cast(Of OutputVariable))
                               End Sub)
    End Sub

    <Fact>
    Public Sub TheArrayElementDialogShowsAnElementsSecondIndex()
        OnUiThread(Nothing, Sub()
                                ' Builds a standalone element at (1, 3) of a 3-by-4 array, with no
                                ' model loaded.
                                Dim so As New SimulationOutput With {.NumDimensions = 2, .Dim1UpperLimit = 3, .Dim2UpperLimit = 4, .Dim1 = 1, .Dim2 = 3,
                                    .ArrayType = SimulationOutput.ArenaOutElementType.ARRAYELEMENT}
                                Dim f As New ArenaSelectArrayElementForm(New OutputVariable With {.SimulationOutput = so})
                                f.Show()
                                Pump()
                                ' After Show and Pump, the dialog shows the second index, 3, as
                                ' Dimension2.
                                Assert.Equal(3, f.Dimension2)
                            End Sub)
    End Sub
End Class
