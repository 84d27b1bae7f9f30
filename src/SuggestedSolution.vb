''' <summary>
''' Stores candidate solutions as SuggestedSolution objects. Each one holds a name, some flags and a
''' list of SuggestedValue entries keyed by variable ID. It also refers to a
''' DecisionVariableCollection that supplies defaults, bounds and types. The collection class wraps
''' CollectionBase in a typed list, and its hooks reject any object whose runtime type is not
''' exactly SuggestedSolution. GetValue reads values and, on a miss, adds an entry seeded from the
''' matching decision variable; SetValue updates an entry or appends one. ValidBounds checks every
''' stored value against the variable that GetVarByID finds for it and records the result in Valid.
''' </summary>
Public Class SuggesetedSolutionCollection
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Both get and set go through List, so an index outside 0 to Count-1 throws
    ''' ArgumentOutOfRangeException, and setting runs OnValidate and OnSet first.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As SuggestedSolution
        Get
            Return CType(List(index), SuggestedSolution)
        End Get
        Set(ByVal Value As SuggestedSolution)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As SuggestedSolution) As Integer
        ' Returns the zero-based position of the appended solution, which equals Count minus one
        ' after the call.
        Return List.Add(value)
    End Function

    Public Function IndexOf(ByVal value As SuggestedSolution) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As SuggestedSolution)
        List.Insert(index, value)
    End Sub

    ''' <summary>
    ''' CollectionBase throws ArgumentException when the solution is not in the list, rather than
    ''' ignoring it.
    ''' </summary>
    Public Sub Remove(ByVal value As SuggestedSolution)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Contains and IndexOf use Object equality, and SuggestedSolution does not override Equals, so
    ''' they match the same instance, not one with equal values.
    ''' </summary>
    Public Function Contains(ByVal value As SuggestedSolution) As Boolean
        Return (List.Contains(value))
    End Function

    ''' <summary>
    ''' The check compares the exact runtime type, so an instance of a class derived from
    ''' SuggestedSolution is rejected, and Nothing fails with a NullReferenceException from GetType.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
        If (Not value.GetType() Is GetType(SuggestedSolution)) Then
            Throw New ArgumentException("value must derive from type SuggestedSolution.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
        If (Not value.GetType() Is GetType(SuggestedSolution)) Then
            Throw New ArgumentException("value must derive from type SuggestedSolution.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
        If (Not newValue.GetType() Is GetType(SuggestedSolution)) Then
            Throw New ArgumentException("newValue must derive from type SuggestedSolution.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls OnValidate before inserts, removals and sets, so each value is
    ''' type-checked here as well as in the specific hook.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As [Object])
        If (Not value.GetType() Is GetType(SuggestedSolution)) Then
            Throw New ArgumentException("value must derive from type SuggestedSolution.", "value")
        End If
    End Sub


