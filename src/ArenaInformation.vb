' Turns XML text that describes a simulation model into two lists: SimulationVariables for
' controls (resources and variables) and SimulationOutputs for responses and statistics. ReadXML
' walks the elements in document order. For each element name it knows, it builds one object from
' the element's attributes and appends it, so list order follows document order. The constructor
' creates both lists empty, and ReadXML only ever appends to them, so calling it twice adds to
' what is already there. SimulationVariableCollection is a typed list that accepts only objects
' whose runtime type is exactly SimulationVariable.
Imports QualaVan.OptQuestNET
Imports System.Xml

''' <summary>
''' Typed list over CollectionBase. Each hook below compares the value's exact runtime type, so an
''' instance of a class derived from SimulationVariable is rejected with ArgumentException.
''' </summary>
Public Class SimulationVariableCollection
	Inherits System.Collections.CollectionBase

	''' <summary>
	''' An index outside 0 to Count-1 throws ArgumentOutOfRangeException from the underlying list.
	''' </summary>
	Default Public Property Item(ByVal Index As Integer) As SimulationVariable
		Get
			Return CType(List(Index), SimulationVariable)
		End Get
		Set(ByVal Value As SimulationVariable)
			List(Index) = Value
		End Set
	End Property

	''' <summary>
	''' Returns the zero-based position of the new item. CollectionBase runs OnValidate and OnInsert
	''' before storing, so a rejected value never enters the list.
	''' </summary>
	Public Function Add(ByVal Value As SimulationVariable) As Integer
		Return (List.Add(Value))
	End Function

	Public Function IndexOf(ByVal Value As SimulationVariable) As Integer
		Return (List.IndexOf(Value))
	End Function

	Public Sub Insert(ByVal Index As Integer, ByVal Value As SimulationVariable)
		List.Insert(Index, Value)
	End Sub

	Public Sub Remove(ByVal Value As SimulationVariable)
		List.Remove(Value)
	End Sub

	Public Function Contains(ByVal Value As SimulationVariable) As Boolean
		Return (List.Contains(Value))
	End Function

	Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
		If Not Value.GetType().Equals(GetType(SimulationVariable)) Then
			Throw New ArgumentException("value must derive from type SimulationVariable.", "value")
		End If
	End Sub

	Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
		If Not Value.GetType().Equals(GetType(SimulationVariable)) Then
			Throw New ArgumentException("value must derive from type SimulationVariable.", "value")
		End If
	End Sub

	''' <summary>
	''' Only the incoming value is checked; the value being replaced is not inspected.
	''' </summary>
	Protected Overrides Sub OnSet(ByVal Index As Integer, ByVal OldValue As Object, ByVal NewValue As Object)
		If Not NewValue.GetType().Equals(GetType(SimulationVariable)) Then
			Throw New ArgumentException("newValue must derive from type SimulationVariable.", "newValue")
		End If
	End Sub

	''' <summary>
	''' CollectionBase calls this before every add, insert, set and remove. A value of Nothing fails
	''' at GetType with NullReferenceException rather than ArgumentException.
	''' </summary>
	Protected Overrides Sub OnValidate(ByVal Value As Object)
		If Not Value.GetType().Equals(GetType(SimulationVariable)) Then
			Throw New ArgumentException("value must derive from type SimulationVariable.", "value")
		End If
	End Sub
End Class


