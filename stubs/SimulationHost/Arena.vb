' Plain stand-in for the simulation host program, written for this project. The open model is the
' XML model file named by the environment variable ARENA_MODEL; each replication computes every
' response from the current control values by its expression (expr), with a normal draw (Noise)
' from a stream seeded by the replication number.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace Arena
    Public Enum smStateType
        smStateEditing
        smStateInitializing
        smStateChecking
        smStateActive
        smStateUnconnected
        smStateRunning
        smStatePaused
        smStateDone
        smStateResettingForPause
        smStateAnimatingFastForward
        smStateSuspending
        smStateSuspended
        smStateResuming
    End Enum
    Public Enum smGoType
        smGoSimulation
    End Enum
    Public Enum smEventFilterOption
        smEventFilterStopEvents
    End Enum
    Public Enum smEventFireType
        smEventFireModel = 1
    End Enum

    Public Interface IArenaApp
        ReadOnly Property HasOptQuestLicense As Boolean
        ReadOnly Property Models As List(Of Model)
        ReadOnly Property ActiveModel As Model
        ReadOnly Property Version As Integer
        Sub EventFilter(opt As smEventFilterOption, dispId As Integer)
    End Interface

    Public Interface IModel
        ReadOnly Property SIMAN As SIMAN
        Property QuietMode As Boolean
        Property PauseBetweenReplications As Boolean
        Sub [End]()
        Sub Go(goType As smGoType)
    End Interface

    Public Interface ISIMAN
        WriteOnly Property InitialResourceCapacityFractional(sym As Integer) As Double
        WriteOnly Property ResourceCapacityFractional(sym As Integer) As Double
        WriteOnly Property InitialVariableArrayValue(sym As Integer) As Double
        Property VariableArrayValue(sym As Integer) As Double
    End Interface

    <ProgId("Arena.Application")>
    Public Class Application
        Implements IArenaApp
        Public Event StatusNotification(nType As Integer, nInfo As Integer, sText As String)
        ''' <summary>
        ''' Nothing ever sets this property in this stub, so it is always False, whereas the host
        ''' reports whether the optimizer license is installed.
        ''' </summary>
        Public ReadOnly Property HasOptQuestLicense As Boolean Implements IArenaApp.HasOptQuestLicense
        Public ReadOnly Property Models As New List(Of Model) Implements IArenaApp.Models
        ''' <summary>
        ''' This stub fixes the version at 1, whereas the host reports its own installed version
        ''' number.
        ''' </summary>
        Public ReadOnly Property Version As Integer = 1 Implements IArenaApp.Version

        Public Sub New()
            Dim f As String = Environment.GetEnvironmentVariable("ARENA_MODEL")
            If Not String.IsNullOrEmpty(f) AndAlso File.Exists(f) Then Models.Add(New Model(Me, Path.GetFullPath(f)))
        End Sub

        Public ReadOnly Property ActiveModel As Model Implements IArenaApp.ActiveModel
            Get
                ' The stub treats the first model opened as the active one, while the host returns
                ' the model whose window has focus.
                Return Models.FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' The body is empty, so the option and dispatch id are ignored and every
        ''' StatusNotification still fires, whereas the host uses this call to filter the events it
        ''' sends.
        ''' </summary>
        Public Sub EventFilter(opt As smEventFilterOption, dispId As Integer) Implements IArenaApp.EventFilter
        End Sub

        Friend Sub Fire(info As Integer)
            RaiseEvent StatusNotification(smEventFireType.smEventFireModel, info, "")
        End Sub
    End Class

    Public Class Model
        Implements IModel
        ''' <summary>The demo version opens models of at most this many elements (each array cell counts).</summary>
        Public Const DemoLimit As Integer = 100
        Private ReadOnly _app As Application
        Private _state As smStateType, _runs As Integer
        Public ReadOnly Property FullName As String
        Public ReadOnly Property SIMAN As SIMAN Implements IModel.SIMAN
        Public ReadOnly Property ModelLogic As New ModelLogic
        Public Property PreviousReplications As Integer
        Public Property QuietMode As Boolean Implements IModel.QuietMode
        Public Property BatchMode As Boolean
        Public Property PauseBetweenReplications As Boolean Implements IModel.PauseBetweenReplications
        Public Property RunInFullScreenMode As Boolean

        Friend Sub New(app As Application, file As String)
            _app = app : FullName = file : SIMAN = New SIMAN(IO.File.ReadAllText(file))
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property State As smStateType
            Get
                Return _state
            End Get
        End Property

        Public ReadOnly Property AreDemoLimitsExceeded As Boolean
            Get
                Return SIMAN.Xml.Elements().Sum(Function(e) If(e.@startingvariableindex Is Nothing, 1, SIMAN.I(e, "endingvariableindex") - SIMAN.I(e, "startingvariableindex") + 1)) > DemoLimit
            End Get
        End Property

        Public Sub [End]() Implements IModel.End
            _state = smStateType.smStateEditing
        End Sub

        Public Sub StartOver()
            SIMAN.Reset() : _runs = 0 : _state = smStateType.smStateActive : _app.Fire(38)
        End Sub

        Public Sub [Step]()
            ' In this stub no simulation runs: Step only marks the model paused and fires a status
            ' notification, whereas the host executes the next step of the run.
            _state = smStateType.smStatePaused : _app.Fire(20)
        End Sub

        ''' <summary>Runs one replication; a model's simanerror attribute (0 error, 1 warning) is raised first.</summary>
        Public Sub Go(goType As smGoType) Implements IModel.Go
            _runs += 1 : _state = smStateType.smStatePaused
            Dim err As String = SIMAN.Xml.@simanerror
            If err IsNot Nothing Then ModelLogic.Raise(CInt(err))
            If err Is Nothing OrElse CInt(err) <> 0 Then SIMAN.Replicate(PreviousReplications + _runs) : _app.Fire(13)
        End Sub
    End Class

    Public Class ModelLogic
        Public Event SimanError(routineName As String, ByRef msgType As Integer, ByRef msgNum As Integer)
        Friend Sub Raise(msgType As Integer)
            RaiseEvent SimanError("Go", msgType, 1)
        End Sub
    End Class

    ''' <summary>Values by key: R+number (resource capacity), V+index (variable cell), element name+number (statistic).</summary>
    Public Class SIMAN
        Implements ISIMAN
        Friend ReadOnly Xml As XElement
        Private ReadOnly _text As String, _init As New Dictionary(Of String, Double)
        Private _cur As Dictionary(Of String, Double)
        Public Property RunEndTime As Double
        Public Property RunMaximumReplications As Integer
        Public Property InitializeStatisticsBetweenReplications As Boolean

        Friend Sub New(text As String)
            _text = text : Xml = XElement.Parse(text)
            RunEndTime = D(Xml, "runendtime") : RunMaximumReplications = I(Xml, "replications")
            For Each e As XElement In Xml.Elements("Resource") : _init("R" & e.@number) = D(e, "initialcapacity") : Next
            For Each e As XElement In Xml.Elements("VariableControl")
                For k As Integer = I(e, "startingvariableindex") To I(e, "endingvariableindex") : _init("V" & k) = D(e, "initialvalue") : Next
            Next
            Reset()
        End Sub

        Friend Shared Function D(e As XElement, a As String) As Double
            Return Double.Parse(e.Attribute(a).Value, CultureInfo.InvariantCulture)
        End Function
        Friend Shared Function I(e As XElement, a As String) As Integer
            Return CInt(D(e, a))
        End Function
        Private Function V(key As String) As Double
            Dim r As Double
            _cur.TryGetValue(key, r)
            Return r
        End Function

        Friend Sub Reset()
            _cur = New Dictionary(Of String, Double)(_init)
        End Sub

        Friend Sub Replicate(rep As Integer)
            Dim rnd As New Random(rep), p As New Dictionary(Of String, Object)
            For Each e As XElement In Xml.Elements("Resource") : p(e.@name) = V("R" & e.@number) : Next
            For Each e As XElement In Xml.Elements("VariableControl")
                Dim s As Integer = I(e, "startingvariableindex")
                For k As Integer = s To I(e, "endingvariableindex") : p(If(I(e, "numdimensions") > 0, e.@name & "_" & (k - s + 1), e.@name)) = V("V" & k) : Next
            Next
            For Each e As XElement In Xml.Elements().Where(Function(x) x.@expr IsNot Nothing)
                Dim isVar As Boolean = e.Name = "VariableResponse", s As Integer = If(isVar, I(e, "startingvariableindex"), 0)
                For k As Integer = s To If(isVar, I(e, "endingvariableindex"), 0)
                    Dim x As New NCalc.Expression(e.@expr)
                    For Each kv As KeyValuePair(Of String, Object) In p : x.Parameters(kv.Key) = kv.Value : Next
                    x.Parameters("i") = k - s + 1
                    x.Parameters("Noise") = Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble())) * Math.Cos(2 * Math.PI * rnd.NextDouble())
                    _cur(If(isVar, "V" & k, e.Name.LocalName & e.@number)) = Convert.ToDouble(x.Evaluate(), CultureInfo.InvariantCulture)
                Next
            Next
        End Sub

        ''' <summary>The model description: the model file itself.</summary>
        Public Function OptQuestInfo() As String
            Return _text
        End Function

        ''' <summary>Cell index of an array element, first dimension fastest, both counted from 1.</summary>
        Public Function SymbolNumber(name As String, i1 As Integer, i2 As Integer) As Integer
            Dim e As XElement = Xml.Elements().First(Function(x) x.@name = name AndAlso x.@startingvariableindex IsNot Nothing)
            Return I(e, "startingvariableindex") + i1 - 1 + If(I(e, "numdimensions") > 1, I(e, "firstupperlimit") * (i2 - 1), 0)
        End Function

        Public Function CounterValue(sym As Integer) As Double
            Return V("Counter" & sym)
        End Function
        Public Function CStatAverage(sym As Integer) As Double
            Return V("CStat" & sym)
        End Function
        Public Function DStatAverage(sym As Integer) As Double
            Return V("DStat" & sym)
        End Function
        Public Function OutputStatisticValue(sym As Integer) As Double
            Return V("Output" & sym)
        End Function
        Public Function TallyAverage(sym As Integer) As Double
            Return V("Tally" & sym)
        End Function

        Public Property VariableArrayValue(sym As Integer) As Double Implements ISIMAN.VariableArrayValue
            Get
                Return V("V" & sym)
            End Get
            Set(value As Double)
                _cur("V" & sym) = value
            End Set
        End Property
        Public WriteOnly Property InitialVariableArrayValue(sym As Integer) As Double Implements ISIMAN.InitialVariableArrayValue
            Set(value As Double)
                _init("V" & sym) = value
            End Set
        End Property
        Public WriteOnly Property InitialResourceCapacityFractional(sym As Integer) As Double Implements ISIMAN.InitialResourceCapacityFractional
            Set(value As Double)
                _init("R" & sym) = value
            End Set
        End Property
        Public WriteOnly Property ResourceCapacityFractional(sym As Integer) As Double Implements ISIMAN.ResourceCapacityFractional
            Set(value As Double)
                _cur("R" & sym) = value
            End Set
        End Property
    End Class
End Namespace
