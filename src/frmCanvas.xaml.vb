' Full-screen drawing and zoom window for one monitor: the constructor captures that screen into a
' bitmap, which becomes the background under an InkCanvas that can be magnified, panned, inked on
' and annotated with shapes, text boxes and icons. Keyboard, wheel, mouse, stylus and touch
' handlers set a few mode flags (moving, highlight, text, icon, marker) together with the
' InkCanvas editing mode, and CreateCursor redraws the cursor to suit them. Zoom goes through the
' Magnification property, which keeps the ScaleTransform, the grid size and its margin consistent.
' Panning either follows the cursor from a background polling task or follows two fingers. Stroke
' changes feed a CommandStack for undo and redo. On closing, the ink, board pages, background and
' pen settings go into shared fields and the registry for the next window.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports ICanZoomit.Localization

Public Class frmCanvas
#Region "Function GDI32 API"
    ''' <summary>
    ''' Moves the system cursor to a point in screen coordinates. The Space key and the moving task
    ''' use it to place the pointer, and in moving mode the pointer's position decides the pan.
    ''' </summary>
    <DllImport("user32")> _
    Public Shared Overloads Function SetCursorPos(ByVal x As Integer, ByVal y As Integer) As Integer
    End Function


    ''' <summary>
    ''' Reads the cursor position in screen coordinates into Win32Point. The background moving task
    ''' uses it because it cannot query WPF elements from its own thread.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Public Shared Function GetCursorPos(ByRef pt As Win32Point) As Boolean
    End Function
#End Region

#Region "Function Class/Struct"
    ''' <summary>
    ''' Sequential layout with two 32-bit fields matches the native POINT structure that
    ''' GetCursorPos fills by reference.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Win32Point
        Public X As Int32
        Public Y As Int32
    End Structure
#End Region

#Region "Function Local Variable"
    ''' <summary>
    ''' Index into System.Windows.Forms.Screen.AllScreens chosen by the caller; written back to the
    ''' registry on close.
    ''' </summary>
    Dim screenIndex As Integer

    ''' <summary>
    ''' Bounds of that screen. Its origin converts cursor positions to window-relative ones, and its
    ''' size is the unzoomed grid size that Magnification multiplies.
    ''' </summary>
    Dim screenRect As Rect
    ''' <summary>
    ''' Screen captured in the constructor and shown as the background. GetRecentWrite replaces it,
    ''' and Closing clones it before disposing it.
    ''' </summary>
    Dim screenImg As System.Drawing.Bitmap
    ''' <summary>
    ''' The one transform on mainGrd. Its ScaleX is what Magnification returns, and ScaleAnimation
    ''' reaches it through the path RenderTransform.ScaleX.
    ''' </summary>
    Dim CanvasScale As New ScaleTransform(1, 1)
    ''' <summary>
    ''' Upper bound for zoom, used by the Magnification setter, the wheel handler and the InitZoom
    ''' check.
    ''' </summary>
    Dim MaxMag As Double = 5

    ''' <summary>
    ''' Wheel step for pen width; marker mode doubles it.
    ''' </summary>
    Dim penWidthStep As Integer = 1
    ''' <summary>
    ''' Points added or removed from a font size per Ctrl+Up/Down or Ctrl+wheel step in text mode.
    ''' </summary>
    Dim textSizeStep As Integer = 2

    ''' <summary>
    ''' Brush for the pen cursor. ChangeColor and Select_TextBox replace it, and the IsMakerMode
    ''' setter reads its colour back, so it must be a SolidColorBrush before IsMakerMode is first
    ''' set.
    ''' </summary>
    Dim penColor As Brush

    ''' <summary>
    ''' Last pen and marker widths, kept apart so that switching modes restores each one.
    ''' ChangePenWidth updates whichever matches IsMakerMode, and Closing stores both.
    ''' </summary>
    Private _penWidth As Double
    Private _MakerWidth As Double

    Private _IsMakerMode As Boolean = False


    ''' <summary>
    ''' True when the shared toolbar is in use; each toolbar call is guarded by it. A zoom call
    ''' forces it False.
    ''' </summary>
    Dim IsToolbarShow As Boolean
    ''' <summary>
    ''' Set while the stylus eraser end is in range; shape drawing is skipped then.
    ''' </summary>
    Dim IsPenInverted As Boolean = False

    ''' <summary>
    ''' False opens the window in moving mode with an animated initial zoom; True opens it ready to
    ''' draw.
    ''' </summary>
    Dim IsStartDrawMode As Boolean

    ''' <summary>
    ''' Target scale of the opening zoom, applied by ScaleAnimation_Complete.
    ''' </summary>
    Dim InitScale As Double

    Dim IsTextInputMode As Boolean = False

    Dim IsCheckIconMode As Boolean = False
    Dim IsNumIconMode As Boolean = False


    Dim IsMovingMode As Boolean = False
    Dim IsHighLightMode As Boolean = False

    Dim IsCaptureSelectMode As Boolean = False

    ''' <summary>
    ''' While False, stroke changes and selection moves are not recorded and Undo/Redo do nothing.
    ''' GetRecentWrite turns it off during its bulk reload.
    ''' </summary>
    Private _isReUndo As Boolean = True

    Private _cmdStack As CommandStack
    ''' <summary>
    ''' Counter passed to each recorded command item. Mouse up and UnSelect_TextBox increment it, so
    ''' items that share a value came from one gesture.
    ''' </summary>
    Private _editingOperationCount As Integer

    ''' <summary>
    ''' Set at the end of ContentRendered; the key handlers and ShotKeyProcess ignore input before
    ''' then.
    ''' </summary>
    Dim is_My_Loaded As Boolean = False

    ''' <summary>
    ''' Set when the canvas is opened by a zoom call with a start area. It hides the toolbar and
    ''' makes the Magnification setter return without change.
    ''' </summary>
    Dim CallZoomit As Boolean = False

    Dim CallZoomit_StartArea As Rect
    Dim CallZoomit_StartRatio As Double = 1

    ''' <summary>
    ''' Stop flag read by the background moving task every 10 ms. It is written from the UI thread
    ''' by MovingModeStop, MovingModeStart, MyExit and Closing.
    ''' </summary>
    Private IsTaskStop As Boolean

    ''' <summary>
    ''' Mirror of mainGrd's margin, size and scale. The moving task reads these fields because it
    ''' cannot touch mainGrd from its thread.
    ''' </summary>
    Private mGridMargin As New Thickness(0) ' margin of main-grid
    Private mGridSize As System.Drawing.Size
    Private mGridScale As Double = 1      ' value=1 means 100% size and extension of main-grid
    ''' <summary>
    ''' Window size taken when moving starts; the task uses it as the visible area when clamping.
    ''' </summary>
    Private mFormSize As System.Drawing.Size

    Dim Mouse_Down_Pos As Point

    Dim IsFigureDraw As Boolean = False

    ''' <summary>
    ''' Tick of the last mouse-up on a selected text stroke; a second one within 500 ms counts as a
    ''' double click.
    ''' </summary>
    Dim StrokeMouseUpTime As Integer = Environment.TickCount
    ''' <summary>
    ''' Cursor hidden during a drawing press and restored on release.
    ''' </summary>
    Dim Now_Cursor As System.Windows.Input.Cursor = Nothing

    ''' <summary>
    ''' The figure being dragged. BeginFigure creates one per press and EndFigure clears it, so
    ''' normally only one is set.
    ''' </summary>
    Dim EllipseFigure As Stroke_Ellipse = Nothing
    Dim TetragonFigure As Stroke_Tetragon = Nothing
    Dim LineFigure As Stroke_Line = Nothing

    ''' <summary>
    ''' Value passed to BeginFigure: 2 for a line, 1 for an ellipse, 4 for a rectangle. It is
    ''' written into the figure's property data.
    ''' </summary>
    Dim m_VertexCount As Integer

    ''' <summary>
    ''' Icon scale factors, loaded from the registry when an icon mode starts and clamped to 0.3–10
    ''' while the cursor is drawn; the widths are the icons' base sizes.
    ''' </summary>
    Private _CurrentCheckIconRatio As Double
    Private _CurrentCheckIconWidth As Double = 33
    Private _CurrentNumIconRatio As Double
    Private _CurrentNumWidth As Double = 30

    ''' <summary>
    ''' Next number placed by DrawNumIcon, kept within 1–99.
    ''' </summary>
    Private _CurrentNumerber As Integer = 1
    ''' <summary>
    ''' True right after a number icon is placed, so the next digit key starts a new number instead
    ''' of appending to the old one.
    ''' </summary>
    Private _IsAddCurrentNum As Boolean = True

    ''' <summary>
    ''' Serialized data of the last copied strokes, shared by every canvas instance.
    ''' </summary>
    Shared ClipDataParsing As DataParsing()

#End Region

    ''' <summary>
    ''' Holds the editing mode that touch input suspended and whether a touch is active, so a stylus
    ''' press or the last finger lift can restore it.
    ''' </summary>
    Private Structure touchEventToChengeEditMode
        Public isDownEvt As Boolean
        Public orgEditMode As InkCanvasEditingMode
    End Structure

#Region "Function Local Variable for Touch Event"
    ''' <summary>
    ''' Ids of the first two fingers, or -1 when a slot is free; a third finger gets no slot.
    ''' </summary>
    Dim touchID1 As Integer = -1
    Dim touchID2 As Integer = -1
    Dim touch01 As TouchDevice
    Dim touch02 As TouchDevice
    ''' <summary>
    ''' Reference distance between the two fingers for zoom; it follows the fingers as zoom steps
    ''' are applied.
    ''' </summary>
    Dim touchPosGab As Double
    Dim touchInfo As touchEventToChengeEditMode
    ''' <summary>
    ''' Time of the last two-finger touch that cleared the gesture distance; two such touches within
    ''' 500 ms reset zoom.
    ''' </summary>
    Dim touchTick As Integer = 0
    ''' <summary>
    ''' Previous position of the second finger, the reference for pan deltas.
    ''' </summary>
    Dim firstTouchPos As Point
#End Region

#Region "Function Local Class"
    ''' <summary>
    ''' Built on first use and reused; later runs only change the radius at one end.
    ''' </summary>
    Dim sbOnHighLight As Storyboard
    Dim sbOffHighLight As Storyboard
#End Region

