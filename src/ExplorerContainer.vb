' Pairs an explorer tree node with the form that shows its content and a flag for whether that
' form is displayed, and keeps such pairings in a typed list. The list builds on CollectionBase,
' so each add, insert, remove and indexed set goes through the validation hooks below. Those hooks
' accept only objects whose runtime type is exactly ExplorerNode.
Imports C1.Win.C1TrueDBGrid
Imports QualaVan.OptQuestNET
Imports System.Windows.Forms

Public Class ExplorerNode
    Protected m_node As TreeNode
    Public Property Node() As TreeNode
        Get
            Return m_node
        End Get
        Set(ByVal Value As TreeNode)
            m_node = Value
        End Set
    End Property
    Protected m_nodeForm As Form
    Public Property NodeForm() As Form
        Get
            Return m_nodeForm
        End Get
        Set(ByVal Value As Form)
            m_nodeForm = Value
        End Set
    End Property
    Protected m_formDisplayed As Boolean
    Public Property FormDisplayed() As Boolean
        Get
            Return m_formDisplayed
        End Get
        Set(ByVal Value As Boolean)
            m_formDisplayed = Value
        End Set
    End Property
    ''' <summary>
    ''' A new entry has no node, no form and is not displayed; callers link the node and form
    ''' afterwards through the properties.
    ''' </summary>
    Public Sub New()
        m_node = Nothing
        m_nodeForm = Nothing
        m_formDisplayed = False
    End Sub
End Class
Public Class ExplorerNodeCollection
    Inherits CollectionBase

    Public Sub New()
    End Sub

    Default Public Property Item(ByVal index As Integer) As ExplorerNode
        Get
            ' The stored object is cast back to ExplorerNode on read; an index outside 0 to Count
            ' - 1 throws from the underlying list.
            Return CType(List.Item(index), ExplorerNode)
        End Get
        Set(ByVal Value As ExplorerNode)
            List.Item(index) = Value
        End Set
    End Property
    Public Function Add(ByVal value As ExplorerNode) As Integer
        ' Returns the position at which the entry was appended.
        Return (List.Add(value))
    End Function 'Add

    Public Function IndexOf(ByVal value As ExplorerNode) As Integer
        Return (List.IndexOf(value))
    End Function 'IndexOf

    Public Sub Insert(ByVal index As Integer, ByVal value As ExplorerNode)
        List.Insert(index, value)
    End Sub 'Insert

    Public Sub Remove(ByVal value As ExplorerNode)
        List.Remove(value)
    End Sub 'Remove

    Public Function Contains(ByVal value As ExplorerNode) As Boolean
        Return (List.Contains(value))
    End Function 'Contains

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The test is exact type equality, so even a subclass of ExplorerNode is rejected; a
        ' Nothing value throws at GetType before the comparison.
        If Not value.GetType().Equals(GetType(ExplorerNode)) Then
            Throw New ArgumentException("value must derive from type ExplorerNode.", "value")
        End If
    End Sub 'OnInsert

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType().Equals(GetType(ExplorerNode)) Then
            Throw New ArgumentException("value must derive from type ExplorerNode.", "value")
        End If
    End Sub 'OnRemove

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        ' Only the incoming value is checked here; the value being replaced is not examined.
        If Not newValue.GetType().Equals(GetType(ExplorerNode)) Then
            Throw New ArgumentException("newValue must derive from type ExplorerNode.", "newValue")
        End If
    End Sub 'OnSet
    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' CollectionBase calls this before Add, Insert, Remove and indexed set, so this check runs
        ' ahead of the more specific hooks above.
        If Not value.GetType().Equals(GetType(ExplorerNode)) Then
            Throw New ArgumentException("value must derive from type ExplorerNode.", "value")
        End If
    End Sub 'OnValidate

End Class
