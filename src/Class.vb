' Defines ink strokes that draw as shapes or text instead of freehand ink: an ellipse, a line with
' optional arrowheads, a rectangle and a block of text. Each shape class builds its own pens from
' the DrawingAttributes color and height. While the shape is dragged, EndPointChange moves its
' defining stylus points, and DrawCore draws from those points. Property data carrying exactly two
' ids switches the dash style, and for lines also the arrow type. A flag remembers the dash choice
' so that ChangeColor, which replaces the pens, can restore it. The text stroke keeps a
' FormattedText with its font info and places itself by translating its stylus points.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media

Public Class Stroke_Ellipse

    Inherits Stroke

    ''' <summary>
    ''' Draws the shape outline. ChangeColor replaces this pen, so any style set on it has to be
    ''' applied again there.
    ''' </summary>
    Private penLine As System.Windows.Media.Pen
    Private penArrow As System.Windows.Media.Pen
    Private vtPen As System.Windows.Media.Pen

    ''' <summary>
    ''' Records whether the property data asked for a dashed outline, so the dash can be reapplied
    ''' after ChangeColor builds new pens.
    ''' </summary>
    Private IsDashStyle As Boolean = False

    Public Sub New(points As StylusPointCollection, Attr As DrawingAttributes)
        MyBase.New(points, Attr)
        Me.DrawingAttributes.FitToCurve = True
        penLine = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(Attr.Color), Attr.Height)
        penArrow = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(Attr.Color), Attr.Height)
        vtPen = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(1, 0, 0, 0)), penLine.Thickness)
    End Sub

    Public Sub EndPointChange(p As StylusPoint)
        ' Only point 1 moves while point 0 stays as the anchor corner. DrawCore reads just these
        ' two, so the collection needs at least two points.
        Me.StylusPoints(1) = p
    End Sub

    Public Sub DrawCompleted()

    End Sub

    Protected Overrides Sub DrawCore(drawingContext As System.Windows.Media.DrawingContext, drawingAttributes As System.Windows.Ink.DrawingAttributes)
        If penLine IsNot Nothing Then
            Dim p As System.Windows.Point
            ' The center is the midpoint of the two points and each radius is half the span on its
            ' axis. For example, (10,20) and (50,80) give center (30,50) with radii 20 and 30.
            ' Math.Abs lets the drag go in any direction.
            p.X = Me.StylusPoints(0).X + ((Me.StylusPoints(1).X - Me.StylusPoints(0).X) / 2)
            p.Y = Me.StylusPoints(0).Y + ((Me.StylusPoints(1).Y - Me.StylusPoints(0).Y) / 2)
            drawingContext.DrawEllipse(Nothing, penLine, p, Math.Abs((Me.StylusPoints(1).X - Me.StylusPoints(0).X) / 2), Math.Abs((Me.StylusPoints(1).Y - Me.StylusPoints(0).Y) / 2))
        End If
    End Sub

    Private Sub Stroke_Ellipse_PropertyDataChanged(sender As Object, e As System.Windows.Ink.PropertyDataChangedEventArgs) Handles MyBase.PropertyDataChanged
        ' Acts only when the stroke has exactly two property-data ids. The new value is read as an
        ' integer: 0 gives a solid outline and any other number gives a 2-on, 2-off dash. A value
        ' that cannot be converted lands in the empty Catch, and the pen and flag keep their
        ' previous state.
        If Me.GetPropertyDataIds.Count = 2 Then
            Try
                If CInt(e.NewValue) = 0 Then
                    penLine.DashStyle = System.Windows.Media.DashStyles.Solid
                    IsDashStyle = False
                Else
                    penLine.DashStyle = New DashStyle(New Double() {2, 2}, 0)
                    IsDashStyle = True
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Property ChangeColor() As System.Windows.Media.Color
        Get
            Return DrawingAttributes.Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            ' The new pens take the new color and the current DrawingAttributes height, so the
            ' dash is reapplied from the flag. The attributes color is set last, which is what the
            ' getter returns.
            penLine = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(value), Me.DrawingAttributes.Height)
            penArrow = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(value), Me.DrawingAttributes.Height)
            If IsDashStyle Then
                penLine.DashStyle = New DashStyle(New Double() {2, 2}, 0)
            End If
            DrawingAttributes.Color = value
        End Set
    End Property

End Class

