Imports System.Windows
Imports System.Windows.Input

Public Class frm_Capture_Select
    ''' <summary>
    ''' Point where the mouse was pressed, in mainGrd coordinates. It is the fixed corner of the
    ''' drag.
    ''' </summary>
    Private m_Pos As Point
    ''' <summary>
    ''' Screen offset added to window-relative positions, because CopyFromScreen needs absolute
    ''' screen coordinates.
    ''' </summary>
    Dim screenRect As Rect

    ''' <summary>
    ''' The window takes the same bounds as _DrawForm, and bgRect covers all of it. The selection
    ''' starts hidden and the grid fully transparent until the fade-in runs.
    ''' </summary>
    Public Sub New(FullScreenRect As Rect)
        ' Xaml 요소를 초기화합니다.
        InitializeComponent()

        ' 코드메뉴 규칙은 추가 구현 과정에서 초기화 중에 실행됩니다.
        selRect.Visibility = Visibility.Hidden
        mainGrd.Opacity = 0

        Me.Left = _DrawForm.Left
        Me.Top = _DrawForm.Top
        Me.Width = _DrawForm.Width
        Me.Height = _DrawForm.Height

        Me.bgRect.Rect = New Rect(0, 0, Me.Width, Me.Height)

        Me.screenRect = FullScreenRect
    End Sub

    ''' <summary>
    ''' The fade-in starts once the content is rendered. HoldEnd keeps the opacity at 1 afterwards,
    ''' and Activate lets Escape reach this window.
    ''' </summary>
    Private Sub frm_Capture_Select_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Dim EndValue As Double = 1

        ' 페이드인/페이드아웃 스토리보드를 만들고 실행합니다.
        WpfStoryBoard.FadeInOutAnimation(mainGrd, 0, EndValue, 0.5, Nothing, Media.Animation.FillBehavior.HoldEnd)
        Me.Activate()
    End Sub

    Private Sub frm_Capture_Select_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyUp
        If e.Key = Key.Escape Then
            ' 취소: 선택 영역을 복사하지 않고 페이드아웃 후 창을 닫는다.
            WpfStoryBoard.FadeInOutAnimation(mainGrd, 1, 0, 0.3, AddressOf StoryBoard_Callback, Media.Animation.FillBehavior.Stop)
        End If
    End Sub

    ''' <summary>
    ''' The stroke is removed from both sides so the border is not captured. For example, a 100×60
    ''' rectangle with a stroke of 2 copies 96×56, starting 2 pixels inside it. A selection of 20 or
    ''' less in either dimension copies nothing but still fades out and closes.
    ''' </summary>
    Private Sub EndAreaSelect()
        ' 마우스 드레그로 영어역 선택 시 콘텐츠 영역 작으면 생략
        If Me.selRect.Width > 20 AndAlso Me.selRect.Height > 20 Then
            Try
                Dim wpfRect As New Rect()
                wpfRect.Width = (Me.selRect.Width - (Me.selRect.StrokeThickness * 2))
                wpfRect.Height = (Me.selRect.Height - (Me.selRect.StrokeThickness * 2))

                Dim startPoint As New Point(Me.screenRect.X + Me.selRect.Margin.Left + Me.selRect.StrokeThickness,
                                            Me.screenRect.Y + Me.selRect.Margin.Top + Me.selRect.StrokeThickness)

                ' 잘라내기
                Using bmp As New Drawing.Bitmap(CType(wpfRect.Width, Integer), CType(wpfRect.Height, Integer))
                    Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                        g.CopyFromScreen(CType(startPoint.X, Integer), CType(startPoint.Y, Integer), 0, 0, bmp.Size)
                    End Using

                    ' 클립보드에 설정
                    System.Windows.Forms.Clipboard.SetImage(bmp)
                End Using
            Catch ex As Exception
                MtrMsg(ex.Message)
            End Try
        End If

        ' 페이드인/페이드아웃 스토리보드를 만들고 실행합니다.
        WpfStoryBoard.FadeInOutAnimation(mainGrd, 1, 0, 0.3, AddressOf StoryBoard_Callback, Media.Animation.FillBehavior.Stop)
    End Sub

    ''' <summary>
    ''' 페이드인/페이드아웃 스토리보드가 종료되었을 때(콜백) 창을 닫는다.
    ''' </summary>
    ''' <param name="targetName">스토리보드가 처리된 그리드</param>
    ''' <param name="FadeInOutEndValue">변경된 최종 페이드인/페이드아웃 투명도</param>
    Private Sub StoryBoard_Callback(ByVal targetName As String, ByVal FadeInOutEndValue As Double)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pressing the button restarts the selection as a zero-size rectangle at the click point.
    ''' </summary>
    Private Sub mainGrd_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles mainGrd.PreviewMouseLeftButtonDown
        m_Pos = e.GetPosition(Me.mainGrd)

        Me.selRect.Margin = New Thickness(m_Pos.X, m_Pos.Y, 0, 0)
        Me.selRect.Width = 0
        Me.selRect.Height = 0
        Me.selRect.Visibility = Visibility.Visible
    End Sub

    Private Sub mainGrd_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs) Handles mainGrd.PreviewMouseMove
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            Dim pStart As Point = m_Pos
            Dim pEnd As Point = e.GetPosition(Me.mainGrd)

            ' The rectangle is normalized so its margin is the top-left corner. For example, an
            ' anchor at (100,80) and a pointer at (60,120) give an offset of (-40,40), a corner at
            ' (60,80) and a size of 40×40. cutRect mirrors the selection.
            Dim dragOffset As Point = pEnd - m_Pos

            If dragOffset.X < 0 Then
                pStart.X = pEnd.X
            End If
            If dragOffset.Y < 0 Then
                pStart.Y = pEnd.Y
            End If

            Me.selRect.Margin = New Thickness(pStart.X, pStart.Y, 0, 0)
            Me.selRect.Width = Math.Abs(dragOffset.X)
            Me.selRect.Height = Math.Abs(dragOffset.Y)

            Me.cutRect.Rect = New Rect(Me.selRect.Margin.Left, Me.selRect.Margin.Top, Me.selRect.Width, Me.selRect.Height)
        End If
    End Sub

    Private Sub mainGrd_PreviewMouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles mainGrd.PreviewMouseLeftButtonUp
        ' Below 10 in either dimension, the selection is cleared and the window stays open for
        ' another drag. Sizes from 10 to 20 close the window without copying.
        If Me.selRect.Width < 10 Or Me.selRect.Height < 10 Then
            Me.selRect.Visibility = Visibility.Hidden
            Me.cutRect.Rect = New Rect()
        Else
            EndAreaSelect()
        End If
    End Sub

End Class
