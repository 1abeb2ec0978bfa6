''' <summary>
''' Captures the mouse on a left press so the matching release still reaches this button after the
''' pointer leaves it. Both press and release are forwarded with no click attributes.
''' </summary>
Public Class toolbarButton

#Region "事件处理"
    Private Sub toolbarButton_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonDown
        Me.CaptureMouse()
        RaiseEvent MouseLeftDown(sender, Nothing)
        ' Marking the preview event handled stops the press from routing any further.
        e.Handled = True
    End Sub

    Private Sub toolbarButton_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonUp
        RaiseEvent MouseLeftUp(sender, Nothing)
        Me.ReleaseMouseCapture()
        e.Handled = True
    End Sub
#End Region

#Region "事件定义"
    Public Event MouseLeftDown(sender As Object, Attr As ToolbarButtonClickAttr)
    Public Event MouseLeftUp(sender As Object, Attr As ToolbarButtonClickAttr)
#End Region

End Class
