' Holds one simulation output as the optimization sees it: a name, a description, an Included
' switch, and a Modified flag that each setter raises only when its value really changes.
' BracketedName and NodeLabel come from the attached SimulationOutput, and the constraint editor
' inserts BracketedName for included outputs. OutputVariableCollection is a typed list that
' rejects any element whose runtime type is not exactly OutputVariable.
#Region " Output Variable "
	Public Class OutputVariable

#Region " Members "
		Protected m_Name As String
		Protected m_Descr As String
		Protected m_Included As Boolean
		Protected m_Modified As Boolean
		Protected m_OptQuestVar As COptQuestUserControlledVariable
		Protected m_TmpOptQuestVar As COptQuestUserControlledVariable
		Protected m_SimulationOutput As SimulationOutput
#End Region

#Region " Properties "
		Public Property Name() As String
			Get
				Return Me.m_Name
			End Get
			Set(ByVal Value As String)
				' Comparing first keeps Modified false when the same name is assigned again.
				' m_Name must not be Nothing here, which New() ensures by starting it as an empty
				' string.
				If Not Me.m_Name.Equals(Value) Then
					Me.m_Name = Value
					Me.m_Modified = True
				End If
			End Set
		End Property

		Public ReadOnly Property BracketedName() As String
			Get
				' Delegates to the SimulationOutput, which the parameterless constructor leaves as
				' Nothing, so reading this before one is attached fails with a
				' NullReferenceException.
				Return Me.m_SimulationOutput.BracketedName
			End Get
		End Property

		Public ReadOnly Property NodeLabel() As String
			Get
				Return Me.m_SimulationOutput.NodeLabel
			End Get
		End Property

		Public Property Description() As String
			Get
				Return Me.m_Descr
			End Get
			Set(ByVal Value As String)
				If Not Me.m_Descr.Equals(Value) Then
					Me.m_Descr = Value
					Me.m_Modified = True
				End If
			End Set
		End Property

		Public Property Included() As Boolean
			Get
				Return Me.m_Included
			End Get
			Set(ByVal Value As Boolean)
				If Me.m_Included <> Value Then
					Me.m_Included = Value
					Me.m_Modified = True
				End If
			End Set
		End Property

		''' <summary>
		''' Constant True: no output is barred from inclusion.
		''' </summary>
		Public ReadOnly Property AllowInclude() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Left out of XML serialization, so a deserialized object starts with the False set by
		''' New() rather than any saved change state.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property Modified() As Boolean
			Get
				Return Me.m_Modified
			End Get
			Set(ByVal Value As Boolean)
				Me.m_Modified = Value
			End Set
		End Property

		''' <summary>
		''' Not serialized, so after loading it stays Nothing until it is set.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()> _
		Public Property OptQuestVar() As COptQuestUserControlledVariable
			Get
				Return Me.m_OptQuestVar
			End Get
			Set(ByVal Value As COptQuestUserControlledVariable)
				Me.m_OptQuestVar = Value
			End Set
		End Property

		Public Property SimulationOutput() As SimulationOutput
			Get
				Return Me.m_SimulationOutput
			End Get
			Set(ByVal Value As SimulationOutput)
				Me.m_SimulationOutput = Value
			End Set
		End Property
#End Region

#Region " Constructors "
		Public Sub New()
			Me.m_Name = ""
			Me.m_Descr = ""
			Me.m_Included = True
			Me.m_Modified = False
			Me.m_OptQuestVar = Nothing
			Me.m_TmpOptQuestVar = Nothing
			Me.m_SimulationOutput = Nothing
		End Sub

		''' <summary>
		''' Copies the editable state, including Modified, but leaves both optimizer variables as
		''' Nothing. It builds a new SimulationOutput from the original's, so the copy does not hold
		''' the same SimulationOutput object.
		''' </summary>
		Public Sub New(ByVal original As OutputVariable)
			Me.m_Name = original.Name
			Me.m_Descr = original.Description
			Me.m_Included = original.Included
			Me.m_Modified = original.Modified
			Me.m_OptQuestVar = Nothing
			Me.m_TmpOptQuestVar = Nothing
			Me.m_SimulationOutput = New SimulationOutput(original.SimulationOutput)
		End Sub
#End Region

	End Class
#End Region

#Region " Output Variable Collection "
	Public Class OutputVariableCollection
		Inherits System.Collections.CollectionBase
		REM ' ====================================================================
		REM ' Collection class for OutputVariable objects.

		REM ' ====================================================================
		REM ' Public Properties
		Default Public Property Item(ByVal index As Integer) As OutputVariable
			Get
				Return CType(Me.List(index), OutputVariable)
			End Get
			Set(ByVal Value As OutputVariable)
				Me.List(index) = Value
			End Set
		End Property

		REM ' ====================================================================
		REM ' Public Methods
		Public Function Add(ByVal value As OutputVariable) As Integer
			' Returns the new element's index, as reported by the underlying list.
			Return (Me.List.Add(value))
		End Function

		Public Function IndexOf(ByVal value As OutputVariable) As Integer
			Return (Me.List.IndexOf(value))
		End Function

		Public Sub Insert(ByVal index As Integer, ByVal value As OutputVariable)
			Me.List.Insert(index, value)
		End Sub

		Public Sub Remove(ByVal value As OutputVariable)
			Me.List.Remove(value)
		End Sub

		Public Function Contains(ByVal value As OutputVariable) As Boolean
			Return (Me.List.Contains(value))
		End Function

		''' <summary>
		''' Each hook here compares exact runtime types, so even an instance of a class derived from
		''' OutputVariable throws ArgumentException. A Nothing value throws NullReferenceException
		''' at GetType instead.
		''' </summary>
		Protected Overloads Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
			If Not value.GetType.Equals(GetType(OutputVariable)) Then
				Throw New ArgumentException("value must derive from type OutputVariable.", "value")
			End If
		End Sub

		Protected Overloads Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
			If Not value.GetType.Equals(GetType(OutputVariable)) Then
				Throw New ArgumentException("value must derive from type OutputVariable.", "value")
			End If
		End Sub

		Protected Overloads Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
			If Not newValue.GetType.Equals(GetType(OutputVariable)) Then
				Throw New ArgumentException("newValue must derive from type OutputVariable.", "newValue")
			End If
		End Sub

		Protected Overloads Overrides Sub OnValidate(ByVal value As Object)
			If Not value.GetType.Equals(GetType(OutputVariable)) Then
				Throw New ArgumentException("value must derive from type OutputVariable.", "value")
			End If
		End Sub

		REM ' ====================================================================
		REM ' Constructors
		Public Sub New()
			MyBase.New()
		End Sub

	End Class
#End Region
