' Runs a simulation-based optimization: the included decision variables, output variables,
' constraints and active objective of a ProblemDefinition become engine objects, and the inherited
' engine loop then calls Evaluate for each candidate. Evaluate pushes the candidate's values into
' the simulation through SimulationIF, runs it and reads the outputs back into the solution. Setup
' must come before Run, because Init defines the problem, adds the suggested solutions, applies
' options and opens the log, and then the simulation is initialized. Run drives Optimize, while
' RunMoreIterations, RunMoreReplications and RunRankAndSelect continue after a finished run, and
' OptimizeComplete records how each one ended. The _optState field and the optional form delegates
' carry progress to the UI. The Check and Validate methods build the same definitions only to test
' expressions and suggested solutions, then clear the engine references from the problem's
' variables.
Imports System.Resources
Imports System.Text
Imports com.qualavan.optquest
Imports System.IO

''' <summary>
''' Subclasses the engine base class so that its overridden callbacks (Evaluate, MonitorStatus,
''' EfficientFrontier) run the simulation and refresh the forms while the search is going on.
''' </summary>
Public Class Optimization
    Inherits com.qualavan.optquest.COptQuestOptimization


#Region "Members"

    Public Const INFINITY As Double = 1.0E+300
    Public Const OQINFINITY As Double = 1.0E+25

    Private _simIF As SimulationIF
    Private _problem As ProblemDefinition

    ''' <summary>
    ''' A normal Setup and Run moves through these values in numeric order. OptimizationRunning
    ''' treats every state except NOSTATE and COMPLETE as busy.
    ''' </summary>
    Enum OptState
        OPT_NOSTATE = 0       'runnng has not started yet
        OPT_DEFINING = 1      'optimization is being defined
        OPT_ENGINITIALIZING = 2  'the optimization engine is being initialized
        OPT_RUNNING = 3       'the optimization is running
        OPT_COMPLETE = 4      'the optimization has been completed
    End Enum
    Private _optState As OptState
    ''' <summary>
    ''' Iteration whose values were last loaded into the simulation during extra-replication or
    ''' rank-and-select evaluation. -1 means none, so the first such callback always reloads the
    ''' values.
    ''' </summary>
    Private _lastIteration As Long

    ''' <summary>
    ''' Solution counts passed to RunMoreReplications and RunRankAndSelect, exposed through
    ''' ReplicationSolutionCount and RankSelectSolutionCount.
    ''' </summary>
    Private _numReplicationSolutions As Integer
    Private _numRankSelectSolutions As Integer
    ''' <summary>
    ''' Set to True by RunMoreReplications and RunRankAndSelect. Only the constructor sets it back
    ''' to False.
    ''' </summary>
    Private _refinedSolutions As Boolean

    ''' <summary>
    ''' Form callbacks. Each invocation in this class is guarded by a Nothing check, so any of them
    ''' may be left unset.
    ''' </summary>
    Private _DisplaySolutions As SolutionForm.UpdateDisplay
    Private _UpdateStatus As SolutionForm.UpdateStatus
    Private _UpdateEF As EfficientFrontierForm.UpdateEF
    Private _UpdateEFByIteration As EfficientFrontierForm.UpdateEFByIteration
    Private _DisplayReplications As AddReplicationsForm.UpdateDisplay
    Private _DisplayRankAndSelect As RankAndSelectForm.UpdateDisplay
    ''' <summary>
    ''' The UserStoppedOpt setter copies this flag into the simulation's StopOpt flag.
    ''' </summary>
    Private _userStoppedOpt As Boolean

    ''' <summary>
    ''' Text solution log opened by Init. It stays Nothing if creating the file or writing the
    ''' header fails, and callers test it for Nothing before writing.
    ''' </summary>
    Private _logWriter As StreamWriter

    ''' <summary>
    ''' Code captured from GetTerminationReason by OptimizeComplete. OptimalSolutionFound and
    ''' OptimizationAutoStopped read it.
    ''' </summary>
    Private _terminationReason As Long
    ''' <summary>
    ''' Filled from the resource strings by OptimizeComplete, or from an engine exception's
    ''' Description in Setup and Run.
    ''' </summary>
    Private _terminationText As String

    ''' <summary>
    ''' Created anew by Run and RunMoreIterations to time that run and print its summary into the
    ''' text log.
    ''' </summary>
    Private m_OptSummary As OptSummary

    Private _totalReplications As Integer

    ''' <summary>
    ''' Shared across instances: constructing any Optimization resets it, and every Evaluate call on
    ''' any instance increments it.
    ''' </summary>
    Private Shared _GCCount As Integer

#End Region

#Region "Methods"

    ''' <summary>
    ''' The checking and validation methods never touch _simIF, so the optional simIF may be omitted
    ''' for them. Setup, Evaluate, WriteNthSolutionToModel and the UserStoppedOpt setter all
    ''' dereference it.
    ''' </summary>
    Public Sub New(ByVal theProblem As ProblemDefinition, Optional ByVal simIF As SimulationIF = Nothing)
        MyBase.New()
        _problem = theProblem
        _simIF = simIF
        _optState = OptState.OPT_NOSTATE
        ' -1 can never match a real iteration number, so the first replication-mode evaluation
        ' always loads its values.
        _lastIteration = -1
        SetLicenseID(SimulationIF.OptQuestLicense)

        _DisplaySolutions = Nothing
        _UpdateStatus = Nothing
        _DisplayReplications = Nothing
        _DisplayRankAndSelect = Nothing
        _userStoppedOpt = False
        _refinedSolutions = False

        _logWriter = Nothing
        m_OptSummary = Nothing
        _GCCount = 0

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Also True during defining and engine initialization, so callers see the object as busy
    ''' before the first evaluation arrives.
    ''' </summary>
    Public ReadOnly Property OptimizationRunning() As Boolean
        Get
            If (_optState = OptState.OPT_NOSTATE) Or (_optState = OptState.OPT_COMPLETE) Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The public setter lets callers force the state directly. OptimizationRunning, Optimized and
    ''' the status display all read it.
    ''' </summary>
    Public Property OptimizationState() As OptState
        Get
            Return _optState
        End Get
        Set(ByVal Value As OptState)
            _optState = Value
        End Set
    End Property

    Public ReadOnly Property RefinedSolutions() As Boolean
        Get
            Return _refinedSolutions
        End Get
    End Property

    ''' <summary>
    ''' AndAlso queries the engine's completed-iteration count only when no run is in progress. Both
    ''' conditions must hold for True.
    ''' </summary>
    Public ReadOnly Property Optimized() As Boolean
        Get
            If Not OptimizationRunning() AndAlso GetNumberofCompletedIterations() > -1 Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Setting True also raises the simulation's StopOpt flag and asks the engine to stop.
    ''' OptimizeComplete clears that simulation flag again when the run ends.
    ''' </summary>
    Public Property UserStoppedOpt() As Boolean
        Get
            Return _userStoppedOpt
        End Get
        Set(ByVal Value As Boolean)
            _userStoppedOpt = Value
            _simIF.StopOpt = Value
            If Value Then StopOptimization()
        End Set
    End Property

    Public ReadOnly Property TerminationText() As String
        Get
            Return _terminationText
        End Get
    End Property

    ''' <summary>
    ''' Base name of the resource table used for the messages. Because the manager loads from
    ''' Me.GetType.Assembly, a subclass can override this to use its own strings from its own
    ''' assembly.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.OptimizationStrings"
        End Get
    End Property

    ''' <summary>
    ''' MonitorStatus invokes this delegate after each logged solution, which is every evaluation
    ''' without error control and only the last replication when replications are used.
    ''' </summary>
    Public Property DisplaySubroutine() As SolutionForm.UpdateDisplay
        Get
            Return _DisplaySolutions
        End Get
        Set(ByVal Value As SolutionForm.UpdateDisplay)
            _DisplaySolutions = Value
        End Set
    End Property

    ''' <summary>
    ''' Invoked at each state change in the run methods, before each normal evaluation, and after
    ''' each non-final replication in MonitorStatus.
    ''' </summary>
    Public Property StatusSubroutine() As SolutionForm.UpdateStatus
        Get
            Return _UpdateStatus
        End Get
        Set(ByVal Value As SolutionForm.UpdateStatus)
            _UpdateStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' EfficientFrontier invokes this delegate for each frontier solution the engine reports.
    ''' </summary>
    Public Property UpdateEF() As EfficientFrontierForm.UpdateEF
        Get
            Return _UpdateEF
        End Get
        Set(ByVal Value As EfficientFrontierForm.UpdateEF)
            _UpdateEF = Value
        End Set
    End Property

    Public Property UpdateEFByIteration() As EfficientFrontierForm.UpdateEFByIteration
        Get
            Return _UpdateEFByIteration
        End Get
        Set(ByVal Value As EfficientFrontierForm.UpdateEFByIteration)
            _UpdateEFByIteration = Value
        End Set
    End Property

    Public Property ReplicationDisplaySubroutine() As AddReplicationsForm.UpdateDisplay
        Get
            Return _DisplayReplications
        End Get
        Set(ByVal Value As AddReplicationsForm.UpdateDisplay)
            _DisplayReplications = Value
        End Set
    End Property

    Public Property RankAndSelectDisplaySubroutine() As RankAndSelectForm.UpdateDisplay
        Get
            Return _DisplayRankAndSelect
        End Get
        Set(ByVal Value As RankAndSelectForm.UpdateDisplay)
            _DisplayRankAndSelect = Value
        End Set
    End Property

    ''' <summary>
    ''' Meaningful only after OptimizeComplete has recorded the reason. Codes 5 and 3 both count
    ''' here, although only 5 receives the STR_OPTSOLUTION text.
    ''' </summary>
    Public ReadOnly Property OptimalSolutionFound() As Boolean
        Get
            Dim b As Boolean
            If _optState <> OptState.OPT_COMPLETE Then
                b = False
            ElseIf _terminationReason = 5 OrElse _
              _terminationReason = 3 Then
                b = True
            Else
                b = False
            End If
            Return b
        End Get
    End Property


    ''' <summary>
    ''' Code 4 is the one OptimizeComplete labels with STR_AUTOSTOP.
    ''' </summary>
    Public ReadOnly Property OptimizationAutoStopped() As Boolean
        Get
            Dim b As Boolean
            If _optState <> OptState.OPT_COMPLETE Then
                b = False
            ElseIf _terminationReason = 4 Then
                b = True
            Else
                b = False
            End If
            Return b
        End Get
    End Property

    Public Property ReplicationSolutionCount() As Integer
        Get
            Return _numReplicationSolutions
        End Get
        Set(ByVal Value As Integer)
            _numReplicationSolutions = Value
        End Set
    End Property

    Public Property RankSelectSolutionCount() As Integer
        Get
            Return _numRankSelectSolutions
        End Get
        Set(ByVal Value As Integer)
            _numRankSelectSolutions = Value
        End Set
    End Property


    ''' <summary>
    ''' Counts every Evaluate call since the last Init, including extra-replication and
    ''' rank-and-select evaluations. Later RunMore calls keep adding to the same count.
    ''' </summary>
    Public ReadOnly Property TotalReplicationsRun() As Integer
        Get
            Return _totalReplications
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Call this only after the last run that writes to the log. The field keeps the closed writer,
    ''' and other methods test only for Nothing.
    ''' </summary>
    Public Sub CloseLogFile()
        If (Not _logWriter Is Nothing) Then
            _logWriter.Close()
        End If
    End Sub



#Region "Private Methods for setting up optimization"

    ''' <summary>
    ''' The order matters here. Variables must be added before SuggestSolution and
    ''' DefineConstraints, because both use each variable's OptQuestVar. The objective must go
    ''' through SetOptions, which sets its replication confidence, before AddObjective hands it to
    ''' the engine.
    ''' </summary>
    Private Sub Init()
        Dim obj As Objective
        Dim theMsg As String

        Try

            ' Reset so that TotalReplicationsRun counts from this run onward.
            _totalReplications = 0
            _optState = OptState.OPT_DEFINING
            ' Lets the status display show the defining state before the slower definition work
            ' begins.
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If

            DefineVariables(_problem.DecisionVars)
            DefineOutputVariables(_problem.OutputVars)

            'add suggested solutions
            SuggestSolution()

            ' Now specify the restrictions
            DefineConstraints(_problem.Constraints)

            ' Define objective(s)
            obj = _problem.ActiveObjective()
            ' Only the active objective reaches the engine. Any other objectives in the problem
            ' are ignored by a run.
            Dim OQObjective As New COptQuestStringObjective
            OQObjective.SetEquation(obj.Expression)
            If _problem.ActiveObjective.Maximize Then
                OQObjective.SetMaximize()
            Else
                OQObjective.SetMinimize()
            End If

            'set options
            SetOptions(OQObjective)


            AddObjective(OQObjective)

            'set up the log file
            Try
                ' False overwrites any earlier log. A failure anywhere in this inner block only
                ' disables text logging and does not abort Init.
                _logWriter = New StreamWriter(_problem.Options.SolutionLogFilePath, False)
                _logWriter.WriteLine(_problem.ModelName)
                _logWriter.WriteLine(DateTime.Now.ToString)
                theMsg = "Objective:  " & _problem.ActiveObjective.Name & ": " & _
                                    _problem.ActiveObjective.Expression
                _logWriter.WriteLine(theMsg)
                _logWriter.WriteLine("  ")
                _logWriter.Flush()
                ' The engine writes its own CSV log beside the text log, at the path from
                ' GetCSVPath.
                LogSolutions(GetCSVPath(_problem.Options.SolutionLogFilePath))
            Catch e As Exception
                If (Not _logWriter Is Nothing) Then _logWriter.Close()
                _logWriter = Nothing
            End Try

        Catch e As COptQuestException
            Throw e
        Catch e As Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' FileInfo.Extension includes the dot and covers only the last suffix. For example,
    ''' "logs\run.txt" loses ".txt" (4 characters) and becomes "logs\run.csv", "run" becomes
    ''' "run.csv", and "a.b.log" becomes "a.b.csv".
    ''' </summary>
    Private Function GetCSVPath(ByVal fullPath As String) As String

        'the solutions log file writes in csv format automatically.  This
        'code makes sure the solution log file has a csv extension
        Dim rtnString As String
        Dim info As FileInfo = New FileInfo(fullPath)
        Dim ext As String = info.Extension
        If ext.Length = 0 Then
            rtnString = fullPath & ".csv"
        Else
            rtnString = fullPath.Substring(0, fullPath.Length - ext.Length) & ".csv"
        End If
        Return rtnString

    End Function

    ''' <summary>
    ''' Creates one engine variable for each included decision variable, stores it back on the
    ''' DecisionVariable so that suggestions, constraints, logging and WriteNthSolutionToModel can
    ''' use it, and registers it with the engine. Excluded variables get no new engine variable in
    ''' this pass.
    ''' </summary>
    Private Sub DefineVariables(ByVal varList As DecisionVariableCollection)
        Dim OQEx As COptQuestException
        Dim Ex As Exception
        Dim displayException As Boolean = False
        Try
            For Each V As DecisionVariable In varList
                If V.Included Then
                    Select Case V.Type

                        Case DecisionVariable.VariableType.VARBINARY
                            V.OptQuestVar = New COptQuestBinaryVariable(V.BracketedName)
                        Case DecisionVariable.VariableType.VARCONTINUOUS
                            V.OptQuestVar = _
                                    New COptQuestContinuousVariable(V.BracketedName, V.LowerBound, V.UpperBound)
                        Case DecisionVariable.VariableType.VARDESIGN
                            V.OptQuestVar = _
                                  New COptQuestDesignVariable(V.BracketedName, V.LowerBound, V.UpperBound, V.DiscreteStepSize)
                        Case DecisionVariable.VariableType.VARDISCRETE
                            V.OptQuestVar = _
                                  New COptQuestDiscreteVariable(V.BracketedName, V.LowerBound, V.UpperBound, V.DiscreteStepSize)
                        Case DecisionVariable.VariableType.VARINTEGER
                            ' CInt rounds to the nearest integer, with halves going to the even
                            ' neighbor. For example, bounds 0.6 and 9.5 become 1 and 10.
                            V.OptQuestVar = _
                                  New COptQuestIntegerVariable(V.BracketedName, CInt(V.LowerBound), CInt(V.UpperBound))
                        Case DecisionVariable.VariableType.VARPERMUTATION
                            V.OptQuestVar = New COptQuestPermutationVariable(V.BracketedName)
                    End Select
                    AddVariable(V.OptQuestVar)
                End If
            Next
        Catch e As COptQuestException
            displayException = True
            OQEx = e
            Throw OQEx
        Catch e As Exception
            displayException = True
            Ex = e
            OptQuestEx.ShowException(Ex)
        Finally
            ' Allow Windows to do its thing.
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' The first suggestion is built from each included variable's own SuggestedValue. Each
    ''' included SuggestedSolution then adds one more. A solution only sets the values it lists.
    ''' </summary>
    Private Sub SuggestSolution()
        Dim Sol As COptQuestSolution
        Dim decVar As DecisionVariable
        Dim suggValue As SuggestedValue
        Dim suggSol As SuggestedSolution
        Dim Ex As Exception

        Try

            'do the user's solution first
            Sol = CreateSolution
            For Each decVar In _problem.DecisionVars
                If decVar.Included Then
                    Sol.SetVariableValue(decVar.OptQuestVar, decVar.SuggestedValue)
                End If
            Next
            AddSuggestedSolution(Sol)

            For Each suggSol In _problem.SuggestedSolutions
                ' An engine solution is created for every entry, including excluded ones, but only
                ' included entries are added to the engine.
                Sol = CreateSolution
                If suggSol.Included Then
                    For Each suggValue In suggSol.SuggestedValues
                        ' GetVarByID maps each stored value back to its variable. Values for
                        ' excluded variables are skipped because this pass gave those variables no
                        ' engine variable.
                        decVar = suggSol.GetVarByID(suggValue.VarID)
                        If decVar.Included Then
                            Sol.SetVariableValue(decVar.OptQuestVar, suggValue.Value)
                        End If
                    Next
                    AddSuggestedSolution(Sol)
                End If

            Next

        Catch e As Exception
            Ex = e
            OptQuestEx.ShowException(Ex)
        Finally
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Output variables are registered as user-controlled engine variables. Their values for each
    ''' solution are supplied after the simulation runs, when Evaluate passes the solution to
    ''' GetOutputVariableValues.
    ''' </summary>
    Private Sub DefineOutputVariables(ByVal varList As OutputVariableCollection)
        Dim OQEx As COptQuestException
        Dim Ex As Exception
        Try

            For Each V As OutputVariable In varList
                If V.Included Then
                    V.OptQuestVar = New COptQuestUserControlledVariable(V.BracketedName)
                    AddVariable(V.OptQuestVar)
                End If
            Next
        Catch e As COptQuestException
            OQEx = e
            Throw OQEx
        Catch e As Exception
            Ex = e
            OptQuestEx.ShowException(Ex)
            Application.DoEvents()
        Finally
            ' Allow Windows to do its thing.
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' VaryingBoundsConstraint is cleared first so that a value from an earlier definition cannot
    ''' linger. If several included constraints have variable bounds, the last one in list order
    ''' wins.
    ''' </summary>
    Private Sub DefineConstraints(ByVal constraintList As ConstraintCollection)
        Dim OQEx As COptQuestException
        Dim Ex As Exception
        Try
            _problem.VaryingBoundsConstraint = Nothing
            For Each C As Constraint In constraintList
                If C.Included Then
                    C.OptQuestConstraint = New COptQuestStringConstraint(C.Name, C.Expression)
                    AddConstraint(C.OptQuestConstraint)
                    ' CheckExpression comes after AddConstraint, so IsVariable below is consulted
                    ' only for expressions that passed the check. An engine exception here
                    ' propagates to the caller.
                    C.OptQuestConstraint.CheckExpression()
                    If C.OptQuestConstraint.IsVariable Then
                        _problem.VaryingBoundsConstraint = C.OptQuestConstraint
                    End If
                End If
            Next

        Catch e As COptQuestException
            OQEx = e
            Throw OQEx
        Catch e As Exception
            Ex = e
            OptQuestEx.ShowException(Ex)
        Finally
            ' Allow Windows to do its thing.
            Application.DoEvents()
        End Try
    End Sub

#End Region

#Region "Public Methods for checking problem expressions"

    ''' <summary>
    ''' Defines all variables plus this single constraint to test its expression. Included is forced
    ''' on so that DefineConstraints does not skip the constraint, and the Finally block restores
    ''' the original flag whatever happens.
    ''' </summary>
    Public Sub CheckConstraint(ByVal constraint As Constraint)
        Dim constraintList As New ConstraintCollection
        constraintList.Add(constraint)
        Dim included As Boolean = constraint.Included
        constraint.Included = True

        Try
            DefineVariables(_problem.DecisionVars)
            DefineOutputVariables(_problem.OutputVars)
            DefineConstraints(constraintList)
            CheckOptimization()
            ' Getting this far without an exception is what marks the expression valid. Linearity
            ' and varying bounds are read only in that case.
            constraint.ValidExpression = True
            constraint.LinearExpression = constraint.OptQuestConstraint.IsLinear()
            constraint.VaryingBounds = constraint.OptQuestConstraint.IsVariable()
        Catch OQex As COptQuestException
            constraint.ValidExpression = False
            constraint.LinearExpression = False
            Throw OQex
        Catch ex As Exception
            constraint.ValidExpression = False
            constraint.LinearExpression = False
            Throw ex
        Finally
            constraint.Included = included
            ' Dropping the engine references leaves the problem's variables pointing at nothing
            ' from this check-only definition. A real run's Init recreates them.
            For Each decVar As DecisionVariable In _problem.DecisionVars
                decVar.OptQuestVar = Nothing
            Next
            For Each outVar As OutputVariable In _problem.OutputVars
                outVar.OptQuestVar = Nothing
            Next
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same pattern as CheckConstraint, but for any objective, not only the active one.
    ''' No constraints are defined, so the check covers only the expression and the variables.
    ''' </summary>
    Public Sub CheckObjective(ByVal objective As Objective)
        Dim OQObjective As COptQuestStringObjective = Nothing
        Try
            DefineVariables(_problem.DecisionVars)
            DefineOutputVariables(_problem.OutputVars)
            OQObjective = New COptQuestStringObjective
            OQObjective.SetEquation(objective.Expression)
            If objective.Maximize Then
                OQObjective.SetMaximize()
            Else
                OQObjective.SetMinimize()
            End If
            AddObjective(OQObjective)
            CheckOptimization()
            objective.ValidExpression = True
            objective.LinearExpression = OQObjective.IsLinear()
        Catch oqex As COptQuestException
            objective.ValidExpression = False
            objective.LinearExpression = False
            Throw oqex
        Catch ex As Exception
            objective.ValidExpression = False
            objective.LinearExpression = False
            Throw ex
        Finally
            For Each decVar As DecisionVariable In _problem.DecisionVars
                decVar.OptQuestVar = Nothing
            Next
            For Each outVar As OutputVariable In _problem.OutputVars
                outVar.OptQuestVar = Nothing
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The first block defines everything and swallows engine errors, so that each constraint's
    ''' stored ValidExpression decides the outcome later. Each included suggestion is then checked
    ''' on its own, so one failure does not stop the rest.
    ''' </summary>
    Public Sub CheckUserSolutions()
        Dim suggSol As SuggestedSolution
        Dim decVar As DecisionVariable

        Try
            DefineVariables(_problem.DecisionVars)
            DefineOutputVariables(_problem.OutputVars)
            DefineConstraints(_problem.Constraints)
            CheckOptimization()
        Catch e As COptQuestException
            'do nothing - just prepares errors to be caught in the iteration
        End Try

        Try

            For Each suggSol In _problem.SuggestedSolutions
                If suggSol.Included Then
                    Try
                        CheckSuggestedSolution(suggSol)
                    Catch OQex As COptQuestException
                        ' A failure keeps an INFEASIBLE verdict that was already reached, but
                        ' turns any other partial verdict into NOTCHECKED.
                        If suggSol.ConstraintFeasible <> SuggestedSolution.ConstraintFeasibleType.INFEASIBLE Then
                            suggSol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.NOTCHECKED
                        End If
                    Catch e As Exception
                        If suggSol.ConstraintFeasible <> SuggestedSolution.ConstraintFeasibleType.INFEASIBLE Then
                            suggSol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.NOTCHECKED
                        End If
                        OptQuestEx.ShowException(e)
                    End Try
                End If
            Next
        Catch OQEx As COptQuestException
            OptQuestEx.ShowOQExException(OQEx)
        Catch e As Exception
            OptQuestEx.ShowException(e)
        Finally
            For Each decVar In _problem.DecisionVars
                decVar.OptQuestVar = Nothing
            Next
            For Each outVar As OutputVariable In _problem.OutputVars
                outVar.OptQuestVar = Nothing
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Single-solution version of CheckUserSolutions. Here a non-engine error is shown, and the
    ''' solution's feasibility flag is left as CheckSuggestedSolution set it.
    ''' </summary>
    Public Sub CheckUserSolution(ByVal sol As SuggestedSolution)
        Dim decVar As DecisionVariable

        Try
            DefineVariables(_problem.DecisionVars)
            DefineOutputVariables(_problem.OutputVars)
            DefineConstraints(_problem.Constraints)
            CheckOptimization()
            CheckOptimization()
        Catch OQex As COptQuestException
            'do nothing - just prepares errors to be caught in the iteration
        End Try

        Try
            CheckSuggestedSolution(sol)
        Catch e As Exception
            OptQuestEx.ShowException(e)
        Finally
            For Each decVar In _problem.DecisionVars
                decVar.OptQuestVar = Nothing
            Next
            For Each outVar As OutputVariable In _problem.OutputVars
                outVar.OptQuestVar = Nothing
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Verdicts are decided in this order. An invalid solution is INFEASIBLE. If any included
    ''' constraint has ValidExpression False, the result is BADCONSTRAINT. Otherwise the solution
    ''' starts as FEASIBLE and is tested against each included constraint. ValidExpression must
    ''' therefore be current before this is called, for example after ValidateProblem's constraint
    ''' loop.
    ''' </summary>
    Protected Sub CheckSuggestedSolution(ByVal sol As SuggestedSolution)
        Dim C As Constraint

        Try
            If Not sol.Valid Then
                sol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.INFEASIBLE
                Return
            End If
            For Each C In _problem.Constraints
                If C.Included Then
                    If Not C.ValidExpression Then
                        sol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.BADCONSTRAINT
                        Return
                    End If
                End If
            Next

            Dim oqSol As COptQuestSolution = CreateSolution()
            Dim suggValue As SuggestedValue
            Dim decVar As DecisionVariable
            For Each suggValue In sol.SuggestedValues
                decVar = sol.GetVarByID(suggValue.VarID)
                If decVar.Included Then
                    oqSol.SetVariableValue(decVar.OptQuestVar, suggValue.Value)
                End If
            Next
            ' As a side effect of the check, the solution is also added to the engine's suggested
            ' solutions.
            AddSuggestedSolution(oqSol)

            Dim feasible As Boolean
            ' This is not reset for each constraint, so once an UNDETERMINED constraint appears
            ' the verdict stays UNDETERMINED. For example, constraint A with output variables
            ' gives UNDETERMINED, and a feasible constraint B keeps it, but an infeasible
            ' constraint C still sets INFEASIBLE and returns.
            Dim constraintFeasible As SuggestedSolution.ConstraintFeasibleType = _
                SuggestedSolution.ConstraintFeasibleType.FEASIBLE
            sol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.FEASIBLE

            For Each C In _problem.Constraints
                If C.Included Then

                    ' Check for valid expression that has already been filtered.
                    If C.ValidExpression Then
                        Try
                            ' A constraint that uses user-controlled (output) variables cannot be
                            ' judged before simulating, so it is marked UNDETERMINED instead of
                            ' being evaluated.
                            If C.OptQuestConstraint.HasUserVariables() Then
                                constraintFeasible = SuggestedSolution.ConstraintFeasibleType.UNDETERMINED
                            Else
                                feasible = oqSol.IsFeasible(C.OptQuestConstraint)
                                If Not feasible Then
                                    constraintFeasible = SuggestedSolution.ConstraintFeasibleType.INFEASIBLE
                                End If
                            End If
                            If constraintFeasible = SuggestedSolution.ConstraintFeasibleType.INFEASIBLE Then
                                sol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.INFEASIBLE
                                Return
                            End If
                            If constraintFeasible = SuggestedSolution.ConstraintFeasibleType.UNDETERMINED Then
                                sol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.UNDETERMINED
                            End If
                        Catch OQex As COptQuestException

                            sol.ConstraintFeasible = SuggestedSolution.ConstraintFeasibleType.UNDETERMINED
                            Return
                        Catch e As Exception
                            OptQuestEx.ShowException(e)
                        End Try
                    End If
                End If
            Next

        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Applies the stop rules, the tolerance and the error control. FIXEDREPLICATIONS sets both
    ''' minimum and maximum to the same count, so with 5 every solution gets exactly 5 replications.
    ''' VARYREPLICATIONS passes the confidence level and error percent to the objective and lets the
    ''' count range between the minimum and maximum.
    ''' </summary>
    Protected Sub SetOptions(ByVal OQObjective As COptQuestObjective)
        Try
            SetStopOptions()
            SetObjPrecision(_problem.Options.Tolerance)



            'most cases we want the OQ engine to use the infeasibility index
            'to guide the search away from infeasible parts of the solution space
            SetUseInfeasibilityIndex(True)

            Select Case _problem.Options.ErrorControl
                Case Options.ErrorControlType.NONE
                    SetUseReplications(False)

                Case Options.ErrorControlType.FIXEDREPLICATIONS
                    SetUseReplications(True)
                    OQObjective.SetReplicationConfidence(0, 1, 1.0)
                    SetMinimumReplications(_problem.Options.NumFixedReplications)
                    SetMaximumReplications(_problem.Options.NumFixedReplications)

                Case Options.ErrorControlType.VARYREPLICATIONS
                    SetUseReplications(True)
                    OQObjective.SetReplicationConfidence(2, _
                        CInt(_problem.Options.ConfidenceLevelPercent), _
                        _problem.Options.ConfidenctErrorPct)
                    SetMinimumReplications(_problem.Options.NumMinimumReplications)
                    SetMaximumReplications(_problem.Options.NumMaximumReplications)
            End Select


        Catch OQex As COptQuestException
            Throw OQex
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' RunSuggestedSolutions limits the run to one iteration per included user solution, plus the
    ''' first one that SuggestSolution builds from the variables' suggested values, and ignores every
    ''' other stop option.
    ''' </summary>
    Protected Sub SetStopOptions()
        Try

            If (_problem.Options.RunSuggestedSolutions) Then
                SetMaximumIterations(_problem.NumUserSolutions + 1)
                Return
            End If

            ' Auto, manual and iteration-count stops are independent flags, so several of them can
            ' be active at once.
            If _problem.Options.AutoStop Then
                SetAutoStop(True)
            End If

            If _problem.Options.ManualStop Then
                SetUserControlledStop(True)
            End If

            If _problem.Options.IterationCountStop Then
                SetMaximumIterations(_problem.Options.NumIterations)
                'make sure that the internal database is large enough to hold
                'the number of iterations we intend to run
                Dim dbSize As Integer = GetDataBaseSize()
                ' For example, 5000 iterations with a database size of 3000 raises the size to
                ' 6000. With a size of 10000 nothing changes, because 6000 is not larger.
                If (_problem.Options.NumIterations + 1000 > dbSize) Then
                    SetDataBaseSize(_problem.Options.NumIterations + 1000)
                End If
            End If


        Catch OQ As COptQuestException
            Throw OQ
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub ValidateProblem()
        Dim C As Constraint
        Dim OQObjective As New COptQuestStringObjective
        Dim obj As Objective = _problem.ActiveObjective()
        Dim suggSol As SuggestedSolution
        Dim decVar As DecisionVariable

        Try
            'this code is used for radio buttons to show feasibility of
            'optimization (any tips will be marked invalid). So if there
            'are no constraints this is the wrong code to use it.
            If _problem.ConstraintCount = 0 AndAlso _problem.Objectives.Count = 0 AndAlso _problem.NumUserSolutions = 0 Then
                ' Returns early only when the problem has no constraints, no objectives and no
                ' user solutions at all.
                Exit Sub
            End If

            ' These definitions exist so that the per-item checks below have engine objects to
            ' query. The Finally block discards them again.
            DefineVariables(_problem.DecisionVars)
            DefineOutputVariables(_problem.OutputVars)
            DefineConstraints(_problem.Constraints)


            'Define objective(s)
            OQObjective.SetEquation(obj.Expression)
            If _problem.ActiveObjective.Maximize Then
                OQObjective.SetMaximize()
            Else
                OQObjective.SetMinimize()
            End If
            AddObjective(OQObjective)

            CheckOptimization()
            'do it twice to test out linear expressions
            CheckOptimization()

        Catch OQEx As COptQuestException
            'do nothing here - the errors are caught within the next try
        End Try

        Try
            ' This loop must run before the suggested-solution checks, because
            ' CheckSuggestedSolution reads each constraint's ValidExpression.
            For Each C In _problem.Constraints
                If C.Included Then
                    Try
                        ' Any exception, from the engine or otherwise, only marks this constraint
                        ' invalid and non-linear. The loop then continues with the next one.
                        C.OptQuestConstraint.CheckExpression()
                        C.ValidExpression = True
                        C.LinearExpression = C.OptQuestConstraint.IsLinear()
                    Catch OQex As COptQuestException
                        C.ValidExpression = False
                        C.LinearExpression = False
                    Catch e As Exception
                        'it is the validcheck runs that are causing the errors that we want to catch, so no messagebox
                        C.ValidExpression = False
                        C.LinearExpression = False


                    End Try
                End If
                Application.DoEvents()
            Next

            'this code is used for radio buttons to show feasibility of
            'optimization (any tips will be marked invalid), which needs
            'a start with objective expression validity
            Try
                ' The objective is checked on its own, so an invalid objective does not affect the
                ' constraint flags above.
                OQObjective.CheckExpression()
                obj.ValidExpression = True
                obj.LinearExpression = OQObjective.IsLinear()
            Catch OQEx As COptQuestException
                obj.ValidExpression = False
                obj.LinearExpression = False
            Catch e As Exception
                obj.ValidExpression = False
                obj.LinearExpression = False

            End Try
            Application.DoEvents()


            For Each suggSol In _problem.SuggestedSolutions
                If suggSol.Included Then
                    CheckSuggestedSolution(suggSol)
                End If
            Next
        Catch OQex As COptQuestException
            Throw OQex
        Catch e As Exception
            Throw e
        Finally
            ' Only included variables are cleared here, while the engine reference of every
            ' constraint is dropped.
            For Each decVar In _problem.DecisionVars
                If decVar.Included Then
                    decVar.OptQuestVar = Nothing
                End If
            Next
            For Each outVar As OutputVariable In _problem.OutputVars
                If outVar.Included Then
                    outVar.OptQuestVar = Nothing
                End If
            Next
            For Each C In _problem.Constraints
                C.OptQuestConstraint = Nothing
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Called by the engine during the search. In additional-replications or rank-and-select mode,
    ''' it refreshes only that mode's display when one is set. Otherwise it falls through to the
    ''' normal handling. Without error control, every call logs and refreshes the solution display.
    ''' With replications, those two steps wait for the last replication of a solution, and earlier
    ''' replications only refresh the status.
    ''' </summary>
    Public Overrides Sub MonitorStatus(ByVal currSol As COptQuestSolution)

        ' Allow Windows to do its thing.
        Application.DoEvents()
        ' If the replications display is unset, control drops to the normal logging below. The
        ' same happens for rank-and-select without its display.
        If IsAdditionalReplicationsMode() Then
            If Not _DisplayReplications Is Nothing Then
                _DisplayReplications.Invoke()
                Return
            End If
        ElseIf IsRankAndSelectionMode() AndAlso Not _DisplayRankAndSelect Is Nothing Then
            _DisplayRankAndSelect.Invoke()
            Return
        End If

        If (_problem.Options.ErrorControl = Options.ErrorControlType.NONE) Then
            If Not (_logWriter Is Nothing) Then
                UpdateLogFile()
            End If
            If Not (_DisplaySolutions Is Nothing) Then
                _DisplaySolutions.Invoke()
            End If
        Else
            If (IsLastReplication()) Then
                If Not (_logWriter Is Nothing) Then
                    UpdateLogFile()
                End If
                If Not (_DisplaySolutions Is Nothing) Then
                    _DisplaySolutions.Invoke()
                End If
            Else
                If Not (_UpdateStatus Is Nothing) Then
                    _UpdateStatus.Invoke()
                End If
            End If
        End If

        ' Allow Windows to do its thing.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Copies the nth best solution's decision values into the simulation model. It needs each
    ''' OptQuestVar still set from the last Init, and the Check and Validate methods clear those
    ''' references. GetNthBestSolution runs outside the Try, so its errors reach the caller.
    ''' </summary>
    Public Sub WriteNthSolutionToModel(ByVal nBest As Integer)
        Dim sol As COptQuestSolution = GetNthBestSolution(nBest)
        Dim decVar As DecisionVariable

        Try
            For Each decVar In _problem.DecisionVars
                If decVar.Included Then
                    _simIF.WriteValueToModel(decVar.SimulationVar, sol.GetVariableValue(decVar.OptQuestVar))
                End If
            Next

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The engine passes the frontier solution, but the delegate is invoked without any arguments.
    ''' </summary>
    Public Overrides Sub EfficientFrontier(ByVal efSolution As COptQuestSolution)
        If Not (_UpdateEF Is Nothing) Then
            _UpdateEF.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Main engine callback, called once for each replication of each candidate. With error control
    ''' on, variable values are loaded only at replication 1, and the later replications of the same
    ''' candidate run on them. For example, with 3 fixed replications, iteration 1 goes
    ''' InitforMoreReplications(0), set values, run(1), run(2), run(3), and iteration 2 goes set
    ''' values, run(1), and so on.
    ''' </summary>
    Public Overrides Sub Evaluate(ByVal currSol As COptQuestSolution)
        Try
            _GCCount = _GCCount + 1
            _totalReplications = _totalReplications + 1
            ' The state becomes RUNNING only when the first evaluation arrives. Between Run and
            ' here it stays ENGINITIALIZING.
            _optState = OptState.OPT_RUNNING
            If IsAdditionalReplicationsMode() Then
                EvaluateMoreReplications(currSol)
                Return
            End If

            If IsRankAndSelectionMode() Then
                EvaluateRankAndSelect(currSol)
                Return
            End If

            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If

            ' Allow Windows to do its thing.
            Application.DoEvents()

            If (_problem.Options.ErrorControl <> Options.ErrorControlType.NONE) Then
                If (currSol.GetReplication() = 1) Then
                    If (currSol.GetIteration() = 1) Then
                        _simIF.InitforMoreReplications(0)
                    End If

                    _simIF.SetVariableValues(currSol) ' To run normally first time
                End If
            Else

                If (currSol.GetIteration() = 1) Then
                    _simIF.InitforMoreReplications(0)
                End If

                _simIF.SetVariableValues(currSol) ' To run normally first time
            End If


            _simIF.RunSimulation(currSol.GetReplication())

            ' A simulation error becomes an engine exception that carries the STR_SIMULATIONERROR
            ' text and the code from GetEvaluateException. It is rethrown below so that the engine
            ' sees the failure.
            If Not _simIF.SimulationError Then

                _simIF.GetOutputVariableValues(currSol)
            Else
                Dim rm As ResourceManager
                rm = New ResourceManager(MyStrings, Me.GetType.Assembly)

                Dim theMsg As String = rm.GetString("STR_SIMULATIONERROR")
                Dim Ex As New COptQuestException(Me.GetEvaluateException, theMsg)
                Throw Ex
            End If
            ' Allow Windows to do its thing.
            Application.DoEvents()

        Catch OQex As COptQuestException
            Throw OQex

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Values are reloaded only when the iteration changes, which _lastIteration tracks and
    ''' RunMoreReplications resets to -1. This relies on all replications of one iteration arriving
    ''' one after another. The value passed on is the replication number minus one, so replication 6
    ''' passes 5.
    ''' </summary>
    Protected Sub EvaluateMoreReplications(ByVal currSol As COptQuestSolution)
        ' Allow Windows to do its thing.
        Application.DoEvents()
        Dim iteration As Integer = currSol.GetIteration
        Dim replication As Integer = currSol.GetReplication

        If (iteration <> _lastIteration) Then
            _lastIteration = iteration
            _simIF.SetVariableValues(currSol)
            Dim firstNewReplication As Integer
            firstNewReplication = replication - 1    'make sure solutions are not duplicted
            _simIF.InitforMoreReplications(firstNewReplication)

        End If

        _simIF.RunSimulation(replication)

        If Not _simIF.SimulationError Then

            _simIF.GetOutputVariableValues(currSol)
        Else
            Dim rm As ResourceManager
            rm = New ResourceManager(MyStrings, Me.GetType.Assembly)

            Dim theMsg As String = rm.GetString("STR_SIMULATIONERROR")
            Dim Ex As New COptQuestException(Me.GetEvaluateException, theMsg)
            Throw Ex
        End If
        ' Allow Windows to do its thing.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Appends the current solution's iteration, replication and objective value to Trace.log in
    ''' the temp folder. All errors are ignored.
    ''' </summary>
    Private Sub Trace()
        Dim Sol As COptQuestSolution
        Dim logFilePath As String
        Dim tLine As String
        Dim traceWriter As StreamWriter

        Try
            Sol = GetCurrentSolution()
            logFilePath = System.IO.Path.GetTempPath() + "Trace.log"


            traceWriter = New StreamWriter(logFilePath, True)
            tLine = "Iteration = " + Sol.GetIteration().ToString() + _
                    "  Replication = " + Sol.GetReplication().ToString() + _
                    "  Obj Value = " + Sol.GetObjectiveValue().ToString()
            traceWriter.WriteLine(tLine)
            traceWriter.Close()
        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Appends each decision variable's value in the given solution to the same Trace.log. Failures
    ''' are silently ignored.
    ''' </summary>
    Private Sub TraceDecVars(ByVal currSol As COptQuestSolution)
        Dim logFilePath As String
        Dim tLine As String
        Dim traceWriter As StreamWriter

        Try
            logFilePath = System.IO.Path.GetTempPath() + "Trace.log"
            traceWriter = New StreamWriter(logFilePath, True)
            tLine = "Solution for iteration = " + currSol.GetIteration().ToString()
            traceWriter.WriteLine(tLine)

            For Each decVar As DecisionVariable In _problem.DecisionVars
                tLine = decVar.Name + " = " + currSol.GetVariableValue(decVar.OptQuestVar).ToString()
                traceWriter.WriteLine(tLine)
            Next

            traceWriter.Close()
        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as EvaluateMoreReplications, but for rank-and-select mode.
    ''' RunRankAndSelect resets _lastIteration so that the first candidate always loads its values.
    ''' </summary>
    Protected Sub EvaluateRankAndSelect(ByVal currSol As COptQuestSolution)

        ' Allow Windows to do its thing.
        Application.DoEvents()

        Dim iteration As Integer = currSol.GetIteration
        Dim replication As Integer = currSol.GetReplication

        If (iteration <> _lastIteration) Then
            _lastIteration = iteration
            _simIF.SetVariableValues(currSol)
            Dim firstNewReplication As Integer
            firstNewReplication = replication - 1    'make sure solutions are not duplicted
            _simIF.InitforMoreReplications(firstNewReplication)

        End If

        _simIF.RunSimulation(replication)

        If Not _simIF.SimulationError Then

            _simIF.GetOutputVariableValues(currSol)
        Else
            Dim rm As ResourceManager
            rm = New ResourceManager(MyStrings, Me.GetType.Assembly)

            Dim theMsg As String = rm.GetString("STR_SIMULATIONERROR")
            Dim Ex As New COptQuestException(Me.GetEvaluateException, theMsg)
            Throw Ex
        End If
        ' Allow Windows to do its thing.
        Application.DoEvents()
    End Sub

    'For logging
    Protected Sub UpdateLogFile()
        Dim C As Constraint
        Dim feasible As String
        Dim theMsg As String
        Dim currSol As COptQuestSolution
        Dim bestSol As COptQuestSolution
        Dim decVar As DecisionVariable
        Dim outVar As OutputVariable
        Dim theObjective As Objective

        Try

            ' The caller must make sure _logWriter is not Nothing, because this method writes
            ' without checking. The NEW BEST marker appears when the best solution's iteration
            ' equals the current one, meaning this evaluation produced it.
            currSol = GetCurrentSolution()
            bestSol = GetBestSolution()

            theMsg = "Simulation: " & currSol.GetIteration().ToString()
            If bestSol.GetIteration() = currSol.GetIteration() Then
                theMsg = theMsg & "   ****NEW BEST SOLUTION****"
            End If
            _logWriter.WriteLine(theMsg)
            _logWriter.WriteLine(DateTime.Now.ToString)

            ' The replication count is written for both replication modes. The standard deviation
            ' and the replication stop reason are written only for VARYREPLICATIONS.
            If _problem.Options.ErrorControl <> Options.ErrorControlType.NONE Then
                theMsg = "Number of Replications: " & currSol.GetReplication().ToString()
                _logWriter.WriteLine(theMsg)
            End If
            If _problem.Options.ErrorControl = Options.ErrorControlType.VARYREPLICATIONS Then
                theMsg = "Std Dev = " & currSol.GetReplicationStandardDeviation.ToString
                theMsg = theMsg & "  Termination Reason = " & currSol.GetReplicationTerminationReasonString()
                _logWriter.WriteLine(theMsg)
            End If
            _logWriter.WriteLine("  ")
            _logWriter.WriteLine("Values of Decision Variables")
            For Each decVar In _problem.DecisionVars
                If decVar.Included Then
                    theMsg = decVar.Name & ":  " & currSol.GetVariableValue(decVar.OptQuestVar).ToString()
                    _logWriter.WriteLine(theMsg)
                End If
            Next
            _logWriter.WriteLine("  ")
            _logWriter.WriteLine("Values of Output Variables")
            For Each outVar In _problem.OutputVars
                If outVar.Included Then
                    theMsg = outVar.Name & ":  " & currSol.GetVariableValue(outVar.OptQuestVar).ToString
                    _logWriter.WriteLine(theMsg)
                End If
            Next
            _logWriter.WriteLine("  ")

            theObjective = _problem.ActiveObjective()
            If Not theObjective Is Nothing Then
                ' Produces lines such as "Profit:  120(Best = 150)", with "  Infeasible" added
                ' before the parenthesis closes when the best solution is infeasible.
                theMsg = theObjective.Name & ":  " & currSol.GetObjectiveValue().ToString() & _
                         "(Best = " & bestSol.GetObjectiveValue().ToString()
                If Not (IsBestFeasible()) Then theMsg = theMsg & "  Infeasible"
                theMsg = theMsg & ")"
                _logWriter.WriteLine(theMsg)
            End If
            For Each C In _problem.Constraints
                If C.Included Then
                    theMsg = C.Name & ":  "
                    ' Feasibility is reported for the best solution, not the current one. The
                    ' Linear flag is the one last stored by ValidateProblem, CheckConstraint or
                    ' the Check methods.
                    If bestSol.IsFeasible(C.OptQuestConstraint) Then
                        feasible = "feasible"
                    Else
                        feasible = "infeasible"
                    End If
                    If C.LinearExpression Then
                        theMsg = theMsg & "Linear "
                    Else
                        theMsg = theMsg & "NonLinear "
                    End If
                    theMsg = theMsg & feasible
                    _logWriter.WriteLine(theMsg)
                End If
            Next

            _logWriter.WriteLine("  ")
            _logWriter.WriteLine("  ")
            _logWriter.Flush()
        Catch OQex As COptQuestException
            OptQuestEx.ShowOQExException(OQex)
        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try

    End Sub

    ''' <summary>
    ''' Writes only the current solution's output variables, tagged with its replication. Unlike
    ''' UpdateLogFile, it checks _logWriter itself.
    ''' </summary>
    Protected Sub WriteOutputValuesToLog()
        Dim outVar As OutputVariable
        Dim theMsg As String
        Dim currSol As COptQuestSolution

        Try
            If _logWriter Is Nothing Then
                Return
            End If

            currSol = GetCurrentSolution()
            theMsg = "Output Variables at Replication: " & currSol.GetReplication().ToString()

            _logWriter.WriteLine(theMsg)

            For Each outVar In _problem.OutputVars
                If outVar.Included Then
                    theMsg = outVar.Name & ":  " & currSol.GetVariableValue(outVar.OptQuestVar).ToString
                    _logWriter.WriteLine(theMsg)
                End If
            Next

            _logWriter.WriteLine("  ")
        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try
    End Sub

#Region "Optimization constructors"

    ''' <summary>
    ''' Must run before Run. Any failure sets the state to COMPLETE so that OptimizationRunning
    ''' returns False, and the exception is rethrown. Only engine errors also set TerminationText.
    ''' </summary>
    Public Sub Setup()
        Try
            Init()
            _simIF.SimulationInit()

        Catch OQex As COptQuestException
            _terminationText = OQex.Description
            _optState = OptState.OPT_COMPLETE
            Throw OQex

        Catch ex As Exception
            _optState = OptState.OPT_COMPLETE
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The state becomes ENGINITIALIZING here, RUNNING at the first Evaluate, and COMPLETE in
    ''' OptimizeComplete. The Finally block always stamps the end time, records termination and
    ''' prints the summary, even after an exception.
    ''' </summary>
    Public Sub Run()
        Try
            _optState = OptState.OPT_ENGINITIALIZING
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If
            m_OptSummary = New OptSummary(Me)
            m_OptSummary.SetOptStartTime()

            Optimize()

        Catch OQex As COptQuestException
            ' OptimizeComplete runs afterwards in the Finally block and resets TerminationText, so
            ' this description does not last beyond Run.
            _terminationText = OQex.Description
            Throw OQex

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Throw ex

        Finally
            m_OptSummary.SetOptEndTime()
            OptimizeComplete()
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If

            If Not _logWriter Is Nothing Then
                m_OptSummary.PrintSummary(_logWriter)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Records the end of any run. It clears the simulation's StopOpt flag that UserStoppedOpt may
    ''' have raised, then maps reason 5 to STR_OPTSOLUTION and 4 to STR_AUTOSTOP. Every other reason
    ''' leaves TerminationText empty.
    ''' </summary>
    Private Sub OptimizeComplete()
        Dim rm As ResourceManager
        rm = New ResourceManager(MyStrings, Me.GetType.Assembly)

        Try
            _optState = OptState.OPT_COMPLETE
            _simIF.StopOpt = False
            _terminationReason = GetTerminationReason()
            _terminationText = ""
            If _terminationReason = 5 Then
                _terminationText = rm.GetString("STR_OPTSOLUTION")
            ElseIf _terminationReason = 4 Then
                _terminationText = rm.GetString("STR_AUTOSTOP")
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Continues a finished run for numIterations more iterations. It skips ENGINITIALIZING, clears
    ''' the user-stop flag, and only shows errors, where Run rethrows them. The Finally block sets
    ''' COMPLETE again even if OptimizeComplete was never reached.
    ''' </summary>
    Public Sub RunMoreIterations(ByVal numIterations As Integer)
        Try
            _optState = OptState.OPT_RUNNING
            _userStoppedOpt = False

            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If

            SetAdditionalIterations(numIterations)
            ' The new summary covers only these extra iterations.
            m_OptSummary = New OptSummary(Me)
            m_OptSummary.SetOptStartTime()
            OptimizeAdditional()
            OptimizeComplete()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        Finally
            _optState = OptState.OPT_COMPLETE
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If
            m_OptSummary.SetOptEndTime()
            If Not (_logWriter Is Nothing) Then
                m_OptSummary.PrintSummary(_logWriter)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Requests numReps more replications for numSolutions solutions. While the engine reports
    ''' additional-replications mode, Evaluate sends each callback to EvaluateMoreReplications. No
    ''' summary is printed for this step.
    ''' </summary>
    Public Sub RunMoreReplications(ByVal numReps As Integer, ByVal numSolutions As Integer)
        Try
            _numReplicationSolutions = numSolutions
            _optState = OptState.OPT_RUNNING
            _lastIteration = -1 'for easy end check
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If
            SetAdditionalReplications(numReps)
            SetAdditionalReplicationsSolutions(numSolutions)
            ' RefinedSolutions is set before the engine call, so it stays True even if the call
            ' fails.
            _refinedSolutions = True
            OptimizeAdditional()
            OptimizeComplete()
        Catch ex As Exception

            OptQuestEx.ShowException(ex)
        Finally
            _optState = OptState.OPT_COMPLETE
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Sets up rank-and-select with the indifference zone, the correct-selection probability, the
    ''' replication cap and the solution count, then runs it. SetMaximumReplications replaces the
    ''' cap that SetOptions chose for the main run. Engine errors are shown through the
    ''' engine-specific display and not rethrown.
    ''' </summary>
    Public Sub RunRankAndSelect(ByVal IZone As Double, ByVal probability As Double, ByVal numReps As Integer, ByVal numSolutions As Integer)
        Try
            _numRankSelectSolutions = numSolutions
            _optState = OptState.OPT_RUNNING
            _lastIteration = -1 'for easy end check
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If
            SetMaximumReplications(numReps)
            SetRankAndSelectionSolutions(numSolutions)
            SetRankAndSelectionCorrectProbability(probability)
            SetRankAndSelectionIndifferenceZone(IZone)
            _refinedSolutions = True
            RankAndSelect()

            OptimizeComplete()

        Catch OQex As COptQuestException
            OptQuestEx.ShowOQExException(OQex)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        Finally
            _optState = OptState.OPT_COMPLETE
            If Not (_UpdateStatus Is Nothing) Then
                _UpdateStatus.Invoke()
            End If

        End Try
    End Sub

#End Region

End Class
