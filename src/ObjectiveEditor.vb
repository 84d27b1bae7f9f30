' MDI child editor for one objective, reusing the constraint editor form: it hides the comparison
' buttons and shows maximize and minimize buttons instead. EditObjective loads an objective and
' the problem's variable trees into the form, then validates the expression. CheckExpression
' validates a throwaway copy built from the form fields, while Save writes the fields back into
' the edited objective and then Check validates that objective. Cancelling, or declining to save,
' removes an objective that is still marked new through the parent ExplorerForm; otherwise
' cancelling ends the edit.
Imports System.ComponentModel
Imports com.qualavan.optquest
Imports System.Windows.Forms
Imports System.Drawing

Public Class ObjectiveEditor
    Inherits ConstraintForm

    ''' <summary>
    ''' The objective being edited; EditObjective must set it before Check, Save, CancelEdit,
    ''' SaveEditorChanges or the Activated handler run, since they all read it.
    ''' </summary>
    Protected m_objective As Objective


#Region "Constructor"
    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New(parent)

    End Sub
#End Region

    Protected Overrides Sub InitForm()
        Dim rm As Resources.ResourceManager

        Try
            rm = New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)

            'Tree Nodes
            TreeView1.Nodes(VARIABLENODE).Text = rm.GetString("STR_VARIABLENODE")
            TreeView1.Nodes(OUTPUTSNODE).Text = rm.GetString("STR_OUTPUTNODE")

            'Buttons
            SumAllBtn.Text = rm.GetString("STR_SUMALLVARS")

            'Show comparison buttons
            MaximizeBtn.Visible = True
            MinimizeBtn.Visible = True
            ' The relational buttons belong to constraint editing and do not apply to an
            ' objective.
            BtnLE.Visible = False
            BtnEq.Visible = False
            BtnGE.Visible = False

        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    Public Sub EditObjective(ByVal obj As Objective, ByVal problem As ProblemDefinition)
        Try

            ' OK starts enabled only for a new objective; for an existing one it stays disabled
            ' until changed elsewhere.
            BtnOK.Enabled = obj.NewObjective
            ' function assumes that problem already checked to be non_nothing
            If obj.Expression.Length = 0 Then
                BtnCheckExp.Enabled = False
            End If


            ' Raised while the fields are filled in below so that setting ConstraintName,
            ' Description and Expression is not treated as user typing; the Finally block always
            ' lowers it again, even after an error.
            m_ignoreTextChangeEvent = True

            m_objective = obj
            ' Clearing the inherited constraint leaves the objective as the only object this form
            ' edits.
            m_constraint = Nothing
            m_problem = problem
            LoadVariableTree()
            LoadOutputVariableTree()

            ConstraintName = obj.Name
            Description = obj.Description
            Expression = obj.Expression

            If obj.Maximize Then
                MaximizeBtn.Checked = True
            Else
                MinimizeBtn.Checked = True
            End If

            ' Validates the loaded expression right away so any error marker shows when the form
            ' opens.
            CheckExpression()
            ExprTxt.SelectionStart = ExprTxt.Text.Length

        Catch ex As Exception
            ShowException(ex)
        Finally
            m_ignoreTextChangeEvent = False
        End Try

    End Sub


    Protected Overrides Sub Check()
        ' An empty expression is marked both invalid and nonlinear without asking the problem to
        ' validate it.
        If (m_objective.Expression.Length = 0) Then
            m_objective.ValidExpression = False
            m_objective.LinearExpression = False
            Return
        End If

        Cursor = Cursors.WaitCursor

        Try
            ' A validation failure arrives as a COptQuestException, whose description is shown
            ' beside the expression box; success clears that marker.
            m_problem.ValidateObjective(m_objective)
            ErrProvider.SetError(ExprTxt, "")

        Catch ex As COptQuestException
            ErrProvider.SetError(ExprTxt, ex.Description)
        Catch ex As Exception
            ShowException(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Protected Overrides Sub CheckExpression()

        Dim candidate As Objective = Nothing
        Dim myform As ExplorerForm

        myform = CType(MdiParent, ExplorerForm)
        ' No validation runs while an optimization is in progress.
        If myform.OptInProgress Then
            Return
        End If

        Try

            ' Validating a fresh Objective keeps the edited object, and its Modified flag,
            ' untouched until Save.
            candidate = New Objective
            candidate.Name = ConstraintName
            candidate.Description = Description
            candidate.Expression = Expression
            candidate.Maximize = MaximizeBtn.Checked
            candidate.NewObjective = False

            If candidate.Expression.Length = 0 Then
                candidate.ValidExpression = False
                candidate.LinearExpression = False
                ' This Return sits inside the Try, so the wait cursor and the validation call are
                ' skipped for an empty expression.
                Return
            End If

        Catch ex As Exception
            ShowException(ex)
        End Try

        Cursor = Cursors.WaitCursor

        Try
            m_problem.ValidateObjective(candidate)
            ErrProvider.SetError(ExprTxt, "")

        Catch ex As COptQuestException
            ErrProvider.SetError(ExprTxt, ex.Description)
        Catch ex As Exception
            ShowException(ex)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Protected Overrides Sub Save()
        m_objective.Name = ConstraintName
        m_objective.Description = Description
        m_objective.Expression = Expression
        ' Each setter marks the objective Modified only when the form value differs from the
        ' stored one.
        m_objective.Maximize = MaximizeBtn.Checked
        m_objective.NewObjective = False
        Check()
    End Sub

    Protected Overrides Sub CancelEdit()
        BtnOK.Enabled = False

        Dim form As ExplorerForm = CType(MdiParent, ExplorerForm)
        ' A new objective that is cancelled is deleted outright rather than left half defined.
        If m_objective.NewObjective Then
            form.DeleteObjective(m_objective)
        Else
            form.EndEdit()
        End If

    End Sub

    Public Overrides Function SaveEditorChanges() As DialogResult
        Dim rm As Resources.ResourceManager
        Dim result As DialogResult

        Try
            ' With OK disabled there is nothing to save, so No is returned without prompting.
            If Not BtnOK.Enabled Then
                Return DialogResult.No
            End If

            rm = New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            ' Ask to save changes
            result = MessageBox.Show(rm.GetString("STR_CONFIRMSAVE"), System.Windows.Forms.Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If result = DialogResult.Yes Then
                ' Yes saves, No discards, deleting the objective if it is new, and Cancel is
                ' passed back unchanged so the caller can stop closing.
                Save()
            ElseIf result = DialogResult.No Then
                ' Delete new objective without saving
                If m_objective.NewObjective Then
                    Dim form As ExplorerForm = CType(MdiParent, ExplorerForm)
                    form.DeleteObjective(m_objective)
                End If
            End If

            Return result

        Catch ex As Exception
            ShowException(ex)
        End Try
    End Function


    ''' <summary>
    ''' Reapplies the stored direction whenever the form is activated, so unsaved radio button
    ''' changes are discarded.
    ''' </summary>
    Private Sub ObjectiveEditor_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Set Max/Min Flag
        MaximizeBtn.Checked = m_objective.Maximize
        MinimizeBtn.Checked = Not m_objective.Maximize

    End Sub

End Class
