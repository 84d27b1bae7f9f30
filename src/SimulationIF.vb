' Links an OptQuest problem definition to the active Arena simulation model. Init attaches to the
' Arena application and prepares the model, then the load methods read its controls and responses
' into the problem. For each candidate solution, SetVariableValues writes control values into
' SIMAN, RunSimulation runs replications and GetOutputVariableValues reads the responses back into
' the solution. Waiting is done by polling: the StatusNotification and SimanError handlers set
' flags (_EventStartOver, _EventReplicationComplete, _EventStepDone, _ArenaError) that busy loops
' check while pumping Windows messages with DoEvents. Init must succeed before the other calls,
' because it sets _oModel, the saved display defaults and the replication length, and
' _problem.LoadFailed is the shared signal to abandon a load or setup.
Option Explicit On
Imports Arena
Imports com.qualavan.optquest
Imports System.Resources
Imports System.Collections.Specialized

Public Class SimulationIF
    Implements IDisposable

    'define constants
    Private Const DISPID_EventFire As Integer = 1

    Private Const DISPID_Open As Integer = 2
    Private Const DISPID_Save As Integer = 3

    Private Const DISPID_RunBegin As Integer = 10
    Private Const DISPID_RunBeginSimulation As Integer = 11
    Private Const DISPID_RunBeginReplication As Integer = 12
    Private Const DISPID_RunEndReplication As Integer = 13
    Private Const DISPID_RunEndSimulation As Integer = 14
    Private Const DISPID_RunEnd As Integer = 15

    Private Const DISPID_Step As Integer = 20
    Private Const DISPID_Pause As Integer = 21
    Private Const DISPID_Resume As Integer = 22
    Private Const DISPID_FastForward As Integer = 23
    Private Const DISPID_Restart As Integer = 24
    Private Const DISPID_Break As Integer = 25
    Private Const DISPID_Keystroke As Integer = 30
    Private Const DISPID_Observation As Integer = 31

    Private Const DISPID_Event As Integer = 34
    Private Const DISPID_Read As Integer = 35
    Private Const DISPID_Write As Integer = 36
    Private Const DISPID_Close As Integer = 37
    Private Const DISPID_ClearStats As Integer = 38
    Private Const DISPID_UserEq As Integer = 39
    Private Const DISPID_UserFn As Integer = 40
    Private Const DISPID_UserRule As Integer = 41
    Private Const DISPID_UserInteg As Integer = 42
    Private Const DISPID_UserIntegInit As Integer = 43
    Private Const DISPID_SimanError As Integer = 44

    Private Const DISPID_RTInit As Integer = 50
    Private Const DISPID_RTSend As Integer = 51
    Private Const DISPID_RTReceive As Integer = 52
    Private Const DISPID_RTTerm As Integer = 53

    Private Const DISPID_InitMaxTimeAdvance As Integer = 54
    Private Const DISPID_GetMaxTimeAdvance As Integer = 55

    ''' <summary>
    ''' Set by Init to the application's active model and Nothing before that; most members cast it
    ''' to Arena.IModel to reach its SIMAN object, so they depend on Init having succeeded.
    ''' </summary>
    Private _oModel As Arena.Model          'simulation model object
    ''' <summary>
    ''' Connect and Init attach to Arena only while this is Nothing; WithEvents routes its
    ''' StatusNotification event to _oArena_StatusNotification1.
    ''' </summary>
    Public WithEvents m_oArena As Arena.Application     'application object
    ''' <summary>
    ''' Assigned in Init from the model, so SIMAN error and warning callbacks reach
    ''' ModelLogic_SimanError.
    ''' </summary>
    Private WithEvents m_modelLogic As Arena.ModelLogic
    Private _problem As ProblemDefinition
    Private _versionNumber As Integer
    Private _ModelName As String

    Private _ArenaActivated As Boolean
    ''' <summary>
    ''' Backs StopOpt; RunSimulation and ArenaStartOver poll it to leave their wait loops early, and
    ''' Init clears it.
    ''' </summary>
    Private _ArenaStop As Boolean
    ''' <summary>
    ''' Set by Connect when the application reports no OptQuest license; Init then checks the model
    ''' against demo limits.
    ''' </summary>
    Private _DemoVersion As Boolean
    ''' <summary>
    ''' Raised by exception handlers and by SIMAN error messages; RunSimulation stops waiting as
    ''' soon as it is set.
    ''' </summary>
    Private _ArenaError As Boolean
    ''' <summary>
    ''' Kept so that only the first SIMAN warning shows a message box; nothing here clears it again.
    ''' </summary>
    Private _SimanWarning As Boolean

    ''' <summary>
    ''' Event flags: each is cleared just before an action is started, set by the StatusNotification
    ''' handler when the matching event arrives, and polled by the waiting method.
    ''' </summary>
    Private _EventStartOver As Boolean
    Private _EventReplicationComplete As Boolean
    Private _EventStepDone As Boolean

    ''' <summary>
    ''' Display and run settings captured by Init before it changes them, so ResetSimulation can put
    ''' the model back the way it found it.
    ''' </summary>
    Private _DefaultQuietMode As Boolean
    Private _DefaultBatchMode As Boolean
    Private _DefaultPause As Boolean
    Private _DefaultRunInFullScreen As Boolean
    Private _DefaultRunMaximumReplications As Double
    ''' <summary>
    ''' Replication end time read from the model in Init and written back before runs, because
    ''' SimulationInit and the run methods reset other run settings around it.
    ''' </summary>
    Private _ArenaLengthofReplication As Double
    Private _ArenaInformation As ArenaInformation

    ''' <summary>
    ''' Base name of the string resource that holds all user-facing messages and captions used
    ''' below.
    ''' </summary>
    Private Const MYSTRINGS As String = "QualaVan.OptQuestNETApp.ArenaStrings"

    ''' <summary>
    ''' No Arena connection is made here; Connect or Init attach later, and all status flags start
    ''' cleared.
    ''' </summary>
    Public Sub New(ByVal problem As ProblemDefinition)

        _problem = problem
        _oModel = Nothing
        m_oArena = Nothing
        _ArenaActivated = False
        _ArenaStop = False
        _ArenaError = False
        _SimanWarning = False
    End Sub

    ''' <summary>
    ''' Ends any run and restores the saved model settings; ResetSimulation rethrows its own errors,
    ''' so disposal can raise them.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        RestoreOriginalValues()
        ResetSimulation()
    End Sub

    Shared ReadOnly Property OptQuestLicense() As Integer
        Get
            Return 0 'set the OptQuest license ID here
        End Get
    End Property

    ReadOnly Property DemoVersion() As Boolean
        Get
            Return _DemoVersion
        End Get

    End Property

    Shared ReadOnly Property ManualNodeRefresh() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Setting this to True makes RunSimulation and ArenaStartOver give up waiting at their next
    ''' poll; Init sets it back to False.
    ''' </summary>
    Property StopOpt() As Boolean
        Get
            Return _ArenaStop
        End Get
        Set(ByVal Value As Boolean)
            _ArenaStop = Value
        End Set
    End Property

    ReadOnly Property SimulationError() As Boolean
        Get
            Return _ArenaError
        End Get
    End Property

    ReadOnly Property ModelName() As String
        Get
            Return _ModelName
        End Get
    End Property

    ''' <summary>
    ''' Capability flags are fixed constants, answered without any Arena call, so they can be read
    ''' before connecting.
    ''' </summary>
    Shared ReadOnly Property SupportsErrorControl() As Boolean
        Get
            Return True
        End Get
    End Property

    Shared ReadOnly Property SupportsRankSelect() As Boolean
        Get
            Return True
        End Get
    End Property

    Shared ReadOnly Property SupportsAdditionalReplications() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Replacing the definition changes the target of every later read and write, including the
    ''' LoadFailed checks.
    ''' </summary>
    Property ProblemDefn() As ProblemDefinition
        Get
            Return _problem
        End Get
        Set(ByVal Value As ProblemDefinition)
            _problem = Value
        End Set
    End Property

    'Load control and output variables from simulation model
    Public Sub LoadModelData()

        ''''''''''''''''''''''''''''''''''''''''''''
        '
        'Inputs: _problem - OptQuest problem setup object
        'Assumptions: model has been open call sequence works for all types except Cost and SlxVba variables
        'Effects:     reads simulation definition parameters from the model into _problem
        ''''''''''''''''''''''''''''''''''''''''''''

        Try

            ' After the problem is filled, the run that Init began with StartOver is ended.
            ArenaLoadModelData(_problem)
            CType(_oModel, Arena.IModel).End()

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds decision and output variables in prob from the model's OptQuest description, giving
    ''' each control default bounds around its current value and leaving everything excluded.
    ''' </summary>
    Public Sub ArenaLoadModelData(ByVal prob As ProblemDefinition)

        ''''''''''''''''''''''''''''''''''''''''''''
        '
        'Inputs: _problem - OptQuest problem setup object
        'Assumptions: model has been open call sequence works for all types except Cost and SlxVba variables
        'Effects:     reads simulation definition parameters from the model into _problem
        ''''''''''''''''''''''''''''''''''''''''''''

        Dim xmlString As String
        Dim arenaInfo As ArenaInformation
        Dim controlVar As SimulationVariable
        Dim simOutput As SimulationOutput
        Dim outputVar As OutputVariable
        Dim controlDefn As DecisionVariable
        Dim rm As ResourceManager


        Try

            arenaInfo = New ArenaInformation
            ' SIMAN supplies the model's controls and responses as one XML string, which
            ' ArenaInformation parses into its two collections.
            xmlString = CType(_oModel, Arena.IModel).SIMAN.OptQuestInfo()
            arenaInfo.ReadXML(xmlString)

            prob.ModelName = ModelName

            ' Without any controls there is nothing to optimize; the failure flag goes on _problem
            ' even when prob is a scratch definition, because that is what UpdateProblemFromModel
            ' checks after this call.
            If arenaInfo.SimulationVariables.Count = 0 Then
                rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)
                MessageBox.Show(rm.GetString("STR_NOCONTROLS"), rm.GetString("STR_ERROR"))
                _problem.LoadFailed = True
                Return
            End If

            For Each controlVar In arenaInfo.SimulationVariables

                'copy info from Arena full name vector to ProblemDefinition VariableDefinition object
                controlDefn = prob.AddVariable()

                controlDefn.SimulationVar = controlVar
                ' New controls start excluded, so nothing is optimized until it is chosen.
                controlDefn.Included = False
                controlDefn.Name = controlVar.DisplayName
                ' Resources become integer variables one step either side of the current value,
                ' with the lower bound kept above zero where it can be: current 3 gives 2 to 4,
                ' current 1 gives 1 to 2 (since 1 - 1 is not above 0), and current 0 gives 0 to 1.
                If controlVar.ControlType = SimulationVariable.SimulationVariableType.RESOURCE Then
                    controlDefn.Type = DecisionVariable.VariableType.VARDISCRETE
                    controlDefn.DiscreteStepSize = 1
                    If controlVar.CurrentValue - 1 > 0 Then
                        controlDefn.LowerBound = controlVar.CurrentValue - 1
                    Else
                        controlDefn.LowerBound = controlVar.CurrentValue
                    End If
                    controlDefn.UpperBound = controlVar.CurrentValue + 1
                    controlDefn.SuggestedValue = controlVar.CurrentValue
                Else
                    controlDefn.Type = DecisionVariable.VariableType.VARCONTINUOUS
                    controlDefn.Name = controlVar.DisplayName
                    controlDefn.SuggestedValue = controlVar.CurrentValue
                    ' Other controls get a range of plus or minus ten percent, ordered by sign so
                    ' the lower bound stays below the upper: 50 gives 45 to 55, -50 gives -55 to
                    ' -45, and 0 gives a range of 0 to 0.
                    If controlVar.CurrentValue >= 0 Then
                        controlDefn.LowerBound = 0.9 * controlVar.CurrentValue
                        controlDefn.UpperBound = 1.1 * controlVar.CurrentValue
                    Else
                        controlDefn.LowerBound = 1.1 * controlVar.CurrentValue
                        controlDefn.UpperBound = 0.9 * controlVar.CurrentValue
                    End If
                End If

                ' Pumping messages keeps the window responsive during long loads, and the
                ' LoadFailed check after it lets a cancel raised meanwhile stop the load, leaving
                ' the variables added so far in prob.
                System.Windows.Forms.Application.DoEvents()
                If _problem.LoadFailed Then
                    Return
                End If

            Next

            ' Responses are only registered by name and marked excluded; no bounds or values are
            ' set for them.
            For Each simOutput In arenaInfo.SimulationOutputs

                'copy info from Arena full name vector to new variable definition object
                outputVar = prob.AddOutputVariable()

                outputVar.SimulationOutput = simOutput
                outputVar.Included = False
                outputVar.Name = simOutput.DisplayName

                System.Windows.Forms.Application.DoEvents()
                If _problem.LoadFailed Then
                    Return
                End If
            Next

            Return

        Catch ex As Exception

            ' Any parsing or model error marks the load as failed, so callers treat the problem as
            ' unusable.
            OptQuestEx.ShowException(ex)
            _problem.LoadFailed = True

        End Try

    End Sub

    ''' <summary>
    ''' Re-reads the model into a scratch definition, then merges it into the existing _problem:
    ''' controls and responses that vanished are removed, and new ones are added.
    ''' </summary>
    Sub UpdateProblemFromModel()

        ''''''''''''''''''''''''''''''''''''''''''''
        '
        'Inputs: _problem - OptQuest problem setup object
        'Assumptions: model has been open call sequence works for all types except Cost and SlxVba variables
        'Effects:     updates the problem setup to reference the current model
        ''''''''''''''''''''''''''''''''''''''''''''

        Dim temp As ProblemDefinition
        Dim rm As ResourceManager
        Dim msg As String

        Try

            temp = New ProblemDefinition

            'get problem information from the simulation
            ArenaLoadModelData(temp)
            ' ArenaLoadModelData reports failure on _problem, not on the scratch copy, so the
            ' check is made there.
            If _problem.LoadFailed Then Return

            temp.ModelName = ModelName

            ' Files flagged as VB6 adopt the current model name silently; other files compare
            ' names without regard to case, and the user decides whether a mismatch is acceptable.
            If _problem.VB6OptFile Then
                'In VB6 OptQuest files did not store the model name in the 
                'OptQuest file make _Problem.ModelName = ModelName
                _problem.ModelName = ModelName
            Else
                'In .NET OptQuestFiles, the problem.ModelName field is written to the Model 
                'Name attribute in the OQPROBLEM node.  To correct the situation that occurs
                'when a user renames the Arena model file, we'll compare the Arena model 
                'name with the model name in the OptQuest file and if they are different, ask
                'the user if the OptQuest file is for this model.  If the answer is yes,
                'we set the problem to output the current Arena model name to OptQuest XML file.
                If String.Compare(ModelName, _problem.ModelName, True) <> 0 Then
                    rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)
                    msg = rm.GetString("STR_ARENAMODEL") & ModelName & vbCrLf & _
                        rm.GetString("STR_OPTMODEL") & _problem.ModelName & vbCrLf & _
                        rm.GetString("STR_CONTINUE")
                    If MessageBox.Show(msg, _
                                       rm.GetString("STR_WARNING"), _
                                       MessageBoxButtons.YesNo, _
                                       MessageBoxIcon.Warning) = DialogResult.No Then
                        _problem.LoadFailed = True
                        Return
                    Else
                        _problem.ModelName = ModelName
                    End If
                End If
            End If

            ' Let pending messages run before the merge, which can show its own prompts.
            System.Windows.Forms.Application.DoEvents()

            ' Controls are merged before responses; if the user declines the missing-controls
            ' prompt, LoadFailed is set and the responses are left untouched.
            UpdateVariablesFromModel(temp)
            If _problem.LoadFailed Then Return

            UpdateOutputVariablesFromModel(temp)


        Catch ex As Exception
            OptQuestEx.ShowException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Restarts the model, then writes each included decision variable's value from the solution
    ''' into SIMAN using the symbol number that SimulationInit resolved for array elements.
    ''' </summary>
    Sub SetVariableValues(ByVal currSol As COptQuestSolution)

        Dim decisionVar As DecisionVariable
        Dim val As Double
        Dim symbol As Integer
        Dim vr As OQDouble
        Dim sim As Arena.SIMAN

        Try
            Call ArenaStartOver()

            sim = CType(_oModel, Arena.IModel).SIMAN

            For Each decisionVar In _problem.DecisionVars
                If decisionVar.Included Then
                    symbol = decisionVar.SimulationVar.SymbolNumber
                    vr = New OQDouble(currSol.GetVariableValue(decisionVar.OptQuestVar))
                    ' The solver value is passed through OQDouble.RoundToNPlaces(4) before it is
                    ' written.
                    val = vr.RoundToNPlaces(4)

                    ' Both the initial and the current value are written, so the setting applies
                    ' to the restarted run as well as to the model's starting state; controls that
                    ' are neither RESOURCE nor VARIABLE are not written.
                    If decisionVar.SimulationVar.ControlType = SimulationVariable.SimulationVariableType.RESOURCE Then
                        CType(sim, Arena.ISIMAN).InitialResourceCapacityFractional(symbol) = val
                        CType(sim, Arena.ISIMAN).ResourceCapacityFractional(symbol) = val
                    ElseIf decisionVar.SimulationVar.ControlType = SimulationVariable.SimulationVariableType.VARIABLE Then
                        CType(sim, Arena.ISIMAN).InitialVariableArrayValue(symbol) = val
                        CType(sim, Arena.ISIMAN).VariableArrayValue(symbol) = val
                    End If
                End If
            Next

            sim = Nothing

        Catch oqex As COptQuestException
            OptQuestEx.ShowOQExException(oqex)
            Throw oqex

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            _ArenaError = True
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' After a run, reads the statistic that matches each included response's type and stores it in
    ''' the solution under that response's OptQuest variable.
    ''' </summary>
    Sub GetOutputVariableValues(ByVal currSol As COptQuestSolution)

        Dim val As Double
        Dim outVar As OutputVariable
        Dim symbol As Integer
        Dim sim As Arena.SIMAN

        Try

            sim = CType(_oModel, Arena.IModel).SIMAN

            For Each outVar In _problem.OutputVars

                If outVar.Included Then

                    'record observation
                    symbol = outVar.SimulationOutput.SymbolNumber

                    ' The response type picks the SIMAN statistic: counter value, time-persistent
                    ' or discrete average, output value, tally average or variable value; UNKNOWN
                    ' throws, which the handler below turns into _ArenaError and rethrows.
                    Select Case outVar.SimulationOutput.ResponseType
                        Case SimulationOutput.SimulationOutputType.COUNTER
                            val = sim.CounterValue(symbol)
                        Case SimulationOutput.SimulationOutputType.CSTAT
                            val = sim.CStatAverage(symbol)
                        Case SimulationOutput.SimulationOutputType.DSTAT
                            val = sim.DStatAverage(symbol)
                        Case SimulationOutput.SimulationOutputType.OUTPUT
                            val = sim.OutputStatisticValue(symbol)
                        Case SimulationOutput.SimulationOutputType.TALLY
                            val = sim.TallyAverage(symbol)
                        Case SimulationOutput.SimulationOutputType.VARIABLE
                            val = sim.VariableArrayValue(symbol)
                        Case SimulationOutput.SimulationOutputType.UNKNOWN
                            Throw New Exception("SimIF.GetOutputVariableValues(): Bad output var type")
                    End Select

                    currSol.SetVariableValue(outVar.OptQuestVar, val)

                End If

            Next

            sim = Nothing

        Catch oqex As COptQuestException
            OptQuestEx.ShowOQExException(oqex)
            Throw oqex

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            _ArenaError = True
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Runs one more replication and returns once it ends, the user stops, or an error is flagged;
    ''' on the first replication of a solution it also reapplies the run length and turns on
    ''' statistics reset between replications.
    ''' </summary>
    Sub RunSimulation(ByVal replication As Integer)

        Dim q As Integer

        Try
            If replication = 1 Then
                CType(_oModel, Arena.IModel).SIMAN.RunEndTime = _ArenaLengthofReplication
                'next statement may fix getting different values for text vs. stat collector
                CType(_oModel, Arena.IModel).SIMAN.InitializeStatisticsBetweenReplications = True
            End If

            'setting maximum replications above replication number, will keep simulation from pauseing between replications
            'that means we don't need to change PauseBetweenReplication property while the optimization is running
            'adding 2 - add one because the maximum is not reached until the replication after


            CType(_oModel, Arena.IModel).SIMAN.RunMaximumReplications = replication + 2

            ' With the limit set above, replication 3 gives a maximum of 5, so the model runs on
            ' instead of pausing. The flag is cleared before Go so that a completion from an
            ' earlier replication cannot end this wait.
            _EventReplicationComplete = False

            ' Go returns before the replication finishes, so completion is detected through the
            ' event flag below.
            CType(_oModel, Arena.IModel).Go(Arena.smGoType.smGoSimulation)

            ' Each pass pumps messages eleven times (0 To 10) so the event handlers can run; the
            ' wait ends only on a stop, an error, or the flag set by the RunEndReplication or
            ' Break event.
            While True

                For q = 0 To 10
                    System.Windows.Forms.Application.DoEvents()
                Next q

                If _ArenaStop Or _ArenaError Then
                    Exit While
                End If

                If _EventReplicationComplete Then
                    Exit While
                End If
            End While

        Catch ex As System.Exception
            OptQuestEx.ShowException(ex)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Prepares a solution for further replications: it reapplies the run length and statistics
    ''' reset, and stores the count already done in PreviousReplications, which Init and
    ''' ResetSimulation set back to 0.
    ''' </summary>
    Sub InitforMoreReplications(ByVal completedReplications As Integer)

        Try

            CType(_oModel, Arena.IModel).SIMAN.RunEndTime = _ArenaLengthofReplication
            'next statement may fix getting different values for text vs. stat collector
            CType(_oModel, Arena.IModel).SIMAN.InitializeStatisticsBetweenReplications = True

            _oModel.PreviousReplications = completedReplications
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Attaches to the running Arena application through GetObject with an empty path and a class
    ''' name, and does nothing if already attached. Demo mode is recorded when the application
    ''' reports no OptQuest license. Errors are only shown, so m_oArena may remain Nothing.
    ''' </summary>
    Sub Connect()

        Dim rm As ResourceManager

        Try

            ' Start and connect to Arena
            If Not m_oArena Is Nothing Then
                Exit Sub
            End If
            rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)
            m_oArena = CType(GetObject("", "Arena.Application"), Arena.Application)
            _DemoVersion = Not CType(m_oArena, Arena.IArenaApp).HasOptQuestLicense

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the active model for optimization. It attaches to Arena, makes sure no model is
    ''' mid-run, restarts and checks the model, saves the display and run settings it will change,
    ''' and reads the replication length. Each failure shows a message and sets _problem.LoadFailed.
    ''' </summary>
    Sub Init()

        Dim model As Arena.Model

        Dim rm As ResourceManager


        rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)

        Try


            ' Start and connect to Arena
            If m_oArena Is Nothing Then
                m_oArena = CType(GetObject("", "Arena.Application"), Arena.Application)
            End If

            ' An application with no open model cannot be optimized.
            If CType(m_oArena, Arena.IArenaApp).Models.Count = 0 Then
                MessageBox.Show(rm.GetString("STR_NOARENAMODEL"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                _problem.LoadFailed = True
                Exit Sub

            End If


            ' A model left from an earlier solve is reset and released first; errors during that
            ' cleanup are ignored so a fresh setup can continue.
            If Not _oModel Is Nothing Then

                Try 'Turn off animation if it was turned on in a previous solve.
                    RestoreOriginalValues()
                    ResetSimulation()
                    _oModel = Nothing
                Catch e As Exception
                End Try

            End If

            ' Only the first model found outside editing state is handled because of Exit For: the
            ' user either ends it or the setup fails.
            For Each model In CType(m_oArena, Arena.IArenaApp).Models
                If model.State <> Arena.smStateType.smStateEditing Then
                    If MessageBox.Show(model.Name & rm.GetString("STR_MODELRUNNING"), rm.GetString("STR_ERROR"), MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes Then
                        model.End()
                        System.Windows.Forms.Application.DoEvents()
                    Else
                        _problem.LoadFailed = True
                    End If
                    Exit For
                End If
            Next


            If _problem.LoadFailed Then Exit Sub
            System.Windows.Forms.Application.DoEvents()

            CType(m_oArena, Arena.IArenaApp).EventFilter(Arena.smEventFilterOption.smEventFilterStopEvents, DISPID_EventFire)

            ' The active model becomes the target, even when several models are open.
            _oModel = CType(m_oArena, Arena.IArenaApp).ActiveModel

            ' Setting PreviousReplications acts as a probe; if it throws, the invalid-license
            ' message is shown and End terminates the whole application at once.
            Try
                _oModel.PreviousReplications = 0
            Catch ex As Exception
                MessageBox.Show(rm.GetString("STR_INVALIDLICENSE"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try

            ' Hooking the model logic here routes SIMAN messages from every later run to
            ' ModelLogic_SimanError.
            m_modelLogic = _oModel.ModelLogic

            'Check for exceeded Demo version limitations.
            If _DemoVersion Then
                If _oModel.AreDemoLimitsExceeded Then
                    MessageBox.Show(rm.GetString("STR_DEMOLIMITS"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    _problem.LoadFailed = True
                    Exit Sub
                End If
            End If

            ' StartOver runs in the background; the loop waits while the model is initializing or
            ' checking, and any state other than active afterwards means the model failed its
            ' checks.
            _oModel.StartOver()
            While _oModel.State = Arena.smStateType.smStateInitializing Or _oModel.State = Arena.smStateType.smStateChecking
                System.Windows.Forms.Application.DoEvents()
            End While

            If _oModel.State <> Arena.smStateType.smStateActive Then
                MessageBox.Show(_oModel.Name & rm.GetString("STR_MODELERRORS"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                _problem.LoadFailed = True
                Exit Sub
            End If

            _versionNumber = CType(m_oArena, Arena.IArenaApp).Version
            _ModelName = _oModel.FullName
            System.Windows.Forms.Application.DoEvents()

            ' The defaults are saved before quiet mode is forced on and full screen off; batch
            ' mode and pausing are saved here but only changed later by SimulationInit.
            _DefaultQuietMode = CType(_oModel, Arena.IModel).QuietMode
            _DefaultBatchMode = _oModel.BatchMode
            _DefaultPause = CType(_oModel, Arena.IModel).PauseBetweenReplications
            _DefaultRunInFullScreen = _oModel.RunInFullScreenMode
            _oModel.QuietMode = True

            _oModel.RunInFullScreenMode = False

            _ArenaStop = False
            _ArenaError = False

            If _problem.LoadFailed Then
                Return
            End If

            'initialize variables
            _DefaultRunMaximumReplications = CType(_oModel, Arena.IModel).SIMAN.RunMaximumReplications

            ' The replication length saved here is reused by every run; a length of 1.0E+20 or
            ' more is refused as infinite, since each run waits for a replication to end.
            _ArenaLengthofReplication = CType(_oModel, Arena.IModel).SIMAN.RunEndTime

            If _ArenaLengthofReplication >= 1.0E+20 Then
                MessageBox.Show(rm.GetString("STR_INFINITEREPLICATION"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                _problem.LoadFailed = True
                Exit Sub
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            MessageBox.Show(rm.GetString("STR_CONNECTERROR"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            _problem.LoadFailed = True
        End Try

    End Sub

    ''' <summary>
    ''' Steps an active model to a halt, ends it, and writes back every setting saved by Init,
    ''' including the maximum replication count, with PreviousReplications back at 0.
    ''' </summary>
    Sub ResetSimulation()

        Try

            'fix model display
            ArenaEnd()
            If Not _oModel Is Nothing Then

                _oModel.End()
                _oModel.QuietMode = _DefaultQuietMode
                _oModel.BatchMode = _DefaultBatchMode
                _oModel.PauseBetweenReplications = _DefaultPause
                _oModel.RunInFullScreenMode = _DefaultRunInFullScreen
                CType(_oModel, Arena.IModel).SIMAN.RunMaximumReplications = _DefaultRunMaximumReplications
                _oModel.PreviousReplications = 0

            End If

        Catch ex As System.Exception
            OptQuestEx.ShowException(ex)
            Throw ex
        End Try

    End Sub

    Sub RestoreOriginalValues()


    End Sub

    ''' <summary>
    ''' Ends and restarts the model, then waits for the ClearStats event that sets _EventStartOver.
    ''' Each poll pumps 100 messages. A stop request or LoadFailed ends the wait without the event.
    ''' Errors set _ArenaError but are not rethrown, so callers go on after a failed restart.
    ''' </summary>
    Private Sub ArenaStartOver()
        'return point for pressing start button at any time and returning to original state
        Dim i As Integer
        Try
            _EventStartOver = False
            _oModel.End()
            _oModel.StartOver()
            While Not _EventStartOver
                If _ArenaStop Then
                    Exit Sub
                End If


                ' Wait until time to activate OptQuest
                For i = 1 To 100
                    System.Windows.Forms.Application.DoEvents()
                Next i

                If _problem.LoadFailed Then
                    Return
                End If

            End While
        Catch ex As Exception
            _ArenaError = True
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turns Arena model events into the flags the wait loops poll: RunEndReplication ends
    ''' RunSimulation's wait, Step ends ArenaEnd's wait, and ClearStats ends ArenaStartOver's wait.
    ''' Break turns quiet mode off and also ends the replication wait. Events in the first case
    ''' list, and events that are not model events, are ignored.
    ''' </summary>
    Private Sub _oArena_StatusNotification1(ByVal nType As Integer, ByVal nInfo As Integer, ByVal sText As String) Handles m_oArena.StatusNotification
        Try

            If nType = Arena.smEventFireType.smEventFireModel Then

                Select Case nInfo
                    Case DISPID_UserEq, _
                         DISPID_UserFn, _
                         DISPID_UserRule, _
                         DISPID_UserInteg, _
                         DISPID_UserIntegInit, _
                         DISPID_SimanError, _
                         DISPID_RunBegin, _
                         DISPID_RunBeginReplication

                    Case DISPID_RunEndReplication
                        _EventReplicationComplete = True

                    Case DISPID_Step
                        _EventStepDone = True

                    Case DISPID_Break
                        _oModel.QuietMode = False
                        _EventReplicationComplete = True
                    Case DISPID_ClearStats
                        _EventStartOver = True

                End Select

            End If
        Catch ex As Exception
            _ArenaError = True
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A SIMAN error (msgType 0) shows a message and sets _ArenaError, which stops RunSimulation's
    ''' wait; a warning (msgType 1) is shown only the first time; other types are ignored, and the
    ''' ByRef arguments are left unchanged.
    ''' </summary>
    Private Sub ModelLogic_SimanError(ByVal routineName As String, ByRef msgType As Integer, ByRef msgNum As Integer) Handles m_modelLogic.SimanError
        Try
            Dim rm As ResourceManager

            rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)
            If msgType = 0 Then 'error message
                MessageBox.Show(rm.GetString("STR_SIMANERROR"), rm.GetString("STR_ERROR"))
                _ArenaError = True
            ElseIf msgType = 1 Then 'warning message
                If Not _SimanWarning Then
                    _SimanWarning = True
                    MessageBox.Show(rm.GetString("STR_SIMANWARNING"), rm.GetString("STR_WARNING"))
                End If
            End If

        Catch ex As Exception
            _ArenaError = True
            OptQuestEx.ShowException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Merges freshly read controls into _problem. Controls matched by their simulation data keep
    ''' their problem settings, such as bounds and inclusion, while their names and simulation
    ''' details are refreshed. Controls missing from the model are removed, with a prompt naming any
    ''' that were included. Controls that exist only in the model are copied in.
    ''' </summary>
    Private Sub UpdateVariablesFromModel(ByVal model As ProblemDefinition)

        Dim newVarsNotIncluded As New StringCollection
        Dim modelvar As DecisionVariable
        Dim vrbl As DecisionVariable
        Dim toBeDeleted As New DecisionVariableCollection
        Dim varName As String
        Dim m As Integer
        Dim msg As String
        Dim rm As ResourceManager

        Try

            'Transfer information from the model (model) to the information stored in the problem _problem.
            'The model has the current values that Arena uses with the OptQuest algorithm.
            'The NEW values are copied from the model and those problem variables that are
            ' no longer defined are removed.

            'Assuming that the varName names are unique,
            ' warn and delete problem variables that do not match the model
            For Each vrbl In _problem.DecisionVars
                ' A missing array element is kept if the model still defines its whole array with
                ' the same name, type and category (see ArrayExists); a missing scalar is always
                ' removed.
                modelvar = model.FindVariable(vrbl.SimulationVar)
                If modelvar Is Nothing Then
                    ' if variable in problem was deleted from model then delete it from problem
                    If vrbl.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAYELEMENT Then
                        If Not Me.ArrayExists(model, vrbl.SimulationVar) Then
                            toBeDeleted.Add(vrbl)
                            If vrbl.Included Then
                                newVarsNotIncluded.Add(vrbl.Name)
                            End If
                        End If
                    Else
                        toBeDeleted.Add(vrbl)
                        If vrbl.Included Then
                            newVarsNotIncluded.Add(vrbl.Name)
                        End If
                    End If
                Else
                    vrbl.Name = modelvar.Name
                    vrbl.SimulationVar.Copy(modelvar.SimulationVar)
                End If
            Next vrbl

            'delete variables marked in toBeDeleted
            For Each vrbl In toBeDeleted
                _problem.DeleteVariable(vrbl)
            Next vrbl

            ' Only included controls are listed, at most 20, with a note when more exist: 25
            ' missing gives the note plus the first 20 names. Answering No marks the load failed
            ' and skips adding new controls.
            If newVarsNotIncluded.Count > 0 Then
                m = 0
                rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)
                msg = rm.GetString("STR_MISSINGCONTROL") & vbCrLf
                If newVarsNotIncluded.Count > 20 Then
                    msg = msg & rm.GetString("STR_FIRST20") & vbCrLf
                End If
                For Each varName In newVarsNotIncluded
                    msg = msg & "     " & varName & vbCrLf
                    m = m + 1
                    If m >= 20 Then
                        Exit For
                    End If
                Next varName
                msg = msg & rm.GetString("STR_CONTINUE")
                If MessageBox.Show(msg, rm.GetString("STR_ERROR"),
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.No Then
                    _problem.LoadFailed = True
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

        ' Runs even if the removal step threw, but not after the user declined; model controls
        ' that have no match in _problem are copied into it.
        Try
            'Check for new variables in the model
            For Each modelvar In model.DecisionVars
                vrbl = _problem.FindVariable(modelvar.SimulationVar)

                If vrbl Is Nothing Then

                    vrbl = _problem.CopyVariable(modelvar)

                End If
            Next modelvar

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks in the model for a whole-array control with the same name and control type. If the
    ''' element has no category, it takes the array's category as a side effect and matches;
    ''' otherwise the categories must be equal. An error counts as no match, so the element is
    ''' deleted.
    ''' </summary>
    Function ArrayExists(ByVal model As ProblemDefinition, ByVal arrayElement As SimulationVariable) As Boolean
        'check if array already exists
        Dim simVar As DecisionVariable
        Try
            For Each simVar In model.DecisionVars
                If simVar.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY Then 'find arrays not array elements
                    If simVar.SimulationVar.ControlName = arrayElement.ControlName Then 'find same name
                        If simVar.SimulationVar.ControlType = arrayElement.ControlType Then 'find same control type
                            If arrayElement.Category.Length = 0 Then
                                'return true and fill in category
                                arrayElement.Category = simVar.SimulationVar.Category
                                Return True
                            Else
                                'return true if same category
                                If simVar.SimulationVar.Category = arrayElement.Category Then
                                    Return True
                                End If
                            End If
                        End If

                    End If
                End If
            Next simVar
            'array of the same type wasn't found so return false
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like UpdateVariablesFromModel for responses, with two differences: a missing response
    ''' is removed only when it is an array element with no matching array, and new responses are
    ''' found by name rather than by their simulation data.
    ''' </summary>
    Private Sub UpdateOutputVariablesFromModel(ByVal model As ProblemDefinition)

        Dim modelvar As OutputVariable
        Dim vrbl As OutputVariable
        Dim newVarsNotIncluded As New StringCollection
        Dim varName As String
        Dim toBeDeleted As New OutputVariableCollection
        Dim m As Integer
        Dim msg As String
        Dim rm As ResourceManager

        Try

            'Assuming that the varName names are unique, warn and delete problem variables that do not match the model.

            For Each vrbl In _problem.OutputVars
                modelvar = model.FindOutput(vrbl.SimulationOutput)
                If modelvar Is Nothing Then
                    ' if variable in problem was deleted from model then delete it from problem
                    If vrbl.SimulationOutput.ArrayType = SimulationOutput.ArenaOutElementType.ARRAYELEMENT Then
                        If Not Me.ArrayExists(model, vrbl.SimulationOutput) Then
                            toBeDeleted.Add(vrbl)
                            If vrbl.Included Then
                                newVarsNotIncluded.Add(vrbl.Name)
                            End If
                        End If
                    End If
                Else
                    vrbl.Name = modelvar.Name
                    vrbl.SimulationOutput.Copy(modelvar.SimulationOutput)
                End If

            Next vrbl

            'delete variables marked in toBeDeleted
            For Each vrbl In toBeDeleted
                _problem.DeleteOutputVariable(vrbl)
            Next vrbl

            If newVarsNotIncluded.Count > 0 Then
                m = 0
                rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)
                msg = rm.GetString("STR_MISSINGRESOURCE") & vbCrLf
                If newVarsNotIncluded.Count > 20 Then
                    msg = msg & rm.GetString("STR_FIRST20") & vbCrLf
                End If
                For Each varName In newVarsNotIncluded
                    msg = msg & "     " & varName & vbCrLf
                    m = m + 1
                    If m >= 20 Then
                        Exit For
                    End If
                Next varName
                msg = msg & rm.GetString("STR_CONTINUE")
                If MessageBox.Show(msg, rm.GetString("STR_ERROR"), MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.No Then
                    _problem.LoadFailed = True
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

        Try
            'Check for new variables in the model
            For Each modelvar In model.OutputVars

                vrbl = _problem.FindOutputVariableByName(modelvar.Name)
                ' Is this a new variable?
                If vrbl Is Nothing Then
                    ' New variable
                    vrbl = _problem.CopyOutputVariable(modelvar)
                End If
            Next modelvar
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same search as the control overload, matching response name and response type against
    ''' whole-array responses in the model.
    ''' </summary>
    Function ArrayExists(ByVal model As ProblemDefinition, ByVal arrayElement As SimulationOutput) As Boolean
        'check if array already exists 
        Dim modelOutput As OutputVariable
        Try
            For Each modelOutput In model.OutputVars
                If modelOutput.SimulationOutput.ArrayType = SimulationOutput.ArenaOutElementType.ARRAY Then 'find arrays not array elements
                    If modelOutput.SimulationOutput.ResponseName = arrayElement.ResponseName Then 'find same name
                        If modelOutput.SimulationOutput.ResponseType = arrayElement.ResponseType Then 'find same type
                            If arrayElement.Category.Length = 0 Then
                                'return true and fill in category
                                arrayElement.Category = modelOutput.SimulationOutput.Category
                                Return True
                            Else
                                'return true if same category
                                If modelOutput.SimulationOutput.Category = arrayElement.Category Then
                                    Return True
                                End If
                            End If
                        End If

                    End If
                End If
            Next modelOutput
            'array of the same type wasn't found so return false
            Return False
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stops only an active model: it issues one Step and waits up to 10,000 message pumps for the
    ''' Step event. In every other state nothing is done, and all errors, including a missing model,
    ''' are swallowed so ResetSimulation can go on.
    ''' </summary>
    Private Sub ArenaEnd()

        Try
            'subroutine for ending the simulation whenever pausing is OK
            Dim i As Integer
            Select Case _oModel.State
                Case Arena.smStateType.smStateUnconnected
                Case Arena.smStateType.smStateActive
                    _EventStepDone = False
                    _oModel.Step()
                    For i = 1 To 10000      'wait for step to complete
                        System.Windows.Forms.Application.DoEvents()
                        If _EventStepDone Then
                            Exit For
                        End If
                    Next
                Case Arena.smStateType.smStateRunning, Arena.smStateType.smStatePaused, Arena.smStateType.smStateDone, Arena.smStateType.smStateResettingForPause, _
                     Arena.smStateType.smStateAnimatingFastForward, Arena.smStateType.smStateSuspending, Arena.smStateType.smStateSuspended, _
                     Arena.smStateType.smStateResuming
            End Select
        Catch ex As System.Exception
            'do nothing
        End Try
    End Sub

    Sub WriteValueToModel(ByVal simVar As SimulationVariable, ByVal value As Double)

        'Obsolete Sub - undo will not work if arrays exist in file
        'Keep it here because the original OptQuestForArena vb6 code had it

        ''''''''''''''''''''''''''''''''''''''''''''
        '
        'Inputs: _problem - OptQuest problem setup object
        'Assumptions: model has been open call sequence works for all types except Cost and SlxVba variables
        'Effects:     writes the parameter setting (simVar, value) to the model, using the SetSim sequence
        ''''''''''''''''''''''''''''''''''''''''''''


    End Sub

    ''' <summary>
    ''' Puts the model into optimization settings after Init: quiet and batch mode, a restart, a
    ''' pause between replications, a maximum of two replications and the saved run length. It then
    ''' resolves SIMAN symbol numbers for included array-element controls so SetVariableValues
    ''' writes to the right element. Errors are shown, reported as an initialization failure, and
    ''' rethrown.
    ''' </summary>
    Sub SimulationInit()

        Dim variable As DecisionVariable
        Dim rm As ResourceManager

        Try

            _oModel.QuietMode = True
            _oModel.BatchMode = True

            Call ArenaStartOver()

            _oModel.PauseBetweenReplications = True
            _oModel.SIMAN.RunMaximumReplications = 2
            _oModel.SIMAN.RunEndTime = _ArenaLengthofReplication

            For Each variable In _problem.DecisionVars
                If variable.Included Then
                    If variable.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAYELEMENT Then
                        Call GetSymbolNumber(variable.SimulationVar)
                    End If
                End If
            Next

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            rm = New ResourceManager(MYSTRINGS, Me.GetType().Assembly)
            MessageBox.Show(rm.GetString("STR_INITRUNERR"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Leaves SymbolNumber unchanged when both dimensions are -1, that is, for a scalar control.
    ''' When only Dim2 is -1, the array has one dimension and 0 is passed as the second index: Dim1
    ''' 3 gives SymbolNumber(name, 3, 0). On error the old symbol number stays.
    ''' </summary>
    Public Sub GetSymbolNumber(ByVal simVar As SimulationVariable)

        Dim symNum As Integer

        Try
            If simVar.Dim1 = -1 And simVar.Dim2 = -1 Then
                Exit Sub
            End If
            If simVar.Dim2 = -1 Then
                symNum = _oModel.SIMAN.SymbolNumber(simVar.ControlName, simVar.Dim1, 0)
            Else
                symNum = _oModel.SIMAN.SymbolNumber(simVar.ControlName, simVar.Dim1, simVar.Dim2)
            End If
            simVar.SymbolNumber = symNum
            Exit Sub
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
            Exit Sub
        End Try

    End Sub

End Class
