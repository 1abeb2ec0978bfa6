' Hosts a row of toolbar buttons that collapses to a narrow width and expands to the total width
' of its visible buttons. AddButton records each button by name and wires its presses into one
' handler, which expands, collapses or reorders the group, raises Click, then hands focus to the
' drawing form or the toolbar. A shared hover-mode flag switches between click-driven sizing,
' where animations hold their end width, and hover-driven sizing, where Animation_Completed sets
' the final Width. A width above 50 counts as expanded throughout.
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class toolbarGroupButton
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Names of added buttons in insertion order; MoveFirst treats these as home positions when it
    ''' returns a displaced front button.
    ''' </summary>
    Private _ButtonNames() As String
    Private _IsChangeSeq As Boolean '是否操作完動態調整按鈕的順序  (PS:預設為True)
    Private _startOnlyShow As Boolean

#Region "一般的函式/Function"
    Public Sub New(ByVal IsChangeSeq As Boolean, ByVal startOnlyShow As Boolean)
        InitializeComponent()
        _IsChangeSeq = IsChangeSeq
        _startOnlyShow = startOnlyShow
    End Sub

    ''' <summary>
    ''' 取得在正常狀態下ButtonGroup的寬度
    ''' </summary>
    Public ReadOnly Property GroupButtonWidth() As Double
        Get
            Dim width As Double = 0

            ' Hidden or collapsed children add nothing, so three visible buttons 38 wide plus one
            ' collapsed button give 114, the width that expansion animates to.
            For i As Integer = 0 To StackArea.Children.Count - 1
                If StackArea.Children(i).Visibility = Windows.Visibility.Visible Then
                    width += CObj(StackArea.Children(i)).ActualWidth
                End If
            Next

            Return width
        End Get
    End Property

    ''' <summary>
    ''' 新增工具列上的按鈕
    ''' </summary>
    Public WriteOnly Property AddButton()
        Set(ByVal value)
            ' The value is used late-bound and must be a UIElement with a Name; each call grows
            ' _ButtonNames by one, so the names stay in insertion order.
            StackArea.Children.Add(value)

            If _ButtonNames Is Nothing Then '尚未新增按鈕
                ReDim _ButtonNames(0)
            Else '已有按鈕
                ReDim Preserve _ButtonNames(_ButtonNames.Length)
            End If
            _ButtonNames(_ButtonNames.Length - 1) = value.Name

            ' Handlers are chosen by runtime type name; an element of any other type is still
            ' shown, but its presses never reach button_MouseLeftButtonDown, so it neither resizes
            ' the group nor raises Click.
            If value.GetType.Name = "toolbarButton" Then
                AddHandler CType(value, toolbarButton).MouseLeftDown, AddressOf button_MouseLeftButtonDown
                AddHandler CType(value, toolbarButton).MouseLeftUp, AddressOf button_MouseLeftButtonUp
            ElseIf value.GetType.Name = "color_toolbar" Then
                AddHandler CType(value, color_toolbar).MouseLeftDown, AddressOf button_MouseLeftButtonDown
                AddHandler CType(value, color_toolbar).MouseLeftUp, AddressOf button_MouseLeftButtonUp
            ElseIf value.GetType.Name = "colorButton" Then
                AddHandler CType(value, colorButton).MouseLeftDown, AddressOf button_MouseLeftButtonDown
                AddHandler CType(value, colorButton).MouseLeftUp, AddressOf button_MouseLeftButtonUp
            ElseIf value.GetType.Name = "start_toolbar" Then
                AddHandler CType(value, start_toolbar).MouseLeftDown, AddressOf button_MouseLeftButtonDown
                AddHandler CType(value, start_toolbar).MouseLeftUp, AddressOf button_MouseLeftButtonUp
            ElseIf value.GetType.Name = "monitor_toolbar" Then
                AddHandler CType(value, monitor_toolbar).MouseLeftDown, AddressOf button_MouseLeftButtonDown
                AddHandler CType(value, monitor_toolbar).MouseLeftUp, AddressOf button_MouseLeftButtonUp
            End If
        End Set
    End Property

    ''' <summary>
    ''' 取得或設定此元件內存放ButtonIcon的方向
    ''' </summary>
    Public Property HorizontalDirection() As Windows.HorizontalAlignment
        Get
            Return Me.HorizontalAlignment
        End Get
        Set(ByVal value As Windows.HorizontalAlignment)
            Me.HorizontalAlignment = value
            Me.StackArea.HorizontalAlignment = value
            ' Only Left keeps left-to-right flow; Right, Center and Stretch all mirror StackArea's
            ' layout.
            If value = Windows.HorizontalAlignment.Left Then
                Me.StackArea.FlowDirection = Windows.FlowDirection.LeftToRight
            Else
                Me.StackArea.FlowDirection = Windows.FlowDirection.RightToLeft
            End If
        End Set
    End Property

    ''' <summary>
    ''' 取得此按鈕是否只出現在開始工具列中
    ''' </summary>
    Public ReadOnly Property IsStartOnlyShow As Boolean
        Get
            Return _startOnlyShow
        End Get
    End Property

    ''' <summary>
    ''' 取得第一個按鈕名稱
    ''' </summary>
    Public ReadOnly Property GetFirstButtonName As String
        Get
            ' Requires at least one child.
            Return CType(Me.StackArea.Children(0), FrameworkElement).Name
        End Get
    End Property

    ''' <summary>
    ''' 將指定按鈕移置第一個顯示的按鈕位置上
    ''' </summary>
    Public Sub MoveFirst(ByVal targetButton As FrameworkElement)
        ' First returns the current front button to its recorded index, then moves targetButton to
        ' the front. With names a,b,c and children c,a,b, MoveFirst(b) finds c at index 2,
        ' restores a,b,c, then gives b,a,c. A front button whose name is at index 0 or is not
        ' recorded stays where it is.
        For i As Integer = 0 To _ButtonNames.Length - 1
            If CType(Me.StackArea.Children(0), FrameworkElement).Name = _ButtonNames(i) Then
                If i <= 0 Then Exit For
                Dim temptBtn As UIElement = Me.StackArea.Children(0)
                Me.StackArea.Children.RemoveAt(0) '先移除原本的優先顯示按鈕
                Me.StackArea.Children.Insert(i, temptBtn) '將原本的優先顯示按鈕放至原本其屬之的空間內
                Exit For
            End If
        Next

        Dim targetChildIndex As Integer = Me.StackArea.Children.IndexOf(targetButton)
        If targetChildIndex >= 0 Then
            Me.StackArea.Children.RemoveAt(targetChildIndex) '先移除原本的優先顯示按鈕
            Me.StackArea.Children.Insert(0, targetButton) '將指定按鈕優先顯示
        End If
    End Sub

    Public Sub Contraction()
        ' Acts only when expanded; in hover mode the Stop fill lets Animation_Completed set the
        ' final Width.
        If Me.ActualWidth > 50 Then
            If toolbar_IsHoverMode = False Then
                WidthAnimation(Me, Me.ActualWidth, 38.039, 0.2, , FillBehavior.HoldEnd)
            Else
                WidthAnimation(Me, Me.ActualWidth, 38.039, 0.2, , FillBehavior.Stop)
            End If
        End If
    End Sub

    Public Event Click(ByVal sender As Object, ByVal Attr As ToolbarButtonClickAttr)
    Public Event ChangeExtendStatus(ByVal sender As Object, ByVal IsExtend As Boolean)

    Private Sub button_MouseLeftButtonDown(ByVal sender As Object, ByVal Attr As ToolbarButtonClickAttr)
        Dim OnlyToolbarVals As Boolean = True
        ' sender is read late-bound and must have a Name. Zoom and redo presses never resize; undo
        ' can only expand; every other button toggles the width and may move to the front.
        Select Case sender.Name
            Case "mgnf_Up", "mgnf_Down", "reDo"
                OnlyToolbarVals = False
            Case "unDo"
                OnlyToolbarVals = False
                If Me.ActualWidth < 50 Then
                    RaiseEvent ChangeExtendStatus(Me, True)
                    WidthAnimation(Me, Me.ActualWidth, Me.GroupButtonWidth, 0.2, , FillBehavior.HoldEnd)
                End If
            Case Else
                If toolbar_IsHoverMode = False Then
                    ' A collapsed group ignores "start", so that press neither expands nor
                    ' collapses it; any other button expands the group and keeps focus on the
                    ' toolbar, while a press on an expanded group collapses it.
                    If Me.ActualWidth < 50 And sender.Name <> "start" Then
                        RaiseEvent ChangeExtendStatus(Me, True)
                        WidthAnimation(Me, Me.ActualWidth, Me.GroupButtonWidth, 0.2, , FillBehavior.HoldEnd)
                        OnlyToolbarVals = False
                    ElseIf Me.ActualWidth >= 50 Then
                        RaiseEvent ChangeExtendStatus(Me, False)
                        WidthAnimation(Me, Me.ActualWidth, 38.039, 0.2, , FillBehavior.HoldEnd) '當按下按鈕時會收合起來
                    End If
                Else
                    If Me.ActualWidth > 50 Then
                        WidthAnimation(Me, Me.ActualWidth, 38.039, 0.2, , FillBehavior.HoldEnd) '當按下按鈕時會收合起來
                    End If
                End If

                ' This runs in both modes, after the width animation has started.
                If _IsChangeSeq Then MoveFirst(sender)
        End Select

        ' Click is raised for every wired press, after any width change and reordering.
        RaiseEvent Click(sender, Attr)

        ' Plain presses return focus to the drawing form when one exists; presses that expand the
        ' group, and zoom, undo or redo presses, bring the toolbar forward instead.
        If OnlyToolbarVals Then
            If Not _DrawForm Is Nothing Then
                _DrawForm.Activate()
                _DrawForm.Focus()
            End If
        Else
            _toolBar.Activate()
            _toolBar.Focus()
        End If
    End Sub

    Private Sub button_MouseLeftButtonUp(ByVal sender As Object, ByVal Attr As ToolbarButtonClickAttr)
    End Sub
