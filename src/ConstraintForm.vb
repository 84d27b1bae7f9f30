' Declares a Windows Forms window built by the designer and opened inside an ExplorerForm as an
' MDI child. Construction builds its controls first, then clears the text-change flag, then
' attaches the form to its parent. The form also holds a Constraint, a ProblemDefinition and that
' flag as protected fields for the rest of the partial class and for derived classes. Disposal
' releases the designer's component container before the base form is cleaned up.
Imports QualaVan.OptQuestNET
Imports C1.Win.C1TrueDBGrid

Partial Public Class ConstraintForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The parent becomes the MDI parent, so WinForms requires it to be an MDI container; otherwise
    ''' the assignment throws, after InitializeComponent has already built the controls.
    ''' </summary>
    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_ignoreTextChangeEvent = False
        MdiParent = parent
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed resources are released only on an explicit Dispose call; when the finalizer
        ' calls with disposing False, only the base cleanup runs.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form's cleanup runs on both paths, after the container is gone.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods of this class subscribe to these controls' events through Handles
    ''' clauses, and rebinds them when a field is reassigned.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ExpLbl As System.Windows.Forms.Label
    Friend WithEvents DescrLbl As System.Windows.Forms.Label
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents NameLbl As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents DescrText As System.Windows.Forms.TextBox
    Friend WithEvents ErrProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents SumAllBtn As System.Windows.Forms.Button
    Friend WithEvents ExprTxt As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents BtnCheckExp As System.Windows.Forms.Button
    Friend WithEvents MaximizeBtn As System.Windows.Forms.RadioButton
    Friend WithEvents MinimizeBtn As System.Windows.Forms.RadioButton
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnDtoR As System.Windows.Forms.Button
    Friend WithEvents BtnRtoD As System.Windows.Forms.Button
    Friend WithEvents BtnGE As System.Windows.Forms.Button
    Friend WithEvents BtnEq As System.Windows.Forms.Button
    Friend WithEvents BtnLE As System.Windows.Forms.Button
    Friend WithEvents BtnAtan2 As System.Windows.Forms.Button
    Friend WithEvents BtnAtan As System.Windows.Forms.Button
    Friend WithEvents BtnAcos As System.Windows.Forms.Button
    Friend WithEvents BtnAsin As System.Windows.Forms.Button
    Friend WithEvents BtnTanh As System.Windows.Forms.Button
    Friend WithEvents BtnCosh As System.Windows.Forms.Button
    Friend WithEvents BtnSinh As System.Windows.Forms.Button
    Friend WithEvents BtnTan As System.Windows.Forms.Button
    Friend WithEvents BtnCos As System.Windows.Forms.Button
    Friend WithEvents BtnSin As System.Windows.Forms.Button
    Friend WithEvents BtnCeil As System.Windows.Forms.Button
    Friend WithEvents BtnE As System.Windows.Forms.Button
    Friend WithEvents BtnFloor As System.Windows.Forms.Button
    Friend WithEvents BtnMod As System.Windows.Forms.Button
    Friend WithEvents BtnRand As System.Windows.Forms.Button
    Friend WithEvents BtnPi As System.Windows.Forms.Button
    Friend WithEvents BtnMax As System.Windows.Forms.Button
    Friend WithEvents BtnAbs As System.Windows.Forms.Button
    Friend WithEvents BtnExp As System.Windows.Forms.Button
    Friend WithEvents BtnPow As System.Windows.Forms.Button
    Friend WithEvents BtnMin As System.Windows.Forms.Button
    Friend WithEvents BtnLog10 As System.Windows.Forms.Button
    Friend WithEvents BtnLog As System.Windows.Forms.Button
    Friend WithEvents BtnSqrt As System.Windows.Forms.Button
    Friend WithEvents BtnDiv As System.Windows.Forms.Button
    Friend WithEvents BtnMult As System.Windows.Forms.Button
    Friend WithEvents BtnMinus As System.Windows.Forms.Button
    Friend WithEvents BtnPlus As System.Windows.Forms.Button

#End Region

    ''' <summary>
    ''' Protected, so subclasses can use these values 0 and 1 as well.
    ''' </summary>
    Protected Const VARIABLENODE As Integer = 0
    Protected Const OUTPUTSNODE As Integer = 1

    Protected m_constraint As Constraint
    Protected m_problem As ProblemDefinition
    ''' <summary>
    ''' True from construction until the constructor body clears it, and open to later changes by
    ''' this class or subclasses.
    ''' </summary>
    Protected m_ignoreTextChangeEvent As Boolean = True

End Class
