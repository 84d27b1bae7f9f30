''' <summary>
''' Dialog for picking one element of a one- or two-dimensional simulation array, either for a
''' decision variable or for an output variable. The constructor stores the argument in one of two
''' fields and leaves the other Nothing. Load fills the title, prompt, name and index boxes from
''' that object and saves its limits in each box's Tag. OK checks the typed indexes against those
''' limits before closing. The caller then reads Dimension1 and Dimension2, with -1 meaning there is
''' no second dimension.
''' </summary>
Public Class ArenaSelectArrayElementForm

    Public Sub New(ByVal obj As Object)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If TypeOf obj Is DecisionVariable Then
            ' Exactly one of the two fields is set; Load and Dimension2 pick their branch by
            ' testing _var alone, so anything that is not a DecisionVariable, Nothing included,
            ' goes to _outvar.
            Me._var = obj
            Me._outvar = Nothing
        Else
            Me._var = Nothing
            Me._outvar = obj
        End If

    End Sub

    Protected ReadOnly Property MyStrings() As String
        Get
            ' Base name of the string resources that both Load and the OK handler open with a
            ' ResourceManager.
            Return "QualaVan.OptQuestNETApp.ArenaSelectArrayElementFormStrings"
        End Get
    End Property

    Private Sub ArenaSelectArrayElementForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim resourceManager As New System.Resources.ResourceManager(Me.MyStrings, Me.GetType().Assembly)

        Try
            If Me._var IsNot Nothing Then
                Me.Text = resourceManager.GetString("STR_CONTROLTITLE")
                Me.LblPrompt.Text = resourceManager.GetString("STR_SPECIFYCONTROL")
                Me.LblName.Text = Me._var.Name
                ' Minimum and Maximum are set before Value, because a NumericUpDown throws when
                ' Value falls outside its current range.
                Me.NumDim1.Minimum = Me._var.SimulationVar.Dim1LowerLimit
                Me.NumDim1.Maximum = Me._var.SimulationVar.Dim1UpperLimit
                ' When the whole array is selected the box starts at 1; otherwise it shows the
                ' stored element index.
                If Me._var.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY Then
                    Me.NumDim1.Value = 1
                Else
                    Me.NumDim1.Value = Me._var.SimulationVar.Dim1
                End If
                ' A one-dimensional array hides the second box, so OK skips its check and
                ' Dimension2 returns -1.
                If Me._var.SimulationVar.NumDimensions = 1 Then
                    LblDim2.Visible = False
                    NumDim2.Visible = False
                Else
                    Me.NumDim2.Minimum = Me._var.SimulationVar.Dim2LowerLimit
                    Me.NumDim2.Maximum = Me._var.SimulationVar.Dim2UpperLimit
                    If Me._var.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY Then
                        Me.NumDim2.Value = 1
                    Else
                        Me.NumDim2.Value = Me._var.SimulationVar.Dim2
                    End If
                End If
            Else
                Me.Text = resourceManager.GetString("STR_RESPONSETITLE")
                Me.LblPrompt.Text = resourceManager.GetString("STR_SPECIFYRESPONSE")
                Me.LblName.Text = Me._outvar.Name
                Me.NumDim1.Minimum = Me._outvar.SimulationOutput.Dim1LowerLimit
                Me.NumDim1.Maximum = Me._outvar.SimulationOutput.Dim1UpperLimit
                If Me._outvar.SimulationOutput.ArrayType = SimulationOutput.ArenaOutElementType.ARRAY Then
                    Me.NumDim1.Value = 1
                Else
                    Me.NumDim1.Value = Me._outvar.SimulationOutput.Dim1
                End If
                If Me._outvar.SimulationOutput.NumDimensions = 1 Then
                    Me.LblDim2.Visible = False
                    Me.NumDim2.Visible = False
                Else
                    Me.NumDim2.Minimum = Me._outvar.SimulationOutput.Dim2LowerLimit
                    Me.NumDim2.Maximum = Me._outvar.SimulationOutput.Dim2UpperLimit
                    If Me._outvar.SimulationOutput.ArrayType = SimulationOutput.ArenaOutElementType.ARRAY Then
                        Me.NumDim2.Value = 1
                    Else
                        Me.NumDim2.Value = Me._outvar.SimulationOutput.Dim2
                    End If
                End If
            End If
            ' The boxes take any index, and OK checks it against the array's limits kept in Tag: a
            ' box held to them would turn a typed index outside them into the nearest limit unseen.
            For Each box As NumericUpDown In New NumericUpDown() {NumDim1, NumDim2}
                ' Tag(0) holds the array's lower limit and Tag(1) its upper limit, both as
                ' Decimal, for the OK handler to compare against.
                box.Tag = New Decimal() {box.Minimum, box.Maximum}
                ' Widening the range after Value is set leaves the shown value unchanged.
                box.Minimum = 0
                box.Maximum = Integer.MaxValue
            Next
        Catch ex As System.Exception
            ' If loading fails, the error is reported and the form still opens with whatever
            ' fields were filled before the failure.
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private _var As DecisionVariable
    Private _outvar As OutputVariable

    Public Property Dimension1() As Integer
        Get
            Return CType(OptionsForm.TypedValue(NumDim1), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me.NumDim1.Value = Value
        End Set
    End Property

    Public Property Dimension2() As Integer
        Get
            ' A one-dimensional array yields -1 whatever the hidden second box holds.
            If Me._var Is Nothing Then
                If Me._outvar.SimulationOutput.NumDimensions = 1 Then Return -1
            Else
                If Me._var.SimulationVar.NumDimensions = 1 Then Return -1
            End If
            Return CType(OptionsForm.TypedValue(Me.NumDim2), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me.NumDim2.Value = Value
        End Set
    End Property

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Dim resourceManager As New System.Resources.ResourceManager(Me.MyStrings, Me.GetType().Assembly)

        Try
            ' The typed text is parsed, not Value, so out-of-range input is caught here. With
            ' limits 1 to 10, typing 12 gives 12 > Tag(1) = 10, shows the row error and returns
            ' with the dialog still open. Empty text makes Parse throw, and the Catch below
            ' reports it.
            Dim dimIndex As Integer = Integer.Parse(Me.NumDim1.Text)
            If dimIndex > NumDim1.Tag(1) OrElse dimIndex < NumDim1.Tag(0) Then
                MessageBox.Show(resourceManager.GetString("STR_ROWERR"), resourceManager.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Visible is false only when Load found a one-dimensional array.
            If Me.NumDim2.Visible Then
                dimIndex = Integer.Parse(Me.NumDim2.Text)
                If dimIndex > NumDim2.Tag(1) OrElse dimIndex < NumDim2.Tag(0) Then
                    MessageBox.Show(resourceManager.GetString("STR_COLERR"), resourceManager.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            End If

            ' Hide keeps the form alive so the caller can still read Dimension1 and Dimension2.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()

        Catch ex As System.Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub NumDim1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumDim1.KeyPress
        ' Only digit characters reach the box, so minus signs and decimal points cannot be typed.
        If Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub NumDim2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumDim2.KeyPress
        If Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

End Class
