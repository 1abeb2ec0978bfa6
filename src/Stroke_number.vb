' Draws a numbered marker as an ink Stroke: a filled ellipse with a centered bold number. The
' first five stylus points are the outline's top, right, bottom and left points plus a repeat of
' the top. Whenever the points change, DrawEllipData derives the radii, center and text from them,
' then rebuilds a cross of extra points around the center. IsLoaded guards that handler, so the
' constructors and DrawEllipData's own edits don't set it off.
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.media
Imports System.Windows
Imports System.Globalization

Public Class Stroke_Number : Inherits Stroke
    Private numberText As FormattedText = Nothing
    Dim OrgSize As New Size(30, 30)
    Dim centerPos As Point
    Dim textPos As Point
    Dim radW As Double
    Dim radH As Double

    ''' <summary>
    ''' False while points are being built or rewritten; the StylusPointsChanged handler only
    ''' recomputes when it is True.
    ''' </summary>
    Dim IsLoaded As Boolean = False
    Public Property NumText() As Integer
    Public Property TextColor() As Brush

    ''' <summary>
    ''' Builds the five outline points from a top-left point and a 30×30 size scaled by InitRatio.
    ''' Example: start (100,100) with InitRatio 2 gives top (130,100), right (160,130), bottom
    ''' (130,160), left (100,130), then the top again.
    ''' </summary>
    Sub New(ByVal StartPoints As StylusPointCollection, ByVal Attr As DrawingAttributes, ByVal Num As Integer, ByVal Forground As Brush, ByVal InitRatio As Double)
        MyBase.New(StartPoints.Clone(), Attr)
        Me.DrawingAttributes.FitToCurve = False

        If Forground Is Nothing Then
            ' CInt on R makes the sum Integer arithmetic, because Byte + Byte would overflow above
            ' 255. Example: pure red averages 85, so its text is white.
            Dim OriRGB As Integer = CInt((CInt(Attr.Color.R) + Attr.Color.G + Attr.Color.B) / 3)

            '如果筆色很黑 顯示白字
            '如果筆色很白 顯示黑字
            If OriRGB > 150 Then
                Forground = New SolidColorBrush(Windows.Media.Colors.Black)
            Else
                Forground = New SolidColorBrush(Windows.Media.Colors.White)
            End If
        End If


        Me.NumText = Num
        Me.TextColor = Forground

        Dim OrgW As Double = OrgSize.Width * InitRatio
        Dim OrgH As Double = OrgSize.Height * InitRatio

        Dim ThisSize As New Size(OrgW, OrgH)
        Me.StylusPoints.Add(New StylusPoint((StartPoints(0).X + ThisSize.Width / 2), (StartPoints(0).Y)))
        ' The top point is added before the original start point is removed, so the collection is
        ' never empty, which a Stroke does not allow.
        Me.StylusPoints.RemoveAt(0)

        Me.StylusPoints.Add(New StylusPoint((StartPoints(0).X + ThisSize.Width), (StartPoints(0).Y + ThisSize.Height / 2)))
        Me.StylusPoints.Add(New StylusPoint((StartPoints(0).X + ThisSize.Width / 2), (StartPoints(0).Y + ThisSize.Height)))
        Me.StylusPoints.Add(New StylusPoint((StartPoints(0).X), (StartPoints(0).Y + ThisSize.Height / 2)))
        Me.StylusPoints.Add(New StylusPoint((StylusPoints(0).X), (StylusPoints(0).Y)))

        IsLoaded = True

        Call DrawEllipData()
    End Sub

    ''' <summary>
    ''' Takes the points as already laid out, for example by a copy of an existing marker, and picks
    ''' no text color when Forground is Nothing.
    ''' </summary>
    Sub New(ByVal StartPoints As StylusPointCollection, ByVal Attr As DrawingAttributes, ByVal Num As Integer, ByVal Forground As Brush)
        MyBase.New(StartPoints.Clone(), Attr)
        Me.DrawingAttributes.FitToCurve = False

        Me.NumText = Num
        Me.TextColor = Forground

        IsLoaded = True
        Call DrawEllipData()
    End Sub

    ''' <summary>
    ''' The points are not drawn as a path: only an unoutlined ellipse filled with the attribute
    ''' color, and the number, are drawn.
    ''' </summary>
    Protected Overrides Sub DrawCore(ByVal drawingContext As System.Windows.Media.DrawingContext, ByVal drawingAttributes As System.Windows.Ink.DrawingAttributes)
        drawingContext.DrawEllipse(New SolidColorBrush(drawingAttributes.Color), Nothing, centerPos, radW, radH)
        drawingContext.DrawText(numberText, textPos)
    End Sub

    Private Sub Stroke_Number_StylusPointsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.StylusPointsChanged
        Call DrawEllipData()
    End Sub

    Private Sub DrawEllipData()
        If IsLoaded = True Then
            ' Example: right X 160, left X 100, bottom Y 160 and top Y 100 give radii of 30 and 30
            ' and a center at (130,130).
            Me.radW = (Me.StylusPoints(1).X - Me.StylusPoints(3).X) / 2
            Me.radH = (Me.StylusPoints(2).Y - Me.StylusPoints(0).Y) / 2

            centerPos.X = Me.StylusPoints(0).X
            centerPos.Y = Me.StylusPoints(1).Y

            Dim fontSize As Double = 17
            ' The font scales with the smaller diameter over the base 30, so a 60-wide marker gets
            ' 17 × 60/30 = 34.
            If radW <= radH Then
                fontSize *= radW * 2 / OrgSize.Width
            Else
                fontSize *= radH * 2 / OrgSize.Width
            End If
            numberText = New FormattedText(Me.NumText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(Application.Current.MainWindow.FontFamily.ToString), fontSize, Me.TextColor)
            numberText.SetFontWeight(FontWeights.Bold)
            Dim strW As Double = numberText.Width
            Dim strH As Double = numberText.Height

            textPos.X = centerPos.X - (strW / 2)
            textPos.Y = centerPos.Y - (strH / 2)

            ' Cleared while points are removed and added, since each change raises
            ' StylusPointsChanged and would otherwise rerun this sub.
            IsLoaded = False
            If Me.StylusPoints.Count > 5 Then
                ' Keeps only the five outline points, dropping the cross from the last run before
                ' a new one is built.
                For Idx As Integer = Me.StylusPoints.Count - 1 To 5 Step -1
                    Me.StylusPoints.RemoveAt(Idx)
                Next
            End If

            Dim minValue As Double = 9 '修改最小值，因為星星區域太小 所以 subLine 要縮小
            Dim stPS As New Point(StylusPoints(0).X, StylusPoints(1).Y)
            ' The arms reach 3 × minValue from the center, so minValue drops to a third of the
            ' smaller radius when 9 would reach past it. Example: radius 30 keeps 9 (arms to 27);
            ' radius 15 gives 5 (arms to 15).
            If radW <= radH Then
                If radW < minValue * 3 Then
                    minValue = radW / 3
                End If
            Else
                If radH < minValue * 3 Then
                    minValue = radH / 3
                End If
            End If

            ' Adds the center and then, for steps 1 to 3, points up, right, down and left, for 18
            ' points in all.
            Me.StylusPoints.Add(New StylusPoint(stPS.X, stPS.Y))
            For Idx As Integer = 1 To 3
                Me.StylusPoints.Add(New StylusPoint(stPS.X, stPS.Y - minValue * Idx))
                Me.StylusPoints.Add(New StylusPoint(stPS.X + minValue * Idx, stPS.Y))
                Me.StylusPoints.Add(New StylusPoint(stPS.X, stPS.Y + minValue * Idx))
                Me.StylusPoints.Add(New StylusPoint(stPS.X - minValue * Idx, stPS.Y))
            Next

            IsLoaded = True
        End If
    End Sub

End Class
