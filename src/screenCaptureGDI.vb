' Copies a rectangle of the desktop into a WPF BitmapSource or a GDI+ Bitmap using plain GDI
' calls. Both functions follow the same order: take the desktop window's DC, make a memory DC and
' a bitmap of the area's size, select the bitmap, BitBlt the area into it, restore the old bitmap,
' convert, then free the GDI bitmap and both DCs.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging

Public Class screenCaptureGDI
    ''' <summary>
    ''' GDI raster operation that copies source pixels straight to the destination.
    ''' </summary>
    Private Const SRCCOPY = &HCC0020

    <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function SelectObject(ByVal hdc As IntPtr, ByVal hgdiobj As IntPtr) As IntPtr
    End Function
    <DllImport("gdi32.dll")> _
    Private Shared Function CreateCompatibleBitmap(ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
    End Function
    <DllImport("gdi32.dll", SetLastError:=True)> _
    Private Shared Function CreateCompatibleDC(ByVal hdc As IntPtr) As IntPtr
    End Function
    <DllImport("gdi32.dll")> _
    Private Shared Function DeleteDC(ByVal hdc As IntPtr) As Boolean
    End Function
    <DllImport("gdi32.dll")> _
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function
    <DllImport("gdi32.dll")> _
    Private Shared Function CreateBitmap(ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal cPlanes As UInteger, ByVal cBitsPerPel As UInteger, ByVal lpvBits As IntPtr) As IntPtr
    End Function
    <DllImport("user32.dll")> _
    Private Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
    End Function
    <DllImport("user32.dll")> _
    Private Shared Function GetDesktopWindow() As IntPtr
    End Function
    <DllImport("user32.dll")> _
    Private Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Int32
    End Function
    <DllImport("gdi32.dll")> _
    Private Shared Function BitBlt(ByVal hdc As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Int32) As Boolean
    End Function

    ''' <summary>
    ''' The Double position and size of captureArea are converted to Integer on each call, so
    ''' fractional values are rounded, with halves going to even. The result has the area's size and
    ''' holds what the desktop showed at that moment.
    ''' </summary>
    Public Function Capture(ByVal captureArea As Rect) As BitmapSource
        Dim desktopDC As IntPtr = GetDC(GetDesktopWindow())
        Dim dc As IntPtr = CreateCompatibleDC(desktopDC)
        Dim bmp As IntPtr = CreateCompatibleBitmap(desktopDC, captureArea.Width, captureArea.Height)

        Dim oldBmp As IntPtr = SelectObject(dc, bmp)
        ' Source X and Y are desktop coordinates; the destination always starts at 0,0 of the
        ' memory bitmap.
        BitBlt(dc, 0, 0, captureArea.Width, captureArea.Height, desktopDC, captureArea.X, captureArea.Y, SRCCOPY)
        ' A bitmap still selected into a DC cannot be deleted, so the DC gets its own one back.
        SelectObject(dc, oldBmp)
        Dim ImgSource As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(bmp, IntPtr.Zero, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
        ' Freed only after the conversion has read it; the DCs are released after that.
        DeleteObject(bmp)
        ReleaseDC(IntPtr.Zero, desktopDC)
        DeleteDC(dc)
        Return ImgSource
    End Function

    ''' <summary>
    ''' Same capture as Capture but returns a System.Drawing.Bitmap, which the caller owns and
    ''' disposes.
    ''' </summary>
    Public Function CaptureBMP(ByVal captureArea As Rect) As Drawing.Bitmap
        Dim desktopDC As IntPtr = GetDC(GetDesktopWindow())
        Dim dc As IntPtr = CreateCompatibleDC(desktopDC)
        Dim bmp As IntPtr = CreateCompatibleBitmap(desktopDC, captureArea.Width, captureArea.Height)

        Dim oldBmp As IntPtr = SelectObject(dc, bmp)
        BitBlt(dc, 0, 0, captureArea.Width, captureArea.Height, desktopDC, captureArea.X, captureArea.Y, SRCCOPY)
        ' A bitmap still selected into a DC cannot be deleted, so the DC gets its own one back.
        SelectObject(dc, oldBmp)

        ' Built from the HBITMAP before that handle is deleted just below.
        Dim bmpA As Drawing.Bitmap = Drawing.Bitmap.FromHbitmap(bmp)

        DeleteObject(bmp)
        ReleaseDC(IntPtr.Zero, desktopDC)
        DeleteDC(dc)

        Return bmpA
    End Function

End Class
