' Shows a small settings button that slides open a strip of caption icons, one per entry in
' _boardStyle, from which the user picks a blackboard style. Clicking btn_Setup measures the strip
' once and then toggles IsShow, whose setter animates iconArea's width open or shut; losing focus
' or becoming non-visible closes the strip. Clicking an icon writes its caption into the drawing
' form's blackBoard and calls IconSelected, which marks that icon through its Tag so the hover
' effects skip it. ExtendOrientation chooses which side the strip opens to.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class ctlBlackBoard_Style

  ''' <summary>
  ''' -1 means not yet measured; the first click on btn_Setup fills it with the strip's width, and
  ''' ShowAni animates between 0 and this value.
  ''' </summary>
  Private iconAreaWith As Double = -1
  Private _IsShow As Boolean = False

  ''' <summary>
  ''' Comma-separated icon captions; the constructor makes one label per entry, 15 here.
  ''' </summary>
  Private _boardStyle As String = "A,B,C,D,E,F,G,H,I,J,K,L,M,N,O"

  Sub New()

    ' 此為設計工具所需的呼叫。
    InitializeComponent()

    ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
    If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then Exit Sub
    ' Not reached in design mode. At run time the strip is hidden until the first button click and
    ' rebuilt from _boardStyle.
    Dim iconABC() As String = Split(_boardStyle, ",")

    Me.iconArea.Visibility = Windows.Visibility.Hidden
    Me.stackArea.Children.Clear()
    For i As Integer = 0 To iconABC.Length - 1
      Dim icon As New Label
      Me.stackArea.Children.Add(icon)
      icon.Content = iconABC(i)

      ' Alpha 1 keeps the background practically invisible while making the whole label area
      ' hit-testable for the mouse handlers.
      icon.Background = New SolidColorBrush(Color.FromArgb(1, 0, 0, 0))
      icon.Foreground = New SolidColorBrush(Colors.WhiteSmoke)


      icon.Width = 25
      icon.Height = 25

      Me.HorizontalContentAlignment = HorizontalAlignment.Center
      Me.VerticalContentAlignment = VerticalAlignment.Center


      ' Tag 0 marks an unselected icon, which the hover handlers recolour; IconSelected sets -1 on
      ' the chosen one.
      icon.Tag = 0

      AddHandler icon.MouseEnter, AddressOf icon_MouseEnter
      AddHandler icon.MouseLeave, AddressOf icon_MouseLeave
      AddHandler icon.MouseLeftButtonUp, AddressOf icon_MouseLeftButtonUp
    Next

  End Sub

  Private Sub ctlBlackBoard_Style_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

  End Sub

  Private Sub ctlBlackBoard_Style_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus
    ' Closing through IsShow runs the hide animation rather than just hiding the control.
    If IsShow Then IsShow = False
  End Sub

  Private Sub ctlBlackBoard_Style_IsVisibleChanged(sender As Object, e As Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
    If Me.Visibility <> Windows.Visibility.Visible Then
      If IsShow Then IsShow = False
    End If
  End Sub

  Public Property IsShow As Boolean
    Get
      Return _IsShow
    End Get
    Set(value As Boolean)
      _IsShow = value
      If (value) Then
        ShowAni(0.3, True)
      Else
        ShowAni(0.25, False)
      End If
    End Set
  End Property

  ''' <summary>
  ''' The side the style panel opens to. The button stays on the control's own docked side.
  ''' </summary>
  Public Property ExtendOrientation As HorizontalAlignment
    Get
      ' Derived from the margin rather than stored: a positive left margin means the strip was set
      ' to open to the Right.
      Return If(iconArea.Margin.Left > 0, HorizontalAlignment.Right, HorizontalAlignment.Left)
    End Get
    Set(value As HorizontalAlignment)
      ' Button and strip both take the control's own alignment. The 27-unit margin sits on the
      ' left when opening Right and on the right otherwise.
      btn_Setup.HorizontalAlignment = Me.HorizontalAlignment
      iconArea.HorizontalAlignment = Me.HorizontalAlignment
      If value = HorizontalAlignment.Right Then
        iconArea.Margin = New Thickness(27, 0, 0, 0)
      Else
        iconArea.Margin = New Thickness(0, 0, 27, 0)
      End If
    End Set
  End Property

  Private Sub btn_Setup_MouseEnter(sender As Object, e As MouseEventArgs) Handles btn_Setup.MouseEnter
    btn_Setup.Opacity = 1
  End Sub

  Private Sub btn_Setup_MouseLeave(sender As Object, e As MouseEventArgs) Handles btn_Setup.MouseLeave
    btn_Setup.Opacity = 0.3

  End Sub

  Private Sub btn_Setup_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles btn_Setup.MouseLeftButtonUp
    ' First click only: for example, a strip measuring 375 gives iconAreaWith 381. The width is
    ' zeroed before showing so the opening animation starts from nothing.
    If iconAreaWith = -1 Then
      iconAreaWith = stackArea.ActualWidth + 6
      iconArea.Width = 0

      iconArea.Visibility = Windows.Visibility.Visible
    End If
    IsShow = Not IsShow
    ' Taking focus here lets a later LostFocus close the strip.
    Me.Focus()
  End Sub


  Private Sub ShowAni(runSec As Double, doShow As Boolean)
    Dim widthAnimation As New System.Windows.Media.Animation.DoubleAnimation
    widthAnimation.AccelerationRatio = 0
    widthAnimation.DecelerationRatio = 0.3
    widthAnimation.Duration = New Duration(TimeSpan.FromSeconds(runSec))
    ' HoldEnd keeps the animated width after the animation ends. A new BeginAnimation on the same
    ' property replaces any running one, starting at its From value.
    widthAnimation.FillBehavior = System.Windows.Media.Animation.FillBehavior.HoldEnd
    If doShow Then
      widthAnimation.From = 0
      widthAnimation.To = iconAreaWith
    Else
      widthAnimation.From = iconAreaWith
      widthAnimation.To = 0
    End If
    AddHandler widthAnimation.Completed, AddressOf Ani_Completed
    iconArea.BeginAnimation(Grid.WidthProperty, widthAnimation)
  End Sub

  Private Sub Ani_Completed(sender As Object, e As EventArgs)
  End Sub

  Private Sub icon_MouseEnter(sender As Object, e As MouseEventArgs)
    ' Late-bound on sender; only icons whose Tag is 0 change colour, so the selected icon keeps
    ' its highlight.
    If sender.Tag = 0 Then
      sender.Foreground = New SolidColorBrush(Colors.Aquamarine)
    End If
  End Sub

  Private Sub icon_MouseLeave(sender As Object, e As MouseEventArgs)
    If sender.Tag = 0 Then
      sender.Foreground = New SolidColorBrush(Colors.WhiteSmoke)
    End If
  End Sub

  Private Sub icon_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
    With _DrawForm.blackBoard
      ' Stores the caption for the currently selected board and sets it as the current background
      ' change before the highlights are updated.
      .blackBoard(.SelectedBlackBoard) = sender.Content
      .CurrentBackgroundChange = sender.Content
    End With
    Me.IconSelected(sender.Content)
  End Sub

  Public Sub IconSelected(senderText As String)
    ' Compares each label's caption to senderText. The match gets the highlight colours and Tag
    ' -1, and every other label gets the plain colours and Tag Nothing.
    For i As Integer = 0 To stackArea.Children.Count - 1
      If CType(stackArea.Children.Item(i), Label).Content = senderText Then
        CType(stackArea.Children.Item(i), Label).Foreground = New SolidColorBrush(Colors.Aquamarine)
        CType(stackArea.Children.Item(i), Label).Background = New SolidColorBrush(Color.FromRgb(&H8, &H7B, &HC7))
        CType(stackArea.Children.Item(i), Label).Tag = -1
      Else
        CType(stackArea.Children.Item(i), Label).Foreground = New SolidColorBrush(Colors.WhiteSmoke)
        CType(stackArea.Children.Item(i), Label).Background = New SolidColorBrush(Color.FromArgb(1, 0, 0, 0))
        CType(stackArea.Children.Item(i), Label).Tag = Nothing
      End If
    Next
  End Sub

End Class