Public Class Stroke_Line

    Inherits Stroke

    Private penLine As System.Windows.Media.Pen
    Private penArrow As System.Windows.Media.Pen

    Private IsDashStyle As Boolean = False
    ''' <summary>
    ''' 0 means no arrowhead, 1 puts one on the start point, 2 on the end point and 3 on both. Any
    ''' other value draws none. It is set from the second field of the property data.
    ''' </summary>
    Private arrowType As Integer = 0

    '直线
    Public Sub New(points As StylusPointCollection, Attr As DrawingAttributes)
        MyBase.New(points, Attr)
        penLine = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(Attr.Color), Attr.Height)
        penArrow = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(Attr.Color), Attr.Height)
        penLine.StartLineCap = PenLineCap.Round
        penLine.EndLineCap = PenLineCap.Round
    End Sub

    Public Sub EndPointChange(p As StylusPoint)
        ' Replaces the last point. DrawCore draws between points 0 and 1, which are the same pair
        ' only when the stroke holds exactly two points.
        Me.StylusPoints(Me.StylusPoints.Count - 1) = p
    End Sub

    Public Sub DrawCompleted()
        ' The angle between the first and last points goes through getAlgleFromPoint, and the end
        ' point is passed through getPointFromAngle with the negated angle. The angle is then
        ' rounded to a multiple of 3. For example, 89 becomes 89/3 = 29.67, which rounds to 30 and
        ' gives 90. Only when the absolute rounded angle is 0, 90, 180 or 270 is the end point
        ' passed through getPointFromAngle again with that angle and stored. An angle of 44 rounds
        ' to 45, so the point stays unchanged.
        If Not IsNotLineCalibration Then
            Dim st As Point = StylusPoints(0)
            Dim ep As Point = StylusPoints(StylusPoints.Count - 1)
            Dim ang As Double = getAlgleFromPoint(st, ep)
            ep = getPointFromAngle(st, ep, -ang)
            ang = ang / 3
            ang = Math.Round(ang) * 3
            Dim absAngle As Double = Math.Abs(ang)
            If absAngle = 0 OrElse absAngle = 90 OrElse absAngle = 180 OrElse absAngle = 270 Then
                ep = getPointFromAngle(st, ep, ang)
                StylusPoints(StylusPoints.Count - 1) = New StylusPoint(ep.X, ep.Y)
            End If
        End If
    End Sub

    Protected Overrides Sub DrawCore(drawingContext As System.Windows.Media.DrawingContext, drawingAttributes As System.Windows.Ink.DrawingAttributes)
        If penLine IsNot Nothing Then
            ' The line is drawn before the arrowheads. An exception in the arrowhead code goes to
            ' the empty Catch, so the line still shows.
            drawingContext.DrawLine(penLine, Me.StylusPoints(0), Me.StylusPoints(1))
            Try
                If arrowType > 0 Then
                    Dim p1 As Point = StylusPoints(0)
                    Dim p2 As Point = StylusPoints(1)
                    ' The arrowhead size is three times the pen thickness, with a floor of 5. A
                    ' thickness of 1 gives 3, raised to 5, and a thickness of 4 gives 12.
                    Dim arrowWidth As Single = penArrow.Thickness * 3
                    Dim points As Point()
                    ' nx and ny become the unit direction from p1 to p2. When both points
                    ' coincide, magnitude is 0 and the division yields NaN rather than an exception.
                    Dim nx As Single = (p2.X - p1.X)
                    Dim ny As Single = (p2.Y - p1.Y)
                    Dim magnitude As Single = Math.Sqrt(nx * nx + ny * ny)
                    nx = nx / magnitude
                    ny = ny / magnitude
                    If (arrowWidth < 5) Then
                        arrowWidth = 5
                    End If
                    If (arrowType = 1) Then
                        ' For type 1 the head sits on the start point and points away from the
                        ' end, so the direction is negated.
                        points = DrawArrowhead(p1, -nx, -ny, arrowWidth)
                        drawingContext.DrawLine(penArrow, points(0), points(1))
                        drawingContext.DrawLine(penArrow, points(1), points(2))
                    ElseIf (arrowType = 2) Then
                        points = DrawArrowhead(p2, nx, ny, arrowWidth)
                        drawingContext.DrawLine(penArrow, points(0), points(1))
                        drawingContext.DrawLine(penArrow, points(1), points(2))
                    ElseIf arrowType = 3 Then
                        points = DrawArrowhead(p1, -nx, -ny, arrowWidth)
                        drawingContext.DrawLine(penArrow, points(0), points(1))
                        drawingContext.DrawLine(penArrow, points(1), points(2))
                        points = DrawArrowhead(p2, nx, ny, arrowWidth)
                        drawingContext.DrawLine(penArrow, points(0), points(1))
                        drawingContext.DrawLine(penArrow, points(1), points(2))
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub Stroke_Line_PropertyDataChanged(sender As Object, e As PropertyDataChangedEventArgs) Handles MyBase.PropertyDataChanged
        ' The value is a comma-separated pair. The first field picks solid (0) or dotted (anything
        ' else) and the second sets arrowType. If the first field fails to convert, arrowType
        ' keeps its old value.
        If Me.GetPropertyDataIds.Count = 2 Then
            Try
                Dim Attrs() As String = Split(e.NewValue, ",")
                If CInt(Attrs(0)) = 0 Then
                    penLine.DashStyle = System.Windows.Media.DashStyles.Solid
                    IsDashStyle = False
                Else
                    penLine.DashStyle = System.Windows.Media.DashStyles.Dot
                    IsDashStyle = True
                End If
                arrowType = CInt(Attrs(1))
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns {barb, tip, barb} so two DrawLine calls form a V. Each barb is the backward
    ''' direction (-nx,-ny) plus or minus its perpendicular, scaled by length, which puts it 45
    ''' degrees off the shaft with length times the square root of 2. For example, with tip (100,0),
    ''' direction (1,0) and length 5, the barbs are (95,5) and (95,-5).
    ''' </summary>
    Private Function DrawArrowhead(p As System.Windows.Point, nx As Single, ny As Single, length As Single) As System.Windows.Point()
        Dim x1 As Single = length * (-ny - nx)
        Dim y1 As Single = length * (nx - ny)
        Dim p1 As System.Windows.Point = New System.Windows.Point(p.X + x1, p.Y + y1)
        Dim p2 As System.Windows.Point = p
        x1 = length * (ny - nx)
        y1 = length * (-nx - ny)
        Dim p3 As System.Windows.Point = New System.Windows.Point(p.X + x1, p.Y + y1)
        Return New System.Windows.Point() {p1, p2, p3}
    End Function


    Public Property ChangeColor() As System.Windows.Media.Color
        Get
            Return DrawingAttributes.Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            penLine = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(value), Me.DrawingAttributes.Height)
            penArrow = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(value), Me.DrawingAttributes.Height)
            ' The new line pen gets the constructor's round caps and the dotted style of the
            ' property data back.
            penLine.StartLineCap = PenLineCap.Round
            penLine.EndLineCap = PenLineCap.Round
            If IsDashStyle Then
                penLine.DashStyle = System.Windows.Media.DashStyles.Dot
            End If
            DrawingAttributes.Color = value
        End Set
    End Property

