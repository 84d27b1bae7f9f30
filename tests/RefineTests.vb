Imports System.Linq

Public Class RefineTests

    Private Shared Sub Shot(ByVal name As String)
        Pump(500)
        Diagnostics.Process.Start("import", "-window root /tmp/refine/" & name & ".png").WaitForExit()
    End Sub

    Private Shared Function Setup(ByVal iterations As Integer, ByVal reps As Options.ErrorControlType, ParamArray constraints() As String) As ArenaExplorerForm
        Dim p As New ProblemDefinition
        Dim sim As New SimulationIF(p)
        sim.Connect() : sim.Init() : sim.LoadModelData()
        For Each d As DecisionVariable In p.DecisionVars
            If d.Name = "Teller" Then d.Included = True : d.LowerBound = 1 : d.UpperBound = 6 : d.DiscreteStepSize = 1 : d.SuggestedValue = 6
            If d.Name = "MaxQueue" Then d.Included = True : d.LowerBound = 0 : d.UpperBound = 20 : d.SuggestedValue = 10
        Next
        For Each o As OutputVariable In p.OutputVars
            o.Included = (o.Name = "Total Cost" OrElse o.Name = "Customers Served")
        Next
        For Each e As String In constraints
            Dim c As Constraint = p.AddConstraint()
            c.Name = "C" & p.Constraints.Count : c.Expression = e : c.Included = True
            p.ValidateConstraint(c)
        Next
        Dim ob As Objective = p.AddObjective()
        ob.Name = "Cost" : ob.Expression = "[Total Cost]" : ob.Maximize = False : ob.Active = True
        p.ValidateObjective(ob)
        p.Options.SolutionLogFilePath = Path.Combine(TempFolder(), "run.log")
        p.Options.AutoStop = False
        p.Options.IterationCountStop = True
        p.Options.NumIterations = iterations
        p.Options.ErrorControl = reps
        p.Options.NumFixedReplications = 2
        Dim file As String = Path.Combine(TempFolder(), "bank.opt")
        OptFile.WriteOptFile(file, p)
        Dim main As ArenaExplorerForm = StartMainWindow()
        CallMember(main, "LoadOptFile", file)
        Pump()
        CType(GetMember(main, "MenuStartOpt"), MenuItem).PerformClick()
        Pump()
        Return main
    End Function

    Private Shared Function NodeForm(ByVal main As ExplorerForm, ByVal index As String) As Form
        Return CType(GetMember(main, "m_Explorer"), Object).Item(CInt(GetMember(main, index))).NodeForm
    End Function

    <Fact>
    Public Sub Explore()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = Setup(20, Options.ErrorControlType.FIXEDREPLICATIONS, "[Customers Served] >= 300")
                                   CType(GetMember(NodeForm(main, "m_PostOptNodeIndex"), "BtnRefine"), Button).PerformClick()
                                   Pump()
                                   Dim adv As AdvancedOptimizationForm = NodeForm(main, "m_AdvOptNodeIndex")
                                   CType(GetMember(adv, "RadioReplications"), RadioButton).PerformClick()
                                   Shot("c_radioreps")
                                   Dim nm As NumericUpDown = GetMember(adv, "NumMaxReps")
                                   Console.WriteLine("NUM: [" & nm.Text & "] " & nm.Value.ToString() & " " & nm.Controls.Count & " " & String.Join(";", nm.Controls.Cast(Of Control).Select(Function(c) c.GetType().Name & c.Bounds.ToString() & "[" & c.Text & "]")))
                                   nm.TextAlign = HorizontalAlignment.Left
                                   Shot("c2_left")
                                   CType(GetMember(adv, "NumRepSolutions"), NumericUpDown).Value = 3
                                   CType(GetMember(adv, "BtnRunAdv"), Button).PerformClick()
                                   Shot("d_repsdone")
                                   Dim tm As New Windows.Forms.Timer With {.Interval = 1500}
                                   AddHandler tm.Tick, Sub()
                                                           tm.Stop()
                                                           Diagnostics.Process.Start("import", "-window root /tmp/refine/d2_print.png").WaitForExit()
                                                           For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                               If f.Modal Then Console.WriteLine("MODAL " & f.Text) : f.Close()
                                                           Next
                                                       End Sub
                                   tm.Start()
                                   Console.WriteLine("ACTIVE " & main.ActiveMdiChild.GetType().Name)
                                   CType(GetMember(main, "MenuPrint"), MenuItem).PerformClick()
                                   Console.WriteLine("MSG1: " & String.Join(" | ", Messages))
                                   CType(GetMember(main, "TreeView1"), TreeView).SelectedNode = CType(GetMember(main, "m_Explorer"), Object).Item(CInt(GetMember(main, "m_PostOptNodeIndex"))).Node
                                   Shot("e_best")
                                   CType(GetMember(main, "TreeView1"), TreeView).SelectedNode = CType(GetMember(main, "m_Explorer"), Object).Item(CInt(GetMember(main, "m_AdvOptNodeIndex"))).Node
                                   CType(GetMember(adv, "RadioRankSelect"), RadioButton).PerformClick()
                                   Shot("f_radiors")
                                   CType(GetMember(adv, "BtnRunAdv"), Button).PerformClick()
                                   Shot("g_rsdone")
                                   CType(GetMember(main, "TreeView1"), TreeView).SelectedNode = CType(GetMember(main, "m_Explorer"), Object).Item(CInt(GetMember(main, "m_PostOptNodeIndex"))).Node
                                   Shot("h_best")
                                   Console.WriteLine("MSG2: " & String.Join(" | ", Messages))
                               End Sub)
    End Sub

    <Fact>
    Public Sub ExploreShort()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = Setup(3, Options.ErrorControlType.NONE, "[Customers Served] >= 300")
                                   CType(GetMember(NodeForm(main, "m_PostOptNodeIndex"), "BtnRefine"), Button).PerformClick()
                                   Pump()
                                   Shot("s_refine")
                                   Console.WriteLine("MSGS: " & String.Join(" | ", Messages))
                                   Dim adv As AdvancedOptimizationForm = NodeForm(main, "m_AdvOptNodeIndex")
                                   CType(GetMember(adv, "RadioRankSelect"), RadioButton).PerformClick()
                                   Shot("s_radiors")
                                   Dim box As NumericUpDown = GetMember(adv, "NumRSSolCount")
                                   Dim tb As Control = box.Controls.Cast(Of Control).First(Function(c) TypeOf c Is TextBox)
                                   For Each ch As Char In {"a"c, "7"c, ChrW(8)}
                                       Dim ka As New KeyPressEventArgs(ch)
                                       CallMember(tb, "OnKeyPress", ka)
                                       Console.WriteLine("KEY " & AscW(ch) & " handled=" & ka.Handled)
                                   Next
                                   box.Value = 7
                                   tb.Focus()
                                   Pump(300)
                                   Dim pr = Diagnostics.Process.Start("xdotool", "key End BackSpace a 6")
                                   Pump(1500)
                                   Console.WriteLine("TYPED: [" & tb.Text & "] focused=" & tb.Focused)
                                   Shot("s_typed")
                                   CType(GetMember(adv, "BtnRunAdv"), Button).PerformClick()
                                   Shot("s_rsdone")
                                   CType(GetMember(main, "TreeView1"), TreeView).SelectedNode = CType(GetMember(main, "m_Explorer"), Object).Item(CInt(GetMember(main, "m_AdvOptNodeIndex"))).Node
                                   CType(GetMember(adv, "RadioReplications"), RadioButton).PerformClick()
                                   CType(GetMember(adv, "BtnRunAdv"), Button).PerformClick()
                                   Shot("s_repsdone")
                                   Console.WriteLine("MSGS2: " & String.Join(" | ", Messages))
                               End Sub)
    End Sub

    <Fact>
    Public Sub ExploreEF()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = Setup(10, Options.ErrorControlType.NONE, "(250, 300, 350) <= [Customers Served]")
                                   CType(GetMember(main, "TreeView1"), TreeView).SelectedNode = CType(GetMember(main, "m_Explorer"), Object).Item(CInt(GetMember(main, "m_EFNodeIndex"))).Node
                                   Shot("x_ef")
                                   Console.WriteLine("MSGEF: " & String.Join(" | ", Messages))
                               End Sub)
    End Sub
End Class