#Region "Function Screen Init"
    ''' <summary>
    ''' Captures the chosen screen before the window is shown, so the bitmap holds what was on
    ''' screen and not the canvas. The toolbar is moved off screen around the capture so it stays
    ''' out of the image, then put back at its old Top. Errors are reported with a code and
    ''' swallowed.
    ''' </summary>
    Public Sub New(ByVal scrIndex As Integer, ByVal isDrawMode As Boolean, Optional ByVal IsCallZoomit As Boolean = False, Optional ByVal StartArea As Rect = Nothing, Optional ByVal StartRatio As Double = 0)
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        Try
            ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
            IsToolbarShow = toolbar_IsUseable
            If IsCallZoomit Then
                CallZoomit = True
                CallZoomit_StartArea = StartArea
                CallZoomit_StartRatio = StartRatio
                ' A zoom call never shows the toolbar.
                IsToolbarShow = False
            End If
            Dim oldScrTop As Double
            If IsToolbarShow Then
                oldScrTop = _toolBar.Top
                toolBarShowStatus(False, 0)
            End If

            screenRect = New Rect(System.Windows.Forms.Screen.AllScreens(scrIndex).Bounds.X, System.Windows.Forms.Screen.AllScreens(scrIndex).Bounds.Y, System.Windows.Forms.Screen.AllScreens(scrIndex).Bounds.Width, System.Windows.Forms.Screen.AllScreens(scrIndex).Bounds.Height)


            ' The whole screen rectangle is captured into screenImg, which later becomes the
            ' background.
            Dim SCCap As New screenCaptureGDI
            screenImg = SCCap.CaptureBMP(screenRect)

            screenIndex = scrIndex

            ' The zoom-percentage label and the capture flash start invisible; only their fade
            ' animations show them.
            grdRatio.Opacity = 0
            rectScreen.Opacity = 0
            IsStartDrawMode = isDrawMode

            If IsToolbarShow Then
                toolBarShowStatus(True, oldScrTop)
            End If
            blackBoard_Style.Visibility = Windows.Visibility.Hidden
            blackBoard_Nukber.Visibility = Windows.Visibility.Hidden
        Catch ex As Exception
            MtrMsg("E-69312" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares ink and undo before ContentRendered runs InitSet. Pressure is honoured and curve
    ''' fitting is on until InitSet applies the stored setting.
    ''' </summary>
    Private Sub frmCanvas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            inkCanvas1.DefaultDrawingAttributes.IgnorePressure = False
            inkCanvas1.DefaultDrawingAttributes.FitToCurve = True
            ' The command stack holds the same StrokeCollection that the handlers below watch, so
            ' undo and redo act on the live ink.
            _cmdStack = New CommandStack(inkCanvas1.Strokes, inkCanvas1)

            AddHandler inkCanvas1.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged
            AddHandler inkCanvas1.SelectionMoving, AddressOf Strokes_Moving
            AddHandler inkCanvas1.SelectionResizing, AddressOf Strokes_Resizing
            ' Mouse up ends a gesture by raising _editingOperationCount.
            AddHandler inkCanvas1.MouseUp, AddressOf MyInkCanvas_mouseUp

            ' Nearest-neighbour scaling keeps screen pixels as sharp blocks when zoomed instead of
            ' blurring them.
            RenderOptions.SetBitmapScalingMode(imgBackground, Windows.Media.BitmapScalingMode.NearestNeighbor)

            imgBackground.Source = BitmapToBitmpaImage(screenImg)
            ' The grid starts at the window size; Magnification later resizes it to screen size
            ' times scale.
            mainGrd.Width = Width
            mainGrd.Height = Height

        Catch ex As Exception
            MtrMsg("E-69313" & vbCrLf & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Runs once the window is drawn: applies stored settings, prepares the board, then brings the
    ''' toolbar forward. is_My_Loaded is set even after an error, so key input is not blocked for
    ''' good.
    ''' </summary>
    Private Sub frmCanvas_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            InitSet()
            BlackboardSetting()

#Disable Warning BC42016 ' 隱含轉換 'Double' 至 'Integer'。
            If IsToolbarShow Then
                ' Dropping and raising Topmost again, with pending messages processed in between,
                ' puts the toolbar back above the new full-screen canvas. Owner then ties the
                ' toolbar to this window.
                _toolBar.Topmost = False
                MyDoEvents()
                _toolBar.Topmost = True
                _toolBar.Owner = Me
                _toolBar.StartMode()

                ' Shows the mode that InitSet restored on the toolbar.
                If IsMakerMode Then
                    _toolBar.SelectedButton("marker", 0)
                Else
                    _toolBar.SelectedButton("pen", 0)
                End If
            End If

            Me.Activate()
            Me.Focus()
#Enable Warning BC42016 ' 隱含轉換 'Double' 至 'Integer'。

        Catch ex As Exception
            MtrMsg("E-69314" & vbCrLf & ex.Message)
        End Try

        is_My_Loaded = True
    End Sub
#End Region

#Region "Function Screen Init Settting"
    ''' <summary>
    ''' Loads pen width, marker width, colour and marker mode from the registry, then picks a start
    ''' mode: animated zoom at the cursor, a zoom-call start with the cursor moved into place, or
    ''' plain writing. The widths must be stored before IsMakerMode reloads them, and ChangeColor
    ''' must set penColor before IsMakerMode reads it.
    ''' </summary>
    Private Sub InitSet()
        Dim sTmp As String
        Try
            sTmp = ReadRegKey("CU", "Software\ICanZoomit", "ph", True)
            ' A missing, non-numeric or below-1 pen width falls back to 3; ChangePenWidth then
            ' clamps the value to 1–50.
            If sTmp = "" OrElse Not IsNumeric(sTmp) OrElse CInt(sTmp) < 1 Then
                sTmp = "3"
            End If
            _penWidth = CDbl(sTmp)
            ChangePenWidth(Me, CDbl(sTmp))

            sTmp = ReadRegKey("CU", "Software\ICanZoomit", "mh", True)
            ' A missing or below-1 marker width falls back to 15; it is applied only when marker
            ' mode is switched on.
            If sTmp = "" OrElse CInt(sTmp) < 1 Then
                sTmp = "15"
            End If
            _MakerWidth = CDbl(sTmp)

            sTmp = ReadRegKey("CU", "Software\ICanZoomit", "pc", True)
            If sTmp = "" Then
                ' With no stored colour the pen starts red; ChangeColor also sets the alpha for
                ' the current mode.
                ChangeColor(Colors.Red)
            Else
                ChangeColor(StringToMediaColor(sTmp))
            End If

            inkCanvas1.DefaultDrawingAttributes.FitToCurve = IsFitToCurve

            ' Applied before any start mode, because setting IsMakerMode reloads the marker width
            ' and the marker alpha on top of the pen values above, and colour changes are ignored
            ' once moving mode is on.
            If ReadRegKey("CU", "Software\ICanZoomit", "isMaker", True) = "-1" Then
                IsMakerMode = True
            End If

            mainGrd.RenderTransform = CanvasScale
            Me.ForceCursor = True
            ' ForceCursor makes the window's cursor win over the cursors of child elements such as
            ' the InkCanvas.
            Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)

            If Not IsStartDrawMode Then
                sTmp = ReadRegKey("CU", "Software\ICanZoomit", "InitZoom", True)
                ' An initial zoom that cannot be read or lies outside 1 to MaxMag falls back to
                ' 2.0.
                If sTmp = "" OrElse Not IsNumeric(sTmp) OrElse CDbl(sTmp) < 1 OrElse CDbl(sTmp) > MaxMag Then
                    sTmp = "2.0"
                End If
                InitScale = CDbl(sTmp)

                Call MovingModeStart()

                Dim pt As New Win32Point
                GetCursorPos(pt)

                ' The scale centre is the cursor in window coordinates, so the opening zoom grows
                ' from the pointer. ScaleAnimation_Complete resets it to 0 once the margin takes
                ' over positioning.
                CanvasScale.CenterX = pt.X - screenRect.Left
                CanvasScale.CenterY = pt.Y - screenRect.Top

                ' 250 ms animation from 1 to the stored zoom.
                Call ScaleAnimation(250, CDbl(sTmp))

            ElseIf CallZoomit Then
                Dim pt As New Win32Point
                GetCursorPos(pt)
                ' Places the cursor at its offset from the start area's corner, scaled by the
                ' start ratio. Example: screen X 0, ratio 2, start area X 100 and cursor at 300
                ' give 300*2 - 100*2 = 400.
                SetCursorPos(screenRect.X + (pt.X - screenRect.X) * CallZoomit_StartRatio - (CallZoomit_StartArea.X - screenRect.X) * CallZoomit_StartRatio, screenRect.Y + (pt.Y - screenRect.Y) * CallZoomit_StartRatio - (CallZoomit_StartArea.Y - screenRect.Y) * CallZoomit_StartRatio)

                InitScale = 1
                Magnification = InitScale
                Call ChangeWritingMode()
                Me.Activate()
                Me.Focus()

            Else
                Call ChangeWritingMode()
            End If


        Catch ex As Exception
            MtrMsg(ex.Message)
        End Try
    End Sub

#End Region

#Region "Function Screen Close"
    ''' <summary>
    ''' Saves what a later canvas can bring back: screen ink and background in shared fields, board
    ''' pages and page number, and the pen, marker, colour, highlight and screen settings in the
    ''' registry. IsTaskStop is set first so the moving task stops moving the grid during teardown.
    ''' </summary>
    Private Sub frmCanvas_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' 中斷移動視窗
        IsTaskStop = True

        Me.Cursor = Nothing

        Try
            ' With the board open inkCanvas1 holds the board's ink: the screen ink is swapped back.
            If blackBoard.IsShow(True) Then blackBoard.IsShow(True) = False
            ' Ink and background are saved only when there is ink, so closing an empty canvas
            ' keeps the values saved earlier for GetRecentWrite.
            If inkCanvas1.Strokes.Count > 0 Then
                LastWindowStrokes = PageWorker.StrokeToData(inkCanvas1.Strokes)
                ' Cloned because screenImg is disposed a few lines below.
                LastWindowBgImage = screenImg.Clone
            End If

            LastBlackBoardStrokes = blackBoard.getBlackboardData
            LastBlackBoardNo = blackBoard.SelectedBlackBoard

            ' -1 is the value InitSet tests for when it restores marker mode.
            If IsMakerMode Then
                WriteRegKey("CU", "Software\ICanZoomit", "isMaker", "-1", True)
            Else
                WriteRegKey("CU", "Software\ICanZoomit", "isMaker", "0", True)
            End If

            WriteRegKey("CU", "Software\ICanZoomit", "ph", CStr(_penWidth), True)
            WriteRegKey("CU", "Software\ICanZoomit", "mh", CStr(_MakerWidth), True)
            WriteRegKey("CU", "Software\ICanZoomit", "pc", ColorToString(inkCanvas1.DefaultDrawingAttributes.Color), True)

            WriteRegKey("CU", "Software\ICanZoomit", "HighLight_opa", CStr(HighLightInfo.BgAlpha), True)
            WriteRegKey("CU", "Software\ICanZoomit", "HighLight_Radius", CStr(HighLightInfo.Radius), True)

            WriteRegKey("CU", "Software\ICanZoomit", "recentScreenIndex", CStr(screenIndex), True)

            screenImg.Dispose()
            screenImg = Nothing

            _cmdStack.Clear()

            If IsToolbarShow Then
                ' Owner is cleared before StopMode so that the toolbar window outlives this one.
                _toolBar.Owner = Nothing
                _toolBar.StopMode()
            End If

        Catch ex As Exception
            MtrMsg("E-69315" & vbCrLf & ex.Message)
        End Try
    End Sub


    Private Sub frmCanvas_Closed(sender As Object, e As EventArgs) Handles Me.Closed
    End Sub

    ''' <summary>
    ''' Hides the toolbar by moving it 3000 units above this screen's top instead of closing it, so
    ''' captures leave it out. Callers save Top first and pass it back to show it again. Without a
    ''' toolbar it does nothing.
    ''' </summary>
    Private Sub toolBarShowStatus(ByVal status As Boolean, ByVal showTopPos As Double)
        If IsToolbarShow Then
            If Not status Then
                _toolBar.Top = screenRect.Y - 3000
            Else
                _toolBar.Top = showTopPos
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops the moving task before closing.
    ''' </summary>
    Public Sub MyExit()
        IsTaskStop = True
        Me.Close()
    End Sub
#End Region

#Region "Function Screen Magnification (Zoom/Reset)"
    ''' <summary>
    ''' Animates the grid scale from 1 to ratio over runSec, which is used as milliseconds.
    ''' FillBehavior.Stop hands the property back to its base value at the end, and the Completed
    ''' handler then sets Magnification, which applies the same scale together with the grid size
    ''' and margin.
    ''' </summary>
    Private Sub ScaleAnimation(ByVal runSec As Double, ByVal ratio As Double)

        Dim xAnimation As New DoubleAnimation()
        Dim yAnimation As New DoubleAnimation()

        ' set
        xAnimation.From = 1
        xAnimation.To = ratio
        xAnimation.Duration = TimeSpan.FromMilliseconds(runSec)
        xAnimation.FillBehavior = FillBehavior.Stop

        yAnimation.From = 1
        yAnimation.To = ratio
        yAnimation.Duration = TimeSpan.FromMilliseconds(runSec)
        yAnimation.FillBehavior = FillBehavior.Stop

        'add to StoryBoard
        Dim boardTotal As New Storyboard()
        boardTotal.Children.Add(xAnimation)
        Storyboard.SetTargetName(xAnimation, "mainGrd")
        Storyboard.SetTargetProperty(xAnimation, New PropertyPath("RenderTransform.ScaleX"))

        boardTotal.Children.Add(yAnimation)
        Storyboard.SetTargetName(yAnimation, "mainGrd")
        Storyboard.SetTargetProperty(yAnimation, New PropertyPath("RenderTransform.ScaleY"))

        'exec
        AddHandler boardTotal.Completed, AddressOf ScaleAnimation_Complete
        ' Beginning with this window resolves the target name mainGrd in the window's name scope.
        boardTotal.Begin(Me)
    End Sub

    ''' <summary>
    ''' The Magnification setter places the view through the margin, so the scale centre returns to
    ''' the origin before the final scale is applied.
    ''' </summary>
    Private Sub ScaleAnimation_Complete(sender As Object, e As EventArgs)
        CanvasScale.CenterX = 0
        CanvasScale.CenterY = 0

        Magnification = InitScale

        Me.Activate()
        Me.Focus()
    End Sub
#End Region

#Region "Function Screen Change Active Status"
    Private Sub frmCanvas_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        frmActiveStatus(True)
    End Sub
    Private Sub frmCanvas_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        frmActiveStatus(True)
    End Sub


    Private Sub frmCanvas_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
        frmActiveStatus(False)
    End Sub
    Private Sub frmCanvas_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus
        frmActiveStatus(False)
    End Sub
    ''' <summary>
    ''' Shows FocusLayer only when the canvas is inactive and there is no toolbar; with a toolbar
    ''' the layer is only ever hidden here. During area selection it stays hidden.
    ''' </summary>
    Private Sub frmActiveStatus(ByVal IsFocused As Boolean)
        If IsCaptureSelectMode Then
            FocusLayer.Visibility = Windows.Visibility.Hidden
            Exit Sub
        End If
        If Not IsFocused Then
            If IsToolbarShow Then
                If FocusLayer.Visibility = Windows.Visibility.Visible Then
                    FocusLayer.Visibility = Windows.Visibility.Hidden
                End If
            Else
                FocusLayer.Visibility = Windows.Visibility.Visible
            End If
        Else
            FocusLayer.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
#End Region

#Region "Function Screen Moving Checked"
    ''' <summary>
    ''' Clears the text and icon flags and stops the moving task. Mode switches call it first so
    ''' that the old mode flags do not stay set.
    ''' </summary>
    Private Sub InitFunctionMode()

        IsTextInputMode = False
        IsCheckIconMode = False
        IsNumIconMode = False

        Call MovingModeStop()
    End Sub

#End Region

#Region "Function Screen Status"

    ''' <summary>
    ''' True only when the IsFitToCurve registry value is empty or missing; any stored value turns
    ''' curve fitting off.
    ''' </summary>
    Public ReadOnly Property IsFitToCurve As Boolean
        Get
            If ReadRegKey("CU", "Software\ICanZoomit", "IsFitToCurve", True) = "" Then
                IsFitToCurve = True
            Else
                IsFitToCurve = False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The getter reads the live ScaleX. The setter clamps to 1–MaxMag, scales and resizes the
    ''' grid, shifts its margin so the point under the mouse stays put, then clamps the margin so
    ''' the grid still covers the screen. When CallZoomit is set, the setter changes nothing.
    ''' </summary>
    Public Property Magnification() As Double
        Get
            Return CanvasScale.ScaleX
        End Get
        Set(value As Double)
            Dim org_pos As Point

            If CallZoomit Then Exit Property

            If value < 1 Then
                value = 1
            ElseIf value > MaxMag Then
                value = MaxMag
            End If

            Dim ct As ScaleTransform = CanvasScale.Clone()
            Dim margin As Thickness = Me.mainGrd.Margin

            Try
                ' 計算主要轉換之後的 Margin 位置
                org_pos = Mouse.GetPosition(Me)
                ' ct now holds the change in scale, not a scale.
                ct.ScaleX = value - ct.ScaleX
                ct.ScaleY = value - ct.ScaleY

                ' 變更主要 mainGrd 的 ScaleTransform & size & margin
                SetMainGridScale(value)
                SetMainGridSize(screenRect.Width * value, screenRect.Height * value)

                ' 由於前面更新 size, 因此 size.width 及 size.height 包含更新後的變更
                margin.Left -= org_pos.X * ct.ScaleX
                margin.Top -= org_pos.Y * ct.ScaleY

                ' The grid may not leave a gap at the left or top edge.
                If margin.Left > 0 Then
                    margin.Left = 0
                End If
                If margin.Top > 0 Then
                    margin.Top = 0
                End If
                ' Nor at the right or bottom: a grid that would end short of the screen slides
                ' back. Example: width 1920 at 1.2 is 2304, and a Left of -500 ends at 1804, so
                ' Left becomes -384.
                If margin.Left + mainGrd.Width < screenRect.Width Then
                    margin.Left = margin.Left + (screenRect.Width - (margin.Left + mainGrd.Width))
                End If
                If margin.Top + mainGrd.Height < screenRect.Height Then
                    margin.Top = margin.Top + (screenRect.Height - (margin.Top + mainGrd.Height))
                End If

                ' The format "###" shows whole percent, for example 1.2 gives 120%; the label then
                ' fades out.
                labRatio.Content = Format(Magnification * 100, "###") & "%"
                Call WpfStoryBoard.FadeInOutAnimation(grdRatio, 1, 0, 2, Nothing, FillBehavior.Stop)

                ' 配合更新 Margin
                SetMainGridMargin(margin) ' 指定正向增加時，新 margin 大小.
            Catch
            End Try
        End Set
    End Property

#End Region

#Region "Function Screen Change Color / PenWidth"
    ''' <summary>
    ''' Ignored in moving, select and erase modes, so colour keys there leave the pen as it is.
    ''' Alpha is forced to 60 for the marker and 255 for the pen, so the alpha of the colour passed
    ''' in has no effect. Updates the ink, the cursor and the toolbar swatch.
    ''' </summary>
    Public Sub ChangeColor(ByVal c As Color)
        If IsMovingMode OrElse CanvasEditingMode = InkCanvasEditingMode.Select Or CanvasEditingMode = InkCanvasEditingMode.EraseByStroke Then
            Exit Sub
        End If

        If IsMakerMode Then
            c.A = 60
        Else
            c.A = 255
        End If

        penColor = New SolidColorBrush(c)

        inkCanvas1.DefaultDrawingAttributes.Color = c
        Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)

        If IsToolbarShow Then
            _toolBar.SelectedPenColor = c
        End If
    End Sub

    ''' <summary>
    ''' Clamps to 1–50 and sets the ink tip. Pen tips, and marker tips when penHeigthHighLighter is
    ''' set, get a height of width times penHeigthRatio; other marker tips are square. The value is
    ''' stored for the current mode and echoed to the toolbar unless the toolbar sent it, so the
    ''' change is not fed back to its source.
    ''' </summary>
    Public Sub ChangePenWidth(ByVal sender As Object, penWidth As Double)
        If penWidth < 1 Then
            penWidth = 1
        ElseIf penWidth > 50 Then
            penWidth = 50
        End If

        inkCanvas1.DefaultDrawingAttributes.Width = penWidth
        If Not IsMakerMode OrElse penHeigthHighLighter Then
            inkCanvas1.DefaultDrawingAttributes.Height = penWidth * penHeigthRatio
        Else
            inkCanvas1.DefaultDrawingAttributes.Height = penWidth
        End If


        If IsMakerMode Then
            _MakerWidth = penWidth
        Else
            _penWidth = penWidth
        End If

        PenWidthSameCursor()

        If IsToolbarShow AndAlso sender IsNot _toolBar Then
            _toolBar.ChangePenThickness = penWidth
        End If
    End Sub

    ''' <summary>
    ''' Only ink and text modes get a cursor sized to the pen; other modes keep theirs.
    ''' </summary>
    Private Sub PenWidthSameCursor()
        If CanvasEditingMode = InkCanvasEditingMode.Ink OrElse IsTextInputMode Then
            Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)
        End If
    End Sub

    ''' <summary>
    ''' Switching reloads the saved width for that mode and reapplies the current colour, so the
    ''' alpha becomes 60 or 255. In an icon mode it also runs the M or P hotkey, which calls
    ''' ChangeWritingMode and clears the icon flags before setting IsMakerMode again, so the nested
    ''' call ends without recursing further.
    ''' </summary>
    Public Property IsMakerMode() As Boolean
        Get
            IsMakerMode = _IsMakerMode
        End Get
        Set(value As Boolean)
            _IsMakerMode = value

            If value Then
                ChangePenWidth(Me, _MakerWidth)
            Else
                ChangePenWidth(Me, _penWidth)
            End If

            ChangeColor(CType(penColor, SolidColorBrush).Color)

            If IsCheckIconMode OrElse IsNumIconMode Then
                If value Then
                    ShotKeyProcess(False, False, "M")
                Else
                    ShotKeyProcess(False, False, "P")
                End If
            End If
        End Set
    End Property

#End Region

#Region "Function Screen Change Edit Mode"

    ''' <summary>
    ''' Sets the InkCanvas mode and picks a cursor: highlight hides it; text, moving and ink use
    ''' CreateCursor, which draws the shape for the active mode; select and erase use the default.
    ''' Other values keep the current cursor.
    ''' </summary>
    Public Property CanvasEditingMode() As InkCanvasEditingMode
        Get
            Return inkCanvas1.EditingMode
        End Get
        Set(value As InkCanvasEditingMode)
            inkCanvas1.EditingMode = value
            If IsHighLightMode Then
                Me.Cursor = Cursors.None
            ElseIf IsTextInputMode Then
                Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)
            ElseIf IsMovingMode Then
                Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)
            ElseIf value = InkCanvasEditingMode.Ink Then
                Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)
            ElseIf value = InkCanvasEditingMode.Select Then
                Me.Cursor = Nothing
            ElseIf value = InkCanvasEditingMode.EraseByStroke Then
                Me.Cursor = Nothing
            End If

        End Set
    End Property

