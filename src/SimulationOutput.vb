' Describes one Arena simulation response: its name, category, data type and statistic kind, plus,
' for arrays, the dimension count, index limits and chosen element indices. ArrayType decides how
' names are formed: ARRAY shows the index range, ARRAYELEMENT appends zero-padded indices, and
' other kinds use the bare name. The copy constructor and Copy transfer the same fields. Equals
' compares fields exactly, while Match is a looser case-insensitive test against another response.
' ProcessID is among neither the copied nor the compared fields.
Option Explicit On 
Option Strict On
Imports System.Resources
Public Class SimulationOutput

#Region " Public Enums and Classes "

    ''' <summary>
    ''' Values run from 0 for TALLY to 6 for UNKNOWN in declaration order, and ResponseTypeAsText
    ''' maps each one to a resource string.
    ''' </summary>
    Public Enum SimulationOutputType

        TALLY = 0
        OUTPUT
        CSTAT
        DSTAT
        COUNTER
        VARIABLE
        UNKNOWN

    End Enum

    ''' <summary>
    ''' ARRAY names show the index limits and ARRAYELEMENT names show Dim1 and Dim2. DisplayName,
    ''' SortName, Match and AllowInclude all branch on these values.
    ''' </summary>
    Public Enum ArenaOutElementType

        ARRAY = 0
        ARRAYELEMENT
        SINGLEELEMENT
        UNKNOWN

    End Enum

#End Region

