''' <summary>
''' Keeps a bounded, newest-first stack of undo records for model edits and mirrors it in a context
''' menu. Push wraps the edited object in an UndoObject, takes a copy-constructed snapshot only for
''' modifications, inserts the record at the top, trims the stack to MAXUNDO entries and relabels
''' the menu. Pop discards the records above the chosen one and returns it. Each record keeps a
''' reference to the live object beside the snapshot. The menu passed to the constructor is
''' required, because every push and pop rewrites its items.
''' </summary>
Public Class UndoObject
    Public Enum UndoActionType As Integer
        NONE
        UNDODELETE
        UNDOMODIFY
    End Enum

    Private _undoAction As UndoActionType
    Private _name As String
    ''' <summary>
    ''' Refers to the object that was edited or deleted, not a copy, so later edits to that object
    ''' show through this reference.
    ''' </summary>
    Private _undoObject As Object
    ''' <summary>
    ''' Holds the copy taken when the record was pushed, and only for modifications; for deletions
    ''' it stays Nothing.
    ''' </summary>
    Private _snapshot As Object

    Public Sub New()
        _undoAction = UndoActionType.NONE
        _undoObject = Nothing
        _snapshot = Nothing
    End Sub

    Public Sub New(ByVal name As String, ByVal action As UndoActionType, ByVal obj As Object, _
                Optional ByVal snapshot As Object = Nothing)
        _name = name
        _undoAction = action
        _undoObject = obj
        _snapshot = snapshot
    End Sub

    Public Property UndoAction() As UndoActionType
        Get
            Return _undoAction
        End Get
        Set(ByVal Value As UndoActionType)
            _undoAction = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property UndoObject() As Object
        Get
            Return _undoObject
        End Get
        Set(ByVal Value As Object)
            _undoObject = Value
        End Set
    End Property

    Public Property Snapshot() As Object
        Get
            Return _snapshot
        End Get
        Set(ByVal Value As Object)
            _snapshot = Value
        End Set
    End Property
End Class

