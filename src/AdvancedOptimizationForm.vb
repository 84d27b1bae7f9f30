' A child window of an explorer form that lets the user choose how to refine optimization results:
' no refinement, more replications of top solutions, or a rank-and-select run. On load it disables
' every input and fills defaults from the optimization's completed iterations, maximum
' replications and best objective values. It then sizes itself from the parent's child size.
' Choosing a radio button enables only that mode's inputs and toggles the parent's refine menu and
' toolbar. Running parses the enabled inputs and passes them to the parent, with the form disabled
' during the call.
Option Strict On
Imports com.qualavan.optquest

Public Class AdvancedOptimizationForm
    Protected m_opt As Optimization
    Private _problem As ProblemDefinition
    Protected m_GridData As System.Data.DataTable
    ''' <summary>
    ''' Upper bound for the default number of solutions in both solution-count boxes.
    ''' </summary>
    Const NUMROWS = 25

    ''' <summary>
    ''' The parent becomes MdiParent, which the load, radio and run handlers cast back to
    ''' ExplorerForm.
    ''' </summary>
    Public Sub New(ByVal parent As ExplorerForm, ByVal problem As ProblemDefinition, ByVal opt As Optimization)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MdiParent = CType(parent, Form)
        m_opt = opt
        _problem = problem
    End Sub

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.AdvancedOptimizationFormStrings"
        End Get
    End Property
    Public Overloads Sub ResizeForm(ByVal size As Drawing.Size)
        Me.Size = size
    End Sub

    ''' <summary>
    ''' Overridable setup hook; the base version leaves every mode input and the run button disabled
    ''' until a radio button is chosen, and shows any error instead of throwing.
    ''' </summary>
    Protected Overridable Sub InitForm()
        Try
            Call DisableControls()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    Protected Sub SetDefaults()
        Try
            Dim N As Integer
            Dim iz As Double
            ' Capped at the completed iterations, but kept within each box's Minimum (a box refuses
            ' a value outside its range).
            N = System.Math.Min(NUMROWS, m_opt.GetNumberofCompletedIterations)
            Me.NumRepSolutions.Value = System.Math.Max(N, NumRepSolutions.Minimum)
            ' Index 2 is the third probability entry, so ComboProb needs at least three items.
            ComboProb.SelectedIndex = 2
            Me.NumRSSolCount.Value = System.Math.Max(N, NumRSSolCount.Minimum)
            ' Ten above the optimization's maximum replications, clipped to the box's Maximum,
            ' e.g. 90 gives 100 when the box allows it.
            Me.NumRSReps.Value = System.Math.Min(m_opt.GetMaximumReplications + 10, NumRSReps.Maximum)
            iz = DefaultIndifferenceZone()
            ' Small zones get six decimals so a value such as 0.00001 is not shown as 0.00 under
            ' F2.
            If iz < 1 Then
                Me.IZone.Value = iz.ToString("F6")
            Else
                Me.IZone.Value = iz.ToString("F2")
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Default indifference zone is 10% of the gap between the two best objective values, e.g. 50
    ''' and 48 give 0.2. When they are equal (or there is only one) it falls back to 1% of the best
    ''' value, and when that is not positive, to 0.00001. On an exception it shows the error and
    ''' returns 0.
    ''' </summary>
    Protected Function DefaultIndifferenceZone() As Double
        Try
            Dim best As COptQuestSolution = m_opt.GetNthBestSolution(1)
            Dim sec As COptQuestSolution = m_opt.GetNthBestSolution(2)
            ' With a single solution, comparing best to itself gives a zero gap, which sends the
            ' result to the 1% rule.
            If sec Is Nothing Then sec = best
            Dim bestval, secval, iz As Double
            bestval = best.GetObjectiveValue
            secval = sec.GetObjectiveValue
            iz = System.Math.Abs(bestval - secval) * 0.1
            If (iz > 0) Then Return iz
            ' For example, a best value of 200 gives 2; a zero or negative best value falls
            ' through to 0.00001.
            iz = bestval * 0.01
            If iz > 0 Then Return iz
            Return 0.00001
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Clears every mode input and the run button; the radio handler calls this first and then
    ''' enables only the chosen mode's subset.
    ''' </summary>
    Protected Sub DisableControls()
        NumMaxReps.Enabled = False
        NumRepSolutions.Enabled = False
        NumRSReps.Enabled = False
        NumRSSolCount.Enabled = False
        IZone.Enabled = False
        ComboProb.Enabled = False
        BtnRunAdv.Enabled = False
    End Sub
    Private Sub AdvancedOptimizationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call InitForm()
        Call SetDefaults()
        'set size
        Dim ParForm As ExplorerForm
        ParForm = CType(MdiParent, ExplorerForm)
        Call ResizeForm(ParForm.ChildSize)
    End Sub
    ''' <summary>
    ''' Fires both for the button being unchecked and the one being checked, so it can run twice per
    ''' switch; each run starts from DisableControls and follows the checked state, so the final run
    ''' wins.
    ''' </summary>
    Private Sub Radio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioNone.CheckedChanged, RadioReplications.CheckedChanged, RadioRankSelect.CheckedChanged
        Try
            Dim explorer As ExplorerForm = CType(MdiParent, ExplorerForm)
            If explorer Is Nothing Then Return
            Call DisableControls()
            If RadioNone.Checked Then
                explorer.EnableRefineSolutionsMenuAndToolbar(False)
                Return
            End If
            If RadioReplications.Checked Then
                NumMaxReps.Enabled = True
                NumRepSolutions.Enabled = True
                BtnRunAdv.Enabled = True
                explorer.EnableRefineSolutionsMenuAndToolbar(True)
                Return
            End If
            If RadioRankSelect.Checked Then
                NumRSReps.Enabled = True
                NumRSSolCount.Enabled = True
                IZone.Enabled = True
                ComboProb.Enabled = True
                BtnRunAdv.Enabled = True
                explorer.EnableRefineSolutionsMenuAndToolbar(True)
                Return
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    Private Sub BtnRunAdv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRunAdv.Click
        Call RunAdvanced()
    End Sub
    ''' <summary>
    ''' When neither refinement radio is checked, nothing runs. Finally re-enables the form after a
    ''' run, a parse failure or an exception from the parent.
    ''' </summary>
    Sub RunAdvanced()
        Try
            If RadioReplications.Checked Then
                Me.Enabled = False
                ' CInt on an empty or out-of-range text throws, which the general handler below
                ' shows.
                CType(MdiParent, ExplorerForm).RunMoreReplications(CInt(NumMaxReps.Text), CInt(NumRepSolutions.Text))
            ElseIf RadioRankSelect.Checked Then
                ' No group separator is taken, so a period typed where the decimal mark is a comma
                ' is refused rather than read as a thousands mark.
                Dim iz As Double = Double.Parse(IZone.Text, Globalization.NumberStyles.Float)
                Dim percentText As String
                Dim probability As Double
                ' Keeps the text before "%", e.g. "99.9%" gives 99.9 and then 0.999. Every
                ' ComboProb item must contain "%", and the items are written with a period.
                percentText = ComboProb.Text.Substring(0, ComboProb.Text.IndexOf("%"))
                ' InvariantCulture matches items written with a period, whatever the user's
                ' culture.
                probability = Double.Parse(percentText, Globalization.CultureInfo.InvariantCulture) / 100
                Me.Enabled = False
                CType(MdiParent, ExplorerForm).RunRankAndSelect(iz, probability, CInt(NumRSReps.Text), CInt(NumRSSolCount.Text))
            End If
        Catch oqe As COptQuestException
            OptQuestEx.ShowOQExException(oqe)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        Finally
            Me.Enabled = True
        End Try
    End Sub
    Private Sub NumMaxReps_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumMaxReps.KeyPress
        ' Handled set to True drops the character; only digits and control keys such as backspace
        ' get through.
        If Char.IsDigit(e.KeyChar) = False AndAlso Not Char.IsControl(e.KeyChar) Then : e.Handled = True : End If
    End Sub
    Private Sub NumRepSolutions_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumRepSolutions.KeyPress
        If Char.IsDigit(e.KeyChar) = False AndAlso Not Char.IsControl(e.KeyChar) Then : e.Handled = True : End If
    End Sub
    Private Sub NumRSReps_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumRSReps.KeyPress
        If Char.IsDigit(e.KeyChar) = False AndAlso Not Char.IsControl(e.KeyChar) Then : e.Handled = True : End If
    End Sub
    Private Sub NumRSSolCount_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumRSSolCount.KeyPress
        If Char.IsDigit(e.KeyChar) = False AndAlso Not Char.IsControl(e.KeyChar) Then : e.Handled = True : End If
    End Sub

    Private Sub IZone_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IZone.KeyPress
        ' Both period and comma are let through so a decimal can be typed in either culture;
        ' Double.Parse in RunAdvanced then decides whether the text is valid.
        If Char.IsDigit(e.KeyChar) = False AndAlso Not Char.IsControl(e.KeyChar) Then
            If CStr(e.KeyChar) = "." Then Return
            If CStr(e.KeyChar) = "," Then Return
            e.Handled = True
        End If
    End Sub
End Class
