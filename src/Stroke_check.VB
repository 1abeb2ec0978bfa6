Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.media
Imports System.Windows
Public Class Stroke_Check : Inherits Stroke

    Dim pg As New PathGeometry
    Dim OrgSize As New Size(33, 26)
    Dim IsLoaded As Boolean = False
    Dim BasicData() As String
    Sub New(ByVal StartPoints As StylusPointCollection, ByVal Attr As DrawingAttributes, ByVal InitRatio As Double)
        MyBase.New(StartPoints, Attr)

        BasicData = Split("11.470742 25.04 1.8125 10.580001 1.9375 7.2675009 2.0625 3.9550009 4.5120338 6.0110839 6.4289125 9.405138 8.3457911 12.799192 10.442377 15.171088 13.078085 15.171088 15.713793 15.171088 23.860528 5.3848408 27.454675 2.7103386 31.048823 0.0358364 34.720345 -0.466784 31.235186 3.7200277 27.750028 7.9068394 21.065221 17.087604 18.54667 20.564795 16.028119 24.041986 15.404258 25.04 13.4375 25.04", " ")
        Me.DrawingAttributes.FitToCurve = False

        For Idx As Integer = 0 To BasicData.Length - 1 Step 2
            Me.StylusPoints.Add(New StylusPoint(StartPoints(0).X + CDbl(BasicData(Idx)) * InitRatio, StartPoints(0).Y + CDbl(BasicData(Idx + 1)) * InitRatio))
        Next

        Dim OrgW As Double = OrgSize.Width * InitRatio
        Dim OrgH As Double = OrgSize.Height * InitRatio

        Me.StylusPoints.Add(New StylusPoint((StylusPoints(Me.StylusPoints.Count - 1).X), (StartPoints(0).Y + OrgH)))
        Me.Y2Index = Me.StylusPoints.Count - 1

        Me.StylusPoints.Add(New StylusPoint((StylusPoints(0).X + OrgW), StartPoints(0).Y))
        Me.X2Index = Me.StylusPoints.Count - 1

        Me.StylusPoints.Add(New StylusPoint((StylusPoints(0).X + OrgW / 2.9), (StartPoints(0).Y + OrgH - InitRatio * 2)))
        Me.StylusPoints.Add(New StylusPoint((StylusPoints(X2Index).X - 6), (StartPoints(0).Y)))
        Me.StylusPoints.Add(New StylusPoint((StylusPoints(0).X + OrgW / 2.8), (StartPoints(0).Y + OrgH - InitRatio * 5)))
        Me.StylusPoints.Add(New StylusPoint((StylusPoints(0).X - 6), (StartPoints(0).Y)))


        IsLoaded = True
        Call DrawCheck()
    End Sub

    Sub New(ByVal StartPoints As StylusPointCollection, ByVal Attr As DrawingAttributes, ByVal IndexX2 As Integer, ByVal IndexY2 As Integer)
        MyBase.New(StartPoints, Attr)

        BasicData = Split("11.470742 25.04 1.8125 10.580001 1.9375 7.2675009 2.0625 3.9550009 4.5120338 6.0110839 6.4289125 9.405138 8.3457911 12.799192 10.442377 15.171088 13.078085 15.171088 15.713793 15.171088 23.860528 5.3848408 27.454675 2.7103386 31.048823 0.0358364 34.720345 -0.466784 31.235186 3.7200277 27.750028 7.9068394 21.065221 17.087604 18.54667 20.564795 16.028119 24.041986 15.404258 25.04 13.4375 25.04", " ")
        Me.DrawingAttributes.FitToCurve = False

        IsLoaded = True
        Me.X2Index = IndexX2
        Me.Y2Index = IndexY2
        Call DrawCheck()
    End Sub

    Public Property X2Index As Integer
    Public Property Y2Index As Integer

    Protected Overrides Sub DrawCore(ByVal drawingContext As System.Windows.Media.DrawingContext, ByVal drawingAttributes As System.Windows.Ink.DrawingAttributes)
        drawingContext.DrawGeometry(New SolidColorBrush(drawingAttributes.Color), Nothing, Me.pg)
    End Sub

    Private Sub Stroke_Check_StylusPointsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.StylusPointsChanged
        Call DrawCheck()
    End Sub

    Private Sub DrawCheck()
        If IsLoaded = True Then
            Dim pgF As New PathFigure

            Dim OrgX As Double = StylusPoints(0).X
            Dim OrgY As Double = StylusPoints(0).Y

            Dim RatioX As Double = (StylusPoints(X2Index).X - StylusPoints(0).X) / OrgSize.Width
            Dim RatioY As Double = (StylusPoints(Y2Index).Y - StylusPoints(0).Y) / OrgSize.Height
            For Idx As Integer = 0 To BasicData.Length - 1 Step 6
                pgF.Segments.Add(New BezierSegment( _
                                                        New Point(CDbl(BasicData(Idx)) * RatioX + OrgX, CDbl(BasicData(Idx + 1)) * RatioY + OrgY), _
                                                        New Point(CDbl(BasicData(Idx + 2)) * RatioX + OrgX, CDbl(BasicData(Idx + 3)) * RatioY + OrgY), _
                                                        New Point(CDbl(BasicData(Idx + 4)) * RatioX + OrgX, CDbl(BasicData(Idx + 5)) * RatioY + OrgY), True))
            Next

            pgF.StartPoint = New Point(13.4375 * RatioX + OrgX, 25.04 * RatioY + OrgY)
            pgF.IsClosed = True

            Dim pfc As New PathFigureCollection
            pfc.Add(pgF)
            Me.pg.Figures = pfc
        End If
    End Sub

End Class