#Disable Warning BC42016 ' 隱含轉換 'String' 至 'Double'。
    ''' <summary>
    ''' Returns to freehand ink. In highlight mode it only turns highlight off. penMode "marker"
    ''' turns marker on, any other text turns it off, and Nothing keeps the current choice.
    ''' </summary>
    Public Sub ChangeWritingMode(Optional ByVal penMode As String = Nothing)

        If IsHighLightMode Then
            changeHighLightMode()
            Exit Sub
        End If

        Call InitFunctionMode()

        CanvasEditingMode = InkCanvasEditingMode.Ink

        If Not penMode Is Nothing Then
            If penMode = "marker" Then
                IsMakerMode = True
            Else
                IsMakerMode = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the ink, board pages and background saved by the last closed canvas, asking first
    ''' when current ink would be lost. Recording is off during the reload and the history is
    ''' cleared, so undo cannot remove the restored ink.
    ''' </summary>
    Public Sub GetRecentWrite()
        If LastWindowStrokes Is Nothing Then
            MtrMsg(res.m96)
            Exit Sub
        End If

        If inkCanvas1.Strokes.Count > 0 Then
            If MtrConfirmMsg(res.m97, MsgBoxStyle.YesNo) = Windows.MessageBoxResult.No Then
                Exit Sub
            End If
        End If

        _isReUndo = False
        _cmdStack.Clear()
        inkCanvas1.Strokes.Clear()
        If LastWindowStrokes.Count > 0 Then
            PageWorker.DataToStroke(LastWindowStrokes, inkCanvas1)
        End If

        If blackBoard.IsShow(True) Then
            blackBoard.IsShow(False) = False
        End If

        blackBoard.setBlackboardData = LastBlackBoardStrokes.Clone

        _isReUndo = True


        IsMakerMode = False
        ChangeWritingMode()
        If IsToolbarShow Then
            _toolBar.SelectedButton("pen", 0)
        End If


        imgBackground.Source = BitmapToBitmpaImage(LastWindowBgImage)
        ' The old capture is disposed and a clone kept, so LastWindowBgImage stays a separate
        ' bitmap and Closing can dispose screenImg.
        screenImg.Dispose()
        screenImg = LastWindowBgImage.Clone
    End Sub

    ''' <summary>
    ''' Shows an inverted copy of the capture and inverts the RGB of each stroke, keeping its alpha.
    ''' Example: red 255,0,0 becomes 0,255,255. Text and shape strokes go through their own colour
    ''' properties; they are matched by exact type name, so any other type goes through
    ''' DrawingAttributes.
    ''' </summary>
    Public Sub InvertColor()
        imgBackground.Source = BitmapToBitmpaImage(InvertBitmap(screenImg))

        Dim tmpColor As Color

        If inkCanvas1.Strokes.Count > 0 Then
            For i As Integer = 0 To inkCanvas1.Strokes.Count - 1
                If inkCanvas1.Strokes(i).GetType.Name = "textStroke" Then
                    tmpColor = CType(inkCanvas1.Strokes(i), textStroke).TextFontColor
                    tmpColor.R = 255 - tmpColor.R
                    tmpColor.G = 255 - tmpColor.G
                    tmpColor.B = 255 - tmpColor.B

                    CType(inkCanvas1.Strokes(i), textStroke).TextFontColor = tmpColor

                Else
                    tmpColor = inkCanvas1.Strokes(i).DrawingAttributes.Color
                    tmpColor.R = 255 - tmpColor.R
                    tmpColor.G = 255 - tmpColor.G
                    tmpColor.B = 255 - tmpColor.B

                    Select Case inkCanvas1.Strokes(i).GetType.Name
                        Case "Stroke_Ellipse"
                            CType(inkCanvas1.Strokes(i), Stroke_Ellipse).ChangeColor = tmpColor
                        Case "Stroke_Tetragon"
                            CType(inkCanvas1.Strokes(i), Stroke_Tetragon).ChangeColor = tmpColor
                        Case "Stroke_Line"
                            CType(inkCanvas1.Strokes(i), Stroke_Line).ChangeColor = tmpColor
                        Case Else
                            inkCanvas1.Strokes(i).DrawingAttributes.Color = tmpColor
                    End Select

                End If
            Next i
        End If


    End Sub

    ''' <summary>
    ''' Routes a key in priority order: a focused text box keeps its keys, with Ctrl+Up/Down
    ''' resizing its font; digits in number-icon mode set the next number; Up/Down act as wheel
    ''' steps; the zoom and draw hotkeys close the canvas; anything else goes to ShotKeyProcess and
    ''' is marked handled so the InkCanvas does not see it.
    ''' </summary>
    Public Sub frmCanvas_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If Not is_My_Loaded Then Exit Sub

        If txtCanvas.GetSelectedElements.Count > 0 Then
            If txtCanvas.GetSelectedElements(0).GetType.Name = "TextBox" Then
                If CType(txtCanvas.GetSelectedElements(0), TextBox).IsKeyboardFocused Then
                    If Keyboard.IsKeyDown(Key.LeftCtrl) AndAlso e.Key = Key.Up Then
                        CType(txtCanvas.GetSelectedElements(0), TextBox).FontSize += textSizeStep
                        Exit Sub

                    ElseIf Keyboard.IsKeyDown(Key.LeftCtrl) AndAlso e.Key = Key.Down Then
                        CType(txtCanvas.GetSelectedElements(0), TextBox).FontSize -= textSizeStep
                        Exit Sub
                    End If
                    Exit Sub
                End If
            End If
        ElseIf IsNumIconMode Then
            ' Key names "D5" and "NumPad5" both reduce to "5": uppercase, remove every D, then
            ' remove "NUMPA".
            Dim tmp As String = Replace(Replace(UCase(e.Key.ToString), "D", ""), "NUMPA", "")
            If IsNumeric(tmp) Then
                ' Digits append to form a number of up to two places. Example: 1 then 2 gives 12;
                ' a further 3 would make 123, which exceeds 99, so the number restarts at 3.
                If _IsAddCurrentNum Then
                    _CurrentNumerber = CInt(tmp)
                Else
                    _CurrentNumerber = CInt(_CurrentNumerber.ToString & tmp)
                    If _CurrentNumerber > 99 Then
                        _CurrentNumerber = CInt(tmp)
                    End If
                End If

                _IsAddCurrentNum = False

                ' Width 0 because the number-icon cursor sets its own size.
                Me.Cursor = CreateCursor(0, penColor)
                Exit Sub
            End If
        End If

        If e.Key = Key.Up Then
            Dim args As MouseWheelEventArgs
            ' A delta of +1 or -1 satisfies the wheel handler's sign tests, so without modifiers
            ' Up zooms in by 0.2 and Down zooms out.
            args = New MouseWheelEventArgs(Mouse.PrimaryDevice, 0, 1)
            Call frmCanvas_PreviewMouseWheel(Me, args)
            Exit Sub
        ElseIf e.Key = Key.Down Then
            Dim args As MouseWheelEventArgs
            args = New MouseWheelEventArgs(Mouse.PrimaryDevice, 0, -1)
            Call frmCanvas_PreviewMouseWheel(Me, args)
            Exit Sub
        End If

        Dim IsCtrlPress As Boolean = False
        Dim IsShiftPress As Boolean = False
        Dim CharKey As String = ""


        Dim tmpKey As String = inputKeyToShotKey(UCase(e.Key.ToString))
        ' The keys that opened the canvas close it again.
        If tmpKey = FncKeyTable("Zoom") OrElse tmpKey = FncKeyTable("Draw") Then
            MyExit()
            Exit Sub
        ElseIf FncKeyTable("InvertColor") = tmpKey Then
            InvertColor()
            Exit Sub

        Else
            If HotKey.GetPressKeysToShotkeys(IsCtrlPress, IsShiftPress, CharKey) Then
                Call ShotKeyProcess(IsCtrlPress, IsShiftPress, CharKey)
            End If

            e.Handled = True
        End If

    End Sub

#Disable Warning BC42016 ' 隱含轉換 'String' 至 'Double'。

    ''' <summary>
    ''' Hotkeys also run on release. When no hotkey combination is held, an inking toolbar returns
    ''' to plain pen or marker, dropping the shape that a held Shift, Ctrl or Tab had chosen.
    ''' Releasing Ctrl in highlight mode hides the red crosshair again.
    ''' </summary>
    Private Sub frmCanvas_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp

        If Not is_My_Loaded Then Exit Sub

        If txtCanvas.GetSelectedElements.Count > 0 Then
            If txtCanvas.GetSelectedElements(0).GetType.Name = "TextBox" Then
                If CType(txtCanvas.GetSelectedElements(0), TextBox).IsKeyboardFocused Then
                    Exit Sub
                End If
            End If
        ElseIf IsNumIconMode Then
            ' Top-row digit names such as "D5" become numeric here; those digits were already
            ' handled on key down.
            Dim tmp As String = Replace(e.Key.ToString, "D", "")
            If IsNumeric(tmp) Then
                Exit Sub
            End If
        End If

        If IsHighLightMode AndAlso e.Key = Key.LeftCtrl Then
            Me.Cursor = Cursors.None
        End If

        Dim IsCtrlPress As Boolean = False
        Dim IsShiftPress As Boolean = False
        Dim CharKey As String = ""

        If HotKey.GetPressKeysToShotkeys(IsCtrlPress, IsShiftPress, CharKey) Then
            Call ShotKeyProcess(IsCtrlPress, IsShiftPress, CharKey)
        Else
            If IsToolbarShow AndAlso CanvasEditingMode = InkCanvasEditingMode.Ink Then
                If _toolBar.GetPenType = "pen" Then
                    _toolBar.SelectedButton("pen", 0)
                Else
                    _toolBar.SelectedButton("marker", 0)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps a hotkey combination to an action. First, with the toolbar inking, held modifiers
    ''' preselect a shape on it (Ctrl+Shift arrow line, Shift line, Ctrl rectangle, Tab circle, Alt
    ''' for the dotted variant). Then one action runs: Shift+Ctrl for recent ink or area capture,
    ''' Ctrl for undo, redo, copy, paste or save, Shift+K for the board, and single keys for modes,
    ''' colours, centring, deleting and Esc. Most actions are blocked in highlight mode.
    ''' </summary>
    Sub ShotKeyProcess(ByVal isCtrl As Boolean, ByVal isShift As Boolean, ByVal charKey As String)
        Dim tmpMode As Integer
        Dim pt As New System.Drawing.Point

        If Not is_My_Loaded Then Exit Sub

        If IsToolbarShow AndAlso CanvasEditingMode = InkCanvasEditingMode.Ink Then
            tmpMode = 0
            ' tmpMode 1 selects the dotted variant.
            If Keyboard.IsKeyDown(Key.LeftAlt) Then tmpMode = 1

            If isShift And isCtrl Then
                _toolBar.SelectedButton("line_Arrow", tmpMode)
            ElseIf isShift Then
                _toolBar.SelectedButton("line", tmpMode)
            ElseIf isCtrl Then
                _toolBar.SelectedButton("rect", tmpMode)
            ElseIf charKey = "TAB" Then
                _toolBar.SelectedButton("circle", tmpMode)
            ElseIf _toolBar.GetPenType = "pen" Then
                _toolBar.SelectedButton("pen", 0)
            Else
                _toolBar.SelectedButton("marker", 0)
            End If
        End If

        ' Shift + Ctrl
        If isShift AndAlso isCtrl Then
            If charKey = "R" Then
                Call GetRecentWrite()
                Exit Sub
            ElseIf charKey = "C" Then
                Call BeginAreaSelect()
                Exit Sub
            End If


        ElseIf isCtrl Then
            If Not IsHighLightMode AndAlso charKey = "Z" Then
                Call Undo(Me, Nothing)
                Exit Sub
            ElseIf Not IsHighLightMode AndAlso charKey = "Y" Then
                Call Redo(Me, Nothing)
                Exit Sub
            ElseIf Not IsHighLightMode AndAlso charKey = "C" Then

                ' Ctrl+C copies the screen when nothing is selected, otherwise the selected
                ' strokes.
                If inkCanvas1.GetSelectedStrokes.Count = 0 Then
                    Call ScreenCapture(False)
                Else
                    Call StrokeToClipBoard()
                End If

                Exit Sub
            ElseIf Not IsHighLightMode AndAlso charKey = "V" Then
                Call ClipboardToStroke()
                Exit Sub

            ElseIf charKey = "S" Then
                Call ScreenCapture(True)
                Exit Sub

            ElseIf charKey = "" AndAlso IsHighLightMode Then
                Me.Cursor = CreateCursor(15, New SolidColorBrush(Colors.Red))
                Exit Sub
            End If
        ElseIf isShift Then
            If Not IsHighLightMode AndAlso charKey = "K" Then
                Call BlackboardShow()
                ' The board toggles and its undo history is cleared, then writing resumes with the
                ' pen.
                Call ChangeWritingMode()
                IsMakerMode = False

                If IsToolbarShow Then
                    _toolBar.SelectedButton("pen", 0)
                End If

                Exit Sub
            End If

        Else
            If Not IsHighLightMode AndAlso charKey = "P" Then
                Call ChangeWritingMode()
                IsMakerMode = False

                If IsToolbarShow Then
                    _toolBar.SelectedButton("pen", 0)
                End If
                Exit Sub

            ElseIf Not IsHighLightMode AndAlso charKey = "M" Then
                Call ChangeWritingMode()
                IsMakerMode = True

                If IsToolbarShow Then
                    _toolBar.SelectedButton("marker", 0)
                End If
                Exit Sub

            ElseIf Not IsHighLightMode AndAlso charKey = "S" Then
                Call InitFunctionMode()

                CanvasEditingMode = InkCanvasEditingMode.Select

                If IsToolbarShow Then
                    _toolBar.SelectedButton("lasso", 0)
                End If
                Exit Sub

            ElseIf Not IsHighLightMode AndAlso charKey = "T" Then
                Call InitFunctionMode()

                IsTextInputMode = True
                CanvasEditingMode = InkCanvasEditingMode.None

                If IsToolbarShow Then
                    _toolBar.SelectedButton("textBox", 0)
                End If

#Disable Warning BC42016 ' 隱含轉換 'Double' 至 'Integer'。
            ElseIf Not IsHighLightMode AndAlso charKey = "D" Then
                Call InitFunctionMode()

                CanvasEditingMode = InkCanvasEditingMode.EraseByStroke

                If IsToolbarShow Then
                    _toolBar.SelectedButton("eraser", 0)
                End If

            ElseIf Not IsHighLightMode AndAlso charKey = "E" Then
                Call InitFunctionMode()

                ' Clearing raises StrokesChanged, so it is recorded and can be undone.
                inkCanvas1.Strokes.Clear()

            ElseIf Not IsHighLightMode AndAlso charKey = "F6" Then
                Call BeginAddCheckIcon()
            ElseIf Not IsHighLightMode AndAlso charKey = "F7" Then
                Call BeginAddNumIcon()
            ElseIf charKey = "H" Then
                Call changeHighLightMode()
            ElseIf Not IsHighLightMode AndAlso charKey = "W" Then
                Call ChangeColor(Colors.White)
            ElseIf Not IsHighLightMode AndAlso charKey = "K" Then
                Call ChangeColor(Colors.Black)
            ElseIf Not IsHighLightMode AndAlso charKey = "R" Then
                Call ChangeColor(Colors.Red)
            ElseIf Not IsHighLightMode AndAlso charKey = "G" Then
                Call ChangeColor(Colors.Green)
            ElseIf Not IsHighLightMode AndAlso charKey = "B" Then
                Call ChangeColor(Colors.Blue)
            ElseIf Not IsHighLightMode AndAlso charKey = "O" Then
                Call ChangeColor(Colors.Orange)
            ElseIf Not IsHighLightMode AndAlso charKey = "Y" Then
                Call ChangeColor(Colors.Yellow)
            ElseIf Not IsHighLightMode AndAlso charKey = "L" Then
                Call ChangeColor(Colors.Lime)

            ElseIf charKey = "SPACE" Then
                ' Centre of this screen. In moving mode the cursor position drives the pan, so
                ' this also recentres the view.
                pt.X = screenRect.Width / 2 + screenRect.X
                pt.Y = screenRect.Height / 2 + screenRect.Y

                SetCursorPos(pt.X, pt.Y)

            ElseIf charKey = "DELETE" Then
                If inkCanvas1.GetSelectedStrokes.Count > 0 Then
                    inkCanvas1.Strokes.Remove(inkCanvas1.GetSelectedStrokes)
                End If

            ElseIf Keyboard.IsKeyDown(Key.Escape) Then
                ' With EscKey_IsExit, Esc closes the board if it is shown, otherwise the canvas;
                ' without it, Esc steps back like a right-click.
                If EscKey_IsExit Then
                    If blackBoard.IsShow(True) Then
                        BlackboardShow()
                        Exit Sub
                    End If
                    MyExit()
                Else
                    inkCanvas1_PreviewMouseRightButtonUp(Nothing, Nothing)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps the highlight hole centred on the mouse.
    ''' </summary>
    Private Sub frmCanvas_PreviewMouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.PreviewMouseMove
        If IsHighLightMode Then
            clipEllip.Center = e.GetPosition(Me)
        End If

    End Sub

    ''' <summary>
    ''' Shift changes highlight darkness; Ctrl changes highlight radius, icon scale, text size or
    ''' pen width depending on the mode; no modifier zooms in 0.2 steps. The cursor is rebuilt at
    ''' the end because its size follows both zoom and width.
    ''' </summary>
    Private Sub frmCanvas_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        Dim tmpValue As Double
        If Keyboard.IsKeyDown(Key.LeftShift) Then
            If IsHighLightMode Then

                If e.Delta < 0 Then
                    ' Scrolling down adds 0.04 opacity and darkens the surroundings;
                    ' setHighLightAlpha keeps it within 0.1–1.
                    setHighLightAlpha(0.04)
                Else
                    setHighLightAlpha(-0.04)
                End If
                Exit Sub
            End If

        ElseIf Keyboard.IsKeyDown(Key.LeftCtrl) Then
            If IsHighLightMode Then
                If e.Delta < 0 Then
                    setHightLightEllipsSize(-15)
                Else
                    setHightLightEllipsSize(15)
                End If
                Exit Sub
            End If

            ' Ctrl+wheel does nothing in moving mode.
            If IsMovingMode Then Exit Sub

            If IsCheckIconMode Then
                If e.Delta < 0 Then
                    _CurrentCheckIconRatio -= 0.1
                Else
                    _CurrentCheckIconRatio += 0.1
                End If
                ' The ratio is stored at once, so the next icon mode starts at this size.
                WriteRegKey("CU", "Software\ICanZoomit", "ratioCheckIcon", CStr(_CurrentCheckIconRatio), True)
                Me.Cursor = CreateCursor(0, penColor)

            ElseIf IsNumIconMode Then
                If e.Delta < 0 Then
                    _CurrentNumIconRatio -= 0.1
                Else
                    _CurrentNumIconRatio += 0.1
                End If
                WriteRegKey("CU", "Software\ICanZoomit", "ratioNumIcon", CStr(_CurrentNumIconRatio), True)
                Me.Cursor = CreateCursor(0, penColor)
            End If

            Dim textBlock As TextBox = Nothing
            If IsTextInputMode Then
                If txtCanvas.GetSelectedElements.Count > 0 Then
                    If txtCanvas.GetSelectedElements(0).GetType.Name = "TextBox" Then
                        If CType(txtCanvas.GetSelectedElements(0), TextBox).IsKeyboardFocused Then
                            textBlock = CType(txtCanvas.GetSelectedElements(0), TextBox)
                        End If
                    End If
                End If

                ' Text size steps from the shared font object, stays within 10–150 and also
                ' resizes a focused box.
                tmpValue = obj_Font.FontSize

                If e.Delta < 0 Then
                    tmpValue -= textSizeStep
                    If tmpValue < 10 Then
                        tmpValue = 10
                    End If
                Else
                    tmpValue += textSizeStep
                    If tmpValue > 150 Then
                        tmpValue = 150
                    End If
                End If

                obj_Font.FontSize = CSng(tmpValue)
                If Not textBlock Is Nothing Then
                    textBlock.FontSize = tmpValue
                End If
            ElseIf Me.inkCanvas1.EditingMode = InkCanvasEditingMode.Ink Then
                tmpValue = inkCanvas1.DefaultDrawingAttributes.Width

                ' The marker steps twice as far; ChangePenWidth clamps the result to 1–50.
                If e.Delta < 0 Then
                    If IsMakerMode Then
                        tmpValue -= penWidthStep * 2
                    Else
                        tmpValue -= penWidthStep
                    End If
                Else
                    If IsMakerMode Then
                        tmpValue += penWidthStep * 2
                    Else
                        tmpValue += penWidthStep
                    End If
                End If

                Call ChangePenWidth(Me, tmpValue)
            End If

        Else

            If e.Delta < 0 Then
                ' Example: at 4.9, a step up asks for 5.1, which the setter clamps to MaxMag 5.
                If Magnification <= 1 Then Exit Sub
                Magnification -= 0.2
            Else
                If Magnification >= MaxMag Then Exit Sub
                Magnification += 0.2
            End If
        End If

        If IsCheckIconMode OrElse IsNumIconMode Then
            Me.Cursor = CreateCursor(0, penColor)
        Else
            PenWidthSameCursor()
        End If
    End Sub

#End Region

#Region "Function Screen Mouse Cursor setting"
    ''' <summary>
    ''' Draws a cursor image for the current mode into a DrawingVisual and renders it to a square
    ''' bitmap of side w. Highlight gets a w-sized crosshair, text a vertical bar, moving the ring
    ''' cursor, and icon modes an icon preview; otherwise a dot the size of the zoomed pen inside a
    ''' 15-unit crosshair, with rings when isShowDraw is set. Each GoTo leaves the Using block,
    ''' whose Dispose closes the context before rendering.
    ''' </summary>
    Private Function CreateCursor(ByVal w As Double, ByVal brush As SolidColorBrush) As System.Windows.Input.Cursor
        Dim visual As DrawingVisual = New DrawingVisual()

        Using drawingCon As DrawingContext = visual.RenderOpen()
            If IsHighLightMode Then
                drawingCon.DrawLine(New Pen(brush, 2), New Point(0, w / 2), New Point(w, w / 2))
                drawingCon.DrawLine(New Pen(brush, 2), New Point(w / 2, 0), New Point(w / 2, w))
                drawingCon.Close()
                GoTo RenderCursor
            End If

            If IsTextInputMode Then
                ' Example: font size 20 at zoom 1.5 gives a 60-unit square, with the bar drawn
                ' from its centre down.
                w = obj_Font.FontInfo.Size * Magnification * 2

                drawingCon.DrawLine(New Pen(brush, 3), New Point(w / 2, w / 2), New Point(w / 2, w))
                drawingCon.Close()
                GoTo RenderCursor
            End If

            If IsMovingMode Then
                w = DrawDefaultCursor(drawingCon, True)
                drawingCon.Close()
                GoTo RenderCursor
            End If

            If IsCheckIconMode Then
                w = DrawCheckIconCursor(drawingCon, brush)
                GoTo RenderCursor

            ElseIf IsNumIconMode Then
                w = DrawNumIconCursor(drawingCon, brush)
                GoTo RenderCursor
            End If

            Dim circleWidth As Double = 0
            Dim circleCenter As Double = 0

            If CursorSetupInfo.isShowDraw Then
                circleWidth = DrawDefaultCursor(drawingCon, False)
                circleCenter = circleWidth / 2
            End If

            ' Example: pen width 3 at zoom 2 gives a dot 6 across, but the bitmap still gets at
            ' least 15 so the crosshair fits.
            Dim cursorStroke As Double = w * Magnification
            w = w * Magnification
            If w < 15 Then
                w = 15
            End If

            ' The crosshair and the dot share the larger of the two centres.
            If w / 2 > circleCenter Then
                circleCenter = w / 2
            End If

            drawingCon.DrawLine(New Pen(brush, 2), New Point(circleCenter - 15 / 2, circleCenter), New Point(circleCenter + 15 / 2, circleCenter))
            drawingCon.DrawLine(New Pen(brush, 2), New Point(circleCenter, circleCenter - 15 / 2), New Point(circleCenter, circleCenter + 15 / 2))

            drawingCon.DrawEllipse(brush, New Pen(Brushes.Black, 0.1), New Point(circleCenter, circleCenter), cursorStroke / 2, cursorStroke / 2)

            drawingCon.Close()
            ' The bitmap grows to the ring size when that is larger.
            If circleWidth > w Then
                w = circleWidth
            End If
        End Using
