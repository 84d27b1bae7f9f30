Imports System.Collections.Generic
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's windows for the tests: each test body on its own STA thread, the host
''' stand-in's sample model, a private folder for Config.ini, and answers to the program's message
''' boxes (whose texts are kept in Messages).
''' </summary>
Public Module TestSupport
    Public ReadOnly Root As String = FindRoot()
    Public ReadOnly Messages As New List(Of String)
    Private m_answer As DialogResult = DialogResult.OK

    Private Function FindRoot(<System.Runtime.CompilerServices.CallerFilePath> Optional ByVal source As String = "") As String
        Return Path.GetDirectoryName(Path.GetDirectoryName(source))
    End Function

    ''' <summary>A file in the host stand-in's folder (its sample models).</summary>
    Public Function SampleFile(ByVal name As String) As String
        Return Path.Combine(Root, "stubs", "SimulationHost", name)
    End Function

    ''' <summary>A new empty folder for the test's files.</summary>
    Public Function TempFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "oqtest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' Runs body on a new STA thread with the model open in the host stand-in (Nothing: none),
    ''' every message box answered with answer, and Config.ini in a new folder; closes every window
    ''' afterwards and rethrows what body threw.
    ''' </summary>
    Public Sub OnUiThread(ByVal model As String, ByVal body As Action, Optional ByVal answer As DialogResult = DialogResult.OK)
        Dim failure As Exception = Nothing
        Environment.SetEnvironmentVariable("ARENA_MODEL", If(model Is Nothing, Nothing, SampleFile(model)))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", TempFolder())
        Messages.Clear()
        m_answer = answer
        Dim t As New Thread(Sub()
                                Dim closer As New System.Windows.Forms.Timer With {.Interval = 50}
                                AddHandler closer.Tick, AddressOf AnswerDialogs
                                closer.Start()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    closer.Stop()
                                    For Each f As Form In New ArrayList(Application.OpenForms)
                                        f.Dispose()
                                    Next
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(180000) Then Throw New TimeoutException("the test's window thread did not finish")
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    ''' <summary>The answer given to the message boxes from now on in this test.</summary>
    Public WriteOnly Property Answer() As DialogResult
        Set(ByVal value As DialogResult)
            m_answer = value
        End Set
    End Property

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In New ArrayList(Application.OpenForms)
            If f.Modal AndAlso TypeOf f Is Form AndAlso f.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox") Then
                Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(CStr(text.GetValue(f)))
                f.DialogResult = m_answer
            End If
        Next
    End Sub

    ''' <summary>Lets the window thread handle its messages for a while.</summary>
    Public Sub Pump(Optional ByVal ms As Integer = 300)
        Dim until As DateTime = DateTime.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop While DateTime.Now < until
    End Sub

    ''' <summary>Starts the main window as Main does, and lets it load.</summary>
    Public Function StartMainWindow() As ArenaExplorerForm
        Dim main As New ArenaExplorerForm()
        main.Show()
        Pump()
        Return main
    End Function

    ''' <summary>Starts the main window and clicks New on the start-up page (then Select All in the Controls list).</summary>
    Public Function NewProblem(Optional ByVal includeAll As Boolean = False) As ArenaExplorerForm
        Dim main As ArenaExplorerForm = StartMainWindow()
        Click(GetMember(main, "m_StartUpForm"), "NewButton")
        If includeAll Then Click(main.ActiveMdiChild, "SelectAllBtn")
        Return main
    End Function

    ''' <summary>Clicks a button of a window (by its field name), lets the window react, and returns the main window's active child.</summary>
    Public Function Click(ByVal target As Object, ByVal button As String) As Form
        GetMember(target, button).PerformClick()
        Pump()
        Dim main As Form = If(TypeOf target Is ExplorerForm, target, If(TypeOf target Is Form, target.MdiParent, Nothing))
        Return If(main Is Nothing, Nothing, main.ActiveMdiChild)
    End Function

    ''' <summary>
    ''' Clicks a node of the main window's tree (a TreeNode, a top-level node's position, or the main window's
    ''' field that keeps the node's index) and returns the window it shows.
    ''' </summary>
    Public Function Show(ByVal main As ExplorerForm, ByVal node As Object) As Form
        Dim tree As TreeView = GetMember(main, "TreeView1")
        If TypeOf node Is Integer Then node = tree.Nodes(node)
        If TypeOf node Is String Then node = CType(GetMember(main, "m_Explorer"), Object).Item(CInt(GetMember(main, node))).Node
        tree.SelectedNode = node
        Pump()
        Return main.ActiveMdiChild
    End Function

    ''' <summary>The window of the tree node whose index the main window keeps in the field given (Nothing: no such node).</summary>
    Public Function NodeForm(ByVal main As ExplorerForm, ByVal index As String) As Form
        Dim i As Integer = CInt(GetMember(main, index))
        Return If(i < 0, Nothing, CType(GetMember(main, "m_Explorer"), Object).Item(i).NodeForm)
    End Function

    ''' <summary>The rows of a window's grid data.</summary>
    Public Function Rows(ByVal f As Form) As DataRow()
        Return CType(GetMember(f, "m_GridData"), DataTable).Rows.Cast(Of DataRow).ToArray()
    End Function

    ''' <summary>
    ''' The bank problem on the host stand-in's Bank model: Teller (1..6, start 6) and MaxQueue (0..20, start 10),
    ''' the constraint Served given, cost minimized (unless withObjective is False), a log file, and a stop after
    ''' the iterations given.
    ''' </summary>
    Public Function BankProblem(ByVal iterations As Integer, Optional ByVal constraint As String = "[Customers Served] >= 300", Optional ByVal withObjective As Boolean = True) As ProblemDefinition
        Dim p As New ProblemDefinition
        Dim sim As New SimulationIF(p)
        sim.Connect() : sim.Init() : sim.LoadModelData()
        For Each d As DecisionVariable In p.DecisionVars
            If d.Name = "Teller" Then d.Included = True : d.LowerBound = 1 : d.UpperBound = 6 : d.SuggestedValue = 6
            If d.Name = "MaxQueue" Then d.Included = True : d.LowerBound = 0 : d.UpperBound = 20 : d.SuggestedValue = 10
        Next
        For Each o As OutputVariable In p.OutputVars
            o.Included = (o.Name = "Total Cost" OrElse o.Name = "Customers Served")
        Next
        Dim c As Constraint = p.AddConstraint()
        c.Name = "Served" : c.Expression = constraint : c.Included = True
        p.ValidateConstraint(c)
        If withObjective Then
            Dim ob As Objective = p.AddObjective()
            ob.Name = "Cost" : ob.Expression = "[Total Cost]" : ob.Maximize = False : ob.Active = True
            p.ValidateObjective(ob)
        End If
        p.Options.SolutionLogFilePath = Path.Combine(TempFolder(), "run.log")
        p.Options.AutoStop = False
        p.Options.IterationCountStop = True
        p.Options.NumIterations = iterations
        Return p
    End Function

    ''' <summary>Saves the problem and opens the file in a new main window.</summary>
    Public Function OpenProblem(ByVal p As ProblemDefinition) As ArenaExplorerForm
        Dim file As String = Path.Combine(TempFolder(), "bank.opt")
        OptFile.WriteOptFile(file, p)
        Dim main As ArenaExplorerForm = StartMainWindow()
        CallMember(main, "LoadOptFile", file)
        Pump()
        Return main
    End Function

    ''' <summary>A text of one of the program's string tables.</summary>
    Public Function Strings(ByVal table As String, ByVal key As String) As String
        Return New Resources.ResourceManager("QualaVan.OptQuestNETApp." & table, GetType(ExplorerForm).Assembly).GetString(key)
    End Function

    ''' <summary>Calls a member of the program that is not public (a handler or a protected routine).</summary>
    Public Function CallMember(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim t As Type = target.GetType()
        Do
            Dim m As MethodInfo = t.GetMethod(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then Return m.Invoke(target, args)
            t = t.BaseType
        Loop
    End Function

    ''' <summary>Reads a field or property of the program that is not public.</summary>
    Public Function GetMember(ByVal target As Object, ByVal name As String) As Object
        Dim t As Type = target.GetType()
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
        Do
            Dim f As FieldInfo = t.GetField(name, flags)
            If f IsNot Nothing Then Return f.GetValue(target)
            Dim p As PropertyInfo = t.GetProperty(name, flags)
            If p IsNot Nothing Then Return p.GetValue(target, Nothing)
            t = t.BaseType
        Loop
    End Function
End Module
