' Edits an optimization run's options object through an MDI child form. On load it copies the
' object's stop rules, tolerance, log file and replication settings into the controls, sets
' localized labels from a resource table, and sizes itself to the parent's child size.
' CheckOptions runs when the replication or log-file boxes are left and on each activation,
' marking problems with the error provider and setting the object's Valid flag. Optimize writes
' the controls back into the same object, disables the inputs and asks the parent explorer form to
' run the optimization. OptOptions must be assigned before the form loads, because loading reads
' the object at once.
Option Strict On
Imports QualaVan.OptQuestNETApp.UserResources.LocDisplay
Imports System
Imports System.Resources
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.IO
Imports OQBase 
Imports OQCommon 
Imports OQSolver 


Partial Public Class OptionsForm

    ''' <summary>
    ''' Held by reference and changed in place, so the caller sees both the saved values and the
    ''' Valid flag.
    ''' </summary>
    Private _options As Options

    ''' <summary>
    ''' The parent must be an ExplorerForm, because load, activation and Optimize all cast MdiParent
    ''' to that type.
    ''' </summary>
    Public Sub New(ByVal parent As QualaVan.OptQuestNETApp.ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MdiParent = parent
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Base name of the string resources for the labels; it is overridable so a derived form can
    ''' use its own table.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.OptionsFormStrings"
        End Get
    End Property

    ''' <summary>
    ''' CInt rounds the box's decimal to the nearest even integer on a tie, so 2.5 gives 2. Setting
    ''' a number outside the box's limits throws.
    ''' </summary>
    Public Property Iterations() As Integer
        Get
            Iterations = CInt(NumIterations.Value)
        End Get

        Set(ByVal Value As Integer)
            NumIterations.Value = CDec(Value)
        End Set
    End Property

    Public Property OptOptions() As Options
        Get
            OptOptions = _options
        End Get

        Set(ByVal Value As Options)
            _options = Value
        End Set
    End Property

    ''' <summary>
    ''' EditOptions runs first so the controls hold the stored values; InitForm then replaces only
    ''' label texts, and the size comes from the parent last.
    ''' </summary>
    Private Sub OptionsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EditOptions()
        InitForm()
        ResizeForm(CType(MdiParent, ExplorerForm).ChildSize)
    End Sub

    ''' <summary>
    ''' GetString gives Nothing for a key that is not in the table. A missing resource table throws
    ''' and is shown instead.
    ''' </summary>
    Protected Overridable Sub InitForm()
        Try
            Dim myResourceManager As New ResourceManager(MyStrings, Me.GetType.Assembly)
            ChkNumIterations.Text = myResourceManager.GetString("STR_NUMITERATIONS")
            GroupPrecision.Text = myResourceManager.GetString("STR_REPSPERITERATION")
            RadioFixedReps.Text = myResourceManager.GetString("STR_FIXEDREPLICATIONS")
            RadioVaryReps.Text = myResourceManager.GetString("STR_VARYREPLICATIONS")
            LblMinReps.Text = myResourceManager.GetString("STR_MINREPLICATIONS")
            LblMaxReps.Text = myResourceManager.GetString("STR_MAXREPLICATIONS")
        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try
    End Sub

    Public Sub ResizeForm(ByVal size As System.Drawing.Size)
        Me.Size = size
    End Sub

    ''' <summary>
    ''' A stored number outside a box's limits throws, and the catch skips every later assignment,
    ''' so those controls keep their previous values.
    ''' </summary>
    Protected Sub EditOptions()
        Try
            ChkAutomaticStop.Checked = _options.AutoStop
            ChkManualStop.Checked = _options.ManualStop
            ChkNumIterations.Checked = _options.IterationCountStop
            NumIterations.Value = _options.NumIterations
            ' This is set directly because CheckedChanged does not fire when the check state is
            ' already the stored one.
            NumIterations.Enabled = ChkNumIterations.Checked

            ChkSuggestedSols.Checked = _options.RunSuggestedSolutions

            NumTolerance.Value = _options.Tolerance

            TextSolutionsFile.Text = _options.SolutionLogFilePath
            ' Only the selected mode's boxes are filled; the other mode's boxes keep whatever they
            ' held.
            If _options.ErrorControl = Options.ErrorControlType.VARYREPLICATIONS Then
                RadioVaryReps.Checked = True
                NumMinReps.Value = _options.NumMinimumReplications
                NumMaxReps.Value = _options.NumMaximumReplications
                ' The options hold a fraction while the box shows a percentage, so 0.05 is shown
                ' as 5.
                NumCIPct.Value = CDec(_options.ConfidenctErrorPct * 100.0)
            Else
                RadioFixedReps.Checked = True
                NumFixedReps.Value = _options.NumFixedReplications
            End If

        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try
    End Sub

    ''' <summary>
    ''' The number that a box shows, kept within its limits. Under Mono a NumericUpDown can miss
    ''' the first key typed after its value was set, so that its Value keeps the old number while
    ''' the box shows the new one; the text is read here as .NET's Value reads it.
    ''' </summary>
    Friend Shared Function TypedValue(ByVal box As NumericUpDown) As Decimal
        Dim typed As Decimal
        ' Unparsable text leaves Value as it was. Parsed text is clamped, so with limits 1 to 100
        ' a typed 250 becomes 100.
        If Decimal.TryParse(box.Text, typed) Then box.Value = Math.Min(Math.Max(typed, box.Minimum), box.Maximum)
        Return box.Value
    End Function

    Protected Sub CheckOptions()
        Try
            Dim myResourceManager As New ResourceManager(MyStrings, Me.GetType.Assembly)
            ' Typed text is pulled into each Value first, so the comparisons below use what the
            ' user sees.
            For Each box As NumericUpDown In New NumericUpDown() {NumIterations, NumFixedReps, NumMinReps, NumMaxReps, NumCIPct}
                TypedValue(box)
            Next
            ' All three marks are cleared before checking again, so a problem already put right no
            ' longer shows.
            ErrProvider.SetError(ChkManualStop, "") ' reset the error message
            ErrProvider.SetError(NumMaxReps, "") ' reset the error message
            ErrProvider.SetError(LblLogFile, "") ' reset the error message

            ' Make sure the options are valid
            _options.Valid = True
            ' At least one way to end the run must be chosen. Running only suggested solutions
            ' counts as one, since it disables the other three.
            If Not ChkNumIterations.Checked AndAlso Not ChkAutomaticStop.Checked AndAlso Not ChkManualStop.Checked AndAlso Not ChkSuggestedSols.Checked Then
                ErrProvider.SetError(ChkManualStop, myResourceManager.GetString("STR_STOPERROR"))
                _options.Valid = False
            End If


            ' This is checked only in varying mode. Equal bounds also fail, for example 5 and 5.
            If RadioVaryReps.Checked AndAlso NumMinReps.Value >= NumMaxReps.Value Then
                ErrProvider.SetError(NumMaxReps, myResourceManager.GetString("STR_MAXREPSERROR"))
                _options.Valid = False
            End If


            ' A bare file name with no folder part fails the Directory.Exists test. A path with
            ' invalid characters throws and is reported by the catch.
            If TextSolutionsFile.Text = "" OrElse Not Directory.Exists(Path.GetDirectoryName(TextSolutionsFile.Text)) Then
                ErrProvider.SetError(LblLogFile, myResourceManager.GetString("STR_DIRERROR"))
                _options.Valid = False
            End If
        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try
    End Sub

    ''' <summary>
    ''' CheckOptions only sets Valid; every value below is stored even when Valid ends up False.
    ''' </summary>
    Public Overridable Sub SaveOptions()
        If _options Is Nothing Then Exit Sub
        CheckOptions()
        _options.NumIterations = Iterations

        _options.IterationCountStop = ChkNumIterations.Checked

        _options.ManualStop = ChkManualStop.Checked

        _options.AutoStop = ChkAutomaticStop.Checked

        _options.RunSuggestedSolutions = ChkSuggestedSols.Checked

        _options.Tolerance = CDbl(NumTolerance.Value)

        _options.SolutionLogFilePath = TextSolutionsFile.Text

        ' With no error control, the mode is set to NONE and the fixed count is still stored.
        If Not SimulationIF.SupportsErrorControl Then
            _options.ErrorControl = Options.ErrorControlType.NONE
            _options.NumFixedReplications = CInt(NumFixedReps.Value)

        ElseIf RadioVaryReps.Checked Then
            _options.ErrorControl = Options.ErrorControlType.VARYREPLICATIONS
            _options.NumMinimumReplications = CInt(NumMinReps.Value)
            _options.NumMaximumReplications = CInt(NumMaxReps.Value)
            ' Turns the percentage back into a fraction, so 5 becomes 0.05.
            _options.ConfidenctErrorPct = CDbl(NumCIPct.Value / 100D)

        Else
            _options.ErrorControl = Options.ErrorControlType.FIXEDREPLICATIONS
            _options.NumFixedReplications = CInt(NumFixedReps.Value)
        End If
    End Sub

    ''' <summary>
    ''' Both radios share this handler, so it runs for the one that was cleared and for the one that
    ''' was checked.
    ''' </summary>
    Private Sub Replications_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioFixedReps.CheckedChanged, RadioVaryReps.CheckedChanged
        NumFixedReps.Enabled = RadioFixedReps.Checked
        NumMinReps.Enabled = RadioVaryReps.Checked
        NumMaxReps.Enabled = RadioVaryReps.Checked
        NumCIPct.Enabled = RadioVaryReps.Checked
    End Sub

    Private Sub ChkNumIterations_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkNumIterations.CheckedChanged
        NumIterations.Enabled = ChkNumIterations.Checked
        If ChkNumIterations.Checked Then
            ErrProvider.SetError(ChkManualStop, "")
        End If
    End Sub

    ''' <summary>
    ''' The dialog starts from the current text. A chosen file clears the folder error at once,
    ''' without waiting for CheckOptions.
    ''' </summary>
    Private Sub BtnBrowse_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowse.Click
        Dim saveDialog As New SaveFileDialog
        saveDialog.Filter = "log files (*.log)|*.log|All files (*.*)|*.*"
        saveDialog.FileName = TextSolutionsFile.Text

        Try
            saveDialog.InitialDirectory = TextSolutionsFile.Text
            If saveDialog.ShowDialog() = DialogResult.OK Then
                TextSolutionsFile.Text = saveDialog.FileName
                ErrProvider.SetError(LblLogFile, "")
            End If
        Catch e1 As Exception
            OptQuestEx.ShowException(e1)
        End Try
    End Sub

    ''' <summary>
    ''' Finally re-enables the inputs even when saving or the run throws; they stay disabled until
    ''' RunOptimization returns.
    ''' </summary>
    Private Sub BtnOptimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOptimize.Click
        Try
            SaveOptions()
            EnableControls(False)
            CType(MdiParent, ExplorerForm).RunOptimization()
        Catch exp As Exception
            OptQuestEx.ShowException(exp)
        Finally
            EnableControls(True)
        End Try
    End Sub

    Private Sub EnableControls(ByVal enable As Boolean)
        GroupStopOpts.Enabled = enable
        GroupTolerance.Enabled = enable
        GroupPrecision.Enabled = enable
        TextSolutionsFile.Enabled = enable
        BtnBrowse.Enabled = enable
        BtnOptimize.Enabled = enable
    End Sub

    ''' <summary>
    ''' Leaving either replication bound checks everything again, so the minimum and maximum rule is
    ''' flagged as soon as focus moves.
    ''' </summary>
    Private Sub NumMinReps_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumMinReps.Leave
        CheckOptions()
    End Sub

    Private Sub NumMaxReps_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumMaxReps.Leave
        CheckOptions()
    End Sub

    Private Sub TextSolutionsFile_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextSolutionsFile.Leave
        CheckOptions()
    End Sub

    ''' <summary>
    ''' Suggested solutions take the place of the stop rules, so those boxes are locked while it is
    ''' checked. The iterations box needs its check box both enabled and checked.
    ''' </summary>
    Private Sub ChkSuggestedSols_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSuggestedSols.CheckedChanged

        ChkAutomaticStop.Enabled = Not ChkSuggestedSols.Checked
        ChkManualStop.Enabled = Not ChkSuggestedSols.Checked
        ChkNumIterations.Enabled = Not ChkSuggestedSols.Checked
        NumIterations.Enabled = ChkNumIterations.Enabled AndAlso ChkNumIterations.Checked

        If ChkSuggestedSols.Checked Then
            ErrProvider.SetError(ChkManualStop, "")
        End If
    End Sub

    ''' <summary>
    ''' Runs on each activation, so the checkbox follows the problem's current count of user
    ''' solutions. With none, unchecking it fires its handler and re-enables the stop rules.
    ''' </summary>
    Private Sub OptionsForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Dim explorer As ExplorerForm = CType(MdiParent, ExplorerForm)
        Dim userSolutionCount As Integer = explorer.OptProblem.NumUserSolutions
        If userSolutionCount = 0 Then
            ChkSuggestedSols.Checked = False
            ChkSuggestedSols.Enabled = False
        Else
            ChkSuggestedSols.Enabled = True
            ' This text is not taken from the resource table; a count of 3 shows as "(3)" at its
            ' end.
            ChkSuggestedSols.Text = "Run only suggested solutions (" & userSolutionCount.ToString & ")"
        End If
        CheckOptions()
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Choosing any stop rule clears the stop error. Unchecking does not bring it back until
    ''' CheckOptions runs.
    ''' </summary>
    Private Sub ChkAutomaticStop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkAutomaticStop.CheckedChanged
        If ChkAutomaticStop.Checked Then
            ErrProvider.SetError(ChkManualStop, "")
        End If
    End Sub

    ''' <summary>
    ''' Clears the stop error in the same way when manual stopping is chosen.
    ''' </summary>
    Private Sub ChkManualStop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkManualStop.CheckedChanged
        If ChkManualStop.Checked Then
            ErrProvider.SetError(ChkManualStop, "")
        End If
    End Sub
End Class
