''' <summary>
''' Screen capture and the cursor image drawn over live zoom on Windows 11.
''' </summary>
Public Class ZoomTests

    Private Const GR_GDIOBJECTS As Integer = 0
    Private Declare Function GetGuiResources Lib "user32.dll" (hProcess As IntPtr, uiFlags As Integer) As Integer
    Private Declare Function CreateCursor Lib "user32.dll" (hInst As IntPtr, xHotSpot As Integer, yHotSpot As Integer, nWidth As Integer, nHeight As Integer, pvANDPlane As Byte(), pvXORPlane As Byte()) As IntPtr
    Private Declare Function DestroyCursor Lib "user32.dll" (hCursor As IntPtr) As Boolean

    <Fact>
    Public Sub Capture_LeavesNoGdiObjectsBehind()
        TestAccount.RunSta(
            Sub()
                Dim cap As New screenCaptureGDI
                Dim area As New Rect(0, 0, 64, 64)
                Dim proc As IntPtr = System.Diagnostics.Process.GetCurrentProcess().Handle
                cap.Capture(area)
                cap.CaptureBMP(area).Dispose()
                Dim before As Integer = GetGuiResources(proc, GR_GDIOBJECTS)
                For i = 1 To 50
                    cap.Capture(area)
                    cap.CaptureBMP(area).Dispose()
                Next
                ' A leak would leave a memory DC and a bitmap per call, 200 objects in all.
                Assert.InRange(GetGuiResources(proc, GR_GDIOBJECTS) - before, -10, 10)
            End Sub)
    End Sub

    <Fact>
    Public Sub Win11Cursor_LargeMonochromeCursorKeepsItsSizeAndColour()
        TestAccount.RunSta(
            Sub()
                ' A 64x64 monochrome cursor, as on a scaled display: AND plane black, XOR plane white.
                Dim andPlane(64 * 64 \ 8 - 1) As Byte
                Dim xorPlane(64 * 64 \ 8 - 1) As Byte
                For i = 0 To xorPlane.Length - 1 : xorPlane(i) = 255 : Next
                Dim hCur As IntPtr = CreateCursor(Runtime.InteropServices.Marshal.GetHINSTANCE(GetType(ZoomTests).Module), 0, 0, 64, 64, andPlane, xorPlane)
                Try
                    Dim args As Object() = {New frmZoomit_Win11.CURSORINFO With {.hCursor = hCur}, New frmZoomit_Win11.POINT}
                    Dim img As Media.Imaging.BitmapSource = GetType(frmZoomit_Win11).GetMethod("CaptureCursor", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(New frmZoomit_Win11, args)
                    Assert.Equal(64, img.PixelWidth)
                    Dim px(0) As Integer
                    Dim bgra As New Media.Imaging.FormatConvertedBitmap(img, Media.PixelFormats.Bgra32, Nothing, 0)
                    bgra.CopyPixels(New Int32Rect(0, 0, 1, 1), px, 4, 0)
                    ' AND black draws the XOR colour: opaque white.
                    Assert.Equal(-1, px(0))
                Finally
                    DestroyCursor(hCur)
                End Try
            End Sub)
    End Sub

End Class
