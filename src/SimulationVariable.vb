''' <summary>
''' Describes one simulation control: its name, category, symbol number, resource or variable kind,
''' whether it is a single value, a whole array or one array element, and the array's limits and
''' element indexes. DisplayName builds the shown and sorted name, zero-padding element indexes and
''' writing ranges for whole arrays. CalculateSymbolNumber derives an element's symbol number from
''' StartIndex and its indexes. Equals compares every field except CurrentValue, while Match only
''' checks whether two objects denote the same control. The copy constructor and Copy duplicate all
''' 15 fields.
''' </summary>
Public Class SimulationVariable
    Private _controlName As String = ""
    Private _category As String = ""
    ''' <summary>
    ''' -1 means not yet assigned; CalculateSymbolNumber only sets it for array elements.
    ''' </summary>
    Private _symbolNumber As Integer = -1

    Private _controlType As SimulationVariableType = SimulationVariableType.UNKNOWN
    Private _arrayType As ArenaVarElementType = ArenaVarElementType.UNKNOWN
    Private _currentValue As Double = 0
    ''' <summary>
    ''' DisplayName treats 1 as one-dimensional and any other value as two-dimensional.
    ''' </summary>
    Private _numDimensions As Integer = 0

    ' If array is dimensioned exactly 1..3,4, the lower
    ' limits are 1 and the upper limits are 3 and 4.
    Private _dim1LowerLimit As Integer = -1
    Private _dim1UpperLimit As Integer = -1
    Private _dim2LowerLimit As Integer = -1
    Private _dim2UpperLimit As Integer = -1

    ' Typically, these values ranges from the upper and lower limits.
    ' But, these values can go beyond these ranges.  For example, a two-dimensional
    ' array with upper limits of 3 and 4 may have a 3,1 element though the Dim1UpperLimit
    ' can only be 3 (therefore, the Dim1 is longer than the upper limit).
    Private _dim1 As Integer = -1
    ''' <summary>
    ''' _dim2 = -1 marks an element of a one-dimensional array in CalculateSymbolNumber.
    ''' </summary>
    Private _dim2 As Integer = -1
    ''' <summary>
    ''' Symbol number of the array's first element, used as the base in CalculateSymbolNumber.
    ''' </summary>
    Private _startIndex As Integer = -1
    Private _endIndex As Integer = -1

#Region "Instance Properties"
    ''' <summary>
    ''' Kind of control; ControlTypeAsText maps it to localized text.
    ''' </summary>
    Public Enum SimulationVariableType
        RESOURCE
        VARIABLE
        UNKNOWN
    End Enum
    ''' <summary>
    ''' ARRAY is the whole array, ARRAYELEMENT one indexed member of it, and SINGLEELEMENT a
    ''' non-array control.
    ''' </summary>
    Public Enum ArenaVarElementType
        ARRAY
        ARRAYELEMENT
        SINGLEELEMENT
        UNKNOWN
    End Enum
    Public Property Category() As String
        Get
            Return _category
        End Get

        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    Public Property ControlName() As String
        Get
            Return _controlName
        End Get
        Set(ByVal Value As String)
            _controlName = Value
        End Set
    End Property
    ''' <summary>
    ''' The display name followed by the control-type text in parentheses.
    ''' </summary>
    Public ReadOnly Property NodeLabel() As String
        Get
            Return DisplayName + " (" + ControlTypeAsText() + ")"
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String
        Get
            Dim dispName As String = _controlName
            If (ArrayType = ArenaVarElementType.ARRAYELEMENT) Then
                ' Pads each index to the width of its upper limit. With name "Cap", indexes 3,7
                ' and upper limits 12,10, the name becomes "Cap[03,07]".
                Dim numZeros As Integer = NumLeadingZeros(_dim1, _dim1UpperLimit)
                dispName = dispName & "["
                Dim i As Integer
                For i = 0 To numZeros - 1
                    dispName = dispName & "0"
                Next
                dispName = dispName & _dim1.ToString
                If NumDimensions = 1 Then
                    dispName = dispName & "]"
                Else
                    dispName = dispName & ","
                    numZeros = NumLeadingZeros(_dim2, _dim2UpperLimit)
                    For i = 0 To numZeros - 1
                        dispName = dispName & "0"
                    Next
                    dispName = dispName & _dim2.ToString & "]"
                End If

            ElseIf (ArrayType = ArenaVarElementType.ARRAY) Then
                If (NumDimensions = 1) Then
                    ' A whole array shows its ranges, for example limits 1..3 give "Cap[1..3]".
                    ' Only this branch trims the control name, while element names keep any
                    ' surrounding spaces.
                    dispName = Trim(_controlName) & "[" & _dim1LowerLimit.ToString & ".." & _dim1UpperLimit.ToString & "]"
                Else
                    dispName = Trim(_controlName) & "[" & _dim1LowerLimit.ToString & ".." & _dim1UpperLimit.ToString & "," & _
                        _dim2LowerLimit.ToString & ".." & _dim2UpperLimit.ToString & "]"
                End If
            End If
            Return dispName
        End Get
    End Property
    ''' <summary>
    ''' Equal to DisplayName; the zero padding makes text order follow index order within an array,
    ''' so "[02]" sorts before "[10]".
    ''' </summary>
    Public ReadOnly Property SortName() As String
        Get
            Return DisplayName
        End Get
    End Property
    Public Property SymbolNumber() As Integer
        Get
            Return _symbolNumber
        End Get
        Set(ByVal Value As Integer)
            _symbolNumber = Value
        End Set
    End Property

    Public Property ControlType() As SimulationVariableType
        Get
            Return _controlType
        End Get
        Set(ByVal Value As SimulationVariableType)
            _controlType = Value
        End Set
    End Property

    Public ReadOnly Property ControlTypeAsText() As String
        Get
            ' A new ResourceManager is created on each read; UNKNOWN and any other value give the
            ' unknown text.
            Dim strings As New Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
            If (_controlType = SimulationVariableType.RESOURCE) Then
                Return strings.GetString("STR_RESOURCE")
            ElseIf (_controlType = SimulationVariableType.VARIABLE) Then
                Return strings.GetString("STR_VARIABLE")
            Else
                Return strings.GetString("STR_UNKNOWN")
            End If
        End Get
    End Property

    Public Property ArrayType() As ArenaVarElementType
        Get
            Return _arrayType
        End Get
        Set(ByVal Value As ArenaVarElementType)
            _arrayType = Value
        End Set
    End Property

    Public Property CurrentValue() As Double
        Get
            Return _currentValue
        End Get
        Set(ByVal Value As Double)
            _currentValue = Value
        End Set
    End Property

    ''' <summary>
    ''' A whole array cannot be included itself; only its elements and single values can.
    ''' </summary>
    Public ReadOnly Property AllowInclude() As Boolean
        Get
            If (ArrayType = ArenaVarElementType.ARRAY) Then Return False
            Return True
        End Get
    End Property

    Public Property NumDimensions() As Integer
        Get
            Return _numDimensions
        End Get
        Set(ByVal Value As Integer)
            _numDimensions = Value
        End Set
    End Property

    Public Property StartIndex() As Integer
        Get
            Return _startIndex
        End Get
        Set(ByVal Value As Integer)
            _startIndex = Value
        End Set
    End Property

    Public Property EndIndex() As Integer
        Get
            Return _endIndex
        End Get
        Set(ByVal Value As Integer)
            _endIndex = Value
        End Set
    End Property

    Public Property Dim1LowerLimit() As Integer
        Get
            Return _dim1LowerLimit
        End Get
        Set(ByVal Value As Integer)
            _dim1LowerLimit = Value
        End Set
    End Property

    Public Property Dim1UpperLimit() As Integer
        Get
            Return _dim1UpperLimit
        End Get
        Set(ByVal Value As Integer)
            _dim1UpperLimit = Value
        End Set
    End Property

    Public Property Dim2LowerLimit() As Integer
        Get
            Return _dim2LowerLimit
        End Get
        Set(ByVal Value As Integer)
            _dim2LowerLimit = Value
        End Set
    End Property

    Public Property Dim2UpperLimit() As Integer
        Get
            Return _dim2UpperLimit
        End Get
        Set(ByVal Value As Integer)
            _dim2UpperLimit = Value
        End Set
    End Property

    Public Property Dim1() As Integer
        Get
            Return _dim1
        End Get
        Set(ByVal value As Integer)
            _dim1 = value
        End Set
    End Property

    Public Property Dim2() As Integer
        Get
            Return _dim2
        End Get
        Set(ByVal value As Integer)
            _dim2 = value
        End Set
    End Property

    ''' <summary>
    ''' Overridable resource base name for the control-type texts.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaVariableStrings"
        End Get
    End Property
