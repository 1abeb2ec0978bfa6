' Dialog that edits the timer's advanced options, which are stored as strings under the current
' user's Software\ICanZoomit registry key. On load, four readers fill the sound, opacity, position
' and background controls. Each file box keeps the full path in Tag and shows only the file name
' in Text. Save writes the Tag values, so the full path is what persists. Save writes every option
' and then closes. Cancel and Escape close without writing.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms

Partial Public Class frm_TimerAdvanced

    Private Sub frm_TimerAdvanced_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        getSetting()
        getBgOpacity()
        getTimerPos()
        getBgInfo()
    End Sub

    Private Sub getSetting()
        Dim isSound As String = ReadRegKey("CU", "Software\ICanZoomit", "IsSound", True)
        ' Any non-empty stored value checks the box, matching the "1" or empty string convention
        ' that BtnSave_Click writes.
        If isSound <> "" Then chkIsSound.IsChecked = True

        txtSoundFile.Tag = ReadRegKey("CU", "Software\ICanZoomit", "SoundFile", True)
        txtSoundFile.Text = Get_fullPathTofileName(ReadRegKey("CU", "Software\ICanZoomit", "SoundFile", True))
    End Sub

    Private Sub frm_TimerAdvanced_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        If e.Key = System.Windows.Input.Key.Escape Then
            Me.Close()
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------
    Private Sub chkIsSound_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkIsSound.Checked, chkIsSound.Unchecked
        ' This handles both Checked and Unchecked, so the sound group follows the box in either
        ' direction.
        groupSound.IsEnabled = chkIsSound.IsChecked
    End Sub

    Private Sub BtnSoundFile_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnSoundFile.Click
        Dim fullfn As String, soundpath As String = ReadRegKey("CU", "Software\ICanZoomit", "SoundFile", True)
        ' With no saved sound, the picker opens in the Windows media folder; otherwise it opens in
        ' the saved file's folder.
        If soundpath = "" Then soundpath = "C:\Windows\Media" Else soundpath = Get_fullPathToPathName(soundpath)
        fullfn = GetOpenFileName(ICanZoomit.Localization.res.m64 & "|*.wav", "sound", soundpath)

        ' An empty result leaves the previous choice in Tag and Text unchanged.
        If fullfn <> "" Then
            txtSoundFile.Tag = fullfn 'chuoi de save
            txtSoundFile.Text = Get_fullPathTofileName(fullfn)
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------
    Private Sub getBgOpacity()
        Dim ival As String = ReadRegKey("CU", "Software\ICanZoomit", "bgOpacity", True)
        ' A missing value defaults to 100, which selects the last entry.
        If ival = "" Then ival = "100"
        Dim oneItem As Integer = 10
        ' Builds the entries 10% to 100% in steps of ten and selects the one equal to the stored
        ' number. For example, a stored "30" matches on the third pass (oneItem 30) and selects
        ' index 2. A value that is not a multiple of ten selects nothing. Items are appended, so
        ' this runs once, on load.
        For i = 1 To 10
            Me.cboOpacity.Items.Add(oneItem.ToString & "%")
            If CInt(ival) = oneItem Then Me.cboOpacity.SelectedIndex = Me.cboOpacity.Items.Count - 1
            oneItem += 10
        Next
    End Sub
    '------------------------------------------------------------------------------------------------------
    Private Sub getTimerPos()
        Dim ttp As String = ReadRegKey("CU", "Software\ICanZoomit", "timerPos", True)
        ' The default "Center Center" is compared against the radio buttons' Tag strings.
        If ttp = "" Then ttp = "Center Center"

        ' Every child of optArea is treated as a RadioButton. The first one whose Tag equals the
        ' stored string is checked, and the search stops there; with no match, none is checked.
        For i = 0 To Me.optArea.Children.Count - 1
            If DirectCast(Me.optArea.Children(i), System.Windows.Controls.RadioButton).Tag = ttp Then
                DirectCast(Me.optArea.Children(i), System.Windows.Controls.RadioButton).IsChecked = True
                Exit Sub
            End If
        Next
    End Sub
    '------------------------------------------------------------------------------------------------------
    Private Sub getBgInfo()


        Dim isbg As String = ReadRegKey("CU", "Software\ICanZoomit", "IsBg", True)
        ' Same non-empty test as IsSound, applied to the background flags.
        If isbg <> "" Then chkIsBg.IsChecked = True

        txtBgFile.Tag = ReadRegKey("CU", "Software\ICanZoomit", "BgFile", True)
        txtBgFile.Text = Get_fullPathTofileName(ReadRegKey("CU", "Software\ICanZoomit", "BgFile", True))

        Dim issc As String = ReadRegKey("CU", "Software\ICanZoomit", "IsScale", True)
        If issc <> "" Then chkIsScale.IsChecked = True
    End Sub

    Private Sub chkIsBg_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkIsBg.Checked, chkIsBg.Unchecked
        groupBg.IsEnabled = chkIsBg.IsChecked
    End Sub

    Private Sub Button_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim fullfn As String
        ' Unlike the sound picker, this one starts with an empty folder argument rather than the
        ' saved file's folder.
        fullfn = GetOpenFileName(ICanZoomit.Localization.res.m65 & "|*.bmp;*.gif;*.jpg;*.jpeg;*.png", "bgimage", "")

        If fullfn <> "" Then
            txtBgFile.Tag = fullfn 'chuoi de save
            txtBgFile.Text = Get_fullPathTofileName(fullfn)
        End If
    End Sub


    Private Sub BtnCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnSave.Click

        ' Flags are stored as "1" when checked and as an empty string otherwise, the form the
        ' loaders test with <> "".
        If chkIsSound.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "IsSound", "1", True) Else WriteRegKey("CU", "Software\ICanZoomit", "IsSound", "", True)
        ' The path is written even when sound is off, so it survives being turned back on.
        WriteRegKey("CU", "Software\ICanZoomit", "SoundFile", txtSoundFile.Tag, True)

        ' Strips the percent sign so the stored value is the bare number getBgOpacity compares,
        ' for example "70%" becomes "70".
        WriteRegKey("CU", "Software\ICanZoomit", "bgOpacity", Replace(Me.cboOpacity.SelectedItem, "%", ""), True)

        ' Stores the Tag of the first checked radio button; if none is checked, timerPos keeps its
        ' previous value.
        For i = 0 To Me.optArea.Children.Count - 1
            If DirectCast(Me.optArea.Children(i), System.Windows.Controls.RadioButton).IsChecked Then
                WriteRegKey("CU", "Software\ICanZoomit", "timerPos", DirectCast(Me.optArea.Children(i), System.Windows.Controls.RadioButton).Tag, True)
                Exit For
            End If
        Next

        If chkIsBg.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "IsBg", "1", True) Else WriteRegKey("CU", "Software\ICanZoomit", "IsBg", "", True)
        WriteRegKey("CU", "Software\ICanZoomit", "BgFile", txtBgFile.Tag, True)
        If chkIsScale.IsChecked Then WriteRegKey("CU", "Software\ICanZoomit", "IsScale", "1", True) Else WriteRegKey("CU", "Software\ICanZoomit", "IsScale", "", True)

        Me.Close()
    End Sub

End Class