#End Region

#Region "Sub控制項"
    Private Sub toolbarGroupButton_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        ' Hover expansion uses the Stop fill, so the width would revert when the animation ends;
        ' Animation_Completed then sets it to match the pointer position.
        If toolbar_IsHoverMode Then
            If Me.ActualWidth < 50 Then
                WidthAnimation(Me, Me.ActualWidth, Me.GroupButtonWidth, 0.2, , FillBehavior.Stop)
            End If
        End If
    End Sub

    Private Sub toolbarGroupButton_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If toolbar_IsHoverMode Then
            If Me.ActualWidth > 50 Then
                WidthAnimation(Me, Me.ActualWidth, 38.039, 0.2, , FillBehavior.Stop)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each call builds a new animation with its own Completed handler, and BeginAnimation replaces
    ''' any width animation already running on target. The 0.1 acceleration and 0.9 deceleration
    ''' ratios give a quick start and a long ease into eValue.
    ''' </summary>
    Public Sub WidthAnimation(ByRef target As FrameworkElement, ByVal sValue As Double, ByVal eValue As Double, ByVal runSec As Double, Optional ByVal callback As Action = Nothing, Optional ByVal FillBehaviorStatus As FillBehavior = FillBehavior.Stop)
        Dim resizeAnimation As New DoubleAnimation()
        resizeAnimation.From = sValue
        resizeAnimation.To = eValue
        resizeAnimation.AccelerationRatio = 0.1
        resizeAnimation.DecelerationRatio = 0.9
        resizeAnimation.Duration = New Duration(TimeSpan.FromSeconds(runSec))
        resizeAnimation.FillBehavior = FillBehaviorStatus
        AddHandler resizeAnimation.Completed, AddressOf Animation_Completed
        target.BeginAnimation(FrameworkElement.WidthProperty, resizeAnimation)
    End Sub

    Private Sub Animation_Completed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If the pointer left before an expansion finished, the group settles collapsed; if the
        ' pointer is still over the group, it settles at GroupButtonWidth.
        If toolbar_IsHoverMode Then
            If Me.IsMouseOver = False Then
                Me.Width = 38.039
            Else
                Me.Width = Me.GroupButtonWidth
            End If
        End If
    End Sub
#End Region
End Class
