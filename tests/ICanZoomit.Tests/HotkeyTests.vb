''' <summary>
''' Global hotkeys (MainWindow.Hook_KeyDown), key names the settings dialog records, and the
''' canvas hotkey table.
''' </summary>
Public Class HotkeyTests

    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function SetKeyboardState(keyState As Byte()) As Boolean
    End Function

    ' Holds the given virtual keys on this thread, as WPF's Keyboard reads them.
    Private Shared Sub Hold(ParamArray virtualKeys() As Integer)
        Dim state(255) As Byte
        For Each vk As Integer In virtualKeys
            state(vk) = &H80
        Next
        SetKeyboardState(state)
    End Sub

    <Fact>
    Public Sub GlobalHotkeys_LoadedWithDefaultsAndMatchedByTheHook()
        Using account As New TestAccount
            TestAccount.RunSta(
                Sub()
                    ' As the settings dialog stores them: no toolbar, invert colours on F12 alone.
                    WriteRegKey("CU", "Software\ICanZoomit", "toolbar_IsUseable", "no")
                    WriteRegKey("CU", "Software\ICanZoomit", "skeyLiveZoomInvert", "0,0,0,F12")
                    Dim win As New MainWindow
                    ' The load ends on the tray menu's account item, which only a started program has.
                    Assert.Throws(Of NullReferenceException)(Sub() win.GetUserSettiong())
                    Assert.Equal("0,-1,0,1", CStr(FncKeyTable("Zoom")))
                    Assert.Equal("0,-1,0,2", CStr(ReadRegKey("CU", "Software\ICanZoomit", "skeyDraw")))
                    Assert.Equal("0,0,0,F12", CStr(FncKeyTable("InvertColor")))

                    ' Hotkeys within a second of the last one are swallowed, so each press waits.
                    Threading.Thread.Sleep(1100)
                    Assert.False(win.Hook_KeyDown(System.Windows.Forms.Keys.F12, 0))
                    Threading.Thread.Sleep(1100)
                    ' Invert with no live zoom open must not leave the hotkeys blocked.
                    Assert.False(win.Hook_KeyDown(System.Windows.Forms.Keys.F12, 0))
                    Assert.False(win.Hook_KeyDown(System.Windows.Forms.Keys.A, 0))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub KeyNames_FromTheDialogAndTheHookGiveTheSameCharacter()
        Assert.Equal("5", GetKeyboardChar("D5"))
        Assert.Equal("7", GetKeyboardChar("NumPad7"))
        Assert.Equal(";", GetKeyboardChar("Oem1"))
        ' WPF's and Windows Forms' spellings of the comma key
        Assert.Equal(",", GetKeyboardChar("OemComma"))
        Assert.Equal(",", GetKeyboardChar("Oemcomma"))
        Assert.Equal(".", GetKeyboardChar("OemPeriod"))
        Assert.Equal("F5", GetKeyboardChar("F5"))
    End Sub

    <Fact>
    Public Sub CanvasHotkeys_ChangedKeySurvivesARestartUntilReset()
        Using account As New TestAccount
            HotKey = New HotkeyClass
            Assert.Equal("0_0_0_P", CStr(_HashArry("0_0_0_P")))
            Assert.Equal("0_0_0_", HotKey.HotkeyEncode(False, False, False, ""))

            ' The pen moved from P to Q, written as the canvas hotkeys dialog saves it.
            Dim table As Hashtable = _HashArry.Clone()
            table.Remove("0_0_0_P")
            table("0_0_0_Q") = "0_0_0_P"
            Using ms As New IO.MemoryStream
                Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(ms, table)
                WriteRegKey("CU", "Software\ICanZoomit", "canvasShotkey", ms.ToArray)
            End Using
            Assert.Equal("", getHotkeyToFile(False))

            HotKey = New HotkeyClass
            Assert.Equal("0_0_0_P", CStr(_HashArry("0_0_0_Q")))
            Assert.False(_HashArry.ContainsKey("0_0_0_P"))

            DeleteRegKey("CU", "Software\ICanZoomit", "canvasShotkey")
            InitHotkey()
            Assert.Equal("0_0_0_P", CStr(_HashArry("0_0_0_P")))
        End Using
    End Sub

    <Fact>
    Public Sub HeldKeys_MapBackToTheBuiltInCombination()
        Using account As New TestAccount
            TestAccount.RunSta(
                Sub()
                    HotKey = New HotkeyClass
                    _HashArry.Remove("0_0_0_P")
                    _HashArry("0_0_0_Q") = "0_0_0_P"
                    Dim ctrl, shift As Boolean, key As String = Nothing

                    Hold(Asc("Q"))
                    Assert.True(HotKey.GetPressKeysToShotkeys(ctrl, shift, key))
                    Assert.Equal("P", key)
                    Hold(Asc("P"))
                    Assert.False(HotKey.GetPressKeysToShotkeys(ctrl, shift, key))

                    ' Left Ctrl alone draws rectangles.
                    Hold(&H11, &HA2)
                    Assert.True(HotKey.GetPressKeysToShotkeys(ctrl, shift, key))
                    Assert.True(ctrl)
                    Assert.False(shift)
                    Assert.Equal("", key)

                    Hold()
                    Assert.False(HotKey.GetPressKeysToShotkeys(ctrl, shift, key))
                End Sub)
        End Using
    End Sub

End Class
