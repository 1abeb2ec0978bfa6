' A color swatch control that shows two colors from its shape fills: a background color through
' FillColor and a chosen color through SelectedColor. It turns left-button presses into its own
' MouseLeftDown and MouseLeftUp events. Pressing captures the mouse, so the matching release comes
' back to this control even if the pointer has left it. Both handlers mark the event handled, so
' child elements never see left clicks.
Partial Public Class colorButton

    Public Event MouseLeftDown(ByVal sender As Object, Attr As ToolbarButtonClickAttr)
    Public Event MouseLeftUp(ByVal sender As Object, Attr As ToolbarButtonClickAttr)

    Public Property FillColor() As System.Windows.Media.Color
        Get
            ' The DirectCast only works while the fill is a SolidColorBrush, which the setter
            ' always assigns.
            Return DirectCast(Me.bgColor.Fill, System.Windows.Media.SolidColorBrush).Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            Me.bgColor.Fill = New System.Windows.Media.SolidColorBrush(value)
        End Set
    End Property

    Public Property SelectedColor() As System.Windows.Media.Color
        Get
            Return DirectCast(showColor.Fill, System.Windows.Media.SolidColorBrush).Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            showColor.Fill = New System.Windows.Media.SolidColorBrush(value)
        End Set
    End Property

    Private Sub colorButton_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonDown
        
        Me.CaptureMouse()
        ' Listeners always receive Nothing for Attr.
        RaiseEvent MouseLeftDown(sender, Nothing)
        e.Handled = True

    End Sub

    Private Sub colorButton_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonUp
        RaiseEvent MouseLeftUp(sender, Nothing)
        Me.ReleaseMouseCapture()
        e.Handled = True

    End Sub

End Class
