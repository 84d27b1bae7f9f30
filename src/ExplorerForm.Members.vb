' Keeps the explorer form's working state: the problem being edited, the optimization and
' simulation links, the undo stack, the active editor, the section node positions in the tree, the
' editor forms and the window sizing values. The constructor runs the designer setup first and
' then gives the form a new problem definition and an empty explorer node collection, while the
' undo stack, optimization and simulation link start as Nothing. Dispose frees the designer
' components before the base form releases its own resources.
Imports QualaVan.OptQuestNET
Imports QualaVan.Serialization
Imports QualaVan.Util

Partial Public Class ExplorerForm
    Inherits System.Windows.Forms.Form

#Region " Member Variables "

    'member variables
    Protected m_CurrentFile As String
    ''' <summary>
    ''' Created in the constructor, so it is set from construction onward unless reassigned.
    ''' </summary>
    Protected m_ProblemDefn As ProblemDefinition
    ''' <summary>
    ''' Set to Nothing in the constructor, so any use must first check that it has been assigned.
    ''' </summary>
    Protected m_opt As Optimization
    Protected m_simIF As SimulationIF
    Protected m_undoStack As UndoObjectCollection
    Protected m_currentEditor As System.Windows.Forms.Form
    Protected m_currentEditorObject As Object
    Protected m_StartUpForm As StartUpForm
    Protected m_LoadFileForm As LoadingFileForm

    'explorer
    Protected m_Explorer As ExplorerNodeCollection
    ''' <summary>
    ''' These section positions are Integers that VB starts at 0, which is also a valid index, so a
    ''' value of 0 cannot by itself show that a section was never recorded.
    ''' </summary>
    Protected m_VariablesNodeIndex As Integer
    Protected m_SuggestionsNodeIndex As Integer
    Protected m_OutputsNodeIndex As Integer
    Protected m_ConstraintsNodeIndex As Integer
    Protected m_ObjectivesNodeIndex As Integer
    Protected m_OptionsNodeIndex As Integer
    Protected m_SolutionsNodeIndex As Integer
    Protected m_PostOptNodeIndex As Integer
    Protected m_AdvOptNodeIndex As Integer
    Protected m_EFNodeIndex As Integer

    'editor forms
    Protected m_VariableEditor As VariableForm
    Protected m_ConstraintEditor As ConstraintForm
    Protected m_ObjectiveEditor As ObjectiveEditor
    Protected m_SolutionEditor As SolutionEditorForm

    'treeview
    Protected m_CurrentNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Starts False and is meant to mark when a tree node is being removed.
    ''' </summary>
    Protected m_deletingTreeNode As Boolean = False

    'mdi
    Protected m_childSize As System.Drawing.Size
    ''' <summary>
    ''' Like the Size above it, this starts at zero until code assigns it.
    ''' </summary>
    Protected m_minChildWidth As Integer

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' MyBase.New and InitializeComponent must run before the member setup, so the designer
    ''' controls already exist when the rest of the form is prepared.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_ProblemDefn = New ProblemDefinition
        ' The undo stack, optimization and simulation link are cleared explicitly, so they begin
        ' empty on every new form.
        m_undoStack = Nothing
        m_opt = Nothing
        m_simIF = Nothing
        ' The explorer collection starts empty rather than Nothing, so it can be used straight
        ' after construction.
        m_Explorer = New ExplorerNodeCollection
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are disposed only on an explicit Dispose call; in either case the base
        ' Dispose still runs.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so event handlers can attach to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCut As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuClose As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRun As System.Windows.Forms.MenuItem
    Friend WithEvents MenuStartOpt As System.Windows.Forms.MenuItem
    Friend WithEvents MenuStopOpt As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpTopics As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents ToolBarMain As System.Windows.Forms.ToolBar
    Friend WithEvents NewButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents OpenButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents SaveButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents CutButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents CopyButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents PasteButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents StartOptButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents StopOptButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents HelpBarButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageListToolBar As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents MenuItemCollapse As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAddNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExpand As System.Windows.Forms.MenuItem
    Friend WithEvents MenuView As System.Windows.Forms.MenuItem
#End Region

End Class
