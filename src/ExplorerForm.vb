' Declares the form's menus, menu items and toolbar buttons as Friend WithEvents fields in one
' part of the partial ExplorerForm class. The Imports in this region apply only to this file.
#Region " Imports "

Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.Expando
Imports System.Runtime.Serialization.Formatters.Binary
Imports C1.Win.C1Input
Imports C1.Win.C1TrueDBGrid

Imports VB = Microsoft.VisualBasic
Imports QualaVan.OptQuestNET


#End Region

Partial Public Class ExplorerForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because these fields use WithEvents, any method in the class can attach to their events with
    ''' a Handles clause. Assigning a new object to one of these fields moves those handlers from
    ''' the old object to the new one.
    ''' </summary>
    Friend WithEvents TreeContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuSeparator1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSeparator2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSeparator3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSeparator4 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The recent-file items are declared in the order 1, 3, 2, 4. The order of field declarations
    ''' does not place items in a menu; the order in the menu's item collection does.
    ''' </summary>
    Friend WithEvents MenuRecentFile1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRecentFile3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRecentFile2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRecentFile4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewOutVars As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAddObjective As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAddConstraint As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewSolutions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewOptions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewObjectives As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewConstraints As System.Windows.Forms.MenuItem
    Friend WithEvents MenuVeiwDecVars As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAddSuggSolution As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewSuggSol As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpContents As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A ToolBarButton only looks like a separator when its Style property is Separator. The type
    ''' alone does not make it one.
    ''' </summary>
    Friend WithEvents Separator4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents UndoButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents Separator3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents AdvOptButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuStartAdvOpt As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The undo menu and its ten UndoItem entries are ten separate fields, not an array. Code that
    ''' loops over the undo entries must name each field or put them into a collection itself.
    ''' </summary>
    Friend WithEvents UndoContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents UndoItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents UndoItem10 As System.Windows.Forms.MenuItem

End Class