End Class
''' <summary>
''' One candidate solution: a value for each variable ID, plus status flags; the decision variable
''' list is referenced, not copied.
''' </summary>
Public Class SuggestedSolution
    'basic properties of a suggested solution
    Protected m_Name As String
    Protected m_included As Boolean
    Protected m_Modified As Boolean
    ''' <summary>
    ''' Written by ValidBounds; unlike Name and Included, changing it does not mark the solution as
    ''' modified.
    ''' </summary>
    Protected m_valid As Boolean
    ''' <summary>
    ''' No constructor sets this flag, and neither the copy constructor nor SetEqual carries it
    ''' over.
    ''' </summary>
    Protected m_New As Boolean
    Protected m_constraintFeasible As ConstraintFeasibleType
    Protected m_suggestedValues As SuggestedValueCollection

    'this element will not be serialized (it lead to duplication and other circular)
    Protected m_decVars As DecisionVariableCollection

    'Attribute used to indicate the status of given solution
    Public Enum ConstraintFeasibleType
        FEASIBLE
        INFEASIBLE
        UNDETERMINED
        ''' <summary>
        ''' Every constructor except the copy constructor starts a solution at NOTCHECKED.
        ''' </summary>
        NOTCHECKED
        BADCONSTRAINT
    End Enum

    'Resource file injection
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            ' Overridable so a subclass can read its default name from another resource base name,
            ' looked up in the assembly of its own runtime type.
            Return "QualaVan.OptQuestNETApp.SuggestedSolutionStrings"
        End Get
    End Property

#Region "Accessors"

    Public Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal Value As String)
            ' Only a real change sets the dirty flag; the comparison calls Equals on the current
            ' name, so that name must not be Nothing.
            If Not m_Name.Equals(Value) Then
                Me.m_Name = Value
                m_Modified = True
            End If
        End Set
    End Property

    Public Property Included() As Boolean
        Get
            Return Me.m_included
        End Get
        Set(ByVal Value As Boolean)
            If m_included <> Value Then
                m_included = Value
                m_Modified = True
            End If
        End Set
    End Property

    Public Property Valid() As Boolean
        Get
            Return Me.m_valid
        End Get
        Set(ByVal Value As Boolean)
            m_valid = Value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> Public Property NewSolution() As Boolean
        Get
            Return Me.m_New
        End Get
        Set(ByVal Value As Boolean)
            m_New = Value
        End Set
    End Property

    Public Property SuggestedValues() As SuggestedValueCollection
        Get
            Return Me.m_suggestedValues
        End Get
        Set(ByVal Value As SuggestedValueCollection)
            Me.m_suggestedValues = Value
        End Set
    End Property

    Public Property ConstraintFeasible() As ConstraintFeasibleType
        Get
            Return Me.m_constraintFeasible
        End Get
        Set(ByVal Value As ConstraintFeasibleType)
            Me.m_constraintFeasible = Value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> Public Property Modified() As Boolean
        Get
            ' True when the solution's own flag is set or any of its values reports Modified. The
            ' setter writes only the own flag, so assigning False still reads True while a value
            ' is flagged.
            If Me.m_Modified = True Then
                Return True
            Else
                Dim value As SuggestedValue
                For Each value In Me.m_suggestedValues
                    If value.Modified Then
                        Return True
                    End If
                Next
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            Me.m_Modified = Value
        End Set
    End Property


    <Xml.Serialization.XmlIgnore()> Public Property DecVars() As DecisionVariableCollection
        Get
            Return Me.m_decVars
        End Get
        Set(ByVal Value As DecisionVariableCollection)
            Me.m_decVars = Value
        End Set
    End Property

#End Region

#Region "Constructor"
    'default constructor
    Public Sub New()
        'name
        Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        m_Name = rm.GetString("STR_DEFAULTNAME")

        ' Left as Nothing, so DecVars must be assigned before GetValue meets an unknown ID or
        ' ValidBounds runs.
        m_decVars = Nothing

        'actual values
        Me.m_included = True
        Me.m_valid = False
        Me.m_Modified = False
        Me.m_constraintFeasible = ConstraintFeasibleType.NOTCHECKED
        Me.m_suggestedValues = New SuggestedValueCollection
    End Sub
    'standard constructor
    Public Sub New(ByVal varList As DecisionVariableCollection)
        'name
        Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        m_Name = rm.GetString("STR_DEFAULTNAME")

        ' The caller's variable list is kept by reference; later changes to it are seen by
        ' GetValue, ValidBounds and GetVarByID.
        m_decVars = varList

        'actual values
        Me.m_included = True
        Me.m_valid = False
        Me.m_Modified = False
        Me.m_constraintFeasible = ConstraintFeasibleType.NOTCHECKED
        Me.m_suggestedValues = New SuggestedValueCollection
    End Sub
    'copy constructor
    Public Sub New(ByVal original As SuggestedSolution)
        Dim newValue As SuggestedValue, fromValue As SuggestedValue

        Me.m_Name = original.Name
        ' The variable list is shared between original and copy, while the values below are copied
        ' entry by entry, so editing one solution's values leaves the other untouched.
        Me.m_decVars = original.m_decVars

        'actual values
        Me.m_included = original.Included
        Me.m_valid = original.Valid
        ' Reads the combined Modified property, so the copy's own flag is True if any of the
        ' original's values was modified.
        Me.m_Modified = original.Modified
        Me.m_constraintFeasible = original.ConstraintFeasible
        Me.m_suggestedValues = New SuggestedValueCollection()

        For Each fromValue In original.SuggestedValues
            newValue = New SuggestedValue(fromValue)
            Me.m_suggestedValues.Add(newValue)
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Updates only values already present in this solution; entries that exist only in the
    ''' original are not added, and DecVars and NewSolution stay as they are.
    ''' </summary>
    Public Sub SetEqual(ByVal original As SuggestedSolution)
        Dim curValue As SuggestedValue

        ' Assigns the field directly, so the Name setter's change tracking does not run.
        Me.m_Name = original.Name

        'actual values
        Me.m_included = original.Included
        Me.m_valid = original.Valid
        Me.m_Modified = original.Modified
        Me.m_constraintFeasible = original.ConstraintFeasible

        For Each curValue In Me.SuggestedValues
            ' original.GetValue adds an entry to the original for any VarID it lacks, so this call
            ' can grow the source solution.
            curValue.Value = original.GetValue(curValue.VarID)
        Next
    End Sub

    ''' <summary>
    ''' A miss also stores a new entry, so reading grows the collection and later reads return the
    ''' stored value.
    ''' </summary>
    Public Function GetValue(ByVal varID As Long) As Double
        Dim curValue As SuggestedValue

        'need to find the SuggestedValue class related to variable.  If it exists,
        'return it, otherwise, add the variable to the collection and then return the value
        For Each curValue In Me.m_suggestedValues
            If curValue.VarID = varID Then
                Return curValue.Value
            End If
        Next

        'if the value does not already exist, then need to add it
        curValue = New SuggestedValue
        curValue.VarID = varID
        ' Example: with no entry for VarID 7 and a variable 7 whose SuggestedValue is 3.5, a new
        ' entry holding 3.5 is stored and returned. If no variable matches, the entry keeps
        ' SuggestedValue's default Value.
        For Each tempdedVar As DecisionVariable In Me.DecVars
            If tempdedVar.VarID = varID Then
                curValue.Value = tempdedVar.SuggestedValue
                Exit For
            End If
        Next
        Me.m_suggestedValues.Add(curValue)

        Return curValue.Value
    End Function
    ''' <summary>
    ''' Updates the first entry with the variable's ID, otherwise appends one; the solution's own
    ''' dirty flag is not set here.
    ''' </summary>
    Public Sub SetValue(ByVal theVar As DecisionVariable, ByVal value As Double)
        Dim curValue As SuggestedValue

        'need to find the SuggestedValue class related to variable.  If it exists,
        'set its value and exit, otherwise, add the variable to the collection and then set the value
        For Each curValue In Me.m_suggestedValues
            If curValue.VarID = theVar.VarID Then
                curValue.Value = value
                Return
            End If
        Next

        'if the value does not already exist, then need to add it
        curValue = New SuggestedValue
        curValue.VarID = theVar.VarID
        curValue.Value = value
        Me.m_suggestedValues.Add(curValue)

    End Sub
    ''' <summary>
    ''' Compares in one direction only: each of sol's values is checked against this solution with
    ''' exact Double inequality, and values present only here are ignored. GetValue may add missing
    ''' IDs to this solution along the way.
    ''' </summary>
    Public Function AreEqual(ByVal sol As SuggestedSolution) As Boolean
        Try
            For Each value As SuggestedValue In sol.SuggestedValues
                If Me.GetValue(value.VarID) <> value.Value Then Return False
            Next

            Return True

        Catch ex As Exception
            ' After the exception is shown, the function ends without a Return and yields False.
            Call OptQuestEx.ShowException(ex)
        End Try

    End Function

    Public Function ValidBounds() As Boolean
        ' For all included variables
        ' 1. the suggested values is within the range defined by the variable bounds
        ' 2. the suggested values are only discrete for a discrete variable
        Try
            ' Starts as valid and is switched off at the first failing value; the loop then stops
            ' without checking the rest.
            Me.Valid = True
            For Each curSuggestedValue As SuggestedValue In Me.m_suggestedValues
                Dim curDecVar As DecisionVariable
                Dim discreteTest As OQDouble
                ' Returns Nothing when no variable has this ID; reading Included then throws, and
                ' the Catch below reports it and returns False.
                curDecVar = Me.GetVarByID(curSuggestedValue.VarID)
                ' Variables that are not included are skipped, whatever value they hold.
                If curDecVar.Included = True Then
                    ' Both bounds are inclusive: a value equal to LowerBound or UpperBound passes.
                    If curSuggestedValue.Value < curDecVar.LowerBound Or curSuggestedValue.Value > curDecVar.UpperBound Then
                        Me.Valid = False
                        Return False
                    End If
                    If curDecVar.Type = DecisionVariable.VariableType.VARDISCRETE OrElse curDecVar.Type = DecisionVariable.VariableType.VARINTEGER Then
                        ' The offset from the lower bound must be a whole number of steps; for
                        ' example, lower bound 2 and step 0.5 give 3.5 - 2 = 1.5, and 1.5 Mod 0.5
                        ' = 0, which passes, while 3.7 leaves 0.2 and fails. The remainder is
                        ' compared through OQDouble rather than with =, and a remainder just under
                        ' one step (0.3 Mod 0.1 gives 0.0999...) counts as 0.
                        discreteTest = New OQDouble((curSuggestedValue.Value - curDecVar.LowerBound) Mod curDecVar.DiscreteStepSize)

                        If Not discreteTest.EQ(0) AndAlso Not discreteTest.EQ(curDecVar.DiscreteStepSize) Then
                            Me.Valid = False
                            Return False
                        End If
                    ElseIf curDecVar.Type = DecisionVariable.VariableType.VARBINARY Then
                        ' Binary values must be exactly 0 or 1; no tolerance is applied here.
                        If Not (curSuggestedValue.Value = 0 Or curSuggestedValue.Value = 1) Then
                            Me.Valid = False
                            Return False
                        End If
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            Call OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Linear search that returns the first variable with a matching ID, or Nothing; m_decVars must
    ''' not be Nothing.
    ''' </summary>
    Public Function GetVarByID(ByVal theID As Long) As DecisionVariable
        For Each curVar As DecisionVariable In Me.m_decVars
            If curVar.VarID = theID Then Return curVar
        Next
        Return Nothing
    End Function

End Class