#Region " Member Variables "

    Private _responseName As String = ""
    Private _category As String = ""
    Private _dataType As String = ""
    Private _symbolNumber As Integer = -1
    Private _responseType As SimulationOutputType = SimulationOutputType.UNKNOWN
    Private _ArrayType As ArenaOutElementType = ArenaOutElementType.UNKNOWN
    Private _processID As String
    Private _numDimensions As Integer = 0
    ''' <summary>
    ''' -1 marks a limit or index not yet set, and the names print it unchanged: a one-dimensional
    ''' ARRAY with unset limits displays as Name[-1..-1].
    ''' </summary>
    Private _dim1LowerLimit As Integer = -1
    Private _dim1UpperLimit As Integer = -1
    Private _dim2LowerLimit As Integer = -1
    Private _dim2UpperLimit As Integer = -1
    Private _dim1 As Integer = -1
    Private _dim2 As Integer = -1
    Private _StartIndex As Integer = -1
    Private _EndIndex As Integer = -1

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        'Nothing to do after base new
    End Sub

    ''' <summary>
    ''' Copies the same fields as Copy, leaving ProcessID unset. A Nothing original fails on the
    ''' first property read.
    ''' </summary>
    Public Sub New(ByVal original As SimulationOutput)
        MyBase.New()
        _responseName = original.ResponseName
        _category = original.Category
        _dataType = original.DataType
        _symbolNumber = original.SymbolNumber
        _responseType = original.ResponseType
        _ArrayType = original.ArrayType
        _numDimensions = original.NumDimensions
        _dim1LowerLimit = original.Dim1LowerLimit
        _dim1UpperLimit = original.Dim1UpperLimit
        _dim2LowerLimit = original.Dim2LowerLimit
        _dim2UpperLimit = original.Dim2UpperLimit
        _dim1 = original.Dim1
        _dim2 = original.Dim2
        _StartIndex = original.StartIndex
        _EndIndex = original.EndIndex
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Resource base name read by ResponseTypeAsText. Being overridable, it lets a subclass point
    ''' to another string set.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaOutputVariableStrings"
        End Get
    End Property

    Public Property Category() As String
        Get
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value
        End Set
    End Property

    Public Property ResponseName() As String
        Get
            Return _responseName
        End Get
        Set(ByVal Value As String)
            _responseName = Value
        End Set
    End Property

    ''' <summary>
    ''' Only whole arrays are refused. ARRAYELEMENT, SINGLEELEMENT and UNKNOWN outputs all allow
    ''' inclusion.
    ''' </summary>
    Public ReadOnly Property AllowInclude() As Boolean
        Get
            If (ArrayType = ArenaOutElementType.ARRAY) Then
                'Can't assign boolean values in arrays
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Property DataType() As String
        Get
            'name of class.  Ex:  PROCESS_TIME_RECORDINGS_ARRAY
            Return _dataType
        End Get
        Set(ByVal Value As String)
            _dataType = Value
        End Set
    End Property

    Public Property ProcessID() As String
        Get
            Return _processID
        End Get
        Set(ByVal Value As String)
            _processID = Value
        End Set
    End Property

    ''' <summary>
    ''' For ARRAYELEMENT, each index is padded with as many zeros as
    ''' SimulationVariable.NumLeadingZeros returns for that index and its upper limit, e.g.
    ''' Wait[03,12] when it returns 1 and then 0. ARRAY uses the trimmed name and the limits, e.g.
    ''' Wait[1..10]. Any NumDimensions other than 1, including 0, takes the two-index form. Other
    ''' ArrayType values return the name as stored.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            Dim displayNm As String = _responseName
            If _ArrayType = ArenaOutElementType.ARRAYELEMENT Then
                ' use only base ten since arena displays leading 0 in array item name for all
                Dim numZeros As Integer = SimulationVariable.NumLeadingZeros(_dim1, _dim1UpperLimit)
                displayNm += "["
                ' A zero count runs the loop no times, so no padding is added.
                For mZero As Integer = 0 To numZeros - 1
                    displayNm += "0"
                Next
                displayNm += _dim1.ToString
                If _numDimensions = 1 Then
                    displayNm += "]"
                Else
                    displayNm += ","
                    numZeros = SimulationVariable.NumLeadingZeros(_dim2, _dim2UpperLimit)
                    For mZero As Integer = 0 To numZeros - 1
                        displayNm += "0"
                    Next
                    displayNm += _dim2.ToString & "]"
                End If

            ElseIf _ArrayType = ArenaOutElementType.ARRAY Then

                If _numDimensions = 1 Then
                    displayNm = Trim(_responseName) & "[" & _dim1LowerLimit.ToString & ".." & _dim1UpperLimit.ToString & "]"
                Else
                    displayNm = Trim(_responseName) & "[" & _dim1LowerLimit.ToString & ".." & _dim1UpperLimit.ToString & "," & _dim2LowerLimit.ToString & ".." & _dim2UpperLimit.ToString & "]"
                End If
            End If
            Return displayNm
        End Get
    End Property

    Public ReadOnly Property BracketedName() As String
        Get
            Return "[" + DisplayName() + "]"
        End Get
    End Property

    ''' <summary>
    ''' Joins DisplayName and ResponseTypeAsText, so each read also builds a ResourceManager.
    ''' </summary>
    Public ReadOnly Property NodeLabel() As String
        Get
            Dim label As String = DisplayName & " (" & ResponseTypeAsText & ")"
            Return label
        End Get
    End Property

    ''' <summary>
    ''' The category comes first, so string sorting groups outputs by category, e.g. Queue Wait[05]
    ''' for a padded element. Unlike DisplayName, ARRAY outputs get no range suffix here and the
    ''' name is not trimmed.
    ''' </summary>
    Public ReadOnly Property SortName() As String
        Get
            Dim displayNm As String = _category + " " + _responseName
            If _ArrayType = ArenaOutElementType.ARRAYELEMENT Then
                ' use only base ten since arena displays leading 0 in array item name for all
                Dim numZeros As Integer = SimulationVariable.NumLeadingZeros(_dim1, _dim1UpperLimit)
                displayNm += "["
                For mZero As Integer = 0 To numZeros - 1
                    displayNm += "0"
                Next
                If _numDimensions = 1 Then
                    displayNm += _dim1.ToString & "]"
                Else
                    displayNm += _dim1.ToString & ","
                    numZeros = SimulationVariable.NumLeadingZeros(_dim2, _dim2UpperLimit)
                    For mZero As Integer = 0 To numZeros - 1
                        displayNm += "0"
                    Next
                    displayNm += _dim2.ToString & "]"
                End If
            End If
            Return displayNm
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

    Public Property ResponseType() As SimulationOutputType
        Get
            Return _responseType
        End Get
        Set(ByVal Value As SimulationOutputType)
            _responseType = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates a ResourceManager on every call. Case Else only catches integers outside the
    ''' declared values, which yield an empty string.
    ''' </summary>
    Public ReadOnly Property ResponseTypeAsText() As String
        Get
            Dim Rm As ResourceManager = New ResourceManager(MyStrings, [GetType]().Assembly)
            Select Case _responseType
                Case SimulationOutputType.COUNTER
                    Return Rm.GetString("STR_COUNTER")
                Case SimulationOutputType.CSTAT
                    Return Rm.GetString("STR_CSTAT")
                Case SimulationOutputType.DSTAT
                    Return Rm.GetString("STR_DSTAT")
                Case SimulationOutputType.OUTPUT
                    Return Rm.GetString("STR_OUTPUT")
                Case SimulationOutputType.TALLY
                    Return Rm.GetString("STR_TALLY")
                Case SimulationOutputType.VARIABLE
                    Return Rm.GetString("STR_VARIABLE")

                Case SimulationOutputType.UNKNOWN
                    Return Rm.GetString("STR_UNKNOWN")
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public Property ArrayType() As ArenaOutElementType
        Get
            Return _ArrayType
        End Get
        Set(ByVal Value As ArenaOutElementType)
            _ArrayType = Value
        End Set
    End Property

    Public Property NumDimensions() As Integer
        Get
            Return _numDimensions
        End Get
        Set(ByVal Value As Integer)
            _numDimensions = Value
        End Set
    End Property

    ''' <summary>
    ''' StartIndex and EndIndex are copied and compared but read by none of the naming members here.
    ''' </summary>
    Public Property StartIndex() As Integer
        Get
            Return _StartIndex
        End Get
        Set(ByVal Value As Integer)
            _StartIndex = Value
        End Set
    End Property

    Public Property EndIndex() As Integer
        Get
            Return _EndIndex
        End Get
        Set(ByVal Value As Integer)
            _EndIndex = Value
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
        Set(ByVal Value As Integer)
            _dim1 = Value
        End Set
    End Property

    Public Property Dim2() As Integer
        Get
            Return _dim2
        End Get
        Set(ByVal Value As Integer)
            _dim2 = Value
        End Set
    End Property