RenderCursor:
        ' RenderTargetBitmap takes integer pixel sizes, so w is converted implicitly.
        Dim pngRender As New RenderTargetBitmap(w, w, 96, 96, PixelFormats.Pbgra32)
        pngRender.Render(visual)
        Return MakeCursor(pngRender, w)

    End Function

    ''' <summary>
    ''' Draws two concentric rings, plus a centre dot when isCenterDraw is set, in a square of side
    ''' 30 times sizeRatio, and returns that side. Each radius subtracts half its stroke so the
    ''' ring's outer edge lands on its target. Example: ratio 1 gives side 30, an outer stroke of 5
    ''' at radius 12.5 touching the edge, an inner stroke of 6.25 at radius 6.875, and a dot of
    ''' radius 3.75.
    ''' </summary>
    Private Function DrawDefaultCursor(ByRef dc As DrawingContext, ByVal isCenterDraw As Boolean) As Double
        Dim cursorWidth As Double
        Dim halfStroke As Double
        Dim drawPen As Pen

        cursorWidth = 30 * CursorSetupInfo.sizeRatio

        halfStroke = cursorWidth / 6 / 2
        drawPen = New Pen(New SolidColorBrush(CursorSetupInfo.color03), cursorWidth / 6)
        dc.DrawEllipse(Nothing, drawPen, New Point(cursorWidth / 2, cursorWidth / 2), cursorWidth / 2 - halfStroke, cursorWidth / 2 - halfStroke)

        halfStroke = cursorWidth / 4.8 / 2
        drawPen = New Pen(New SolidColorBrush(CursorSetupInfo.color02), cursorWidth / 4.8)
        dc.DrawEllipse(Nothing, drawPen, New Point(cursorWidth / 2, cursorWidth / 2), cursorWidth / 3 - halfStroke, cursorWidth / 3 - halfStroke)

        If isCenterDraw Then
            dc.DrawEllipse(New SolidColorBrush(CursorSetupInfo.color01), Nothing, New Point(cursorWidth / 2, cursorWidth / 2), cursorWidth / 8, cursorWidth / 8)
        End If

        Return cursorWidth
    End Function

    ''' <summary>
    ''' Builds a closed path from the number list, scaled by the icon ratio times zoom times
    ''' MainScreenRatio, and returns the side 33 times that ratio. Clamping the ratio to 0.3–10 here
    ''' also corrects the stored field.
    ''' </summary>
    Private Function DrawCheckIconCursor(ByRef dc As DrawingContext, ByVal brush As SolidColorBrush) As Double
        Dim datas() As String = Split("11.470742 25.04 1.8125 10.580001 1.9375 7.2675009 2.0625 3.9550009 4.5120338 6.0110839 6.4289125 9.405138 8.3457911 12.799192 10.442377 15.171088 13.078085 15.171088 15.713793 15.171088 23.860528 5.3848408 27.454675 2.7103386 31.048823 0.0358364 34.720345 -0.466784 31.235186 3.7200277 27.750028 7.9068394 21.065221 17.087604 18.54667 20.564795 16.028119 24.041986 15.404258 25.04 13.4375 25.04", " ")
        Dim pg As New PathGeometry
        Dim pFigure As New PathFigure
        Dim i As Integer


        If _CurrentCheckIconRatio < 0.3 Then
            _CurrentCheckIconRatio = 0.3
        ElseIf _CurrentCheckIconRatio > 10 Then
            _CurrentCheckIconRatio = 10
        End If

        Dim ratio As Double = _CurrentCheckIconRatio * Magnification * MainScreenRatio

        ' The loop's own i += 1 plus Step 5 advances six numbers per pass, so each pass reads
        ' three points for one cubic Bezier segment.
        For i = 0 To datas.Length - 1 Step 5
            pFigure.Segments.Add(New BezierSegment(New Point(CDbl(datas(i)) * ratio, CDbl(datas(i + 1)) * ratio), New Point(CDbl(datas(i + 2)) * ratio, CDbl(datas(i + 3)) * ratio), New Point(CDbl(datas(i + 4)) * ratio, CDbl(datas(i + 5)) * ratio), True))
            i += 1
        Next i

        pFigure.StartPoint = New Point(13.4375 * ratio, 25.04 * ratio)
        pFigure.IsClosed = True

        Dim pg1 As New PathFigureCollection
        pg1.Add(pFigure)
        pg.Figures = pg1

        dc.DrawGeometry(Nothing, New Pen(brush, 1), pg)

        Return _CurrentCheckIconWidth * ratio
    End Function

    ''' <summary>
    ''' Draws the next number in bold inside a circle with side 30 times the ratio, and returns that
    ''' side. The font starts at 17 and scales by the same ratio. The radius is the centre minus 1,
    ''' so the 2-unit pen stays inside the bitmap, and the text is centred and nudged 1 up. Example:
    ''' ratio 1 gives side 30 and radius 14.
    ''' </summary>
    Private Function DrawNumIconCursor(ByRef dc As DrawingContext, ByVal brush As SolidColorBrush) As Double
        Dim tmpText As FormattedText
        Dim fontSize As Double = 17
        Dim center As Double

        If _CurrentNumIconRatio < 0.3 Then
            _CurrentNumIconRatio = 0.3
        ElseIf _CurrentNumIconRatio > 10 Then
            _CurrentNumIconRatio = 10
        End If

        Dim ratio As Double = _CurrentNumIconRatio * Magnification * MainScreenRatio

        center = _CurrentNumWidth * ratio / 2

        If ratio <> 1 Then fontSize = fontSize * ratio

        tmpText = New FormattedText(_CurrentNumerber, _
        System.Globalization.CultureInfo.CurrentCulture, _
        FlowDirection.LeftToRight, _
        New Typeface(Application.Current.MainWindow.FontFamily.ToString()), fontSize, brush)

        tmpText.SetFontWeight(FontWeights.Bold)

        dc.DrawEllipse(Nothing, New Pen(brush, 2), New Point(center, center), center - 1, center - 1)

        Dim halfX As Double = tmpText.Width / 2
        Dim halfY As Double = tmpText.Height / 2

        dc.DrawText(tmpText, New Point(center - halfX, center - halfY - 1))

        Return center * 2
    End Function

