''' <summary>
''' This window draws its own copy of the system mouse pointer as a WPF image. When the window
''' loads, it adds WS_EX_TRANSPARENT so mouse input passes through to whatever lies below. After the
''' first render, a pool task polls GetCursorInfo in a loop, turns the position into client pixels
''' and hands each sample synchronously to the UI thread. There, DrawingCursor gets the cursor image
''' from CurTable by handle, building it with CaptureCursor on first sight, and places mouserCursor
''' through its Margin. Closing sets IsTaskStop, and the loop ends at its next check.
''' </summary>
Public Class frmZoomit_Win11

    ''' <summary>
    ''' ShowMouseCursor clears this and Closing sets it, both on the UI thread; the polling task
    ''' reads it once per loop pass.
    ''' </summary>
    Private IsTaskStop As Boolean
    ''' <summary>
    ''' This is read on the UI thread before the task starts, so the loop never touches
    ''' WindowInteropHelper.
    ''' </summary>
    Private MyHwnd As IntPtr

    ''' <summary>
    ''' This maps a cursor handle (IntPtr) to its MouseIcon_Info. It is only used inside
    ''' DrawingCursor, which runs on the UI thread, and the shown code only ever adds to it.
    ''' </summary>
    Private CurTable As New Hashtable

    Private Structure MouseIcon_Info
        Public curImage As System.Windows.Media.Imaging.BitmapSource
        Public hotSpot As POINT
        ''' <summary>
        ''' These hold Width and Height of curImage in WPF units, not pixels; hotSpot is in device
        ''' pixels.
        ''' </summary>
        Public width As Double
        Public height As Double
    End Structure
    Private LastCursorHandle As IntPtr

    <Runtime.InteropServices.DllImport("kernel32.dll", ExactSpelling:=True, CharSet:=Runtime.InteropServices.CharSet.Auto)>
    Private Shared Function GetLastError() As Integer
    End Function

    <Runtime.InteropServices.DllImport("kernel32.dll", ExactSpelling:=True, CharSet:=Runtime.InteropServices.CharSet.Auto)>
    Private Shared Function FormatMessageW(dwFlags As Integer, lpSource As IntPtr, dwMessageId As Integer, dwLanguageId As Integer, ByRef lpBuffer As String, nSize As Integer, Arguments As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.StructLayoutAttribute(Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure CURSORINFO
        Public cbSize As Integer
        Public flags As Integer
        Public hCursor As IntPtr
        Public ptScreenPos As POINT
    End Structure

    <Runtime.InteropServices.StructLayoutAttribute(Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure POINT
        Public x As Integer
        Public y As Integer
    End Structure

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure
    Private Declare Ansi Function GetWindowLong Lib "user32" (hwnd As System.IntPtr, nIndex As Integer) As IntPtr
    Private Declare Ansi Function SetWindowLong Lib "user32" (hwnd As System.IntPtr, nIndex As Integer, dwNewLong As Integer) As IntPtr
    Private Declare Function GetCursorPos Lib "user32.dll" (ByRef pt As POINT) As Boolean
    Private Declare Function GetCursorInfo Lib "user32.dll" (ByRef pci As CURSORINFO) As Boolean
    Private Declare Function ScreenToClient Lib "user32.dll" (hWnd As IntPtr, ByRef rect As POINT) As Boolean

    ''' <summary>
    ''' DrawingCursor compares flags to this by equality, so any other flags value hides the image.
    ''' </summary>
    Private Const CURSOR_SHOWING As Integer = 1 'Specifies that the cursor is visible'

    Private Const GWL_EXSTYLE As Integer = (-20)
    Private Const WS_EX_TRANSPARENT As Integer = &H20

    Public Declare Function CopyIcon Lib "user32.dll" (hIcon As IntPtr) As IntPtr
    Public Declare Function GetIconInfo Lib "user32.dll" (hIcon As IntPtr, ByRef piconinfo As ICONINFO) As Boolean
    Private Declare Function DestroyIcon Lib "user32.dll" (hIcon As IntPtr) As Boolean
    Private Declare Function DeleteObject Lib "gdi32.dll" (hObject As IntPtr) As Boolean


    Private Sub frmZoomit_Win11_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        '設定視窗時, 穿透滑鼠事件 
        Dim iExStyle As IntPtr = GetWindowLong(New System.Windows.Interop.WindowInteropHelper(Me).Handle, GWL_EXSTYLE)
        ' The OR keeps the existing extended styles and adds only the transparent bit.
        Dim NecessaryStyle As Integer = CType(iExStyle, Integer) Or WS_EX_TRANSPARENT '或其他Style
        SetWindowLong(New System.Windows.Interop.WindowInteropHelper(Me).Handle, GWL_EXSTYLE, NecessaryStyle)
    End Sub

    Private Sub frmZoomit_Win11_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        ' Polling starts only after the first render.
        ShowMouseCursor()
    End Sub

    Private Sub frmZoomit_Win11_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        IsTaskStop = True
    End Sub
    Private Sub ShowMouseCursor()
        IsTaskStop = False
        MyHwnd = New System.Windows.Interop.WindowInteropHelper(Me).Handle
        System.Threading.Tasks.Task.Factory.StartNew(
            Sub()
                Dim curInfo As New CURSORINFO
                Do Until IsTaskStop
                    ' cbSize is set on every pass, right before the call that needs it.
                    curInfo.cbSize = Runtime.InteropServices.Marshal.SizeOf(curInfo)
                    If (GetCursorInfo(curInfo)) Then
                        ' ptScreenPos is rewritten in place to client pixels. From here on it
                        ' holds client coordinates despite its name.
                        ScreenToClient(MyHwnd, curInfo.ptScreenPos)

                        ' Invoke at Send priority blocks this task until DrawingCursor returns.
                        ' The captured curInfo therefore cannot change while it is being drawn.
                        Application.Current.Dispatcher.Invoke(
                                    System.Windows.Threading.DispatcherPriority.Send, New Action(Sub() DrawingCursor(curInfo)))
                    End If
                    ' The sleep gives up the thread for at least a millisecond between samples;
                    ' the real gap depends on the system timer.
                    System.Threading.Thread.Sleep(1)
                Loop

            End Sub)
    End Sub


    Private Sub DrawingCursor(ByRef curInfo As CURSORINFO)
        Dim MouserIcon_Info As MouseIcon_Info
        ' The image is cleared, and the Margin is left as it was.
        If curInfo.flags <> CURSOR_SHOWING Then
            Me.mouserCursor.Source = Nothing
            Exit Sub
        End If

        ' In both branches the method ends by setting Margin to (client point minus hotspot)
        ' divided by ICanZoomit.MainScreenRatio. For example, a point of (300,200) with hotspot
        ' (5,3) at ratio 1.5 gives a left of 295/1.5≈196.67 and a top of 197/1.5≈131.33. When the
        ' handle is unchanged, only this margin is refreshed.
        If LastCursorHandle = curInfo.hCursor Then
            MouserIcon_Info = CurTable.Item(curInfo.hCursor)
        Else
            If CurTable.ContainsKey(curInfo.hCursor) = False Then
                Dim MouserIcon_Info2 As New MouseIcon_Info
                ' CaptureCursor writes the hotspot through its ByRef argument.
                MouserIcon_Info2.curImage = CaptureCursor(curInfo, MouserIcon_Info2.hotSpot)
                ' CaptureCursor returns Nothing when CopyIcon or GetIconInfo fails. The image is
                ' then built straight from the handle, and hotSpot stays (0,0), so the image's
                ' top-left corner sits on the pointer.
                If MouserIcon_Info2.curImage Is Nothing Then
                    MouserIcon_Info2.curImage = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
                curInfo.hCursor, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
                End If
                MouserIcon_Info2.width = MouserIcon_Info2.curImage.Width
                MouserIcon_Info2.height = MouserIcon_Info2.curImage.Height
                CurTable.Add(curInfo.hCursor, MouserIcon_Info2)
            End If

            MouserIcon_Info = CurTable.Item(curInfo.hCursor)

            ' Size and Source are set only when the handle changes; the fast path relies on them
            ' staying set.
            Me.mouserCursor.Width = MouserIcon_Info.width
            Me.mouserCursor.Height = MouserIcon_Info.height
            Me.mouserCursor.Source = MouserIcon_Info.curImage
            LastCursorHandle = curInfo.hCursor
        End If

        'CrossDPI Self Detect Margin Method
        Me.mouserCursor.Margin = New Thickness((curInfo.ptScreenPos.x - MouserIcon_Info.hotSpot.x) / ICanZoomit.MainScreenRatio,
                                               (curInfo.ptScreenPos.y - MouserIcon_Info.hotSpot.y) / ICanZoomit.MainScreenRatio, 0, 0)
    End Sub

    ''' <summary>
    ''' This returns the cursor image and sets position to its hotspot in pixels. It returns Nothing
    ''' only if the copy or GetIconInfo fails.
    ''' </summary>
    Private Function CaptureCursor(ByRef curInfo As CURSORINFO, ByRef position As POINT) As System.Windows.Media.Imaging.BitmapImage

        Dim hCursorCopy As IntPtr
        Dim icInfo As New ICONINFO
        Dim retImageSource As System.Windows.Media.Imaging.BitmapImage
        ' The icon is copied, and the copy is what gets queried and then destroyed.
        hCursorCopy = CopyIcon(curInfo.hCursor)

        If hCursorCopy = IntPtr.Zero Then
            Return Nothing
        End If

        If Not (GetIconInfo(hCursorCopy, icInfo)) Then
            DestroyIcon(hCursorCopy)
            Return Nothing
        End If
        position.x = icInfo.xHotspot
        position.y = icInfo.yHotspot

        Using mouseMask As System.Drawing.Bitmap = System.Drawing.Bitmap.FromHbitmap(icInfo.hbmMask)
            ' A monochrome cursor has no colour bitmap. Its mask is twice as tall: the AND mask on
            ' top and the XOR mask below. The loops read each square half in full.
            If (mouseMask.Height = mouseMask.Width * 2) Then

                ' The result is square, one half of the mask tall.
                Dim resultBitmap As New System.Drawing.Bitmap(mouseMask.Width, mouseMask.Width, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Dim blackColor As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 0, 0)
                Dim whiteColor As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 255, 255)
                Dim andColor As System.Drawing.Color
                Dim xorColor As System.Drawing.Color

                ' i walks the rows and j the columns; the XOR pixel for the same spot lies Width
                ' rows further down.
                For i = 0 To mouseMask.Width - 1
                    For j = 0 To mouseMask.Width - 1
                        andColor = mouseMask.GetPixel(j, i)
                        xorColor = mouseMask.GetPixel(j, i + mouseMask.Width)

                        ' With AND white and XOR black, the screen shows through, so the pixel
                        ' becomes transparent.
                        If andColor = whiteColor AndAlso xorColor = blackColor Then
                            resultBitmap.SetPixel(j, i, System.Drawing.Color.Transparent)

                        ElseIf andColor = blackColor Then
                            ' With AND black, the XOR colour is painted as is.
                            resultBitmap.SetPixel(j, i, xorColor)
                        Else
                            ' For a pure black/white mask, AND white with XOR white (invert the
                            ' screen) falls through to black. This white branch is reached only
                            ' when the AND pixel is neither pure white nor pure black.
                            If xorColor = blackColor Then
                                resultBitmap.SetPixel(j, i, whiteColor)
                            Else
                                resultBitmap.SetPixel(j, i, blackColor)
                            End If

                        End If

                    Next
                Next
                retImageSource = BitmapToBitmpaImage(resultBitmap)
                resultBitmap.Dispose()
            Else
                ' Colour cursors keep their own alpha through Icon.ToBitmap; the Icon wrapper does
                ' not own hCursorCopy, which is destroyed below.
                Dim retBitmap As System.Drawing.Bitmap = System.Drawing.Icon.FromHandle(hCursorCopy).ToBitmap
                retImageSource = BitmapToBitmpaImage(retBitmap)
                retBitmap.Dispose()
            End If

            ' The copied icon and the bitmaps GetIconInfo made are the caller's to free; hbmColor
            ' is zero for a monochrome cursor.
            DestroyIcon(hCursorCopy)
            ' Bitmap.FromHbitmap made its own copy, so the GDI mask can be deleted here.
            DeleteObject(icInfo.hbmMask)
            DeleteObject(icInfo.hbmColor)

            ' Returning inside Using still disposes mouseMask.
            Return retImageSource
        End Using


    End Function
End Class