Public Class UndoObjectCollection
    Inherits CollectionBase

    Protected m_undoContextMenu As ContextMenu

    Default Protected Property Item( _
      ByVal index As Integer) As UndoObject
        Get
            ' Reading at or past Count yields Nothing instead of throwing, which Pop and
            ' UpdateContextMenus rely on staying in range; a negative index still throws.
            If (Me.Count <= index) Then Return Nothing
            Return CType(List(index), UndoObject)
        End Get
        Set(ByVal Value As UndoObject)
            List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds one record for obj and places it on top of the stack; a record is pushed even when
    ''' obj matches none of the types below.
    ''' </summary>
    Public Sub Push(ByVal obj As Object, ByVal action As UndoObject.UndoActionType)
        Dim objMetaName As String = Nothing
        Dim varCopy As DecisionVariable
        Dim objClone As Object
        Dim uObj As UndoObject
        Dim aVar As DecisionVariable

        Try
            objClone = Nothing 'only clone if we are modifying object

            If TypeOf obj Is Constraint Then
                If action = UndoObject.UndoActionType.UNDOMODIFY Then objClone = New Constraint(DirectCast(obj, Constraint))
                objMetaName = DirectCast(obj, Constraint).Name
            ElseIf TypeOf obj Is DecisionVariable Then
                If action = UndoObject.UndoActionType.UNDOMODIFY Then objClone = New DecisionVariable(DirectCast(obj, DecisionVariable))
                objMetaName = DirectCast(obj, DecisionVariable).Name
            ElseIf TypeOf obj Is DecisionVariableCollection Then
                If action = UndoObject.UndoActionType.UNDOMODIFY Then
                    objClone = New DecisionVariableCollection
                    For Each aVar In DirectCast(obj, DecisionVariableCollection)
                        ' The label comes from the first variable followed by ",..."; an empty
                        ' collection leaves it Nothing, and because this sits inside the modify
                        ' branch, a deleted collection also gets no label.
                        If objMetaName Is Nothing OrElse objMetaName.Length = 0 Then objMetaName = aVar.Name & ",..."
                        varCopy = New DecisionVariable(aVar)
                        DirectCast(objClone, DecisionVariableCollection).Add(varCopy)
                    Next
                End If
            ElseIf TypeOf obj Is Objective Then
                If action = UndoObject.UndoActionType.UNDOMODIFY Then objClone = New Objective(DirectCast(obj, Objective))
                objMetaName = DirectCast(obj, Objective).Name
            ElseIf TypeOf obj Is SuggestedSolution Then
                If action = UndoObject.UndoActionType.UNDOMODIFY Then objClone = New SuggestedSolution(CType(obj, SuggestedSolution))
                objMetaName = "Suggested Solution"
            End If

            ' For an unmatched type both the name and the snapshot are Nothing, so the menu shows
            ' only the action word.
            uObj = New UndoObject(objMetaName, action, obj, objClone)
            List.Insert(0, uObj)
            'cap at 10 undo events
            While List.Count > MAXUNDO
                ' Example: with 10 records, a push makes 11, and removing index 10 drops the
                ' oldest, leaving 10.
                List.RemoveAt(MAXUNDO)
            End While
            UpdateContextMenus()
        Catch ex As Exception
            ' Errors are reported and not rethrown, so a failure after the insert leaves the new
            ' record on the stack.
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Example: popCount 3 discards records 0 and 1 and returns the record that was third; popCount
    ''' 1 or less skips the loop and returns the top; an empty stack returns Nothing.
    ''' </summary>
    Public Function Pop(ByVal popCount As Integer) As UndoObject
        Dim i As Integer
        Dim uo As UndoObject

        Try
            For i = 1 To popCount - 1
                If (Count > 0) Then RemoveAt(0) '0 based - we want to get rid of the item we just undid though, so don't remove at -1
            Next

            If (Count > 0) Then
                uo = Item(0)
                RemoveAt(0)
            Else
                uo = Nothing
            End If
            ' Relabels the menu so its items match the records left after removal.
            UpdateContextMenus()
            Return uo
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
        Return Nothing
    End Function

    Protected Sub UpdateContextMenus()
        Dim maxVisible As Integer
        Dim i As Integer

        'set queue contents
        maxVisible = Math.Min(m_undoContextMenu.MenuItems.Count, Me.Count)
        ' Example: with 4 menu items and 2 records, items 0 and 1 are labelled and shown, and the
        ' loop below hides items 2 and 3; with more records than items, only the newest ones fill
        ' the menu.
        For i = 0 To maxVisible - 1
            m_undoContextMenu.MenuItems(i).Text = UndoText(Item(i).UndoAction) & " " & Item(i).Name
            m_undoContextMenu.MenuItems(i).Visible = True
        Next
        'hide remaining
        For i = maxVisible To m_undoContextMenu.MenuItems.Count - 1
            m_undoContextMenu.MenuItems(i).Visible = False
        Next
    End Sub

    Protected Function IndexOf( _
      ByVal value As UndoObject) As Integer
        Return List.IndexOf(value)
    End Function

    Protected Sub Insert( _
      ByVal index As Integer, ByVal value As UndoObject)
        List.Insert(index, value)
    End Sub

    Protected Sub Remove( _
      ByVal value As UndoObject)
        List.Remove(value)
    End Sub

    Protected Function Contains( _
      ByVal value As UndoObject) As Boolean
        Return List.Contains(value)
    End Function

    Protected Overrides Sub OnInsert( _
      ByVal index As Integer, ByVal value As Object)
        If Not value.GetType().Equals(GetType(UndoObject)) Then
            Throw New ArgumentException( _
              "value must derive from type UndoObject.", _
              "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove( _
      ByVal index As Integer, ByVal value As Object)
        If Not value.GetType().Equals(GetType(UndoObject)) Then
            Throw New ArgumentException( _
              "value must derive from type UndoObject.", _
              "value")
        End If
    End Sub
    Protected Overrides Sub OnSet( _
      ByVal index As Integer, _
      ByVal oldValue As Object, _
      ByVal newValue As Object)
        If Not newValue.GetType().Equals(GetType(UndoObject)) Then
            Throw New ArgumentException( _
              "newValue must derive from type UndoObject.", _
              "newValue")
        End If
    End Sub
    Protected Overrides Sub OnValidate( _
      ByVal value As Object)
        If Not value.GetType().Equals(GetType(UndoObject)) Then
            Throw New ArgumentException( _
              "value must derive from type UndoObject.", _
              "value")
        End If
    End Sub

    Private Const MAXUNDO As Integer = 10
    ''' <summary>
    ''' Stores the menu that UpdateContextMenus rewrites and hides all of its items, because the
    ''' stack starts empty.
    ''' </summary>
    Public Sub New(ByVal undoMenu As ContextMenu)
        Dim i As Integer
        'hide all menu items
        m_undoContextMenu = undoMenu
        For i = 0 To undoMenu.MenuItems.Count - 1
            undoMenu.MenuItems(i).Visible = False
        Next
    End Sub
    ''' <summary>
    ''' Supplies the action word that starts each menu label; a value outside the three listed cases
    ''' gives an empty string.
    ''' </summary>
    Protected Function UndoText(ByVal action As UndoObject.UndoActionType) As String
        Select Case action
            Case UndoObject.UndoActionType.NONE
                Return "none"
            Case UndoObject.UndoActionType.UNDODELETE
                Return "Delete"
            Case UndoObject.UndoActionType.UNDOMODIFY
                Return "Modify"
        End Select
        Return ""
    End Function
End Class
