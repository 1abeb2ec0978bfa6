' Turns presses on eight color swatches into toolbar events that report the swatch's fill color.
' Loaded wires every swatch to one shared pair of handlers. A press captures the mouse and raises
' MouseLeftDown, and the matching release raises MouseLeftUp before capture is dropped, so
' listeners get a down and an up from the same swatch.
Imports System.Windows.Controls

Partial Public Class color_toolbar
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Both events carry an attribute named "color" whose value is the Color of the pressed
    ''' swatch's brush.
    ''' </summary>
    Public Event MouseLeftDown(sender As Object, Attr As ToolbarButtonClickAttr)
    Public Event MouseLeftUp(sender As Object, Attr As ToolbarButtonClickAttr)

    Private Sub color_toolbar_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' Every swatch shares the same two handlers, which tell swatches apart only through
        ' sender.
        AddHandler btn_Red.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_Red.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp

        AddHandler btn_Green.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_Green.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp

        AddHandler btn_Blue.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_Blue.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp

        AddHandler btn_Black.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_Black.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp

        AddHandler btn_Orange.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_Orange.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp

        AddHandler btn_Yellow.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_Yellow.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp

        AddHandler btn_Lime.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_Lime.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp

        AddHandler btn_White.PreviewMouseLeftButtonDown, AddressOf Color_PreviewMouseLeftButtonDown
        AddHandler btn_White.PreviewMouseLeftButtonUp, AddressOf Color_PreviewMouseLeftButtonUp
    End Sub

    Private Sub Color_PreviewMouseLeftButtonDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)
        ' Capture makes the release arrive at this swatch even after the pointer has moved off it,
        ' which lets the up handler pair with this press. sender is late bound, and its Fill must
        ' be a SolidColorBrush or the cast below throws.
        sender.CaptureMouse()
        RaiseEvent MouseLeftDown(sender, New ToolbarButtonClickAttr("color", CType(sender.Fill, Windows.Media.SolidColorBrush).Color))
        ' Marking the preview event handled keeps the press from reaching the bubbling
        ' MouseLeftButtonDown handlers.
        e.Handled = True
    End Sub

    Private Sub Color_PreviewMouseLeftButtonUp(sender As Object, e As Windows.Input.MouseButtonEventArgs)
        RaiseEvent MouseLeftUp(sender, New ToolbarButtonClickAttr("color", CType(sender.Fill, Windows.Media.SolidColorBrush).Color))
        ' Capture is released only after listeners have seen the up event.
        sender.ReleaseMouseCapture()
        e.Handled = True
    End Sub
End Class
