''' <summary>
''' Typed list of Objective instances built on CollectionBase, with an indexer and Add, IndexOf,
''' Insert, Remove and Contains passing through to the inner list. The On* hooks check each value on
''' insert, set, remove and validation using an exact type comparison, so a subclass of Objective is
''' rejected with an ArgumentException even though the message speaks of deriving.
''' </summary>
Public Class ObjectiveCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As Objective
        Get
            Return CType(List(index), Objective)
        End Get
        Set(ByVal Value As Objective)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As Objective) As Integer
        ' Returns the index at which the new objective was stored.
        Return List.Add(value)
    End Function

    Public Function IndexOf(ByVal value As Objective) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As Objective)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As Objective)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As Objective) As Boolean
        Return List.Contains(value)
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' GetType.Equals compares exact runtime types, so only plain Objective instances pass.
        If Not value.GetType.Equals(GetType(Objective)) Then
            Throw New ArgumentException("value must derive from type Objective.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType.Equals(GetType(Objective)) Then
            Throw New ArgumentException("value must derive from type Objective.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType.Equals(GetType(Objective)) Then
            Throw New ArgumentException("newValue must derive from type Objective.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase runs OnValidate before the insert, set and remove hooks, so this check runs
    ''' ahead of the one in those hooks.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType.Equals(GetType(Objective)) Then
            Throw New ArgumentException("value must derive from type Objective.", "value")
        End If
    End Sub

End Class
