Imports System.Data
Imports System.Drawing
Imports System.Linq

''' <summary>The Controls node and its category nodes (VariableListForm), the control editor (VariableForm) and the array-element dialog.</summary>
Public Class ControlsTests

    Private Shared Function ControlsNode(ByVal main As ArenaExplorerForm) As TreeNode
        ' The first root node is the Controls node. Its child nodes are the categories, such as
        ' Resources and Shifts; other roots are reached by index, for example Nodes(2).
        Return CType(GetMember(main, "TreeView1"), TreeView).Nodes(0)
    End Function

    ''' <summary>The list's rows in the grid's order.</summary>
    Private Shared Function Listed(ByVal list As VariableListForm) As DataRow()
        ' Rows are read through the grid's DataView field m_view instead of its table. This gives
        ' them in the view's order, and RowOf passes these positions to grid.SelectedRows and
        ' grid.Row.
        Return CType(GetMember(GetMember(list, "VarListGrid"), "m_view"), DataView).Cast(Of DataRowView).Select(Function(r) r.Row).ToArray()
    End Function

    Private Shared Function RowOf(ByVal list As VariableListForm, ByVal name As String) As Integer
        ' FindIndex gives -1 when no row has that name. The key for the name column is taken from
        ' the form's NameColumn member.
        Return Array.FindIndex(Listed(list), Function(r) r(GetMember(list, "NameColumn")) = name)
    End Function

    ''' <summary>Selects the named rows as clicks (with Ctrl) in the grid do.</summary>
    Private Shared Sub SelectRows(ByVal list As VariableListForm, ByVal ParamArray names() As String)
        ' grid is typed Object, so Clear, Add and Row are late-bound, and this file needs Option
        ' Strict Off.
        Dim grid As Object = GetMember(list, "VarListGrid")
        grid.SelectedRows.Clear()
        For Each n As String In names
            grid.SelectedRows.Add(RowOf(list, n))
        Next
        ' The first name becomes the current row. GridSelectChange then lets the form react as it
        ' does to a real selection, for example by enabling BtnAddArray for an array row.
        grid.Row = RowOf(list, names(0))
        CallMember(list, "GridSelectChange")
    End Sub

    Private Shared Sub Type(ByVal editor As VariableForm, ByVal box As String, ByVal text As String)
        Dim b As Control = GetMember(editor, box)
        b.Text = text
        ' OnLeave is called after the text is set, so whatever the editor does when a box loses
        ' focus runs on the new value. The STR_BADLB check relies on this error appearing before
        ' OK is pressed.
        CallMember(b, "OnLeave", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub TheControlsAndCategoryNodesListTheirControls_SelectAllClearAllAndIncludeOne()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim all As VariableListForm = main.ActiveMdiChild
                                   Dim grid As Object = GetMember(all, "VarListGrid")
                                   Dim r As DataRow() = Listed(all)
                                   ' Columns, read from this and later asserts: 0 included, 1
                                   ' category, 2 name, 3 kind, 4 type, 5 lower bound, 6 suggested
                                   ' value, 7 upper bound, 8 step. A continuous control shows
                                   ' "N/A" as its step and a discrete one shows "1". Bank.xml
                                   ' lists MaxQueue, the Staff array and Teller in that order.
                                   Assert.Equal(New Object() {False, "User Specified", "MaxQueue", "Variable", "Continuous", 9.0, 10.0, 11.0, "N/A"}, r(0).ItemArray.Take(9))
                                   Assert.Equal(New Object() {"Staff[1..3]", "Array"}, {r(1)(2), r(1)(4)})
                                   Assert.Equal(New Object() {False, "Resources", "Teller", "Resource", "Discrete", 1.0, 2.0, 3.0, "1"}, r(2).ItemArray.Take(9))
                                   ' CellStyle takes a row and a column. The array row's include
                                   ' cell is grey; Teller's is not.
                                   Assert.Equal(Color.LightGray, CallMember(grid, "CellStyle", 1, 0).BackColor)
                                   Assert.NotEqual(Color.LightGray, CallMember(grid, "CellStyle", 2, 0).BackColor)

                                   ' Show returns the list for the Resources category node. It
                                   ' lists only Teller and hides the category column.
                                   Dim resources As VariableListForm = Show(main, ControlsNode(main).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Resources"))
                                   Assert.Equal({"Teller"}, Listed(resources).Select(Function(x) CStr(x(2))))
                                   Assert.False(GetMember(resources, "VarListGrid").Splits(0).DisplayColumns(1).Visible)

                                   ' The test returns to the Controls node and keeps clicking on
                                   ' all, so it assumes this shows the same list form again.
                                   Show(main, ControlsNode(main))
                                   Click(all, "SelectAllBtn")
                                   ' Select all leaves the array row at False; only single
                                   ' controls get included.
                                   Assert.Equal({True, False, True}, Listed(all).Select(Function(x) CBool(x(0))))
                                   Click(all, "ClearAllBtn")
                                   Assert.Equal({False, False, False}, Listed(all).Select(Function(x) CBool(x(0))))
                                   ' Column 0 is ticked on rows 1 and 2. The array row stays
                                   ' False, so only Teller ends up True.
                                   For Each i As Integer In {1, 2}
                                       grid.Row = i
                                       CallMember(grid, "EditCell", 0, True)
                                   Next
                                   Assert.Equal({False, False, True}, Listed(all).Select(Function(x) CBool(x(0))))
                                   ' Switching to another root node leaves the list. Afterwards
                                   ' only Teller is Included in the problem itself.
                                   Show(main, CType(GetMember(main, "TreeView1"), TreeView).Nodes(2))
                                   Assert.Equal({"Teller"}, main.OptProblem.DecisionVars.Cast(Of DecisionVariable).Where(Function(v) v.Included).Select(Function(v) v.Name))
                               End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheEditorAndOkStoresTypeBoundsSuggestedValueAndStep()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim grid As Object = GetMember(main.ActiveMdiChild, "VarListGrid")
                                   ' Row 0 is MaxQueue in the listed order.
                                   grid.Row = 0
                                   CallMember(grid, "OnDoubleClick", EventArgs.Empty)
                                   Pump()
                                   Dim editor As VariableForm = main.ActiveMdiChild
                                   Assert.IsType(Of ArenaVariableForm)(editor)
                                   Assert.Equal("MaxQueue", editor.VarName)
                                   ' The editor is set to discrete with low 8, suggested 9.5, high
                                   ' 12 and step 0.75 before OK.
                                   Click(editor, "DiscreteRadio")
                                   Type(editor, "NumericLowBound", "8")
                                   Type(editor, "NumericSugg", "9.5")
                                   Type(editor, "NumericHighBound", "12")
                                   Type(editor, "NumericStep", "0.75")
                                   Click(editor, "BtnOK")
                                   Dim v As DecisionVariable = main.OptProblem.FindVariableByName("MaxQueue")
                                   Assert.Equal(New Object() {DecisionVariable.VariableType.VARDISCRETE, 8.0, 9.5, 12.0, 0.75, True, True},
                                                {v.Type, v.LowerBound, v.SuggestedValue, v.UpperBound, v.DiscreteStepSize, v.Included, v.Valid})
                                   Dim row As DataRow = Listed(main.ActiveMdiChild).Single()
                                   ' After OK, the active list must hold exactly one row, or
                                   ' Single throws. The bounds stay Doubles, while the step column
                                   ' is text with six decimals, so 0.75 shows as "0.750000". The
                                   ' edited control is now included.
                                   Assert.Equal(New Object() {True, "Discrete", 8.0, 9.5, 12.0, "0.750000"}, {row(0), row(4), row(5), row(6), row(7), row(8)})
                               End Sub)
    End Sub

    <Fact>
    Public Sub ModifyOpensTheEditor_ALowerBoundAboveTheUpperBoundIsRefusedWithItsMessage()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim list As VariableListForm = main.ActiveMdiChild
                                   SelectRows(list, "Teller")
                                   Click(list, "ModifyBtn")
                                   Dim editor As VariableForm = main.ActiveMdiChild
                                   ' Teller's bounds are 1 to 3, so a lower bound of 5 lies above
                                   ' the upper bound of 3. The box gets STR_BADLB as soon as it is
                                   ' left.
                                   Type(editor, "NumericLowBound", "5")
                                   Dim errors As ErrorProvider = GetMember(editor, "ErrProvider")
                                   Assert.Equal(Strings("ArenaVariableFormStrings", "STR_BADLB"), errors.GetError(GetMember(editor, "NumericLowBound")))
                                   ' OK still closes the editor, but the control is stored with
                                   ' Valid False. The list then shows STR_ERRORINVAR on its grid,
                                   ' and the menu command that starts the optimization gives the
                                   ' STR_BADVARIABLE message.
                                   Click(editor, "BtnOK")
                                   Assert.False(main.OptProblem.FindVariableByName("Teller").Valid)
                                   list = main.ActiveMdiChild
                                   errors = GetMember(list, "ErrorProvider1")
                                   Assert.Equal(Strings("ArenaVariableListFormStrings", "STR_ERRORINVAR"), errors.GetError(GetMember(list, "VarListGrid")))
                                   CType(GetMember(main, "MenuStartOpt"), MenuItem).PerformClick()
                                   Assert.Contains(Strings("ArenaExplorerFormStrings", "STR_BADVARIABLE"), Messages)
                               End Sub)
    End Sub

    <Fact>
    Public Sub SeveralRowsOpenTheListEditWhoseChangeAppliesToAll_AndOneControlIsEditedWithItsNameLabelAgain()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim list As VariableListForm = main.ActiveMdiChild
                                   SelectRows(list, "MaxQueue", "Teller")
                                   Click(list, "ModifyBtn")
                                   Dim editor As VariableForm = main.ActiveMdiChild
                                   ' Selecting two rows opens a list edit, whose name text joins
                                   ' the names with ", ".
                                   Assert.Equal("MaxQueue, Teller", editor.VarName)
                                   Click(editor, "DesignRadio")
                                   Type(editor, "NumericHighBound", "20")
                                   Click(editor, "BtnOK")
                                   Dim vars = {"MaxQueue", "Teller"}.Select(Function(n) main.OptProblem.FindVariableByName(n))
                                   Dim design As DecisionVariable.VariableType = DecisionVariable.VariableType.VARDESIGN
                                   ' The design type and the upper bound of 20 reach both
                                   ' controls, while each keeps its own lower bound: 9 for
                                   ' MaxQueue and 1 for Teller. Rows 0 and 2 of the list show 20
                                   ' in the upper-bound column.
                                   Assert.Equal(New Object() {design, 9.0, 20.0, design, 1.0, 20.0}, vars.SelectMany(Function(v) New Object() {v.Type, v.LowerBound, v.UpperBound}))
                                   Assert.Equal(New Object() {20.0, 20.0}, {Listed(list)(0)(7), Listed(list)(2)(7)})

                                   ' The label is taken from the editor opened earlier, and the
                                   ' loop reopens it first for two rows and then for one. In the
                                   ' single edit, the name label must be visible again and the
                                   ' name text box must sit to its right.
                                   Dim label As Label = GetMember(editor, "NameLbl")
                                   For Each names As String() In {New String() {"MaxQueue", "Teller"}, New String() {"Teller"}}
                                       Show(main, ControlsNode(main))
                                       SelectRows(list, names)
                                       Click(list, "ModifyBtn")
                                   Next
                                   Assert.True(label.Visible)
                                   Assert.True(CType(GetMember(editor, "NameListText"), TextBox).Left > label.Right)
                               End Sub)
    End Sub

    <Fact>
    Public Sub AddArrayElementAsksForTheIndex_OneOutsideTheArrayIsRefused_TheElementIsAddedAsAnIncludedControl()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim list As VariableListForm = main.ActiveMdiChild
                                   ' Selecting the array row enables BtnAddArray and disables
                                   ' ModifyBtn.
                                   SelectRows(list, "Staff[1..3]")
                                   Assert.True(CType(GetMember(list, "BtnAddArray"), Button).Enabled)
                                   Assert.False(CType(GetMember(list, "ModifyBtn"), Button).Enabled)
                                   Dim stayedOpen As Boolean
                                   ' A WinForms Timer ticks on the UI thread's message loop, so it
                                   ' can answer the dialog that the BtnAddArray click keeps open.
                                   ' It stops first so that a later tick does not answer again.
                                   ' OpenForms is copied with ToArray because OK may close the
                                   ' form during the loop.
                                   Dim answer As New Timer With {.Interval = 100}
                                   AddHandler answer.Tick, Sub()
                                                               For Each f As ArenaSelectArrayElementForm In Application.OpenForms.OfType(Of ArenaSelectArrayElementForm).ToArray()
                                                                   answer.Stop()
                                                                   ' 4 lies outside Staff[1..3], so OK must be refused
                                                                   ' with STR_ROWERR and the dialog must stay visible.
                                                                   ' Index 2 is then accepted.
                                                                   CType(GetMember(f, "NumDim1"), NumericUpDown).Text = "4"
                                                                   Click(f, "BtnOK")
                                                                   stayedOpen = f.Visible
                                                                   f.Dimension1 = 2
                                                                   Click(f, "BtnOK")
                                                               Next
                                                           End Sub
                                   answer.Start()
                                   Click(list, "BtnAddArray")
                                   Assert.True(stayedOpen)
                                   ' STR_ROWERR must be the only message shown.
                                   Assert.Equal({Strings("ArenaSelectArrayElementFormStrings", "STR_ROWERR")}, Messages)
                                   ' The element is named Staff[2], keeps 2 as its first index,
                                   ' and is included both in the problem and in the list's include
                                   ' column. A Shifts category node exists afterwards.
                                   Dim element As DecisionVariable = main.OptProblem.FindVariableByName("Staff[2]")
                                   Assert.True(element.Included)
                                   Assert.Equal(2, element.SimulationVar.Dim1)
                                   Assert.True(Listed(list)(RowOf(list, "Staff[2]"))(0))
                                   Assert.Contains("Shifts", ControlsNode(main).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                               End Sub)
    End Sub

    <Fact>
    Public Sub ACategoryNodeMadeForANewElementListsItsControls()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   ' The element is added with first index 2 and second index 0
                                   ' for the one-dimensional Staff array. The Shifts category list
                                   ' must then show the array and the new element.
                                   main.AddArrayElementVariable(main.OptProblem.FindVariableByName("Staff[1..3]"), 2, 0)
                                   Dim shifts As VariableListForm = Show(main, ControlsNode(main).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Shifts"))
                                   Assert.Equal({"Staff[1..3]", "Staff[2]"}, Rows(shifts).Select(Function(x) CStr(x(2))))
                               End Sub)
    End Sub

    <Fact>
    Public Sub AListEditAfterADescriptionWasTypedLeavesTheOtherControlsDescriptions()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim list As VariableListForm = main.ActiveMdiChild
                                   SelectRows(list, "MaxQueue")
                                   Click(list, "ModifyBtn")
                                   Dim editor As VariableForm = main.ActiveMdiChild
                                   Dim descr As TextBox = GetMember(editor, "DescrText")
                                   descr.Text = "Queue cap"
                                   descr.Modified = True ' as typing leaves it
                                   Click(editor, "BtnOK")
                                   Show(main, ControlsNode(main))
                                   SelectRows(list, "MaxQueue", "Teller")
                                   Click(list, "ModifyBtn")
                                   ' The list edit changes only the upper bound. MaxQueue keeps
                                   ' "Queue cap" and Teller's description stays empty, so the
                                   ' description typed for one control is not copied to the
                                   ' others.
                                   Type(editor, "NumericHighBound", "20")
                                   Click(editor, "BtnOK")
                                   Dim vars = {"MaxQueue", "Teller"}.Select(Function(n) main.OptProblem.FindVariableByName(n))
                                   Assert.Equal({20.0, 20.0}, vars.Select(Function(v) v.UpperBound))
                                   Assert.Equal({"Queue cap", ""}, vars.Select(Function(v) v.Description))
                               End Sub)
    End Sub
End Class
