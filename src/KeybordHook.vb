Imports System.Runtime.InteropServices

''' <summary>
''' Global low-level keyboard hook. Key down goes to _mainWin.Hook_KeyDown, key up to Hook_KeyUp;
''' True from them swallows the key.
''' </summary>
Public Class KeybordHook
    Private Delegate Function HookProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr

    <DllImport("user32.dll")>
    Private Shared Function SetWindowsHookEx(idHook As Integer, lpfn As HookProc, hMod As IntPtr, dwThreadId As Integer) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Private Shared Function UnhookWindowsHookEx(hhk As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function CallNextHookEx(hhk As IntPtr, nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

    Private _hookID As IntPtr = IntPtr.Zero
    ' Kept in a field so the GC does not collect the delegate while the hook is installed
    Private _proc As HookProc

    Public Sub HookStart()
        If _hookID <> IntPtr.Zero Then Exit Sub
        _proc = AddressOf KeyboardProc
        ' 13 = WH_KEYBOARD_LL
        _hookID = SetWindowsHookEx(13, _proc, Marshal.GetHINSTANCE(GetType(KeybordHook).Module), 0)
    End Sub

    Public Sub HookStop()
        If _hookID = IntPtr.Zero Then Exit Sub
        UnhookWindowsHookEx(_hookID)
        _hookID = IntPtr.Zero
    End Sub

    Private Function KeyboardProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        If nCode >= 0 Then
            ' KBDLLHOOKSTRUCT: vkCode at 0, flags at 8
            Dim vkCode As Integer = Marshal.ReadInt32(lParam)
            Dim flags As Integer = Marshal.ReadInt32(lParam, 8)
            Select Case wParam.ToInt32
                Case &H100, &H104 ' WM_KEYDOWN, WM_SYSKEYDOWN
                    If _mainWin.Hook_KeyDown(vkCode, flags) Then Return New IntPtr(1)
                Case &H101, &H105 ' WM_KEYUP, WM_SYSKEYUP
                    If _mainWin.Hook_KeyUp(vkCode, flags) Then Return New IntPtr(1)
            End Select
        End If
        Return CallNextHookEx(_hookID, nCode, wParam, lParam)
    End Function
End Class