#End Region

#Region " Sub Routines and Functions "

    ''' <summary>
    ''' Overwrites this instance with the source's fields. ProcessID keeps its current value.
    ''' </summary>
    Public Overloads Sub Copy(ByVal source As SimulationOutput)
        _responseName = source.ResponseName
        _category = source.Category
        _dataType = source.DataType
        _symbolNumber = source.SymbolNumber
        _responseType = source.ResponseType
        _ArrayType = source.ArrayType
        _numDimensions = source.NumDimensions
        _dim1LowerLimit = source.Dim1LowerLimit
        _dim1UpperLimit = source.Dim1UpperLimit
        _dim2LowerLimit = source.Dim2LowerLimit
        _dim2UpperLimit = source.Dim2UpperLimit
        _dim1 = source.Dim1
        _dim2 = source.Dim2
        _StartIndex = source.StartIndex
        _EndIndex = source.EndIndex
    End Sub

    ''' <summary>
    ''' Case-sensitive field-by-field comparison. SymbolNumber and ProcessID are not compared, so
    ''' two outputs that differ only there count as equal. If anything throws, such as a Nothing
    ''' argument, the exception is shown and the function returns the default False.
    ''' </summary>
    Public Overloads Function Equals(ByVal simVar As SimulationOutput) As Boolean
        Try
            If Not String.Equals(_category, simVar.Category) Then Return False
            If Not String.Equals(_responseName, simVar.ResponseName) Then Return False
            If Not String.Equals(_dataType, simVar.DataType) Then Return False
            If _responseType <> simVar.ResponseType Then Return False
            If _ArrayType <> simVar.ArrayType Then Return False
            If _numDimensions <> simVar.NumDimensions Then Return False
            If _dim1LowerLimit <> simVar.Dim1LowerLimit Then Return False
            If _dim1UpperLimit <> simVar.Dim1UpperLimit Then Return False
            If _dim2LowerLimit <> simVar.Dim2LowerLimit Then Return False
            If _dim2UpperLimit <> simVar.Dim2UpperLimit Then Return False
            If _dim1 <> simVar.Dim1 Then Return False
            If _dim2 <> simVar.Dim2 Then Return False
            If _StartIndex <> simVar.StartIndex Then Return False
            If _EndIndex <> simVar.EndIndex Then Return False
            Return True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Requires a case-insensitive name match and an equal ResponseType. When the argument is
    ''' SINGLEELEMENT or ARRAY, indices are not checked; otherwise Dim1 and Dim2 must both agree.
    ''' Example: if this is Wait element [2,3], an ARRAY argument WAIT of the same type matches, but
    ''' an ARRAYELEMENT [2,4] does not.
    ''' </summary>
    Public Function Match(ByVal outvar As SimulationOutput) As Boolean
        'returns True if this response matches argument response.  case-insensitive
        Try
            If String.Compare(ResponseName, outvar.ResponseName, True) = 0 AndAlso ResponseType = outvar.ResponseType Then
                If outvar.ArrayType = ArenaOutElementType.SINGLEELEMENT Or outvar.ArrayType = ArenaOutElementType.ARRAY Then
                    Return True
                ElseIf outvar.Dim1 = Dim1 AndAlso outvar.Dim2 = Dim2 Then 'ELEMENT
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            ' After showing the exception, the function falls through and returns False.
            OptQuestEx.ShowException(ex)
        End Try
    End Function

#End Region

End Class
