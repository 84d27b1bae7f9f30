Imports System.Windows.Forms

Partial Public Class ConstraintForm

    ''' <summary>
    ''' The name of the string resource set. Derived forms return their own.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ConstraintFormStrings"
        End Get
    End Property

    Public Property ConstraintName() As String
        Get
            Return NameText.Text
        End Get
        Set(ByVal Value As String)
            NameText.Text = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return DescrText.Text
        End Get
        Set(ByVal Value As String)
            DescrText.Text = Value
        End Set
    End Property

    Public Property Expression() As String
        Get
            Return ExprTxt.Text
        End Get
        Set(ByVal Value As String)
            ExprTxt.Text = Value
        End Set
    End Property

    Public Sub EditConstraint(ByVal con As Constraint, ByVal problem As ProblemDefinition)
        Try
            ' A new constraint opens with OK enabled, so leaving it unsaved asks first.
            BtnOK.Enabled = con.NewConstraint
            m_ignoreTextChangeEvent = True

            m_constraint = con
            m_problem = problem
            LoadVariableTree()
            LoadOutputVariableTree()

            ConstraintName = con.Name
            Description = con.Description
            Expression = con.Expression
            BtnCheckExp.Enabled = Expression.Length > 0

            CheckExpression()
            ExprTxt.SelectionStart = ExprTxt.Text.Length
        Catch ex As Exception
            ShowException(ex)
        Finally
            m_ignoreTextChangeEvent = False
        End Try
    End Sub

    Protected Sub LoadVariableTree()
        FillTreeNode(TreeView1.Nodes(VARIABLENODE), m_problem.DecisionVars)
    End Sub

    Protected Sub LoadOutputVariableTree()
        FillTreeNode(TreeView1.Nodes(OUTPUTSNODE), m_problem.OutputVars)
    End Sub

    ''' <summary>
    ''' One child per included control or response: its name shows, its bracketed name is what a
    ''' click inserts.
    ''' </summary>
    Private Sub FillTreeNode(ByVal root As TreeNode, ByVal vars As IEnumerable)
        root.Nodes.Clear()
        For Each v As Object In vars
            If v.Included Then
                Dim node As New TreeNode(v.Name)
                node.Tag = v.BracketedName
                root.Nodes.Add(node)
            End If
        Next
        root.Expand()
    End Sub

    ''' <summary>
    ''' Shows the comparison buttons and hides Maximize/Minimize: ObjectiveEditor does the reverse.
    ''' </summary>
    Protected Overridable Sub InitForm()
        Try
            Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            TreeView1.Nodes(VARIABLENODE).Text = rm.GetString("STR_VARIABLENODE")
            TreeView1.Nodes(OUTPUTSNODE).Text = rm.GetString("STR_OUTPUTNODE")
            SumAllBtn.Text = rm.GetString("STR_SUMALLVARS")
            MaximizeBtn.Visible = False
            MinimizeBtn.Visible = False
            BtnLE.Visible = True
            BtnEq.Visible = True
            BtnGE.Visible = True
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
    End Sub

    Private Sub ConstraintForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
        ResizeForm(CType(MdiParent, ExplorerForm).ChildSize)
    End Sub

    ''' <summary>
    ''' Validates the stored constraint itself; an empty expression is invalid without a call.
    ''' </summary>
    Protected Overridable Sub Check()
        If m_constraint.Expression.Length = 0 Then
            m_constraint.ValidExpression = False
            m_constraint.LinearExpression = False
            Return
        End If
        ValidateExpression(m_constraint)
    End Sub

    ''' <summary>
    ''' Validates a copy holding the form's values, so the edited constraint stays as it is.
    ''' </summary>
    Protected Overridable Sub CheckExpression()
        If CType(MdiParent, ExplorerForm).OptInProgress Then Return
        ErrProvider.SetError(ExprTxt, "")
        If Expression.Length = 0 Then Return
        Dim con As New Constraint(m_constraint)
        con.Name = ConstraintName
        con.Description = Description
        con.Expression = Expression
        ValidateExpression(con)
    End Sub

    Private Sub ValidateExpression(ByVal con As Constraint)
        Cursor = Cursors.WaitCursor
        Try
            m_problem.ValidateConstraint(con)
            ErrProvider.SetError(ExprTxt, "")
        Catch ex As COptQuestException
            ErrProvider.SetError(ExprTxt, ex.Description)
        Catch ex As Exception
            ShowException(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Protected Overridable Sub Save()
        m_constraint.Name = ConstraintName
        m_constraint.Description = Description
        m_constraint.Expression = Expression
        ' From here a cancel or No ends the edit instead of deleting the constraint.
        m_constraint.NewConstraint = False
        Check()
    End Sub

    Protected Overridable Sub CancelEdit()
        BtnOK.Enabled = False
        Dim form As ExplorerForm = CType(MdiParent, ExplorerForm)
        If m_constraint.NewConstraint Then
            form.DeleteConstraint(m_constraint)
        Else
            form.EndEdit()
        End If
    End Sub

    Public Overridable Function SaveEditorChanges() As DialogResult
        Try
            If Not BtnOK.Enabled Then Return DialogResult.No
            Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim result As DialogResult = MessageBox.Show(rm.GetString("STR_CONFIRMSAVE"), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result = DialogResult.Yes Then
                Save()
            ElseIf result = DialogResult.No AndAlso m_constraint.NewConstraint Then
                CType(MdiParent, ExplorerForm).DeleteConstraint(m_constraint)
            End If
            Return result
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Saves and checks; the edit ends only when the expression is valid, else its error stays
    ''' shown and the next change counts as a new edit.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Save()
        BtnOK.Enabled = False
        If ErrProvider.GetError(ExprTxt).Length = 0 Then
            CType(MdiParent, ExplorerForm).EndEdit()
        Else
            m_ignoreTextChangeEvent = False
        End If
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        CancelEdit()
    End Sub

    Private Sub BtnCheckExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCheckExp.Click
        CheckExpression()
        If ErrProvider.GetError(ExprTxt).Length = 0 Then
            Dim rm As New Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            MessageBox.Show(rm.GetString("STR_VALIDEXPR"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The first change after loading enables OK and records one undo entry for the object being
    ''' edited (ObjectiveEditor edits the objective selected in the main window's tree).
    ''' </summary>
    Private Sub Edit_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameText.TextChanged, DescrText.TextChanged, ExprTxt.TextChanged, MaximizeBtn.CheckedChanged, MinimizeBtn.CheckedChanged
        BtnCheckExp.Enabled = ExprTxt.Text.Length > 0
        If m_ignoreTextChangeEvent Then Return
        Try
            BtnOK.Enabled = True
            Dim parent As ExplorerForm = CType(MdiParent, ExplorerForm)
            Dim obj As Object = m_constraint
            If obj Is Nothing Then obj = parent.TreeView1.SelectedNode.Tag
            parent.UpdateUndoStack(obj, UndoObject.UndoActionType.UNDOMODIFY)
            m_ignoreTextChangeEvent = True
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts at the caret, replacing any selection, and leaves the caret back characters
    ''' before the end of the inserted text.
    ''' </summary>
    Private Sub InsertText(ByVal text As String, Optional ByVal back As Integer = 0)
        Dim start As Integer = ExprTxt.SelectionStart
        ExprTxt.SelectedText = text
        ' Mono can leave the caret elsewhere than after the text when it wraps to a new line.
        ExprTxt.SelectionStart = start + text.Length - back
        ExprTxt.Focus()
    End Sub

    Private Sub FunctionBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAbs.Click, BtnAcos.Click, BtnAsin.Click, BtnAtan.Click, BtnAtan2.Click, BtnCeil.Click, BtnCos.Click, BtnCosh.Click, BtnDtoR.Click, BtnE.Click, BtnEq.Click, BtnExp.Click, BtnFloor.Click, BtnGE.Click, BtnLE.Click, BtnLog.Click, BtnLog10.Click, BtnMax.Click, BtnMin.Click, BtnMod.Click, BtnPi.Click, BtnPow.Click, BtnRand.Click, BtnRtoD.Click, BtnSin.Click, BtnSinh.Click, BtnSqrt.Click, BtnTan.Click, BtnTanh.Click, BtnDiv.Click, BtnMult.Click, BtnMinus.Click, BtnPlus.Click
        ' The function's name in the expression is the button's name without "Btn".
        Dim fn As String = CType(sender, Button).Name.Substring(3)
        Select Case fn
            Case "Plus" : InsertText(" + ")
            Case "Minus" : InsertText(" - ")
            Case "Mult" : InsertText(" * ")
            Case "Div" : InsertText(" / ")
            Case "LE" : InsertText(" <= ")
            Case "Eq" : InsertText(" = ")
            Case "GE" : InsertText(" >= ")
            Case "Pi", "E" : InsertText(fn)
            Case "Rand" : InsertText("Rand()")
            Case Else : InsertText(fn & "()", 1)
        End Select
    End Sub

    Private Sub SumAllBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SumAllBtn.Click
        Dim sum As String = ""
        For Each v As DecisionVariable In m_problem.DecisionVars
            If v.Included Then sum &= IIf(sum.Length = 0, "", " + ") & v.BracketedName
        Next
        InsertText(sum)
    End Sub

    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView1.MouseDown
        Dim node As TreeNode = TreeView1.GetNodeAt(e.X, e.Y)
        If e.Button = MouseButtons.Left AndAlso e.Clicks = 1 AndAlso node IsNot Nothing AndAlso node.Tag IsNot Nothing Then InsertText(CStr(node.Tag))
    End Sub

End Class
