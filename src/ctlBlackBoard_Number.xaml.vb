Imports System.Windows.Media

''' <summary>
''' The page bar of board numbers; a click switches the board through _DrawForm.blackBoard.
''' </summary>
Public Class ctlBlackBoard_Number

  Public Sub Init_Number(count As Integer)
    stackArea.Children.Clear()
    For i As Integer = 1 To count
      Dim num As New Label
      num.Content = i
      num.Width = 25
      num.Height = 25
      num.HorizontalContentAlignment = HorizontalAlignment.Center
      num.Foreground = New SolidColorBrush(Colors.WhiteSmoke)
      AddHandler num.MouseLeftButtonUp, AddressOf num_MouseLeftButtonUp
      stackArea.Children.Add(num)
    Next
  End Sub

  ''' <summary>
  ''' Marks number n; the rest get a transparent brush so they still take clicks.
  ''' </summary>
  Public Sub SelectNumber(n As Integer)
    For Each num As Label In stackArea.Children
      If num.Content = n Then
        num.Background = New SolidColorBrush(Color.FromRgb(&H8, &H7B, &HC7))
      Else
        num.Background = Brushes.Transparent
      End If
    Next
  End Sub

  Private Sub num_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
    _DrawForm.blackBoard.SelectedBlackBoard = sender.Content
  End Sub

End Class
