' A settings dialog that loads hotkey, zoom, timer, pen, toolbar, touch, cursor and blackboard
' options from the current user's registry into its controls when shown. It writes them back only
' when Save is pressed. Loading runs from the Loaded handler and a set of get helpers. Saving runs
' from BtnSave_Click and matching save/set helpers, several of which also update shared program
' variables or call into the main window. The isFormLoad flag stays False until loading ends, so
' preview handlers ignore the change events raised while controls are being filled. Escape and
' Cancel close without writing, but the auto-run checkbox takes effect as soon as it is toggled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class frm_Shotkey
    ''' <summary>
    ''' False while the Loaded handler fills the controls; the Checked, SelectionChanged,
    ''' ValueChanged and ColorChanged handlers test it so that setup code does not trigger previews
    ''' or touch the startup entry.
    ''' </summary>
    Dim isFormLoad As Boolean = False
    ''' <summary>
    ''' Text of txtMin when it gained focus, restored by txtMin_LostFocus if the user types
    ''' something non-numeric.
    ''' </summary>
    Dim beforeValue As String

    ''' <summary>
    ''' Each hotkey value is stored as comma-separated fields: the Shift, Ctrl and Alt flags, then
    ''' the key text. Flags pass through CInt then CBool, so any nonzero number counts as checked.
    ''' MakeHotkey writes -1 for a checked box because CInt(True) is -1 in VB. Example: "0,-1,0,F5"
    ''' checks only Ctrl and shows F5. Each stored value needs at least four fields for the indexing
    ''' below.
    ''' </summary>
    Private Sub frm_Shotkey_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim skey As String
        Dim aryKey() As String
        skey = ReadRegKey("CU", "Software\ICanZoomit", "skeyZoom", True)
        aryKey = Split(skey, ",")
        chkShift1.IsChecked = CBool(CInt(aryKey(0)))
        chkCtrl1.IsChecked = CBool(CInt(aryKey(1)))
        chkAlt1.IsChecked = CBool(CInt(aryKey(2)))
        txtShot1.Text = aryKey(3)

        ' The stored zoom factor maps to slider positions 1 to 6: 1.25, 1.5, 1.75, 2, 3 and 4. A
        ' factor outside this list matches no case and leaves the slider unchanged. BtnSave_Click
        ' applies the reverse mapping.
        skey = ReadRegKey("CU", "Software\ICanZoomit", "InitZoom", True)
        Select Case CDbl(skey)
            Case 1.25
                Slider1.Value = 1
            Case 1.5
                Slider1.Value = 2
            Case 1.75
                Slider1.Value = 3
            Case 2.0
                Slider1.Value = 4
            Case 3.0
                Slider1.Value = 5
            Case 4.0
                Slider1.Value = 6
        End Select

        skey = ReadRegKey("CU", "Software\ICanZoomit", "skeyDraw", True)
        aryKey = Split(skey, ",")
        chkShift2.IsChecked = CBool(CInt(aryKey(0)))
        chkCtrl2.IsChecked = CBool(CInt(aryKey(1)))
        chkAlt2.IsChecked = CBool(CInt(aryKey(2)))
        txtShot2.Text = aryKey(3)

        ' The live-zoom hotkey fills control set 4 and the timer hotkey set 3, so the numbering
        ' does not follow load order. BtnSave_Click writes each value from the same set it was
        ' loaded into.
        skey = ReadRegKey("CU", "Software\ICanZoomit", "skeyLiveZoom", True)
        aryKey = Split(skey, ",")
        chkShift4.IsChecked = CBool(CInt(aryKey(0)))
        chkCtrl4.IsChecked = CBool(CInt(aryKey(1)))
        chkAlt4.IsChecked = CBool(CInt(aryKey(2)))
        txtShot4.Text = aryKey(3)

        skey = ReadRegKey("CU", "Software\ICanZoomit", "skeyTimer", True)
        aryKey = Split(skey, ",")
        chkShift3.IsChecked = CBool(CInt(aryKey(0)))
        chkCtrl3.IsChecked = CBool(CInt(aryKey(1)))
        chkAlt3.IsChecked = CBool(CInt(aryKey(2)))
        txtShot3.Text = aryKey(3)

        ' An empty timer length falls back to 10 minutes; text and scrollbar are both set so they
        ' start in step.
        skey = ReadRegKey("CU", "Software\ICanZoomit", "sTime", True)
        If skey = "" Then skey = 10
        txtMin.Text = skey
        scrMin.Value = CInt(skey)

        ' Only the exact text "0" unchecks the timer option; empty or missing leaves it checked.
        ' This matches BtnSave_Click, which writes "" for checked and "0" for unchecked.
        skey = ReadRegKey("CU", "Software\ICanZoomit", "sTimerExp", True)
        If skey = "0" Then '활성화
            chkTimer.IsChecked = False
        Else
            chkTimer.IsChecked = True
        End If

        ' The remaining sections load through their own helpers, each paired with a save helper
        ' called from BtnSave_Click.
        Call Set_FontAttr(labFont, Colors.Black)
        Call Me.getFitToCurve()
        Call Me.getPenHeight()
        Call Me.getLineCalibration()
        Call Me.getEscKeyInfo()
        Call Me.getTouchInfo()
        Call Me.getCursorInfo()
        Call Me.getToolbar()
        Call Me.getBlackboardInfo()

        ' Auto-run counts as on whenever the current user's Windows Run key holds a non-empty
        ' entry under this name. The checkbox is set before isFormLoad becomes True, so SetStartUp
        ' is not called here.
        If ReadRegKey("CU", "SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "ICanZoomit", False) <> "" Then
            chkAutoRun.IsChecked = True
        Else
            chkAutoRun.IsChecked = False
        End If
        ' From here on, change handlers act on user edits.
        isFormLoad = True
    End Sub

    ''' <summary>
    ''' Escape anywhere in the window closes it without saving, since the window's PreviewKeyDown
    ''' sees the key before any child control.
    ''' </summary>
    Private Sub frm_Shotkey_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Captures a hotkey by replacing the box's text with the pressed key's name after
    ''' GetKeyboardChar converts it. Nothing is captured while left Ctrl, Alt or Shift is down, so
    ''' modifiers come only from the checkboxes.
    ''' </summary>
    Private Sub txtShot_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtShot1.PreviewKeyDown, txtShot2.PreviewKeyDown, txtShot3.PreviewKeyDown, txtShot4.PreviewKeyDown
        Dim str As String
        str = e.Key.ToString
        If Keyboard.IsKeyDown(Key.LeftCtrl) = False AndAlso Keyboard.IsKeyDown(Key.LeftAlt) = False AndAlso Keyboard.IsKeyDown(Key.LeftShift) = False Then
            str = GetKeyboardChar(str)
            sender.Text = str
        End If
    End Sub

    ''' <summary>
    ''' Highlights whichever capture box has focus so the user can see where keys are recorded;
    ''' LostFocus restores white.
    ''' </summary>
    Private Sub txtShot_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtShot1.GotFocus, txtShot2.GotFocus, txtShot3.GotFocus, txtShot4.GotFocus
        sender.Background = New SolidColorBrush(Colors.GreenYellow)
    End Sub

    Private Sub txtShot_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtShot1.LostFocus, txtShot2.LostFocus, txtShot3.LostFocus, txtShot4.LostFocus
        sender.Background = New SolidColorBrush(Colors.White)
    End Sub

    ''' <summary>
    ''' Builds the stored hotkey string in the format the Loaded handler reads. Because CInt(True)
    ''' is -1, Shift+Alt with key Q gives "-1,0,-1,Q".
    ''' </summary>
    Private Function MakeHotkey(ByVal chkShift As CheckBox, ByVal chkCtrl As CheckBox, ByVal chkAlt As CheckBox, ByVal txt As TextBox) As String
        Dim RValue As String
        RValue = CInt(chkShift.IsChecked).ToString & "," & CInt(chkCtrl.IsChecked).ToString & "," & CInt(chkAlt.IsChecked).ToString & "," & txt.Text
        Return RValue
    End Function

    ''' <summary>
    ''' Refreshes the sample label only when showFontDialogBox returns True.
    ''' </summary>
    Private Sub btnFont_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnFont.Click
        If obj_Font.showFontDialogBox Then Call Set_FontAttr(labFont, Colors.Black)
    End Sub

    ''' <summary>
    ''' Writes every setting back and closes. The four hotkeys and the zoom factor are written here
    ''' directly. The other sections go through their save helpers, some of which also update shared
    ''' variables or notify the main window.
    ''' </summary>
    Private Sub BtnSave_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnSave.Click
        WriteRegKey("CU", "Software\ICanZoomit", "skeyZoom", MakeHotkey(chkShift1, chkCtrl1, chkAlt1, txtShot1), True)
        WriteRegKey("CU", "Software\ICanZoomit", "skeyDraw", MakeHotkey(chkShift2, chkCtrl2, chkAlt2, txtShot2), True)
        WriteRegKey("CU", "Software\ICanZoomit", "skeyTimer", MakeHotkey(chkShift3, chkCtrl3, chkAlt3, txtShot3), True)
        WriteRegKey("CU", "Software\ICanZoomit", "skeyLiveZoom", MakeHotkey(chkShift4, chkCtrl4, chkAlt4, txtShot4), True)

        ' Reverse of the mapping in the Loaded handler. A slider value that is not a whole number
        ' from 1 to 6 writes nothing, keeping the previous factor.
        Select Case Slider1.Value
            Case 1 : WriteRegKey("CU", "Software\ICanZoomit", "InitZoom", "1.25", True)
            Case 2 : WriteRegKey("CU", "Software\ICanZoomit", "InitZoom", "1.5", True)
            Case 3 : WriteRegKey("CU", "Software\ICanZoomit", "InitZoom", "1.75", True)
            Case 4 : WriteRegKey("CU", "Software\ICanZoomit", "InitZoom", "2.0", True)
            Case 5 : WriteRegKey("CU", "Software\ICanZoomit", "InitZoom", "3.0", True)
            Case 6 : WriteRegKey("CU", "Software\ICanZoomit", "InitZoom", "4.0", True)
        End Select

        ' Minutes are saved as the box text; txtMin_LostFocus keeps it within 1 to 1440 once the
        ' box has been left.
        WriteRegKey("CU", "Software\ICanZoomit", "sTime", txtMin.Text, True)
        ' Checked is stored as an empty string and unchecked as "0", the encoding the Loaded
        ' handler expects.
        If chkTimer.IsChecked = True Then
            WriteRegKey("CU", "Software\ICanZoomit", "sTimerExp", "", True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "sTimerExp", "0", True)
        End If


        Call Me.Save_Toolbar()
        Call Me.Save_FitToCurve()
        Call Me.savePenHeight()
        Call Me.setLineCalibration()
        Call Me.SaveEscKeyInfo()
        Call Me.SaveTouchInfo()
        Call Me.Save_CursorInfo()
        Call Me.setBlackboardInfo()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the advanced timer dialog modally with this window as owner; ShowDialog returns only
    ''' when that dialog closes.
    ''' </summary>
    Private Sub BtnAdvanced_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnAdvanced.Click
        Dim popup As New frm_TimerAdvanced
        popup.Owner = Me
        Call popup.ShowDialog()
    End Sub

    Private Sub BtnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Unlike the other options, auto-run is applied as soon as the box changes, so Cancel does not
    ''' undo it. The isFormLoad test stops the initial IsChecked assignment from calling SetStartUp.
    ''' </summary>
    Private Sub chkAutoRun_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkAutoRun.Checked, chkAutoRun.Unchecked
        If isFormLoad Then SetStartUp(chkAutoRun.IsChecked)
    End Sub

    ''' <summary>
    ''' Mirrors the scrollbar into the text box; txtMin_LostFocus sets scrMin.Value, which comes
    ''' back through here.
    ''' </summary>
    Private Sub ScrMin_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles scrMin.ValueChanged
        txtMin.Text = scrMin.Value
    End Sub

    Private Sub txtMin_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtMin.GotFocus
        beforeValue = txtMin.Text
    End Sub

    ''' <summary>
    ''' Validates the typed minute count. Non-numeric text is replaced by the value held at focus,
    ''' and the number is then clamped. For example, "0" or "-5" becomes "1" and "2000" becomes
    ''' "1440". Only an in-range value such as "30" is also pushed to the scrollbar.
    ''' </summary>
    Private Sub txtMin_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtMin.LostFocus
        Dim gapValue As Integer
        If IsNumeric(txtMin.Text) = False Then '숫자가 아니면
            MtrMsg(Localization.res.m55) '"숫자만 입력하세요."
            txtMin.Text = beforeValue
        End If

        ' CInt rounds with banker's rounding, so "2.5" becomes 2 and "2.6" becomes 3.
        gapValue = CInt(txtMin.Text)

        If gapValue <= 0 Then '음수이면 
            txtMin.Text = "1"
            Exit Sub
        End If

        If gapValue > 1440 Then '맥스 제한
            txtMin.Text = "1440"
            Exit Sub
        End If

        txtMin.Text = gapValue.ToString
        scrMin.Value = gapValue
    End Sub

    ''' <summary>
    ''' Empty or missing means the option is on, and any stored text turns it off. This matches
    ''' Save_FitToCurve, which writes "" or "0".
    ''' </summary>
    Private Sub getFitToCurve()
        Dim skey As String
        skey = ReadRegKey("CU", "Software\ICanZoomit", "IsFitToCurve", True)
        If skey = "" Then
            chkIsFitToCurve.IsChecked = True
        Else
            chkIsFitToCurve.IsChecked = False
        End If
    End Sub

    Private Sub Save_FitToCurve()
        If chkIsFitToCurve.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit", "IsFitToCurve", "", True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "IsFitToCurve", "0", True)
        End If

        ' Tells the main window to apply the setting once it has been written.
        _mainWin.ChangeFitToCurve()
    End Sub

    ''' <summary>
    ''' The checkbox maps straight onto the value named IsNotLineCalibration, with no inversion.
    ''' </summary>
    Private Sub getLineCalibration()
        chkIsLineCalibrate.IsChecked = GetRegValueBoolean("CU", "Software\ICanZoomit", "IsNotLineCalibration")
    End Sub

    ''' <summary>
    ''' Copies the checkbox into the shared variable of the same name and stores CInt of the
    ''' Boolean, so checked is saved as "-1" and unchecked as "0".
    ''' </summary>
    Private Sub setLineCalibration()
        IsNotLineCalibration = chkIsLineCalibrate.IsChecked
        WriteRegKey("CU", "Software\ICanZoomit", "IsNotLineCalibration", CStr(CInt(chkIsLineCalibrate.IsChecked)), True)
    End Sub

    ''' <summary>
    ''' Fills the ratio list with 29 entries, 20% to 300% in steps of 10, then selects the stored
    ''' ratio (default 100).
    ''' </summary>
    Private Sub getPenHeight()
        Dim sKey As String, setValue As Integer
        sKey = ReadRegKeyDefault("CU", "Software\ICanZoomit", "penHeight", "100")

        setValue = 20
        Do
            chk_PenHeight.Items.Add(setValue.ToString & "%")
            setValue = setValue + 10
            If setValue > 300 Then Exit Do
        Loop

        ' Selection is by exact text, so a stored value not on the list, such as "105", selects
        ' nothing. The preview's horizontal stroke is the vertical stroke times the ratio: 150
        ' gives 1.5 times the vertical thickness.
        chk_PenHeight.SelectedItem = sKey & "%"
        PenHeight_Hor.StrokeThickness = PenHeight_Ver.StrokeThickness * (CDbl(sKey) / 100)

        chkIsPenHeight.IsChecked = GetRegValueBoolean("CU", "Software\ICanZoomit", "ApplyHPenHeight")
    End Sub

    ''' <summary>
    ''' Strips the percent sign to get the stored number and ratio, e.g. "150%" gives "150" and a
    ''' penHeigthRatio of 1.5. ApplyHPenHeight is written as CInt of the Boolean, -1 or 0.
    ''' </summary>
    Private Sub savePenHeight()
        Dim str As String
        str = Replace(chk_PenHeight.SelectedItem, "%", "")
        penHeigthRatio = CDbl(str) / 100
        penHeigthHighLighter = chkIsPenHeight.IsChecked
        WriteRegKey("CU", "Software\ICanZoomit", "penHeight", str, True)
        WriteRegKey("CU", "Software\ICanZoomit", "ApplyHPenHeight", CInt(chkIsPenHeight.IsChecked), True)
    End Sub

    ''' <summary>
    ''' Updates the preview as the user picks a ratio. It is skipped during loading, where
    ''' getPenHeight adds the items and sets the preview itself.
    ''' </summary>
    Private Sub chk_PenHeight_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles chk_PenHeight.SelectionChanged
        Dim value As String
        If isFormLoad Then
            value = Replace(chk_PenHeight.SelectedItem, "%", "")
            PenHeight_Hor.StrokeThickness = PenHeight_Ver.StrokeThickness * (CDbl(value) / 100)
        End If
    End Sub

    ''' <summary>
    ''' Both toolbar options default to on when absent. Only "no" disables the toolbar, and only
    ''' "no" for hover mode checks chkToolbarExpMode, so that checkbox is the inverse of hover mode.
    ''' </summary>
    Private Sub getToolbar()
        If ReadRegKey("CU", "Software\ICanZoomit", "toolbar_IsUseable", True) = "no" Then
            chkIsToolbar.IsChecked = False
        Else
            chkIsToolbar.IsChecked = True
        End If

        If ReadRegKey("CU", "Software\ICanZoomit", "toolbar_IsHoverMode", True) = "no" Then
            chkToolbarExpMode.IsChecked = True
        Else
            chkToolbarExpMode.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Writes "yes"/"no" text and updates the shared toolbar variables. Hover mode is stored and
    ''' kept as the opposite of chkToolbarExpMode.
    ''' </summary>
    Private Sub Save_Toolbar()
        If chkIsToolbar.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit", "toolbar_IsUseable", "yes", True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "toolbar_IsUseable", "no", True)
        End If
        toolbar_IsUseable = chkIsToolbar.IsChecked

        If chkToolbarExpMode.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit", "toolbar_IsHoverMode", "no", True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "toolbar_IsHoverMode", "yes", True)
        End If
        toolbar_IsHoverMode = Not chkToolbarExpMode.IsChecked
    End Sub

    ''' <summary>
    ''' Only "1" checks the option; absent or any other text leaves it off. SaveEscKeyInfo writes
    ''' "1" or "" to match.
    ''' </summary>
    Private Sub getEscKeyInfo()
        Dim skey As String
        skey = ReadRegKey("CU", "Software\ICanZoomit", "esc_IsExit", True)

        If skey = "1" Then
            chkEscSetup.IsChecked = True
        Else
            chkEscSetup.IsChecked = False
        End If
    End Sub


    ''' <summary>
    ''' Also sets the shared EscKey_IsExit flag to the checkbox state.
    ''' </summary>
    Private Sub SaveEscKeyInfo()
        If chkEscSetup.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit", "esc_IsExit", "1", True)
            EscKey_IsExit = True
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "esc_IsExit", "", True)
            EscKey_IsExit = False
        End If
    End Sub

    ''' <summary>
    ''' Touch is on only for a numeric nonzero value; empty, text or 0 leaves it off, hides the
    ''' extra touch options and disables their controls. OrElse short-circuits, so CInt is never
    ''' reached for non-numeric text.
    ''' </summary>
    Private Sub getTouchInfo()
        Dim skey As String
        skey = ReadRegKey("CU", "Software\ICanZoomit", "touchIsEnabled", True)
        If skey = "" OrElse IsNumeric(skey) = False OrElse CInt(skey) = 0 Then
            chkIsTouch.IsChecked = False
            TouchOtherOpt.Visibility = Windows.Visibility.Collapsed
        Else
            chkIsTouch.IsChecked = True
            TouchOtherOpt.Visibility = Windows.Visibility.Visible
        End If
        chkIsMove.IsEnabled = chkIsTouch.IsChecked
        chkIsZoom.IsEnabled = chkIsTouch.IsChecked
        touchDistance.IsEnabled = chkIsTouch.IsChecked

        ' Move and zoom are checked unless the stored value is exactly "no"; for "no" the checkbox
        ' keeps the state it already had.
        If ReadRegKey("CU", "Software\ICanZoomit", "touchIsMove", True) <> "no" Then chkIsMove.IsChecked = True
        If ReadRegKey("CU", "Software\ICanZoomit", "touchIsZoom", True) <> "no" Then chkIsZoom.IsChecked = True

        ' Distance defaults to 100. If CDbl cannot convert the stored text, the empty Catch
        ' swallows the error and the slider and label keep their previous values.
        skey = ReadRegKey("CU", "Software\ICanZoomit", "touchDistance", True)
        If skey = "" Then skey = "100"
        Try
            touchDistance.Value = CDbl(skey)
            labDistance.Content = skey
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the touch flags and mirrors them into the shared variables isPenOnly, isTouchMove,
    ''' isTouchZoom and touchGestureDistance. The distance is saved as a whole number, so a slider
    ''' value of 87.6 is saved and shown as 88.
    ''' </summary>
    Private Sub SaveTouchInfo()
        If chkIsTouch.IsChecked Then
            TouchOtherOpt.Visibility = Windows.Visibility.Visible
            WriteRegKey("CU", "Software\ICanZoomit", "touchIsEnabled", "1", True)
        Else
            TouchOtherOpt.Visibility = Windows.Visibility.Collapsed
            WriteRegKey("CU", "Software\ICanZoomit", "touchIsEnabled", "0", True)
        End If
        isPenOnly = chkIsTouch.IsChecked

        If chkIsMove.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit", "touchIsMove", "yes", True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "touchIsMove", "no", True)
        End If
        isTouchMove = chkIsMove.IsChecked

        If chkIsZoom.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit", "touchIsZoom", "yes", True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "touchIsZoom", "no", True)
        End If
        isTouchZoom = chkIsZoom.IsChecked

        touchGestureDistance = CInt(touchDistance.Value)

        labDistance.Content = CStr(CInt(touchDistance.Value))
        WriteRegKey("CU", "Software\ICanZoomit", "touchDistance", CStr(CInt(touchDistance.Value)), True)
    End Sub

    ''' <summary>
    ''' Shows and enables the extra touch options only while touch is checked, mirroring
    ''' getTouchInfo. It is ignored during loading, where getTouchInfo sets these directly.
    ''' </summary>
    Private Sub chkIsTouch_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkIsTouch.Checked, chkIsTouch.Unchecked
        If isFormLoad Then
            If chkIsTouch.IsChecked Then
                TouchOtherOpt.Visibility = Windows.Visibility.Visible
            Else
                TouchOtherOpt.Visibility = Windows.Visibility.Collapsed
            End If
            chkIsMove.IsEnabled = chkIsTouch.IsChecked
            chkIsZoom.IsEnabled = chkIsTouch.IsChecked
            touchDistance.IsEnabled = chkIsTouch.IsChecked
        End If
    End Sub

    ''' <summary>
    ''' Shows the rounded distance as the slider moves; during loading getTouchInfo sets the label
    ''' itself.
    ''' </summary>
    Private Sub touchDistance_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles touchDistance.ValueChanged
        If isFormLoad Then labDistance.Content = CStr(CInt(touchDistance.Value))
    End Sub

    ''' <summary>
    ''' Loads the three cursor colors, their opacities and the size, each with a default. Ell01 is
    ''' the filled center while Ell02 and Ell03 are rings, so the center's color goes to Fill and
    ''' the rings' to Stroke. Any exception, such as an unparsable color or opacity, shows a message
    ''' and skips the rest of this method.
    ''' </summary>
    Private Sub getCursorInfo()
        Dim sKey As String

        Try
            sKey = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color03", "#00FF00")
            Ell03.Stroke = New SolidColorBrush(StringToMediaColor(sKey))
            EllColor03.SelectedColor = StringToMediaColor(sKey)

            sKey = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color02", "#FFFFFF")
            Ell02.Stroke = New SolidColorBrush(StringToMediaColor(sKey))
            EllColor02.SelectedColor = StringToMediaColor(sKey)

            sKey = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color01", "#FF0000")
            Ell01.Fill = New SolidColorBrush(StringToMediaColor(sKey))
            EllColor01.SelectedColor = StringToMediaColor(sKey)

            ' Opacity is kept as a percentage in the text box and applied as 0 to 1, so the
            ' default 31 becomes 0.31.
            txtOpa03.Text = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color03_opa", "31")
            Call cursorAlphaChange(Ell03, CDbl(txtOpa03.Text))
            txtOpa02.Text = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color02_opa", "31")
            Call cursorAlphaChange(Ell02, CDbl(txtOpa02.Text))
            txtOpa01.Text = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_color01_opa", "80")
            Call cursorAlphaChange(Ell01, CDbl(txtOpa01.Text))

            ' Only 100, 125, 150, 175 and 200 check a size option. Any other number checks none
            ' but is still passed to cursorSizeChange.
            sKey = ReadRegKeyDefault("CU", "Software\ICanZoomit", "cursor_size", "100")
            If sKey = "" Then sKey = "100"
            Select Case CInt(sKey)
                Case 100 : cur100.IsChecked = True
                Case 125 : cur125.IsChecked = True
                Case 150 : cur150.IsChecked = True
                Case 175 : cur175.IsChecked = True
                Case 200 : cur200.IsChecked = True
            End Select
            ' Runs after the colours and opacities above. The outer and middle rings are strokes,
            ' as on the canvas cursor, so their fills are cleared.
            ' At 150 the outer ring is 45 wide with stroke 7.5, the middle is 30 wide with stroke
            ' 9.375, and the center is 11.25 wide.
            Call cursorSizeChange(CDbl(sKey))

            ' Only "1" turns on showing the cursor while drawing; Save_CursorInfo writes "1" or
            ' "".
            sKey = ReadRegKey("CU", "Software\ICanZoomit", "cursor_IsShowDraw", True)
            If sKey = "1" Then
                chkIsShowDraw.IsChecked = True
            Else
                chkIsShowDraw.IsChecked = False
            End If
        Catch ex As Exception
            MtrMsg("커서 정보를 가져오는데 실패했습니다.")
        End Try
    End Sub

    ''' <summary>
    ''' Scales the preview by r percent of base widths 30, 20 and 7.5, with base strokes 5 and 6.25
    ''' on the rings. At 200 the outer ring is 60 wide with stroke 10, the middle 40 with stroke
    ''' 12.5 and the center 15. Height copies width to keep each ellipse round; the center's stroke
    ''' is not scaled.
    ''' </summary>
    Private Sub cursorSizeChange(r As Double)
        Ell03.Width = 30 * (r / 100)
        Ell03.Height = Ell03.Width
        Ell03.StrokeThickness = 5 * (r / 100)

        Ell03.Fill = Nothing

        Ell02.Width = 20 * (r / 100)
        Ell02.Height = Ell02.Width
        Ell02.StrokeThickness = 6.25 * (r / 100)

        Ell02.Fill = Nothing

        Ell01.Width = 7.5 * (r / 100)
        Ell01.Height = Ell01.Width
    End Sub

    ''' <summary>
    ''' Turns a 0 to 100 percentage into Opacity, so 80 gives 0.8. Callers range-check first, as
    ''' txtOpa_LostFocus does.
    ''' </summary>
    Private Sub cursorAlphaChange(ByVal obj As Ellipse, a As Double)
        obj.Opacity = (a / 100)
    End Sub

    ''' <summary>
    ''' Applies a newly picked color to the preview: the center takes it as Fill, the two rings as
    ''' Stroke. Skipped during loading, where getCursorInfo sets both the brush and the picker.
    ''' </summary>
    Private Sub EllColor_ColorChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Windows.Media.Color)) Handles EllColor03.ColorChanged, EllColor02.ColorChanged, EllColor01.ColorChanged
        If isFormLoad = True Then
            If sender Is EllColor01 Then Ell01.Fill = New SolidColorBrush(CType(sender, SmallColorPicker).SelectedColor)
            If sender Is EllColor02 Then Ell02.Stroke = New SolidColorBrush(CType(sender, SmallColorPicker).SelectedColor)
            If sender Is EllColor03 Then Ell03.Stroke = New SolidColorBrush(CType(sender, SmallColorPicker).SelectedColor)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the current text in the box's Tag so txtOpa_LostFocus can restore it when a new entry
    ''' is rejected.
    ''' </summary>
    Private Sub txtOpa_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtOpa01.GotFocus, txtOpa02.GotFocus, txtOpa03.GotFocus
        sender.Tag = sender.Text
    End Sub

    ''' <summary>
    ''' Rejects non-numeric text or a number outside 0 to 100 by restoring the text kept in Tag. An
    ''' accepted value changes only the opacity of the ellipse tied to that box.
    ''' </summary>
    Private Sub txtOpa_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtOpa01.LostFocus, txtOpa02.LostFocus, txtOpa03.LostFocus
        Dim value As String
        value = sender.Text
        If IsNumeric(value) = False Then '숫자가 아니면
            MtrMsg(Localization.res.m83) '"숫자만 입력하세요."
            sender.Text = sender.Tag
            Exit Sub
        End If

        If CInt(value) < 0 Or CInt(value) > 100 Then
            MtrMsg(Localization.res.m84) '"잘못된 값 입니다. 0 ~ 100사이의 숫자를 입력하십시오."
            sender.Text = sender.Tag
            Exit Sub
        End If

        If sender Is txtOpa01 Then cursorAlphaChange(Ell01, CDbl(value))
        If sender Is txtOpa02 Then cursorAlphaChange(Ell02, CDbl(value))
        If sender Is txtOpa03 Then cursorAlphaChange(Ell03, CDbl(value))
    End Sub

    ''' <summary>
    ''' Each size option's Tag holds its percentage, which is used as the scale. Ignored during
    ''' loading, where getCursorInfo calls cursorSizeChange once.
    ''' </summary>
    Private Sub curSize_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles cur100.Checked, cur125.Checked, cur150.Checked, cur175.Checked, cur200.Checked
        If isFormLoad = True Then cursorSizeChange(CDbl(sender.Tag))
    End Sub

    ''' <summary>
    ''' Colors are written through ColorToString and opacities as the box text. Each checked size
    ''' option writes its number; if none is checked, the stored size is left as it was. The main
    ''' window is notified only after every value has been written.
    ''' </summary>
    Private Sub Save_CursorInfo()
        WriteRegKey("CU", "Software\ICanZoomit", "cursor_color01", ColorToString(EllColor01.SelectedColor), True)
        WriteRegKey("CU", "Software\ICanZoomit", "cursor_color02", ColorToString(EllColor02.SelectedColor), True)
        WriteRegKey("CU", "Software\ICanZoomit", "cursor_color03", ColorToString(EllColor03.SelectedColor), True)

        WriteRegKey("CU", "Software\ICanZoomit", "cursor_color01_opa", txtOpa01.Text, True)
        WriteRegKey("CU", "Software\ICanZoomit", "cursor_color02_opa", txtOpa02.Text, True)
        WriteRegKey("CU", "Software\ICanZoomit", "cursor_color03_opa", txtOpa03.Text, True)

        If cur100.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "cursor_size", "100", True)
        If cur125.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "cursor_size", "125", True)
        If cur150.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "cursor_size", "150", True)
        If cur175.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "cursor_size", "175", True)
        If cur200.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "cursor_size", "200", True)

        If chkIsShowDraw.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit", "cursor_IsShowDraw", "1", True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit", "cursor_IsShowDraw", "", True)
        End If

        _mainWin.ChangeCursorSetup()
    End Sub

    ''' <summary>
    ''' After a Yes/No confirmation, resets the cursor preview to the same defaults getCursorInfo
    ''' uses. Only the controls change; nothing is written until Save.
    ''' </summary>
    Private Sub labCursorInit_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles labCursorInit.PreviewMouseLeftButtonDown
        If MtrConfirmMsg(Localization.res.m85, MsgBoxStyle.YesNo) = MessageBoxResult.No Then Exit Sub

        Ell03.Stroke = New SolidColorBrush(StringToMediaColor("#00FF00"))
        EllColor03.SelectedColor = StringToMediaColor("#00FF00")

        Ell02.Stroke = New SolidColorBrush(StringToMediaColor("#FFFFFF"))
        EllColor02.SelectedColor = StringToMediaColor("#FFFFFF")

        Ell01.Fill = New SolidColorBrush(StringToMediaColor("#FF0000"))
        EllColor01.SelectedColor = StringToMediaColor("#FF0000")

        txtOpa03.Text = "31"
        txtOpa02.Text = "31"
        txtOpa01.Text = "80"

        Call cursorAlphaChange(Ell03, CDbl(txtOpa03.Text))
        Call cursorAlphaChange(Ell02, CDbl(txtOpa02.Text))
        Call cursorAlphaChange(Ell01, CDbl(txtOpa01.Text))

        cur100.IsChecked = True
        Call cursorSizeChange(100)

        chkIsShowDraw.IsChecked = False
    End Sub

    ''' <summary>
    ''' Count defaults to 3 and is selected only if it is 1 to 5, the items added below; a stored 7
    ''' leaves no selection. Position 0 checks the first option, any other number the second.
    ''' </summary>
    Private Sub getBlackboardInfo()
        Dim bCount As Integer, bPos As Integer
        bCount = ReadRegKeyDefaultInt("CU", "Software\ICanZoomit\blackboard", "count", 3)
        bPos = ReadRegKeyDefaultInt("CU", "Software\ICanZoomit\blackboard", "position", 0)

        For i As Integer = 1 To 5
            blackboardCount.Items.Add(i.ToString)
            If bCount = i Then blackboardCount.SelectedIndex = i - 1
        Next

        If bPos = 0 Then
            opt_balckboard_pos0.IsChecked = True
        Else
            opt_balckboard_pos1.IsChecked = True
        End If

        chkIsKeep.IsChecked = GetRegValueBoolean("CU", "Software\ICanZoomit\blackboard", "keepStroke")
    End Sub

    ''' <summary>
    ''' Count is written as the selected list text, and position as the Tag of the checked option,
    ''' so stored positions come from those Tags. keepStroke is CInt of the Boolean, -1 or 0.
    ''' </summary>
    Private Sub setBlackboardInfo()
        WriteRegKey("CU", "Software\ICanZoomit\blackboard", "count", blackboardCount.SelectedItem, True)
        If opt_balckboard_pos0.IsChecked Then
            WriteRegKey("CU", "Software\ICanZoomit\blackboard", "position", opt_balckboard_pos0.Tag, True)
        Else
            WriteRegKey("CU", "Software\ICanZoomit\blackboard", "position", opt_balckboard_pos1.Tag, True)
        End If
        WriteRegKey("CU", "Software\ICanZoomit\blackboard", "keepStroke", CInt(chkIsKeep.IsChecked).ToString, True)
    End Sub
End Class
