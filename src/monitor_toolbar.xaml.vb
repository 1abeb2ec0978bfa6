' Builds one red button per monitor from a hidden template and re-raises each button's press and
' release as events that carry its 1-based monitor number. Assigning SetMonitorCount rebuilds the
' whole set and resizes the toolbar.
Imports System.Windows.Controls

Partial Public Class monitor_toolbar
    Inherits System.Windows.Controls.UserControl
    Public Event MouseLeftDown(sender As Object, Attr As ToolbarButtonClickAttr)
    Public Event MouseLeftUp(sender As Object, Attr As ToolbarButtonClickAttr)
    Private _SetMonitorCount As Integer = 1

    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Me.dsgMonitor.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Property SetMonitorCount As Int32
        Get
            Return _SetMonitorCount
        End Get
        Set(value As Int32)
            ' Old buttons are cleared first, and a count of 0 leaves the area empty with Width 0.
            _SetMonitorCount = value
            wrapArea.Children.Clear()
            For i As Integer = 1 To value Step 1
                ' txtIndex is set to i before dsgMonitor is cloned, so it reads i when each clone
                ' is taken.
                Me.txtIndex.Text = i
                Dim monitor = Module1.CloneElement(dsgMonitor)
                Dim button = New toolbarButton
                monitor.Visibility = Windows.Visibility.Visible
                button.Background = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Red)
                button.Content = monitor
                button.Tag = i
                wrapArea.Children.Add(button)
                AddHandler button.MouseLeftDown, AddressOf monitor_MouseLeftDown
                AddHandler button.MouseLeftUp, AddressOf monitor_MouseLeftUp
            Next
            ' Width grows linearly with the count, so 3 monitors give 114.117.
            Me.Width = value * 38.039
        End Set
    End Property

    Private Sub monitor_toolbar_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Sub monitor_MouseLeftDown(sender As Object, Attr As ToolbarButtonClickAttr)
        ' The inner Attr is ignored and the button's Tag, its 1-based index, is sent instead.
        RaiseEvent MouseLeftDown(sender, New ToolbarButtonClickAttr("monitorIndex", sender.Tag))
    End Sub

    Private Sub monitor_MouseLeftUp(sender As Object, Attr As ToolbarButtonClickAttr)
        RaiseEvent MouseLeftUp(sender, New ToolbarButtonClickAttr("monitorIndex", sender.Tag))
    End Sub
End Class
