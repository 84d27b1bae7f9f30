' A small working stand-in for the outside optimization engine, written for this project: this part
' holds the problem's pieces (variables, constraints, objectives, solutions) and the engine's error.
Imports System.Collections.Generic

Namespace com.qualavan.optquest

    Public Class COptQuestException
        Inherits Exception
        Friend Const ERR_EXPRESSION As Integer = 1
        Friend Const ERR_EVALUATE As Integer = 2

        Public Sub New(ByVal code As Integer, ByVal message As String)
            MyBase.New(message)
            HResult = code
        End Sub

        Public ReadOnly Property Description() As String
            Get
                Return Message
            End Get
        End Property
    End Class

    Public Class COptQuestVariable
        Friend Const CONT As Integer = 0, DISC As Integer = 1, PERM As Integer = 2, USER As Integer = 3
        Friend Name As String, Lb As Double, Ub As Double, Stp As Double, Kind As Integer

        Friend Sub New(ByVal name As String, ByVal lb As Double, ByVal ub As Double, ByVal stp As Double, ByVal kind As Integer)
            Me.Name = name : Me.Lb = lb : Me.Ub = ub : Me.Stp = stp
            Me.Kind = If(kind = DISC AndAlso stp <= 0, CONT, kind)
        End Sub
    End Class

    Public Class COptQuestContinuousVariable
        Inherits COptQuestVariable
        Public Sub New(ByVal name As String, ByVal lb As Double, ByVal ub As Double)
            MyBase.New(name, lb, ub, 0, CONT)
        End Sub
    End Class

    Public Class COptQuestDiscreteVariable
        Inherits COptQuestVariable
        Public Sub New(ByVal name As String, ByVal lb As Double, ByVal ub As Double, ByVal stp As Double)
            MyBase.New(name, lb, ub, stp, DISC)
        End Sub
    End Class

    Public Class COptQuestDesignVariable
        Inherits COptQuestVariable
        Public Sub New(ByVal name As String, ByVal lb As Double, ByVal ub As Double, ByVal stp As Double)
            MyBase.New(name, lb, ub, stp, DISC)
        End Sub
    End Class

    Public Class COptQuestIntegerVariable
        Inherits COptQuestVariable
        Public Sub New(ByVal name As String, ByVal lb As Integer, ByVal ub As Integer)
            MyBase.New(name, lb, ub, 1, DISC)
        End Sub
    End Class

    Public Class COptQuestBinaryVariable
        Inherits COptQuestVariable
        Public Sub New(ByVal name As String)
            MyBase.New(name, 0, 1, 1, DISC)
        End Sub
    End Class

    ''' <summary>The permutation variables of a problem together take the values 1..k in some order.</summary>
    Public Class COptQuestPermutationVariable
        Inherits COptQuestVariable
        Public Sub New(ByVal name As String)
            MyBase.New(name, 0, 0, 0, PERM)
        End Sub
    End Class

    ''' <summary>A response: its values come from Evaluate.</summary>
    Public Class COptQuestUserControlledVariable
        Inherits COptQuestVariable
        Public Sub New(ByVal name As String)
            MyBase.New(name, 0, 0, 0, USER)
        End Sub
    End Class

    Public Class COptQuestStringConstraint
        Friend Opt As COptQuestOptimization
        Private m_name, m_expr As String
        Private m_f As Formula

        Public Sub New(ByVal name As String, ByVal expr As String)
            m_name = name
            m_expr = expr
        End Sub

        Friend ReadOnly Property F() As Formula
            Get
                If m_f Is Nothing Then m_f = New Formula(m_expr, Opt, True, "Constraint " & m_name)
                Return m_f
            End Get
        End Property

        Public Sub CheckExpression()
            m_f = F
        End Sub

        Public Function IsLinear() As Boolean
            Return F.IsLinear()
        End Function

        ''' <summary>True when a list of bounds makes the bound vary (an efficient frontier).</summary>
        Public Function IsVariable() As Boolean
            Return F.Bounds IsNot Nothing
        End Function

        Public Function HasUserVariables() As Boolean
            Return F.HasUser()
        End Function
    End Class

    Public Class COptQuestObjective
        Friend Opt As COptQuestOptimization
        Friend Expr As String
        Friend Maximize As Boolean
        Friend ConfType As Integer, ConfLevel As Integer, ConfError As Double
        Private m_f As Formula

        ''' <summary>type 2 replicates until the confidence interval at level (1..6 = 80, 90, 95,
        ''' 98, 99, 99.9 %) is within errorPct (a fraction) of the mean; other types use fixed counts.</summary>
        Public Sub SetReplicationConfidence(ByVal type As Integer, ByVal level As Integer, ByVal errorPct As Double)
            ConfType = type : ConfLevel = level : ConfError = errorPct
        End Sub

        Friend ReadOnly Property F() As Formula
            Get
                If m_f Is Nothing Then m_f = New Formula(Expr, Opt, False, "Objective")
                Return m_f
            End Get
        End Property

        Friend Sub Reset()
            m_f = Nothing
        End Sub
    End Class

    Public Class COptQuestStringObjective
        Inherits COptQuestObjective

        Public Sub SetEquation(ByVal expr As String)
            Me.Expr = expr
            Reset()
        End Sub

        Public Sub SetMaximize()
            Maximize = True
        End Sub

        Public Sub SetMinimize()
            Maximize = False
        End Sub

        Public Sub CheckExpression()
            Dim f0 As Formula = F
        End Sub

        Public Function IsLinear() As Boolean
            Return F.IsLinear()
        End Function
    End Class

    Public Class COptQuestSolution
        Friend Vals As New Dictionary(Of COptQuestVariable, Double)
        Friend Sums As New Dictionary(Of COptQuestVariable, Double)
        Friend Objs As New List(Of Double)
        Friend Iter, Rep As Integer
        Friend Obj, Sd, Infeas As Double
        Friend Reason As String = ""

        Friend Sub New()
        End Sub

        Public Sub SetVariableValue(ByVal v As COptQuestVariable, ByVal value As Double)
            Vals(v) = value
        End Sub

        Public Function GetVariableValue(ByVal v As COptQuestVariable) As Double
            Dim x As Double
            Vals.TryGetValue(v, x)
            Return x
        End Function

        Public Function GetIteration() As Integer
            Return Iter
        End Function

        Public Function GetReplication() As Integer
            Return Rep
        End Function

        ''' <summary>The mean of the objective over the replications.</summary>
        Public Function GetObjectiveValue() As Double
            Return Obj
        End Function

        Public Function GetReplicationStandardDeviation() As Double
            Return Sd
        End Function

        Public Function GetReplicationTerminationReasonString() As String
            Return Reason
        End Function

        Public Function IsFeasible(ByVal c As COptQuestStringConstraint) As Boolean
            Return c.F.Violation(Vals) = 0
        End Function
    End Class

End Namespace
