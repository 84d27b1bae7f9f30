Option Explicit On 

Imports System
Imports com.qualavan.optquest
Imports System.Resources

''' <summary>
''' Represents a decision variable within the OptQuestNET application
''' </summary>
Public Class DecisionVariable

	Enum VariableType
		VARCONTINUOUS	' A continuous variable
		VARDISCRETE		' A discrete variable
		VARDESIGN		' A design variable that may be treated as either continous or discrete
		VARINTEGER		' An integer variable
		VARBINARY		' A binary (0 or 1) variable
		VARPERMUTATION	' A permutation variable
	End Enum

	''' <summary>
	''' Overridable so a subclass can point the ResourceManager at its own string table. Every
	''' caller looks the table up in the assembly of the runtime type.
	''' </summary>
	Protected Overridable ReadOnly Property MyStrings() As String
		Get
			Return "QualaVan.OptQuestNETApp.DecisionVariableStrings"
		End Get
	End Property

	' This name should be unique, but this is not strictly enforced


	Protected m_varID As Long						' Unique variable ID
	Protected m_Name As String					' Name of the variable
	Protected m_Descr As String					' Additional description of the variable

	Protected m_Type As VariableType				' Variable variable type
	Protected m_LowerBound As Double				' Lower bound for the variable
	Protected m_UpperBound As Double				' Upper bound for the variable
	Protected m_SuggestedValue As Double			' Suggested value for the variable
	Protected m_StepSize As Double				' Step size for discrete variables only

	Protected m_Included As Boolean				' Include this variable in the decision variables
	Protected m_Valid As Boolean					' Indicator of valid variable definition
	Protected m_Modified As Boolean				' Indicator of modification since last save or DB read
	Protected m_OptQuestVar As COptQuestVariable	' The COptQuestVariable object attached to this variable
	Protected m_TmpOptQuestVar As COptQuestVariable	' A temp COptQuestVariable object attached to this variable
	Protected m_SimulationVar As SimulationVariable	' The SimulationVariable object attached to this variable

	'-----------------------------------------------
	' Decision Variable Properties and Methods
	'-----------------------------------------------

	''' <summary>
	''' The variable id field. Should be unique, but this is not strictly enforced in this application
	''' </summary>
	''' <remarks></remarks>
	Public Property VarID() As Long
		Get
			' Each setter marks the variable modified only when the value actually changes. Valid,
			' OptQuestVar and SimulationVar never touch m_Modified.
			VarID = m_varID
		End Get
		Set(ByVal Value As Long)
			If m_varID <> Value Then
				m_varID = Value
				m_Modified = True
			End If
		End Set
	End Property

	''' <summary>
	''' The variable name. Should be unique, but this is not strictly enforced in this application
	''' </summary>
	''' <remarks></remarks>
	Public Property Name() As String
		Get
			Name = m_Name
		End Get
		Set(ByVal Value As String)
			' m_Name must not be Nothing here, because Equals is called on it. Setting Nothing is
			' accepted once, and every later set then throws.
			If Not m_Name.Equals(Value) Then
				m_Name = Value
				m_Modified = True
			End If
		End Set
	End Property

	Public ReadOnly Property NodeLabel() As String
		Get
			' Unlike SortName, there is no Nothing check here, so SimulationVar must be set before
			' this is read.
			NodeLabel = m_SimulationVar.NodeLabel
		End Get
	End Property

	Public ReadOnly Property BracketedName() As String
		Get
			BracketedName = "[" + m_Name + "]"
		End Get
	End Property

	Public ReadOnly Property SortName() As String
		Get
			If (m_SimulationVar Is Nothing) Then
				SortName = ""
			Else
				SortName = m_SimulationVar.SortName
			End If
		End Get
	End Property

	''' <summary>
	''' A short description of the variable
	''' </summary>
	''' <remarks></remarks>
	Public Property Description() As String
		Get
			Description = m_Descr
		End Get
		Set(ByVal Value As String)
			' Same rule as Name: m_Descr must not be Nothing before Equals is called.
			If Not m_Descr.Equals(Value) Then
				m_Descr = Value
				m_Modified = True
			End If
		End Set
	End Property

	''' <summary>
	''' The variable type
	''' </summary>
	''' <remarks></remarks>
	Public Property [Type]() As VariableType
		Get
			[Type] = m_Type
		End Get
		Set(ByVal Value As VariableType)
			If m_Type <> Value Then
				m_Type = Value
				m_Modified = True
			End If
		End Set
	End Property

	''' <summary>
	''' A string representation of the variable type
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property TypeAsText() As String
		Get
			' A new ResourceManager is built on every read. GetString returns Nothing when a key
			' is missing from the table.
			Dim rm As ResourceManager = New ResourceManager(Me.MyStrings, Me.GetType().Assembly())
			Select Case m_Type
				Case DecisionVariable.VariableType.VARCONTINUOUS
					TypeAsText = rm.GetString("STR_CONTINUOUS")
				Case DecisionVariable.VariableType.VARDISCRETE
					TypeAsText = rm.GetString("STR_DISCRETE")
				Case DecisionVariable.VariableType.VARDESIGN
					TypeAsText = rm.GetString("STR_DESIGN")
				Case DecisionVariable.VariableType.VARINTEGER
					TypeAsText = rm.GetString("STR_INTEGER")
				Case DecisionVariable.VariableType.VARBINARY
					TypeAsText = rm.GetString("STR_BINARY")
				Case DecisionVariable.VariableType.VARPERMUTATION
					TypeAsText = rm.GetString("STR_PERMUTATION")
				' Reached only for a number cast to VariableType that is outside the enum.
				Case Else
					TypeAsText = ""
			End Select
		End Get
	End Property

	''' <summary>
	''' Returns if this variable has integer values
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property IsInteger() As Boolean
		Get
			' No Case Else, so a value outside the enum falls through and returns False.
			Select Case m_Type
				Case DecisionVariable.VariableType.VARCONTINUOUS
					IsInteger = False
				Case DecisionVariable.VariableType.VARDISCRETE
					' IEEERemainder rounds to the nearest integer, so 2.3 gives 0.3 and 2.7 gives
					' -0.3; any remainder but 0 returns False here.
					If (Math.IEEERemainder(m_LowerBound, 1)) <> 0 Then Return False
					If (Math.IEEERemainder(m_StepSize, 1)) <> 0 Then Return False
					Return True
				Case DecisionVariable.VariableType.VARDESIGN
					Return True
				Case DecisionVariable.VariableType.VARINTEGER
					Return True
				Case DecisionVariable.VariableType.VARBINARY
					Return True
				Case DecisionVariable.VariableType.VARPERMUTATION
					Return True
			End Select
		End Get
	End Property

	''' <summary>
	''' The lower bound for the variable
	''' </summary>
	''' <remarks></remarks>
	Public Property LowerBound() As Double
		Get
			LowerBound = m_LowerBound
		End Get
		Set(ByVal Value As Double)
			If m_LowerBound <> Value Then
				m_LowerBound = Value
				m_Modified = True
			End If
		End Set
	End Property

	''' <summary>
	''' The upper bound for the variable
	''' </summary>
	''' <remarks></remarks>
	Public Property UpperBound() As Double
		Get
			UpperBound = m_UpperBound
		End Get
		Set(ByVal Value As Double)
			If m_UpperBound <> Value Then
				m_UpperBound = Value
				m_Modified = True
			End If
		End Set
	End Property

	''' <summary>
	''' A suggested value to try by the optimization engine
	''' </summary>
	''' <remarks></remarks>
	Public Property SuggestedValue() As Double
		Get
			SuggestedValue = m_SuggestedValue
		End Get
		Set(ByVal Value As Double)
			If m_SuggestedValue <> Value Then
				m_SuggestedValue = Value
				m_Modified = True
			End If
		End Set
	End Property

	''' <summary>
	''' The size of the step between values for discrete variables. 
	''' </summary>
	''' <remarks></remarks>
	Public Property DiscreteStepSize() As Double
		Get
			DiscreteStepSize = m_StepSize
		End Get
		Set(ByVal Value As Double)
			If m_StepSize <> Value Then
				m_StepSize = Value
				m_Modified = True
			End If
		End Set
	End Property

	Public ReadOnly Property DiscreteStepSizeAsText() As String
		Get
			Dim Typ As OQDouble.DisplayType
			Dim rm As ResourceManager = New ResourceManager(Me.MyStrings, Me.GetType().Assembly())
			' For VARINTEGER, IsInteger is always True, so its step is always displayed as an
			' integer.
			If Me.IsInteger Then
				Typ = OQDouble.DisplayType.DISPLAY_INTEGER
			Else
				Typ = OQDouble.DisplayType.DISPLAY_DOUBLE
			End If
			' VARDESIGN counts as integer in IsInteger, but its step is still shown as not
			' applicable. Only discrete and integer variables show a number.
			Select Case m_Type
				Case DecisionVariable.VariableType.VARCONTINUOUS
					Return rm.GetString("STR_NOTAPPLICABLE")
				Case DecisionVariable.VariableType.VARDISCRETE
					Dim OQDbl As OQDouble = New OQDouble(m_StepSize, Typ)
					Return OQDbl.ToString()
				Case DecisionVariable.VariableType.VARDESIGN
					Return rm.GetString("STR_NOTAPPLICABLE")
				Case DecisionVariable.VariableType.VARINTEGER
					Dim OQDbl As OQDouble = New OQDouble(m_StepSize, Typ)
					Return OQDbl.ToString()
				Case DecisionVariable.VariableType.VARBINARY
					Return rm.GetString("STR_NOTAPPLICABLE")
				Case DecisionVariable.VariableType.VARPERMUTATION
					Return rm.GetString("STR_NOTAPPLICABLE")
				Case Else
					Return ""
			End Select
		End Get
	End Property

	''' <summary>
	''' Indicates whether the variable should be considered in the set of decision variables
	''' </summary>
	''' <remarks></remarks>
	Public Property Included() As Boolean
		Get
			Included = m_Included
		End Get
		Set(ByVal Value As Boolean)
			If m_Included <> Value Then
				m_Included = Value
				m_Modified = True
			End If
		End Set
	End Property

	''' <summary>
	''' Is the variable configured correctly?
	''' </summary>
	''' <remarks></remarks>
	Public Property Valid() As Boolean
		Get
			Valid = m_Valid
		End Get
		Set(ByVal Value As Boolean)
			m_Valid = Value
		End Set
	End Property

	Public ReadOnly Property AllowInclude() As Boolean
		Get
			' Same precondition as NodeLabel: SimulationVar must not be Nothing.
			AllowInclude = SimulationVar.AllowInclude
		End Get
	End Property

	''' <summary>
	''' Has the variable been modified since last save or read from the DB?
	''' </summary>
	''' <remarks></remarks>
	<System.Xml.Serialization.XmlIgnore()> _
	Public Property Modified() As Boolean
		Get
			Modified = m_Modified
		End Get
		Set(ByVal Value As Boolean)
			m_Modified = Value
		End Set
	End Property

	''' <summary>
	''' Kept out of XML because the engine object is attached at run time. SetEqual also drops it.
	''' </summary>
	<System.Xml.Serialization.XmlIgnore()> _
	Public Property OptQuestVar() As COptQuestVariable
		Get
			OptQuestVar = m_OptQuestVar
		End Get
		Set(ByVal Value As COptQuestVariable)
			m_OptQuestVar = Value
		End Set
	End Property

	Public Property SimulationVar() As SimulationVariable
		Get
			SimulationVar = m_SimulationVar
		End Get
		Set(ByVal Value As SimulationVariable)
			m_SimulationVar = Value
		End Set
	End Property

	'-----------------------------------------------
	' Constructors
	'-----------------------------------------------
	''' <summary>
	''' Create a new DecisionVariable
	''' </summary>
	''' <remarks>The new variable's ID is set to a unique value based on the current date and time</remarks>
	Public Sub New()
		Dim rm As ResourceManager = New ResourceManager(Me.MyStrings, Me.GetType().Assembly())

		' Ticks come from the system clock, so two variables created within the same clock tick
		' get the same ID.
		m_varID = Date.Now.Ticks
		m_Name = rm.GetString("STR_DEFAULTNAME")
		m_Descr = ""
		m_Type = DecisionVariable.VariableType.VARCONTINUOUS
		' Defaults for a new variable: continuous over 0 to 100, suggested value 0, included,
		' valid and unmodified.
		m_LowerBound = 0.0
		m_UpperBound = 100.0
		m_SuggestedValue = 0.0
		m_StepSize = 0.0
		m_Included = True
		m_Valid = True
		m_Modified = False
		m_OptQuestVar = Nothing
		m_TmpOptQuestVar = Nothing
		m_SimulationVar = Nothing
	End Sub

	''' <summary>
	''' Copy constructor
	''' </summary>
	''' <param name="original">The object to copy</param>
	''' <remarks></remarks>
	Public Sub New(ByVal original As DecisionVariable)
		' Runs none of the default initialization. Every field comes from SetEqual, so original
		' must not be Nothing.
		SetEqual(original)
	End Sub

	''' <summary>
	''' Set this variable equal to the properties of a provided original
	''' </summary>
	''' <param name="original">The variable to copy</param>
	''' <remarks></remarks>
	Public Sub SetEqual(ByVal original As DecisionVariable)
		m_varID = original.VarID
		m_Name = original.Name
		m_Descr = original.Description
		m_Type = original.Type
		m_LowerBound = original.LowerBound
		m_UpperBound = original.UpperBound
		m_SuggestedValue = original.SuggestedValue
		m_StepSize = original.DiscreteStepSize
		m_Included = original.Included
		' The copy keeps the original's Modified and Valid flags instead of starting unmodified.
		m_Modified = original.Modified
		m_Valid = original.Valid
		' Engine objects are not shared. The copy starts with none attached.
		m_OptQuestVar = Nothing
		m_TmpOptQuestVar = Nothing
		' The copy gets its own SimulationVariable instance, built from the original's, so
		' reassigning one side's SimulationVar does not affect the other.
		m_SimulationVar = New SimulationVariable(original.SimulationVar)
	End Sub
