Imports System.Linq
Imports System.Reflection

''' <summary>The main window (ArenaExplorerForm) as Main starts it: menus, toolbar, tree, start-up page and the file commands.</summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Returns the texts of one level of nodes, in tree order; child nodes are not included.
    ''' </summary>
    Private Shared Function Texts(ByVal nodes As TreeNodeCollection) As String()
        Return nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    <Fact>
    Public Sub StartShowsTheMenusToolbarAndTheStartUpPageWithTheLicenceNotice()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = StartMainWindow()
                                   ' The menus are compared against six flags, so exactly six
                                   ' top-level menus are expected, with only the first and the
                                   ' last enabled before a problem is open.
                                   Dim menus As MenuItem() = main.Menu.MenuItems.Cast(Of MenuItem).ToArray()
                                   Assert.True(main.IsMdiContainer)
                                   Assert.Equal({True, False, False, False, False, True}, menus.Select(Function(m) m.Enabled))
                                   ' Only the enabled buttons are kept, and the comparison checks
                                   ' both which buttons they are and their order: New, Open, Help.
                                   Dim enabled = CType(GetMember(main, "ToolBarMain"), ToolBar).Buttons.Cast(Of ToolBarButton).Where(Function(b) b.Enabled)
                                   Assert.Equal({GetMember(main, "NewButton"), GetMember(main, "OpenButton"), GetMember(main, "HelpBarButton")}, enabled)
                                   ' The tree stays hidden until a problem exists.
                                   Assert.False(CType(GetMember(main, "TreeView1"), TreeView).Visible)
                                   Dim start As StartUpForm = GetMember(main, "m_StartUpForm")
                                   Assert.True(start.Visible)
                                   ' ChildSize has to be set before the start-up page is sized,
                                   ' since the page takes exactly that size.
                                   Assert.False(main.ChildSize.IsEmpty)
                                   Assert.Equal(main.ChildSize, start.Size)
                                   ' The test name calls Label1 on the start-up page the licence
                                   ' notice; it has to be visible at start.
                                   Assert.True(CType(GetMember(start, "Label1"), Label).Visible)
                               End Sub)
    End Sub

    ''' <summary>
    ''' Creating a new problem on the bank model should show the tree built from the model's
    ''' categories, set the title and enable every menu.
    ''' </summary>
    <Fact>
    Public Sub NewFillsTheTreeFromTheModel()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim tree As TreeView = GetMember(main, "TreeView1")
                                   Assert.True(tree.Visible)
                                   ' The six top-level nodes come in a fixed order, and the
                                   ' indices 0 and 1 used below rely on it.
                                   Assert.Equal({"Controls", "Responses", "Constraints", "Objectives", "Suggested Solutions", "Options"}, Texts(tree.Nodes))
                                   ' Controls are grouped under the model's categories, followed
                                   ' by a User Specified group.
                                   Assert.Equal({"Resources", "User Specified"}, Texts(tree.Nodes(0).Nodes))
                                   Assert.Equal({"Customer", "System", "Teller", "User Specified"}, Texts(tree.Nodes(1).Nodes))
                                   ' The first response category, Customer, holds WaitTime.
                                   Assert.Equal({"WaitTime"}, Texts(tree.Nodes(1).Nodes(0).Nodes))
                                   ' The title ends with the default file name from the
                                   ' STR_NEWFILENAME resource, in brackets.
                                   Assert.EndsWith("[" & Strings("ArenaExplorerFormStrings", "STR_NEWFILENAME") & "]", main.Text)
                                   Assert.All(main.Menu.MenuItems.Cast(Of MenuItem), Sub(m) Assert.True(m.Enabled))
                                   ' Once the new problem is ready, neither the loading page nor
                                   ' the start-up page is left open.
                                   Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is LoadingFileForm OrElse TypeOf f Is StartUpForm)
                               End Sub)
    End Sub

    <Fact>
    Public Sub AFailedLoadClosesTheLoadingPageAndShowsTheStartUpPageAgain()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = StartMainWindow()
                                   Dim file As String = Path.Combine(TempFolder(), "broken.opt")
                                   ' The content is an XML declaration followed by an unclosed
                                   ' Problem element, so reading it fails after the file is opened
                                   ' as XML.
                                   IO.File.WriteAllText(file, "<?xml version=""1.0""?>" & vbLf & "<Problem>")
                                   ' The test points the recent-file item at the broken file by
                                   ' setting its Text to the path before clicking it.
                                   CType(GetMember(main, "MenuRecentFile1"), MenuItem).Text = file
                                   Click(main, "MenuRecentFile1")
                                   ' Single requires exactly one message, and that message is the
                                   ' read error.
                                   Assert.StartsWith(Strings("ArenaExplorerFormStrings", "STR_FILEREADERR"), Messages.Single())
                                   ' After the failure the loading page field is reset to Nothing
                                   ' and no LoadingFileForm stays open.
                                   Assert.Null(GetMember(main, "m_LoadFileForm"))
                                   Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is LoadingFileForm)
                                   Dim start As StartUpForm = GetMember(main, "m_StartUpForm")
                                   Assert.True(start.Visible)
                                   Assert.True(CType(GetMember(start, "Label1"), Label).Visible)
                                   ' The second top-level menu is disabled again, as at start.
                                   Assert.False(main.Menu.MenuItems(1).Enabled)
                               End Sub)
    End Sub

    <Fact>
    Public Sub SaveOpenFromTheRecentFilesAndConfigKeepTheFileAndWindowForTheNextStart()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim file As String = Path.Combine(TempFolder(), "bank.opt")
                                   ' 42 is a marker value that the reload below must bring back.
                                   main.OptProblem.Options.NumIterations = 42
                                   ' Setting CurrentFile gives MenuSave a path to write to.
                                   main.CurrentFile = file
                                   CType(GetMember(main, "MenuSave"), MenuItem).PerformClick()
                                   Assert.True(IO.File.Exists(file))
                                   ' A successful save clears the Modified flag.
                                   Assert.False(main.OptProblem.Modified)

                                   CallMember(main, "LoadRecentFile", file)
                                   ' Pump runs between the load and the title check, so the load
                                   ' has finished before the check.
                                   Pump()
                                   Assert.EndsWith("[" & file & "]", main.Text)
                                   Assert.Equal(42, main.OptProblem.Options.NumIterations)
                                   ' These bounds differ from the defaults, so matching them after
                                   ' a restart shows they were kept by Close and read back at
                                   ' start.
                                   Dim bounds As New Drawing.Rectangle(40, 30, 820, 610)
                                   main.DesktopBounds = bounds
                                   main.Close()

                                   ' A new main window reads its bounds and recent files from the
                                   ' config written when the previous window closed.
                                   main = StartMainWindow()
                                   Assert.Equal(bounds, main.DesktopBounds)
                                   Dim recent As MenuItem = GetMember(main, "MenuRecentFile1")
                                   Assert.True(recent.Visible)
                                   Assert.Equal(file, recent.Text)
                                   ' The start-up page's first link shows the same file as the
                                   ' first recent-file item.
                                   Dim link As LinkLabel = GetMember(GetMember(main, "m_StartUpForm"), "LinkFile1")
                                   Assert.Equal(file, link.Text)
                                   recent.PerformClick()
                                   Pump()
                                   Assert.EndsWith("[" & file & "]", main.Text)

                                   Dim legacy As String = Path.Combine(Root, "tests", "data", "Legacy.opt")
                                   ' Loading a second file moves it to the first recent slot,
                                   ' which is why the item's text changes to the legacy path.
                                   CallMember(main, "LoadRecentFile", legacy)
                                   Pump()
                                   Assert.EndsWith("[" & legacy & "]", main.Text)
                                   Assert.Equal(legacy, recent.Text)
                               End Sub)
    End Sub

    <Fact>
    Public Sub ExitIsRefusedDuringARunAndAChangedProblemAsksToBeSaved()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim opt As New Optimization(main.OptProblem)
                                   ' m_opt is a private field of the ExplorerForm base class, so
                                   ' reflection is used to give the window an optimization it
                                   ' treats as its own.
                                   GetType(ExplorerForm).GetField("m_opt", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(main, opt)
                                   opt.OptimizationState = Optimization.OptState.OPT_RUNNING
                                   ' While the state is OPT_RUNNING, Close is refused: the form is
                                   ' not disposed and the only message is STR_EXITERROR.
                                   main.Close()
                                   Assert.False(main.IsDisposed)
                                   Assert.Equal({Strings("ArenaExplorerFormStrings", "STR_EXITERROR")}, Messages)

                                   opt.OptimizationState = Optimization.OptState.OPT_COMPLETE
                                   ' Including Teller changes the problem, so the next Close asks
                                   ' to save; Answer = No closes without saving.
                                   main.OptProblem.FindVariableByName("Teller").Included = True
                                   Answer = DialogResult.No
                                   main.Close()
                                   Assert.True(main.IsDisposed)
                                   ' The last message shown is the STR_SAVE prompt.
                                   Assert.Equal(Strings("ArenaExplorerFormStrings", "STR_SAVE"), Messages.Last())
                               End Sub)
    End Sub

    <Fact>
    Public Sub CutCopyAndPasteWorkFromTheMenuInATextBoxAndFromTheToolbarInAGridCell()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = NewProblem()
                                   Dim toolbar As ToolBar = GetMember(main, "ToolBarMain")
                                   ' press raises the toolbar's OnButtonClick with the named
                                   ' button, as a real click on that button would.
                                   Dim press = Sub(name As String) CallMember(toolbar, "OnButtonClick", New ToolBarButtonClickEventArgs(GetMember(main, name)))

                                   ' After New, the active MDI child is the control list page, the
                                   ' one that holds VarListGrid.
                                   Dim list As Form = main.ActiveMdiChild
                                   Dim grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = GetMember(list, "VarListGrid")
                                   Dim view As DataGridView = GetMember(grid, "View")
                                   ' IncludeColumn holds the column index of the Include cells.
                                   Dim include As Integer = GetMember(list, "IncludeColumn")
                                   list.ActiveControl = grid
                                   ' Copying the Include cell of row 0 gives "False", since the
                                   ' first control starts excluded in a new problem.
                                   view.CurrentCell = view(include, 0)
                                   press("CopyButton")
                                   Assert.Equal("False", Clipboard.GetText())
                                   ' Putting "True" on the clipboard and pasting writes it into
                                   ' the same cell.
                                   Clipboard.SetDataObject("True")
                                   press("PasteButton")
                                   Assert.Equal("True", grid.Columns(include).CellText(0))

                                   ' Click returns the constraint editor opened by the menu item.
                                   Dim editor As Form = Click(main, "MenuAddConstraint")
                                   Dim box As TextBox = GetMember(editor, "ExprTxt")
                                   box.Text = "[Teller] <= 3"
                                   ' Cut and Paste act on the active control, so the text box is
                                   ' made active before the menu items are clicked.
                                   editor.ActiveControl = box
                                   CType(GetMember(main, "MenuCut"), MenuItem).PerformClick()
                                   Assert.Equal("", box.Text)
                                   Assert.Equal("[Teller] <= 3", Clipboard.GetText())
                                   CType(GetMember(main, "MenuPaste"), MenuItem).PerformClick()
                                   Assert.Equal("[Teller] <= 3", box.Text)
                               End Sub)
    End Sub

    ''' <summary>
    ''' The About box is shown modally, so Click does not return until it closes; a timer started
    ''' before the click closes it and records whether it was modal.
    ''' </summary>
    <Fact>
    Public Sub AboutOpensTheAboutBox()
        OnUiThread("Bank.xml", Sub()
                                   Dim main As ArenaExplorerForm = StartMainWindow()
                                   Dim shown As Boolean
                                   Dim closer As New Timer With {.Interval = 100}
                                   AddHandler closer.Tick, Sub()
                                                               For Each f As AboutForm In Application.OpenForms.OfType(Of AboutForm)().ToArray()
                                                                   shown = f.Modal
                                                                   f.Close()
                                                               Next
                                                           End Sub
                                   closer.Start()
                                   Click(main, "MenuAbout")
                                   ' The timer is stopped once Click returns so it fires no more.
                                   closer.Stop()
                                   Assert.True(shown)
                               End Sub)
    End Sub
End Class
