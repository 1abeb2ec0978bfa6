Imports System.Windows.Media

''' <summary>
''' Undo/redo, stroke data (copy, restore, blackboard pages), line snapping and the blackboard.
''' </summary>
Public Class CanvasTests

    Private Shared Function Points(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As StylusPointCollection
        Return New StylusPointCollection({New StylusPoint(x1, y1), New StylusPoint(x2, y2)})
    End Function

    ' An ink canvas whose stroke changes go on the stack as frmCanvas records them, tagged with
    ' the current gesture number.
    Private Class RecordedCanvas
        ''' <summary>
        ''' Ink is created before Stack, because the Stack initializer reads Ink.Strokes.
        ''' </summary>
        Public ReadOnly Ink As New InkCanvas
        Public ReadOnly Stack As New CommandStack(Ink.Strokes, Ink)
        Public Gesture As Integer

        Public Sub New()
            ' Each StrokesChanged becomes one item. Its added and removed strokes are copied into
            ' new collections, so TryMerge can change them without touching the event's own
            ' collections.
            AddHandler Ink.Strokes.StrokesChanged,
                Sub(sender, e) Stack.Enqueue(New StrokesAddedOrRemovedCI(Stack, Ink.EditingMode, New StrokeCollection(e.Added), New StrokeCollection(e.Removed), Nothing, Nothing, Gesture))
        End Sub

        Public Sub Draw(x As Double)
            ' Each Draw starts a new gesture, and the mode stays Ink, so TryMerge never joins two
            ' drawn strokes.
            Gesture += 1
            Ink.Strokes.Add(New Stroke(Points(x, 0, x + 10, 10)))
        End Sub
    End Class

    <Fact>
    Public Sub UndoRedo_StepsThroughDrawnStrokes()
        TestAccount.RunSta(
            Sub()
                Dim c As New RecordedCanvas
                ' Undo on an empty stack returns at once.
                c.Stack.Undo()
                c.Draw(0) : c.Draw(20) : c.Draw(40)
                ' Undo removes and re-adds strokes while _isUpdating is set, so those changes are
                ' not enqueued. Three strokes, undone twice, leave 1.
                c.Stack.Undo()
                c.Stack.Undo()
                Assert.Equal(1, c.Ink.Strokes.Count)
                c.Stack.Redo()
                Assert.Equal(2, c.Ink.Strokes.Count)
                ' A new stroke drops what could still be redone.
                c.Draw(60)
                ' Draw(60) emptied the redo stack, so this Redo does nothing. The count stays 2 +
                ' 1 = 3.
                c.Stack.Redo()
                Assert.Equal(3, c.Ink.Strokes.Count)
                ' A clear from the keyboard (E) and the next stroke share the gesture number: two steps.
                c.Ink.Strokes.Clear()
                ' The clear and this stroke both carry gesture 4, but the mode is Ink, so TryMerge
                ' refuses them and they stay two steps. The first Undo takes the new stroke away,
                ' and the second puts the three cleared strokes back.
                c.Ink.Strokes.Add(New Stroke(Points(80, 0, 90, 10)))
                c.Stack.Undo()
                Assert.Equal(0, c.Ink.Strokes.Count)
                c.Stack.Undo()
                Assert.Equal(3, c.Ink.Strokes.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoRedo_OneEraserGestureIsOneStep()
        TestAccount.RunSta(
            Sub()
                Dim c As New RecordedCanvas
                c.Draw(0) : c.Draw(20) : c.Draw(40)
                ' A new gesture number keeps the eraser step apart from the last drawn stroke.
                ' That stroke is also in Ink mode, so TryMerge would refuse the first removal
                ' anyway.
                c.Gesture += 1
                c.Ink.EditingMode = InkCanvasEditingMode.EraseByStroke
                c.Ink.Strokes.Remove(c.Ink.Strokes(0))
                ' Same mode and gesture as the first removal, so the removed stroke was never
                ' added in this step and TryMerge appends it to _removed. One step then holds both
                ' strokes.
                c.Ink.Strokes.Remove(c.Ink.Strokes(0))
                ' One Undo adds both erased strokes back, 1 + 2 = 3, and one Redo removes them
                ' again.
                c.Stack.Undo()
                Assert.Equal(3, c.Ink.Strokes.Count)
                c.Stack.Redo()
                Assert.Equal(1, c.Ink.Strokes.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoRedo_MovesASelectionBack()
        TestAccount.RunSta(
            Sub()
                Dim c As New RecordedCanvas
                c.Draw(0)
                Dim selection As New StrokeCollection From {c.Ink.Strokes(0)}
                ' The bounds include the stroke's thickness, but only the offset matters. Both
                ' rectangles have the same size, so the mapping scale is 1.
                Dim oldRect As Rect = selection.GetBounds
                Dim newRect As Rect = oldRect
                newRect.Offset(30, 5)
                ' As InkCanvas raises SelectionMoving, then moves the strokes.
                c.Stack.Enqueue(New SelectionMovedOrResizedCI(c.Stack, selection, Nothing, newRect, oldRect, c.Gesture))
                ' Transforming the points leaves the collection's membership unchanged, so no
                ' StrokesChanged fires and nothing else is enqueued.
                selection.Transform(New Matrix(1, 0, 0, 1, 30, 5), False)
                ' RectToRect(newRect, oldRect) translates by -newRect.X and then by oldRect.X, a
                ' net shift of (-30, -5). The first point goes from (30, 5) back to (0, 0).
                c.Stack.Undo()
                Assert.Equal(0, selection(0).StylusPoints(0).X, 6)
                Assert.Equal(0, selection(0).StylusPoints(0).Y, 6)
                c.Stack.Redo()
                Assert.Equal(30, selection(0).StylusPoints(0).X, 6)
                Assert.Equal(5, selection(0).StylusPoints(0).Y, 6)
            End Sub)
    End Sub

    <Fact>
    Public Sub StrokeData_RoundTripKeepsEachStrokeType()
        TestAccount.RunSta(
            Sub()
                Dim source As New StrokeCollection From {
                    New Stroke_Ellipse(Points(0, 0, 40, 30), New DrawingAttributes),
                    New Stroke_Line(Points(0, 0, 40, 30), New DrawingAttributes),
                    New Stroke_Tetragon(Points(0, 0, 40, 30), New DrawingAttributes),
                    New Stroke_Check(Points(0, 0, 40, 30), New DrawingAttributes, 1.0),
                    New textStroke(Points(0, 0, 40, 30), "note", "Arial", 20, Colors.Red, FontStyles.Italic, FontWeights.Bold, New Rect(0, 0, 60, 30)),
                    New Stroke(Points(0, 0, 40, 30))}
                Dim target As New InkCanvas
                PageWorker.DataToStroke(PageWorker.StrokeToData(source), target)
                ' The types are compared in order, so each kind, the plain Stroke included, must
                ' come back as itself and in its place.
                Assert.Equal(source.Select(Function(s) s.GetType), target.Strokes.Select(Function(s) s.GetType))
                Assert.Equal("note", CType(target.Strokes(4), textStroke).Text)
                ' The check stroke must come back with as many points as it had before.
                Assert.Equal(source(3).StylusPoints.Count, target.Strokes(3).StylusPoints.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub Lines_SnapOnlyNearTheAxes()
        TestAccount.RunSta(
            Sub()
                Dim nearlyFlat As New Stroke_Line(Points(0, 0, 100, 1), New DrawingAttributes)
                ' An end 1 unit off the axis over 100 units is pulled onto it, while one 30 off
                ' keeps its place.
                nearlyFlat.DrawCompleted()
                Assert.Equal(0, nearlyFlat.StylusPoints(1).Y, 6)
                Dim slanted As New Stroke_Line(Points(0, 0, 100, 30), New DrawingAttributes)
                slanted.DrawCompleted()
                Assert.Equal(30, slanted.StylusPoints(1).Y, 6)
            End Sub)
    End Sub

    <Fact>
    Public Sub Lines_KeepTheirDotsWhenRecoloured()
        TestAccount.RunSta(
            Sub()
                Dim line As New Stroke_Line(Points(0, 0, 40, 30), New DrawingAttributes)
                ' As frmCanvas tags a line drawn with Alt: its vertex count, then "dash,arrow".
                line.AddPropertyData(Guid.NewGuid, 2)
                line.AddPropertyData(Guid.NewGuid, "1,0")
                line.ChangeColor = Colors.Blue
                Dim drawing As New DrawingGroup
                Using dc As DrawingContext = drawing.Open()
                    line.Draw(dc)
                End Using
                ' The first GeometryDrawing's pen must still use the dotted dash pattern after
                ' ChangeColor has replaced the colour.
                Dim pen As Pen = drawing.Children.OfType(Of GeometryDrawing).First.Pen
                Assert.Equal(DashStyles.Dot.Dashes, pen.DashStyle.Dashes)
            End Sub)
    End Sub

    <Fact>
    Public Sub Zoom_ShowsTheFrozenScreenBehindTheInk()
        Using account As New TestAccount
            TestAccount.RunSta(
                Sub()
                    Dim canvas As New frmCanvas(0, False)
                    ' Loading sets the captured screen as the background; a failure there would
                    ' end in a message box, which needs the running program.
                    canvas.RaiseEvent(New RoutedEventArgs(FrameworkElement.LoadedEvent))
                    Dim background As Imaging.BitmapSource = canvas.imgBackground.Source
                    ' The background must be as many pixels wide as the first screen.
                    Assert.Equal(Forms.Screen.AllScreens(0).Bounds.Width, background.PixelWidth)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Blackboard_KeepsEachBoardsInkApartFromTheScreen()
        Using account As New TestAccount
            TestAccount.RunSta(
                Sub()
                    ' The count is written before the canvas is built, so Init_BlackBoard reads 2
                    ' and makes two boards.
                    WriteRegKey("CU", "Software\ICanZoomit\blackboard", "count", "2")
                    Dim canvas As New frmCanvas(0, True)
                    ' ctlBlackBoard reaches the canvas only through _DrawForm. Finally resets it
                    ' so later tests do not see this canvas.
                    _DrawForm = canvas
                    Try
                        ' The canvas makes its undo stack when it is loaded.
                        canvas.RaiseEvent(New RoutedEventArgs(FrameworkElement.LoadedEvent))
                        canvas.blackBoard.Init_BlackBoard(1)
                        ' LoadInk clears Strokes in place rather than replacing the collection, so
                        ' this reference stays valid through every swap.
                        Dim strokes As StrokeCollection = canvas.inkCanvas1.Strokes
                        Dim screenStroke As New Stroke(Points(0, 0, 5, 5))
                        strokes.Add(screenStroke)

                        canvas.BlackboardShow()
                        Assert.True(canvas.blackBoard.IsShow(True))
                        ' The screen stroke was set aside and board 1 has no ink yet, so the
                        ' canvas is empty.
                        Assert.Equal(0, strokes.Count)
                        Dim boardStroke As New Stroke(Points(100, 100, 120, 130))
                        strokes.Add(boardStroke)
                        ' Board 1's stroke is stored and the empty board 2 is loaded. Switching
                        ' back reloads the stored stroke.
                        canvas.blackBoard.SelectedBlackBoard = 2
                        Assert.Equal(0, strokes.Count)
                        canvas.blackBoard.SelectedBlackBoard = 1
                        Assert.Equal(1, strokes.Count)

                        canvas.BlackboardShow()
                        Assert.False(canvas.blackBoard.IsShow(True))
                        ' Loaded ink is rebuilt as new Stroke objects, so bounds are compared
                        ' instead of references.
                        Assert.Equal(screenStroke.GetBounds, strokes.Single.GetBounds)
                        Dim boards As clsBlackboard_StructureData() = canvas.blackBoard.getBlackboardData
                        Assert.Equal(2, boards.Length)
                        Assert.Single(boards(0).StrokeData)
                        ' Board 2 was stored while empty, and its data comes back as Nothing.
                        Assert.Null(boards(1).StrokeData)

                        ' Kept for the next opening: new boards take the saved ones back.
                        canvas.blackBoard.Init_BlackBoard(1)
                        canvas.blackBoard.setBlackboardData = boards
                        canvas.BlackboardShow()
                        Assert.Equal(boardStroke.GetBounds, strokes.Single.GetBounds)
                    Finally
                        _DrawForm = Nothing
                    End Try
                End Sub)
        End Using
    End Sub

End Class