''' <summary>
''' Holds the controls and responses read from one model description. Both public lists exist from
''' construction and are filled by ReadXML.
''' </summary>
Public Class ArenaInformation

	Public SimulationVariables As SimulationVariableCollection
	Public SimulationOutputs As SimulationOutputCollection

	' XML element and attribute names
	Const ELEMENT_RESOURCE As String = "Resource"
	''' <summary>
	''' ReadXML compares these names exactly and case-sensitively against reader.Name. Any other
	''' element, including enclosing container elements, is passed over.
	''' </summary>
	Const ELEMENT_VARCONTROL As String = "VariableControl"
	Const ELEMENT_VARRESPONSE As String = "VariableResponse"
	Const ELEMENT_DSTAT As String = "DStat"
	Const ELEMENT_CSTAT As String = "CStat"
	Const ELEMENT_TALLY As String = "Tally"
	Const ELEMENT_COUNTER As String = "Counter"
	Const ELEMENT_OUTPUT As String = "Output"

	''' <summary>
	''' These attributes are read with reader.Item, which returns Nothing when the attribute is
	''' absent. The Parse and Length calls below then throw, and the read stops.
	''' </summary>
	Const ATTR_NAME As String = "name"
	Const ATTR_NUMBER As String = "number"
	Const ATTR_CATEGORY As String = "category"
	Const ATTR_INITCAP As String = "initialcapacity"
	Const ATTR_CLEAR As String = "clearoption"
	Const ATTR_STARTINDEX As String = "startingvariableindex"
	Const ATTR_ENDINDEX As String = "endingvariableindex"
	Const ATTR_NUMDIMS As String = "numdimensions"
	Const ATTR_LOWERLIMIT1 As String = "firstlowerlimit"
	Const ATTR_UPPERLIMIT1 As String = "firstupperlimit"
	Const ATTR_LOWERLIMIT2 As String = "secondlowerlimit"
	Const ATTR_UPPERLIMIT2 As String = "secondupperlimit"
	Const ATTR_INITVALUE As String = "initialvalue"
	Const ATTR_DATATYPE As String = "datatype"
	Const ATTR_PROCESSID As String = "processID"

	Public Sub New()
		SimulationVariables = New SimulationVariableCollection
		SimulationOutputs = New SimulationOutputCollection
	End Sub

	''' <summary>
	''' s is the XML text itself, not a file path: this XmlTextReader overload parses the string as
	''' a whole document.
	''' </summary>
	Public Sub ReadXML(ByVal s As String)
		Dim reader As New XmlTextReader(s, XmlNodeType.Document, Nothing)
		' With no resolver, the reader does not fetch external DTDs or entities named in the text.
		reader.XmlResolver = Nothing
		Dim var As SimulationVariable
		Dim response As SimulationOutput
		Dim attrText As String

		' Any exception, such as a missing or non-numeric attribute, ends the whole read. Objects
		' appended before it stay in the lists, and the half-built one is dropped.
		Try
			While reader.Read()
				' Only start tags are examined, and their attributes are read while the reader is
				' positioned on the element.
				If reader.NodeType = XmlNodeType.Element Then
					Select Case reader.Name

						Case ELEMENT_RESOURCE
							' An element with no attributes at all is skipped silently.
							If reader.HasAttributes() Then
								var = New SimulationVariable
								var.Category = reader.Item(ATTR_CATEGORY)
								var.ControlName = reader.Item(ATTR_NAME)
								var.ControlType = SimulationVariable.SimulationVariableType.RESOURCE
								var.ArrayType = SimulationVariable.ArenaVarElementType.SINGLEELEMENT
								' A resource always needs a number and is always a single element,
								' so no index or limit attributes are read for it.
								var.SymbolNumber = Integer.Parse(reader.Item(ATTR_NUMBER))
								attrText = reader.Item(ATTR_INITCAP)
								' "Infinite", in exactly that case, becomes positive infinity. Any
								' other text goes to Double.Parse, which uses the current
								' culture's number format.
								If String.Compare(attrText, "Infinite") = 0 Then
									var.CurrentValue = Double.PositiveInfinity
								Else
									var.CurrentValue = Double.Parse(attrText)
								End If
								SimulationVariables.Add(var)
							End If

						Case ELEMENT_VARCONTROL
							If reader.HasAttributes() Then
								var = New SimulationVariable
								var.Category = reader.Item(ATTR_CATEGORY)
								var.ControlName = reader.Item(ATTR_NAME)
								var.ControlType = SimulationVariable.SimulationVariableType.VARIABLE
								attrText = reader.Item(ATTR_NUMBER)
								' An empty number attribute becomes -1, while a missing one makes
								' Length throw.
								If attrText.Length > 0 Then
									var.SymbolNumber = Integer.Parse(attrText)
								Else
									var.SymbolNumber = -1
								End If
								var.CurrentValue = 0.0
								attrText = reader.Item(ATTR_INITVALUE)
								If String.Compare(attrText, "Infinite") = 0 Then
									var.CurrentValue = Double.PositiveInfinity
								Else
									var.CurrentValue = Double.Parse(attrText)
								End If
								' All seven index and limit attributes are required, and each must
								' parse as an integer.
								var.StartIndex = Integer.Parse(reader.Item(ATTR_STARTINDEX))
								var.EndIndex = Integer.Parse(reader.Item(ATTR_ENDINDEX))
								var.NumDimensions = Integer.Parse(reader.Item(ATTR_NUMDIMS))
								var.Dim1LowerLimit = Integer.Parse(reader.Item(ATTR_LOWERLIMIT1))
								var.Dim1UpperLimit = Integer.Parse(reader.Item(ATTR_UPPERLIMIT1))
								var.Dim2LowerLimit = Integer.Parse(reader.Item(ATTR_LOWERLIMIT2))
								var.Dim2UpperLimit = Integer.Parse(reader.Item(ATTR_UPPERLIMIT2))

								' With no dimensions, the variable is a single element whose
								' symbol is its starting index, replacing the number read above.
								' For example, numdimensions 0 with startingvariableindex 7 gives
								' SymbolNumber 7 whatever the number attribute held.
								If var.NumDimensions > 0 Then
									var.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY
								Else
									var.ArrayType = SimulationVariable.ArenaVarElementType.SINGLEELEMENT
									var.SymbolNumber = var.StartIndex
								End If

								SimulationVariables.Add(var)
							End If

						' A response variable follows the same number and array rules as a control
						' variable, but its DataType is the fixed text Variable rather than an
						' attribute.
						Case ELEMENT_VARRESPONSE
							If reader.HasAttributes() Then
								response = New SimulationOutput
								response.Category = reader.Item(ATTR_CATEGORY)
								response.ResponseName = reader.Item(ATTR_NAME)
								response.ResponseType = SimulationOutput.SimulationOutputType.VARIABLE
								response.DataType = "Variable"

								attrText = reader.Item(ATTR_NUMBER)
								If attrText.Length > 0 Then
									response.SymbolNumber = Integer.Parse(attrText)
								Else
									response.SymbolNumber = -1
								End If

								' AddArrayElementOutputVariable numbers an array element from
								' StartIndex and Dim1UpperLimit. For example, start 10 and first
								' upper limit 3 give element (2,2) the symbol 10 + 3*1 + 2 - 1 =
								' 14.
								response.StartIndex = Integer.Parse(reader.Item(ATTR_STARTINDEX))
								response.EndIndex = Integer.Parse(reader.Item(ATTR_ENDINDEX))
								response.NumDimensions = Integer.Parse(reader.Item(ATTR_NUMDIMS))
								response.Dim1LowerLimit = Integer.Parse(reader.Item(ATTR_LOWERLIMIT1))
								response.Dim1UpperLimit = Integer.Parse(reader.Item(ATTR_UPPERLIMIT1))
								response.Dim2LowerLimit = Integer.Parse(reader.Item(ATTR_LOWERLIMIT2))
								response.Dim2UpperLimit = Integer.Parse(reader.Item(ATTR_UPPERLIMIT2))

								' An array keeps the number attribute (or -1) as its SymbolNumber,
								' while a single element takes StartIndex instead.
								If response.NumDimensions > 0 Then
									response.ArrayType = SimulationOutput.ArenaOutElementType.ARRAY
								Else
									response.ArrayType = SimulationOutput.ArenaOutElementType.SINGLEELEMENT
									response.SymbolNumber = response.StartIndex
								End If

								SimulationOutputs.Add(response)
							End If

						' DStat, CStat, Tally, Counter and Output differ only in ResponseType.
						' Each is a single element with a required number, and datatype and
						' processID are stored as read, which is Nothing if absent.
						Case ELEMENT_DSTAT
							If reader.HasAttributes() Then
								response = New SimulationOutput
								response.Category = reader.Item(ATTR_CATEGORY)
								response.ResponseName = reader.Item(ATTR_NAME)
								response.ResponseType = SimulationOutput.SimulationOutputType.DSTAT
								response.ArrayType = SimulationOutput.ArenaOutElementType.SINGLEELEMENT
								response.SymbolNumber = Integer.Parse(reader.Item(ATTR_NUMBER))
								response.DataType = reader.Item(ATTR_DATATYPE)
								response.ProcessID = reader.Item(ATTR_PROCESSID)
								SimulationOutputs.Add(response)
							End If

						Case ELEMENT_CSTAT
							If reader.HasAttributes() Then
								response = New SimulationOutput
								response.Category = reader.Item(ATTR_CATEGORY)
								response.ResponseName = reader.Item(ATTR_NAME)
								response.ResponseType = SimulationOutput.SimulationOutputType.CSTAT
								response.ArrayType = SimulationOutput.ArenaOutElementType.SINGLEELEMENT
								response.SymbolNumber = Integer.Parse(reader.Item(ATTR_NUMBER))
								response.DataType = reader.Item(ATTR_DATATYPE)
								response.ProcessID = reader.Item(ATTR_PROCESSID)
								SimulationOutputs.Add(response)
							End If

						Case ELEMENT_TALLY
							If reader.HasAttributes() Then
								response = New SimulationOutput
								response.Category = reader.Item(ATTR_CATEGORY)
								response.ResponseName = reader.Item(ATTR_NAME)
								response.ResponseType = SimulationOutput.SimulationOutputType.TALLY
								response.ArrayType = SimulationOutput.ArenaOutElementType.SINGLEELEMENT
								response.SymbolNumber = Integer.Parse(reader.Item(ATTR_NUMBER))
								response.DataType = reader.Item(ATTR_DATATYPE)
								response.ProcessID = reader.Item(ATTR_PROCESSID)
								SimulationOutputs.Add(response)
							End If

						Case ELEMENT_COUNTER
							If reader.HasAttributes() Then
								response = New SimulationOutput
								response.Category = reader.Item(ATTR_CATEGORY)
								response.ResponseName = reader.Item(ATTR_NAME)
								response.ResponseType = SimulationOutput.SimulationOutputType.COUNTER
								response.ArrayType = SimulationOutput.ArenaOutElementType.SINGLEELEMENT
								response.SymbolNumber = Integer.Parse(reader.Item(ATTR_NUMBER))
								response.DataType = reader.Item(ATTR_DATATYPE)
								response.ProcessID = reader.Item(ATTR_PROCESSID)
								SimulationOutputs.Add(response)
							End If

						' OUTPUT is the response type AddArrayElementOutputVariable matches when
						' it looks for an element already in the problem definition.
						Case ELEMENT_OUTPUT
							If reader.HasAttributes() Then
								response = New SimulationOutput
								response.Category = reader.Item(ATTR_CATEGORY)
								response.ResponseName = reader.Item(ATTR_NAME)
								response.ResponseType = SimulationOutput.SimulationOutputType.OUTPUT
								response.ArrayType = SimulationOutput.ArenaOutElementType.SINGLEELEMENT
								response.SymbolNumber = Integer.Parse(reader.Item(ATTR_NUMBER))
								response.DataType = reader.Item(ATTR_DATATYPE)
								response.ProcessID = reader.Item(ATTR_PROCESSID)
								SimulationOutputs.Add(response)
							End If

					End Select
				End If
			End While
		Catch ex As Exception
			' The error is shown here and not rethrown, so the caller cannot tell a partial read
			' from a complete one.
			OptQuestEx.ShowException(ex)
		End Try
	End Sub
End Class
