' Shows a full-window countdown timer on one screen, configured from values stored under the
' current user's Software\ICanZoomit registry key, and lets the presenter adjust it from the
' keyboard and mouse wheel. The constructor applies the stored font, colour, duration, overrun,
' sound, background and position settings. The Loaded handler then starts two background loops
' that run until IsStop is set on closing: BeginTimer subtracts real elapsed milliseconds from
' elapseTime, and MouseCursorCheck hides the cursor after a pause in movement. Input handlers
' change AddMinute or AddSecound, whose setters call DisplayTime; DisplayTime folds those
' adjustments into elapseTime, formats the remaining or overrun time, and marshals the label
' updates to the UI thread.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Partial Public Class frmTimer
    ''' <summary>
    ''' Bounds of the screen picked by the constructor's scrIndex, copied into a WPF Rect.
    ''' </summary>
    Private screenRect As Rect
    ''' <summary>
    ''' Initial duration in seconds; BeginTimer copies it into elapseTime as milliseconds.
    ''' </summary>
    Private timerValue As Integer
    ''' <summary>
    ''' When True, the overrun is shown as "(-m:ss)" after the countdown passes zero; otherwise only
    ''' "0:00" stays on screen.
    ''' </summary>
    Private IsExpairTime As Boolean
    Private SoundFile As String = ""
    ''' <summary>
    ''' Pending minute and ten-second step adjustments; DisplayTime applies them to elapseTime and
    ''' then sets them back to zero.
    ''' </summary>
    Private _AddMinute As Integer = 0
    Private _AddSecound As Integer = 0
    Dim sndPlayer As New System.Media.SoundPlayer

    ' 마우스 커서를 출력 시간 체크 변수와 , 출력 상태 변수
    Dim IsMouseCursorShow As Boolean = True
    ''' <summary>
    ''' Counts 100 ms ticks of the MouseCursorCheck loop since the last mouse move.
    ''' </summary>
    Dim IsMouseCursorShowTime As Integer = 0

    ''' <summary>
    ''' Set only on closing; both background loops and the resume wait in BeginTimer stop when they
    ''' see it.
    ''' </summary>
    Dim IsStop As Boolean
    Dim _IsPause As Boolean = False

    ''' <summary>
    ''' Becomes True on the first ContentRendered; key presses are ignored until then.
    ''' </summary>
    Dim is_My_Loaded As Boolean = False
    ''' <summary>
    ''' Remaining time in milliseconds; it goes negative once the countdown passes zero.
    ''' </summary>
    Dim elapseTime As Integer
    ''' <summary>
    ''' TickCount of the last measurement, or 0 to tell the timer loop to restart measuring, as
    ''' after a pause or a manual adjustment.
    ''' </summary>
    Dim beforeTick As Integer = 0
    ''' <summary>
    ''' Remain text of the previous DisplayTime call, kept so the sound plays only on the change
    ''' from "0:01" to "0:00".
    ''' </summary>
    Dim beforeRemain As String = ""

    ''' <summary>
    ''' Reads every stored setting and applies it to the window's controls. It must run before
    ''' Loaded, which displays timerValue and starts the loops.
    ''' </summary>
    Public Sub New(ByVal scrIndex As Integer)

        ' Window를 초기화합니다.
        InitializeComponent()

        ' 스크린 인텍스에 따른 스크린 객체 설정
        screenRect = New Rect(Forms.Screen.AllScreens(scrIndex).Bounds.X, Forms.Screen.AllScreens(scrIndex).Bounds.Y, Forms.Screen.AllScreens(scrIndex).Bounds.Width, Forms.Screen.AllScreens(scrIndex).Bounds.Height)

        ' 컨트럴 색상 설정
        Dim getValue As String = CStr(ReadRegKey("CU", "Software\ICanZoomit", "skeyTimerFontSize", True))
        ' A stored size outside 50 to 440 is ignored by SetFontInfo, so the XAML size stays in
        ' force.
        If getValue <> "" AndAlso IsNumeric(getValue) Then SetFontInfo(CDbl(getValue))

        getValue = CStr(ReadRegKey("CU", "Software\ICanZoomit", "skeyTimerColor", True))
        ' No stored colour gives red digits for both labels.
        If getValue = "" Then
            labRemain.Foreground = New SolidColorBrush(Colors.Red)
            labElapse.Foreground = New SolidColorBrush(Colors.Red)
        Else
            labRemain.Foreground = New SolidColorBrush(StringToMediaColor(getValue))
            labElapse.Foreground = New SolidColorBrush(StringToMediaColor(getValue))
        End If

        labRemain.FontFamily = New FontFamily(obj_Font.FontInfo.FontFamily.Name)
        If obj_Font.FontInfo.Italic Then labRemain.FontStyle = FontStyles.Italic
        If obj_Font.FontInfo.Bold Then labRemain.FontWeight = FontWeights.Bold

        labElapse.FontFamily = labRemain.FontFamily
        labElapse.FontStyle = labRemain.FontStyle
        labElapse.FontWeight = labRemain.FontWeight

        ' The stored time is in minutes; with none stored the timer runs 10 minutes (600 seconds).
        getValue = CStr(ReadRegKey("CU", "Software\ICanZoomit", "sTime", True))

        ' 전달 받은 타임 값
        If getValue = "" Then
            timerValue = 600
        Else
            Me.timerValue = CInt(getValue) * 60 ' 초단위로 변환
        End If

        ' 타임만료후 초과 실행 유무
        getValue = CStr(ReadRegKey("CU", "Software\ICanZoomit", "sTimerExp", True))
        ' Only an explicit "0" turns overrun display off; a missing value turns it on.
        If getValue = "0" Then
            IsExpairTime = False
        Else
            IsExpairTime = True
        End If

        ' 사운드 사용 유무 설정 및 파일명 설정
        If ReadRegKey("CU", "Software\ICanZoomit", "IsSound", True) <> "" Then SoundFile = CStr(ReadRegKey("CU", "Software\ICanZoomit", "SoundFile", True))

        ' 배경 투명도 사용 유무 설정
        getValue = CStr(ReadRegKey("CU", "Software\ICanZoomit", "bgOpacity", True))
        ' Opacity is stored as a percentage, so "60" becomes 0.6.
        If getValue <> "" And IsNumeric(getValue) Then rectBg.Opacity = CDbl(getValue) / 100

        ' 타임러의 위치 설정 정보는 Left Top 과 같이 가로와 세로의 위치 정보를 공백으로 구분해서 string 오브젝트로 반환 됩니다.
        getValue = CStr(ReadRegKey("CU", "Software\ICanZoomit", "timerPos", True))
        If getValue = "" Then getValue = "Center Center"

        ' The stored value holds a horizontal and a vertical word separated by a space, such as
        ' "Right Bottom"; words that match no case leave the XAML alignment unchanged.
        Dim s() As String = Split(getValue, " ")

        ' 첫번째 값을 리턴하여 타이머 출력위치를 설정합니다. (공백문자로 분리된 첫번째 요소))
        Select Case LCase(s(0))
            Case "left"
                timerArea.HorizontalAlignment = Windows.HorizontalAlignment.Left
            Case "center"
                timerArea.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Case "right"
                timerArea.HorizontalAlignment = Windows.HorizontalAlignment.Right
        End Select
        ' 두번째 값을 리턴하여 타이머 출력위치를 설정합니다. (공백문자로 분리된 두번째 요소))
        Select Case LCase(s(1))
            Case "top"
                timerArea.VerticalAlignment = VerticalAlignment.Top
            Case "center"
                timerArea.VerticalAlignment = VerticalAlignment.Center
            Case "bottom"
                timerArea.VerticalAlignment = VerticalAlignment.Bottom
        End Select

        ' 배경화면 사용 상태 및 이미지 파일 설정
        If ReadRegKey("CU", "Software\ICanZoomit", "IsBg", True) <> "" Then
            Dim str As String = CStr(ReadRegKey("CU", "Software\ICanZoomit", "BgFile", True))

            ' The image takes over the background only if its file exists; it inherits the
            ' rectangle's opacity, and the plain rectangle is collapsed.
            If str <> "" And FileIO.FileSystem.FileExists(str) Then
                bgImg.Source = New BitmapImage(New Uri(str))
                bgImg.Opacity = rectBg.Opacity
                rectBg.Visibility = Windows.Visibility.Collapsed

                ' 배경화면 사이즈 설정
                str = CStr(ReadRegKey("CU", "Software\ICanZoomit", "IsScale", True))
                ' A non-empty IsScale stretches the image to fill the window; otherwise it is
                ' drawn at its own size.
                If str <> "" Then
                    bgImg.Stretch = Stretch.Fill
                Else
                    bgImg.Stretch = Stretch.None
                End If
            End If
        End If
    End Sub

    Private Sub frmTimer_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' 부모 창 로드시
        ' 타이머 시간을 체크해서 값이 있으면 해당 값을 화면에 출력해 줌.
        If timerValue > 0 Then
            ' Shows the starting value at once, before the first timer tick; for 600 seconds min
            ' is 10 and sec is 0.
            Dim min As Integer = timerValue \ 60
            Dim sec As Integer = timerValue Mod 60
            labRemain.Content = min.ToString & ":" & StrLen(sec.ToString, 2)
        End If

        ' The custom cursor is set as the override, and the window cursor is None, so clearing the
        ' override later hides the pointer over the window.
        Mouse.OverrideCursor = CreateCursor()
        Me.Cursor = System.Windows.Input.Cursors.None

        ' Starts the countdown loop and the cursor-hide loop, both on background tasks.
        Call BeginTimer()
        Call MouseCursorCheck()
    End Sub

    Private Sub frmTimer_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        ' Defers keyboard handling until the window has been drawn once.
        is_My_Loaded = True
    End Sub

    Private Sub frmTimer_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' 타이머의 업데이트 종료
        IsStop = True
        PauseStatus(False)

        sndPlayer.Stop()
        sndPlayer.Dispose()
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Sets the same colour on both labels and stores it, so the next timer window opens with it.
    ''' </summary>
    Public Sub ChangeColor(ByVal c As System.Windows.Media.Color)

        ' 폰트 색상 변경
        labRemain.Foreground = New SolidColorBrush(c)
        labElapse.Foreground = New SolidColorBrush(c)

        WriteRegKey("CU", "Software\ICanZoomit", "skeyTimerColor", ColorToString(c), True)
    End Sub


    Public Sub playSound()

        ' 타이머 사운드 재생
        Try
            ' Restarts playback from the beginning if a sound is already playing. A missing file
            ' or a playback error is silently ignored.
            If FileIO.FileSystem.FileExists(SoundFile) Then
                sndPlayer.Stop()
                sndPlayer.SoundLocation = SoundFile
                sndPlayer.Play()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Draws a 30×30 pixel cursor of three concentric, mostly transparent circles: white with
    ''' radius 15, green with radius 10 and red with radius 3.75, all centred at (15, 15).
    ''' </summary>
    Private Function CreateCursor() As Cursor

        Dim visual As New DrawingVisual
        Dim w As Double = 30

        Using dc As DrawingContext = visual.RenderOpen()
            dc.DrawEllipse(New SolidColorBrush(Color.FromArgb(80, 255, 255, 255)), Nothing, New Point(w / 2, w / 2), w / 2, w / 2)
            dc.DrawEllipse(New SolidColorBrush(Color.FromArgb(80, 0, 255, 0)), Nothing, New Point(w / 2, w / 2), w / 3, w / 3)
            dc.DrawEllipse(New SolidColorBrush(Color.FromArgb(80, 255, 0, 0)), Nothing, New Point(w / 2, w / 2), w / 8, w / 8)
            dc.Close()
        End Using

        Dim bmp As New RenderTargetBitmap(CInt(w), CInt(w), 96, 96, PixelFormats.Pbgra32)
        bmp.Render(visual)

        Return MakeCursor(bmp, w)

    End Function

    ''' <summary>
    ''' Sizes below 50 or above 440 are ignored, so the Ctrl resize steps of 10 stop at the limits.
    ''' For 100, the elapse label gets size 70 and a top margin of 100 that places it under the
    ''' remaining time, and the area margin becomes 20. The size is then stored for the next run.
    ''' </summary>
    Private Sub SetFontInfo(ByVal fSize As Double)
        If fSize > 440 Or fSize < 50 Then Exit Sub

        Try
            labRemain.FontSize = fSize
            labElapse.FontSize = CInt(fSize * 0.7)

            labElapse.Margin = New Thickness(0, CInt(fSize), 0, 0)
            timerArea.Margin = New Thickness(fSize * 0.2)
            WriteRegKey("CU", "Software\ICanZoomit", "skeyTimerFontSize", fSize.ToString, True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' A right-click anywhere on the background rectangle or image closes the timer.
    ''' </summary>
    Private Sub Bg_PreviewMouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles rectBg.PreviewMouseRightButtonUp, bgImg.PreviewMouseRightButtonUp
        ' 바탕화면의 마우스 RB_UP 이벤트 처리
        e.Handled = True
        Me.Close()
    End Sub

    Private Sub frmTimer_PreviewMouseMove(sender As Object, e As MouseEventArgs) Handles Me.PreviewMouseMove
        ' Each move restarts the hide countdown and recreates the cursor only if MouseCursorCheck
        ' had hidden it.
        IsMouseCursorShowTime = 0
        If IsMouseCursorShow = False Then
            Try
                Mouse.OverrideCursor = Nothing
                Mouse.OverrideCursor = CreateCursor()
                IsMouseCursorShow = True
            Catch ex As Exception

            End Try
        End If

    End Sub

    Private Sub frmTimer_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        ' Ctrl plus wheel resizes the digits in steps of 10 instead of changing the time.
        If (Keyboard.IsKeyDown(Key.LeftCtrl)) Then
            If e.Delta < 0 Then
                SetFontInfo(labRemain.FontSize - 10)
            Else
                SetFontInfo(labRemain.FontSize + 10)
            End If

            Exit Sub
        End If

        If Keyboard.IsKeyDown(Key.LeftShift) OrElse Keyboard.IsKeyDown(Key.LeftAlt) Then
            Exit Sub
        End If
        ' 마우스 WHEEL UP / DOWN 이벤트 처리
        If e.Delta < 0 Then
            AddMinute -= 1
        Else
            AddMinute += 1
        End If
    End Sub

    Private Sub frmTimer_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If Me.is_My_Loaded = False Then Exit Sub

        ' The key whose converted form equals the "Timer" entry of FncKeyTable closes the window,
        ' ahead of all other handling.
        If inputKeyToShotKey(e.Key.ToString) = FncKeyTable("Timer") Then
            Me.Close()
            Exit Sub
        End If

        Dim IsWin As Boolean
        Dim bIsCtrl As Boolean
        Dim cKey As String = ""
        Dim bHotKey As Boolean = False

        ' 단축키 확인
        If HotKey.GetPressKeysToShotkeys(IsWin, bIsCtrl, cKey) = True Then
            ' Colour letters apply only without Win or Ctrl; any other combination falls through
            ' to the key handling below.
            If IsWin = False AndAlso bIsCtrl = False Then
                Select Case cKey
                    Case "W"
                        ChangeColor(Colors.White)
                        bHotKey = True
                    Case "K"
                        ChangeColor(Colors.Black)
                        bHotKey = True
                    Case "R"
                        ChangeColor(Colors.Red)
                        bHotKey = True
                    Case "G"
                        ChangeColor(Colors.Green)
                        bHotKey = True
                    Case "B"
                        ChangeColor(Colors.Blue)
                        bHotKey = True
                    Case "O"
                        ChangeColor(Colors.Orange)
                        bHotKey = True
                    Case "Y"
                        ChangeColor(Colors.Yellow)
                        bHotKey = True
                    Case "L"
                        ChangeColor(Colors.Lime)
                        bHotKey = True
                End Select
            End If
        End If

        ' 단축키 적용된것이 없으면 원래 처리하던 내용 실행
        If bHotKey = False Then
            ' Ctrl+Up and Ctrl+Down resize the digits, and any other key pressed with Ctrl does
            ' nothing.
            If (Keyboard.IsKeyDown(Key.LeftCtrl)) Then
                If e.Key = Key.Up Then
                    SetFontInfo(labRemain.FontSize + 10)
                ElseIf e.Key = Key.Down Then
                    SetFontInfo(labRemain.FontSize - 10)
                End If

                Exit Sub
            End If

            ' 마우스 쉬프트 Alt 키가 눌린 경우 처ㅣ 종료
            If Keyboard.IsKeyDown(Key.LeftShift) OrElse Keyboard.IsKeyDown(Key.LeftAlt) Then Exit Sub

            ' Right and Left move the time by one ten-second step, which DisplayTime also snaps to
            ' a multiple of ten seconds.
            If e.Key = Key.Escape Then
                ' ESC : 창 닫기
                Me.Close()

            ElseIf e.Key = Key.Up Then
                ' Up : 1분 증기
                AddMinute += 1

            ElseIf e.Key = Key.Down Then
                ' Down : 1분 감소
                AddMinute -= 1

            ElseIf e.Key = Key.Right Then
                ' Right : 10초 증기
                AddSecound += 1

            ElseIf e.Key = Key.Left Then
                ' Left : 10초 감소
                AddSecound -= 1

            ElseIf e.Key = Key.Space Then
                ' Space : 타이머 멈춤
                If _IsPause Then PauseStatus(False) Else PauseStatus(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every 100 ms the loop counts a tick while the cursor is shown. After 10 ticks, about one
    ''' second without mouse movement, it clears the override on the UI thread, leaving the window's
    ''' None cursor. Invoke is synchronous, so the flag is False before the next check.
    ''' </summary>
    Private Sub MouseCursorCheck()

        Task.Factory.StartNew(Sub()

                                  Do While IsStop = False
                                      If IsMouseCursorShow Then
                                          IsMouseCursorShowTime += 1

                                          ' 마우스를 움직이면 커서는 10초후 사라진다.
                                          If IsMouseCursorShowTime >= 10 Then
                                              Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                                                              Try
                                                                                                                                  Mouse.OverrideCursor = Nothing
                                                                                                                                  IsMouseCursorShow = False
                                                                                                                              Catch ex As Exception
                                                                                                                              End Try
                                                                                                                          End Sub))
                                          End If
                                      End If

                                      System.Threading.Thread.Sleep(100)
                                  Loop
                              End Sub)

    End Sub

    ''' <summary>
    ''' Every assignment redraws through DisplayTime and clears beforeTick, so the timer loop
    ''' measures afresh from this change.
    ''' </summary>
    Private Property AddMinute() As Integer
        ' 1분 단위 타이머 증감 프로퍼티
        Get
            Return _AddMinute
        End Get
        Set(value As Integer)
            _AddMinute = value
            DisplayTime()
            beforeTick = 0
        End Set
    End Property

    ''' <summary>
    ''' Counts ten-second steps, not seconds; DisplayTime multiplies them by 10.
    ''' </summary>
    Private Property AddSecound() As Integer
        ' 1초 단위 타이머 증감 프로퍼티
        Get
            Return _AddSecound
        End Get
        Set(value As Integer)
            _AddSecound = value
            DisplayTime()
            beforeTick = 0
        End Set
    End Property

    ''' <summary>
    ''' Pausing clears beforeTick so the paused time is not subtracted on resume. It then starts a
    ''' task that toggles the timer's opacity between 1 and 0.5 every 10 ticks of 100 ms, about once
    ''' a second, while _IsPause stays True. When the loop ends it restores full opacity.
    ''' </summary>
    Private Sub PauseStatus(ByVal isPause As Boolean)
        ' 타이머 멈춤/시작 설정 프로시져

        _IsPause = isPause  ' 스레드에 pause 여부를 알리기 위해 

        If isPause Then
            beforeTick = 0

            ' 타이머 라벨 깜빡깜빡
            Task.Factory.StartNew(Sub()
                                      Dim blinkTicks As Integer = 0

                                      Do While (_IsPause)
                                          blinkTicks += 1

                                          If (blinkTicks Mod 10 = 0) Then
                                              Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(
                                                                                    Sub()
                                                                                        Try
                                                                                            If timerArea.Opacity = 1 Then
                                                                                                timerArea.Opacity = 0.5
                                                                                            Else
                                                                                                timerArea.Opacity = 1
                                                                                            End If
                                                                                        Catch ex As Exception

                                                                                        End Try

                                                                                        blinkTicks = 0
                                                                                    End Sub))
                                          End If
                                          System.Threading.Thread.Sleep(100)
                                      Loop

                                      Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal,
                                             New Action(Sub()
                                                            Try
                                                                timerArea.Opacity = 1
                                                            Catch ex As Exception

                                                            End Try
                                                        End Sub))
                                  End Sub)
        Else
            ' On resume, full opacity is also restored at once rather than waiting for the blink
            ' task to notice.
            timerArea.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' Runs on a background task, polling every 100 ms until IsStop is set. Each pass subtracts the
    ''' milliseconds since the previous pass from elapseTime, so the countdown follows real time
    ''' rather than the number of loop passes.
    ''' </summary>
    Private Sub BeginTimer()
        ' 타이머 쓰레드 ts초로 1초마다 시간을 체크 해서 남은 시간과 경과 시간을 화면에 출력해 준다.
        Dim tsLap As Integer

        elapseTime = timerValue * 1000
        IsStop = False

        Task.Factory.StartNew(Sub()
                                  Do While IsStop = False
                                      If _IsPause = False Then
                                          ' After a start, resume or adjustment, the loop waits at
                                          ' least 500 ms, restarting the wait if beforeTick is
                                          ' cleared again. It then resets beforeTick, so the time
                                          ' spent waiting is not subtracted from elapseTime.
                                          If beforeTick = 0 Then
                                              beforeTick = Environment.TickCount

                                              ' 정지후 시작하면 가장 가까운 0.5배수 초 단위로 맞춤
                                              Do While Not (Math.Abs(Environment.TickCount - beforeTick) >= 500 Or IsStop)
                                                  System.Threading.Thread.Sleep(100)
                                                  If beforeTick = 0 Then beforeTick = Environment.TickCount
                                              Loop

                                              beforeTick = Environment.TickCount
                                          End If

                                          ' For a pass 100 ms after the last, tsLap is about 100,
                                          ' and 60000 ms left become about 59900.
                                          tsLap = Environment.TickCount - beforeTick
                                          elapseTime -= tsLap
                                          beforeTick = Environment.TickCount

                                          DisplayTime()
                                      End If
                                      System.Threading.Thread.Sleep(100)
                                  Loop
                              End Sub)
    End Sub

    ''' <summary>
    ''' Called both from the timer task and, through the adjustment setters, from the UI thread.
    ''' Setting AddMinute or AddSecound back to 0 inside it goes through the setter, which runs a
    ''' nested DisplayTime with no pending adjustment and clears beforeTick.
    ''' </summary>
    Private Sub DisplayTime()

        ' 초단위 시간을 분:초 로 포맷
        ' 남은 시간을 표시
        ' 지난 시간을 표시
        Dim minElapse As Integer = 0
        Dim secElapse As Integer = 0
        Dim isNeg = False

        Dim lastRemain As String
        Dim lastElapse As String = ""
        Dim lastDisplay As String = ""

        ' Both parts round the seconds before splitting them. 125400 ms gives 125 seconds, shown
        ' as 2 and 5; 599700 ms rounds to 600 seconds and is shown as 10:00.
        minElapse = elapseTime / 1000 \ 60
        secElapse = CInt(elapseTime / 1000) Mod 60

        ' A minute step drops the seconds and clamps at zero. For 3:27 with AddMinute 1 the result
        ' is 4:00 (240000 ms); with -5 the result is 0:00.
        If AddMinute <> 0 Then
            minElapse += AddMinute
            secElapse = 0
            If minElapse < 0 Then minElapse = 0
            elapseTime = minElapse * 60000
            AddMinute = 0
            isNeg = False
        End If

        If AddSecound <> 0 Then
            ' Seconds snap to the current ten-second step before moving. 37 with +1 gives 40, and
            ' 55 with +1 gives 60, which carries to the next minute at :00. 5 with -1 gives -10,
            ' which borrows a minute and shows :50. At 0:05 the borrow makes the minutes negative,
            ' so the time clamps to 0:00.
            secElapse = (secElapse \ 10 + AddSecound) * 10
            If secElapse >= 60 Then
                minElapse += 1
                secElapse = 0
            ElseIf secElapse < 0 Then
                minElapse -= 1
                secElapse = 50
            End If

            If minElapse < 0 Then
                minElapse = 0
                secElapse = 0
            End If
            elapseTime = (minElapse * 60 + secElapse) * 1000
            AddSecound = 0
            isNeg = False
        End If

        ' Only reachable without an adjustment, since both adjustment branches leave elapseTime at
        ' zero or more. For -65000 ms the parts are -1 and -5 (integer division and Mod both
        ' truncate toward zero), so the overrun reads 1 and 5.
        If elapseTime < 0 Then
            isNeg = True
            minElapse = Math.Abs(minElapse)
            secElapse = Math.Abs(secElapse)
        End If

        If isNeg Then
            lastRemain = "0:00"
            If IsExpairTime Then
                lastElapse = "(-" + minElapse.ToString + ":" + StrLen(secElapse.ToString, 2) + ")"
            Else
                lastElapse = ""
            End If
        Else
            lastRemain = minElapse.ToString + ":" + StrLen(secElapse.ToString, 2)
            lastElapse = ""
        End If


        ' ## 타이머 사운드 출력 
        ' 이전 출력 시간과 현재 출력 시간 같지 않으면 출력해 준다. 이렇게 하지 않으면 사운드가 여러번 출력됨.
        If beforeRemain = "0:01" And lastRemain = "0:00" Then playSound()
        beforeRemain = lastRemain

        ' ## 타이머 화면 출력 
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal,
                                             New Action(Sub()
                                                            ' 남은시간과 지난 시간이 변경되었으면 화면 출력 (아니면 느려서 깜빡거림)
                                                            Try
                                                                If lastDisplay <> lastRemain & "," & lastElapse Then
                                                                    labRemain.Content = lastRemain
                                                                    ' The overrun label is visible only while there is
                                                                    ' overrun text, which needs a negative time and
                                                                    ' IsExpairTime.
                                                                    If lastElapse <> "" Then
                                                                        labElapse.Content = lastElapse
                                                                        If labElapse.Visibility = Windows.Visibility.Collapsed Then labElapse.Visibility = Windows.Visibility.Visible
                                                                    Else
                                                                        If labElapse.Visibility = Windows.Visibility.Visible Then labElapse.Visibility = Windows.Visibility.Collapsed
                                                                    End If

                                                                    lastDisplay = lastRemain & "," & lastElapse
                                                                End If
                                                            Catch ex As Exception

                                                            End Try
                                                        End Sub))

    End Sub

End Class
