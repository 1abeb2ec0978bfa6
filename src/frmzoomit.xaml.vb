' Shows a magnified view of one screen inside this WPF window. It does this by placing a Windows
' Magnification API "Magnifier" child window in the client area and moving that window's source
' rectangle to follow the cursor. Loaded reads the initial zoom and the screen bounds.
' ContentRendered calls BeginMagify, which initialises the API, creates the child window and
' starts a background loop that calls UpdateMaginifier and MagSetWindowSource about every 10 ms.
' The UI thread and the loop share hwndMag, captureRect and the IsZoomPause, IsZoomStop and
' IsProcessing flags. Every exit path ends in MyExit, which stops the loop before uninitialising
' the API and closing the window.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Threading


Partial Public Class frmZoom


#Region "Define Variabies"

    ''' <summary>
    ''' Handle of this WPF window, set in BeginMagify; SetInitSize and SetupMagnifier read it, so
    ''' Magnification must not be set before it is assigned.
    ''' </summary>
    Private MyHwnd As IntPtr
    ''' <summary>
    ''' Magnifier child window; it stays zero until BeginMagify creates it, and each zoom change
    ''' replaces it with a new window.
    ''' </summary>
    Private hwndMag As IntPtr = IntPtr.Zero
    Private _Magnification As Single

    ''' <summary>
    ''' Nine floats laid out in order for MagSetWindowTransform; the constructor leaves the other
    ''' fields zero, so a factor of 2 scales x and y by 2 with no offset.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Friend Structure Transformation
        Public m00 As Single
        Public m10 As Single
        Public m20 As Single
        Public m01 As Single
        Public m11 As Single
        Public m21 As Single
        Public m02 As Single
        Public m12 As Single
        Public m22 As Single
        Public Sub New(ByVal magnificationFactor As Single)
            Me.New()
            Me.m00 = magnificationFactor
            Me.m11 = magnificationFactor
            Me.m22 = 1.0F
        End Sub
    End Structure

    ''' <summary>
    ''' Same layout as the Win32 RECT, so it can be passed straight to GetClientRect,
    ''' MagSetWindowSource and the magnifier code.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Friend Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
        Public Sub New(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
            Me.New()
            Me.left = left
            Me.right = right
            Me.top = top
            Me.bottom = bottom
        End Sub

        ''' <summary>
        ''' Rectangle at the origin; RECT(0, 0) has left = right = 0, which UpdateMaginifier treats
        ''' as "no position yet".
        ''' </summary>
        Public Sub New(ByVal width As Integer, ByVal height As Integer)
            Me.New()
            Me.left = 0
            Me.top = 0
            Me.right = width
            Me.bottom = height
        End Sub

        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim A As RECT = If(obj Is Nothing, New RECT(), CType(obj, RECT))
            Return A.left = Me.left AndAlso A.right = Me.right AndAlso A.top = Me.top AndAlso A.bottom = Me.bottom
        End Function
        ''' <summary>
        ''' XOR of the four edges, so equal rectangles always give equal hashes.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.left Xor Me.top Xor Me.right Xor Me.bottom
        End Function
        Public Shared Operator =(ByVal a As RECT, ByVal b As RECT) As Boolean
            Return (a.left = b.left AndAlso a.right = b.right AndAlso a.top = b.top AndAlso a.bottom = b.bottom)
        End Operator
        Public Shared Operator <>(ByVal a As RECT, ByVal b As RECT) As Boolean
            Return Not (a = b)
        End Operator

    End Structure

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Friend Structure POINT
        Public x As Integer
        Public y As Integer
        Public Sub New(ByVal x As Integer, ByVal y As Integer)
            Me.New()
            Me.x = x
            Me.y = y
        End Sub
    End Structure

    ''' <summary>
    ''' Result of MagInitialize; InvertColor, ResizeMagnifier, UpdateMaginifier and MyExit all do
    ''' nothing with the API while it is False.
    ''' </summary>
    Private initMag As Boolean
    Private _InvertColor As Boolean = False
    Public screenIndex As Integer
    ''' <summary>
    ''' Bounds of the chosen screen in device pixels, used to decide cursor visibility and to keep
    ''' the capture rectangle on that screen.
    ''' </summary>
    Private screenRect As System.Windows.Rect
    ''' <summary>
    ''' The Magnification API requires MagInitialize before any Magnifier-class window is created
    ''' and MagUninitialize once they are no longer used.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Magnification.dll", EntryPoint:="MagInitialize", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Private Shared Function MagInitialize() As Boolean : End Function

    <System.Runtime.InteropServices.DllImport("Magnification.dll", EntryPoint:="MagSetWindowSource", CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Private Shared Function MagSetWindowSource(ByVal hwnd As IntPtr, ByVal rect As RECT) As Boolean : End Function

    <System.Runtime.InteropServices.DllImport("Magnification.dll", EntryPoint:="MagUninitialize", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function MagUninitialize() As Boolean : End Function

    <System.Runtime.InteropServices.DllImport("Magnification.dll", EntryPoint:="MagSetWindowTransform", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function MagSetWindowTransform(ByVal hwnd As IntPtr, ByRef pTransform As Transformation) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("Magnification.dll", EntryPoint:="MagShowSystemCursor")> _
    Private Shared Function MagShowSystemCursor(ByVal fShowCursor As Boolean) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)> _
    Private Shared Function GetModuleHandle(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal modName As [String]) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function GetClientRect(ByVal hWnd As IntPtr, ByRef rect As RECT) As Boolean
    End Function


    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="CreateWindowExW", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Private Shared Function CreateWindow(ByVal dwExStyle As Integer, _
    ByVal lpClassName As String, _
    ByVal lpWindowName As String, _
    ByVal dwStyle As Integer, _
    ByVal x As Integer, _
    ByVal y As Integer, _
    ByVal nWidth As Integer, _
    ByVal nHeight As Integer, _
    ByVal hWndParent As IntPtr, _
    ByVal hMenu As IntPtr, _
    ByVal hInstance As IntPtr, _
    ByVal lParam As IntPtr) _
    As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function DestroyWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function GetCursorPos(ByRef pt As POINT) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function SetCursorPos(ByVal x As Integer, ByVal y As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function ScreenToClient(ByVal hWnd As IntPtr, ByRef rect As POINT) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="InvalidateRect", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function InvalidateRect(ByVal hWnd As IntPtr, ByVal rect As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> ByVal [erase] As Boolean) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, _
        x As Integer, y As Integer, cx As Integer, cy As Integer, flags As Integer) As Boolean

    End Function
    ''' <summary>
    ''' Standard Win32 z-order values passed to SetWindowPos as hWndInsertAfter.
    ''' </summary>
    Private Shared HWND_TOPMOST As IntPtr = New IntPtr(-1)
    Private Shared HWND_NOTOPMOST As IntPtr = New IntPtr(-2)

    ''' <summary>
    ''' The string is marshalled as a pointer to an ANSI string.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Friend Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> _
        Public lpData As String
    End Structure
    Public Event ZoomError(ByVal sender As Object, ByVal ErrCode As Integer, ByVal ErrMessage As String)
    ''' <summary>
    ''' Client rectangle of this window from GetClientRect; left and top are 0, so right and bottom
    ''' also serve as width and height.
    ''' </summary>
    Private magWindowRect As New RECT

    ''' <summary>
    ''' Starts at RECT(0, 0), so the first UpdateMaginifier call centres the capture on the cursor.
    ''' </summary>
    Private captureRect As New RECT(0, 0)
    Private MyFrmSize As System.Drawing.Size
    Private CaptureWidth As Integer
    Private CaptureHeight As Integer
    ''' <summary>
    ''' Fraction of the capture size that, after dividing by the zoom, becomes the margin that makes
    ''' the view start panning.
    ''' </summary>
    Private scrRatio As Double = 0.15

    Private MarginW As Integer
    Private MarginH As Integer

    ''' <summary>
    ''' These flags are read by the background loop and written from the UI thread; IsProcessing
    ''' stays True until the loop has exited.
    ''' </summary>
    Private IsZoomPause As Boolean = False
    Private IsZoomStop As Boolean = False
    Private IsProcessing As Boolean = False
    Private _IsMouserPosLock As Boolean = False
    Private _LockMousePosition As POINT

    Private Const WS_EX_CLIENTEDGE As Integer = &H200
    Private Const WC_MAGNIFIER As String = "Magnifier"
    Private Const WS_CHILD As Integer = &H40000000
    Private Const MS_SHOWMAGNIFIEDCURSOR As Integer = &H1
    Private Const MS_CLIPAROUNDCURSOR As Integer = &H2
    Private Const MS_INVERTCOLORS As Integer = &H4
    Private Const WS_VISIBLE As Integer = &H10000000
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOACTIVATE As Integer = &H10

    Const GWL_EXSTYLE As Integer = (-20)
    Const GWL_STYLE As Integer = (-16)
    Const WS_EX_TRANSPARENT As Integer = &H20

    Const WS_EX_LAYERED As Integer = &H80000

    Const GWL_WNDPROC As Integer = (-4)
    Const WM_COPYDATA As Integer = &H4A
    Const WM_KEYDOWN As Integer = &H100
    Const WM_KEYUP As Integer = &H101
    <System.Runtime.InteropServices.DllImport("user32", entrypoint:="GetWindowLongPtr")> _
    Private Shared Function GetWindowLongPtr(ByVal hwnd As IntPtr, ByVal nIndex As Integer) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", entrypoint:="SetWindowLongPtr")> _
    Private Shared Function SetWindowLongPtr(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", entrypoint:="SetLayeredWindowAttributes")> _
    Private Shared Function SetLayeredWindowAttributes(ByVal hWnd As IntPtr, ByVal crKey As Integer, _
        ByVal Alpha As Byte, ByVal dwFlags As Integer) As Boolean
    End Function

    Private Const LWA_ALPHA As Integer = &H2
    ''' <summary>
    ''' The Magnification setter clamps every value to this range.
    ''' </summary>
    Public Property MinMagify As Double = 1.0

    Public Property MaxMagify As Double = 5.0
    Public Property InitMagify As Double
    ''' <summary>
    ''' Window that each loop pass puts back on top; zero means BeginMagify uses this window's own
    ''' handle.
    ''' </summary>
    Public Property TopMostFormHwnd As IntPtr = 0
#End Region

    ''' <summary>
    ''' The screen index is only stored here; Loaded uses it to look up the screen bounds.
    ''' </summary>
    Public Sub New(ByVal scrIndex As Integer)
        MyBase.New()

        ' This call is required by the designer.
        Me.InitializeComponent()
        Me.screenIndex = scrIndex
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Any failure here, such as an index outside Screen.AllScreens, raises code -1033 and closes
    ''' the window.
    ''' </summary>
    Private Sub frmZoom_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Dim tindex As Integer = screenIndex
            Dim m_InitZoom As String
            m_InitZoom = ReadRegKey("CU", "Software\ICanZoomit", "InitZoom", True)
            ' A missing or non-numeric stored value falls back to a zoom of 1.5; the setter later
            ' clamps it to the Min and Max range.
            If m_InitZoom <> "" AndAlso IsNumeric(m_InitZoom) Then
                Me.InitMagify = CType(m_InitZoom, Double)
            Else
                Me.InitMagify = 1.5
            End If
            Dim scX As Integer = tindex  'ref to 0 index in Screen.AllScreens of .NET framework
            screenRect = New System.Windows.Rect(New System.Windows.Point(System.Windows.Forms.Screen.AllScreens(scX).Bounds.Left, System.Windows.Forms.Screen.AllScreens(scX).Bounds.Top), New System.Windows.Size(System.Windows.Forms.Screen.AllScreens(scX).Bounds.Width, System.Windows.Forms.Screen.AllScreens(scX).Bounds.Height))
        Catch ex As Exception
            RaiseEvent ZoomError(Me, -1033, ex.Message)
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the first render, by which time the window has a handle and a client size for
    ''' SetInitSize and SetupMagnifier.
    ''' </summary>
    Private Sub frmZoom_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        Try
            BeginMagify()
        Catch ex As Exception
            RaiseEvent ZoomError(Me, -1039, ex.Message)
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' ResizeMagnifier returns at once until the magnifier exists, so size changes during startup
    ''' are harmless.
    ''' </summary>
    Private Sub frmZoom_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs) Handles Me.SizeChanged
        Try
            ResizeMagnifier()
        Catch ex As Exception
            RaiseEvent ZoomError(Me, -1034, ex.Message)
            Close()
        End Try
    End Sub

    Private Sub frmZoom_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' A close that did not come through MyExit (the user, or an error handler calling Close)
        ' is put off and redone by MyExit, so the loop stops and the magnifier is released first.
        If Not IsZoomStop Then
            e.Cancel = True
            ' Queued rather than called directly, so MyExit runs after this Closing handler has
            ' returned.
            Dispatcher.BeginInvoke(New Action(AddressOf MyExit))
        End If
    End Sub

    Public Property Magnification() As Single
        Get
            Return _Magnification

        End Get
        Set(ByVal value As Single)
            Try
                Dim oldHwndMag As IntPtr
                ' Example: with the default range of 1 to 5, a value of 5.2 becomes 5 and 0.8
                ' becomes 1.
                If (value < MinMagify) Then
                    value = CType(MinMagify, Single)
                ElseIf value > MaxMagify Then
                    value = CType(MaxMagify, Single)
                End If
                ' Clamped repeats, such as calling magnify at the maximum, end here without
                ' rebuilding the window.
                If (_Magnification = value) Then
                    Exit Property
                Else
                    ' Pausing stops the background loop from using hwndMag and captureRect while
                    ' they are replaced; a pause the caller had set is kept afterwards.
                    Dim wasPaused As Boolean = IsZoomPause
                    IsZoomPause = True
                    _Magnification = value
                    ' Recomputes the capture size for the new factor before the replacement window
                    ' is built.
                    SetInitSize()
                    If Not (hwndMag = IntPtr.Zero) Then
                        oldHwndMag = hwndMag
                        ' The transform is set when the window is created, so a new zoom means a
                        ' new magnifier window; the new window is created before the old one is
                        ' destroyed.
                        hwndMag = SetupMagnifier()
                        ' Writing the property again applies the inverted style to the new window,
                        ' which was created without it.
                        If InvertColor Then
                            InvertColor = True
                        End If
                        ' Computed and applied twice; the second pass starts from the rectangle
                        ' the first one produced with the new capture size.
                        captureRect = UpdateMaginifier()
                        MagSetWindowSource(hwndMag, captureRect)
                        captureRect = UpdateMaginifier()
                        MagSetWindowSource(hwndMag, captureRect)

                        ' Destroyed only after the new window has a source, and while the loop is
                        ' still paused.
                        DestroyWindow(oldHwndMag)

                    End If
                    IsZoomPause = wasPaused

                End If
            Catch ex As Exception
                RaiseEvent ZoomError(Me, -1035, ex.Message)
                Close()
            End Try

        End Set

    End Property
    Public Property InvertColor() As Boolean
        Get
            Return _InvertColor
        End Get
        Set(ByVal value As Boolean)
            ' Before initialisation or window creation the value is dropped and the stored flag
            ' stays unchanged.
            If Not initMag Then
                Exit Property
            End If
            If hwndMag = IntPtr.Zero Then Exit Property
            ' Each branch replaces the whole window style. In _IsWin11Mode the magnified-cursor
            ' bit is left out, as it is in SetupMagnifier.
            If value = True Then
                If _IsWin11Mode Then
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE Or MS_INVERTCOLORS)
                Else
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE Or MS_SHOWMAGNIFIEDCURSOR Or MS_INVERTCOLORS)
                End If
            Else
                If _IsWin11Mode Then
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE)
                Else
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE Or MS_SHOWMAGNIFIEDCURSOR)
                End If
            End If
            _InvertColor = value
        End Set
    End Property
    Public Property IsMouserPosLock() As Boolean
        Get
            Return _IsMouserPosLock
        End Get
        Set(ByVal value As Boolean)
            ' Locking records the cursor position; unlocking moves the cursor back there. Setting
            ' the current value again does nothing.
            If Not (value = _IsMouserPosLock) Then
                If value = True Then
                    GetCursorPos(_LockMousePosition)
                Else
                    SetCursorPos(_LockMousePosition.x, _LockMousePosition.y)

                End If
                _IsMouserPosLock = value
            End If
        End Set
    End Property
    Public Property IsPause() As Boolean
        Get
            Return IsZoomPause
        End Get
        Set(ByVal value As Boolean)
            IsZoomPause = value
            ' While paused the loop stops calling UpdateMaginifier, which is what toggles the
            ' system cursor, so the cursor is made visible here.
            If value Then
                MagShowSystemCursor(True)
            End If
        End Set
    End Property


    Public WriteOnly Property IsMagWindowShowCursor As Boolean
        Set(ByVal value As Boolean)
            ' Rewrites the style to add or drop the magnified cursor, keeping the invert bit from
            ' InvertColor; _InvertColor itself is not changed.
            If hwndMag = IntPtr.Zero Then
                Exit Property
            End If

            If value Then
                If InvertColor Then
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE Or MS_SHOWMAGNIFIEDCURSOR Or MS_INVERTCOLORS)
                Else
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE Or MS_SHOWMAGNIFIEDCURSOR)

                End If

            Else
                If InvertColor Then
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE Or MS_INVERTCOLORS)
                Else
                    SetWindowLongPtr(hwndMag, GWL_STYLE, WS_CHILD Or WS_VISIBLE)

                End If

            End If
            ' Re-applies the source so the new style takes effect, then puts the top-most window
            ' back on top, as the loop does.
            If MagSetWindowSource(hwndMag, captureRect) Then
                SetWindowPos(TopMostFormHwnd, HWND_TOPMOST, 0, 0, 0, 0, _
                             SWP_NOSIZE Or SWP_NOMOVE Or SWP_NOACTIVATE)


            End If
        End Set
    End Property
    ''' <summary>
    ''' Converts edge coordinates to position and size, for example RECT(520, 230, 1480, 770)
    ''' becomes X 520, Y 230, width 960 and height 540.
    ''' </summary>
    Public ReadOnly Property GetCaptureRect() As System.Windows.Rect
        Get
            Dim myRect As System.Windows.Rect
            myRect.X = captureRect.left
            myRect.Y = captureRect.top
            myRect.Width = captureRect.right - captureRect.left
            myRect.Height = captureRect.bottom - captureRect.top
            Return myRect
        End Get
    End Property

    Public Sub magnify()
        ' Steps of 0.2 go through the setter, so the result is clamped and may leave the zoom
        ' unchanged.
        Magnification = Magnification + 0.2
    End Sub
    Public Sub reduce()
        Magnification = Magnification - 0.2
    End Sub

    ''' <summary>
    ''' Every shutdown ends here: from Closing, from a failed setup and from a loop error.
    ''' </summary>
    Public Sub MyExit()
        Try
            ' Set first so the loop ends and the Closing handler lets the final Close through.
            IsZoomStop = True
            ' The loop may have hidden the system cursor, so it is shown again before exit.
            MagShowSystemCursor(True)

            ' Waits, in 100 ms steps, for the background loop to see IsZoomStop and clear
            ' IsProcessing, so the magnifier is released only once the loop no longer uses it.
            ' Exceptions are swallowed so Close always runs.
            Do While (IsProcessing)
                MyDoEvents()
                System.Threading.Thread.Sleep(100)
            Loop

            If initMag Then
                ' Called only when MagInitialize succeeded, and only after the loop has stopped
                ' using the magnifier.
                MagUninitialize()
            End If
        Catch ex As Exception

        End Try

        ' IsZoomStop is now True, so Closing does not cancel this close.
        Close()

    End Sub

    Private Sub BeginMagify()
        Try
            ' The handle must be set before Magnification, because the setter calls SetInitSize,
            ' which reads the client rect of MyHwnd.
            MyHwnd = New WindowInteropHelper(Me).Handle

            ' hwndMag is still zero here, so the setter only stores the factor and computes the
            ' capture size.
            Magnification = CType(InitMagify, Single)
            Dim intExTemp As IntPtr = GetWindowLongPtr(MyHwnd, GWL_EXSTYLE)

            ' Layered plus transparent extended styles let mouse input pass through the window to
            ' what lies under it.
            SetWindowLongPtr(MyHwnd, GWL_EXSTYLE, CInt(intExTemp) Or WS_EX_TRANSPARENT Or WS_EX_LAYERED)
            If TopMostFormHwnd = 0 Then TopMostFormHwnd = MyHwnd
            initMag = MagInitialize()
            If initMag Then
                ' Created only after MagInitialize succeeds. A zero handle ends the session
                ' through MyExit.
                hwndMag = SetupMagnifier()
                If hwndMag = IntPtr.Zero Then
                    MyExit()
                    Exit Sub
                End If

                ' Set before the task starts, so an exit requested before it runs still waits
                ' for it and its stop request is not reset.
                IsProcessing = True
                IsZoomStop = False
                ' Background loop: while not paused it recomputes captureRect from the cursor,
                ' applies it, and keeps TopMostFormHwnd on top, then sleeps 10 ms. The
                ' Magnification setter pauses it while it swaps windows.
                Task.Factory.StartNew(Sub()
                                          Dim strErr As String = ""
                                          Try
                                              Do While Not IsZoomStop
                                                  If Not IsZoomPause Then
                                                      captureRect = UpdateMaginifier()
                                                      If MagSetWindowSource(hwndMag, captureRect) Then
                                                          SetWindowPos(TopMostFormHwnd, HWND_TOPMOST, 0, 0, 0, 0, _
                                                             SWP_NOSIZE Or SWP_NOMOVE Or SWP_NOACTIVATE)


                                                      End If
                                                  End If
                                                  System.Threading.Thread.Sleep(10)


                                              Loop
                                              ' Cleared before the Dispatcher.Invoke below, so a
                                              ' MyExit waiting for this flag on the UI thread can
                                              ' finish its wait loop.
                                              IsProcessing = False

                                          Catch ex As Exception
                                              IsProcessing = False
                                              strErr = ex.Message
                                          End Try

                                          ' A loop ended by an exception has its error reported and
                                          ' MyExit run on the UI thread. A loop ended by a stop was
                                          ' stopped by MyExit, which closes the window itself.
                                          Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub()
                                                                                                                              ' strErr is set only by the catch, so a normal stop
                                                                                                                              ' does nothing here and an exception raises -1031
                                                                                                                              ' and exits.
                                                                                                                              If Not strErr = "" Then
                                                                                                                                  RaiseEvent ZoomError(Me, -1031, strErr)
                                                                                                                                  MyExit()
                                                                                                                              End If
                                                                                                                          End Sub))

                                      End Sub)

            End If
        Catch ex As Exception
            ' Setup failures raise -1032 and close; Closing then sends the close through MyExit.
            RaiseEvent ZoomError(Me, -1032, ex.Message)
            Close()
        End Try

    End Sub


    ''' <summary>
    ''' Creates the Magnifier child to fill this window's client area and applies the current zoom
    ''' as a uniform scale. It returns zero on failure and sets no transform in that case.
    ''' </summary>
    Private Function SetupMagnifier() As IntPtr
        Dim hwndMagTemp As IntPtr
        Dim hInst As IntPtr = GetModuleHandle(vbNullString)
        ' In _IsWin11Mode the window is created without MS_SHOWMAGNIFIEDCURSOR.
        If _IsWin11Mode Then
            hwndMagTemp = CreateWindow(0, WC_MAGNIFIER, "ICanZoomitApp", _
                                                    WS_CHILD Or WS_VISIBLE, _
                                                   magWindowRect.left, magWindowRect.top, magWindowRect.right, magWindowRect.bottom, _
                                                   MyHwnd, IntPtr.Zero, hInst, IntPtr.Zero)
        Else
            hwndMagTemp = CreateWindow(0, WC_MAGNIFIER, "ICanZoomitApp", _
                                                       WS_CHILD Or WS_VISIBLE Or MS_SHOWMAGNIFIEDCURSOR, _
                                                      magWindowRect.left, magWindowRect.top, magWindowRect.right, magWindowRect.bottom, _
                                                      MyHwnd, IntPtr.Zero, hInst, IntPtr.Zero)
        End If

        If hwndMagTemp <> IntPtr.Zero Then
            Dim matrix As New Transformation(_Magnification)
            MagSetWindowTransform(hwndMagTemp, matrix)
        End If
        Return hwndMagTemp
    End Function


    Private Sub SetInitSize()
        Try
            ' Example: a 1920x1080 client at zoom 2 gives a capture of 960x540. MarginW is 960 ×
            ' 0.15 / 2 = 72, and MarginH is 540 × 0.15 / 2 = 40.5, which converts to 40 because
            ' conversion rounds halves to even.
            GetClientRect(MyHwnd, magWindowRect)
            MyFrmSize = New System.Drawing.Size(magWindowRect.right - magWindowRect.left, magWindowRect.bottom - magWindowRect.top)
            CaptureWidth = CType(MyFrmSize.Width / _Magnification, Integer)
            CaptureHeight = CType(MyFrmSize.Height / _Magnification, Integer)
            MarginW = CType(CaptureWidth * scrRatio / _Magnification, Integer)
            MarginH = CType(CaptureHeight * scrRatio / _Magnification, Integer)
        Catch ex As Exception
            RaiseEvent ZoomError(Me, -1036, ex.Message)
            Close()
        End Try


    End Sub

    ''' <summary>
    ''' Fits the magnifier to the new client size. The zoom and transform stay the same, so the
    ''' capture size is recalculated to match.
    ''' </summary>
    Private Sub ResizeMagnifier()
        If initMag = False Then Exit Sub
        If hwndMag = IntPtr.Zero Then Exit Sub
        SetInitSize()

        ' Width and height are passed as right and bottom because the client rect starts at 0,0. A
        ' zero insert-after handle puts the child at the top of the z-order.
        SetWindowPos(hwndMag, IntPtr.Zero, magWindowRect.left, magWindowRect.top, magWindowRect.right, magWindowRect.bottom, 0)
    End Sub

    ''' <summary>
    ''' Returns the source rectangle for this tick. It starts from the previous captureRect and
    ''' moves it only as far as needed to keep the cursor at least the margin inside it, then clamps
    ''' it to the screen.
    ''' </summary>
    Private Function UpdateMaginifier() As RECT

        ' Both early returns give RECT(0, 0), which makes the next real call centre on the cursor
        ' again.
        If (Not initMag) Then
            Return New RECT(0, 0)
        End If
        If (hwndMag = IntPtr.Zero) Then
            Return New RECT(0, 0)
        End If

        Dim mp As POINT = New POINT()
        Dim brect As RECT = New RECT()
        GetCursorPos(mp)
        brect = captureRect

        ' Outside this screen the real cursor is shown; inside it the system cursor is hidden,
        ' leaving only the magnified view of the cursor.
        If mp.x < screenRect.X OrElse mp.x > screenRect.X + screenRect.Width OrElse mp.y < screenRect.Y OrElse mp.y > screenRect.Y + screenRect.Height Then
            MagShowSystemCursor(True)
        Else
            MagShowSystemCursor(False)
        End If

        ' At zoom 1 the source is the whole screen, so no panning is needed.
        If Magnification = 1.0 Then
            Return New RECT(CType(screenRect.X, Integer), CType(screenRect.Y, Integer), CType(screenRect.Right, Integer), CType(screenRect.Bottom, Integer))
        End If

        ' First placement, centred on the cursor. Example: a cursor at 1000,500 with a 960x540
        ' capture gives left 520 and top 230.
        If (brect.left = 0 AndAlso brect.right = 0) Then
            brect.left = CType(mp.x - (CaptureWidth / 2), Integer)
            brect.top = CType(mp.y - (CaptureHeight / 2), Integer)
        Else
            ' Example: left 520, right 1480 and MarginW 72. A cursor at 550 is below 592, so left
            ' becomes 478. A cursor at 1450 passes 1480 once the margin is added, so left moves by
            ' 1450 − 1480 + 72 = 42, to 562.
            If (mp.x < (brect.left + MarginW)) Then
                brect.left = mp.x - MarginW
            ElseIf ((mp.x + MarginW) > brect.right) Then
                brect.left += mp.x - brect.right + MarginW
            End If

            If (mp.y < (brect.top + MarginH)) Then
                brect.top = mp.y - MarginH
            ElseIf ((mp.y + MarginH) > brect.bottom) Then
                brect.top += mp.y - brect.bottom + MarginH
            End If
        End If

        ' Clamping the left edge and then deriving the right edge keeps the width at CaptureWidth,
        ' so the source never extends past the screen's left or right side.
        If (brect.left < screenRect.X) Then
            brect.left = CType(screenRect.X, Integer)
        ElseIf (brect.left + CaptureWidth > screenRect.X + screenRect.Width) Then
            brect.left = CType(screenRect.X + screenRect.Width - CaptureWidth, Integer)
        End If

        brect.right = brect.left + CaptureWidth

        ' The same clamp vertically; the bottom edge is derived from the clamped top, so the
        ' height stays CaptureHeight.
        If (brect.top < screenRect.Y) Then
            brect.top = CType(screenRect.Y, Integer)
        ElseIf (brect.top + CaptureHeight > screenRect.Y + screenRect.Height) Then
            brect.top = CType(screenRect.Y + screenRect.Height - CaptureHeight, Integer)
        End If

        brect.bottom = brect.top + CaptureHeight

        Return brect
    End Function

End Class
