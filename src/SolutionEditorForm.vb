Imports com.qualavan.optquest

''' <summary>
''' Editor for one suggested solution: its name and a value box per included decision variable,
''' each shown with the variable's type and bounds. Values reach the solution only on OK or Yes.
''' </summary>
Public Class SolutionEditorForm
    Inherits System.Windows.Forms.Form

    Protected m_sol As SuggestedSolution
    Protected m_problem As ProblemDefinition
    ''' <summary>
    ''' Set while the form fills its fields, so those changes push no undo entry; also set after
    ''' the first user change, so only that one is recorded.
    ''' </summary>
    Protected m_ignoreTextChangeEvent As Boolean = True

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MdiParent = parent
    End Sub

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.SolutionEditorFormStrings"
        End Get
    End Property

    Public Sub EditSolution(ByVal sol As SuggestedSolution, ByVal problem As ProblemDefinition)
        Try
            Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            ' A new solution opens with OK enabled, so leaving it asks whether to keep it.
            BtnOK.Enabled = sol.NewSolution
            m_ignoreTextChangeEvent = True
            m_sol = sol
            m_problem = problem

            NameText.Text = sol.Name
            ValuesPanel.Controls.Clear()
            ErrProvider.Clear()
            Dim y As Integer = 0
            For Each var As DecisionVariable In problem.DecisionVars
                If var.Included Then
                    Dim nameLbl As New Label
                    nameLbl.Text = var.Name
                    nameLbl.AutoEllipsis = True
                    nameLbl.SetBounds(0, y + 3, 195, 20)
                    Dim rangeLbl As New Label
                    rangeLbl.Text = String.Format(rm.GetString("STR_RANGEFORMAT"), var.TypeAsText, var.LowerBound, var.UpperBound)
                    rangeLbl.SetBounds(200, y + 3, 195, 20)
                    Dim box As New TextBox
                    box.Text = sol.GetValue(var.VarID).ToString()
                    box.Tag = var
                    box.SetBounds(400, y, 100, 20)
                    AddHandler box.TextChanged, AddressOf FieldChanged
                    AddHandler box.Leave, AddressOf ValueBox_Leave
                    ValuesPanel.Controls.AddRange(New Control() {nameLbl, rangeLbl, box})
                    y += 26
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        Finally
            m_ignoreTextChangeEvent = False
        End Try
    End Sub

    ''' <summary>
    ''' Marks the box when its text is not a number the variable accepts (bounds, and whole steps
    ''' for discrete and integer variables, as SuggestedSolution.ValidBounds rules).
    ''' </summary>
    Protected Function ValueHasError(ByVal box As TextBox) As Boolean
        Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        Dim v As Double
        Dim bad As Boolean = Not Double.TryParse(box.Text, v)
        If Not bad Then
            Dim test As New SuggestedSolution(m_problem.DecisionVars)
            test.SetValue(CType(box.Tag, DecisionVariable), v)
            bad = Not test.ValidBounds()
        End If
        ErrProvider.SetError(box, IIf(bad, rm.GetString("STR_BADVALUE"), ""))
        Return bad
    End Function

    ''' <summary>
    ''' Stores the name and values, then checks the solution's bounds and feasibility. Refused, with
    ''' the solution unchanged, while any value box has an error.
    ''' </summary>
    Protected Overridable Function Save() As Boolean
        Dim bad As Boolean = False
        For Each box As Control In ValuesPanel.Controls
            If TypeOf box Is TextBox Then bad = ValueHasError(CType(box, TextBox)) Or bad
        Next
        If bad Then
            Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            MessageBox.Show(rm.GetString("STR_BADVALUE"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        m_sol.Name = NameText.Text
        For Each box As Control In ValuesPanel.Controls
            If TypeOf box Is TextBox Then m_sol.SetValue(CType(box.Tag, DecisionVariable), Double.Parse(box.Text))
        Next
        m_sol.ValidBounds()
        Try
            m_problem.ValidateUserSolution(m_sol)
        Catch ex As COptQuestException
            ' The feasibility set by the check stays as it is.
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
        m_sol.NewSolution = False
        BtnOK.Enabled = False
        Return True
    End Function

    Public Function SaveEditorChanges() As DialogResult
        Try
            If Not BtnOK.Enabled Then Return DialogResult.No
            Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim result As DialogResult = MessageBox.Show(rm.GetString("STR_CONFIRMSAVE"), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result = DialogResult.Yes AndAlso Not Save() Then Return DialogResult.Cancel
            If result = DialogResult.No Then
                BtnOK.Enabled = False
                ' A new solution that was never saved is dropped.
                If m_sol.NewSolution Then CType(MdiParent, ExplorerForm).DeleteSuggestedSolution(m_sol)
            End If
            Return result
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Function

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
    End Sub

    Private Sub SolutionEditorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        LabelTitle.Text = rm.GetString("STR_TITLE")
        VarHdr.Text = rm.GetString("STR_VARIABLE")
        RangeHdr.Text = rm.GetString("STR_RANGE")
        ValueHdr.Text = rm.GetString("STR_VALUE")
        Dim parent As ExplorerForm = MdiParent
        ResizeForm(parent.ChildSize)
    End Sub

    Private Sub FieldChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameText.TextChanged
        If m_ignoreTextChangeEvent Then Return
        BtnOK.Enabled = True
        CType(MdiParent, ExplorerForm).UpdateUndoStack(m_sol, UndoObject.UndoActionType.UNDOMODIFY)
        m_ignoreTextChangeEvent = True
    End Sub

    Private Sub ValueBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ValueHasError(CType(sender, TextBox))
    End Sub

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        If Save() Then CType(MdiParent, ExplorerForm).EndEdit()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        BtnOK.Enabled = False
        Dim parent As ExplorerForm = CType(MdiParent, ExplorerForm)
        If m_sol.NewSolution Then
            parent.DeleteSuggestedSolution(m_sol)
        Else
            parent.EndEdit()
        End If
    End Sub
End Class