End Class

Public Class Stroke_Tetragon

    Inherits Stroke

    Private penLine As System.Windows.Media.Pen
    Private penArrow As System.Windows.Media.Pen
    ''' <summary>
    ''' Black at alpha 1 out of 255, so it is nearly invisible. It has the outline's thickness.
    ''' </summary>
    Private vtPen As System.Windows.Media.Pen

    Private IsDashStyle As Boolean = False

    Public Sub New(points As StylusPointCollection, Attr As DrawingAttributes)
        MyBase.New(points, Attr)
        Me.DrawingAttributes.FitToCurve = False
        penLine = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(Attr.Color), Attr.Height)
        penArrow = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(Attr.Color), Attr.Height)
        vtPen = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(1, 0, 0, 0)), penLine.Thickness)
    End Sub

    Public Sub EndPointChange(p As StylusPoint)
        ' Point 2 is the dragged corner. Point 1 takes its X and keeps its own Y, and point 3
        ' takes its Y and keeps its own X, so points 1 and 3 follow the corners that share a side
        ' with point 2.
        Me.StylusPoints(1) = New StylusPoint(p.X, Me.StylusPoints(1).Y)
        Me.StylusPoints(2) = p
        Me.StylusPoints(3) = New StylusPoint(Me.StylusPoints(3).X, p.Y)
    End Sub

    Public Sub DrawCompleted()

    End Sub

    Protected Overrides Sub DrawCore(drawingContext As System.Windows.Media.DrawingContext, drawingAttributes As System.Windows.Ink.DrawingAttributes)
        If penLine IsNot Nothing Then
            ' Rect built from two opposite corners covers both whatever the drag direction. The
            ' nearly transparent lines then follow points 0 through 4, so the stroke needs at
            ' least five points.
            drawingContext.DrawRectangle(Nothing, penLine, New Rect(Me.StylusPoints(0), Me.StylusPoints(2)))
            drawingContext.DrawLine(vtPen, Me.StylusPoints(0), Me.StylusPoints(1))
            drawingContext.DrawLine(vtPen, Me.StylusPoints(1), Me.StylusPoints(2))
            drawingContext.DrawLine(vtPen, Me.StylusPoints(2), Me.StylusPoints(3))
            drawingContext.DrawLine(vtPen, Me.StylusPoints(3), Me.StylusPoints(4))
        End If
    End Sub

    Private Sub Stroke_Tetragon_PropertyDataChanged(sender As Object, e As System.Windows.Ink.PropertyDataChangedEventArgs) Handles MyBase.PropertyDataChanged
        If Me.GetPropertyDataIds.Count = 2 Then
            Try
                If CInt(e.NewValue) = 0 Then
                    penLine.DashStyle = System.Windows.Media.DashStyles.Solid
                    IsDashStyle = False
                Else
                    penLine.DashStyle = New DashStyle(New Double() {2, 2}, 0)
                    IsDashStyle = True
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub


    Public Property ChangeColor() As System.Windows.Media.Color
        Get
            Return DrawingAttributes.Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            penLine = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(value), Me.DrawingAttributes.Height)
            penArrow = New System.Windows.Media.Pen(New System.Windows.Media.SolidColorBrush(value), Me.DrawingAttributes.Height)
            If IsDashStyle Then
                penLine.DashStyle = New DashStyle(New Double() {2, 2}, 0)
            End If
            DrawingAttributes.Color = value
        End Set
    End Property

End Class

Public Class textStroke
    Inherits Stroke


    ''' <summary>
    ''' Holds the family, size, foreground brush, style and weight that the text was built with, for
    ''' reading back through GetTextBoxAttr and TextFontColor.
    ''' </summary>
    Private fontInfo As Font_Info
    Private formattedText As System.Windows.Media.FormattedText = Nothing

    Public Sub New(points As StylusPointCollection, sourceTextBox As TextBox, fRect As Rect)
        MyBase.New(points)
        SetTextBoxAttr(points, sourceTextBox, fRect)
    End Sub

    Public Sub New(points As StylusPointCollection, txtString As String, FontFamily As String, FontSize As Double, Foreground As Color, FontStyle As FontStyle, FontWeight As FontWeight, fRect As Rect)
        MyBase.New(points)
        Dim fntBrush As SolidColorBrush = New SolidColorBrush(Foreground)
        ' The text is laid out left to right in the current culture, and the weight and style
        ' apply to the whole string.
        formattedText = New FormattedText(txtString, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(FontFamily), FontSize, fntBrush)
        formattedText.SetFontWeight(FontWeight)
        formattedText.SetFontStyle(FontStyle)
        fontInfo.FontFamily = New System.Windows.Media.FontFamily(FontFamily)
        fontInfo.FontSize = FontSize
        fontInfo.Foreground = fntBrush
        fontInfo.FontStyle = FontStyle
        fontInfo.FontWeight = FontWeight
        ' The stylus tip is sized to the text rectangle, so the stroke bounds, which include the
        ' tip size, span the text area rather than a single point.
        DrawingAttributes.Width = fRect.Width
        DrawingAttributes.Height = fRect.Height
    End Sub

    Protected Overrides Sub DrawCore(drawingContext As System.Windows.Media.DrawingContext, drawingAttributes As System.Windows.Ink.DrawingAttributes)
        If formattedText IsNot Nothing Then
            ' The text is placed 2 units right of the top-left of the current bounds, so it
            ' follows any transform applied to the stroke's points.
            drawingContext.DrawText(formattedText, New Point(Me.GetBounds.X + 2, Me.GetBounds.Y))
        End If
    End Sub


    Public Sub SetTextBoxAttr(points As StylusPointCollection, sourceTextBox As TextBox, fRect As Rect)
        fontInfo = Get_FontAttr(sourceTextBox)
        Dim fntBrush As SolidColorBrush = New SolidColorBrush(fontInfo.Foreground.Color)
        formattedText = New FormattedText(sourceTextBox.Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(fontInfo.FontFamily.ToString), fontInfo.FontSize, fntBrush)
        formattedText.SetFontWeight(fontInfo.FontWeight)
        formattedText.SetFontStyle(fontInfo.FontStyle)
        DrawingAttributes.Width = fRect.Width
        DrawingAttributes.Height = fRect.Height
        ' The translation moves the bounds' top-left onto points(0). For example, points(0) at
        ' (100,50) with bounds starting at (90,40) shifts everything by (10,10). It has to run
        ' after the tip size is set, because that size changes GetBounds.
        Dim newMatrix As System.Windows.Media.Matrix = New System.Windows.Media.Matrix( _
                                                    1, 0, 0, 1, _
            points(0).X - GetBounds.X, _
            points(0).Y - GetBounds.Y)
        Me.Transform(newMatrix, False)
    End Sub

    Public Property TextFontColor() As System.Windows.Media.Color
        Get
            Return fontInfo.Foreground.Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            ' The new brush recolors the whole text, and DrawingAttributes.Color is kept in step
            ' with it.
            fontInfo.Foreground = New SolidColorBrush(value)
            formattedText.SetForegroundBrush(fontInfo.Foreground)
            DrawingAttributes.Color = value
        End Set
    End Property

    ''' <summary>
    ''' No return type is declared, so callers receive the font info as Object.
    ''' </summary>
    Public Function GetTextBoxAttr()
        Return fontInfo
    End Function

    Public ReadOnly Property Text() As String
        Get
            Return formattedText.Text
        End Get
    End Property

End Class