#End Region

#Region "Constructors"
    ' Constructors
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies every field, including CurrentValue, from the given object.
    ''' </summary>
    Public Sub New(ByVal original As SimulationVariable)
        _controlName = original.ControlName
        _category = original.Category
        _symbolNumber = original.SymbolNumber
        _controlType = original.ControlType
        _arrayType = original.ArrayType
        _currentValue = original.CurrentValue
        _numDimensions = original.NumDimensions
        _dim1LowerLimit = original.Dim1LowerLimit
        _dim1UpperLimit = original.Dim1UpperLimit
        _dim2LowerLimit = original.Dim2LowerLimit
        _dim2UpperLimit = original.Dim2UpperLimit
        _dim1 = original.Dim1
        _dim2 = original.Dim2
        _startIndex = original.StartIndex
        _endIndex = original.EndIndex
    End Sub
#End Region

#Region "Instance Methods"
    ''' <summary>
    ''' Overwrites every field with the source's values, the same set the copy constructor copies.
    ''' </summary>
    Public Sub Copy(ByVal source As SimulationVariable)
        _controlName = source.ControlName
        _category = source.Category
        _symbolNumber = source.SymbolNumber
        _controlType = source.ControlType
        _arrayType = source.ArrayType
        _currentValue = source.CurrentValue
        _numDimensions = source.NumDimensions
        _dim1LowerLimit = source.Dim1LowerLimit
        _dim1UpperLimit = source.Dim1UpperLimit
        _dim2LowerLimit = source.Dim2LowerLimit
        _dim2UpperLimit = source.Dim2UpperLimit
        _dim1 = source.Dim1
        _dim2 = source.Dim2
        _startIndex = source.StartIndex
        _endIndex = source.EndIndex
    End Sub

    ''' <summary>
    ''' Elements are numbered with the first index varying fastest, and 1 is subtracted from each
    ''' index regardless of the lower limits. With StartIndex 100 and Dim1UpperLimit 3, element
    ''' (2,4) gives 100 + 3*3 + 1 = 110, and one-dimensional element 5 gives 104. Other array types
    ''' leave SymbolNumber unchanged.
    ''' </summary>
    Public Sub CalculateSymbolNumber()
        Try
            If (ArrayType = ArenaVarElementType.ARRAYELEMENT) Then
                If (Dim2 = -1) Then
                    SymbolNumber = StartIndex + Dim1 - 1
                Else
                    SymbolNumber = StartIndex + Dim1UpperLimit * (Dim2 - 1) + (Dim1 - 1)
                End If
            End If
        Catch ex As Exception
            ' Do nothing.
        End Try
    End Sub

    ''' <summary>
    ''' Compares 14 fields, leaving out CurrentValue, with strings compared case-sensitively. If
    ''' simVar is Nothing, the exception is shown and False is returned.
    ''' </summary>
    Public Function Equals(ByVal simVar As SimulationVariable) As Boolean
        Try
            If Not String.Equals(_category, simVar.Category) Then Return False
            If Not String.Equals(_controlName, simVar.ControlName) Then Return False
            If _symbolNumber <> simVar.SymbolNumber Then Return False
            If _controlType <> simVar.ControlType Then Return False
            If _arrayType <> simVar.ArrayType Then Return False
            If _numDimensions <> simVar.NumDimensions Then Return False
            If _dim1LowerLimit <> simVar.Dim1LowerLimit Then Return False
            If _dim1UpperLimit <> simVar.Dim1UpperLimit Then Return False
            If _dim2LowerLimit <> simVar.Dim2LowerLimit Then Return False
            If _dim2UpperLimit <> simVar.Dim2UpperLimit Then Return False
            If _dim1 <> simVar.Dim1 Then Return False
            If _dim2 <> simVar.Dim2 Then Return False
            If _startIndex <> simVar.StartIndex Then Return False
            If _endIndex <> simVar.EndIndex Then Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
        Return True
    End Function

    ' This function returns a boolean indicating if two simulation variables represent the
    ' same physical variable.  It is used when choosing to only display additional variables
    ' if the frontend doesn't already display a variable.  Exactly which pieces of information
    ' are needed for a match depends on the type of simulation.
    Public Function Match(ByVal simVar As SimulationVariable) As Boolean
        Try
            ' The name comparison ignores case; category, symbol number, limits and start or end
            ' indexes are not compared. Single values and whole arrays match on name, control type
            ' and array type alone, while elements must also have equal Dim1 and Dim2.
            If (String.Compare(Me.ControlName, simVar.ControlName, True) = 0) Then
                If (Me.ControlType = simVar.ControlType) Then
                    If (simVar.ArrayType = Me.ArrayType) Then
                        If (simVar.ArrayType = SimulationVariable.ArenaVarElementType.SINGLEELEMENT) Or _
                                    (simVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY) Then
                            Return True
                        ElseIf (simVar.Dim1 = Me.Dim1) AndAlso (simVar.Dim2 = Me.Dim2) Then
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            ' In a Boolean function, Nothing converts to False.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Digit-count difference: value 7 with maxValue 100 gives 2. A negative result, when value is
    ''' wider, makes the padding loops in DisplayName run zero times; the minus sign of -1 counts as
    ''' a character.
    ''' </summary>
    Public Shared Function NumLeadingZeros(ByVal value As Integer, ByVal maxValue As Integer) As Integer
        Dim valueStr As String = value.ToString
        Dim maxStr As String = maxValue.ToString
        Return (maxStr.Length - valueStr.Length)
    End Function
#End Region



End Class
