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

    ''' <summary>Clicks a button of a window (by its field name) and lets the window react.</summary>
    Public Sub Click(ByVal target As Object, ByVal button As String)
        GetMember(target, button).PerformClick()
        Pump()
    End Sub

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
