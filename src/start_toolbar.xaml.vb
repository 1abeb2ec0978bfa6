' Presents the start button with an optional monitor number in a label, and reports left-button
' presses and releases to listeners. Both events carry the fixed name "start" and a default Color,
' so subscribers can recognise this control by name alone.
Imports System.Windows.Media

Public Class start_toolbar

    Public Event MouseLeftDown(ByVal sender As Object, ByVal Attr As ToolbarButtonClickAttr)
    Public Event MouseLeftUp(ByVal sender As Object, ByVal Attr As ToolbarButtonClickAttr)

    Public Property MonitorIndex As Integer
        Get
            ' The label text is the only storage: setting 3 shows "3" and reads back 3, while
            ' setting 0 or -1 blanks the label and reads back 0.
            If Not IsNumeric(labMonitorNo.Content) Then
                Return 0
            Else
                Return labMonitorNo.Content
            End If
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then labMonitorNo.Content = value.ToString
            If value <= 0 Then labMonitorNo.Content = ""
        End Set
    End Property

    Public Property IsShowMonitorIndex As Boolean
        Get
            If labMonitorNo.Visibility = Windows.Visibility.Visible Then Return True
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                labMonitorNo.Visibility = Windows.Visibility.Visible
            Else
                labMonitorNo.Visibility = Windows.Visibility.Collapsed
            End If
        End Set
    End Property

    ''' <summary>
    ''' Preview events tunnel, so a press on any part of the control, including the label, raises
    ''' MouseLeftDown.
    ''' </summary>
    Private Sub start_toolbar_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonDown
        RaiseEvent MouseLeftDown(sender, New ToolbarButtonClickAttr("start", New Color()))
    End Sub

    Private Sub start_toolbar_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonUp
        RaiseEvent MouseLeftUp(sender, New ToolbarButtonClickAttr("start", New Color()))
    End Sub
End Class
