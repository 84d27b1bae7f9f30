' Holds the settings for an iterative run: when it stops, how many replications it uses, the
' confidence level and tolerance, and where solutions are logged. Most setters raise a shared
' dirty flag only when the value actually changes. That flag is kept out of XML serialization. The
' constructor builds the default log path from a localized resource string and the user's Personal
' folder.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Xml.Serialization


Public Class Options
    Public Enum ErrorControlType
        NONE = 0
        FIXEDREPLICATIONS = 1
        VARYREPLICATIONS = 2
    End Enum
    ''' <summary>
    ''' Numbering starts at 1, so the default value 0 of an unset variable is not a named member;
    ''' the option itself defaults to PCT95, which is 3.
    ''' </summary>
    Public Enum ConfidenceLevelType
        PCT80 = 1
        PCT90 = 2
        PCT95 = 3
        PCT98 = 4
        PCT99 = 5
        PCT100 = 6
    End Enum

    Private _Modified As Boolean = False
    ''' <summary>
    ''' XmlSerializer skips this flag, but it still sets the other properties through their setters
    ''' when deserializing. Any value that differs from its default therefore leaves Modified True
    ''' until a caller clears it here.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Modified() As Boolean
        Get
            Return _Modified
        End Get
        Set(ByVal newModified As Boolean)
            _Modified = newModified
        End Set
    End Property

    ''' <summary>
    ''' Valid and RunSuggestedSolutions assign directly and never touch _Modified, so changing them
    ''' does not mark the options as changed.
    ''' </summary>
    Private _Valid As Boolean = True
    Public Property Valid() As Boolean

        Get
            Return _Valid
        End Get
        Set(ByVal newValid As Boolean)
            _Valid = newValid
        End Set
    End Property

    Private _AutoStop As Boolean = True
    Public Property AutoStop() As Boolean
        Get
            Return _AutoStop
        End Get
        Set(ByVal newAutoStop As Boolean)
            ' The flag is raised only on a real change, so assigning the current value again
            ' leaves Modified as it was. No setter except Modified's ever clears it.
            If _AutoStop <> newAutoStop Then
                _AutoStop = newAutoStop
                _Modified = True
            End If
        End Set
    End Property

    Private _ManualStop As Boolean = False
    Public Property ManualStop() As Boolean
        Get
            Return _ManualStop
        End Get
        Set(ByVal newManualStop As Boolean)
            If _ManualStop <> newManualStop Then
                _ManualStop = newManualStop
                _Modified = True
            End If
        End Set
    End Property

    Private _IterationCountStop As Boolean = False
    Public Property IterationCountStop() As Boolean
        Get
            Return _IterationCountStop
        End Get
        Set(ByVal newIterCountStop As Boolean)
            If _IterationCountStop <> newIterCountStop Then
                _IterationCountStop = newIterCountStop
                _Modified = True
            End If
        End Set
    End Property

    Private _NumIterations As Integer = 100
    Public Property NumIterations() As Integer
        Get
            Return _NumIterations
        End Get
        Set(ByVal newIterations As Integer)
            If _NumIterations <> newIterations Then
                _NumIterations = newIterations
                _Modified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run at the start of construction, before the body of Sub New, so this
    ''' starts at 0.0001.
    ''' </summary>
    Private _Tolerance As Double = DefaultTolerance
    Public Property Tolerance() As Double
        Get
            Return _Tolerance
        End Get
        Set(ByVal newTolerance As Double)
            If _Tolerance <> newTolerance Then
                _Tolerance = newTolerance
                _Modified = True
            End If
        End Set
    End Property

    Protected ReadOnly Property DefaultTolerance() As Double
        Get
            Return (0.0001)
        End Get
    End Property

    Private _SolutionsLogFile As String
    Public Property SolutionLogFilePath() As String
        Get
            Return _SolutionsLogFile
        End Get
        Set(ByVal newSolutionsLogFile As String)
            ' String.Equals is an ordinal, case-sensitive comparison, so changing only the letter
            ' case of a path still counts as a change and sets Modified.
            If Not (_SolutionsLogFile.Equals(newSolutionsLogFile)) Then
                _SolutionsLogFile = newSolutionsLogFile
                _Modified = True
            End If
        End Set
    End Property

    Private _RunSuggestedSolutions As Boolean = False
    Public Property RunSuggestedSolutions() As Boolean
        Get
            Return _RunSuggestedSolutions
        End Get
        Set(ByVal newRunSuggestedSolutions As Boolean)
            _RunSuggestedSolutions = newRunSuggestedSolutions
        End Set
    End Property

    Private _ErrorControl As ErrorControlType = ErrorControlType.FIXEDREPLICATIONS
    Public Property ErrorControl() As ErrorControlType
        Get
            Return _ErrorControl
        End Get
        Set(ByVal newErrorControl As ErrorControlType)
            If _ErrorControl <> newErrorControl Then
                _ErrorControl = newErrorControl
                _Modified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The defaults are fixed 3, minimum 3 and maximum 6. None of these setters checks for positive
    ''' values or for minimum ≤ maximum, so callers must keep that ordering themselves.
    ''' </summary>
    Private _NumFixedReps As Integer = 3
    Public Property NumFixedReplications() As Integer
        Get
            Return _NumFixedReps
        End Get
        Set(ByVal newNumFixedReplications As Integer)
            If _NumFixedReps <> newNumFixedReplications Then
                _NumFixedReps = newNumFixedReplications
                _Modified = True
            End If
        End Set
    End Property

    Private _MinVaryReps As Integer = 3
    Public Property NumMinimumReplications() As Integer
        Get
            Return _MinVaryReps
        End Get
        Set(ByVal newMinVaryReps As Integer)
            If (_MinVaryReps <> newMinVaryReps) Then
                _MinVaryReps = newMinVaryReps
                _Modified = True
            End If
        End Set
    End Property

    Private _MaxVaryReps As Integer = 6
    Public Property NumMaximumReplications() As Integer
        Get
            Return _MaxVaryReps
        End Get
        Set(ByVal newMaxVaryReps As Integer)
            If _MaxVaryReps <> newMaxVaryReps Then
                _MaxVaryReps = newMaxVaryReps
                _Modified = True
            End If
        End Set
    End Property

    Private _ConfidenceLevelPct As ConfidenceLevelType = ConfidenceLevelType.PCT95
    Public Property ConfidenceLevelPercent() As ConfidenceLevelType
        Get
            Return (_ConfidenceLevelPct)
        End Get
        Set(ByVal newConfidenceLevelPct As ConfidenceLevelType)
            If (_ConfidenceLevelPct <> newConfidenceLevelPct) Then
                _ConfidenceLevelPct = (newConfidenceLevelPct)
                _Modified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default is 0.1, and like the other numeric options it has no range check.
    ''' </summary>
    Private _ConfidenceErrorPct As Double = 0.1
    Public Property ConfidenctErrorPct() As Double
        Get
            Return _ConfidenceErrorPct
        End Get
        Set(ByVal newConfidenceErrorPct As Double)
            If _ConfidenceErrorPct <> newConfidenceErrorPct Then
                _ConfidenceErrorPct = newConfidenceErrorPct
                _Modified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is read from the base constructor, so an override runs before the derived class's
    ''' fields and constructor body are initialized. It should return a constant.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.OptionsStrings"
        End Get
    End Property


    Sub New()

        Dim logFilePath As String

        Dim rm As ResourceManager

        ' Resources are searched in the assembly of the runtime type. A subclass defined in
        ' another assembly therefore looks in its own assembly under the base name from MyStrings.
        rm = New ResourceManager(MyStrings, Me.GetType().Assembly)

        logFilePath = IO.Path.GetTempPath() + rm.GetString("STR_LOGFILE")
        ' If STR_LOGFILE is absent from an existing resource set, GetString returns Nothing and
        ' the path ends at the trailing backslash. A missing resource file makes GetString throw
        ' instead.
        logFilePath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\" & rm.GetString("STR_LOGFILE")
        ' Assigning the field directly, rather than through the setter, keeps construction from
        ' raising Modified.
        _SolutionsLogFile = logFilePath
    End Sub
End Class