End Class

''' <summary>
''' Collection class for storing all (both valid and invalid) decision variables 
''' </summary>
''' <remarks></remarks>
Public Class DecisionVariableCollection
	Inherits System.Collections.CollectionBase

	'-----------------------------------------------
	' Constructor
	'-----------------------------------------------
	''' <summary>
	''' Create a new, empty decision variable collection
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
	End Sub

	'-----------------------------------------------
	' Decision Variable Collection Methods
	'-----------------------------------------------
	''' <summary>
	''' Gets or sets the decision variables at a given index
	''' </summary>
	''' <param name="index">The index to get/set</param>
	''' <value>A DecisionVariable that represents the new value of the variable at the given index</value>
	''' <returns>DecisionVariable</returns>
	''' <remarks></remarks>
	Public Default Property Item(ByVal index As Integer) As DecisionVariable
		Get
			Item = CType(List.Item(index), DecisionVariable)
		End Get
		Set(ByVal Value As DecisionVariable)
			List.Item(index) = Value
		End Set
	End Property

	''' <summary>
	''' Add a decision variable to the collection
	''' </summary>
	''' <param name="value">The variable to add</param>
	''' <returns>The index at which the variable was added</returns>
	''' <remarks></remarks>
	Public Function Add(ByVal value As DecisionVariable) As Integer
		Add = List.Add(value)
	End Function

	''' <summary>
	''' Find the index of a decision variable in the collection
	''' </summary>
	''' <param name="value">The variable to look for</param>
	''' <returns>The index of the first occurence of the variable in the collection</returns>
	''' <remarks></remarks>
	Public Function IndexOf(ByVal value As DecisionVariable) As Integer
		' DecisionVariable does not override Equals, so IndexOf, Contains and Remove match by
		' reference. A copy made with the copy constructor is not found.
		IndexOf = List.IndexOf(value)
	End Function

	''' <summary>
	''' Insert a decision variable at a given index
	''' </summary>
	''' <param name="index">The index to insert the variable at</param>
	''' <param name="value">The variable to add</param>
	''' <remarks></remarks>
	Public Sub Insert(ByVal index As Integer, ByVal value As DecisionVariable)
		List.Insert(index, value)
	End Sub

	''' <summary>
	''' Remove a decision variable from the collection
	''' </summary>
	''' <param name="value">The variable to remove</param>
	''' <remarks></remarks>
	Public Sub Remove(ByVal value As DecisionVariable)
		' CollectionBase throws ArgumentException when value is not in the list.
		List.Remove(value)
	End Sub

	''' <summary>
	''' Verify that a decision variable is in the collection
	''' </summary>
	''' <param name="value">The variable to look for</param>
	''' <remarks></remarks>
	Public Function Contains(ByVal value As DecisionVariable) As Boolean
		Contains = List.Contains(value)
	End Function

	''' <summary>
	''' Only a DecisionVariable or an instance of a subclass passes.
	''' </summary>
	Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
		If Not TypeOf value Is DecisionVariable Then
			Throw New ArgumentException("value must derive from type DecisionVariable.", "value")
		End If

	End Sub

	Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
		If Not TypeOf value Is DecisionVariable Then
			Throw New ArgumentException("value must derive from type DecisionVariable.", "value")
		End If
	End Sub

	Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
		If Not TypeOf newValue Is DecisionVariable Then
			Throw New ArgumentException("newValue must derive from type DecisionVariable.", "newValue")
		End If
	End Sub

	''' <summary>
	''' CollectionBase calls this before OnInsert, OnSet and OnRemove. A Nothing value fails the
	''' type test, so the list never holds Nothing.
	''' </summary>
	Protected Overrides Sub OnValidate(ByVal value As Object)
		If Not TypeOf value Is DecisionVariable Then
			Throw New ArgumentException("value must derive from type DecisionVariable.", "value")
		End If
	End Sub
End Class
