' Editing form for one decision variable, shown as an MDI child of an ExplorerForm. The type radio
' buttons are mapped to and from DecisionVariable.VariableType, and each numeric edit control is
' exposed as a Double property, plus an Integer form for the bounds and suggested value. Each
' *Modified property parses its control's current text and compares it exactly with an m_orig*
' field. Those fields stay zero until assigned, so the checks only mean something after the
' originals have been recorded.
Option Explicit On
Option Strict On

Imports QualaVan.OptQuestNET
Imports QualaVan.Util

Partial Public Class VariableForm
    Inherits System.Windows.Forms.Form

#Region " Variables and properties "

    ''' <summary>
    ''' Starts as Nothing in the constructor, as does m_varList.
    ''' </summary>
    Protected m_var As DecisionVariable
    Protected m_typeModified As Boolean
    ''' <summary>
    ''' Baselines read only by the matching *Modified properties. Each is compared with exact Double
    ''' equality.
    ''' </summary>
    Protected m_origLowBound As Double
    Protected m_origUpperBound As Double
    Protected m_origSuggValue As Double
    Protected m_origStep As Double
    Protected m_varList As DecisionVariableCollection
    ''' <summary>
    ''' Starts True, before any text change has happened.
    ''' </summary>
    Protected m_ignoreTextChangeEvent As Boolean = True

    ''' <summary>
    ''' Overridable, so a derived form can return a different strings name than this fixed one.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.DecisionVariableStrings"
        End Get
    End Property

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Only the designer-built controls and the MDI parent are set here. No variable data is
    ''' loaded, so the value properties show whatever the designer gave the controls.
    ''' </summary>
    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MdiParent = parent 'This is a MDI child
        m_var = Nothing
        m_varList = Nothing
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose. The base call always runs, so the
        ' form's own cleanup happens in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents NameLbl As System.Windows.Forms.Label
    Friend WithEvents DescrLbl As System.Windows.Forms.Label
    Friend WithEvents DescrText As System.Windows.Forms.TextBox
    Friend WithEvents TypeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ContinuousRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DiscreteRadio As System.Windows.Forms.RadioButton
    Friend WithEvents IntegerRadio As System.Windows.Forms.RadioButton
    Friend WithEvents BinaryRadio As System.Windows.Forms.RadioButton
    Friend WithEvents PermutationRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ValueGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LBoundLbl As System.Windows.Forms.Label
    Friend WithEvents UBoundLbl As System.Windows.Forms.Label
    Friend WithEvents ErrProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents StepSizeLbl As System.Windows.Forms.Label
    Friend WithEvents SuggLbl As System.Windows.Forms.Label
    Friend WithEvents NumericLowBound As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents NumericSugg As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents NumericHighBound As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents NumericStep As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents DesignRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NameListText As System.Windows.Forms.TextBox
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
#End Region

    ''' <summary>
    ''' Reads and writes the text box directly, with no trimming or validation.
    ''' </summary>
    Public Property VarName() As String
        Get
            Return NameListText.Text
        End Get
        Set(ByVal Value As String)
            NameListText.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Only DescrText's own flag is used, and the Description setter clears it. A value loaded from
    ''' code therefore does not count as a change.
    ''' </summary>
    Protected ReadOnly Property DescriptionModified() As Boolean
        Get
            Return DescrText.Modified
        End Get
    End Property

    Protected Property Description() As String
        Get
            Return DescrText.Text
        End Get
        Set(ByVal Value As String)
            DescrText.Text = Value
            DescrText.Modified = False ' Mono keeps the flag when Text is set from code; .NET clears it
        End Set
    End Property

    Private Property TypeModified() As Boolean
        Get
            Return m_typeModified
        End Get
        Set(ByVal Value As Boolean)
            m_typeModified = Value
        End Set
    End Property

    ''' <summary>
    ''' If no radio is checked, the getter falls back to VARCONTINUOUS. The setter leaves every
    ''' radio untouched for a value not listed in its Select Case.
    ''' </summary>
    Private Property Type() As DecisionVariable.VariableType
        Get
            If ContinuousRadio.Checked Then
                Return DecisionVariable.VariableType.VARCONTINUOUS
            ElseIf DiscreteRadio.Checked Then
                Return DecisionVariable.VariableType.VARDISCRETE
            ElseIf DesignRadio.Checked Then
                Return DecisionVariable.VariableType.VARDESIGN
            ElseIf IntegerRadio.Checked Then
                Return DecisionVariable.VariableType.VARINTEGER
            ElseIf BinaryRadio.Checked Then
                Return DecisionVariable.VariableType.VARBINARY
            ElseIf PermutationRadio.Checked Then
                Return DecisionVariable.VariableType.VARPERMUTATION
            Else
                Return DecisionVariable.VariableType.VARCONTINUOUS
            End If
        End Get
        Set(ByVal Value As DecisionVariable.VariableType)
            Select Case Value
                Case DecisionVariable.VariableType.VARCONTINUOUS
                    ContinuousRadio.Checked = True
                Case DecisionVariable.VariableType.VARDISCRETE
                    DiscreteRadio.Checked = True
                Case DecisionVariable.VariableType.VARDESIGN
                    DesignRadio.Checked = True
                Case DecisionVariable.VariableType.VARINTEGER
                    IntegerRadio.Checked = True
                Case DecisionVariable.VariableType.VARBINARY
                    BinaryRadio.Checked = True
                Case DecisionVariable.VariableType.VARPERMUTATION
                    PermutationRadio.Checked = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Parses the raw Text, not the control's Value, so this does not commit typed text.
    ''' Double.Parse uses the current culture and throws FormatException on empty or non-numeric
    ''' text. Because the comparison is exact, text "1.50" against an original 1.5 reports no
    ''' change.
    ''' </summary>
    Private ReadOnly Property LowerBoundModified() As Boolean
        Get
            Dim newBound As Double = Double.Parse(NumericLowBound.Text)
            If newBound = m_origLowBound Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private Property LowerBound() As Double
        Get
            ' Commits the typed text into Value before it is read. Without this, a number still
            ' being edited would be missed and the last committed value returned.
            DirectCast(NumericLowBound, C1.Win.C1Input.C1TextBox).UpdateValueWithCurrentText()
            Return CDbl(CType(NumericLowBound, C1.Win.C1Input.C1TextBox).Value)
        End Get
        Set(ByVal Value As Double)
            CType(NumericLowBound, C1.Win.C1Input.C1TextBox).Value = Value
        End Set
    End Property

    Private ReadOnly Property IntegerLowerBound() As Integer
        Get
            ' Math.Round rounds midpoints to even, so 2.5 gives 2 and 3.5 gives 4. CInt throws
            ' OverflowException beyond the Integer range.
            Return CInt(Math.Round(LowerBound))
        End Get
    End Property

    Private ReadOnly Property SuggestedValueModified() As Boolean
        Get
            ' Same parse-and-compare as LowerBoundModified, against m_origSuggValue, with the same
            ' FormatException on unparsable text.
            Dim newSugg As Double = Double.Parse(NumericSugg.Text)
            If newSugg = m_origSuggValue Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private Property SuggestedValue() As Double
        Get
            ' Commits pending text first, so SuggestedValue and IntegerSuggestedValue see what the
            ' user typed.
            DirectCast(NumericSugg, C1.Win.C1Input.C1TextBox).UpdateValueWithCurrentText()
            Return CDbl(CType(NumericSugg, C1.Win.C1Input.C1TextBox).Value)
        End Get
        Set(ByVal Value As Double)
            CType(NumericSugg, C1.Win.C1Input.C1TextBox).Value = Value
        End Set
    End Property

    Private ReadOnly Property IntegerSuggestedValue() As Integer
        Get
            ' Rounds with midpoints to even, as IntegerLowerBound does, so 4.5 gives 4 and 5.5
            ' gives 6.
            Return CInt(Math.Round(SuggestedValue))
        End Get
    End Property

    Private ReadOnly Property UpperBoundModified() As Boolean
        Get
            ' Parses NumericHighBound's raw text and compares it exactly with m_origUpperBound. It
            ' throws on empty or unparsable text.
            Dim newBound As Double = Double.Parse(NumericHighBound.Text)
            If newBound = m_origUpperBound Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private Property UpperBound() As Double
        Get
            ' Commits the typed text before Value is read, matching the other value getters.
            DirectCast(NumericHighBound, C1.Win.C1Input.C1TextBox).UpdateValueWithCurrentText()
            Return CDbl(CType(NumericHighBound, C1.Win.C1Input.C1TextBox).Value)
        End Get
        Set(ByVal Value As Double)
            CType(NumericHighBound, C1.Win.C1Input.C1TextBox).Value = Value
        End Set
    End Property

    Private ReadOnly Property IntegerUpperBound() As Integer
        Get
            ' Rounds with midpoints to even, then converts. A bound beyond the Integer range
            ' throws OverflowException.
            Return CInt(Math.Round(UpperBound))
        End Get
    End Property

    Private ReadOnly Property DiscreteSetpSizeModified() As Boolean
        Get
            ' Compares NumericStep's parsed text exactly with m_origStep, so 0.10 against 0.1
            ' counts as unchanged.
            Dim newStepSize As Double = Double.Parse(NumericStep.Text)
            If newStepSize = m_origStep Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private Property DiscreteStepSize() As Double
        Get
            ' Commits the current text so a step size still being typed is included.
            DirectCast(NumericStep, C1.Win.C1Input.C1TextBox).UpdateValueWithCurrentText()
            Return CDbl(CType(NumericStep, C1.Win.C1Input.C1TextBox).Value)
        End Get
        Set(ByVal Value As Double)
            ' Sets Value directly. Reading the property back commits whatever text the control
            ' then shows.
            CType(NumericStep, C1.Win.C1Input.C1TextBox).Value = Value
        End Set
    End Property

End Class
