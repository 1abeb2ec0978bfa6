' Offers a swatch palette held in the Picker control's items and exposes the choice as two linked
' dependency properties, a Color and a Brush. Setting either one runs its change callback, which
' sets the other, so the pair stays in step. The equality checks in each callback end that round
' trip after one pass. A real color change can also append the color to the palette, and it raises
' the bubbling ColorChanged routed event with the old and new colors. The constructor loads the
' palette, so a new instance already holds 48 swatches.
Imports System.Windows
Imports System.Windows.Media

Public Class SmallColorPicker

    ' HOW TO USE THIS COLORPICKER:
    ' 1. Use the xaml to add a reference to this control to your window.
    ' 2. At window initialization, call <ColorPickerObjectName>.InitializeColors().
    ' 3. Receive notification of color changes in One of two ways ('or' in that you can do either of these, not 'or' in the logical sense):
    '    a. Add a handler to the ColorChanged event of the ColorPicker
    '    b. Add a handler for Mouse-Up on the ColorPicker which checks the Value of the SelectedValue property of the Picker.
    ' 4. In your event handler, use the information you receive in Item #3 to change the UI/control/object/what have you that needs the color change.

    Public Shared ReadOnly SelectedColorProperty As DependencyProperty _
        = DependencyProperty.Register("SelectedColor", GetType(Color), _
            GetType(SmallColorPicker), New FrameworkPropertyMetadata( _
                New PropertyChangedCallback(AddressOf OnSelectedColorChanged) _
                ) _
            )

    Public Property SelectedColor() As Color
        Get
            ' GetValue returns Object, so returning it as a Color is an implicit narrowing
            ' conversion that compiles only with Option Strict off.
            Return GetValue(SelectedColorProperty)
        End Get
        Set(ByVal value As Color)
            SetValue(SelectedColorProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' This runs on every SelectedColor change from code, binding or OnSelectedBrushChanged. It
    ''' updates the palette, then the brush, then notifies listeners, in that order.
    ''' </summary>
    Private Shared Sub OnSelectedColorChanged(ByVal obj As DependencyObject, _
          ByVal args As DependencyPropertyChangedEventArgs)
        Dim picker As SmallColorPicker = TryCast(obj, SmallColorPicker)
        Dim newValue As Color = args.NewValue
        Dim oldValue As Color = args.OldValue
        If Not (newValue = oldValue) Then
            ' A color that is already the Picker's selection is left alone. Any other color is
            ' appended only if absent, so setting 10,20,30 twice adds a single swatch at the end
            ' of the list.
            If picker.Picker.SelectedValue Is Nothing OrElse CType(picker.Picker.SelectedValue, Color) <> newValue Then
                If Not picker.Picker.Items.Contains(newValue) Then
                    picker.Picker.Items.Add(newValue)
                End If
            End If
            ' This re-enters OnSelectedBrushChanged, which finds SelectedColor already equal to
            ' newValue and stops. Both properties therefore agree before ColorChanged is raised.
            picker.SelectedBrush = New SolidColorBrush(newValue)
            ' The event is raised last, so handlers that read SelectedColor or SelectedBrush see
            ' the new value in both.
            picker.OnColorChanged(oldValue, newValue)
        End If
    End Sub

    Public Shared ReadOnly SelectedBrushProperty As DependencyProperty _
         = DependencyProperty.Register("SelectedBrush", GetType(Brush), _
           GetType(SmallColorPicker), New FrameworkPropertyMetadata( _
               New PropertyChangedCallback(AddressOf OnSelectedBrushChanged) _
               ) _
            )

    Public Property SelectedBrush() As Brush
        Get
            Return GetValue(SelectedBrushProperty)
        End Get
        Set(ByVal value As Brush)
            SetValue(SelectedBrushProperty, value)
        End Set
    End Property

    Private Shared Sub OnSelectedBrushChanged(ByVal obj As DependencyObject, _
         ByVal args As DependencyPropertyChangedEventArgs)
        Dim picker As SmallColorPicker = CType(obj, SmallColorPicker)
        ' SelectedBrush must hold a SolidColorBrush, not Nothing, because its Color is read
        ' directly and copied into SelectedColor.
        Dim newValue As SolidColorBrush = args.NewValue
        If picker.SelectedColor <> newValue.Color Then
            picker.SelectedColor = newValue.Color
        End If
    End Sub

    ''' <summary>
    ''' Bubble routing lets any ancestor element handle color changes from pickers inside it,
    ''' without a handler on each picker.
    ''' </summary>
    Public Shared ReadOnly ColorChangedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("ColorChanged",
            RoutingStrategy.Bubble,
            GetType(RoutedPropertyChangedEventHandler(Of Color)),
            GetType(SmallColorPicker)
            )

    ''' <summary>
    ''' Handlers are stored in the routed-event system rather than in a delegate field. That is why
    ''' the RaiseEvent block is empty: raising goes through OnColorChanged.
    ''' </summary>
    Public Custom Event ColorChanged As RoutedPropertyChangedEventHandler(Of Color)
        AddHandler(ByVal value As RoutedPropertyChangedEventHandler(Of Color))
            Me.AddHandler(ColorChangedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedPropertyChangedEventHandler(Of Color))
            Me.RemoveHandler(ColorChangedEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Color))
        End RaiseEvent
    End Event

    ''' <summary>
    ''' An override must call this base method, or ColorChanged is never raised.
    ''' </summary>
    Protected Overridable Sub OnColorChanged(ByVal oldValue As Color, _
                ByVal newValue As Color)
        Dim args As New  _
                RoutedPropertyChangedEventArgs(Of Color)(oldValue, newValue)
        ' RaiseEvent routes the args by this RoutedEvent field. Without it, the args would not
        ' reach ColorChanged handlers.
        args.RoutedEvent = ColorChangedEvent
        Me.RaiseEvent(args)
    End Sub

    ''' <summary>
    ''' The palette is loaded after InitializeComponent because InitializeColors fills Picker, which
    ''' exists only once the XAML is loaded.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InitializeColors()
    End Sub

    ''' <summary>
    ''' It clears the list first, so calling it again rebuilds the same 48 swatches rather than
    ''' doubling them. Any colors added later by OnSelectedColorChanged are dropped as well.
    ''' </summary>
    Sub InitializeColors()
        Picker.Items.Clear()
        ' Each of the six strings below holds eight tab-separated "R,G,B" triples. Their first
        ' columns run from 255,255,255 in light down to 0,0,0 in darkest.
        Dim light(), visible(), plain(), dark(), black(), darkest() As String

        Dim s As String = "255,255,255" + ControlChars.Tab + _
                    "255,192,192" + ControlChars.Tab + _
                    "255,225,192" + ControlChars.Tab + _
                    "255,255,192" + ControlChars.Tab + _
                    "192,255,192" + ControlChars.Tab + _
                    "192,255,255" + ControlChars.Tab + _
                    "192,192,255" + ControlChars.Tab + _
                    "255,192,255"
        light = Split(s, ControlChars.Tab)
        s = "224,224,224" + ControlChars.Tab + _
                    "255,128,128" + ControlChars.Tab + _
                    "255,192,128" + ControlChars.Tab + _
                    "255,255,128" + ControlChars.Tab + _
                    "128,255,128" + ControlChars.Tab + _
                    "128,255,255" + ControlChars.Tab + _
                    "128,128,255" + ControlChars.Tab + _
                    "255,128,255"
        visible = Split(s, ControlChars.Tab)
        s = "192,192,192" + ControlChars.Tab + _
                    "255,0,0" + ControlChars.Tab + _
                    "255,128,0" + ControlChars.Tab + _
                    "255,255,0" + ControlChars.Tab + _
                    "0,255,0" + ControlChars.Tab + _
                    "0,255,255" + ControlChars.Tab + _
                    "0,0,255" + ControlChars.Tab + _
                    "255,0,255"
        plain = Split(s, ControlChars.Tab)
        s = "128,128,128" + ControlChars.Tab + _
                    "192,0,0" + ControlChars.Tab + _
                    "192,64,0" + ControlChars.Tab + _
                    "192,192,0" + ControlChars.Tab + _
                    "0,192,0" + ControlChars.Tab + _
                    "0,192,192" + ControlChars.Tab + _
                    "0,0,192" + ControlChars.Tab + _
                    "192,0,192"
        dark = Split(s, ControlChars.Tab)
        s = "64,64,64" + ControlChars.Tab + _
                    "128,0,0" + ControlChars.Tab + _
                    "128,64,0" + ControlChars.Tab + _
                    "128,128,0" + ControlChars.Tab + _
                    "0,128,0" + ControlChars.Tab + _
                    "0,128,128" + ControlChars.Tab + _
                    "0,0,128" + ControlChars.Tab + _
                    "128,0,128"
        black = Split(s, ControlChars.Tab)
        s = "0,0,0" + ControlChars.Tab + _
                    "64,0,0" + ControlChars.Tab + _
                    "128,64,64" + ControlChars.Tab + _
                    "64,64,0" + ControlChars.Tab + _
                    "0,64,0" + ControlChars.Tab + _
                    "0,64,64" + ControlChars.Tab + _
                    "0,0,64" + ControlChars.Tab + _
                    "64,0,64"
        darkest = Split(s, ControlChars.Tab)
        ' r, g and b are reused scratch arrays for the split components. The loop runs to
        ' UBound(light), so each of the other five arrays needs at least as many entries as light.
        Dim r(), g(), b() As Object, i As Integer
        ' Items are added column by column. For each index i, the six rows go in from light to
        ' darkest, so items 0 to 5 are column 0 and item 6 is light(1), 255,192,192.
        For i = 0 To UBound(light)
            r = light(i).Split(","c)
            ' CInt parses each text component, and alpha is always 255, so every swatch is fully
            ' opaque.
            AddColor(Color.FromArgb(255, CInt(r(0)), CInt(r(1)), CInt(r(2))))
            g = visible(i).Split(","c)
            AddColor(Color.FromArgb(255, CInt(g(0)), CInt(g(1)), CInt(g(2))))
            b = plain(i).Split(","c)
            AddColor(Color.FromArgb(255, CInt(b(0)), CInt(b(1)), CInt(b(2))))
            r = dark(i).Split(","c)
            AddColor(Color.FromArgb(255, CInt(r(0)), CInt(r(1)), CInt(r(2))))
            g = black(i).Split(","c)
            AddColor(Color.FromArgb(255, CInt(g(0)), CInt(g(1)), CInt(g(2))))
            b = darkest(i).Split(","c)
            AddColor(Color.FromArgb(255, CInt(b(0)), CInt(b(1)), CInt(b(2))))
        Next
    End Sub

    ''' <summary>
    ''' Items hold raw Color values. OnSelectedColorChanged relies on this when it casts
    ''' SelectedValue to Color and calls Items.Contains with a Color.
    ''' </summary>
    Private Sub AddColor(ByVal swatch As Color)
        Picker.Items.Add(swatch)
    End Sub

End Class
