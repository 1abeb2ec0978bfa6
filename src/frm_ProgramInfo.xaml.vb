Imports System.Windows
Imports System.Windows.Input

Public Class frm_ProgramInfo
    Private Sub frm_ProgramInfo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The program version is appended to the title set in XAML.
        Me.Title = Me.Title & " - v" & prgVer.ToString
    End Sub

    Private Sub frm_ProgramInfo_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Escape Then
            Close()
        End If
    End Sub

    Private Sub txtGoto_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles txtGoto.PreviewMouseLeftButtonUp
        Process.Start("http://donate.example/help/donate.html")
    End Sub

    Private Sub txtGoSite_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles txtGoSite.PreviewMouseLeftButtonUp
        ' The link's displayed text is itself the target passed to Process.Start, so changing the
        ' text changes what opens.
        Process.Start(txtGoSite.Text)
    End Sub
End Class
