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
			Dim formatString As String = "F" + n.ToString
			Dim str As String = Me.m_Value.ToString(formatString)
			Return Convert.ToDouble(str)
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
