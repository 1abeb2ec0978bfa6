''' <summary>
''' Canvas hotkeys of the current account (Module1.HotKey). The table itself is HotkeyTable.
''' </summary>
Public Class HotkeyClass
    ' Keys a canvas hotkey may use
    Public ReadOnly UseableShotKeys As New List(Of Key)

    ' Upper-case WPF key name -> shown text; the first name of each text is the one stored
    Private ReadOnly OemNames() As String = {"OEMSEMICOLON", ";", "OEM1", ";", "OEMPLUS", "=", "OEMCOMMA", ",", "OEMMINUS", "-",
        "OEMPERIOD", ".", "OEMQUESTION", "/", "OEM2", "/", "OEMTILDE", "`", "OEM3", "`", "OEMOPENBRACKETS", "[", "OEM4", "[",
        "OEMPIPE", "\", "OEM5", "\", "OEMCLOSEBRACKETS", "]", "OEM6", "]", "OEMQUOTES", "'", "OEM7", "'"}

    Public Sub New()
        ' D0-Z, NumPad0-9, F1-F12, Oem1-Oem3, Oem4-Oem7
        Dim r() As Key = {Key.D0, Key.Z, Key.NumPad0, Key.NumPad9, Key.F1, Key.F12, Key.Oem1, Key.Oem3, Key.Oem4, Key.Oem7}
        For i As Integer = 0 To r.Length - 1 Step 2
            For k As Key = r(i) To r(i + 1)
                UseableShotKeys.Add(k)
            Next
        Next
        getHotkeyToFile(True)
    End Sub

    Public Function OEMKEY_TO_String(keyName As String) As String
        ' IndexOf gives -1 (-1 Mod 2 = -1) when not found
        Dim i As Integer = Array.IndexOf(OemNames, keyName)
        If i Mod 2 = 0 Then Return OemNames(i + 1)
        Return keyName
    End Function

    Public Function String_To_OEMKEY(text As String) As String
        Dim i As Integer = Array.IndexOf(OemNames, text)
        If i Mod 2 = 1 Then Return OemNames(i - 1)
        Return text
    End Function

    Public Function HotkeyEncode(isCtrl As Boolean, isShift As Boolean, isAlt As Boolean, shotKey As String) As String
        Return HotkeyTable.HotkeyEncode(isCtrl, isShift, isAlt, shotKey)
    End Function

    ''' <summary>
    ''' Looks the keys held now up in the fixed table, then the user's, and returns the function's
    ''' built-in combination. Alt is ignored. False when nothing bound is held.
    ''' </summary>
    Public Function GetPressKeysToShotkeys(ByRef isCtrl As Boolean, ByRef isShift As Boolean, ByRef charKey As String) As Boolean
        Dim s As String = ""
        For Each k As Key In UseableShotKeys.Concat({Key.Space, Key.Delete, Key.Tab, Key.Escape})
            If Keyboard.IsKeyDown(k) Then
                ' Same naming as Ctl_HotKey: D7 and NUMPAD7 -> 7
                s = UCase(k.ToString)
                If s Like "D#" OrElse s Like "NUMPAD#" Then s = Right(s, 1)
                s = String_To_OEMKEY(OEMKEY_TO_String(s))
                Exit For
            End If
        Next

        s = HotkeyTable.HotkeyEncode((Keyboard.Modifiers And ModifierKeys.Control) <> 0, (Keyboard.Modifiers And ModifierKeys.Shift) <> 0, False, s)
        Dim id As String = If(_DisAbleArry(s), _HashArry(s))
        If id Is Nothing Then Return False
        Return getHotkey(id, isCtrl, isShift, False, charKey, "")
    End Function
End Class
