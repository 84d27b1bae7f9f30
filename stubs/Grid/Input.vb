' A small stand-in for the commercial input controls, written for this project: a TextBox that
' holds a Value of its DataType, with only the members the program uses.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Input

    Public Enum FormatTypeEnum
        DefaultFormat
    End Enum

    Public Enum FormatInfoInheritFlags
        None
    End Enum

    Public Enum ParseInfoInheritFlags
        None
    End Enum

    Public Enum MaskInfoInheritFlags
        None
    End Enum

    Public Enum PreValidationInheritFlags
        None
    End Enum

    Public Enum PostValidationInheritFlags
        None
    End Enum

    Public Enum PreValidationTypeEnum
        None
    End Enum

    Public Enum PostValidationTypeEnum
        None
    End Enum

    Public Enum RegexOptionFlags
        None
    End Enum

    Public Enum NumberStyleFlags
        None
    End Enum

    Public Enum ShowLiteralsEnum
        None
    End Enum

    Public Enum VerticalAlignEnum
        Top
    End Enum

    Public Enum InitialSelectionEnum
        None
    End Enum

    Public Enum DropDownFormAlignmentEnum
        Left
    End Enum

    Public Enum DropDownControlButtonFlags
        None
    End Enum

    Public Enum NumericInputKeyFlags
        None
    End Enum

    ' Designer settings that this stand-in keeps without acting on them.
    Public Class FormatInfo
        Public Property CustomFormat As String
        Public Property FormatType As FormatTypeEnum
        Public Property Inherit As FormatInfoInheritFlags
        Public Property NullText As String
        Public Property TrimEnd As Boolean
        Public Property TrimStart As Boolean
    End Class

    Public Class ParseInfo
        Public Property CaseSensitive As Boolean
        Public Property CustomFormat As String
        Public Property EmptyAsNull As Boolean
        Public Property ErrorMessage As String
        Public Property FormatType As FormatTypeEnum
        Public Property Inherit As ParseInfoInheritFlags
        Public Property NullText As String
        Public Property NumberStyle As NumberStyleFlags
        Public Property TrimEnd As Boolean
        Public Property TrimStart As Boolean
    End Class

    Public Class ErrorInfo
        Public Property BeepOnError As Boolean
        Public Property ErrorMessage As String
        Public Property ErrorMessageCaption As String
        Public Property ShowErrorMessage As Boolean
        Public Property ValueOnError As Object
    End Class

    Public Class MaskInfo
        Public Property AutoTabWhenFilled As Boolean
        Public Property CaseSensitive As Boolean
        Public Property CopyWithLiterals As Boolean
        Public Property EditMask As String
        Public Property EmptyAsNull As Boolean
        Public Property ErrorMessage As String
        Public Property Inherit As MaskInfoInheritFlags
        Public Property PromptChar As Char
        Public Property ShowLiterals As ShowLiteralsEnum
        Public Property StoredEmptyChar As Char
    End Class

    Public Class PostValidation
        Public Property CaseSensitive As Boolean
        Public Property ErrorMessage As String
        Public Property Inherit As PostValidationInheritFlags
        Public Property Validation As PostValidationTypeEnum
        Public Property Values As Array
        Public Property ValuesExcluded As Array
    End Class

    Public Class PreValidation
        Public Property CaseSensitive As Boolean
        Public Property ErrorMessage As String
        Public Property Inherit As PreValidationInheritFlags
        Public Property ItemSeparator As String
        Public Property PatternString As String
        Public Property RegexOptions As RegexOptionFlags
        Public Property TrimEnd As Boolean
        Public Property TrimStart As Boolean
        Public Property Validation As PreValidationTypeEnum
    End Class

    Public Class UIStrings
        Public Property Content As String()
    End Class

    Public Class Calculator
        Public Property AccessibleDescription As String
        Public Property AccessibleName As String
        Public Property BackgroundImage As Image
        Public Property ButtonFlatStyle As FlatStyle
        Public Property DisplayFormat As String
        Public Property Font As Font
        Public Property FormatOnClose As Boolean
        Public Property RightToLeft As RightToLeft
        Public Property StoredFormat As String
        Public ReadOnly Property UIStrings As New UIStrings
    End Class

    ''' <summary>A text box whose Value is its text read as DataType.</summary>
    Public Class C1TextBox
        Inherits TextBox
        Implements ISupportInitialize

        Private m_value As Object
        Private m_type As Type = GetType(String)

        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property EditFormat As New FormatInfo
        Public ReadOnly Property ParseInfo As New ParseInfo
        Public ReadOnly Property ErrorInfo As New ErrorInfo
        Public ReadOnly Property MaskInfo As New MaskInfo
        Public ReadOnly Property PostValidation As New PostValidation
        Public ReadOnly Property PreValidation As New PreValidation
        ' Designer settings that this stand-in keeps without acting on them.
        Public Property FormatType As FormatTypeEnum
        Public Property AcceptsEscape As Boolean
        Public Property CaseSensitive As Boolean
        Public Property CopyWithLiterals As Boolean
        Public Property Culture As Integer
        Public Property CustomFormat As String
        Public Property EditMask As String
        Public Property EmptyAsNull As Boolean
        Public Property InitialSelection As InitialSelectionEnum
        Public Property NullText As String
        Public Property ShowFocusRectangle As Boolean
        Public Property TrimEnd As Boolean
        Public Property TrimStart As Boolean
        Public Property UserCultureOverride As Boolean
        Public Property VerticalAlign As VerticalAlignEnum

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>The type of Value; setting it converts the current Value.</summary>
        Public Property DataType As Type
            Get
                Return m_type
            End Get
            Set(value As Type)
                If value Is Nothing Then Return
                m_type = value
                Me.Value = m_value
            End Set
        End Property

        ''' <summary>The typed value shown in the box; a value that is not of DataType is refused.</summary>
        Public Property Value As Object
            Get
                Return m_value
            End Get
            Set(value As Object)
                Dim v As Object = ToDataType(value)
                If v Is Nothing AndAlso value IsNot Nothing AndAlso Not TypeOf value Is DBNull Then Return
                m_value = v
                Text = Convert.ToString(v)
            End Set
        End Property

        ''' <summary>Takes the text typed so far into Value, when it reads as DataType.</summary>
        Public Sub UpdateValueWithCurrentText()
            Dim v As Object = ToDataType(Text)
            If v IsNot Nothing Then m_value = v
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            UpdateValueWithCurrentText()
            MyBase.OnLeave(e)
        End Sub

        ''' <summary>value as DataType, or Nothing when it is empty or not of that type.</summary>
        Private Function ToDataType(value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            Try
                Return Convert.ChangeType(value, m_type)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>A C1TextBox for numbers (Double unless DataType says otherwise).</summary>
    Public Class C1NumericEdit
        Inherits C1TextBox

        Public ReadOnly Property Calculator As New Calculator
        ' Designer settings that this stand-in keeps without acting on them.
        Public Property DropDownFormAlign As DropDownFormAlignmentEnum
        Public Property GapHeight As Integer
        Public Property Increment As Object
        Public Property NumericInputKeys As NumericInputKeyFlags
        Public Property VisibleButtons As DropDownControlButtonFlags

        Public Sub New()
            DataType = GetType(Double)
        End Sub
    End Class

End Namespace
