' Imports a line-oriented optimization text file into a ProblemDefinition. The first line must
' contain a product marker string. After that, sections are read strictly in sequence from one
' StreamReader: variables, linear constraints, the objective with its requirements, and finally an
' options block that follows an asterisk marker line. Each section reader catches and shows its
' own exceptions, so a malformed section is reported and reading continues from wherever the
' reader stopped. The _constraintIndex counter is shared by the linear-constraint and requirement
' steps, so generated constraint names are numbered in one sequence across both.
Imports System.IO

Public Class VB6File

    ''' <summary>
    ''' Running suffix for generated constraint names, starting at 1. It is never reset, so a second
    ''' ReadVB6File call on the same instance continues the numbering.
    ''' </summary>
    Private _constraintIndex As Integer = 1

    ''' <summary>
    ''' Resource table base name that CreateConstraint and CreateRequirement use to fetch the
    ''' STR_CONSTRAINT name prefix.
    ''' </summary>
    Protected ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaVB6Strings"
        End Get
    End Property
    Public Sub New()
    End Sub

    Private Const PRODUCTNAME As String = "Arena Model"
    Private Const RESOURCE As String = "Resource"
    Private Const DISCRETE As String = "Discrete"
    Private Const MAXIMIZE As String = "Maximize"
    Private Const OUTPUT As String = "Output"
    Private Const TALLY As String = "Tally"
    Private Const COUNTER As String = "Counter"
    Private Const DSTAT As String = "Dstat"
    Private Const VARIABLE As String = "Variable"
    Private Const ASTERISKS As String = "****"

    '-------------------------------------------------------------------------------------
    ' Main entry point to process the file
    Public Sub ReadVB6File(ByVal filePath As String, ByVal problem As ProblemDefinition)
        Try
            Using sr As New StreamReader(filePath)
                Dim strFirstLine As String = sr.ReadLine
                ' A first line without the marker stops the import before anything is added to the
                ' problem. An empty file makes ReadLine return Nothing, and the resulting
                ' exception is likewise shown and rethrown.
                If (strFirstLine.IndexOf(PRODUCTNAME) < 0) Then
                    Dim ex As New System.Exception("This does not appear to be a valid Arena optimization file")
                    Throw ex
                End If

                ' The flag is set before any section is parsed, so it stays True even if a later
                ' section fails.
                problem.VB6OptFile = True
                ' Order matters: each reader consumes its own lines from the shared reader, and
                ' CreateConstraint pairs coefficients with the variables already added to
                ' problem.DecisionVars.
                ReadVariables(sr, problem)
                ReadConstraints(sr, problem)
                ReadObjectiveAndRequirements(sr, problem)
                ReadOptions(sr, problem)
            End Using
        Catch ex As Exception
            ShowException(ex)
            Throw ex
        End Try

    End Sub
    '-------------------------------------------------------------------------------------
    'Read variable information
    Private Sub ReadVariables(ByVal sr As StreamReader, ByVal problem As ProblemDefinition)
        Dim i As Integer
        Dim strLine As String
        Dim iCount As Integer
        Dim ex As Exception
        Try
            'Read a count of the variables
            strLine = sr.ReadLine
            'Convert it to an Int..if this fails, we'll get an exception
            iCount = Convert.ToInt32(strLine)
            ' If the count line is not an integer, no variable lines are consumed, so
            ' ReadConstraints then reads the first variable line as its own count. A bad variable
            ' line is handled inside CreateVariable, and the loop continues.
            For i = 0 To iCount - 1
                strLine = sr.ReadLine
                CreateVariable(strLine, problem)
            Next
        Catch ex
            ShowException(ex)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    'Create decision variables
    Private Sub CreateVariable(ByVal line As String, ByVal problem As ProblemDefinition)
        Dim startPoint As Integer = 0
        Dim index As Integer
        Dim strValue As String
        Dim decVariable As DecisionVariable
        Dim numDimensions As Integer

        Try
            'Allocate the new variable
            decVariable = problem.AddVariable

            decVariable.SimulationVar = New SimulationVariable

            'On the first line, the variable name is first
            startPoint = line.IndexOf("]")
            ' Starting the comma search at "]" skips the comma inside an index such as
            ' "Buffer[2,3]". Math.Max turns the -1 of a bracketless name into 0.
            startPoint = Math.Max(startPoint, 0)
            index = line.IndexOf(",", startPoint)
            strValue = line.Substring(0, index)
            decVariable.Name = strValue.Trim

            'Need to append this value checking on the array bounds
            ParseIndexedName(decVariable.Name, _
                decVariable.SimulationVar.ControlName, _
                decVariable.SimulationVar.Dim1, _
                decVariable.SimulationVar.Dim2)

            'FIx Array issues..if dim1 or dim2 is < 0 in Arena VB6 it
            'Is Constant
            If decVariable.SimulationVar.Dim1 < 0 And _
                    decVariable.SimulationVar.Dim2 < 0 Then

                numDimensions = 0
            ElseIf decVariable.SimulationVar.Dim2 < 0 Then
                numDimensions = 1
            Else
                numDimensions = 2
            End If
            ' Both indices negative gives 0 dimensions, and only Dim2 negative gives 1. Any other
            ' case gives 2, including a negative Dim1 with a non-negative Dim2.
            decVariable.SimulationVar.NumDimensions = numDimensions

            If numDimensions = 0 Then
                decVariable.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.SINGLEELEMENT
            Else
                decVariable.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAYELEMENT
            End If


            ' Second field: any text containing "Resource" marks a resource control, and
            ' everything else becomes a variable.
            startPoint = index + 1
            index = line.IndexOf(",", startPoint)
            strValue = line.Substring(startPoint, index - startPoint)
            If strValue.IndexOf(RESOURCE) >= 0 Then
                decVariable.SimulationVar.ControlType = SimulationVariable.SimulationVariableType.RESOURCE
            Else
                decVariable.SimulationVar.ControlType = SimulationVariable.SimulationVariableType.VARIABLE
            End If

            'Get the Lower Bound
            startPoint = index + 1
            index = line.IndexOf(",", startPoint)
            strValue = line.Substring(startPoint, index - startPoint)
            decVariable.LowerBound = Convert.ToDouble(strValue)

            'Get the Suggested Value
            startPoint = index + 1
            ' An empty or non-numeric suggested value falls back to the lower bound parsed just
            ' above.
            Try
                index = line.IndexOf(",", startPoint)
                strValue = line.Substring(startPoint, index - startPoint)
                decVariable.SuggestedValue = Convert.ToDouble(strValue)
            Catch ex As Exception
                decVariable.SuggestedValue = decVariable.LowerBound
            End Try

            'Get the Upper Bound
            startPoint = index + 1
            index = line.IndexOf(",", startPoint)
            strValue = line.Substring(startPoint, index - startPoint)
            decVariable.UpperBound = Convert.ToDouble(strValue)

            'Get the variable type and units
            startPoint = index + 1
            ' The remainder after the upper bound is neither trimmed nor split. For example, for
            ' "Discrete (0.5)" (length 14, "(" at 9), iLen = 14 - 9 - 2 = 3, which yields "0.5".
            ' This relies on ")" being the final character.
            strValue = line.Substring(startPoint)
            If strValue.IndexOf(DISCRETE) >= 0 Then
                decVariable.Type = DecisionVariable.VariableType.VARDISCRETE
                startPoint = strValue.IndexOf("(")
                Dim iLen As Integer = strValue.Length - startPoint - 2
                strValue = strValue.Substring(startPoint + 1, iLen)
                decVariable.DiscreteStepSize = Convert.ToDouble(strValue)
            Else
                decVariable.Type = DecisionVariable.VariableType.VARCONTINUOUS
            End If

        Catch ex As Exception
            ShowException(ex)
        End Try

    End Sub
    '-------------------------------------------------------------------------------------
    ' Deal with Variables with indices. Given the full name of a possibly indexed variable or array element,
    ' this returns the name of the variable or array and the indices and floats, if any
    Private Sub ParseIndexedName(ByVal varName As String, ByRef name As String, ByRef index1 As Integer, ByRef index2 As Integer)
        Try
            ' A name without "[" is returned whole, with both indices set to -1, which callers
            ' read as a scalar.
            Dim index As Integer = varName.IndexOf("[")
            If index = -1 Then
                name = varName
                index1 = -1
                index2 = -1
                Exit Sub
            End If

            name = varName.Substring(0, index)
            name = name.Trim

            'Look for a comma after the opening bracket to tell one index from two
            Dim commaIndex As Integer = varName.IndexOf(",", index)
            ' The first "]" ends the index text. For "Q[2,3]": "[" is at 1, the comma at 3 and "]"
            ' at 5, so index1 is Substring(2, 1) = "2" and index2 is Substring(4, 1) = "3".
            Dim closeIndex As Integer = varName.IndexOf("]")

            If commaIndex > 0 Then
                Dim indexAString As String = varName.Substring(index + 1, commaIndex - index - 1)
                index1 = Convert.ToInt32(indexAString)

                Dim indexBString As String = varName.Substring(commaIndex + 1, closeIndex - commaIndex - 1)
                index2 = Convert.ToInt32(indexBString)
            Else
                ' this is 1 dimensional (indicated by index 2 = -1)
                index2 = -1
                Dim indexAString As String = varName.Substring(index + 1, closeIndex - index - 1)
                index1 = Convert.ToInt32(indexAString)
            End If
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    'Read constraint information
    Private Sub ReadConstraints(ByVal sr As StreamReader, ByVal problem As ProblemDefinition)
        Dim i As Integer
        Dim strLine As String
        Dim iCount As Integer

        Try
            'Read a count of the constraints
            strLine = sr.ReadLine
            'Convert it to an Int..if this fails, we'll get an exception
            iCount = Convert.ToInt32(strLine)
            ' Same count-then-lines pattern as ReadVariables. A bad constraint line is handled
            ' inside CreateConstraint, so the remaining lines are still read.
            For i = 0 To iCount - 1
                strLine = sr.ReadLine
                CreateConstraint(strLine, problem)
            Next
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    'Create constraints
    Private Sub CreateConstraint(ByVal line As String, ByVal problem As ProblemDefinition)
        Dim constraint As Constraint
        Dim index As Integer
        Dim strValue As String
        Dim strExpression As String
        Dim startPoint As Integer = 0

        Try
            Dim i As Integer

            Dim rmStrings As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
            strExpression = ""
            ' Only included variables consume a comma-terminated coefficient field, taken in
            ' DecisionVars order. An excluded variable has no field in the line.
            For i = 0 To problem.DecisionVars.Count - 1
                If problem.DecisionVars(i).Included = True Then
                    index = line.IndexOf(",", startPoint)
                    strValue = line.Substring(startPoint, index - startPoint)
                    startPoint = index + 1

                    ' The Integer length converts to Boolean, so only a zero-length field drops
                    ' the variable from the expression. A field of spaces is kept.
                    If strValue.Length Then
                        strExpression &= strValue & " * " & problem.DecisionVars(i).BracketedName & " + "
                    End If
                End If
            Next
            'Remove the last " + "
            strExpression = strExpression.Remove(strExpression.Length - 3, 3)

            'Get the operator
            strValue = line.Substring(startPoint, 1)
            Const ltORle As String = "<"
            Const eq As String = "="

            ' For example, with two included variables and the line "2,3,<,10", the result is "2 *
            ' X + 3 * Y<=10", where X and Y are the variables' bracketed names. "=" gives "=", and
            ' any other character, including ">", gives ">=".
            If strValue.IndexOf(ltORle) > -1 Then
                strExpression &= "<="
            ElseIf strValue.IndexOf(eq) > -1 Then
                strExpression &= "="
            Else
                strExpression &= ">="
            End If
            ' Skips the operator character and the one character after it. The rest of the line is
            ' appended unparsed as the right-hand side.
            startPoint = startPoint + 2

            strValue = line.Substring(startPoint)
            strExpression &= strValue

            ' The constraint is added only after the whole expression is built, so a line that
            ' fails to parse adds nothing.
            constraint = problem.AddConstraint
            constraint.Name = rmStrings.GetString("STR_CONSTRAINT") & _constraintIndex.ToString
            _constraintIndex += 1
            constraint.LinearExpression = True
            constraint.Expression = strExpression
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    'Read objective information and create Requirements
    Private Sub ReadObjectiveAndRequirements(ByVal sr As StreamReader, ByVal problem As ProblemDefinition)
        Dim i As Integer
        Dim strLine As String
        Dim bMaximize As Boolean
        Dim objective As Objective
        Dim outputVar As OutputVariable
        Dim startPoint As Integer = 0
        Dim commaIndex As Integer
        Dim strValue As String
        Dim iNumRequirements As Integer

        Try
            'read the objective datatype
            strLine = sr.ReadLine
            ' "Maximize" anywhere in the line selects maximization, and any other text minimizes.
            If strLine.IndexOf(MAXIMIZE) >= 0 Then
                bMaximize = True
            Else
                bMaximize = False
            End If



            'Read a count of requirements
            strLine = sr.ReadLine
            'Convert it to an Int..if this fails, we'll get an exception..subtract 1 cause one of them's the objective
            iNumRequirements = Convert.ToInt32(strLine)

            ' With a count of 0, no objective is created and no requirement lines are read.
            ' ReadOptions still scans ahead to its marker.
            If iNumRequirements = 0 Then
                Return
            End If


            ' The first requirement line describes the objective: its output variable is created
            ' here, and its bracketed name becomes the objective expression.
            objective = problem.AddObjective
            objective.Maximize = bMaximize

            strLine = sr.ReadLine()
            ' As in CreateRequirement, the comma that ends the name is searched for after "]", so
            ' a comma inside "[1,2]" is not taken as the separator. startPoint is still 0 here.
            commaIndex = strLine.IndexOf(",", Math.Max(strLine.IndexOf("]"), 0))
            ' Because startPoint is 0, the length commaIndex takes exactly the text before the
            ' separating comma.
            strValue = strLine.Substring(startPoint, commaIndex)
            outputVar = problem.AddOutputVariable
            outputVar.Name = strValue.Trim()

            'Need to append this value checking on array indexing
            outputVar.SimulationOutput = New SimulationOutput
            FillOutputVariable(outputVar.Name, outputVar.SimulationOutput)
            objective.Expression = outputVar.BracketedName

            'Get Requirement Type
            startPoint = commaIndex + 1
            commaIndex = strLine.IndexOf(",", startPoint)
            strValue = strLine.Substring(startPoint, commaIndex - startPoint)

            ' The response type is the text from the first double space, trimmed. Without a double
            ' space, Substring(-1) throws, and the remaining requirement lines are not read here.
            ' ReadOptions then skips them while scanning for its marker.
            startPoint = strValue.IndexOf("  ")
            strValue = strValue.Substring(startPoint)
            strValue = strValue.Trim
            outputVar.SimulationOutput.ResponseType = SimOutputTypeFromText(strValue)

            'Subtract 1 cause we just did the objective
            iNumRequirements = iNumRequirements - 1
            ' The count included the objective line, so this loop reads the requirement lines that
            ' remain.
            For i = 0 To iNumRequirements - 1
                strLine = sr.ReadLine
                CreateRequirement(strLine, problem)
            Next

        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    'Create a Requirement
    Private Sub CreateRequirement(ByVal line As String, ByVal problem As ProblemDefinition)
        Dim startPoint As Integer = 0
        Dim index As Integer
        Dim strValue As String
        Dim c As Constraint
        Dim requirement As OutputVariable
        Dim llower, lupper As Double

        Dim strLower As String = ""
        Dim strUpper As String = ""
        Dim strMove As String
        Dim lowMove As Boolean = False
        Dim upperMove As Boolean = False
        Dim numSteps, j As Integer
        Dim move, boundValue As Double
        Try
            Dim rmStrings As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)

            'Create the constraint for the the RHS side of the simulation
            requirement = problem.AddOutputVariable
            requirement.SimulationOutput = New SimulationOutput
            startPoint = line.IndexOf("]")
            startPoint = Math.Max(startPoint, 0)
            index = line.IndexOf(",", startPoint)
            strValue = line.Substring(0, index)
            requirement.Name = strValue.Trim()

            'Need to append this value checking on array indexing
            FillOutputVariable(requirement.Name, requirement.SimulationOutput)

            startPoint = index + 1
            index = line.IndexOf(",", startPoint)
            strValue = line.Substring(startPoint, index - startPoint)
            startPoint = strValue.IndexOf("  ")
            strValue = strValue.Substring(startPoint)
            strValue = strValue.Trim
            requirement.SimulationOutput.ResponseType = SimOutputTypeFromText(strValue)

            startPoint = index + 1
            index = line.IndexOf(",", startPoint)
            strValue = line.Substring(startPoint, index - startPoint)
            ' Bounds are kept as text and written verbatim into the constraint expressions, so
            ' they are not checked as numbers unless they are stepped.
            If (strValue.Length) Then
                strLower = strValue
            End If

            startPoint = index + 1
            index = line.IndexOf(",", startPoint)
            ' No comma after the upper bound means the line has no move-flag or step-count fields.
            If (index < 0) Then
                strValue = line.Substring(startPoint)
            Else
                strValue = line.Substring(startPoint, index - startPoint)
            End If
            If (strValue.Length) Then
                strUpper = strValue
            End If

            'Check if we got the final parameters
            If (index > -1) Then
                'Check if a varying value
                startPoint = index + 1
                index = line.IndexOf(",", startPoint)
                strValue = line.Substring(startPoint, index - startPoint)
                If (strValue.Length) Then
                    strMove = strValue
                    j = Convert.ToInt32(strMove)
                    ' A flag of 1 steps the lower bound and -1 steps the upper bound. Any other
                    ' value keeps both bounds fixed.
                    If (j = 1) Then
                        lowMove = True
                    ElseIf (j = -1) Then
                        upperMove = True
                    Else
                        upperMove = False
                        lowMove = False
                    End If
                End If

                'Get the number of steps
                startPoint = index + 1
                strValue = line.Substring(startPoint)
                If (strValue.Length) Then
                    ' If the step field is empty, numSteps stays 0.
                    numSteps = Convert.ToInt32(strValue)
                End If
            End If

            'Need to create the constraint correctly-only a little bit different
            'then what's done in the Arena world
            If (lowMove Or upperMove) Then
                'Need to create the Arena constraints -- going to make a bunch
                c = problem.AddConstraint
                c.Name = rmStrings.GetString("STR_CONSTRAINT") & _constraintIndex.ToString
                _constraintIndex += 1
                c.LinearExpression = False

                Dim iIndex As Integer

                llower = Convert.ToDouble(strLower)
                lupper = Convert.ToDouble(strUpper)
                ' For example, lower 10, upper 20 and 3 steps give move = 5. Stepping the upper
                ' bound gives "[name] <= (20, 15, 10)", and stepping the lower bound gives "(10,
                ' 15, 20) <= [name]". With fewer than 2 steps the loop does not run, and the list
                ' holds only the starting bound.
                move = (lupper - llower) / (numSteps - 1)
                If (upperMove) Then
                    'Do a Bunch of constraints
                    boundValue = lupper
                    c.Expression = "[" & requirement.Name & "] <= (" & boundValue.ToString
                    For iIndex = 0 To numSteps - 2
                        boundValue = boundValue - move
                        c.Expression &= ", " & boundValue.ToString
                    Next
                    c.Expression &= ")"
                Else
                    'Do a Bunch of constraints
                    boundValue = llower
                    c.Expression = "(" & boundValue.ToString
                    For iIndex = 0 To numSteps - 2
                        boundValue = boundValue + move
                        c.Expression &= ", " & boundValue.ToString
                    Next
                    c.Expression &= ") <= [" & requirement.Name & "]"
                End If

            Else
                ' Fixed bounds give one constraint per non-empty bound: "lower <= [name]" and
                ' "[name] <= upper". With both bounds empty, only the output variable is added.
                If (strLower IsNot Nothing) AndAlso (strLower.Length > 0) Then
                    c = problem.AddConstraint
                    c.Name = rmStrings.GetString("STR_CONSTRAINT") & _constraintIndex.ToString
                    _constraintIndex += 1
                    c.LinearExpression = False
                    c.Expression = strLower & " <= "
                    c.Expression &= "[" & requirement.Name & "]"
                End If
                If (strUpper IsNot Nothing) AndAlso (strUpper.Length > 0) Then


                    c = problem.AddConstraint
                    c.Name = rmStrings.GetString("STR_CONSTRAINT") & _constraintIndex.ToString
                    _constraintIndex += 1
                    c.LinearExpression = False


                    ' A new constraint's expression starts as "", so these appends build "[name]
                    ' <= upper" from scratch.
                    c.Expression &= "[" & requirement.Name & "]"
                    c.Expression &= " <= " & strUpper
                End If
            End If

        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------    
    Private Sub FillOutputVariable(ByVal fullName As String, ByVal simvar As SimulationOutput)
        Dim numDimensions As Integer
        Try
            ' Uses the same dimension rule as CreateVariable: both indices negative means a single
            ' element, and anything else means an array element.
            ParseIndexedName(fullName, simvar.ResponseName, simvar.Dim1, simvar.Dim2)
            If simvar.Dim1 < 0 AndAlso simvar.Dim2 < 0 Then
                numDimensions = 0
            ElseIf simvar.Dim2 < 0 Then
                numDimensions = 1
            Else
                numDimensions = 2
            End If
            simvar.NumDimensions = numDimensions

            If numDimensions = 0 Then
                simvar.ArrayType = SimulationOutput.ArenaOutElementType.SINGLEELEMENT

            Else
                simvar.ArrayType = SimulationOutput.ArenaOutElementType.ARRAYELEMENT
            End If
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub
    '-------------------------------------------------------------------------------------   
    Private Function SimOutputTypeFromText(ByVal text As String) As SimulationOutput.SimulationOutputType
        Try
            ' Comparisons are exact and case-sensitive. Any text that matches none of the five
            ' names yields UNKNOWN.
            If String.Compare(text, OUTPUT) = 0 Then
                Return SimulationOutput.SimulationOutputType.OUTPUT
            ElseIf String.Compare(text, TALLY) = 0 Then
                Return SimulationOutput.SimulationOutputType.TALLY
            ElseIf String.Compare(text, COUNTER) = 0 Then
                Return SimulationOutput.SimulationOutputType.COUNTER
            ElseIf String.Compare(text, DSTAT) = 0 Then
                Return SimulationOutput.SimulationOutputType.DSTAT
            ElseIf String.Compare(text, VARIABLE) = 0 Then
                Return SimulationOutput.SimulationOutputType.VARIABLE
            End If
            Return SimulationOutput.SimulationOutputType.UNKNOWN
        Catch ex As Exception
            ShowException(ex)
        End Try

    End Function

    '-------------------------------------------------------------------------------------
    Private Sub ReadOptions(ByVal sr As StreamReader, ByVal problem As ProblemDefinition)
        Try
            Dim strLine As String
            ' Skips lines until one contains "****" at a position greater than 0, so a line that
            ' starts with the asterisks does not end the scan.
            While sr.Peek() >= 0
                strLine = sr.ReadLine
                If strLine.IndexOf(ASTERISKS) > 0 Then
                    Exit While
                End If
            End While

            'Skip over this line
            If sr.Peek < 0 Then
                Return
            End If
            ' After the marker, values sit at fixed line positions: one skipped line, three more
            ' skipped, the auto-stop line, three skipped, tolerance, error control, and confidence
            ' percent. Then come label-and-value pairs for the minimum and the maximum
            ' replications.
            strLine = sr.ReadLine
            'Skip over some more lines
            strLine = sr.ReadLine
            strLine = sr.ReadLine
            strLine = sr.ReadLine

            'Whether to AutoStop or not
            strLine = sr.ReadLine
            ' "True" anywhere in the line turns auto-stop on.
            If strLine.IndexOf("True") >= 0 Then
                problem.Options.AutoStop = True
            Else
                problem.Options.AutoStop = False
            End If

            'Skip over some more lines
            strLine = sr.ReadLine
            strLine = sr.ReadLine
            strLine = sr.ReadLine

            'Get the tolerance percent (0-100%)
            strLine = sr.ReadLine
            ' Tolerance is stored as read, while the confidence percent below is scaled to a
            ' fraction.
            problem.Options.Tolerance = Convert.ToDouble(strLine)

            'Get the error control type
            strLine = sr.ReadLine
            ' A positive value selects varying replications, and zero or a negative value selects
            ' fixed replications.
            If (Convert.ToDouble(strLine) > 0) Then
                problem.Options.ErrorControl = Options.ErrorControlType.VARYREPLICATIONS
            Else
                problem.Options.ErrorControl = Options.ErrorControlType.FIXEDREPLICATIONS
            End If

            'Get the confidence level error percent (0-100%)
            strLine = sr.ReadLine
            ' For example, 5 in the file is stored as 0.05.
            problem.Options.ConfidenctErrorPct = Convert.ToDouble(strLine) / 100

            'Get the minimum number of replications
            strLine = sr.ReadLine
            strLine = sr.ReadLine()
            Dim iMinReps As Integer = Convert.ToInt32(strLine)
            ' The minimum is raised to at least 3 and used for both the fixed and the minimum
            ' replication counts; for example, 1 becomes 3.
            iMinReps = Math.Max(3, iMinReps)
            problem.Options.NumFixedReplications = iMinReps
            problem.Options.NumMinimumReplications = iMinReps

            'Get the maximum number of replications
            strLine = sr.ReadLine
            strLine = sr.ReadLine()
            Dim iMaxReps As Integer = Convert.ToInt32(strLine)
            ' The maximum is raised to at least 6; for example, 4 becomes 6.
            iMaxReps = Math.Max(6, iMaxReps)
            problem.Options.NumMaximumReplications = iMaxReps

            'Set the Stop Control Type
            If problem.Options.AutoStop = False AndAlso problem.Options.IterationCountStop = False Then
                problem.Options.ManualStop = True
            End If
        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
End Class
