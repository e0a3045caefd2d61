''' <summary>
''' The undo and redo history behind RichTextBoxUndo. CurrentItem is the newest item, kept as a
''' field so that its owner can finish it in place after AddItem; older items lie below it.
''' Undo and Redo step through the history and raise PerformUndo and PerformRedo with the item.
''' </summary>
Public Class clsUndoRedoClass

    Public Event PerformUndo(sender As Object, e As UndoRedoEventArgs)
    Public Event PerformRedo(sender As Object, e As UndoRedoEventArgs)

    Public CurrentItem As RestorableItem
    Private mvarHasCurrent As Boolean
    Private mvarUndoItems As New List(Of RestorableItem)
    Private mvarRedoItems As New Stack(Of RestorableItem)

    ''' <summary>
    ''' Makes Item the newest item; the redo history is dropped.
    ''' </summary>
    Public Sub AddItem(Item As RestorableItem)
        If mvarHasCurrent Then mvarUndoItems.Add(CurrentItem)
        CurrentItem = Item
        mvarHasCurrent = True
        mvarRedoItems.Clear()
    End Sub

    Public Function CanUndo() As Boolean
        Return mvarHasCurrent
    End Function

    Public Function CanRedo() As Boolean
        Return mvarRedoItems.Count > 0
    End Function

    Public Sub Clear()
        mvarUndoItems.Clear()
        mvarRedoItems.Clear()
        CurrentItem = New RestorableItem
        mvarHasCurrent = False
    End Sub

    Public Sub Undo()
        If Not CanUndo() Then Exit Sub
        Dim Item As RestorableItem = CurrentItem
        mvarRedoItems.Push(Item)
        If mvarUndoItems.Count > 0 Then
            CurrentItem = mvarUndoItems(mvarUndoItems.Count - 1)
            mvarUndoItems.RemoveAt(mvarUndoItems.Count - 1)
        Else
            CurrentItem = New RestorableItem
            mvarHasCurrent = False
        End If
        RaiseEvent PerformUndo(Me, New UndoRedoEventArgs(Item))
    End Sub

    Public Sub Redo()
        If Not CanRedo() Then Exit Sub
        Dim Item As RestorableItem = mvarRedoItems.Pop()
        If mvarHasCurrent Then mvarUndoItems.Add(CurrentItem)
        CurrentItem = Item
        mvarHasCurrent = True
        RaiseEvent PerformRedo(Me, New UndoRedoEventArgs(Item))
    End Sub

    ''' <summary>
    ''' The items that can be undone, oldest first.
    ''' </summary>
    Public Function UndoItems() As List(Of RestorableItem)
        Dim Items As New List(Of RestorableItem)(mvarUndoItems)
        If mvarHasCurrent Then Items.Add(CurrentItem)
        Return Items
    End Function

    ''' <summary>
    ''' The items that can be redone, next first.
    ''' </summary>
    Public Function RedoItems() As List(Of RestorableItem)
        Return mvarRedoItems.ToList()
    End Function
End Class

''' <summary>
''' Carries the item to undo or redo.
''' </summary>
Public Class UndoRedoEventArgs
    Inherits EventArgs

    Public ReadOnly Property CurrentItem As RestorableItem

    Public Sub New(Item As RestorableItem)
        CurrentItem = Item
    End Sub
End Class

''' <summary>
''' A ListView that paints through a buffer, so it does not flicker.
''' </summary>
Public Class ListViewNF
    Inherits ListView

    Public Sub New()
        DoubleBuffered = True
    End Sub
End Class

''' <summary>
''' A TabControl that the themes can draw themselves.
''' </summary>
Public Class clsTabControl
    Inherits TabControl
End Class
