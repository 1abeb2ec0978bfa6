' A floating vertical toolbar window that builds groups of toolbarGroupButton controls, stacks
' them from the top down, and routes their clicks to the drawing form, the main window or its own
' layout. On load, ButtonSetting and AddButton fill GroupHash and record the widest group. That
' width then sets the window width and the side margins chosen by CheckToolbarAlign. StartMode and
' StopMode switch which buttons show and restack the groups, while _SelectMode and the imgCheck
' marker track the current tool. Position and target monitor are saved to the registry on close,
' which only goes ahead after MyExit sets IsFormClosing.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Input
Public Class toolBar
  ''' <summary>
  ''' Largest GroupButtonWidth among the groups added by AddButton; it starts at 0 and only grows.
  ''' </summary>
  Private MaxWidthButtonGroup As Double = 0
  ''' <summary>
  ''' Maps group name to its toolbarGroupButton; AddButton uses Hashtable.Add, so adding the same
  ''' group name twice throws.
  ''' </summary>
  Private GroupHash As New Hashtable
  ''' <summary>
  ''' Set by CheckToolbarAlign: Left while the toolbar sits in the right half of its screen, Right
  ''' while it sits in the left half; showCheckImage reads it.
  ''' </summary>
  Private ExtendDirection As System.Windows.Forms.HorizontalAlignment
  Private _SelectMode As String = ""
  ''' <summary>
  ''' The Closing handler cancels every close until MyExit sets this to True.
  ''' </summary>
  Private IsFormClosing As Boolean = False
  Public Sub New()
    MyBase.New()

    ' 此為設計工具所需的呼叫。
    Me.InitializeComponent()

  End Sub
  ''' <summary>
  ''' ButtonSetting must run before the width is set, because the width depends on
  ''' MaxWidthButtonGroup, which AddButton fills.
  ''' </summary>
  Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    grdButtonInfo.Visibility = Windows.Visibility.Hidden
    imgCheck.Visibility = Windows.Visibility.Hidden

    ButtonSetting()
    ' For example, a widest group of 120 gives 240 - 38.039 = 201.961.
    Me.Width = ((MaxWidthButtonGroup * 2) - 38.039)

    '修正toolbar位置
    Dim ToolbarPos As String = ReadRegKey("CU", "Software\ICanZoomit", "toolbarPos", True)
    ' The value is the "left,top" pair written by the Closing handler; an empty value leaves the
    ' default position.
    If ToolbarPos <> "" Then
      Try
        Dim ToolbarPosArr As String() = Split(ToolbarPos, ",")
        ' Turns the saved left edge into the toolbar's horizontal centre, so the screen test uses
        ' the same top-centre point as CheckToolbarAlign. For example, "100,50" with ActualWidth
        ' 200 tests (200, 50) and then sets Left back to 100.
        ToolbarPosArr(0) = CDbl(ToolbarPosArr(0)) + (Me.ActualWidth / 2)
        ' The saved position is applied only if some screen in ScreenRectInfo contains it;
        ' otherwise the window keeps its default placement.
        For i As Integer = 0 To UBound(ScreenRectInfo)
          If (ScreenRectInfo(i).Contains(New Point(CDbl(ToolbarPosArr(0)), CDbl(ToolbarPosArr(1))))) Then
            Me.Left = CDbl(ToolbarPosArr(0)) - (Me.ActualWidth / 2)
            Me.Top = CDbl(ToolbarPosArr(1))
            Exit For
          End If
        Next

      Catch ex As Exception

      End Try
    End If

    Me.Visibility = Windows.Visibility.Visible
    ' Passing True forces the alignment layout to be applied whatever the current alignment is.
    ExtendDirection = CheckToolbarAlign(True)

  End Sub
  Private Sub toolBar_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
    ' Outside hover mode, losing activation collapses every group.
    If toolbar_IsHoverMode = False Then
      For Each GroupButtonInfo As DictionaryEntry In GroupHash
        CType(GroupButtonInfo.Value, toolbarGroupButton).Contraction()
      Next
    End If
  End Sub
  Private Sub toolBar_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    ' Runs after the first render, so the ActualHeight values that StopMode stacks with have been
    ' measured.
    StopMode()
    ' The monitor number on the start button is shown only with more than one screen and in hover
    ' mode.
    If ScreenRectInfo.Length = 1 OrElse toolbar_IsHoverMode = False Then
      start.IsShowMonitorIndex = False
      Exit Sub
    End If

    Dim ScreenIndex As Integer = 0

    ' A missing or non-numeric stored monitor leaves index 0.
    If IsNumeric(ReadRegKey("CU", "Software\ICanZoomit", "toolbarTargetMonitor", True)) = True Then
      ScreenIndex = CInt(ReadRegKey("CU", "Software\ICanZoomit", "toolbarTargetMonitor", True))

      If ScreenIndex > ScreenRectInfo.Length Then
        ScreenIndex = 0
      End If
    End If

    start.MonitorIndex = ScreenIndex
    start.IsShowMonitorIndex = True

  End Sub
  Private Sub toolBar_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
    If IsFormClosing = False Then
      ' Closing from outside MyExit is cancelled, so the window stays open.
      e.Cancel = True
    Else
      ' Coordinates are stored as integers in the form read back by Window_Loaded.
      WriteRegKey("CU", "Software\ICanZoomit", "toolbarPos", CInt(Me.Left).ToString & "," & CInt(Me.Top).ToString, True)
      WriteRegKey("CU", "Software\ICanZoomit", "toolbarTargetMonitor", start.MonitorIndex, True)
    End If
  End Sub
  Public Sub MyExit()
    IsFormClosing = True
    Me.Close()
  End Sub

  ''' <summary>
  ''' Stacks every group below topIcon with a running offset. For example, topIcon 40 and groups of
  ''' 30 and 50 give top margins 40 and 70 and a window height of 120.
  ''' </summary>
  Public Sub StartMode()
    Dim ButtonHeight As Double = topIcon.ActualHeight

    pause.Visibility = Windows.Visibility.Visible
    start.Visibility = Windows.Visibility.Collapsed
    monitor.Visibility = Windows.Visibility.Collapsed
    ' Hidden keeps these buttons' layout space, while Collapsed buttons take none.
    timer.Visibility = Windows.Visibility.Hidden
    setup.Visibility = Windows.Visibility.Hidden

    copyclipboard.Visibility = Windows.Visibility.Visible
    save.Visibility = Windows.Visibility.Visible

    Dim Button As toolbarGroupButton
    For i As Integer = 0 To grdButtonArea.Children.Count - 1
      Button = CType(grdButtonArea.Children.Item(i), toolbarGroupButton)

      ' Restores the groups that StopMode hid.
      If Button.Visibility = Windows.Visibility.Hidden Then
        Button.Visibility = Windows.Visibility.Visible
      End If

      Button.Margin = New Thickness(0, ButtonHeight, 0, 0)
      ButtonHeight += Button.ActualHeight
    Next

    Me.Height = ButtonHeight
    grdTopArea.Height = Me.Height
  End Sub
  ''' <summary>
  ''' Groups with IsStartOnlyShow are hidden and skipped by the running offset, so the remaining
  ''' groups close up. ButtonSetting passes True as the last AddButton argument for every group
  ''' except start and showMenu.
  ''' </summary>
  Public Sub StopMode()
    Dim ButtonHeight As Double = topIcon.ActualHeight

    start.Visibility = Windows.Visibility.Visible

    ' The monitor selector appears only when there is more than one screen.
    If ScreenRectInfo.Length > 1 Then
      monitor.Visibility = Windows.Visibility.Visible
    End If

    pause.Visibility = Windows.Visibility.Hidden

    timer.Visibility = Windows.Visibility.Visible
    setup.Visibility = Windows.Visibility.Visible

    copyclipboard.Visibility = Windows.Visibility.Collapsed
    save.Visibility = Windows.Visibility.Collapsed
    imgCheck.Visibility = Windows.Visibility.Hidden

    Dim Button As toolbarGroupButton
    For i As Integer = 0 To grdButtonArea.Children.Count - 1
      Button = CType(grdButtonArea.Children.Item(i), toolbarGroupButton)

      If Button.IsStartOnlyShow = True Then
        Button.Visibility = Windows.Visibility.Hidden
      Else
        Button.Margin = New Thickness(0, ButtonHeight, 0, 0)
        ButtonHeight += Button.ActualHeight
      End If
    Next

    Me.Height = ButtonHeight
    grdTopArea.Height = Me.Height
  End Sub
  ''' <summary>
  ''' Mode strings do not always match button names: button line_ArrowDot gives "line_Arrow_Dot",
  ''' and circle_dot gives "circle_Dot".
  ''' </summary>
  Public Property SelectMode As String
    Get
      Return _SelectMode
    End Get
    Set(value As String)
      _SelectMode = value
    End Set
  End Property
  Public Property ChangePenThickness As Double
    Get
      Return penThick_Slide.GetSlideValue
    End Get
    Set(value As Double)
      penThick_Slide.SetSlideValue(value)
    End Set
  End Property
  ''' <summary>
  ''' Reads the penmarker group's first button name; SelectedButton and button_Click reorder that
  ''' group with MoveFirst when pen or marker is chosen.
  ''' </summary>
  Public Function GetPenType() As String
    Return CType(GroupHash.Item("penmarker"), toolbarGroupButton).GetFirstButtonName
  End Function
  Public Property SelectedPenColor As System.Windows.Media.Color
    Get
      Return penColor.SelectedColor
    End Get
    Set(value As System.Windows.Media.Color)
      penColor.SelectedColor = value
    End Set
  End Property
  ''' <summary>
  ''' Acts only with several screens. In hover mode a stored recentScreenIndex of "1" gives
  ''' MonitorIndex 2, and an empty value gives 0; outside hover mode the index is reset to 0 and
  ''' hidden.
  ''' </summary>
  Public Sub ChangeSetting()
    If ScreenRectInfo.Length > 1 Then
      If toolbar_IsHoverMode = True Then
        Dim MonitorIndex As Integer
        If ReadRegKey("CU", "Software\ICanZoomit", "recentScreenIndex", True) = "" Then
          MonitorIndex = 0
        Else
          MonitorIndex = CInt(ReadRegKey("CU", "Software\ICanZoomit", "recentScreenIndex", True)) + 1
        End If

        start.MonitorIndex = MonitorIndex
        start.IsShowMonitorIndex = True
      Else
        start.MonitorIndex = 0
        start.IsShowMonitorIndex = False
      End If
    End If
  End Sub
  Private Sub topIcon_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles topIcon.MouseDown
    If (e.LeftButton = MouseButtonState.Pressed) Then
      ' DragMove returns when the mouse button is released, so the alignment check below sees the
      ' final position.
      Me.DragMove()
      ' False means the layout is rebuilt only if the toolbar has crossed into the other half of
      ' its screen.
      ExtendDirection = CheckToolbarAlign(False)
      If _DrawForm IsNot Nothing Then
        _DrawForm.Activate()
        _DrawForm.Focus()
      End If
    End If
  End Sub
  Private Sub topIcon_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles topIcon.MouseUp
    If _DrawForm IsNot Nothing Then
      _DrawForm.Activate()
      _DrawForm.Focus()
    End If
  End Sub
  ''' <summary>
  ''' Updates only the toolbar's own state (group order, check mark, _SelectMode) and never calls
  ''' _DrawForm. A non-zero isDot picks the dotted variant, and calls are ignored while
  ''' toolbar_IsUseable is False.
  ''' </summary>
  Public Sub SelectedButton(ByVal buttonName As String, Optional ByVal isDot As Integer = 0)
    If toolbar_IsUseable = False Then Exit Sub
    Select Case buttonName
      Case "line"
        If isDot <> 0 Then
          CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line_Dot)
          _SelectMode = "line_Dot"
        Else
          CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line)
          _SelectMode = "line"
        End If
        showCheckImage("freeLine")
      Case "line_Arrow"
        If isDot <> 0 Then
          CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line_ArrowDot)
          _SelectMode = "line_Arrow_Dot"
        Else
          CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line_Arrow)
          _SelectMode = "line_Arrow"
        End If
        showCheckImage("freeLine")
      Case "rect"
        If isDot <> 0 Then
          CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(rect_Dot)
          _SelectMode = "rect_Dot"
        Else
          CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(rect)
          _SelectMode = "rect"
        End If
        showCheckImage("rect")
      Case "circle"
        If isDot <> 0 Then
          CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(circle_dot)
          _SelectMode = "circle_Dot"
        Else
          CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(circle)
          _SelectMode = "circle"
        End If
        showCheckImage("rect")
      ' Pen and marker both switch to freehand mode and bring the freeLine button to the front of
      ' its group.
      Case "pen"
        CType(GroupHash.Item("penmarker"), toolbarGroupButton).MoveFirst(pen)
        CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(freeLine)
        showCheckImage("freeLine")
        _SelectMode = "freeLine"
      Case "marker"
        CType(GroupHash.Item("penmarker"), toolbarGroupButton).MoveFirst(marker)
        CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(freeLine)
        showCheckImage("freeLine")
        _SelectMode = "freeLine"
      Case "lasso"
        showCheckImage("lasso")
        _SelectMode = "lasso"
      Case "eraser"
        showCheckImage("eraser")
        _SelectMode = "eraser"
      Case "textBox"
        showCheckImage("textBox")
        _SelectMode = "textBox"
      Case "moving"
        ' Moving mode puts the check mark on the magnifier group.
        showCheckImage("mgnf")
        _SelectMode = "moving"
      Case "start"

      Case "pause"

      Case "highLight_Begin"
        ' The toolbar is collapsed for the whole highlight and shown again by highLight_Stop.
        Me.Visibility = Windows.Visibility.Collapsed
      Case "highLight_Stop"
        Me.Visibility = Windows.Visibility.Visible
    End Select
  End Sub
  ''' <summary>
  ''' An attribute takes priority: a colour goes to ChangeColor, and a monitor index starts the
  ''' canvas. Only otherwise is the click dispatched on the late-bound sender.Name.
  ''' </summary>
  Public Sub button_Click(sender As Object, Attr As ToolbarButtonClickAttr)
    If toolbar_IsUseable = False Then Exit Sub

    If Attr IsNot Nothing AndAlso Attr.AttrType = "color" Then
      _DrawForm.ChangeColor(Attr.AttrColor)
      Exit Sub
    ElseIf Attr IsNot Nothing AndAlso Attr.AttrType = "monitorIndex" Then
      BeginCanvasMode(Attr.AttrObject)
      Exit Sub
    End If

    ' Captured before any MoveFirst below, so shape buttons pass the pen or marker choice that was
    ' in force to ChangeWritingMode.
    Dim BeforeActionName As String = CType(GroupHash.Item("penmarker"), toolbarGroupButton).GetFirstButtonName
    Dim ButtonName As Object = sender.Name
    Select Case ButtonName
      Case "freeLine"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(freeLine)
        showCheckImage("freeLine")
        _SelectMode = "freeLine"
      Case "line"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line)
        showCheckImage("freeLine")
        _SelectMode = "line"
      Case "line_Dot"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line_Dot)
        showCheckImage("freeLine")
        _SelectMode = "line_Dot"
      Case "line_Arrow"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line_Arrow)
        showCheckImage("freeLine")
        _SelectMode = "line_Arrow"
      Case "line_ArrowDot"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("freeLine"), toolbarGroupButton).MoveFirst(line_ArrowDot)
        showCheckImage("freeLine")
        _SelectMode = "line_Arrow_Dot"
      Case "rect"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(rect)
        showCheckImage("rect")
        _SelectMode = "rect"
      Case "rect_Dot"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(rect_Dot)
        showCheckImage("rect")
        _SelectMode = "rect_Dot"
      Case "circle"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(circle)
        showCheckImage("rect")
        _SelectMode = "circle"
      Case "circle_dot"
        _DrawForm.ChangeWritingMode(BeforeActionName)
        CType(GroupHash.Item("rect"), toolbarGroupButton).MoveFirst(circle_dot)
        showCheckImage("rect")
        _SelectMode = "circle_Dot"
      Case "pen"
        _DrawForm.IsMakerMode = False
      Case "marker"
        _DrawForm.IsMakerMode = True
      ' Picking the colour group's button does nothing here; colours arrive through the "color"
      ' attribute path.
      Case "penColor"
      Case "lasso"
        ' These tools are forwarded as single-letter key codes to ShotKeyProcess; blackboard alone
        ' passes True as the second argument.
        _DrawForm.ShotKeyProcess(False, False, "S")

      Case "eraser"
        _DrawForm.ShotKeyProcess(False, False, "D")

      Case "deleteAll"
        _DrawForm.ShotKeyProcess(False, False, "E")

      Case "textBox"
        _DrawForm.ShotKeyProcess(False, False, "T")

      Case "blackboard"
        _DrawForm.ShotKeyProcess(False, True, "K")

      Case "setFont"
        _DrawForm.Activate()
        _DrawForm.Focus()
        ' The font is applied only when the dialog returns True and the first selected canvas
        ' element is a TextBox with keyboard focus; its current foreground colour is kept.
        If obj_Font.showFontDialogBox = True Then
          With _DrawForm
            If .txtCanvas.GetSelectedElements.Count > 0 AndAlso .txtCanvas.GetSelectedElements.Item(0).GetType().Name = "TextBox" Then
              Dim targetText As System.Windows.Controls.TextBox = CType(.txtCanvas.GetSelectedElements.Item(0), System.Windows.Controls.TextBox)
              If targetText.IsKeyboardFocused = True Then
                Set_FontAttr(targetText, CType(targetText.Foreground, System.Windows.Media.SolidColorBrush).Color)
              End If
            End If
          End With

        End If
      Case "mgnf"
        ' Resets zoom to 1. The up and down buttons step by 0.2, for example 1 to 1.2 to 1.4, and
        ' enter moving mode first unless it is already selected.
        _DrawForm.Magnification = 1
      Case "mgnf_Up"
        If _SelectMode <> "moving" Then _DrawForm.MovingModeStart()
        _DrawForm.Magnification += 0.2
      Case "mgnf_Down"
        If _SelectMode <> "moving" Then _DrawForm.MovingModeStart()
        _DrawForm.Magnification -= 0.2
      Case "unDo"
        _DrawForm.Undo(_DrawForm, Nothing)
      Case "reDo"
        _DrawForm.Redo(_DrawForm, Nothing)
      Case "getrecent"
        _DrawForm.GetRecentWrite()
      Case "start"
        BeginCanvasMode(start.MonitorIndex)
      Case "pause"
        If _DrawForm IsNot Nothing Then
          _DrawForm.MyExit()
        End If
      Case "minToolbar"
        Me.WindowState = Windows.WindowState.Minimized
      Case "copyclipboard"
        If _DrawForm IsNot Nothing Then
          _DrawForm.ScreenCapture(False)
        End If
      Case "save"
        If _DrawForm IsNot Nothing Then
          _DrawForm.ScreenCapture(True)
        End If
      Case "timer"
        ' Timer and setup are refused with message m98 while any zoom, draw or timer form exists,
        ' the same guard as in BeginCanvasMode.
        If _ZoomForm IsNot Nothing OrElse _DrawForm IsNot Nothing OrElse _TimerForm IsNot Nothing Then
          MtrMsg(Localization.res.m98)
        Else
          _mainWin.StartTimer()
        End If

      Case "setup"
        If _ZoomForm IsNot Nothing OrElse _DrawForm IsNot Nothing OrElse _TimerForm IsNot Nothing Then
          MtrMsg(Localization.res.m98)
        Else
          _mainWin.contextMenu_ShotKey(Nothing, Nothing)
        End If

    End Select

  End Sub
  ''' <summary>
  ''' Places the check mark next to the named group, converted to window coordinates. With Right it
  ''' sits 23 from the group's left edge; otherwise it sits 15 in from the right edge, so a 60-wide
  ''' group puts it at x 45.
  ''' </summary>
  Public Sub showCheckImage(ByVal selectName As String)
    Dim TargetPoint As Point
    If ExtendDirection = System.Windows.Forms.HorizontalAlignment.Right Then
      TargetPoint = CType(GroupHash.Item(selectName), toolbarGroupButton).TranslatePoint(New Point(23, 0), Me)
      imgCheck.Margin = New Thickness(TargetPoint.X, TargetPoint.Y, 0, 0)
    Else
      TargetPoint = CType(GroupHash.Item(selectName), toolbarGroupButton).TranslatePoint(New Point(CType(GroupHash.Item(selectName), toolbarGroupButton).ActualWidth - 15, 0), Me)
      imgCheck.Margin = New Thickness(TargetPoint.X, TargetPoint.Y, 0, 0)
    End If

    imgCheck.Visibility = Windows.Visibility.Visible
  End Sub
  Private Sub Pen_ChangeSlider(sender As Object, Value As Double)
    If _DrawForm IsNot Nothing Then
      _DrawForm.ChangePenWidth(Me, Value)
    End If
  End Sub
  ''' <summary>
  ''' The live slider change only updates the width; on completion focus also goes back to the
  ''' drawing form.
  ''' </summary>
  Private Sub Pen_ChangeSliderCompleted(sender As Object, Value As Double)
    If _DrawForm IsNot Nothing Then
      _DrawForm.ChangePenWidth(Me, Value)
      _DrawForm.Activate()
      _DrawForm.Focus()
    End If
  End Sub
  ''' <summary>
  ''' Keeps only one group open: when a group extends, every other group contracts. The start
  ''' group's own extension is ignored.
  ''' </summary>
  Private Sub ButtonGroup_ChangeExtendStatus(ByVal sender As Object, ByVal IsExtend As Boolean)
    If sender.Name = "start" Then Exit Sub

    If IsExtend = True Then
      For Each GroupButtonInfo As DictionaryEntry In GroupHash
        ' Is and = have equal precedence and evaluate left to right, so this reads (sender Is
        ' Value) = False, meaning "not the sender".
        If sender Is GroupButtonInfo.Value = False Then
          CType(GroupButtonInfo.Value, toolbarGroupButton).Contraction()
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' The order of the AddButton calls is the top-to-bottom order, since each group is placed below
  ''' the one before it.
  ''' </summary>
  Private Sub ButtonSetting()
    grdButtonInfo.Children.Clear()

    AddButton("freeLine", {freeLine, line, line_Dot, line_Arrow, line_ArrowDot}, True, True)
    AddButton("rect", {rect, rect_Dot, circle, circle_dot}, True, True)
    AddButton("penmarker", {pen, marker}, True, True)
    AddButton("color", {penColor, penColorTable}, False, True)
    AddButton("lasso", {lasso}, False, True)
    AddButton("eraser", {eraser, deleteAll}, False, True)
    AddButton("textBox", {textBox, setFont}, False, True)
    AddButton("blackboard", {blackboard}, False, True)
    AddButton("penThick", {penThick, penThick_Slide}, False, True)
    AddButton("mgnf", {mgnf, mgnf_Up, mgnf_Down}, False, True)
    AddButton("unDo", {unDo, reDo, getrecent}, False, True)
    ' With a single screen there is no monitor selector; otherwise it gets the screen count, and
    ' the tooltip depends on hover mode.
    If ScreenRectInfo.Length = 1 Then
      AddButton("start", {start, pause}, False, False)
    Else
      monitor.SetMonitorCount = ScreenRectInfo.Length
      AddButton("start", {start, monitor, pause}, False, False)
      If toolbar_IsHoverMode = False Then
        start.ToolTip = Localization.res.m128_2
      Else
        start.ToolTip = Localization.res.m128
      End If
    End If
    AddButton("showMenu", {showMenu, minToolbar, copyclipboard, save, timer, setup}, False, False)

    AddHandler penThick_Slide.ChangeSlider, AddressOf Pen_ChangeSlider
    AddHandler penThick_Slide.ChangeSliderCompleted, AddressOf Pen_ChangeSliderCompleted
  End Sub
  Private Sub AddButton(ByVal groupName As String, ByVal btnArr As Object(), ByVal IsChangeSeq As Boolean, ByVal startOnlyShow As Boolean)
    Dim MarginTop As Double


    Dim ButtonGroup As New toolbarGroupButton(IsChangeSeq, startOnlyShow)
    AddHandler ButtonGroup.Click, AddressOf button_Click
    AddHandler ButtonGroup.ChangeExtendStatus, AddressOf ButtonGroup_ChangeExtendStatus

    For i As Integer = 0 To UBound(btnArr)
      ButtonGroup.AddButton = btnArr(i)
    Next

    ' The first group starts below topIcon; each later group starts at the previous group's top
    ' margin plus its Height, not its ActualHeight.
    If grdButtonArea.Children.Count = 0 Then
      MarginTop = topIcon.ActualHeight
    Else
      MarginTop = CType(grdButtonArea.Children(grdButtonArea.Children.Count - 1), toolbarGroupButton).Margin.Top + CType(grdButtonArea.Children(grdButtonArea.Children.Count - 1), toolbarGroupButton).Height
    End If

    ButtonGroup.VerticalAlignment = Windows.VerticalAlignment.Top
    ButtonGroup.Margin = New Thickness(0, MarginTop, 0, 0)

    grdButtonArea.Children.Add(ButtonGroup)

    '抓出按鈕群組(拉霸鈕與顏色table課題外溢)中最寬的寬度，統整所有按鈕的排位
    If ButtonGroup.GroupButtonWidth > MaxWidthButtonGroup Then
      MaxWidthButtonGroup = ButtonGroup.GroupButtonWidth
    End If

    GroupHash.Add(groupName, ButtonGroup)

  End Sub
  ''' <summary>
  ''' Refused while any zoom, draw or timer form exists. The monitor index is honoured only in hover
  ''' mode with several screens and a positive value; otherwise 0 is used.
  ''' </summary>
  Private Sub BeginCanvasMode(ByVal monitorIndex)
    If _ZoomForm IsNot Nothing OrElse _DrawForm IsNot Nothing OrElse _TimerForm IsNot Nothing Then
      MtrMsg(Localization.res.m98)
      Exit Sub
    End If
    Dim ScreenIndex As Integer = 0
    ' The start tooltip is removed for the StartDraw call and restored afterwards.
    Dim tmpToolTip As Object = start.ToolTip
    start.ToolTip = Nothing
    MyDoEvents()
    If toolbar_IsHoverMode = True AndAlso ScreenRectInfo.Length > 1 AndAlso monitorIndex IsNot Nothing AndAlso CInt(monitorIndex) > 0 Then
      ScreenIndex = CInt(monitorIndex)
    End If
    start.MonitorIndex = ScreenIndex
    ' StartDraw receives the index minus one, so 0 passes -1 and 2 passes 1.
    _mainWin.StartDraw(True, ScreenIndex - 1)
    start.ToolTip = tmpToolTip

  End Sub
  Private Function CheckToolbarAlign(ByVal IsLoadState As Boolean) As System.Windows.Forms.HorizontalAlignment
    ' Uses the top-centre point; if no screen contains it, screenIndex stays 0 and the first
    ' ScreenRectInfo entry is used.
    Dim topPoint As New Point(Me.Left + (Me.ActualWidth / 2), Me.Top)
    Dim screenBound As Rect
    Dim screenIndex As Integer

    For i As Integer = 0 To Screen.AllScreens.Count - 1
      screenBound = New Rect(Screen.AllScreens(i).Bounds.X, Screen.AllScreens(i).Bounds.Y, Screen.AllScreens(i).Bounds.Width, Screen.AllScreens(i).Bounds.Height)
      If screenBound.Contains(New Point(topPoint.X, topPoint.Y)) Then
        screenIndex = i
        Exit For
      End If
    Next

    ' For example, a screen at Left 0 with Width 1920 and a centre X of 1000 is past 960, so the
    ' right-half branch runs.
    If topPoint.X > ScreenRectInfo(screenIndex).Left + ScreenRectInfo(screenIndex).Width / 2 Then
      ' When not loading, the layout is rebuilt only if the current alignment differs; otherwise
      ' the direction is just returned.
      If IsLoadState = False AndAlso grdButtonArea.HorizontalAlignment = Windows.HorizontalAlignment.Right Then
        Return System.Windows.Forms.HorizontalAlignment.Left
      Else
        ' Right-half layout: the button and top areas align right with a right margin of
        ' MaxWidthButtonGroup - 38.039, and every group gets HorizontalDirection Right.
        grdButtonArea.Margin = New Thickness(0, 0, MaxWidthButtonGroup - 38.039, 0)
        grdButtonArea.HorizontalAlignment = Windows.HorizontalAlignment.Right
        grdTopArea.Margin = grdButtonArea.Margin
        grdTopArea.HorizontalAlignment = grdButtonArea.HorizontalAlignment
        For i As Integer = 0 To grdButtonArea.Children.Count - 1
          CType(grdButtonArea.Children.Item(i), toolbarGroupButton).HorizontalDirection = Windows.HorizontalAlignment.Right
        Next
        Return System.Windows.Forms.HorizontalAlignment.Left
      End If
    Else
      If IsLoadState = False AndAlso grdButtonArea.HorizontalAlignment = Windows.HorizontalAlignment.Left Then
        Return System.Windows.Forms.HorizontalAlignment.Right
      Else
        ' Left-half layout mirrors the right-half one, with the same value as the left margin.
        grdButtonArea.Margin = New Thickness(MaxWidthButtonGroup - 38.039, 0, 0, 0)
        grdButtonArea.HorizontalAlignment = Windows.HorizontalAlignment.Left
        grdTopArea.Margin = grdButtonArea.Margin
        grdTopArea.HorizontalAlignment = grdButtonArea.HorizontalAlignment
        For i As Integer = 0 To grdButtonArea.Children.Count - 1
          CType(grdButtonArea.Children.Item(i), toolbarGroupButton).HorizontalDirection = Windows.HorizontalAlignment.Left
        Next
        Return System.Windows.Forms.HorizontalAlignment.Right
      End If
    End If


  End Function
End Class
