Imports com.qualavan.optquest

#Region " Error Handling Utilities "
Public Class OptQuestEx

#Region " Members "
	Private Shared _ShowDebug As Boolean
	Private Shared _CurrentFile As String
#End Region

#Region " Properties "
	Public Shared Property ShowDebug() As Boolean
		Get
			Return _ShowDebug
		End Get
		Set(ByVal Value As Boolean)
			_ShowDebug = Value
		End Set
	End Property

	Public Shared Property CurrentFile() As String
		Get
			Return _CurrentFile
		End Get
		Set(ByVal Value As String)
			_CurrentFile = Value
		End Set
	End Property
#End Region

#Region " Methods "
	''' <summary>
	''' The exception is always logged. The dialog appears only when ShowDebug is True.
	''' </summary>
	Public Shared Sub ShowException(ByVal ex As Exception)
		LogException(ex)
		If Not ShowDebug Then Exit Sub
		MessageBox.Show(ex.ToString, "Debug Info", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub

	Public Shared Sub ShowOQExException(ByVal oqex As com.qualavan.optquest.COptQuestException)
		LogOQException(oqex)
		If Not ShowDebug Then Exit Sub
		MessageBox.Show(oqex.Description, "Debug Info", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub

	Public Shared Sub LogException(ByVal theException As Exception)
		Try
			Dim fileName As String = System.IO.Path.GetTempPath & "Exception.log"
			' Appends to the log. Each entry is the current file, a timestamp, the exception text
			' and a blank line.
			Dim logFile As New System.IO.StreamWriter(fileName, True)
			logFile.WriteLine(CurrentFile)
			logFile.WriteLine(DateTime.Now.ToString)
			logFile.WriteLine(theException.ToString)
			logFile.WriteLine("  ")
			logFile.Close()
		Catch ex As Exception
		End Try
	End Sub

	Public Shared Sub LogOQException(ByVal theException As com.qualavan.optquest.COptQuestException)
		Try
			Dim fileName As String
			' OptQuest errors go to Exception.log in the working directory, while other exceptions
			' go to the temp folder.
			fileName = System.IO.Directory.GetCurrentDirectory & "\" & "Exception.log"
			Dim logFile As New System.IO.StreamWriter(fileName, True)
			logFile.WriteLine(CurrentFile)
			logFile.WriteLine(DateTime.Now.ToString)
			logFile.WriteLine(theException.Description)
			logFile.WriteLine("  ")
			logFile.Close()
		Catch ex As Exception
		End Try
	End Sub
#End Region

End Class
#End Region

#Region " Optimization Summary "
''' <summary>
''' Start and end times stay DateTime.MinValue unless SetOptStartTime and SetOptEndTime are called
''' before PrintSummary.
''' </summary>
Public Class OptSummary
	Protected m_Opt As Optimization
	Protected m_StartTime As DateTime
	Protected m_EndTime As DateTime
	Protected m_TotalSimulationTime As TimeSpan

	Public Sub New(ByVal opt As Optimization)
		Me.m_Opt = opt
	End Sub

	Public Sub SetOptStartTime()
		Me.m_StartTime = DateTime.Now
	End Sub

	Public Sub SetOptEndTime()
		Me.m_EndTime = DateTime.Now
	End Sub

	Public Sub PrintSummary(ByVal log As System.IO.StreamWriter)
		Dim bestSolution As COptQuestSolution = Me.m_Opt.GetBestSolution()
		' Writes nothing when the optimization has no best solution.
		If bestSolution Is Nothing Then
			Exit Sub
		End If
		log.WriteLine(" ")
		log.WriteLine("Optimization Summary")
		log.WriteLine("Optimization started at " & Me.m_StartTime.ToString() & " and ended at " & Me.m_EndTime.ToString())
		log.WriteLine("Best solution generated at simulation " & bestSolution.GetIteration().ToString() & " of " & Me.m_Opt.GetNumberofCompletedIterations().ToString() & " total simulations.")
		log.WriteLine(" ")
		' Flushed so the summary reaches the file even while the caller keeps the writer open.
		log.Flush()
	End Sub
End Class
#End Region

#Region " Double "
	''' <summary>
	''' Number wrapper that compares with a tolerance of EPSILON and formats per DisplayType,
	''' showing values at or beyond plus or minus Int32.MaxValue as infinity text.
	''' </summary>
	Public Class OQDouble
		REM ' ====================================================================
		REM ' Class that defines a numbers as OQDoubles with Utilities and formatting.
		REM '
		REM ' Date Created: Mon Jul 18 15:01:40 2005
		REM ' -- generated code by OMTV2 version 9.5
		Protected m_Value As Double
		Protected m_DisplayFormat As DisplayType

		REM ' ====================================================================
		REM ' Constants
		' Tolerance for double comparisons.
		Private Const EPSILON As Double = 5E-05
		Private Const INFINITY As Double = 2147483647 'System.Int32.MaxValue
		Private Const BIGETHRESHOLD As Double = 1000000
		Private Const SMALLETHRESHOLD As Double = 0.000001

		REM ' ====================================================================
		REM ' Constructors
		Public Sub New(ByVal dval As Double)
			Me.Value = dval
			Me.m_DisplayFormat = OQDouble.DisplayType.DISPLAY_DOUBLE
		End Sub

		Public Sub New(ByVal dval As Double, ByVal displayType As DisplayType)
			Me.Value = dval
			Me.m_DisplayFormat = displayType
		End Sub

		REM ' ====================================================================
		REM ' Private Helper Methods
		Protected Overridable ReadOnly Property MyStrings() As String
			Get
				Return "QualaVan.OptQuestNETApp.OQDoubleStrings"
			End Get
		End Property

		REM ' ====================================================================
		REM ' Public Properties
		Public Property Value() As Double
			Get
				Return Me.m_Value
			End Get
			Set(ByVal Value As Double)
				Me.m_Value = Value
				' This avoids things like -0.000
				' This is subject to numerical errors.
				If (EQ(0)) Then
					Me.m_Value = 0
				End If
			End Set
		End Property

		Public Property DisplayFormat() As DisplayType
			Get
				Return Me.m_DisplayFormat
			End Get
			Set(ByVal Value As DisplayType)
				Me.m_DisplayFormat = Value
			End Set
		End Property

		REM ' ====================================================================
		REM ' Public ReadOnly Properties
		Public ReadOnly Property IsInfinity() As Boolean
			Get
				Dim intValue As Double
				' Rounds before comparing, so 2147483646.6 rounds to 2147483647 and counts as
				' infinity. Math.Round rounds halves to even, so 2147483646.5 becomes 2147483646
				' and does not.
				intValue = Math.Round(Me.m_Value)
				If (intValue >= INFINITY) Or (intValue <= -INFINITY) Then
					Return True
				End If
				Return False
			End Get
		End Property

		REM ' ====================================================================
		REM ' Public Methods
		REM ' Greater than or equal..
		Public Function GE(ByVal value2 As Double) As Boolean
			' True when m_Value >= value2 - EPSILON, so 1.99996 GE 2 is true while 1.99996 GT 2 is
			' false.
			If ((Me.m_Value + EPSILON) >= value2) Then
				Return True
			End If
			Return False
		End Function

		REM ' Less than or equal
		Public Function LE(ByVal value2 As Double) As Boolean
			If ((Me.m_Value - EPSILON) <= value2) Then
				Return True
			End If
			Return False
		End Function

		REM ' Equality
		Public Function EQ(ByVal value2 As Double) As Boolean
			If (System.Math.Abs(Me.m_Value - value2) <= EPSILON) Then
				Return True
			End If
			Return False
		End Function

		REM ' Greater than.
		Public Function GT(ByVal value2 As Double) As Boolean
			' Strict tests need a margin beyond EPSILON, so GT and LT are never both true, and
			' neither is true whenever EQ is.
			If (Me.m_Value > (value2 + EPSILON)) Then
				Return True
			End If
			Return False
		End Function

		REM ' Less than.
		Public Function LT(ByVal value2 As Double) As Boolean
			If (Me.m_Value < (value2 - EPSILON)) Then
				Return True
			End If
			Return False
		End Function

		Public Overrides Function ToString() As String
			Dim intValue As Double
			intValue = Math.Round(Me.m_Value * 100 / 100)
			' If the given number is outside the allowed range display it as MINUS INFINITY or INFINITY
			If (intValue >= INFINITY) Or (intValue <= -INFINITY) Then
				If (GE(INFINITY)) Or (LE(-INFINITY)) Then
					' The resource lookup runs only for infinite values. Subclasses can point it
					' at another resource set through MyStrings.
					Dim RM As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
					If (GE(INFINITY)) Then
						Return RM.GetString("STR_MAXINFINITY")
					End If
					If (LE(-INFINITY)) Then
						Return RM.GetString("STR_MININFINITY")
					End If
				End If
			End If
			REM ' Check for BIG-E format
			If Not EQ(0) Then
				Dim absMeval As Double
				absMeval = Math.Abs(Me.m_Value)
				' Magnitudes of 1000000 or more use the "E" format whatever DisplayFormat says, so
				' 1234567 shows as 1.234567E+006. Zero skips this branch and uses DisplayFormat.
				If (absMeval >= BIGETHRESHOLD) Or (absMeval <= SMALLETHRESHOLD) Then
					Return Me.m_Value.ToString("E")
				End If
			End If
			' All formats use the current culture for the decimal separator.
			Select Case Me.m_DisplayFormat
				Case OQDouble.DisplayType.DISPLAY_DOUBLE
					Return Me.m_Value.ToString("F6")
				Case OQDouble.DisplayType.DISPLAY_INTEGER
					Return Me.m_Value.ToString("F0")
				Case OQDouble.DisplayType.DISPLAY_PERCENT
					Return Me.m_Value.ToString("F1") & "%"
				Case OQDouble.DisplayType.DISPLAY_DOLLAR
					' The sign follows the symbol, so -5 shows as $-5.00.
					Return "$" + Me.m_Value.ToString("F2")
				Case Else
					Return Me.m_Value.ToString("F6")
			End Select
		End Function

		''' <summary>
		''' Rounds by formatting with "F" n and parsing the text back, so 3.14159 with n = 2 gives
		''' 3.14. Both steps use the current culture.
		''' </summary>
		Public Function RoundToNPlaces(ByVal n As Integer) As Double
			Dim myString As String = "F" + n.ToString
			Dim retval As Double
			Dim str As String = Me.m_Value.ToString(myString)
			retval = Convert.ToDouble(str)
			Return retval
		End Function

		REM ' ====================================================================
		REM ' Constants
		Public Enum DisplayType
			DISPLAY_INTEGER
			DISPLAY_DOUBLE
			DISPLAY_PERCENT
			DISPLAY_DOLLAR
		End Enum
	End Class
#End Region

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
				' m_Name must not be Nothing, since Equals is called on it. The constructors set
				' it to "".
				If Not Me.m_Name.Equals(Value) Then
					' Modified is set only when the value actually changes, so setting the same
					' name again leaves it False.
					Me.m_Name = Value
					Me.m_Modified = True
				End If
			End Set
		End Property

		Public ReadOnly Property BracketedName() As String
			Get
				' Throws NullReferenceException while SimulationOutput is Nothing. NodeLabel
				' behaves the same way.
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

		Public ReadOnly Property AllowInclude() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Not serialized, so a deserialized instance starts with Modified False and OptQuestVar
		''' Nothing, as set by the parameterless constructor.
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
		''' The copy keeps the name, description and flags but not the OptQuest variables, which
		''' start as Nothing. Its SimulationOutput is built from the original's rather than shared
		''' with it.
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

		Protected Overloads Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
			' The type must match OutputVariable exactly, so a subclass instance throws here as
			' well.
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

		''' <summary>
		''' CollectionBase calls this before any insert, set or remove through List, so only
		''' OutputVariable instances reach the collection.
		''' </summary>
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