#End Region

#Region "Function Screen Moving Function"
    ''' <summary>
    ''' Only raises the stop flag; the task exits at its next check and then clears IsMovingMode
    ''' itself as well.
    ''' </summary>
    Private Sub MovingModeStop()
        IsTaskStop = True

        IsMovingMode = False
    End Sub

    ''' <summary>
    ''' Enters pan mode: commits any open text box, turns inking off so dragging draws nothing, and
    ''' starts a background task that maps the cursor's place across the screen to the margin's
    ''' place across the zoomed grid. The task first puts the cursor where the current margin
    ''' implies, so the view does not jump, then polls every 10 ms until IsTaskStop and hands margin
    ''' changes to the UI thread.
    ''' </summary>
    Public Sub MovingModeStart()
        mFormSize.Width = CInt(Me.Width)
        mFormSize.Height = CInt(Me.Height)

        If IsTextInputMode Then
            Call UnSelect_TextBox()
            Call ChangeWritingMode()
        End If

        IsTaskStop = False
        IsMovingMode = True

        If IsToolbarShow Then
            _toolBar.SelectedButton("moving", 0)
        End If
        ' 先將編輯模式改為 None，以免胡亂拉出筆畫
        CanvasEditingMode = InkCanvasEditingMode.None

        ' 開始執行移動作業
        Task.Factory.StartNew(Sub()
                                  Dim oldOnTrackSize As System.Drawing.Size, oldOnTrackMargin As System.Drawing.Point
                                  Dim ptCursor As Win32Point = New Win32Point
                                  Dim ptCursorOld As Win32Point = New Win32Point

                                  ' Extra width and height of the zoomed grid beyond the screen;
                                  ' both are zero at scale 1, where nothing can move.
                                  oldOnTrackSize.Width = CInt((screenRect.Width * mGridScale) - screenRect.Width)
                                  oldOnTrackSize.Height = CInt((screenRect.Height * mGridScale) - screenRect.Height)

                                  If oldOnTrackSize.Width > 0 AndAlso oldOnTrackSize.Height > 0 Then
                                      ' Inverse of the loop's mapping: the margin's share of the
                                      ' extra width becomes the cursor's share of the screen
                                      ' width.
                                      ptCursorOld.X = CInt(Math.Abs(mGridMargin.Left) / oldOnTrackSize.Width * screenRect.Width + screenRect.Left)
                                      ptCursorOld.Y = CInt(Math.Abs(mGridMargin.Top) / oldOnTrackSize.Height * screenRect.Height + screenRect.Top)
                                      SetCursorPos(CInt(ptCursorOld.X / MainScreenRatio), CInt(ptCursorOld.Y / MainScreenRatio))
                                  End If

                                  ' 結束此 sub 的判斷條件
                                  Do While Not IsTaskStop
                                      ' Skipped while isPenOnly and isTouchMove are both set,
                                      ' which leaves panning to touch.
                                      If Not isPenOnly OrElse Not isTouchMove Then
                                          Dim isChanage As Boolean = False

                                          ' ==== 移動函式 ==== 
                                          ' 計算移動量<現在位置-修正點>，再換算成新的長寬
                                          oldOnTrackSize.Width = CInt((screenRect.Width * mGridScale) - screenRect.Width)
                                          oldOnTrackSize.Height = CInt((screenRect.Height * mGridScale) - screenRect.Height)

                                          ' 當目前的 grid 比原視畫面大，才允許移動；否則不用移動(不用更新資料)
                                          If oldOnTrackSize.Width > 0 AndAlso oldOnTrackSize.Height > 0 Then
                                              ' 取得目前 Cursor 的 pixel 位置
                                              GetCursorPos(ptCursor)

                                              ' 確認及更新 Margin(Position 位置)
                                              If (ptCursorOld.X <> ptCursor.X) Or (ptCursorOld.Y <> ptCursor.Y) Then
                                                  ' Example: screen 1920 wide at left 0, scale 2, so
                                                  ' the extra width is 1920; a cursor at 960 gives X
                                                  ' -960, which shows the middle of the grid.
                                                  oldOnTrackMargin.X = CInt(oldOnTrackSize.Width * ((screenRect.Left - ptCursor.X) / screenRect.Width))
                                                  oldOnTrackMargin.Y = CInt(oldOnTrackSize.Height * ((screenRect.Top - ptCursor.Y) / screenRect.Height))

                                                  If oldOnTrackMargin.X > 0 Then
                                                      oldOnTrackMargin.X = 0
                                                  End If
                                                  If oldOnTrackMargin.Y > 0 Then
                                                      oldOnTrackMargin.Y = 0
                                                  End If

                                                  ' Keeps the grid's right and bottom edges at or past
                                                  ' the window size scaled by MainScreenRatio.
                                                  If Math.Abs(oldOnTrackMargin.X + mGridSize.Width) < mFormSize.Width * MainScreenRatio Then
                                                      oldOnTrackMargin.X = CInt(mFormSize.Width * MainScreenRatio - mGridSize.Width)
                                                  End If
                                                  If Math.Abs(oldOnTrackMargin.Y + mGridSize.Height) < mFormSize.Height * MainScreenRatio Then
                                                      oldOnTrackMargin.Y = CInt(mFormSize.Height * MainScreenRatio - mGridSize.Height)
                                                  End If

                                                  ' Divided by MainScreenRatio to turn the
                                                  ' cursor-based values back into window units.
                                                  mGridMargin.Left = oldOnTrackMargin.X / MainScreenRatio
                                                  mGridMargin.Top = oldOnTrackMargin.Y / MainScreenRatio
                                                  ptCursorOld = ptCursor

                                                  isChanage = True
                                              End If
                                              If isChanage Then
                                                  ' Invoke blocks until the UI thread applies the
                                                  ' margin, because mainGrd belongs to that thread.
                                                  Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
                                                                                                                                  SetMainGridMargin(mGridMargin)
                                                                                                                              End Sub))
                                              End If
                                          End If

                                      End If

                                      Thread.Sleep(10)
                                  Loop

                                  IsMovingMode = False
                              End Sub)

    End Sub

#Enable Warning BC42016 ' 隱含轉換 'Double' 至 'Integer'。
#Enable Warning BC42016 ' 隱含轉換 'String' 至 'Double'。

#End Region

#Region "Sub for Screen Main Grid"
    ''' <summary>
    ''' These setters write the element and its mirror field together, so the moving task reads what
    ''' the grid shows.
    ''' </summary>
    Private Sub SetMainGridMargin(grdPos As Thickness)
        mainGrd.Margin = grdPos
        mGridMargin = grdPos
    End Sub

    Private Sub SetMainGridSize(ByVal w As Double, ByVal h As Double)
        mainGrd.Width = w
        mainGrd.Height = h
        mGridSize = New System.Drawing.Size(CInt(w), CInt(h))
    End Sub

    Private Sub SetMainGridScale(ByVal s As Double)
        mGridScale = s
        CanvasScale.ScaleX = s
        CanvasScale.ScaleY = s
    End Sub
#End Region

#Region "Main Entry Mouse Point Event Action"
    ''' <summary>
    ''' Right-click steps back one level: highlight goes off; text or icon mode returns to writing
    ''' and commits the text box; select or erase returns to writing; writing enters moving mode;
    ''' moving closes the board if it is shown, otherwise the canvas. Esc calls this with Nothing
    ''' arguments, which no branch reads.
    ''' </summary>
    Private Sub inkCanvas1_PreviewMouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles inkCanvas1.PreviewMouseRightButtonUp
        If IsHighLightMode Then
            changeHighLightMode()

        ElseIf IsTextInputMode OrElse IsCheckIconMode OrElse IsNumIconMode Then
            Call UnSelect_TextBox()
            Call ChangeWritingMode()

            If IsToolbarShow Then
                If IsMakerMode Then
                    _toolBar.SelectedButton("marker", 0)
                Else
                    _toolBar.SelectedButton("pen", 0)
                End If
            End If

        ElseIf CanvasEditingMode = InkCanvasEditingMode.Select OrElse CanvasEditingMode = InkCanvasEditingMode.EraseByStroke Then
            Call ChangeWritingMode()

            If IsToolbarShow Then
                If IsMakerMode Then
                    _toolBar.SelectedButton("marker", 0)
                Else
                    _toolBar.SelectedButton("pen", 0)
                End If
            End If

        ElseIf CanvasEditingMode = InkCanvasEditingMode.Ink Then
            Call MovingModeStart()

        ElseIf IsMovingMode Then
            If blackBoard.IsShow(True) Then
                BlackboardShow()
                Exit Sub
            End If

            MyExit()
        End If
    End Sub

    ''' <summary>
    ''' In ink mode, picks a shape from the toolbar preset or from held modifiers, starts it at the
    ''' press point, and captures the mouse so the release arrives here. A "_Dot" suffix on the
    ''' preset, or Alt without a toolbar, selects line type 1. Without a shape, the press leaves
    ''' inking to the InkCanvas. The cursor is hidden during any ink press.
    ''' </summary>
    Private Sub inkCanvas1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles inkCanvas1.PreviewMouseLeftButtonDown
        Dim tmpMode As Integer = 0

        If IsHighLightMode Then Exit Sub

        If CanvasEditingMode = InkCanvasEditingMode.Ink Then
            Dim lineMode As String = ""
            Mouse_Down_Pos = Mouse.GetPosition(inkCanvas1)

            If IsToolbarShow Then
                lineMode = _toolBar.SelectMode
                ' Example: "rect_Dot" becomes "rect" with tmpMode 1.
                If lineMode.Length > 4 Then
                    If Right(lineMode, 4) = "_Dot" Then
                        lineMode = Strings.Left(lineMode, lineMode.Length - 4)
                        tmpMode = 1
                    End If
                End If

            Else
                If Keyboard.IsKeyDown(Key.LeftAlt) Then tmpMode = 1

            End If

            Dim IsCtrlPress As Boolean = False
            Dim IsShiftPress As Boolean = False
            Dim CharKey As String = ""

            If Not HotKey.GetPressKeysToShotkeys(IsCtrlPress, IsShiftPress, CharKey) Then
                IsCtrlPress = False
                IsShiftPress = False
                CharKey = ""
            End If


            ' Arrow lines pass LineArrow 2; Ctrl+Shift takes precedence over Shift or Ctrl alone.
            If lineMode = "line_Arrow" OrElse (IsCtrlPress And IsShiftPress) Then
                Call BeginFigure(Mouse_Down_Pos, 2, tmpMode, 2)
                inkCanvas1.CaptureMouse()

            ElseIf lineMode = "line" OrElse IsShiftPress Then
                Call BeginFigure(Mouse_Down_Pos, 2, tmpMode)
                inkCanvas1.CaptureMouse()

            ElseIf lineMode = "rect" OrElse IsCtrlPress Then
                Call BeginFigure(Mouse_Down_Pos, 4, tmpMode)
                inkCanvas1.CaptureMouse()

            ElseIf lineMode = "circle" OrElse CharKey = "TAB" Then
                Call BeginFigure(Mouse_Down_Pos, 1, tmpMode)
                inkCanvas1.CaptureMouse()

            End If

            Now_Cursor = Me.Cursor
            Me.Cursor = Cursors.None
        End If

    End Sub

    ''' <summary>
    ''' While a shape is open, each move drags its end point.
    ''' </summary>
    Private Sub inkCanvas1_PreviewMouseMove(sender As Object, e As MouseEventArgs) Handles inkCanvas1.PreviewMouseMove
        If IsHighLightMode Then Exit Sub

        If IsFigureDraw Then
            BeginingFigure(e.GetPosition(inkCanvas1))
        End If
    End Sub

    ''' <summary>
    ''' Places an icon or restores the hidden cursor, then completes what the press began: a shape,
    ''' a new text box, leaving moving mode, or, in select mode, a double click that reopens a text
    ''' stroke for editing.
    ''' </summary>
    Private Sub inkCanvas1_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles inkCanvas1.PreviewMouseLeftButtonUp
        If IsHighLightMode Then Exit Sub

        If IsCheckIconMode Then
            Call DrawCheckIcon(Mouse.GetPosition(inkCanvas1))
        ElseIf IsNumIconMode Then
            Call DrawNumIcon(Mouse.GetPosition(inkCanvas1))
        Else
            If Now_Cursor IsNot Nothing Then
                Me.Cursor = Now_Cursor
                Now_Cursor = Nothing
            End If
        End If

        If IsFigureDraw Then
            EndFigure()
            IsFigureDraw = False
        ElseIf IsTextInputMode Then
            Call DrawTextMode()
        ElseIf IsMovingMode Then
            Call ChangeWritingMode()

            If IsToolbarShow Then
                If IsMakerMode Then
                    _toolBar.SelectedButton("marker", 0)
                Else
                    _toolBar.SelectedButton("pen", 0)
                End If
            End If

        ElseIf CanvasEditingMode = InkCanvasEditingMode.Select Then
            If inkCanvas1.GetSelectedStrokes.Count = 1 Then
                If inkCanvas1.GetSelectedStrokes(0).GetType.Name = "textStroke" Then

                    ' Only the first click of a pair updates the time; a second within 500 ms
                    ' opens the text for editing.
                    If Environment.TickCount - StrokeMouseUpTime < 500 Then
                        IsTextInputMode = True
                        Call Select_TextBox(inkCanvas1.GetSelectedStrokes(0))
                    Else
                        StrokeMouseUpTime = Environment.TickCount
                    End If

                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Records each collection change as one command item holding the added and removed strokes,
    ''' the editing mode and the current gesture count.
    ''' </summary>
    Private Sub Strokes_StrokesChanged(sender As Object, e As System.Windows.Ink.StrokeCollectionChangedEventArgs)
        If Not _isReUndo Then Exit Sub

        Dim added As System.Windows.Ink.StrokeCollection = New StrokeCollection(e.Added)
        Dim removed As System.Windows.Ink.StrokeCollection = New StrokeCollection(e.Removed)

        Dim item As CommandItem = New StrokesAddedOrRemovedCI(_cmdStack, inkCanvas1.EditingMode, added, removed, Nothing, Nothing, _editingOperationCount)
        _cmdStack.Enqueue(item)

    End Sub

    Private Sub Strokes_Moving(ByVal sender As Object, ByVal e As InkCanvasSelectionEditingEventArgs)
        MyInkCanvas_SelectionMovingOrResizing(sender, e)
    End Sub

    Private Sub Strokes_Resizing(ByVal sender As Object, ByVal e As InkCanvasSelectionEditingEventArgs)
        MyInkCanvas_SelectionMovingOrResizing(sender, e)
    End Sub

    ''' <summary>
    ''' Records a selection move or resize with both rectangles, for strokes and elements alike;
    ''' nothing is recorded when nothing is selected.
    ''' </summary>
    Private Sub MyInkCanvas_SelectionMovingOrResizing(ByVal sender As Object, ByVal e As InkCanvasSelectionEditingEventArgs)
        If Not _isReUndo Then Exit Sub

        Dim newRect As Rect = e.NewRectangle
        Dim oldRect As Rect = e.OldRectangle

        If inkCanvas1.GetSelectedStrokes.Count > 0 Or inkCanvas1.GetSelectedElements.Count > 0 Then
            Dim item As CommandItem = New SelectionMovedOrResizedCI(_cmdStack, inkCanvas1.GetSelectedStrokes, inkCanvas1.GetSelectedElements, newRect, oldRect, _editingOperationCount)
            _cmdStack.Enqueue(item)
        End If
    End Sub

    ''' <summary>
    ''' Any selection change on either canvas first commits the open text box to a stroke.
    ''' </summary>
    Private Sub inkCanvas1_SelectionChanging(sender As Object, e As System.Windows.Controls.InkCanvasSelectionChangingEventArgs) Handles inkCanvas1.SelectionChanging, txtCanvas.SelectionChanging
        If txtCanvas.Visibility = Windows.Visibility.Visible Then
            Call UnSelect_TextBox()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' An empty text selection hides the text layer and gives focus back to the ink.
    ''' </summary>
    Private Sub txtCanvas_SelectionChanged(sender As Object, e As EventArgs) Handles txtCanvas.SelectionChanged
        If txtCanvas.GetSelectedElements.Count = 0 Then
            txtCanvas.Visibility = Windows.Visibility.Collapsed
            inkCanvas1.Focus()
        End If
    End Sub

#Region "Function init BeginFigure..."
    ''' <summary>
    ''' Starts a shape stroke whose points all lie at the press point, so it has no size until the
    ''' first move. fVertexCount 2 makes a line, 1 an ellipse and any other value a five-point
    ''' tetragon. The vertex count and line type, plus the arrow for lines as "type,arrow", are
    ''' stored as property data under new Guids. The editing mode becomes None so the InkCanvas does
    ''' not ink the same drag. Nothing happens while the eraser end is in range.
    ''' </summary>
    Private Sub BeginFigure(sPos As Point, fVertexCount As Integer, Optional LineType As Integer = 0, Optional LineArrow As Integer = 0)
        Dim currentPoint As StylusPointCollection
        Dim ellispePoint As StylusPointCollection

        ' lineType CanvasItem.tagLineType
        ' 0-一般,1-虛線,2-實線,3-十字線,4-反十字線, 5-其他

        If Not IsPenInverted Then
            CanvasEditingMode = InkCanvasEditingMode.None

            m_VertexCount = fVertexCount
            IsFigureDraw = True


            If fVertexCount = 2 Then
                currentPoint = New StylusPointCollection
                currentPoint.Add(New StylusPoint(sPos.X, sPos.Y))
                currentPoint.Add(New StylusPoint(sPos.X, sPos.Y))

                LineFigure = New Stroke_Line(currentPoint, inkCanvas1.DefaultDrawingAttributes.Clone())

                LineFigure.AddPropertyData(Guid.NewGuid, m_VertexCount)
                LineFigure.AddPropertyData(Guid.NewGuid, CStr(LineType) & "," & CStr(LineArrow))

                inkCanvas1.Strokes.Add(LineFigure)

            ElseIf fVertexCount = 1 Then
                ellispePoint = New StylusPointCollection
                ellispePoint.Add(New StylusPoint(sPos.X, sPos.Y))
                ellispePoint.Add(New StylusPoint(sPos.X, sPos.Y))

                EllipseFigure = New Stroke_Ellipse(ellispePoint, inkCanvas1.DefaultDrawingAttributes.Clone())
                EllipseFigure.AddPropertyData(Guid.NewGuid, m_VertexCount)
                EllipseFigure.AddPropertyData(Guid.NewGuid, CStr(LineType))

                inkCanvas1.Strokes.Add(EllipseFigure)

            Else

                currentPoint = New StylusPointCollection
                currentPoint.Add(New StylusPoint(sPos.X, sPos.Y))
                currentPoint.Add(New StylusPoint(sPos.X, sPos.Y))
                currentPoint.Add(New StylusPoint(sPos.X, sPos.Y))
                currentPoint.Add(New StylusPoint(sPos.X, sPos.Y))
                currentPoint.Add(New StylusPoint(sPos.X, sPos.Y))

                TetragonFigure = New Stroke_Tetragon(currentPoint, inkCanvas1.DefaultDrawingAttributes.Clone())
                TetragonFigure.AddPropertyData(Guid.NewGuid, m_VertexCount)
                TetragonFigure.AddPropertyData(Guid.NewGuid, CStr(LineType))

                inkCanvas1.Strokes.Add(TetragonFigure)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the first figure that is set, checking tetragon, then line, then ellipse.
    ''' </summary>
    Private Sub BeginingFigure(ePos As Point)
        If Not IsPenInverted Then
            If Not TetragonFigure Is Nothing Then
                TetragonFigure.EndPointChange(New StylusPoint(ePos.X, ePos.Y))
            ElseIf Not LineFigure Is Nothing Then
                LineFigure.EndPointChange(New StylusPoint(ePos.X, ePos.Y))
            ElseIf Not EllipseFigure Is Nothing Then
                EllipseFigure.EndPointChange(New StylusPoint(ePos.X, ePos.Y))

            End If
        End If
    End Sub

    ''' <summary>
    ''' Finalizes the open shape, clears its field so moves stop updating it, and returns to ink
    ''' with the mouse capture released.
    ''' </summary>
    Private Sub EndFigure()
        If (TetragonFigure Is Nothing And LineFigure Is Nothing And EllipseFigure Is Nothing) Then Exit Sub

        If Not IsPenInverted Then

            If Not TetragonFigure Is Nothing Then
                TetragonFigure.DrawCompleted()
                TetragonFigure = Nothing
            ElseIf Not LineFigure Is Nothing Then
                LineFigure.DrawCompleted()
                LineFigure = Nothing
            ElseIf Not EllipseFigure Is Nothing Then
                EllipseFigure.DrawCompleted()
                EllipseFigure = Nothing
            End If

            CanvasEditingMode = InkCanvasEditingMode.Ink
            inkCanvas1.ReleaseMouseCapture()
        End If
    End Sub

#End Region

#Region "Function Draw CheckIcon / Number Icon"
    ''' <summary>
    ''' Enters check-icon placement: clears other modes, turns inking off so clicks only place
    ''' icons, and loads the stored size ratio, 1 by default.
    ''' </summary>
    Private Sub BeginAddCheckIcon()
        InitFunctionMode()
        IsCheckIconMode = True
        CanvasEditingMode = InkCanvasEditingMode.None

        _CurrentCheckIconRatio = ReadRegKeyDefault("CU", "Software\ICanZoomit", "ratioCheckIcon", "1")

        Me.Cursor = CreateCursor(0, penColor)
    End Sub

    ''' <summary>
    ''' Same as BeginAddCheckIcon for number icons; the number carries over from earlier placements.
    ''' </summary>
    Private Sub BeginAddNumIcon()
        InitFunctionMode()
        IsNumIconMode = True
        CanvasEditingMode = InkCanvasEditingMode.None

        _CurrentNumIconRatio = ReadRegKeyDefault("CU", "Software\ICanZoomit", "ratioNumIcon", "1")
        Me.Cursor = CreateCursor(0, penColor)

    End Sub


    ''' <summary>
    ''' Anchors the icon by its top-left corner so it is centred on the click. Example: ratio 1 and
    ''' base width 33 give a half of 16.5, so a click at 100,100 anchors at 83.5,83.5. The ratio
    ''' here leaves out zoom, unlike the cursor preview, because the stroke lives in canvas units.
    ''' </summary>
    Private Sub DrawCheckIcon(pos As Point)
        Dim tmpPoint(0) As StylusPoint
        Dim tmpEll As StylusPointCollection
        Dim tmpCheckIcon As Stroke_Check

        Dim halfCanvaSize As Double = (_CurrentCheckIconWidth * _CurrentCheckIconRatio) / 2

        tmpPoint(0) = New StylusPoint(pos.X - halfCanvaSize, pos.Y - halfCanvaSize)
        tmpEll = New StylusPointCollection(tmpPoint)
        tmpCheckIcon = New Stroke_Check(tmpEll, inkCanvas1.DefaultDrawingAttributes.Clone, _CurrentCheckIconRatio)

        inkCanvas1.Strokes.Add(tmpCheckIcon)
    End Sub

    ''' <summary>
    ''' Centred the same way with base width 30. Afterwards the number advances and wraps from 99 to
    ''' 1, and the cursor is redrawn to show the next number.
    ''' </summary>
    Private Sub DrawNumIcon(pos As Point)
        Dim tmpPoint(0) As StylusPoint
        Dim tmpEll As StylusPointCollection
        Dim tmpNumIcon As Stroke_Number
        Dim halfCanvaSize As Double = (_CurrentNumWidth * _CurrentNumIconRatio) / 2

        tmpPoint(0) = New StylusPoint(pos.X - halfCanvaSize, pos.Y - halfCanvaSize)
        tmpEll = New StylusPointCollection(tmpPoint)

        tmpNumIcon = New Stroke_Number(tmpEll, inkCanvas1.DefaultDrawingAttributes.Clone, _CurrentNumerber, Nothing, _CurrentNumIconRatio)

        inkCanvas1.Strokes.Add(tmpNumIcon)

        _CurrentNumerber += 1
        If _CurrentNumerber > 99 Then
            _CurrentNumerber = 1
        End If

        Me.Cursor = CreateCursor(0, penColor)

        _IsAddCurrentNum = True
    End Sub
#End Region

#Region "Init Text Input Mode"
    ''' <summary>
    ''' Opens a focused, selected text box at the mouse or at txtPos. With preset text, it lays the
    ''' box out first so RenderSize is known, can centre it on the point, and selects all of the
    ''' text. Example: a 200 by 40 box centred at 500,300 is placed at 400,280.
    ''' </summary>
    Private Sub DrawTextMode(Optional ByVal fText As String = "", Optional ByVal isCenter As Boolean = False, Optional ByVal txtPos As Point = Nothing)
        Dim tmpPos As Point = Mouse.GetPosition(inkCanvas1)
        Dim txt As TextBox

        ' A Point left as Nothing is 0,0, so an explicit txtPos of 0,0 also falls back to the
        ' mouse.
        If txtPos <> Nothing Then
            tmpPos = txtPos
        End If

        CanvasEditingMode = InkCanvasEditingMode.None

        txt = Add_TextBox()
        Call Set_FontAttr(txt, CType(penColor, SolidColorBrush).Color)

        txtCanvas.Children.Add(txt)

        txt.Focus()
        txtCanvas.Select(New UIElement() {txt})

        If fText = "" Then
            InkCanvas.SetLeft(txt, tmpPos.X)
            InkCanvas.SetTop(txt, tmpPos.Y)
        Else
            txt.Text = fText
            txt.UpdateLayout()

            If isCenter Then
                tmpPos.X -= txt.RenderSize.Width / 2
                tmpPos.Y -= txt.RenderSize.Height / 2
            End If

            InkCanvas.SetLeft(txt, tmpPos.X)
            InkCanvas.SetTop(txt, tmpPos.Y)

            txt.SelectAll()
        End If

    End Sub

    ''' <summary>
    ''' Turns a text stroke back into an editable box: copies its font settings (defaults when none
    ''' were stored) and its text, removes the stroke, and places the box at the stroke's bounds.
    ''' Tag keeps the stroke's former index. penColor is taken from Set_FontAttr_Dlg, so the text
    ''' colour becomes the pen colour.
    ''' </summary>
    Private Sub Select_TextBox(ByVal fStroke As Ink.Stroke)
        Dim tmpFont As Font_Info
        Dim txtBox As TextBox
        Dim posRect As Rect = fStroke.GetBounds
        Dim fontInfo As Object = CType(fStroke, textStroke).GetTextBoxAttr

        If fontInfo Is Nothing Then
            tmpFont = New Font_Info
        Else
            tmpFont = CType(fontInfo, Font_Info)
        End If

        '  =======================  文字方塊
        txtBox = Add_TextBox()

        txtBox.FontFamily = tmpFont.FontFamily
        txtBox.FontSize = tmpFont.FontSize
        txtBox.Foreground = tmpFont.Foreground
        txtBox.FontStyle = tmpFont.FontStyle
        txtBox.FontWeight = tmpFont.FontWeight

        txtBox.Text = CType(fStroke, textStroke).Text

        txtBox.Focusable = True

        penColor = New SolidColorBrush(Set_FontAttr_Dlg(txtBox))

        txtBox.Tag = inkCanvas1.Strokes.IndexOf(fStroke)

        inkCanvas1.Strokes.Remove(fStroke)

        CanvasEditingMode = InkCanvasEditingMode.None
        txtCanvas.Children.Add(txtBox)

        InkCanvas.SetLeft(txtBox, posRect.Left)
        InkCanvas.SetTop(txtBox, posRect.Top)

        txtCanvas.Select(New UIElement() {txtBox})

        txtCanvas.Visibility = Windows.Visibility.Visible
        txtBox.Focus()


    End Sub

    ''' <summary>
    ''' Commits the selected box: blank text is discarded, other text becomes a textStroke at the
    ''' box's position and selection bounds. Either way the box leaves the text layer and the
    ''' gesture count advances, so the next edit is a separate undo step. Returns Nothing when no
    ''' box was selected or its text was blank.
    ''' </summary>
    Private Function UnSelect_TextBox() As Ink.Stroke
        If txtCanvas.GetSelectedElements.Count = 0 Then Return Nothing

        Dim txtBox As TextBox = CType(txtCanvas.GetSelectedElements(0), TextBox)
        Dim txtStroke As textStroke = Nothing

        ' Trim makes text of only spaces count as blank.
        If Trim(txtBox.Text) = "" Then
            txtCanvas.Children.Remove(txtCanvas.GetSelectedElements(0))
            txtCanvas.Visibility = Windows.Visibility.Collapsed
        Else
            Dim fPoint(0) As StylusPoint
            fPoint(0) = New StylusPoint(InkCanvas.GetLeft(txtBox), InkCanvas.GetTop(txtBox))


            Dim fc As New StylusPointCollection(fPoint)
            txtStroke = New textStroke(fc, txtBox, txtCanvas.GetSelectionBounds)

            inkCanvas1.Strokes.Add(txtStroke)

            txtCanvas.Children.Remove(txtCanvas.GetSelectedElements(0))
            txtCanvas.Visibility = Windows.Visibility.Collapsed

        End If

        inkCanvas1.Focus()
        _editingOperationCount += 1

        Return txtStroke
    End Function

    Private Sub TxtBox_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub TxtBox_LostFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' A NaN width and height restore automatic sizing after a resize, so the box keeps fitting its
    ''' text.
    ''' </summary>
    Private Sub TxtBox_ReSize(ByVal sender As Object, e As SizeChangedEventArgs)
        sender.Width = Double.NaN
        sender.Height = Double.NaN
    End Sub

    ''' <summary>
    ''' Ctrl+T opens the font dialog and reapplies the font to this box, keeping its current colour.
    ''' </summary>
    Private Sub TxtBox_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If Keyboard.IsKeyDown(Key.LeftCtrl) AndAlso e.Key = Key.T Then
            If obj_Font.showFontDialogBox Then
                Dim tmpBox As TextBox = CType(sender, TextBox)
                Set_FontAttr(tmpBox, CType(tmpBox.Foreground, SolidColorBrush).Color)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Borderless, transparent and multi-line, so the box reads as text on the screen. The text
    ''' layer becomes visible here, ready for the new box.
    ''' </summary>
    Private Function Add_TextBox() As TextBox
        Dim txtBox As New TextBox

        txtBox.AcceptsReturn = True
        txtBox.AcceptsTab = True


        txtBox.Background = Brushes.Transparent
        txtBox.Focusable = True
        txtBox.BorderThickness = New Thickness(0)


        AddHandler txtBox.GotFocus, AddressOf TxtBox_GotFocus
        AddHandler txtBox.LostFocus, AddressOf TxtBox_LostFocus
        AddHandler txtBox.SizeChanged, AddressOf TxtBox_ReSize

        AddHandler txtBox.PreviewKeyUp, AddressOf TxtBox_PreviewKeyUp

        txtCanvas.Visibility = Windows.Visibility.Visible
        Return txtBox
    End Function
#End Region

#Region "Blackbaord Function"
    ''' <summary>
    ''' Sizes the board to the window and puts its number and style controls on the left (position
    ''' 0) or the right, with the style panel extending toward the middle. Saved board pages come
    ''' back only when keepStroke is set and an earlier canvas stored some.
    ''' </summary>
    Private Sub BlackboardSetting()
        ' blackBoard
        blackBoard.Width = Me.Width
        blackBoard.Height = Me.Height
        blackBoard.ChangeMarginAndSize()

        If ReadRegKeyDefaultInt("CU", "Software\ICanZoomit\blackboard", "position", 0) = 0 Then
            blackBoard_Nukber.HorizontalAlignment = Windows.HorizontalAlignment.Left
            blackBoard_Style.HorizontalAlignment = Windows.HorizontalAlignment.Left
            blackBoard_Style.ExtendOrientation = Windows.HorizontalAlignment.Right
        Else
            blackBoard_Nukber.HorizontalAlignment = Windows.HorizontalAlignment.Right
            blackBoard_Style.HorizontalAlignment = Windows.HorizontalAlignment.Right
            blackBoard_Style.ExtendOrientation = Windows.HorizontalAlignment.Left
        End If


        If GetRegValueBoolean("CU", "Software\ICanZoomit\blackboard", "keepStroke") AndAlso
            LastBlackBoardStrokes IsNot Nothing Then

            blackBoard.Init_BlackBoard(LastBlackBoardNo)
            blackBoard.setBlackboardData = LastBlackBoardStrokes.Clone

        Else
            blackBoard.Init_BlackBoard(1)
        End If

    End Sub

    ''' <summary>
    ''' The undo history is cleared before toggling, so items recorded for one set of ink are not
    ''' replayed on the other.
    ''' </summary>
    Public Sub BlackboardShow()
        Call ReUndo_Clear()

        blackBoard.IsShow(True) = Not blackBoard.IsShow(True)
    End Sub
