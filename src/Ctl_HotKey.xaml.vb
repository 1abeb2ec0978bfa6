' Lets the user pick one hotkey: Ctrl and Shift check boxes plus a key typed into txtKey, shown as
' text converted through the HotKey helpers. A host fills it with SetHotkeyData, reads the encoded
' result from getSettingValue, and receives every change through ChangeHotkey, which also carries
' the original key value so the host can tell which setting changed. _isFormLoad stays False while
' the constructor and SetHotkeyData set the check boxes, so those changes made in code raise no
' event.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class Ctl_HotKey
  ''' <summary>
  ''' Passed in by SetHotkeyData and returned unchanged in every ChangeHotkey event and by
  ''' getOrgKeyValue.
  ''' </summary>
  Private _OrgKeyValue As String
  Private _isFormLoad As Boolean = False

  ''' <summary>
  ''' isAlt is always raised as False, since raiseChangeEvent never sets it.
  ''' </summary>
  Public Shadows Event ChangeHotkey(sender As Object, isCtrl As Boolean, isShift As Boolean, isAlt As Boolean, charStr As String, OrgKeyValue As String)

  Public Sub New()
    Me.InitializeComponent()

    _isFormLoad = False

    txtKey.Text = ""
    labHelp.Content = ""
    btnDel.Visibility = Windows.Visibility.Hidden
  End Sub

  Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    _isFormLoad = True
  End Sub

  Public Sub SetHotkeyData(Title As String, isCtrl As Boolean, isShift As Boolean, isAlt As Boolean, charStr As String, helpStr As String, OrgKeyValue As String, Optional IsReadOnly As Boolean = False)
    ' Cleared first so the chkCtrl and chkShift assignments below do not reach raiseChangeEvent
    ' through chkBox_Checked; it is set back to True at the end.
    _isFormLoad = False
    labTitle.Content = Title
    txtKey.Text = HotKey.OEMKEY_TO_String(charStr)
    labHelp.Content = helpStr

    ' Boxes are only ever set to checked here; a False argument leaves a box in whatever state it
    ' already had.
    If isCtrl Then chkCtrl.IsChecked = True
    If isShift Then chkShift.IsChecked = True

    _OrgKeyValue = OrgKeyValue

    If IsReadOnly Then
      labTitle.Foreground = New SolidColorBrush(Colors.SteelBlue)
      txtKey.Foreground = New SolidColorBrush(Colors.SteelBlue)
      chkCtrl.IsEnabled = False
      chkShift.IsEnabled = False
      txtKey.IsEnabled = False
    End If

    Me.IsReserveKey = IsReadOnly
    _isFormLoad = True
  End Sub

  Public Property IsReserveKey As Boolean

  Public ReadOnly Property getOrgKeyValue As String
    Get
      Return _OrgKeyValue
    End Get
  End Property

  Public ReadOnly Property getSettingValue As String
    Get
      ' Alt is passed as False, and the displayed key text is converted back to its stored form
      ' before encoding.
      Return HotKey.HotkeyEncode(chkCtrl.IsChecked, chkShift.IsChecked, False, HotKey.String_To_OEMKEY(txtKey.Text))
    End Get
  End Property

  Public WriteOnly Property SetFontColor As System.Windows.Media.SolidColorBrush
    Set(value As System.Windows.Media.SolidColorBrush)
      labTitle.Foreground = value
    End Set
  End Property

  Private Sub txtKey_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtKey.GotFocus
    txtKey.Background = System.Windows.Media.Brushes.Red
    txtKey.Foreground = System.Windows.Media.Brushes.White
    txtKey.FontWeight = System.Windows.FontWeights.Bold

    If txtKey.Text <> "" Then
      btnDel.Visibility = Windows.Visibility.Visible
    End If

  End Sub

  Private Sub txtKey_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtKey.LostFocus
    txtKey.Background = System.Windows.Media.Brushes.White
    txtKey.Foreground = System.Windows.Media.Brushes.Black
    txtKey.FontWeight = System.Windows.FontWeights.Normal
    btnDel.Visibility = Windows.Visibility.Hidden

  End Sub

  Private Sub txtKey_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles txtKey.PreviewKeyUp
    ' Key names are upper-cased and normalised: NUMPAD5 becomes 5 and D7 becomes 7, while a name
    ' like DX or DELETE is left as it is.
    Dim keyString As String = UCase(e.Key.ToString)
    ' When the IME handled the key, any nonzero ImeProcessedKey supplies the real key's name
    ' instead.
    If e.ImeProcessedKey Then keyString = UCase(e.ImeProcessedKey.ToString)

    ' Keys still reported as IME-processed, and Enter, leave the text unchanged and raise no
    ' event.
    If keyString = "IMEPROCESSED" Then Exit Sub
    If keyString = "RETURN" Then Exit Sub
    If InStr(keyString, "NUMPAD") > 0 Then
      keyString = keyString.Replace("NUMPAD", "")
    ElseIf keyString.Length = 2 And Left(keyString, 1) = "D" Then
      If IsNumeric(Right(keyString, 1)) Then
        keyString = Right(keyString, 1)
      End If
    End If

    ' F10 arrives as a system key and is rejected with a message. Keys outside
    ' HotKey.UseableShotKeys are also rejected, checked against the raw key rather than keyString,
    ' so only accepted keys reach txtKey and the event.
    If e.SystemKey = System.Windows.Input.Key.F10 Then
      MtrMsg(Localization.res.m147)
    ElseIf HotKey.UseableShotKeys.Contains(If(e.Key = Key.ImeProcessed, e.ImeProcessedKey, e.Key)) = False Then
      MtrMsg(Localization.res.m148)
    Else
      txtKey.Text = HotKey.OEMKEY_TO_String(keyString)

      raiseChangeEvent()
    End If


    If txtKey.Text <> "" Then
      If btnDel.Visibility = Windows.Visibility.Hidden Then btnDel.Visibility = Windows.Visibility.Visible
    End If

    ' Marked handled so the key release goes no further.
    e.Handled = True
  End Sub

  Private Sub raiseChangeEvent()
    Dim isCtrl As Boolean = False
    Dim isShift As Boolean = False
    Dim isAlt As Boolean = False
    Dim charStr As String

    If chkCtrl.IsChecked Then isCtrl = True
    If chkShift.IsChecked Then isShift = True
    charStr = HotKey.String_To_OEMKEY(txtKey.Text)

    RaiseEvent ChangeHotkey(Me, isCtrl, isShift, isAlt, charStr, _OrgKeyValue)
  End Sub

  Private Sub chkBox_Checked(sender As Object, e As RoutedEventArgs) Handles chkCtrl.Checked, chkCtrl.Unchecked, chkShift.Checked, chkShift.Unchecked
    ' Raises only once _isFormLoad is True, that is after Loaded or after SetHotkeyData finishes.
    If _isFormLoad Then raiseChangeEvent()
  End Sub

  Private Sub btnDel_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btnDel.PreviewMouseLeftButtonDown
    ' Clearing the key still raises ChangeHotkey, with the empty text passed through
    ' String_To_OEMKEY.
    txtKey.Text = ""
    raiseChangeEvent()
  End Sub

End Class
