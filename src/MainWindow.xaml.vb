Imports System.Windows
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net.WebRequestMethods
Imports System.Web

Imports System.Net
Imports System.Net.Sockets

Imports System.Windows.Threading
Imports System.Globalization

Imports ICanZoomit.Localization

''' <summary>
''' MainWindow is the hub of the program. Its Loaded handler sets up the keyboard hook, the tray
''' icon, the screen rectangles and the settings. After that, hook key presses and tray-menu clicks
''' open or close the zoom, canvas and timer windows. The shared fields _ZoomForm, _DrawForm and
''' _TimerForm each hold at most one live window. The Closed handlers set them back to Nothing and
''' undo the hook and toolbar changes that the matching Start method made.
''' </summary>
Public Class MainWindow

    ''' <summary>
    ''' Started in Loaded and stopped with HookStop while a standalone canvas, the timer or a
    ''' shortcut dialog is open. The matching close path calls HookStart again.
    ''' </summary>
    Private clsHook As New KeybordHook

    ''' <summary>
    ''' Fills a Win32Point with the cursor position in physical screen pixels. Callers ignore the
    ''' Boolean result, so if the call fails the point stays at 0,0.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetCursorPos", CharSet:=CharSet.Auto)>
    Public Shared Function GetCursorPos(ByRef pt As Win32Point) As Boolean
    End Function


    ''' <summary>
    ''' Passed ByRef to native code, so the field order X then Y and the 32-bit width must stay as
    ''' they are.
    ''' </summary>
    Public Structure Win32Point
        Public X As Int32
        Public Y As Int32
    End Structure

    Private notify As System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' File name of the downloaded updater in the program folder. It is deleted at startup, and it
    ''' is also appended to the base path the server sends when the updater is downloaded.
    ''' </summary>
    Private AutoUpdateFile As String = "icanzoomit_update.exe"
    ''' <summary>
    ''' Backing window used only in Win11 mode. StartZoom creates it, StartDraw hides it while a
    ''' canvas sits over the zoom, Draw_Closed shows it again and Zoom_Closed closes it.
    ''' </summary>
    Private frmForWin11 As frmZoomit_Win11
    ''' <summary>
    ''' True while the current canvas was opened on top of a live zoom window. Draw_Closed uses it
    ''' to choose between restoring the zoom window and restarting the hook.
    ''' </summary>
    Private IsCallZoomitForm As Boolean
    ''' <summary>
    ''' Environment.TickCount at the last accepted function shortcut. It starts at construction
    ''' time, so a shortcut pressed within the first second is swallowed too.
    ''' </summary>
    Private TickTimer As Integer = Environment.TickCount
    ''' <summary>
    ''' Guard set by Hook_KeyDown while a function window is being started, so a second shortcut
    ''' that arrives meanwhile is swallowed.
    ''' </summary>
    Private IsFunctionFormStarting As Boolean = False
    ''' <summary>
    ''' Tray items that contextMenu_Shown disables while any feature window is open.
    ''' </summary>
    Private popShotKey As ToolStripItem
    Private popCanvasShotKey As ToolStripItem
    Private popUserAccount As ToolStripItem
    ''' <summary>
    ''' Each dialog field is non-Nothing only while its ShowDialog call is running; it is cleared
    ''' right after the call returns.
    ''' </summary>
    Private frmShotKey As frm_Shotkey
    Private frmCanvasShotKey As frm_Canvas_Shotkey
    Private frmProgramInfo As frm_ProgramInfo


    ''' <summary>
    ''' Works as a toggle. If a canvas, zoom or timer window is open, the first one found (in that
    ''' order) is closed and nothing new opens. So with a canvas over a zoom, this closes only the
    ''' canvas. Otherwise a frmZoom opens on the monitor under the cursor.
    ''' </summary>
    Public Sub StartZoom()

        ' 만약 zoom form이나 draw form이 있다면 종료 시킴
        If Not _DrawForm Is Nothing Then
            _DrawForm.MyExit()
            Return
        End If

        If Not _ZoomForm Is Nothing Then
            _ZoomForm.MyExit()
            Return
        End If

        If Not _TimerForm Is Nothing Then
            _TimerForm.Close()
            Return
        End If

        ' The toolbar stays hidden for the life of the zoom window; Zoom_Closed shows it again.
        HideToolBar()

        Dim cursorPosition As New Win32Point()
        Dim s As Rect
        Dim SelectedScreenIndex As Integer

        Try
            ' Each screen's pixel bounds are tested against the cursor, and the first match wins.
            ' If no screen matches, the index stays 0. Example: two 1920-wide monitors side by
            ' side, cursor at x=2500 gives index 1. At x=1920 the result is index 0, because
            ' Rect.Contains includes the right edge of the first screen.
            GetCursorPos(cursorPosition)

            For i As Integer = 0 To Screen.AllScreens.Count - 1
                s = New Rect(Screen.AllScreens(i).Bounds.X, Screen.AllScreens(i).Bounds.Y, Screen.AllScreens(i).Bounds.Width, Screen.AllScreens(i).Bounds.Height)

                If s.Contains(New Point(cursorPosition.X, cursorPosition.Y)) = True Then
                    SelectedScreenIndex = i
                    Exit For
                End If
            Next

            ' The Closed handler clears _ZoomForm and tears down the Win11 backing window.
            ' ZoomError only reports errors.
            _ZoomForm = New frmZoom(SelectedScreenIndex)
            AddHandler _ZoomForm.ZoomError, AddressOf Zoom_Error
            AddHandler _ZoomForm.Closed, AddressOf Zoom_Closed

            ' Placement uses ScreenRectInfo, which GetScreenDpi stores in device-independent
            ' units, while the monitor was chosen in raw pixels. GetScreenDpi must have run before
            ' this point.
            _ZoomForm.Left = ScreenRectInfo(SelectedScreenIndex).Left
            _ZoomForm.Top = ScreenRectInfo(SelectedScreenIndex).Top
            _ZoomForm.Width = ScreenRectInfo(SelectedScreenIndex).Width
            If _IsWin11Mode Then ' Win11의 경우 .Net Framework로 만든 프로그램은 배경화면이 일부 보이는 증상이 있다. 이를 막기위해 일부러 1픽셀을 줄임
                _ZoomForm.Height = ScreenRectInfo(SelectedScreenIndex).Height - 1
            Else
                _ZoomForm.Height = ScreenRectInfo(SelectedScreenIndex).Height
            End If

            ' Win11상에서 검은부분이 보이는 경우가 있어 이를 해결하기위해 투명화면 폼을 띄워 해결함.
            If _IsWin11Mode Then
                ' The backing window is shown before it becomes the zoom window's Owner, because
                ' WPF throws if Owner is set to a window that has never been shown.
                frmForWin11 = New frmZoomit_Win11
                frmForWin11.Left = _ZoomForm.Left
                frmForWin11.Top = _ZoomForm.Top
                frmForWin11.Width = _ZoomForm.Width
                frmForWin11.Height = _ZoomForm.Height


                frmForWin11.Show()

                _ZoomForm.Owner = frmForWin11
                _ZoomForm.TopMostFormHwnd = New WindowInteropHelper(frmForWin11).Handle
            End If

            _ZoomForm.Show()

        Catch ex As Exception
            ' Errors are only reported here. The toolbar hidden above is not shown again on this
            ' path.
            MtrMsg(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' _ZoomForm is used without a check, so call this only while a zoom window exists.
    ''' </summary>
    Public Sub StopZoom()
        _ZoomForm.MyExit()
    End Sub


    ''' <summary>
    ''' Removes the handler, clears the field and shows the toolbar again. After that, StartZoom,
    ''' StartDraw and StartTimer no longer see a zoom window.
    ''' </summary>
    Private Sub Zoom_Closed(ByVal sender As Object, ByVal e As EventArgs)
        If Not _ZoomForm Is Nothing Then
            RemoveHandler _ZoomForm.Closed, AddressOf Zoom_Closed
            _ZoomForm = Nothing
            ShowToolBar()
        End If

        ' Win11버그로인한 처리용 폼
        If Not frmForWin11 Is Nothing Then
            frmForWin11.Close()
            frmForWin11 = Nothing


        End If

    End Sub


    ''' <summary>
    ''' Shows the error code and the message on two lines.
    ''' </summary>
    Private Sub Zoom_Error(ByVal sender As Object, ByVal ErrCode As Integer, ByVal ErrMessage As String)
        MtrMsg(ErrCode & vbCrLf & ErrMessage)

    End Sub

    ''' <summary>
    ''' IsDrawMode is passed to the canvas (False for the Zoom shortcut, True for Draw). A
    ''' monitorIndex of -1 means the monitor under the cursor. There are three cases: zoom and
    ''' canvas both open, so the canvas closes; zoom open without a canvas, so a canvas opens over
    ''' the zoom; no zoom, so an open canvas or timer closes, or else a standalone canvas opens.
    ''' </summary>
    Public Sub StartDraw(ByVal IsDrawMode As Boolean, Optional ByVal monitorIndex As Integer = -1)
        Dim cursorPosition As New Win32Point()
        Dim s As System.Windows.Rect
        Dim SelectedScreenIndex As Integer

        Try

            ' 만약 zoom form이나 draw form이 있다면 종료 시킴
            If Not _ZoomForm Is Nothing Then ' If zoom form exist, recontinue start draw form
                If Not _DrawForm Is Nothing Then
                    _DrawForm.MyExit()
                    Return
                Else
                    ' The flag is set only in this branch; the canvas will be layered over the
                    ' zoom window.
                    IsCallZoomitForm = True
                End If
            Else
                If Not _DrawForm Is Nothing Then
                    _DrawForm.MyExit()
                    Return
                End If

                If Not _TimerForm Is Nothing Then
                    _TimerForm.Close()
                    Return
                End If

                ' Reset here so a flag left over from an earlier canvas over a zoom cannot send
                ' Draw_Closed down the zoom-restore path.
                IsCallZoomitForm = False

            End If

            If IsCallZoomitForm = False Then

                ' If monitorIndex was -1, choose main monitor.
                ' If monitroIndex value is under 0, call main screen mode 
                If monitorIndex = -1 Then
                    ' Same cursor-to-monitor search as StartZoom; if no screen contains the
                    ' cursor, the index stays 0.
                    GetCursorPos(cursorPosition)

                    For i As Integer = 0 To Screen.AllScreens.Count - 1
                        s = New Rect(Screen.AllScreens(i).Bounds.X, Screen.AllScreens(i).Bounds.Y, Screen.AllScreens(i).Bounds.Width, Screen.AllScreens(i).Bounds.Height)

                        If s.Contains(New System.Windows.Point(cursorPosition.X, cursorPosition.Y)) = True Then
                            SelectedScreenIndex = i
                            Exit For
                        End If
                    Next

                    ' Screen.AllScreens In a personal computer, the main monitor is always zero
                    ' Setting SelectedScreenIndex Zero When getMainScreenIndex < 0
                    If getMainScreenIndex() < 0 Then SelectedScreenIndex = 0
                Else
                    ' No range check is done. An index outside ScreenRectInfo raises an exception,
                    ' which the Catch below reports.
                    SelectedScreenIndex = monitorIndex
                End If


            End If

            If IsCallZoomitForm Then
                ' frmForWin11 exists here because StartZoom always creates it in Win11 mode.
                ' MyDoEvents runs before the canvas is built.
                If _IsWin11Mode Then frmForWin11.Visibility = Windows.Visibility.Hidden : MyDoEvents()


                ' The zoom is frozen: paused, cursor hidden in the magnifier, mouse position
                ' locked. The canvas is built from the zoom's screen, capture rectangle and
                ' magnification, and then the zoom window is hidden. Draw_Closed reverses all four
                ' changes.
                _ZoomForm.IsPause = True
                _ZoomForm.IsMagWindowShowCursor = False
                _ZoomForm.IsMouserPosLock = True
                SelectedScreenIndex = _ZoomForm.screenIndex
                _DrawForm = New frmCanvas(_ZoomForm.screenIndex, True, True, _ZoomForm.GetCaptureRect, _ZoomForm.Magnification)
                _ZoomForm.Visibility = Windows.Visibility.Hidden

            Else
                _DrawForm = New frmCanvas(SelectedScreenIndex, IsDrawMode)
            End If
            ' Draw_Closed clears _DrawForm and either restores the zoom window or restarts the
            ' hook.
            AddHandler _DrawForm.Closed, AddressOf Draw_Closed


            ' Unlike the zoom window, the canvas uses the full screen height in Win11 mode too.
            _DrawForm.Left = ScreenRectInfo(SelectedScreenIndex).Left
            _DrawForm.Top = ScreenRectInfo(SelectedScreenIndex).Top
            _DrawForm.Width = ScreenRectInfo(SelectedScreenIndex).Width
            _DrawForm.Height = ScreenRectInfo(SelectedScreenIndex).Height

            _DrawForm.Show()

        Catch ex As Exception
            ' The Return skips HookStop, so the hook keeps running after a failed start.
            MtrMsg(ex.Message)
            Return
        End Try


        ' The hook is paused only for a standalone canvas. Over a zoom it keeps running, and
        ' Hook_KeyDown passes every key through anyway while _DrawForm exists.
        If IsCallZoomitForm = False Then clsHook.HookStop()

    End Sub

    Private Sub Draw_Closed(ByVal sender As Object, ByVal e As EventArgs)

        If Not _DrawForm Is Nothing Then
            RemoveHandler _DrawForm.Closed, AddressOf Draw_Closed
            _DrawForm = Nothing
        End If

        ' Restores the frozen zoom window and returns. The hook was never stopped on this path, so
        ' it is not restarted.
        If IsCallZoomitForm Then
            _ZoomForm.IsMagWindowShowCursor = True
            _ZoomForm.IsMouserPosLock = False
            _ZoomForm.IsPause = False
            _ZoomForm.Visibility = Windows.Visibility.Visible
            If _IsWin11Mode Then frmForWin11.Visibility = Windows.Visibility.Visible
            Return
        Else
            clsHook.HookStart()
        End If

    End Sub


    ''' <summary>
    ''' Copies the canvas's IsFitToCurve setting into the ink canvas's default drawing attributes.
    ''' It does nothing when no canvas is open.
    ''' </summary>
    Public Sub ChangeFitToCurve()
        If Not _DrawForm Is Nothing Then
            _DrawForm.inkCanvas1.DefaultDrawingAttributes.FitToCurve = _DrawForm.IsFitToCurve

        End If

    End Sub

    ''' <summary>
    ''' Reloads the cursor colours, opacity and size into the shared CursorSetupInfo first, then
    ''' sets CanvasEditingMode again to its current value.
    ''' </summary>
    Public Sub ChangeCursorSetup()
        If Not _DrawForm Is Nothing Then
            Call getCursorSetupInfo()
            _DrawForm.CanvasEditingMode = _DrawForm.CanvasEditingMode


        End If

    End Sub


    ''' <summary>
    ''' Also a toggle, with this order: a canvas over a zoom closes only the canvas; a zoom alone
    ''' closes; a canvas closes; a timer closes. Only when nothing is open does a timer open on the
    ''' monitor under the cursor. Unlike StartDraw, there is no fallback to the primary screen.
    ''' </summary>
    Public Sub StartTimer()

        ' 만약 zoom form이나 draw form이 있다면 종료 시킴
        If Not _ZoomForm Is Nothing Then
            If Not _DrawForm Is Nothing Then
                _DrawForm.MyExit()
                Return
            Else
                _ZoomForm.MyExit()
                Return
            End If
        End If

        If Not _DrawForm Is Nothing Then
            _DrawForm.MyExit()
            Return
        End If

        If Not _TimerForm Is Nothing Then
            _TimerForm.Close()
            Return
        End If


        Dim cursorPosition As New Win32Point()
        Dim s As Rect
        Dim SelectedScreenIndex As Integer

        Try
            GetCursorPos(cursorPosition)

            For i As Integer = 0 To Screen.AllScreens.Count - 1
                s = New Rect(Screen.AllScreens(i).Bounds.X, Screen.AllScreens(i).Bounds.Y, Screen.AllScreens(i).Bounds.Width, Screen.AllScreens(i).Bounds.Height)

                If s.Contains(New Point(cursorPosition.X, cursorPosition.Y)) = True Then
                    SelectedScreenIndex = i
                    Exit For
                End If
            Next

            _TimerForm = New frmTimer(SelectedScreenIndex)
            AddHandler _TimerForm.Closed, AddressOf Timer_Close

            _TimerForm.Left = ScreenRectInfo(SelectedScreenIndex).Left
            _TimerForm.Top = ScreenRectInfo(SelectedScreenIndex).Top
            _TimerForm.Width = ScreenRectInfo(SelectedScreenIndex).Width
            _TimerForm.Height = ScreenRectInfo(SelectedScreenIndex).Height

            ' Activate and Focus follow Show so the timer window gets keyboard input right away.
            _TimerForm.Show()
            _TimerForm.Activate()
            _TimerForm.Focus()

        Catch ex As Exception
            MtrMsg(ex.Message)
            Return
        End Try

        ' Done only after the timer opened successfully. Timer_Close restarts the hook and shows
        ' the toolbar.
        clsHook.HookStop()
        HideToolBar()


    End Sub

    ''' <summary>
    ''' Runs when the timer window closes and undoes what StartTimer did: clears the field, restarts
    ''' the hook, shows the toolbar.
    ''' </summary>
    Private Sub Timer_Close(ByVal sender As Object, ByVal e As EventArgs)

        If Not _TimerForm Is Nothing Then
            RemoveHandler _TimerForm.Closed, AddressOf Timer_Close
            _TimerForm = Nothing

        End If

        clsHook.HookStart()
        ShowToolBar()

    End Sub


    ''' <summary>
    ''' The culture is chosen before InitializeComponent and before any res string is read. Every
    ''' culture other than ko-KR is switched to en-US; ko-KR leaves res.Culture unchanged.
    ''' </summary>
    Public Sub New()

        If Global.System.Globalization.CultureInfo.CurrentCulture.Name <> "ko-KR" Then
            res.Culture = New CultureInfo("en-US")
        End If

        ' 이 호출은 디자이너에 필요합니다.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The startup order matters. A duplicate-process check comes first. Then Win11 detection,
    ''' registry setup, telemetry and the update check (which may end the app). Then cleanup of old
    ''' startup files, the hook, the tray icon, screen rectangles, account selection and finally the
    ''' settings.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        prgVer = "0.722"
        IsTestMode = False
        server_URL = "vendor.example"

        ' Stores this window in the shared _mainWin.
        _mainWin = Me

        If IsTestMode Then MsgBox("테스트 모드 입니다.")

        Try
            Dim isEndApp As Boolean

            ' Title is used as the process name. When more than one process has that name, this
            ' instance shuts down before touching the registry.
            isEndApp = Not IsCheckProgramRUN(Title)

            If isEndApp Then
                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If

            ' Build 22000 and above turns on Win11 mode. For example, build 19045 gives False and
            ' build 22621 gives True.
            If Environment.OSVersion.Version.Build >= 22000 Then
                _IsWin11Mode = True
            Else
                _IsWin11Mode = False
            End If


            ' ICanZoomit 설치 경로 레지스트리 정보 초기화
            WriteRegKey("CU", "Software\ICanZoomit", "installpath", My.Application.Info.DirectoryPath, False)

            ' ICanZoomit 버전 레지스트리 정보 초기화
            WriteRegKey("CU", "Software\ICanZoomit", "ver", prgVer, False)


            ' Account가 없으면 default Account 집어넣음.
            If ReadRegKey("CU", "Software\ICanZoomit\" & Base64Encode("default"), "InitialColor", False) = "" Then
                Dim clsRegImport As New Registry_Import_Export
                clsRegImport.CreateDefaultAccountRegistryInfo()

            End If


            ' Runs before the update check; sendUserInfo swallows its own failures.
            Call sendUserInfo()

            ' True means the updater was verified and launched, so this instance shuts down.
            If checkVersion() Then
                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If

            Try
                ' Deletes a leftover updater; checkVersion repeats the same deletion.
                If Not Dir(My.Application.Info.DirectoryPath & "\" & AutoUpdateFile, FileAttribute.Archive) = "" Then
                    Kill(My.Application.Info.DirectoryPath & "\" & AutoUpdateFile)
                End If
            Catch ex As Exception
            End Try

            Try
                ' Each old batch file in the Startup folder is deleted, and SetStartUp(True) is
                ' called for it. If neither file exists, startup registration is left alone.
                ' Errors are ignored.
                Dim STARTUP As String = Environment.GetFolderPath(Environment.SpecialFolder.Startup)

                If FileIO.FileSystem.FileExists(STARTUP & "\" & "ICanZoomit.bat") = True Then
                    ' 기존 배치파일을 제거하고 새로 만들어준다.
                    FileIO.FileSystem.DeleteFile(STARTUP & "\" & "ICanZoomit.bat")
                    SetStartUp(True)
                End If
                If FileIO.FileSystem.FileExists(STARTUP & "\" & "ICanZoomit_v2.bat") = True Then
                    ' 기존 배치파일을 제거하고 새로 만들어준다.
                    FileIO.FileSystem.DeleteFile(STARTUP & "\" & "ICanZoomit_v2.bat")
                    SetStartUp(True)
                End If

            Catch ex As Exception
            End Try

            ' Notify_Init must run before GetUserSettiong, which writes popUserAccount.Text.
            ' GetScreenDpi must run before any Start method uses ScreenRectInfo.
            clsHook.HookStart()
            Notify_Init()
            GetScreenDpi()
            AccountCheck()
            GetUserSettiong()


        Catch ex As Exception
            ' Any startup failure shows code -20131 with the message and ends the app.
            MtrMsg("-20131" & vbCrLf & ex.Message)
            My.Application.Shutdown()
        End Try


    End Sub

    ''' <summary>
    ''' Shows the user-selection dialog, modally, when the account key has at least one value name
    ''' not starting with "*". Example: names "*a" and "b" show the dialog; only "*a" does not. A
    ''' missing key never shows it.
    ''' </summary>
    Private Sub AccountCheck()

        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ICanZoomit\account")

        Dim values() As String
        Dim retv_IsSelect As Boolean = False

        If regKey IsNot Nothing Then
            values = regKey.GetValueNames
            For i As Integer = 0 To values.Length - 1
                If Strings.Left(values(i), 1) <> "*" Then
                    retv_IsSelect = True
                    Exit For
                End If
            Next
            regKey.Close()
        End If

        If retv_IsSelect Then
            Dim newSelUsers As New frm_SelectUsers
            newSelUsers.Owner = Me
            newSelUsers.ShowDialog()
        End If
    End Sub

    Public Sub GetUserSettiong()

        ' Both tables are rebuilt from scratch, because this method runs again after the shortcut
        ' dialog closes.
        HotKey = New HotkeyClass
        FncKeyTable.Clear()

        ' Same pattern for each shortcut: an empty registry value gets a default, which is written
        ' back and used. The registry name skeyLiveZoomInvert is stored under the table key
        ' "InvertColor".
        Dim retValue As String = ReadRegKey("CU", "Software\ICanZoomit", "skeyZoom", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "skeyZoom", "0,-1,0,1", True)
            FncKeyTable.Add("Zoom", "0,-1,0,1")
        Else
            FncKeyTable.Add("Zoom", retValue)
        End If

        retValue = ReadRegKey("CU", "Software\ICanZoomit", "skeyDraw", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "skeyDraw", "0,-1,0,2", True)
            FncKeyTable.Add("Draw", "0,-1,0,2")
        Else
            FncKeyTable.Add("Draw", retValue)
        End If

        retValue = ReadRegKey("CU", "Software\ICanZoomit", "skeyTimer", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "skeyTimer", "0,-1,0,3", True)
            FncKeyTable.Add("Timer", "0,-1,0,3")
        Else
            FncKeyTable.Add("Timer", retValue)
        End If


        retValue = ReadRegKey("CU", "Software\ICanZoomit", "skeyLiveZoom", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "skeyLiveZoom", "0,-1,0,4", True)
            FncKeyTable.Add("LiveZoom", "0,-1,0,4")
        Else
            FncKeyTable.Add("LiveZoom", retValue)
        End If

        retValue = ReadRegKey("CU", "Software\ICanZoomit", "skeyLiveZoomInvert", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "skeyLiveZoomInvert", "-1,-1,0,F12", True)
            FncKeyTable.Add("InvertColor", "-1,-1,0,F12")
        Else
            FncKeyTable.Add("InvertColor", retValue)
        End If

        ' The InitZoom default is only written to the registry here, not read.
        retValue = ReadRegKey("CU", "Software\ICanZoomit", "InitZoom", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "InitZoom", "1.75", True)
        End If

        obj_Font.installFontLoad()


        ' Stored as a percentage. Example: "100" gives a ratio of 1.0 and "150" gives 1.5. A
        ' non-numeric value throws.
        retValue = ReadRegKeyDefault("CU", "Software\ICanZoomit", "penHeight", "100")
        penHeigthRatio = retValue / 100


        penHeigthHighLighter = GetRegValueBoolean("CU", "Software\ICanZoomit", "ApplyHPenHeight")
        IsNotLineCalibration = GetRegValueBoolean("CU", "Software\ICanZoomit", "IsNotLineCalibration")


        ' Only a value of "1" sets EscKey_IsExit. Any other value leaves it as it was.
        retValue = ReadRegKey("CU", "Software\ICanZoomit", "esc_IsExit", True)
        If retValue = "1" Then EscKey_IsExit = True


        getCursorSetupInfo()
        getHIghLightInfo()
        getTouchInfo()

        ' Both toolbar flags are True unless the stored value is exactly "no"; a missing value
        ' counts as True.
        If ReadRegKey("CU", "Software\ICanZoomit", "toolbar_IsUseable", True) = "no" Then
            toolbar_IsUseable = False
        Else
            toolbar_IsUseable = True
        End If

        If ReadRegKey("CU", "Software\ICanZoomit", "toolbar_IsHoverMode", True) = "no" Then
            toolbar_IsHoverMode = False
        Else
            toolbar_IsHoverMode = True
        End If

        ShowToolBar()

        ' The account menu item shows the decoded MyAccountID, with " User" appended for the
        ' default account.
        popUserAccount.Text = Base64Decode(MyAccountID)
        If MyAccountID = Base64Encode("default") Then popUserAccount.Text &= " User"

    End Sub

    ''' <summary>
    ''' Shutdown order: the tray icon is disposed so it leaves the notification area, the hook
    ''' stops, and then the toolbar, zoom and canvas windows are closed.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing


        Try
            If Not notify Is Nothing Then
                notify.Dispose()
            End If
        Catch ex As Exception

        End Try


        clsHook.HookStop()


        If Not _toolBar Is Nothing Then
            _toolBar.MyExit()
        End If


        If Not _ZoomForm Is Nothing Then
            _ZoomForm.MyExit()
        End If

        If Not _DrawForm Is Nothing Then
            _DrawForm.MyExit()
        End If


    End Sub

    ''' <summary>
    ''' Returns False only when two or more processes have this name. Example: a count of 1 returns
    ''' True and a count of 2 returns False. A name matching no process also returns True.
    ''' </summary>
    Private Function IsCheckProgramRUN(ByVal processName As String) As Boolean
        If Process.GetProcessesByName(processName).Length > 1 Then
            Return False
        End If

        Return True
    End Function

    Public Sub MyExit()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns the virtual-key code into its Keys name, then inputKeyToShotKey turns that into a
    ''' shortcut string. The string is compared with the entries in FncKeyTable.
    ''' </summary>
    Public Function Hook_KeyDown(ByVal vkCode As Integer, ByVal flags As Integer) As Boolean
        ' LL 훅의 경우 해당 키를 남에게 전달할 지 아닐지를 return 값으로 true/false 로 정해주어야 한다
        ' true를 리턴하면 키 입력이 무시되고 다른 프로그램으로 전달되지 않는다
        If Not _DrawForm Is Nothing Then ' 만일 DrawForm이 활성화 중이라면 모든 키 입력은 무시된다
            ' DrawForm 내부에서 키처리 이벤트를 처리하기 때문에.
            Return False
        End If

        Dim strKeyValue As String
        Dim shotKeyValue As String

        Try
            strKeyValue = CType(vkCode, System.Windows.Forms.Keys).ToString
            shotKeyValue = inputKeyToShotKey(strKeyValue)

            ' 기능키에 해당하는 단축키가 눌려진 경우라면.
            Select Case shotKeyValue
                ' Debounce for the five function shortcuts. Example: last accepted at 5000 ms,
                ' pressed again at 5600 ms, the difference of 600 is under 1000, so the key is
                ' swallowed; at 6200 ms it is accepted.
                Case FncKeyTable("Zoom"), FncKeyTable("Draw"), FncKeyTable("LiveZoom"), FncKeyTable("InvertColor"), FncKeyTable("Timer")
                    If Math.Abs(Environment.TickCount - TickTimer) < 1000 Then Return True
                    If IsFunctionFormStarting Then Return True

                    ' Set before the window starts and cleared in every branch below, including
                    ' InvertColor when no zoom is open.
                    IsFunctionFormStarting = True
                    TickTimer = Environment.TickCount
            End Select


            ' The Zoom shortcut opens a non-draw canvas through StartDraw(False). The LiveZoom
            ' shortcut is the one that opens frmZoom.
            If FncKeyTable("Zoom") = shotKeyValue Then
                StartDraw(False)
                IsFunctionFormStarting = False
                Return True

            ElseIf FncKeyTable("Draw") = shotKeyValue Then
                StartDraw(True)
                IsFunctionFormStarting = False
                Return True

            ElseIf FncKeyTable("LiveZoom") = shotKeyValue Then
                StartZoom()
                IsFunctionFormStarting = False
                Return True

            ElseIf FncKeyTable("InvertColor") = shotKeyValue Then
                ' With no zoom window, InvertColor falls through to Return False, so the key
                ' reaches other programs. The debounce time is still updated.
                IsFunctionFormStarting = False
                If Not _ZoomForm Is Nothing Then
                    _ZoomForm.InvertColor = Not _ZoomForm.InvertColor

                    Return True
                End If

            ElseIf FncKeyTable("Timer") = shotKeyValue Then
                StartTimer()
                IsFunctionFormStarting = False

                Return True

            ElseIf shotKeyValue = "0,-1,0,Up" Then
                If Not _ZoomForm Is Nothing Then
                    _ZoomForm.magnify()
                    IsFunctionFormStarting = False

                    Return True

                End If

            ElseIf shotKeyValue = "0,-1,0,Down" Then
                If Not _ZoomForm Is Nothing Then
                    _ZoomForm.reduce()
                    IsFunctionFormStarting = False

                    Return True

                End If

            End If

            Return False
        Catch
            ' Any failure, such as a table lookup before settings load, passes the key through.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Key releases are never swallowed.
    ''' </summary>
    Public Function Hook_KeyUp(ByVal vkCode As Integer, ByVal flags As Integer) As Boolean
        ' LL 훅의 경우 해당 키를 남에게 전달할 지 아닐지를 return 값으로 true/false 로 정해주어야 한다
        ' true를 리턴하면 키 입력이 무시되고 다른 프로그램으로 전달되지 않는다
        Return False
    End Function


    ''' <summary>
    ''' Builds the tray icon from the packed 16.ico resource and builds its menu. A "-" item becomes
    ''' a ToolStripSeparator. The About entry is added only for the ko-KR culture.
    ''' </summary>
    Private Sub Notify_Init()

        Dim icoStream As System.IO.Stream = System.Windows.Application.GetResourceStream(New Uri("pack://application:,,,/ICanZoomit;component/Images/16.ico")).Stream
        Dim contextMenu As New ContextMenuStrip

        notify = New NotifyIcon

        notify.Icon = New System.Drawing.Icon(icoStream)
        notify.Text = "ICanZoomit"
        AddHandler notify.MouseDoubleClick, AddressOf Notify_DoubleClick


        With contextMenu
            AddHandler .Items.Add(res.m1).Click, AddressOf contextMenu_Zoom
            AddHandler .Items.Add(res.m2).Click, AddressOf contextMenu_Draw
            AddHandler .Items.Add(res.m3).Click, AddressOf contextMenu_LiveZoom
            AddHandler .Items.Add(res.m4).Click, AddressOf contextMenu_Timer
            .Items.Add("-")

            popShotKey = .Items.Add(res.m5)
            AddHandler popShotKey.Click, AddressOf contextMenu_ShotKey


            popCanvasShotKey = .Items.Add(res.m140)
            AddHandler popCanvasShotKey.Click, AddressOf contextMenu_CanvasShotKey


            .Items.Add("-")

            ' Uses MyAccountID as it stands at this point. GetUserSettiong later sets the text
            ' again after AccountCheck has run.
            popUserAccount = .Items.Add(Base64Decode(MyAccountID), ImageSourceToBitmap(getImageSource("icon_user.PNG")))
            If MyAccountID = Base64Encode("default") Then popUserAccount.Text &= " User"
            AddHandler popUserAccount.Click, AddressOf contextMenu_switchUsers
            .Items.Add("-")

            If Global.System.Globalization.CultureInfo.CurrentCulture.Name = "ko-KR" Then
                AddHandler .Items.Add(res.m6).Click, AddressOf contextMenu_About
            End If
            AddHandler .Items.Add(res.m7).Click, AddressOf contextMenu_Close

        End With

        notify.ContextMenuStrip = contextMenu
        ' Opening runs before each display, so the enabled state always matches the current
        ' windows.
        AddHandler notify.ContextMenuStrip.Opening, AddressOf contextMenu_Shown
        notify.Visible = True
    End Sub


    ''' <summary>
    ''' A double-click opens the same shortcut dialog as its menu item.
    ''' </summary>
    Private Sub Notify_DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        contextMenu_ShotKey(sender, Nothing)
    End Sub


    ''' <summary>
    ''' The settings and account items are disabled while a canvas, zoom or timer window is open.
    ''' </summary>
    Private Sub contextMenu_Shown(ByVal sender As System.Object, ByVal e As EventArgs)
        If Not _DrawForm Is Nothing OrElse Not _ZoomForm Is Nothing OrElse Not _TimerForm Is Nothing Then
            popShotKey.Enabled = False
            popCanvasShotKey.Enabled = False
            popUserAccount.Enabled = False
        Else
            popShotKey.Enabled = True
            popCanvasShotKey.Enabled = True
            popUserAccount.Enabled = True

        End If


    End Sub

    Private Sub contextMenu_Zoom(ByVal sender As System.Object, ByVal e As EventArgs)
        StartDraw(False)

    End Sub

    Private Sub contextMenu_Draw(ByVal sender As System.Object, ByVal e As EventArgs)
        StartDraw(True)

    End Sub

    Private Sub contextMenu_LiveZoom(ByVal sender As System.Object, ByVal e As EventArgs)
        StartZoom()

    End Sub

    Private Sub contextMenu_Timer(ByVal sender As System.Object, ByVal e As EventArgs)
        StartTimer()
    End Sub

    ''' <summary>
    ''' Does nothing while a canvas or zoom is open; a timer does not block it. Only one of the two
    ''' shortcut dialogs may exist: the canvas one is closed, or an existing dialog of this kind is
    ''' brought forward instead.
    ''' </summary>
    Public Sub contextMenu_ShotKey(sender As System.Object, e As EventArgs)
        If Not (_DrawForm Is Nothing AndAlso _ZoomForm Is Nothing) Then Exit Sub

        If Not frmCanvasShotKey Is Nothing Then
            frmCanvasShotKey.Close()
            frmCanvasShotKey = Nothing
        Else
            If Not frmShotKey Is Nothing Then
                frmShotKey.Activate()
                frmShotKey.Focus()
                Exit Sub
            End If
        End If


        HideToolBar()

        ' The hook is paused while the modal dialog runs and restarted after settings reload, so
        ' new shortcuts apply in Hook_KeyDown.
        clsHook.HookStop()

        frmShotKey = New frm_Shotkey
        frmShotKey.Owner = Me

        frmShotKey.ShowDialog()
        frmShotKey = Nothing

        GetUserSettiong()

        clsHook.HookStart()

        ' The tooltip depends on the mode: m128_2 when hover mode is off, m128 when it is on.
        If toolbar_IsUseable = True Then
            ShowToolBar()

            _toolBar.ChangeSetting()


            If toolbar_IsHoverMode = False Then

                _toolBar.start.ToolTip = res.m128_2
            Else
                _toolBar.start.ToolTip = res.m128
            End If
            Exit Sub
        Else
            HideToolBar()

        End If


    End Sub

    ''' <summary>
    ''' Mirror of contextMenu_ShotKey for the canvas shortcut dialog. It does not call
    ''' GetUserSettiong afterwards.
    ''' </summary>
    Public Sub contextMenu_CanvasShotKey(sender As System.Object, e As EventArgs)
        If Not (_DrawForm Is Nothing AndAlso _ZoomForm Is Nothing) Then Exit Sub

        If Not frmShotKey Is Nothing Then
            frmShotKey.Close()
            frmShotKey = Nothing
        Else
            If Not frmCanvasShotKey Is Nothing Then
                frmCanvasShotKey.Activate()
                frmCanvasShotKey.Focus()
                Exit Sub
            End If
        End If

        HideToolBar()

        clsHook.HookStop()

        frmCanvasShotKey = New frm_Canvas_Shotkey
        frmCanvasShotKey.Owner = Me


        frmCanvasShotKey.ShowDialog()
        frmCanvasShotKey = Nothing

        clsHook.HookStart()


        If toolbar_IsUseable = True Then
            ShowToolBar()

            _toolBar.ChangeSetting()


            If toolbar_IsHoverMode = False Then

                _toolBar.start.ToolTip = res.m128_2
            Else
                _toolBar.start.ToolTip = res.m128
            End If
            Exit Sub
        Else
            HideToolBar()

        End If

    End Sub

    ''' <summary>
    ''' Opens the switch-users dialog modally; nothing is refreshed here after it closes.
    ''' </summary>
    Public Sub contextMenu_switchUsers(sender As System.Object, e As EventArgs)
        Dim newSelUsers As New frm_SwitchUsers
        newSelUsers.Owner = Me
        newSelUsers.ShowDialog()


    End Sub

    ''' <summary>
    ''' Brings an open About dialog forward rather than opening a second one.
    ''' </summary>
    Private Sub contextMenu_About(ByVal sender As System.Object, ByVal e As EventArgs)
        If Not frmProgramInfo Is Nothing Then
            frmProgramInfo.Activate()
            frmProgramInfo.Focus()
        Else


            frmProgramInfo = New frm_ProgramInfo
            frmProgramInfo.Owner = Me

            frmProgramInfo.ShowDialog()
            frmProgramInfo = Nothing
        End If

    End Sub

    Private Sub contextMenu_Close(ByVal sender As System.Object, ByVal e As EventArgs)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns True only when a newer version was accepted, downloaded, hash-matched and launched.
    ''' With no network it returns the default value, False.
    ''' </summary>
    Private Function checkVersion() As Boolean

        Try
            If Not Dir(My.Application.Info.DirectoryPath & "\" & AutoUpdateFile, FileAttribute.Archive) = "" Then
                Kill(My.Application.Info.DirectoryPath & "\" & AutoUpdateFile)
            End If

        Catch ex As Exception
        End Try


        If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable Then
            Try
                ' The reply has CR and LF removed and is trimmed. It must split on a tab into
                ' exactly two fields: a version and a download base path.
                Dim retv As String = Get_Webpage_Source("http://ver.vendor.example/versionInfo/icanzoomit_ver.asp").Replace(vbCr, "").Replace(vbLf, "").Trim

                Dim retvs() As String = retv.Split(vbTab)

                If retvs.Length <> 2 Then
                    Return False
                End If

                ' 업데이트 필요시 다이어로그 박스 출력 모드로 변환
                If Val(retvs(0)) > Val(prgVer) Then

                    If MsgBox(res.m8, vbYesNo) = MsgBoxResult.No Then
                        Return False
                    End If

                    ' 업데이트 버튼 클릭시 업데이트 파일 다운로드 시도
                    If Not DownLoad_File(retvs(1) & AutoUpdateFile, My.Application.Info.DirectoryPath & "\" & AutoUpdateFile) Then
                        MtrMsg(res.m9)
                        Return False
                    End If

                    Dim fileAddress = My.Application.Info.DirectoryPath & "\" & AutoUpdateFile
                    Dim strFileHash = GetFileHash256(fileAddress)
                    Dim strFileHashToServer As String = GetFileHashToServer(AutoUpdateFile)

                    ' The local file hash must equal the server's value. On a mismatch the user
                    ' sees m66, the file is deleted and no update runs.
                    If strFileHash <> strFileHashToServer Then
                        Try
                            MtrMsg(res.m66)
                            FileIO.FileSystem.DeleteFile(fileAddress)
                        Catch ex As Exception

                        End Try
                        Return False
                    End If


                    ' 업데이트 실행 파일 실행시키기
                    Process.Start(fileAddress, "")

                    Return True

                End If
                ' 업데이트 필요없으면 리턴~

                Return False
            Catch

                Return False
            End Try

        End If
    End Function

    ''' <summary>
    ''' The machine id is the MAC of the first IPv4 address, or a timestamped fallback text if that
    ''' fails. It is joined with the computer name by ":;" and hashed with SHA1 into uppercase hex.
    ''' The hash is posted with the version and raw values, and all errors are ignored.
    ''' </summary>
    Private Sub sendUserInfo()


        Dim MACString As String
        Dim COMName As String


        ' MACString 생성
        Try
            MACString = GetMacAddress(GetMyIP())
        Catch ex As Exception
            MACString = "MAC or IP Error. " & Format(Now(), "yyyyMMddHHmmss")
        End Try

        Try
            COMName = Environment.GetEnvironmentVariable("COMPUTERNAME")
        Catch ex As Exception
            COMName = "COMPUTERNAME Error"
        End Try

        Try

            Dim clinet As New System.Net.WebClient
            Dim retv As Byte()
            Dim formData As New System.Collections.Specialized.NameValueCollection
            Dim encryptStr As String = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(MACString & ":;" & COMName, "SHA1")

            clinet.Encoding = Encoding.UTF8

            formData.Add("code", encryptStr)
            formData.Add("ver", prgVer)
            formData.Add("mac", MACString)
            formData.Add("pn", COMName)
            formData.Add("type", "3")

            retv = clinet.UploadValues("http://" & server_URL & "/member/userLog.aspx", formData)

            Dim tempStr As String = Encoding.UTF8.GetString(retv)

            formData.Clear()
            clinet.Dispose()


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns the first IPv4 address of the host name, or an empty string when there is none.
    ''' </summary>
    Private Shared Function GetMyIP() As String
        Dim host As IPHostEntry
        Dim localIP As String

        host = Dns.GetHostEntry(Dns.GetHostName())
        localIP = String.Empty

        For Each addr As IPAddress In host.AddressList
            If addr.AddressFamily = AddressFamily.InterNetwork Then
                localIP = addr.ToString()
                Exit For

            End If
        Next

        Return localIP
    End Function


    ''' <summary>
    ''' Queries IP-enabled adapters through WMI. Only element 0 of each adapter's IPAddress array is
    ''' compared with ip. The first match with a MAC wins; otherwise the result is Nothing.
    ''' </summary>
    Private Shared Function GetMacAddress(ip As String) As String
        Dim MACResult As String = Nothing

        Dim mObjectQuery As System.Management.ObjectQuery =
            New System.Management.ObjectQuery("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled='TRUE'")
        Dim mManagementObjectSearcher As System.Management.ManagementObjectSearcher =
            New System.Management.ManagementObjectSearcher(mObjectQuery)

        For Each mManagementObject As System.Management.ManagementObject In mManagementObjectSearcher.Get()
            If DirectCast(mManagementObject("IPAddress"), String())(0) = ip AndAlso mManagementObject("MACAddress") IsNot Nothing Then
                MACResult = mManagementObject("MACAddress").ToString
                Exit For
            End If
        Next

        Return MACResult


    End Function


    ''' <summary>
    ''' Opacity is stored as a percentage and scaled to a byte alpha. Example: 100 × 2.55 gives 255,
    ''' and 31 × 2.55 = 79.05 gives 79. Size is a percentage too, so "100" gives 1.0. isShowDraw is
    ''' True only for "1".
    ''' </summary>
    Public Sub getCursorSetupInfo()

        CursorSetupInfo.color01 = StringToMediaColor(ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color01", "#FF0000"))
        CursorSetupInfo.color02 = StringToMediaColor(ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color02", "#FFFFFF"))
        CursorSetupInfo.color03 = StringToMediaColor(ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color03", "#00FF00"))

        CursorSetupInfo.color01.A = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color01_opa", "100") * 2.55
        CursorSetupInfo.color02.A = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color02_opa", "31") * 2.55
        CursorSetupInfo.color03.A = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color03_opa", "31") * 2.55
        CursorSetupInfo.sizeRatio = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_size", "100") / 100

        If ReadRegKey("CU", "Software\ICanZoomit", "cursor_IsShowDraw", True) = "1" Then
            CursorSetupInfo.isShowDraw = True
        Else
            CursorSetupInfo.isShowDraw = False
        End If

    End Sub


    ''' <summary>
    ''' Missing values get defaults (0.72 opacity, 120 radius), which are written back. A
    ''' non-numeric stored value throws on conversion.
    ''' </summary>
    Private Sub getHIghLightInfo()
        Dim retValue As String = ReadRegKey("CU", "Software\ICanZoomit", "HighLight_opa", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "HighLight_opa", "0.72", True)
            HighLightInfo.BgAlpha = 0.72
        Else
            HighLightInfo.BgAlpha = retValue
        End If

        retValue = ReadRegKey("CU", "Software\ICanZoomit", "HighLight_Radius", True)
        If retValue = "" Then
            WriteRegKey("CU", "Software\ICanZoomit", "HighLight_Radius", "120", True)
            HighLightInfo.Radius = 120
        Else
            HighLightInfo.Radius = retValue
        End If



    End Sub

    Private Sub getTouchInfo()
        Dim retValue As String

        '--------------------------------------
        retValue = ReadRegKey("CU", "Software\ICanZoomit", "touchIsEnabled", True)

        ' isPenOnly is True only for a numeric, non-zero value. Example: "5" gives True; "",
        ' "abc", "0" and "0.4" (CInt rounds it to 0) give False.
        If retValue = "" OrElse Not IsNumeric(retValue) OrElse CInt(retValue) = 0 Then
            isPenOnly = False
        Else
            isPenOnly = True
        End If


        '--------------------------------------
        If ReadRegKey("CU", "Software\ICanZoomit", "touchIsMove", True) <> "no" Then
            isTouchMove = True
        Else
            isTouchMove = False
        End If

        '--------------------------------------
        If ReadRegKey("CU", "Software\ICanZoomit", "touchIsZoom", True) <> "no" Then
            isTouchZoom = True
        Else
            isTouchZoom = False
        End If

        '--------------------------------------
        retValue = ReadRegKey("CU", "Software\ICanZoomit", "touchDistance", True)

        ' An empty distance becomes "100". A value that fails to convert is ignored, leaving
        ' touchGestureDistance unchanged.
        If retValue = "" Then retValue = "100"

        Try
            touchGestureDistance = retValue
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Index of the primary screen in Screen.AllScreens, -1 when none is primary.
    ''' </summary>
    Private Function getMainScreenIndex() As Integer
        Return Array.FindIndex(Screen.AllScreens, Function(scr) scr.Primary)
    End Function

    ''' <summary>
    ''' M11 is the main window's scale to device pixels: 1.0 at 96 DPI, 1.5 at 144 DPI. Every
    ''' screen's pixel bounds are divided by this single factor. Example: 2560x1440 at 1.5 becomes
    ''' about 1706.67x960. It needs the window's PresentationSource, so it can only run after
    ''' Loaded.
    ''' </summary>
    Private Sub GetScreenDpi()
        Dim dpiR = PresentationSource.FromVisual(System.Windows.Application.Current.MainWindow).CompositionTarget.TransformToDevice.M11
        MainScreenRatio = dpiR
        If Screen.AllScreens.Count = 1 Then
            ' The single-screen branch gives the same result the loop below would.
            ReDim ScreenRectInfo(0)
            With Screen.AllScreens(0)
                ScreenRectInfo(0) = New Rect(.Bounds.X / dpiR, .Bounds.Y / dpiR, .Bounds.Width / dpiR, .Bounds.Height / dpiR)

            End With
            Return
        End If


        ReDim ScreenRectInfo(Screen.AllScreens.Count - 1)
        For i As Integer = 0 To Screen.AllScreens.Count - 1
            With Screen.AllScreens(i).Bounds
                ScreenRectInfo(i) = New Rect(.X / dpiR, .Y / dpiR, .Width / dpiR, .Height / dpiR)

            End With
        Next


    End Sub

End Class
