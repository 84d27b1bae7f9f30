''' <summary>
''' Holds SimulationOutput objects in a CollectionBase list behind typed Item, Add, IndexOf, Insert,
''' Remove and Contains members. Each hook compares the value's runtime type with Is against
''' GetType(SimulationOutput), so only objects of exactly that type pass, and an instance of a
''' derived class gets an ArgumentException. A Nothing value throws from its GetType call before the
''' check.
''' </summary>
Public Class SimulationOutputCollection
    Inherits System.Collections.CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Default Property Item(ByVal index As Integer) As SimulationOutput
        Get
            Return CType(List.Item(index), SimulationOutput)
        End Get
        Set(ByVal Value As SimulationOutput)
            List.Item(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As SimulationOutput) As Integer
        Return List.Add(CType(value, Object))
    End Function

    Public Function IndexOf(ByVal value As SimulationOutput) As Integer
        Return List.IndexOf(CType(value, Object))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As SimulationOutput)
        List.Insert(index, CType(value, Object))
    End Sub

    Public Sub Remove(ByVal value As SimulationOutput)
        List.Remove(CType(value, Object))
    End Sub

    Public Function Contains(ByVal value As SimulationOutput) As Boolean
        Return List.Contains(CType(value, Object))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() _
           Is GetType(SimulationOutput) Then
            Throw New ArgumentException("value must derive from type SimulationOutput.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Throws before the item leaves the list, so a failed check leaves the list unchanged.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, _
       ByVal value As Object)
        If Not value.GetType() _
           Is GetType(SimulationOutput) Then
            Throw New ArgumentException("value must derive from type SimulationOutput.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, _
       ByVal oldValue As Object, _
       ByVal newValue As Object)
        If Not newValue.GetType() _
           Is GetType(SimulationOutput) Then
            Throw New ArgumentException("newValue must derive from type SimulationOutput.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls OnValidate before OnInsert, OnRemove or OnSet, so each value is
    ''' type-checked twice on those paths.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() _
           Is GetType(SimulationOutput) Then
            Throw New ArgumentException("value must derive from type SimulationOutput.", "value")
        End If
    End Sub

End Class
