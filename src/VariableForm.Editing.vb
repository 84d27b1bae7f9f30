Imports QualaVan.OptQuestNET
Imports C1.Win.C1Input
Imports System
Imports System.ComponentModel
Imports System.Collections
Imports System.Windows.Forms

Partial Public Class VariableForm : Inherits System.Windows.Forms.Form

    'local references

    'variables used if editing a list of variables

    'Set when changing the values programmatically
    'to make sure the change is not added to the undo stack

    Public Sub EditVariable(ByVal var As DecisionVariable)
        Try
            ' OK stays disabled until AddToUndoStack records the first user change.
            BtnOK.Enabled = False
            ' TypeModified is cleared before Type is set, so whatever the Type setter triggers
            ' runs after the reset.
            TypeModified = False
            ' Values are set programmatically below. The flag keeps those changes off the undo
            ' stack and keeps OK disabled. Finally clears it even if loading fails.
            m_ignoreTextChangeEvent = True

            'edit a single variable
            m_varList = Nothing
            m_var = var

            'set the initial text in the input text boxes
            VarName = var.Name
            Description = var.Description

            Type = m_var.Type
            LowerBound = m_var.LowerBound
            m_origLowBound = m_var.LowerBound 'when saving make sure that the value has changed. Rounding errors are possible
            SuggestedValue = m_var.SuggestedValue
            m_origSuggValue = m_var.SuggestedValue
            UpperBound = m_var.UpperBound
            m_origUpperBound = m_var.UpperBound
            DiscreteStepSize = m_var.DiscreteStepSize
            m_origStep = m_var.DiscreteStepSize

            SetSimulationSpecificFields()

            'Check for errors off the bat
            FormHasErrors()
        Catch ex As Exception
            ' Load errors are shown rather than thrown, so the form stays open with whatever
            ' fields were set before the failure.
            OptQuestEx.ShowException(ex)
        Finally
            m_ignoreTextChangeEvent = False
        End Try
    End Sub

    Public Sub EditVariableList(ByVal varList As DecisionVariableCollection)
        Try
            BtnOK.Enabled = False
            m_ignoreTextChangeEvent = True

            'EDIT A LIST OF VARIABLES
            'The form displays the values of the first variable in the list
            TypeModified = False
            m_varList = varList
            m_var = Nothing

            'build the name list string
            VarName = varList.Item(0).Name
            Dim I As Integer
            For I = 1 To varList.Count - 1
                VarName = VarName & ", " & varList.Item(I).Name
            Next
            ' The form shows and validates the first variable only; the other variables are
            ' changed only through fields the user modifies.
            m_var = varList.Item(0)
            Description = m_var.Description
            Type = m_var.Type
            LowerBound = m_var.LowerBound
            m_origLowBound = m_var.LowerBound 'when saving make sure that the value has changed. Rounding errors are possible
            SuggestedValue = m_var.SuggestedValue
            m_origSuggValue = m_var.SuggestedValue
            UpperBound = m_var.UpperBound
            m_origUpperBound = m_var.UpperBound
            DiscreteStepSize = m_var.DiscreteStepSize
            m_origStep = m_var.DiscreteStepSize
            Me.SetSimulationSpecificFields()
            FormHasErrors() 'Check for errors off the bat
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        Finally
            m_ignoreTextChangeEvent = False
        End Try
    End Sub

    ''' <summary>
    ''' Derived forms override this to adjust fields for their simulation; the base arranges the
    ''' name display: for a list it hides the name label and widens the name box into its place,
    ''' for one variable it shows the label and puts the box back beside it.
    ''' </summary>
    Protected Overridable Sub SetSimulationSpecificFields()
        If m_varList Is Nothing = False Then
            NameLbl.Visible = False
            ' The list text box takes over the hidden label's space and position so long name
            ' lists have more room.
            NameListText.Width += NameLbl.Width
            NameListText.Location = New System.Drawing.Point(NameLbl.Location.X, NameLbl.Location.Y)
        Else
            ' The same form may have shown a list before: the box lines up with the description
            ' box again.
            NameLbl.Visible = True
            NameListText.Location = New System.Drawing.Point(DescrText.Location.X, NameLbl.Location.Y)
            NameListText.Width = DescrText.Width
        End If
    End Sub

    Public Function FormHasErrors() As Boolean
        ' Error texts are refreshed before they are read, so the result matches the current
        ' values.
        CheckBounds()
        If GroupBoxHasErrors(ValueGroup) = True Then
            Return True
        End If
        Return False
    End Function

    Private Function GroupBoxHasErrors(ByVal group As GroupBox) As Boolean
        Dim ctrl As Control
        For Each ctrl In New ArrayList(group.Controls)
            ' Only controls directly inside the group are checked. The first one with an error
            ' in Controls order receives focus.
            If (ErrProvider.GetError(ctrl).Length > 0) Then
                Me.ActiveControl = ctrl
                ctrl.Focus()
                Return True
            End If
        Next ctrl
        Return False
    End Function

    Private Sub CheckBounds()
        'This method checks for errors in bounds and type and sets the error provider
        '  used in all derived classes.
        'This should be called when the suggested, upper or lower bounds changes any field 
        '  effecting any derived class.
        'Assumes that all of the bounds are numeric. Sets the following error messages:
        'STR_BADLB If the low bound is >= the high bound
        'STR_BADSUGG If the suggested value is outside of the bounds
        'STR_BADSUGG2 - If the suggested value is not a whole number of steps 
        '   from the lower bound -- applies only to discrete variables
        Dim RM As System.Resources.ResourceManager = New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        ' Equal bounds are accepted; only a lower bound above the upper bound is flagged.
        If Me.UpperBound >= Me.LowerBound Then
            Me.ErrProvider.SetError(NumericLowBound, "")
        Else
            Me.ErrProvider.SetError(NumericLowBound, RM.GetString("STR_BADLB"))
        End If
        ' The message is cleared first so an error from an earlier check does not stay after
        ' the value is corrected.
        Me.ErrProvider.SetError(NumericSugg, "")
        If (Me.SuggestedValue < Me.LowerBound) Or (Me.SuggestedValue > Me.UpperBound) Then
            Me.ErrProvider.SetError(NumericSugg, RM.GetString("STR_BADSUGG"))
        End If
        If Me.DiscreteRadio.Checked = True Then
            'Suggested value must be a whole number of steps from the low bound
            Dim stepRemainder As New OQDouble((Me.SuggestedValue - Me.LowerBound) Mod Me.DiscreteStepSize)
            ' Exiting here skips only STR_BADSUGG2; any STR_BADSUGG set above stays in place.
            If stepRemainder.EQ(0) = True Then Exit Sub
            If Me.DiscreteStepSize < 1 Then
                ' For steps below 1 the remainder is retried on values scaled by 1000, because
                ' Double Mod leaves a remainder for values that look exact. For example, 0.3
                ' Mod 0.1 comes out just under 0.1, while 300 Mod 100 is 0.
                stepRemainder = New OQDouble(((Me.SuggestedValue * 1000) - (Me.LowerBound * 1000)) Mod (Me.DiscreteStepSize * 1000))
                If stepRemainder.EQ(0) = True Then Exit Sub
            End If
            ' ErrorProvider keeps one message per control, so this replaces STR_BADSUGG when
            ' the value is both out of range and off-step.
            Me.ErrProvider.SetError(NumericSugg, RM.GetString("STR_BADSUGG2"))
        End If
    End Sub

    Protected Overridable Sub SaveVariable()
        Try
            ' In list mode, only modified fields are written to each variable. Unmodified
            ' fields keep each variable's own value, even though the form showed only the
            ' first variable's values.
            If m_varList Is Nothing = True Then
                FillVariable(m_var)
            Else
                'Editing a list of variables...save any changes to each variable
                Dim var As DecisionVariable
                For Each var In m_varList
                    FillVariable(var)
                Next
            End If
        Catch ex As Exception
            ' In list mode, variables processed before a failure keep their new values.
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Sub FillVariable(ByVal var As DecisionVariable)
        'Reads values from the form and updates the referenced variable.
        ' Only the fields that were modified are written to the variable.
        Dim ItemChanged As Boolean = False
        Try
            ' Valid reflects the form values as a whole, not just the fields written below.
            ' FormHasErrors may also move focus to the first control with an error.
            var.Valid = Me.FormHasErrors() = False
            If Me.DescriptionModified = True Then
                var.Description = Me.Description
                ItemChanged = True
            End If
            If Me.TypeModified = True Then
                var.Type = Me.Type
                ItemChanged = True
            End If
            If Me.LowerBoundModified = True Then
                var.LowerBound = Me.LowerBound
                ItemChanged = True
            End If
            If Me.SuggestedValueModified = True Then
                var.SuggestedValue = Me.SuggestedValue
                ItemChanged = True
            End If
            If Me.UpperBoundModified = True Then
                var.UpperBound = Me.UpperBound
                ItemChanged = True
            End If
            If Me.DiscreteSetpSizeModified = True Then
                var.DiscreteStepSize = Me.DiscreteStepSize
                ItemChanged = True
            End If
            'Assumes that if certain values are changed, then it is OK to include the variable.
            'Otherwise, it is up to the user to include the variable because they want it to 
            '   take on a constant value.
            var.Included = var.Included Or (ItemChanged And var.AllowInclude)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub NumericLowBound_Leave1(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericLowBound.Leave
        CheckBounds()
    End Sub

    Private Sub NumericHighBound_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericHighBound.Leave
        CheckBounds()
    End Sub

    Private Sub NumericSugg_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericSugg.Leave
        CheckBounds()
    End Sub
    Private Sub NumericStep_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericStep.Leave
        CheckBounds()
    End Sub

    Private Sub Radio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContinuousRadio.CheckedChanged, DiscreteRadio.CheckedChanged, IntegerRadio.CheckedChanged, BinaryRadio.CheckedChanged, PermutationRadio.CheckedChanged, DesignRadio.CheckedChanged
        ' CheckedChanged fires for both the radio being cleared and the one being set, so this
        ' runs twice per switch. The order matters: values are reformatted, then bounds are
        ' forced by type, and only then validated.
        TypeModified = True
        AddToUndoStack()
        SetDataTypes()
        EnableControls()
        CheckBounds()
        ' This runs after CheckBounds, so the forced value 1 is not rechecked; it lies within
        ' the forced 0 to 1 bounds.
        If BinaryRadio.Checked = True Then
            'Suggested value must be 1 for binary variables
            CType(NumericSugg, C1TextBox).Value = 1.0#
        End If
    End Sub

    Private Sub EnableControls()
        Dim RM As System.Resources.ResourceManager = New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        Try
            CType(NumericSugg, C1TextBox).Enabled = True
            If Me.ContinuousRadio.Checked = True Then
                CType(NumericLowBound, C1TextBox).Enabled = True
                LBoundLbl.Enabled = True
                CType(NumericHighBound, C1TextBox).Enabled = True
                UBoundLbl.Enabled = True
                NumericStep.Visible = False
                StepSizeLbl.Visible = False
            ElseIf Me.DiscreteRadio.Checked = True Then
                CType(NumericLowBound, C1TextBox).Enabled = True
                LBoundLbl.Enabled = True
                CType(NumericHighBound, C1TextBox).Enabled = True
                UBoundLbl.Enabled = True
                NumericStep.Visible = True
                CType(NumericStep, C1TextBox).Enabled = True
                StepSizeLbl.Visible = True
                StepSizeLbl.Enabled = True
                ' A zero step would make the Mod in CheckBounds divide by zero, so switching
                ' to Discrete turns a zero step into 1.
                If CType(NumericStep, C1TextBox).Value = 0 Then
                    CType(NumericStep, C1TextBox).Value = 1
                End If
            ElseIf Me.DesignRadio.Checked = True Then
                CType(NumericLowBound, C1TextBox).Enabled = True
                LBoundLbl.Enabled = True
                CType(NumericHighBound, C1TextBox).Enabled = True
                UBoundLbl.Enabled = True
                NumericStep.Visible = False
                StepSizeLbl.Visible = False
            ElseIf Me.IntegerRadio.Checked = True Then
                CType(NumericLowBound, C1TextBox).Enabled = True
                LBoundLbl.Enabled = True
                CType(NumericHighBound, C1TextBox).Enabled = True
                UBoundLbl.Enabled = True
                NumericStep.Visible = True
                CType(NumericStep, C1TextBox).Enabled = False
                ' Integer variables always use a step of 1.
                CType(NumericStep, C1TextBox).Value = 1.0#
                StepSizeLbl.Visible = True
                StepSizeLbl.Enabled = False
            ElseIf Me.BinaryRadio.Checked = True Then
                CType(NumericLowBound, C1TextBox).Enabled = False
                ' Binary and Permutation always get bounds fixed at 0 and 1, and the user
                ' cannot edit them.
                CType(NumericLowBound, C1TextBox).Value = 0
                LBoundLbl.Enabled = False
                CType(NumericHighBound, C1TextBox).Enabled = False
                CType(NumericHighBound, C1TextBox).Value = 1
                UBoundLbl.Enabled = False
                NumericStep.Visible = False
                StepSizeLbl.Visible = False
            ElseIf Me.PermutationRadio.Checked = True Then
                CType(NumericLowBound, C1TextBox).Enabled = False
                CType(NumericLowBound, C1TextBox).Value = 0
                LBoundLbl.Enabled = False
                CType(NumericHighBound, C1TextBox).Enabled = False
                CType(NumericHighBound, C1TextBox).Value = 1
                UBoundLbl.Enabled = False
                NumericStep.Visible = False
                StepSizeLbl.Visible = False
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
        Me.Refresh()
    End Sub

    Private Sub SetDataTypes()
        Try
            If Me.ContinuousRadio.Checked = True OrElse DiscreteRadio.Checked = True Then
                CType(NumericLowBound, C1TextBox).Value = LowerBound
                NumericLowBound.DataType = GetType(Decimal)
                NumericLowBound.FormatType = FormatTypeEnum.DefaultFormat

                CType(NumericSugg, C1TextBox).Value = Me.SuggestedValue
                NumericSugg.DataType = GetType(Decimal)
                NumericSugg.FormatType = FormatTypeEnum.DefaultFormat

                CType(NumericHighBound, C1TextBox).Value = UpperBound
                NumericHighBound.DataType = GetType(Decimal)
                NumericHighBound.FormatType = FormatTypeEnum.DefaultFormat
            Else
                ' Every type other than Continuous and Discrete is shown as an integer. CInt
                ' rounds halves to even, so a bound of 2.5 shows as 2 and 3.5 as 4.
                CType(NumericLowBound, C1TextBox).Value = IntegerLowerBound
                NumericLowBound.DataType = GetType(Integer)
                NumericLowBound.FormatType = CType(10, FormatTypeEnum)

                CType(NumericSugg, C1TextBox).Value = IntegerSuggestedValue
                NumericSugg.DataType = GetType(Integer)
                NumericSugg.FormatType = CType(10, FormatTypeEnum)

                CType(NumericHighBound, C1TextBox).Value = IntegerUpperBound
                NumericHighBound.DataType = GetType(Integer)
                NumericHighBound.FormatType = CType(10, FormatTypeEnum)
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
    End Sub

    Private Sub VariableForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
        ' MdiParent must be an ExplorerForm. Without an MDI parent, the next line throws a
        ' NullReferenceException.
        Dim parent As ExplorerForm = Me.MdiParent
        Me.ResizeForm(parent.ChildSize)
    End Sub

    Protected Overridable Sub InitForm()
    End Sub

    Private Sub MyTextChangedEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles DescrText.TextChanged, NumericLowBound.TextChanged, NumericSugg.TextChanged, NumericHighBound.TextChanged, NumericStep.TextChanged
        AddToUndoStack()
    End Sub

    Protected Sub AddToUndoStack()
        Try
            If m_ignoreTextChangeEvent = False Then
                BtnOK.Enabled = True
                Dim parent As ExplorerForm
                parent = MdiParent
                If m_varList Is Nothing = True Then
                    ' In list mode the whole collection is pushed as a single undo entry.
                    parent.UpdateUndoStack(m_var, UndoObject.UndoActionType.UNDOMODIFY)
                Else
                    parent.UpdateUndoStack(m_varList, UndoObject.UndoActionType.UNDOMODIFY)
                End If
                ' After the first recorded change the flag stays set, so later edits push no
                ' further undo entries and only the first change is captured. The flag is
                ' cleared again only when EditVariable or EditVariableList finishes loading.
                m_ignoreTextChangeEvent = True 'Setting this to true because we occasionall want to set text programatically
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        SaveVariable()
        ' Disabling OK clears the dirty state so SaveEditorChanges will not prompt again.
        BtnOK.Enabled = False
        Dim explorerForm As ExplorerForm = MdiParent
        explorerForm.EndEdit()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        BtnOK.Enabled = False
        Dim explorerForm As ExplorerForm = MdiParent
        explorerForm.EndEdit()
    End Sub

    Public Function SaveEditorChanges() As DialogResult
        Try
            ' An enabled OK button is the dirty flag; without changes the user is not
            ' prompted. If an exception is caught, the function falls through and returns
            ' DialogResult.None.
            If BtnOK.Enabled = False Then Return DialogResult.No
            Dim RM As System.Resources.ResourceManager = New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim msg As DialogResult = MessageBox.Show(RM.GetString("STR_CONFIRMSAVE"), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If msg = DialogResult.Yes Then SaveVariable()
            Return msg
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Function

End Class
