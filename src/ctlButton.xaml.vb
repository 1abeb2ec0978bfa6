' Gives the ellObj ellipse a hover effect: it starts at half opacity, and mouse enter and leave
' each pass ellObj's opacity animation values to MakeStoryBoard.
Imports System.Windows
Imports System.Windows.Ink
Imports System.Windows.Input

Public Class ctlButton

    Public Sub New()
        InitializeComponent()
        ' Set after InitializeComponent, which is what creates ellObj.
        ellObj.Opacity = 0.5
    End Sub

    Private Sub ellObj_MouseEnter(sender As Object, e As MouseEventArgs) Handles ellObj.MouseEnter
        MakeStoryBoard("ellObj", True, 0.5, 1, 0.25, New PropertyPath(FrameworkElement.OpacityProperty), Me)
    End Sub
    Private Sub ellObj_MouseLeave(sender As Object, e As MouseEventArgs) Handles ellObj.MouseLeave
        MakeStoryBoard("ellObj", False, 1, 0.5, 0.8, New PropertyPath(FrameworkElement.OpacityProperty), Me)
    End Sub

End Class
