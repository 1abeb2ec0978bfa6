' Turns a horizontal drag of the thumb into a value from 1 to 50 and back. Loaded measures the
' track into minPos, maxPos and oneStepValue, which SetSlideValue and GetSlideValue need, so
' Loaded must run before either is called. A press captures the mouse, each captured move
' repositions the thumb and raises ChangeSlider, and release raises ChangeSliderCompleted.
Imports System.Windows
Imports System.Windows.Input

Public Class slide_toolbar

    ' Thumb相关变量
    Private minPos As Double
    Private maxPos As Double
    Private oneStepValue As Double

    ' 初始状态
    Private DownMousePos As Point
    Private DownThumbPos As Point

    Private Sub slide_toolbar_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' 得到Slide相关信息
        minPos = slide.Margin.Left
        maxPos = slide.Margin.Left + slide.Width - thumb.Width

        ' 计算每增加一格的值
        Dim delta = maxPos - minPos
        ' Value 1 sits at minPos and value 50 sits at minPos + 49 * oneStepValue, which equals
        ' maxPos.
        oneStepValue = delta / 49
    End Sub

    Public Sub SetSlideValue(value As Double)
        ' The left margin is minPos + (value - 1) * oneStepValue, and the label shows the value
        ' rounded by CInt.
        thumb.Margin = New Thickness(minPos + oneStepValue * value - oneStepValue, 11, 0, 0)
        penThick.Content = CInt(value)
    End Sub

    Public Function GetSlideValue() As Double
        Return (thumb.Margin.Left - minPos + oneStepValue) / oneStepValue
    End Function

#Region "事件处理"
    Private Sub thumb_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles thumb.MouseDown
        If e.LeftButton <> MouseButtonState.Pressed Then
            Return
        End If

        DownMousePos = e.GetPosition(mainGrd)
        DownThumbPos = New Point(thumb.Margin.Left, thumb.Margin.Top)


        thumb.CaptureMouse()
    End Sub

    Private Sub thumb_MouseMove(sender As Object, e As MouseEventArgs) Handles thumb.MouseMove
        ' Only a drag that began with a press on the dot moves it.
        If e.LeftButton <> MouseButtonState.Pressed OrElse Not thumb.IsMouseCaptured Then
            Return
        End If

        Dim pNow = e.GetPosition(mainGrd)
        ' The new left edge is the thumb's left edge at the press plus the pointer's travel since
        ' then, so the grab point stays under the cursor.
        pNow.X = DownThumbPos.X + (pNow.X - DownMousePos.X)

        If pNow.X < minPos Then
            pNow.X = minPos
        ElseIf pNow.X > maxPos Then
            pNow.X = maxPos
        End If

        thumb.Margin = New Thickness(pNow.X, 11, 0, 0)
        ' Leaves the margin as it is but refreshes the label.
        SetSlideValue(GetSlideValue())

        RaiseEvent ChangeSlider(Me, GetSlideValue())

    End Sub

    Private Sub thumb_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles thumb.MouseUp
        thumb.ReleaseMouseCapture()
        SetSlideValue(GetSlideValue())
        RaiseEvent ChangeSliderCompleted(Me, GetSlideValue())

    End Sub
#End Region

#Region "事件定义"
    Public Event ChangeSlider(sender As Object, value As Double)
    Public Event ChangeSliderCompleted(sender As Object, value As Double)
#End Region


End Class
