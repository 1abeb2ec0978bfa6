' Shows a user tile with an account name and a short label. Selecting the tile changes its stroke
' styling, and hovering an unselected tile fades the label's opacity. Clicking the round element
' raises Click with the current UserName. The properties write straight through to the named XAML
' elements, so they rely on InitializeComponent having run. The parameterless constructor leaves
' both texts empty until the properties are set.
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

''' <summary>
''' Interaction logic for ctl_user.xaml
''' </summary>
Public Class Ctl_User

    Dim _UserName As String = ""
    Dim _UserInitial As String = ""
    ''' <summary>
    ''' Writing this public field directly skips the stroke and opacity updates that the Selected
    ''' setter performs.
    ''' </summary>
    Public _Selected As Boolean = False

    Public Delegate Sub ClickEventHandler(ByVal sender As Object, UserAccount As String)
    Public Event Click As ClickEventHandler

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Sub New(userAccount As String)
        InitializeComponent()

        _UserName = userAccount
        ' The label is the first character of the account, so "admin" gives "a".
        _UserInitial = Left(userAccount, 1)

        Me.labName.Content = _UserName
        Me.labChar.Content = _UserInitial
    End Sub


    Sub New(userAccount As String, Initial As String)
        InitializeComponent()

        _UserName = userAccount
        _UserInitial = Initial

        Me.labName.Content = _UserName
        Me.labChar.Content = _UserInitial
    End Sub

    Public Property UserName As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            _UserName = value
            Me.labName.Content = value
        End Set
    End Property

    Public Property UserInitial As String
        Get
            Return _UserInitial
        End Get
        Set(value As String)
            _UserInitial = value
            labChar.Content = value
        End Set
    End Property

    Public Property NameColor As Brush
        Get
            Return Me.labName.Foreground
        End Get
        Set(value As Brush)
            Me.labName.Foreground = value
        End Set
    End Property

    Public Property InitialColor As Brush
        Get
            Return Me.labChar.Foreground
        End Get
        Set(value As Brush)
            Me.labChar.Foreground = value
        End Set
    End Property

    Public Property Selected As Boolean
        Get
            Return _Selected
        End Get
        Set(value As Boolean)
            _Selected = value
            ' Selected tiles get a thick GreenYellow ring, and unselected tiles get a thin black
            ' one.
            If value = True Then
                Me.bgColor.StrokeThickness = 2.0
                Me.round.StrokeThickness = 7.0
                Me.round.Stroke = New SolidColorBrush(Colors.GreenYellow)
                ' A held hover fade would override the local value, so it is removed first.
                labChar.BeginAnimation(OpacityProperty, Nothing)
                labChar.Opacity = 1
            Else
                ' Deselecting does not touch labChar's opacity, so the label stays at 1 until the
                ' next hover animation runs.
                Me.bgColor.StrokeThickness = 0.0
                Me.round.StrokeThickness = 1.0
                Me.round.Stroke = New SolidColorBrush(Colors.Black)
            End If
        End Set
    End Property


    ''' <summary>
    ''' A Preview event fires on any left-button release over round, even without a press there, and
    ''' before child elements see the bubbling MouseLeftButtonUp.
    ''' </summary>
    Private Sub round_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles round.PreviewMouseLeftButtonUp
        RaiseEvent Click(Me, Me.UserName)
    End Sub

    Private Sub round_MouseEnter(sender As Object, e As MouseEventArgs) Handles round.MouseEnter
        If Not Me.Selected Then
            ' Only unselected tiles fade. A selected tile keeps its label at the full opacity set
            ' in the Selected setter.
            WpfStoryBoard.FadeInOutAnimation(labChar, 0.5, 1, 0.5, Nothing, FillBehavior.HoldEnd)
        End If
    End Sub

    Private Sub round_MouseLeave(sender As Object, e As MouseEventArgs) Handles round.MouseLeave
        If Not Me.Selected Then
            ' With HoldEnd, the final opacity from this animation persists after it finishes,
            ' until another animation replaces it or Selected clears it.
            WpfStoryBoard.FadeInOutAnimation(labChar, 1, 0.6, 0.2, Nothing, FillBehavior.HoldEnd)
        End If
    End Sub
End Class