#End Region

#Region "Function Copy/Parst /Paste Selected Strokes"
    Private Sub StrokeToClipBoard()
        ClipDataParsing = PageWorker.StrokeToData(inkCanvas1.GetSelectedStrokes)
        ' The clipboard entry only marks that a copy exists. Paste rebuilds the strokes from
        ' ClipDataParsing, which is shared, so a later canvas can paste them too.
        System.Windows.Forms.Clipboard.SetData("IcanZoomit_StrokeCopy", ClipDataParsing)
    End Sub

    ''' <summary>
    ''' Pastes only when the marker entry is on the clipboard; the strokes come from
    ''' ClipDataParsing. With the mouse inside frmGrid, the copy's top-left lands at the mouse;
    ''' otherwise it moves 20,20 from where it was. The result is selected in select mode and copied
    ''' again, so repeated pastes away from the grid cascade by 20 each.
    ''' </summary>
    Private Sub ClipboardToStroke()
        Try
            If System.Windows.Forms.Clipboard.GetDataObject.GetDataPresent("IcanZoomit_StrokeCopy") Then
                Dim tmpStroke As StrokeCollection

                Dim boundBox As Rect
                Dim tmpPos As Point

                tmpStroke = PageWorker.DataToStroke(ClipDataParsing, inkCanvas1)

                boundBox = tmpStroke.GetBounds

                tmpPos = Mouse.GetPosition(frmGrid)

                If tmpPos.X > 0 AndAlso tmpPos.Y > 0 AndAlso
                    tmpPos.X < frmGrid.ActualWidth AndAlso tmpPos.Y < frmGrid.ActualHeight Then

                    tmpPos = Mouse.GetPosition(inkCanvas1)
                    tmpPos.X -= boundBox.X
                    tmpPos.Y -= boundBox.Y
                Else
                    tmpPos = New Point(20, 20)
                End If

                tmpStroke.Transform(New Matrix(1, 0, 0, 1, tmpPos.X, tmpPos.Y), False)

                Call ShotKeyProcess(False, False, "S")
                inkCanvas1.Select(tmpStroke)

                Call StrokeToClipBoard()

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


