''' <summary>
''' Typed list of Constraint objects built on CollectionBase. The typed Item, Add, IndexOf, Insert,
''' Remove and Contains members forward to the inner List. The inner List's IList operations call
''' the OnValidate, OnInsert, OnRemove and OnSet hooks before changing the list. Each hook tests
''' whether the element's runtime type is exactly Constraint, not whether it derives from it. An
''' instance of a subclass is therefore rejected with ArgumentException, and the list is left
''' unchanged. Add returns the position at which the element was stored.
''' </summary>
Public Class ConstraintCollection
    Inherits System.Collections.CollectionBase

#Region "Instance Properties"
    Public Default Property Item(ByVal index As Integer) As Constraint
        Get
            Return CType(List(index), Constraint)
        End Get
        Set(ByVal Value As Constraint)
            List(index) = Value
        End Set
    End Property
#End Region

#Region " Instance methods "
    Public Function Add(ByVal value As Constraint) As Integer
        Return List.Add(value)
    End Function

    Public Function IndexOf(ByVal value As Constraint) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As Constraint)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As Constraint)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As Constraint) As Boolean
        Return (List.Contains(value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not (value.GetType() Is GetType(Constraint)) Then
            Throw New ArgumentException("value must derive from type Constraint.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not (value.GetType() Is GetType(Constraint)) Then
            Throw New ArgumentException("value must derive from type Constraint.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not (newValue.GetType() Is GetType(Constraint)) Then
            Throw New ArgumentException("newValue must derive from type Constraint.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is GetType(Constraint) Then
            Throw New ArgumentException("value must derive from type Constraint.", "value")
        End If
    End Sub
#End Region


End Class
