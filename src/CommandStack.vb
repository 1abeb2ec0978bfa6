Imports System.Windows.Ink
Imports System.Windows.Media

''' <summary>
''' Undo/redo history of the canvas strokes. Changes made by Undo/Redo themselves are not recorded.
''' </summary>
Public Class CommandStack
    Private _undoStack As New Stack(Of CommandItem)
    Private _redoStack As New Stack(Of CommandItem)
    Private _isUpdating As Boolean
    Public ReadOnly StrokeCollection As StrokeCollection

    Public Sub New(strokes As StrokeCollection, inkCanvas As InkCanvas)
        StrokeCollection = strokes
    End Sub

    ' A change that TryMerge joins to the last step adds no step; any new change empties redo.
    Public Sub Enqueue(item As CommandItem)
        If _isUpdating Then Exit Sub
        If _undoStack.Count = 0 OrElse Not _undoStack.Peek.TryMerge(item) Then _undoStack.Push(item)
        _redoStack.Clear()
    End Sub

    Public Sub Undo()
        Replay(_undoStack, _redoStack, True)
    End Sub

    Public Sub Redo()
        Replay(_redoStack, _undoStack, False)
    End Sub

    Private Sub Replay(source As Stack(Of CommandItem), target As Stack(Of CommandItem), isUndo As Boolean)
        If source.Count = 0 Then Exit Sub
        Dim item As CommandItem = source.Pop
        _isUpdating = True
        If isUndo Then item.Undo() Else item.Redo()
        _isUpdating = False
        target.Push(item)
    End Sub

    Public Sub Clear()
        _undoStack.Clear()
        _redoStack.Clear()
    End Sub
End Class

''' <summary>
''' One undo step. _editingOperationCount is the gesture the change belongs to.
''' </summary>
Public MustInherit Class CommandItem
    Protected _editingOperationCount As Integer
    Public MustOverride Sub Undo()
    Public MustOverride Sub Redo()
    ' True when newItem belongs to this step and has been joined into it.
    Public MustOverride Function TryMerge(newItem As CommandItem) As Boolean
End Class

''' <summary>
''' Strokes added to or removed from the canvas. The element arguments are not used (the callers pass Nothing).
''' </summary>
Public Class StrokesAddedOrRemovedCI
    Inherits CommandItem
    Private _commandStack As CommandStack
    Private _editingMode As InkCanvasEditingMode
    Private _added, _removed As StrokeCollection

    Public Sub New(cmdStack As CommandStack, editingMode As InkCanvasEditingMode, added As StrokeCollection, removed As StrokeCollection, addedElements As Object, removedElements As Object, editingOperationCount As Integer)
        _commandStack = cmdStack
        _editingMode = editingMode
        _added = added
        _removed = removed
        _editingOperationCount = editingOperationCount
    End Sub

    Public Overrides Sub Undo()
        _commandStack.StrokeCollection.Remove(_added)
        _commandStack.StrokeCollection.Add(_removed)
    End Sub

    Public Overrides Sub Redo()
        _commandStack.StrokeCollection.Remove(_removed)
        _commandStack.StrokeCollection.Add(_added)
    End Sub

    Public Overrides Function TryMerge(newItem As CommandItem) As Boolean
        Dim item As StrokesAddedOrRemovedCI = TryCast(newItem, StrokesAddedOrRemovedCI)
        ' Only one eraser gesture removes several strokes that undo as one step.
        If item Is Nothing OrElse item._editingMode <> _editingMode OrElse item._editingOperationCount <> _editingOperationCount Then Return False
        If _editingMode <> InkCanvasEditingMode.EraseByStroke AndAlso _editingMode <> InkCanvasEditingMode.EraseByPoint Then Return False
        ' A stroke added earlier in the same gesture and removed now drops out of both.
        For Each s As Stroke In item._removed
            If _added.Contains(s) Then _added.Remove(s) Else _removed.Add(s)
        Next
        _added.Add(item._added)
        Return True
    End Function
End Class

''' <summary>
''' Selected strokes moved or resized from oldRect to newRect. Only strokes are moved back; the
''' canvas keeps no elements.
''' </summary>
Public Class SelectionMovedOrResizedCI
    Inherits CommandItem
    Private _selection As StrokeCollection
    Private _newRect, _oldRect As Rect

    Public Sub New(cmdStack As CommandStack, selection As StrokeCollection, selectedElements As Object, newRect As Rect, oldRect As Rect, editingOperationCount As Integer)
        _selection = selection
        _newRect = newRect
        _oldRect = oldRect
        _editingOperationCount = editingOperationCount
    End Sub

    Public Overrides Sub Undo()
        _selection.Transform(RectToRect(_newRect, _oldRect), False)
    End Sub

    Public Overrides Sub Redo()
        _selection.Transform(RectToRect(_oldRect, _newRect), False)
    End Sub

    Public Overrides Function TryMerge(newItem As CommandItem) As Boolean
        Dim item As SelectionMovedOrResizedCI = TryCast(newItem, SelectionMovedOrResizedCI)
        If item Is Nothing OrElse item._editingOperationCount <> _editingOperationCount Then Return False
        _newRect = item._newRect
        Return True
    End Function

    ' The matrix that maps rectangle src onto dst.
    Private Shared Function RectToRect(src As Rect, dst As Rect) As Matrix
        Dim m As New Matrix
        m.Translate(-src.X, -src.Y)
        m.Scale(dst.Width / src.Width, dst.Height / src.Height)
        m.Translate(dst.X, dst.Y)
        Return m
    End Function
End Class