#End Region

#Region " Function ReUndo / Redo "
    ''' <summary>
    ''' Each mouse up ends a gesture; items recorded afterwards get a new count.
    ''' </summary>
    Public Sub MyInkCanvas_mouseUp(sender As Object, e As MouseButtonEventArgs)
        If Not _isReUndo Then Exit Sub

        _editingOperationCount += 1
    End Sub

    Public Sub Undo(sender As Object, e As System.Windows.RoutedEventArgs)

        ' Undo and redo are ignored during GetRecentWrite's reload.
        If Not _isReUndo Then Exit Sub

        _cmdStack.Undo()
    End Sub

    Public Sub Redo(sender As Object, e As System.Windows.RoutedEventArgs)

        If Not _isReUndo Then Exit Sub

        _cmdStack.Redo()
    End Sub

    Public Sub ReUndo_Clear()
        _cmdStack.Clear()
    End Sub
#End Region

#Region "Screen Inverted (Eraser on IpenTablte)"
    ''' <summary>
    ''' The eraser end of a stylus switches to stroke erasing and captures the mouse while it is in
    ''' range.
    ''' </summary>
    Private Sub inkCanvas1_StylusInRange(sender As Object, e As StylusEventArgs) Handles inkCanvas1.StylusInRange
        Try
            If e.Inverted Then
                IsPenInverted = True
                inkCanvas1.CaptureMouse()


                CanvasEditingMode = InkCanvasEditingMode.EraseByStroke
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the eraser flag and releases the capture.
    ''' </summary>
    Private Sub inkCanvas1_StylusOutOfRange(ByVal sender As System.Object, ByVal e As System.Windows.Input.StylusEventArgs) Handles inkCanvas1.StylusOutOfRange
        Try
            IsPenInverted = False
            inkCanvas1.ReleaseMouseCapture()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Touch Event (Touch Zoom / Touch Moving)"
    ''' <summary>
    ''' With isPenOnly, a stylus press restores the editing mode that a finger touch suspended.
    ''' </summary>
    Private Sub mainGrd_PreviewStylusDown(sender As Object, e As System.Windows.Input.StylusDownEventArgs) Handles mainGrd.PreviewStylusDown
        ' 如果是手寫筆， inkcanvaus 改回手寫模式。
        If isPenOnly Then
            If touchInfo.isDownEvt Then
                inkCanvas1.EditingMode = touchInfo.orgEditMode
                inkCanvas1.IsHitTestVisible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' With isPenOnly, fingers never ink: the first finger saves the editing mode and turns inking
    ''' off. The second finger records the finger distance; past touchGestureDistance it sets the
    ''' pan reference, and two such touches within 500 ms reset zoom to 1. Further fingers get no
    ''' slot.
    ''' </summary>
    Private Sub mainGrd_TouchEnter(sender As Object, e As System.Windows.Input.TouchEventArgs) Handles mainGrd.TouchEnter
        ' 有 touch 事件，不是手寫筆， inkcanvaus 停止動作。
        If isPenOnly Then
            touchInfo.isDownEvt = True
            inkCanvas1.IsHitTestVisible = False

            If touchID1 = -1 And touchID2 = -1 Then
                ' 取得現在 Edit 編輯模式
                touchInfo.orgEditMode = inkCanvas1.EditingMode

                inkCanvas1.EditingMode = InkCanvasEditingMode.None
            End If

            If touchID1 = -1 Then
                touchID1 = e.TouchDevice.Id
                touch01 = e.TouchDevice
            ElseIf touchID2 = -1 Then
                Dim pt01 As Point
                Dim pt02 As Point

                touchID2 = e.TouchDevice.Id
                touch02 = e.TouchDevice

                pt01 = touch01.GetTouchPoint(frmGrid).Position
                pt02 = e.GetTouchPoint(frmGrid).Position

                ' 紀錄現在兩點的定位距離
                touchPosGab = Math.Sqrt((pt01.X - pt02.X) ^ 2 + (pt01.Y - pt02.Y) ^ 2)

                ' 紀錄第 1 個 touch pos 位置
                If isTouchMove AndAlso touchPosGab > touchGestureDistance Then
                    ' The pan reference is set only when the two fingers are farther apart than
                    ' touchGestureDistance.
                    firstTouchPos = pt02
                End If

                If isTouchZoom AndAlso touchPosGab > touchGestureDistance Then
                    If Math.Abs(Math.Abs(Environment.TickCount) - Math.Abs(touchTick)) < 500 Then
                        Magnification = 1

                        If CanvasEditingMode = InkCanvasEditingMode.Ink OrElse IsTextInputMode Then
                            Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)
                        End If
                        MyDoEvents()
                    End If
                    touchTick = Math.Abs(Environment.TickCount)

                End If
            End If
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' With both fingers down, a change in distance beyond the dead zone zooms and ends the
    ''' handler; otherwise the movement of the second finger pans, clamped so the grid still covers
    ''' frmGrid.
    ''' </summary>
    Private Sub mainGrid_PreviewTouchMove(sender As Object, e As System.Windows.Input.TouchEventArgs) Handles mainGrd.PreviewTouchMove
        Dim fingerDistance As Double
        Dim pt01 As Point
        Dim pt02 As Point

        If isPenOnly Then
            ' 只有當第 2 點接上 手指頭才處理
            If Not (touchID1 = -1 Or touchID2 = -1) Then
                pt01 = touch01.GetTouchPoint(frmGrid).Position
                pt02 = touch02.GetTouchPoint(frmGrid).Position

                fingerDistance = Math.Sqrt((pt01.X - pt02.X) ^ 2 + (pt01.Y - pt02.Y) ^ 2)
                ' Zoom starts once the finger distance changes by more than touchGestureDistance.
                ' The dead zone is subtracted, and the reference follows the fingers. Example: with
                ' dead zone 20, reference 300 and fingers 360 apart, 40/200 adds 0.2 and the
                ' reference becomes 340.
                If isTouchZoom AndAlso Math.Abs(fingerDistance - touchPosGab) > touchGestureDistance Then
                    Dim scaleG As Double

                    scaleG = fingerDistance - touchPosGab
                    If scaleG < 0 Then
                        scaleG += touchGestureDistance
                        touchPosGab = fingerDistance + touchGestureDistance
                    Else
                        scaleG -= touchGestureDistance
                        touchPosGab = fingerDistance - touchGestureDistance
                    End If

                    ' 200 units of change in finger distance alter the scale by 1.
                    scaleG = scaleG / 200

                    scaleG = CanvasScale.ScaleX + scaleG

                    Magnification = scaleG

                    If CanvasEditingMode = InkCanvasEditingMode.Ink OrElse IsTextInputMode Then
                        Me.Cursor = CreateCursor(inkCanvas1.DefaultDrawingAttributes.Width, penColor)
                    End If
                    MyDoEvents()
                    Exit Sub
                End If

                If isTouchMove AndAlso touchPosGab > touchGestureDistance Then
                    Dim gridMargin As Thickness

                    gridMargin = mainGrd.Margin
                    ' The pan follows the second finger only.
                    gridMargin.Left += (pt02.X - firstTouchPos.X)
                    gridMargin.Top += (pt02.Y - firstTouchPos.Y)

                    If gridMargin.Left > 0 Then
                        gridMargin.Left = 0
                    End If
                    If gridMargin.Top > 0 Then
                        gridMargin.Top = 0
                    End If

                    ' Example: a grid 3840 wide in a form 1920 wide with Left -2500 would end at
                    ' 1340, so Left becomes -1920.
                    If gridMargin.Left + mainGrd.ActualWidth < frmGrid.ActualWidth Then
                        gridMargin.Left = frmGrid.ActualWidth - mainGrd.ActualWidth
                    End If
                    If gridMargin.Top + mainGrd.ActualHeight < frmGrid.ActualHeight Then
                        gridMargin.Top = frmGrid.ActualHeight - mainGrd.ActualHeight
                    End If


                    firstTouchPos = pt02

                    SetMainGridMargin(gridMargin)

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Frees the lifted finger's slot; when both slots are free, the saved editing mode and hit
    ''' testing come back.
    ''' </summary>
    Private Sub mainGrid_TouchLeave(sender As Object, e As System.Windows.Input.TouchEventArgs) Handles mainGrd.TouchLeave
        If isPenOnly Then
            If touchID1 = e.TouchDevice.Id Then
                touchID1 = -1
            End If

            If touchID2 = e.TouchDevice.Id Then
                touchID2 = -1
            End If

            If touchID1 = -1 And touchID2 = -1 AndAlso touchInfo.isDownEvt Then
                touchInfo.isDownEvt = False
                inkCanvas1.EditingMode = touchInfo.orgEditMode

                inkCanvas1.IsHitTestVisible = True
            End If
        End If
    End Sub

