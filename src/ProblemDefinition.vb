Option Strict On
Option Explicit On

Imports System.Xml.Serialization
Imports QualaVan.OptQuestNET

<XmlRoot("ProblemDefinition")> Public Class ProblemDefinition

    ' State variables used while loading a VB6 optimization file (old file format)
    Private _ModelName As String = "" 	    ' The simulation model file name
    Private _LoadFailed As Boolean = False  ' Flag used while loading to check for a new format file
    Private _VB6OptFile As Boolean = False  ' Flag used while loading to check for a old format file
    Private _Modified As Boolean = False    ' Flag used to track if the problem definition has been modified
    Private _VaryingBoundsConstraint As com.qualavan.optquest.COptQuestStringConstraint = Nothing ' Temp constraint for varying bounds variables

    ' The collection of decision variables for this problem definition
    Public DecisionVars As New DecisionVariableCollection

    ' The collection of output variables for this problem definition
    Public OutputVars As New OutputVariableCollection

    ' The collection of constraints for this problem definition
    Public Constraints As New ConstraintCollection

    ' The collection of objectives for this problem definition
    Public Objectives As New ObjectiveCollection

    ' The collection of suggested solutions for this problem definition
    Public SuggestedSolutions As New SuggesetedSolutionCollection

    ' The options used by this problem definition
    Public Options As New Options

    Private _ResultsFile As String ' The name of the results file for this optimization problem
    Private _Debug As Boolean ' Whether or not to turn on debugging during optimization

    Sub New()
        Debug = False
    End Sub

    Public Property Debug() As Boolean
        Get
            Return _Debug
        End Get
        Set(ByVal Value As Boolean)
            _Debug = Value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return _ModelName
        End Get
        Set(ByVal Value As String)
            _ModelName = Value
        End Set
    End Property

    ''' <summary>
    ''' Suggested solutions and options are not counted, so a problem holding only those still
    ''' reports empty.
    ''' </summary>
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Check to see if the problem definition is empty
            If (DecisionVars.Count > 0) Then Return False
            If (OutputVars.Count > 0) Then Return False
            If (Constraints.Count > 0) Then Return False
            If (Objectives.Count > 0) Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Not written to the file. It only means something during a load.
    ''' </summary>
    <XmlIgnore()> Public Property LoadFailed() As Boolean
        Get
            Return _LoadFailed
        End Get
        Set(ByVal Value As Boolean)
            _LoadFailed = Value
        End Set
    End Property

    ''' <summary>
    ''' Not written to the file. It only means something during a load.
    ''' </summary>
    <XmlIgnore()> Public Property VB6OptFile() As Boolean
        Get
            Return _VB6OptFile
        End Get
        Set(ByVal Value As Boolean)
            _VB6OptFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Not written to the file, so after a load it is Nothing until it is set again.
    ''' </summary>
    <XmlIgnore()> Public Property VaryingBoundsConstraint() As com.qualavan.optquest.COptQuestStringConstraint
        Get
            Return _VaryingBoundsConstraint
        End Get
        Set(ByVal Value As com.qualavan.optquest.COptQuestStringConstraint)
            _VaryingBoundsConstraint = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts only included solutions, so excluded ones do not count toward running suggested
    ''' solutions.
    ''' </summary>
    Public ReadOnly Property NumUserSolutions() As Integer
        Get
            Dim ss As SuggestedSolution
            Dim i As Integer = 0
            For Each ss In SuggestedSolutions
                If (ss.Included) Then
                    i = i + 1
                End If
            Next
            Return i
        End Get
    End Property

    Public Property ResultsFile() As String
        Get
            Return _ResultsFile
        End Get
        Set(ByVal Value As String)
            _ResultsFile = Value
        End Set
    End Property

    ''' <summary>
    ''' True as soon as the class flag or any item's flag is set, so the order of the checks
    ''' does not change the result.
    ''' </summary>
    Public ReadOnly Property Modified() As Boolean
        Get
            Dim o As Objective
            ' Check every variable that might have been modified
            If (_Modified) Then Return True
            If (VariablesModified()) Then Return True
            For Each ov As OutputVariable In OutputVars
                If (ov.Modified) Then Return True
            Next
            If (ConstraintsModified()) Then Return True
            For Each ss As SuggestedSolution In SuggestedSolutions
                If (ss.Modified) Then Return True
            Next
            For Each o In Objectives
                If (o.Modified) Then Return True
            Next
            If (Options.Modified) Then Return True
            Return False ' we have checked everything so don't re-write the xml file
        End Get
    End Property

    Public Function VariablesModified() As Boolean
        Dim dv As DecisionVariable

        ' Check every decision variable
        For Each dv In DecisionVars
            If (dv.Modified) Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function ConstraintsModified() As Boolean
        Dim con As Constraint

        ' Check every constraint
        For Each con In Constraints
            If (con.Modified) Then
                Return True
            End If
        Next

        ' Otherwise we did not find anything modified
        Return False
    End Function

    ''' <summary>
    ''' After this, Modified reports False until a delete or an item edit sets a flag again.
    ''' Each value inside a suggested solution is reset as well.
    ''' </summary>
    Public Sub ClearModifiedStatus()
        Dim con As Constraint
        Dim obj As Objective
        Dim ov As OutputVariable
        Dim ss As SuggestedSolution
        Dim sv As SuggestedValue
        Dim dv As DecisionVariable

        'Sets the _Modified flag in the _ProbDef and every object within it to False 
        _Modified = False
        For Each dv In DecisionVars
            dv.Modified = False
        Next
        For Each ov In OutputVars
            ov.Modified = False
        Next
        For Each con In Constraints
            con.Modified = False
        Next
        For Each ss In SuggestedSolutions
            ss.Modified = False
            ' Suggested values carry their own flags, separate from the solution's flag.
            For Each sv In ss.SuggestedValues
                sv.Modified = False
            Next
        Next
        For Each obj In Objectives
            obj.Modified = False
        Next
        Me.Options.Modified = False
    End Sub

    'Decisions Variables
    Public Function AddVariable() As DecisionVariable
        Try
            Dim dv As New DecisionVariable
            ' The ID has to be made unique before the Add. If newVar were already in the list,
            ' it would match itself in MakeUniqueID and the inner While would never end.
            MakeUniqueID(dv)
            DecisionVars.Add(dv)
            ' Return the newly added variable
            Return dv
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives newVar a VarID no other variable in DecisionVars uses, by counting upward from its
    ''' current value. The outer loop repeats the whole scan because a bump can land on an ID
    ''' that was already passed. Example: the list holds IDs 2 then 1 and newVar starts at 1.
    ''' The first pass skips 2, hits 1 and bumps to 2. The second pass hits 2 and bumps to 3.
    ''' The third pass finds nothing and ends with 3.
    ''' </summary>
    Protected Sub MakeUniqueID(ByVal newVar As DecisionVariable)
        Dim duplicateFound As Boolean = True
        Dim dv As DecisionVariable
        Try
            While duplicateFound
                duplicateFound = False
                For Each dv In DecisionVars
                    ' While, not If, so one variable is stepped past in a single visit. The
                    ' outer loop still has to rescan the variables before it.
                    While dv.VarID = newVar.VarID
                        duplicateFound = True
                        newVar.VarID += 1
                    End While
                Next
            End While
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    'Copies the variable and adds the copy to the decision variables
    Public Function CopyVariable(ByVal original As DecisionVariable) As DecisionVariable
        Try
            Dim cpyVar As New DecisionVariable(original)
            DecisionVars.Add(cpyVar)
            Return cpyVar
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Sub SortVariablesByName()
        Try

            Dim dataColumn As DataColumn
            ' An empty or single-item list is already sorted, so no table is built.
            If (DecisionVars.Count <= 1) Then
                Return ' nothing to sort
            End If

            ' Create the temporary data table and build the columns
            Dim table As New DataTable("Temporary")
            dataColumn = New DataColumn("name", Type.GetType("System.String"))
            table.Columns.Add(dataColumn)
            dataColumn = New DataColumn("object", Type.GetType("System.Object"))
            table.Columns.Add(dataColumn)

            ' Add all the variables to the temporary table
            For Each dv As DecisionVariable In DecisionVars
                Dim row As DataRow = table.NewRow()
                ' Variables sort by SimulationVar.SortName, not by Name.
                row(0) = dv.SimulationVar.SortName
                row(1) = dv
                table.Rows.Add(row)
            Next

            ' Sort the values based on the names
            Dim sortStr As String
            sortStr = "name ASC"

            ' Now select the values based on the sorting string
            Dim sortedRows() As DataRow
            ' A null filter keeps every row, and the rows come back ordered by the name
            ' column. The same object references are re-added below, so anyone holding a
            ' variable still holds the one in the list.
            sortedRows = table.Select(Nothing, sortStr)

            ' Clear the collectoin of decision variables
            DecisionVars.Clear()

            ' Add the variables back to the collection in the sorted order
            Dim i As Integer
            ' The collection was emptied above, and this puts back exactly the rows taken from
            ' the table, so the count stays the same.
            For i = 0 To sortedRows.Length - 1
                Dim dr As DataRow = sortedRows(i)
                Dim dv As DecisionVariable = CType(dr(1), DecisionVariable)
                DecisionVars.Add(dv)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub DeleteVariable(ByVal theVar As DecisionVariable)
        Try
            ' The collection is changed inside the For Each, so the method returns right after
            ' the Remove and never steps the enumerator again. Matching uses Is, so only this
            ' exact instance is removed, not an equal copy. If it is absent nothing changes
            ' and _Modified stays as it was.
            For Each dv As DecisionVariable In DecisionVars
                If dv Is theVar Then
                    DecisionVars.Remove(dv)
                    _Modified = True
                    Return
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function VariableCount() As Integer
        Dim i As Integer = 0
        Try
            ' Count the number of variables 
            For Each dv As DecisionVariable In DecisionVars
                ' Only included variables are counted.
                If dv.Included Then i = i + 1
            Next
            Return i
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Function

    Public Function ValidVariables() As Boolean
        Try
            For Each dv As DecisionVariable In DecisionVars
                ' If any variable is not valid return false
                If (dv.Included) AndAlso (Not dv.Valid) Then
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Public Function AllFixedValueVariables() As Boolean
        Try
            For Each dv As DecisionVariable In DecisionVars
                ' If any included variable has a range of values return false
                If (dv.Included) AndAlso (dv.LowerBound < dv.UpperBound) Then
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Public Function FindVariableByName(ByVal name As String) As DecisionVariable
        Try
            ' Compare the decision variable name to the specified name
            For Each dv As DecisionVariable In DecisionVars
                ' String.Compare with no options is case-sensitive, so names must match
                ' exactly. The first match is returned.
                If (String.Compare(dv.Name, name) = 0) Then
                    Return dv
                End If
            Next
            Return Nothing ' just return nothing
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Function FindVariable(ByVal simVar As SimulationVariable) As DecisionVariable
        Try
            ' Compare the simulation variable of each dv object to the
            ' specified simulation variable
            For Each dv As DecisionVariable In DecisionVars
                ' The match goes through SimulationVariable.Match, not through the name.
                If (dv.SimulationVar.Match(simVar)) Then
                    Return dv
                End If
            Next
            Return Nothing ' just return nothing
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    ' Output Variables
    Public Function AddOutputVariable() As OutputVariable
        Try
            Dim ov As New OutputVariable
            ' Appended at the end of the list, with no name ordering.
            OutputVars.Add(ov)
            Return ov
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Function AddOutputVariable(ByVal name As String) As OutputVariable
        Dim i As Integer
        Try
            Dim ov As New OutputVariable
            ov.Name = name
            For i = 0 To OutputVars.Count - 1
                Dim existingVar As OutputVariable
                existingVar = OutputVars.Item(i)
                If (name < existingVar.Name) Then
                    OutputVars.Insert(i, ov)
                    Exit For
                End If
            Next
            If i = OutputVars.Count Then OutputVars.Add(ov)
            Return ov
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Function FindOutput(ByVal simOut As SimulationOutput) As OutputVariable
        Try
            For Each ov As OutputVariable In OutputVars
                ' The match goes through SimulationOutput.Match, not through the name.
                If (ov.SimulationOutput.Match(simOut)) Then
                    Return ov
                End If
            Next
            Return Nothing ' just return nothing
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    'Copies the variable and adds the copy to the output variables
    Public Function CopyOutputVariable(ByVal original As OutputVariable) As OutputVariable
        Try
            Dim cpyVar As New OutputVariable(original)
            OutputVars.Add(cpyVar)
            Return cpyVar
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Sub DeleteOutputVariable(ByVal theVar As OutputVariable)
        Try
            ' Same pattern as DeleteVariable. It returns straight after the Remove, matches by
            ' reference, and leaves _Modified untouched when theVar is absent.
            For Each ov As OutputVariable In OutputVars
                If ov Is theVar Then
                    OutputVars.Remove(ov)
                    _Modified = True
                    Return
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function OutputVariableCount() As Integer
        Dim i As Integer = 0
        Try
            ' Count the number of output variables 
            For Each ov As OutputVariable In OutputVars
                ' Only included outputs are counted.
                If ov.Included Then i = i + 1
            Next
            Return i
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Function

    Sub SortOutputVariablesByName()
        Try
            Dim dataColumn As DataColumn
            ' Check to see if nothing to sort
            If (OutputVars.Count <= 1) Then Return

            ' Create the temporary data table and build the columns
            Dim table As New DataTable("Temporary")
            dataColumn = New DataColumn("name", Type.GetType("System.String"))
            table.Columns.Add(dataColumn)
            dataColumn = New DataColumn("object", Type.GetType("System.Object"))
            table.Columns.Add(dataColumn)

            ' Add all the variables to the temporary table
            For Each ov As OutputVariable In OutputVars
                Dim row As DataRow = table.NewRow()
                ' Outputs sort by SimulationOutput.SortName, not by Name.
                row(0) = ov.SimulationOutput.SortName
                row(1) = ov
                table.Rows.Add(row)
            Next

            ' Sort the values based on the names
            Dim sortStr As String
            sortStr = "name ASC"

            ' Now select the values based on the sorting string
            Dim sortedRows() As DataRow
            sortedRows = table.Select(Nothing, sortStr)

            ' Clear the collectoin of output variables
            OutputVars.Clear()

            ' Add the variables back to the collection in the sorted order
            Dim i As Integer
            For i = 0 To sortedRows.Length - 1
                Dim dr As DataRow = sortedRows(i)
                Dim ov As OutputVariable = CType(dr(1), OutputVariable)
                OutputVars.Add(ov)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function FindOutputVariableByName(ByVal name As String) As OutputVariable
        Try
            ' Compare the output variable name to the specified name
            For Each ov As OutputVariable In OutputVars
                ' The match is case-sensitive and exact, and the first match wins.
                If (String.Compare(ov.Name, name) = 0) Then
                    Return ov
                End If
            Next
            Return Nothing ' just return nothing
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    'Constraints
    Public Function AddConstraint() As Constraint
        Try
            Dim con As New Constraint
            Constraints.Add(con)
            Return con
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Sub DeleteConstraint(ByVal theCon As Constraint)
        Try
            ' Returns straight after the Remove, and matches by reference only.
            For Each con As Constraint In Constraints
                If con Is theCon Then
                    Constraints.Remove(con)
                    _Modified = True
                    Return
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function ConstraintCount() As Integer
        Dim i As Integer = 0
        Try
            ' Count the number of constraints in the problem definition
            For Each con As Constraint In Constraints
                ' Only included constraints are counted.
                If con.Included Then i = i + 1
            Next
            Return i
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Function

    Public Function ValidConstraints() As Boolean
        Try
            For Each con As Constraint In Constraints
                ' If any constraint is not valid, return false
                If (con.Included) AndAlso (Not con.ValidExpression) Then
                    Return False
                End If
            Next
            ' All constraints are valid, return true
            Return True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Public Function ConstraintExists(ByVal theCon As Constraint) As Boolean
        Try
            For Each con As Constraint In Constraints
                ' Checked by reference, so an equal but separate constraint is not found.
                If con Is theCon Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Sub SortConstraintsByName()
        Try
            Dim dataColumn As DataColumn
            ' Check to see if nothing to sort
            If (Constraints.Count <= 1) Then Return

            ' Create the temporary data table and build the columns
            Dim table As New DataTable("Temporary")
            dataColumn = New DataColumn("name", Type.GetType("System.String"))
            table.Columns.Add(dataColumn)
            dataColumn = New DataColumn("object", Type.GetType("System.Object"))
            table.Columns.Add(dataColumn)

            ' Add all the variables to the temporary table
            Dim con As Constraint
            For Each con In Constraints
                Dim row As DataRow = table.NewRow()
                ' Constraints sort by their own Name.
                row(0) = con.Name
                row(1) = con
                table.Rows.Add(row)
            Next

            ' Sort the values based on the names
            Dim sortStr As String = "name ASC"

            ' Now select the values based on the sorting string
            Dim sortedRows() As DataRow = table.Select(Nothing, sortStr)

            ' Clear the collectoin of constraints
            Constraints.Clear()

            ' Add the variables back to the collection in the sorted order
            Dim i As Integer
            For i = 0 To sortedRows.Length - 1
                Dim dr As DataRow = sortedRows(i)
                Dim sortedCon As Constraint = CType(dr(1), Constraint)
                Constraints.Add(sortedCon)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ' Return true if the problem definition has non-linear constraints
    Public Function HasNonLinearConstratint() As Boolean
        Try
            For Each con As Constraint In Constraints
                ' Check to see if the constraint is included in the optimization
                ' formulation and it is not a linear constraint.  Once we 
                ' have found one then return the result
                If (con.Included) AndAlso (Not con.LinearExpression) Then
                    Return True
                End If
            Next

            ' If after checking all the constraints, none were non-linear
            ' then return false
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    'Objectives
    Public Function AddObjective() As Objective
        Try
            Dim obj As New Objective
            Objectives.Add(obj)
            Return obj
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Sub DeleteObjective(ByVal theObj As Objective)
        Try
            ' Returns straight after the Remove, and matches by reference only.
            For Each obj As Objective In Objectives
                If obj Is theObj Then
                    Objectives.Remove(obj)
                    _Modified = True
                    Return
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function ActiveObjective() As Objective
        Try
            If (Objectives.Count = 0) Then Return Nothing
            For Each obj As Objective In Objectives
                ' The first active objective in list order wins. Any later active ones are
                ' ignored here.
                If (obj.Active) Then
                    Return obj
                End If
            Next

            Return Nothing
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Function ValidObjective() As Boolean
        Try
            ' No objective at all, or none marked active, counts as invalid.
            If (ActiveObjective() Is Nothing) Then
                Return False
            End If
            If (Not ActiveObjective.ValidExpression) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Sub SortObjectivesByName()
        Try

            Dim dataColumn As DataColumn
            ' Check to see if nothing to sort
            If (Objectives.Count <= 1) Then Return

            ' Create the temporary data table and build the columns
            Dim table As New DataTable("Temporary")
            dataColumn = New DataColumn("name", Type.GetType("System.String"))
            table.Columns.Add(dataColumn)
            dataColumn = New DataColumn("object", Type.GetType("System.Object"))
            table.Columns.Add(dataColumn)

            ' Add all the variables to the temporary table
            Dim obj As Objective
            For Each obj In Objectives
                Dim row As DataRow = table.NewRow()
                ' Objectives sort by their own Name.
                row(0) = obj.Name
                row(1) = obj
                table.Rows.Add(row)
            Next

            ' Sort the values based on the names
            Dim sortStr As String = "name ASC"

            ' Now select the values based on the sorting string
            Dim sortedRows() As DataRow = table.Select(Nothing, sortStr)

            ' Clear the collectoin of objectives
            Objectives.Clear()

            ' Add the variables back to the collection in the sorted order
            Dim i As Integer
            For i = 0 To sortedRows.Length - 1
                Dim dr As DataRow = sortedRows(i)
                Dim sortedObj As Objective = CType(dr(1), Objective)
                Objectives.Add(sortedObj)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function ObjectiveExists(ByVal theObj As Objective) As Boolean
        Dim obj As Objective
        Try
            For Each obj In Objectives
                ' Checked by reference, so an equal but separate objective is not found.
                If obj Is theObj Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    'Suggested Solutions
    Sub SortSuggestedSolutionsByName()
        Try
            Dim dataColumn As DataColumn
            Dim ss As SuggestedSolution

            ' Check to see if nothing to sort
            If (SuggestedSolutions.Count <= 1) Then Return

            ' Create the temporary data table and build the columns
            Dim table As New DataTable("Temporary")
            dataColumn = New DataColumn("name", Type.GetType("System.String"))
            table.Columns.Add(dataColumn)
            dataColumn = New DataColumn("object", Type.GetType("System.Object"))
            table.Columns.Add(dataColumn)

            ' Add all the variables to the temporary table
            For Each ss In SuggestedSolutions
                Dim row As DataRow = table.NewRow()
                ' Solutions sort by their own Name.
                row(0) = ss.Name
                row(1) = ss
                table.Rows.Add(row)
            Next

            ' Sort the values based on the names
            Dim sortStr As String
            sortStr = "name ASC"

            ' Now select the values based on the sorting string
            Dim sortedRows() As DataRow
            sortedRows = table.Select(Nothing, sortStr)

            ' Clear the collection of variables
            SuggestedSolutions.Clear()

            ' Add the variables back to the collection in the sorted order
            Dim i As Integer
            For i = 0 To sortedRows.Length - 1
                Dim dr As DataRow = sortedRows(i)
                ss = CType(dr(1), SuggestedSolution)
                SuggestedSolutions.Add(ss)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ' Initialize any non..serialized data after we load the file
    Public Sub InitSuggestedSolutions()
        Try
            For Each ss As SuggestedSolution In SuggestedSolutions
                ' DecVars is not restored by loading the file. This must run after a load and
                ' before anything reads a solution's DecVars.
                ss.DecVars = DecisionVars
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function AddSuggestedSolution() As SuggestedSolution
        Try
            ' The new solution is built against the current decision variables.
            Dim ss As New SuggestedSolution(DecisionVars)
            SuggestedSolutions.Add(ss)
            Return ss
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Function CopySuggestedSolution(ByVal original As SuggestedSolution) As SuggestedSolution
        Try
            Dim copy As New SuggestedSolution(original)
            SuggestedSolutions.Add(copy)
            Return copy
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return Nothing
        End Try
    End Function

    Public Sub DeleteSuggestedSolution(ByVal theSol As SuggestedSolution)
        Try
            ' Returns straight after the Remove, and matches by reference only.
            For Each ss As SuggestedSolution In SuggestedSolutions
                If ss Is theSol Then
                    SuggestedSolutions.Remove(ss)
                    _Modified = True ' Mark the problem definition as modified
                    Return
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Function SuggestedSolutionExists(ByVal theSol As SuggestedSolution) As Boolean
        Try
            For Each ss As SuggestedSolution In SuggestedSolutions
                ' Checked by reference, so an equal but separate solution is not found.
                If ss Is theSol Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Public Function DuplicateSolution(ByVal theSol As SuggestedSolution) As Boolean
        Try
            For Each us As SuggestedSolution In SuggestedSolutions
                ' Matched by reference so a solution already in the list is not reported as a
                ' duplicate of itself. An empty list, or a list holding only theSol, gives
                ' False.
                If (us Is theSol) Then
                    Continue For
                End If
                If us.AreEqual(theSol) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Public Function ValidUserSolutions() As Boolean
        Try
            Dim us As SuggestedSolution

            For Each us In SuggestedSolutions
                ' Excluded solutions are neither checked nor flagged.
                If (us.Included) Then
                    ' Check the basic structure of the solution
                    If (Not us.Valid) Then
                        ' Just return false and let user fix the problem
                        Return False
                    ElseIf (Not us.ValidBounds()) Then
                        ' Then check to see if the solution is within the bounds
                        ' of the problem definition.  If not simply mark
                        ' the solution not valid since the code that uses
                        ' the solution data can not use a solution outside of
                        ' the range of the problem definition
                        us.Valid = False
                    End If
                End If
            Next

            ' Out-of-bounds solutions do not make this return False. They are only flagged
            ' invalid above, so a later call returns False at the Not us.Valid test.
            Return True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Public Function FeasibleUserSolutions() As Boolean
        Dim opt As Optimization
        Dim us As SuggestedSolution
        Try
            ' Since we need to validate the problem definition, create
            ' an optimization object
            opt = New Optimization(Me, Nothing)

            ' First check the solutions for feasibilty
            opt.CheckUserSolutions()

            ' Check to see if any included solution is infeasible
            For Each us In SuggestedSolutions
                ' Excluded solutions never fail the check, whatever their feasibility state.
                If (us.Included) Then
                    ' ConstraintFeasible is only current because CheckUserSolutions has just
                    ' run on a fresh Optimization. Only INFEASIBLE fails the check, so every
                    ' other state passes.
                    If (us.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.INFEASIBLE) Then
                        ' Just return false and let user fix the problem
                        Return False
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    Public Sub ValidateProblem()
        Dim opt As Optimization
        Try
            ' Since we need to validate the problem definition, create
            ' an optimization object
            opt = New Optimization(Me, Nothing)

            opt.ValidateProblem()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub ValidateConstraint(ByVal cons As Constraint)
        Dim opt As Optimization
        Try
            ' Since we need to validate the problem definition, create
            ' an optimization object
            opt = New Optimization(Me, Nothing)

            ' Unlike most members here, failures are passed on to the caller instead of being
            ' shown. The caller has to handle them.
            opt.CheckConstraint(cons)
        Catch ex As com.qualavan.optquest.COptQuestException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub ValidateObjective(ByVal obj As Objective)
        Dim opt As Optimization
        Try
            ' Since we need to validate the problem definition, create
            ' an optimization object
            opt = New Optimization(Me, Nothing)

            ' Failures are passed on to the caller rather than shown here.
            opt.CheckObjective(obj)
        Catch ex As com.qualavan.optquest.COptQuestException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub ValidateUserSolutions()
        Dim opt As Optimization
        Try
            ' Since we need to validate the problem definition, create
            ' an optimization object
            opt = New Optimization(Me, Nothing)

            ' Failures are passed on to the caller rather than shown here. This only runs the
            ' check; it returns no result.
            opt.CheckUserSolutions()
        Catch ex As com.qualavan.optquest.COptQuestException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub ValidateUserSolution(ByVal userSol As SuggestedSolution)
        Dim opt As Optimization
        Try
            ' Since we need to validate the problem definition, create
            ' an optimization object
            opt = New Optimization(Me, Nothing)

            ' Failures are passed on to the caller rather than shown here.
            opt.CheckUserSolution(userSol)
        Catch ex As com.qualavan.optquest.COptQuestException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function ValidOptions() As Boolean
        ' If the suggested solution option is selected, but no user solutions
        ' were found remove the option but do not generate an error.  This allows
        ' the use to change the checkbox in the configure tab multiple times
        ' without entering the schedule window until they are ready.  This 
        ' occurs when entering values into the schedule but then deleting the
        ' solutions in the schedule and adding other solutions, without running the
        ' optimization which checks the options again.
        If (Options.RunSuggestedSolutions) AndAlso (NumUserSolutions = 0) Then
            ' Validation changes the stored option here, so the call is not read-only.
            Options.RunSuggestedSolutions = False
            If (Not Options.AutoStop) AndAlso (Not Options.ManualStop) AndAlso (Not Options.IterationCountStop) Then
                ' With the run suggested solutions option cleared no stop option is left
                Return False
            End If
        End If
        ' Return the valid options
        Return Options.Valid
    End Function
End Class