#End Region

#Region "Function HighLight Mode "
    ''' <summary>
    ''' Toggles the spotlight. Turning it off saves radius and darkness for next time and shrinks
    ''' the hole to nothing before hiding the dark layer. Turning it on starts moving mode so the
    ''' view follows the mouse, centres the hole on the mouse, applies at least 0.1 darkness and a
    ''' radius of 30, and grows the hole open.
    ''' </summary>
    Private Sub changeHighLightMode()
        If IsHighLightMode Then
            ' 關閉 highlight 功能

            ' 更新 highlight 資料<半徑/長寬>
            HighLightInfo.Radius = clipEllip.RadiusX
            HighLightInfo.BgAlpha = grdHighlight.Opacity

            ' 色彩回到 inkcanvas 模式(可顯示)
            IsHighLightMode = False


            ' Mouse 功能回到 inkcanvas 模式(可顯示)
            CanvasEditingMode = InkCanvasEditingMode.None
            If IsToolbarShow Then
                _toolBar.SelectedButton("highLight_Stop", 0)
            End If

            ' 跑 Animation
            Call CloseHighLightAnimation(clipEllip.RadiusX)

        Else

            IsHighLightMode = True

            If Not IsMovingMode Then
                MovingModeStart()
                IsTextInputMode = False
            End If


            CanvasEditingMode = InkCanvasEditingMode.None


            ' 設定 highlight 圓心<m_X, m_Y>
            clipEllip.Center = Mouse.GetPosition(Me)

            ' 設定 highlight opacity 黑幕透明度
            If HighLightInfo.BgAlpha < 0.1 Then HighLightInfo.BgAlpha = 0.1
            grdHighlight.Opacity = HighLightInfo.BgAlpha

            ' 顯示 highlight 黑幕控制項
            grdHighlight.Visibility = Visibility.Visible

            ' 設定 highlight 半徑
            If HighLightInfo.Radius < 30 Then HighLightInfo.Radius = 30

            If IsToolbarShow Then
                _toolBar.SelectedButton("highLight_Begin", 0)
            End If

            Call OpenHighLightAnimation(HighLightInfo.Radius)

        End If
    End Sub

    ''' <summary>
    ''' The radius stays within 30–1000 and is saved as it changes.
    ''' </summary>
    Private Sub setHightLightEllipsSize(ByVal addValue As Double)
        Dim newValue = clipEllip.RadiusX + addValue

        If newValue > 1000 Then
            newValue = 1000
        ElseIf newValue < 30 Then
            newValue = 30
        End If

        clipEllip.RadiusX = newValue
        clipEllip.RadiusY = newValue
        HighLightInfo.Radius = clipEllip.RadiusX

    End Sub

    ''' <summary>
    ''' Opacity stays within 0.1–1, so the dark layer never vanishes entirely while it is on.
    ''' </summary>
    Private Sub setHighLightAlpha(ByVal addValue As Double)

        Dim newValue = grdHighlight.Opacity + addValue

        If newValue > 1 Then
            newValue = 1
        ElseIf newValue < 0.1 Then
            newValue = 0.1
        End If

        grdHighlight.Opacity = newValue
        HighLightInfo.BgAlpha = grdHighlight.Opacity
    End Sub

    ''' <summary>
    ''' Grows both radii from 0 to r over 0.4 s with a BackEase EaseIn, which pulls back a little
    ''' before rising. FillBehavior.Stop drops the animated value afterwards, so the completion
    ''' handler sets the final radius. Built once; later calls only change the end radius.
    ''' </summary>
    Private Sub OpenHighLightAnimation(ByVal r As Double)
        ' r = radius
        If sbOnHighLight Is Nothing Then
            Dim daX As New DoubleAnimation()
            Dim daY As New DoubleAnimation()
            Dim tmpBack As New BackEase()

            sbOnHighLight = New Storyboard()

            tmpBack.EasingMode = EasingMode.EaseIn
            tmpBack.Amplitude = 1

            daX.EasingFunction = tmpBack
            daX.From = 0
            daX.To = r
            daX.Duration = TimeSpan.FromSeconds(0.4)
            daX.FillBehavior = FillBehavior.Stop
            Storyboard.SetTargetName(daX, "clipEllip")
            Storyboard.SetTargetProperty(daX, New PropertyPath(EllipseGeometry.RadiusXProperty))
            sbOnHighLight.Children.Add(daX)

            daY.EasingFunction = tmpBack
            daY.From = 0
            daY.To = r
            daY.Duration = TimeSpan.FromSeconds(0.4)
            daY.FillBehavior = FillBehavior.Stop
            Storyboard.SetTargetName(daY, "clipEllip")
            Storyboard.SetTargetProperty(daY, New PropertyPath(EllipseGeometry.RadiusYProperty))
            sbOnHighLight.Children.Add(daY)

            AddHandler sbOnHighLight.Completed, AddressOf OpenHighLight_Complete
        Else
            CType(sbOnHighLight.Children(0), DoubleAnimation).To = r
            CType(sbOnHighLight.Children(1), DoubleAnimation).To = r
        End If

        sbOnHighLight.Begin(frmGrid)

    End Sub

    ''' <summary>
    ''' The reverse, from r to 0. It is built once with only the start radius updated later, and its
    ''' completion hides the dark layer.
    ''' </summary>
    Private Sub CloseHighLightAnimation(ByVal r As Double)
        ' r = radius

        If sbOffHighLight Is Nothing Then
            Dim daX As New DoubleAnimation()
            Dim daY As New DoubleAnimation()
            Dim tmpBack As New BackEase()

            sbOffHighLight = New Storyboard()

            tmpBack.EasingMode = EasingMode.EaseIn
            tmpBack.Amplitude = 1

            daX.EasingFunction = tmpBack
            daX.From = r
            daX.To = 0
            daX.Duration = TimeSpan.FromSeconds(0.4)
            daX.FillBehavior = FillBehavior.Stop
            Storyboard.SetTargetName(daX, "clipEllip")
            Storyboard.SetTargetProperty(daX, New PropertyPath(EllipseGeometry.RadiusXProperty))
            sbOffHighLight.Children.Add(daX)

            daY.EasingFunction = tmpBack
            daY.From = r
            daY.To = 0
            daY.Duration = TimeSpan.FromSeconds(0.4)
            daY.FillBehavior = FillBehavior.Stop
            Storyboard.SetTargetName(daY, "clipEllip")
            Storyboard.SetTargetProperty(daY, New PropertyPath(EllipseGeometry.RadiusYProperty))
            sbOffHighLight.Children.Add(daY)

            AddHandler sbOffHighLight.Completed, AddressOf CloseHighLight_Complete
        Else
            CType(sbOffHighLight.Children(0), DoubleAnimation).From = r
            CType(sbOffHighLight.Children(1), DoubleAnimation).From = r
        End If

        sbOffHighLight.Begin(frmGrid)
    End Sub

    ''' <summary>
    ''' Sets the radius that the animation released when it stopped.
    ''' </summary>
    Private Sub OpenHighLight_Complete(sender As Object, e As EventArgs)
        ' 設定 highlight 半徑
        clipEllip.RadiusX = HighLightInfo.Radius
        clipEllip.RadiusY = HighLightInfo.Radius
    End Sub

    ''' <summary>
    ''' Hides the layer once the hole has closed and returns focus to the canvas.
    ''' </summary>
    Private Sub CloseHighLight_Complete(sender As Object, e As EventArgs)
        ' 隱藏 highlight 黑幕控制項
        grdHighlight.Visibility = Visibility.Hidden
        Me.Activate()
        Me.Focus()

    End Sub
#End Region

#Region "Function capture screen"
    ''' <summary>
    ''' Copies what this screen shows now, zoom and ink included, after moving the toolbar away. The
    ''' image is saved as JPEG through a file dialog or put on the clipboard with a brief flash. The
    ''' toolbar returns both on success and on error.
    ''' </summary>
    Public Sub ScreenCapture(ByVal IsSaveFile As Boolean)
        Dim w As Double
        Dim h As Double
        Dim capPos As Point
        Dim oldScrTop As Double

        Try
            w = screenRect.Width
            h = screenRect.Height

            capPos = New Point(screenRect.X, screenRect.Y)

            If IsToolbarShow Then
                oldScrTop = _toolBar.Top
                toolBarShowStatus(False, 0)
            End If

            Using bitmap = New System.Drawing.Bitmap(CType(w, Integer), CType(h, Integer))
                Using g = System.Drawing.Graphics.FromImage(bitmap)
                    g.CopyFromScreen(capPos.X, capPos.Y, 0, 0, bitmap.Size)

                End Using

                If IsSaveFile Then
                    Dim fileName As String = GetSaveFileName(res.m65 & "(*.jpg)|*.jpg", "saveDraw", "", True)
                    If fileName <> "" Then
                        bitmap.Save(fileName, System.Drawing.Imaging.ImageFormat.Jpeg)
                    End If
                Else

                    System.Windows.Forms.Clipboard.SetImage(bitmap)
                    Call WpfStoryBoard.FadeInOutAnimation(rectScreen, 0.5, 0, 1, Nothing, FillBehavior.Stop)
                End If


            End Using

            If IsToolbarShow Then
                toolBarShowStatus(True, oldScrTop)
            End If

        Catch ex As Exception
            If IsToolbarShow Then toolBarShowStatus(True, oldScrTop)
            MtrMsg(ex.Message)
        End Try

    End Sub
#End Region

#Region "Function Area Screen Capture"
    ''' <summary>
    ''' Runs the modal area-capture window over this screen. While it is open, the moving task is
    ''' stopped, hit testing is off, and IsCaptureSelectMode keeps FocusLayer hidden; afterwards
    ''' moving resumes if it was running before.
    ''' </summary>
    Private Sub BeginAreaSelect()
        Dim isMovingOld As Boolean = False
        Dim oldScrTop As Double

        IsCaptureSelectMode = True

        If IsMovingMode Then
            isMovingOld = True
            MovingModeStop()
        End If


        Me.IsHitTestVisible = False

        Try
            Dim tmpAreaSelect As New frm_Capture_Select(screenRect)
            If IsToolbarShow Then
                oldScrTop = _toolBar.Top
                toolBarShowStatus(False, 0)
            End If
            tmpAreaSelect.ShowDialog()

            If IsToolbarShow Then
                toolBarShowStatus(True, oldScrTop)
            End If

        Catch ex As Exception
            MtrMsg(ex.Message)
        End Try

        IsCaptureSelectMode = False

        Me.IsHitTestVisible = True

        Me.Activate()

        If isMovingOld Then
            MovingModeStart()
        End If

    End Sub

#End Region

End Class
