' Shows a window that lists accounts as a grid of user tiles and lets the user pick one, asking
' for a password when the account has a stored value. The constructor adds a default tile, then
' one tile per registry value name, through AddUserIcon. AddUserIcon places each tile with the
' shared position and extent fields. A tile click either sets MyAccountID and closes at once, or
' swaps the tile grid for a fading-in login panel. That panel's OK handler checks the typed
' password against the value carried in loginPwd.Tag.
Imports System.Windows
Imports System.Windows.Media.Animation
Public Class frm_SelectUsers

    ''' <summary>
    ''' maxW and maxH hold the farthest right and bottom tile edges seen so far; the constructor
    ''' sizes the window from them.
    ''' </summary>
    Dim maxW As Double = 0
    Dim maxH As Double = 0
    ''' <summary>
    ''' posX and posY are the top-left margin where the next tile will be placed.
    ''' </summary>
    Dim posX As Double = 0
    Dim posY As Double = 0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        loginArea.Visibility = Windows.Visibility.Hidden
        ' Default user
        AddUserIcon(Base64Encode("default"))
        ' Users
        Dim _
          regKey As Microsoft.Win32.RegistryKey _
          = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ICanZoomit\account")
        If Not regKey Is Nothing Then
            Dim Accounts() As String = regKey.GetValueNames
            For Each Account As String In Accounts
                ' Value names starting with "*" get no tile; the others are passed still encoded,
                ' since AddUserIcon decodes them itself.
                If Not Strings.Left(Account, 1) = "*" Then
                    AddUserIcon(Account)
                End If
            Next
            regKey.Close()
        End If

        ' This must run after every tile is added, so the window spans the full tile extent plus
        ' the grid's margins.
        Me.Width = maxW + mainGrd.Margin.Left + mainGrd.Margin.Right
        Me.Height = maxH + mainGrd.Margin.Top + mainGrd.Margin.Bottom
    End Sub
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
      Handles Me.Loaded
    End Sub
    Private Sub bgArea_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) _
      Handles bgArea.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub AddUserIcon(ByVal NameBase64 As String)
        ' Any exception, such as a name that fails to decode, is shown through MtrMsg, and the
        ' layout fields are left as they were after the last successful step.
        Try
            Dim Nm As String = Base64Decode(NameBase64)
            Dim Ch As String = Strings.Left(Nm, 1)
            Dim mBackground As New Windows.Media.SolidColorBrush( _
              StringToMediaColor( _
              CStr(ReadRegKey("CU", "Software\ICanZoomit\" & NameBase64, "InitialColor", False))))

            Dim UserButton As New Ctl_User(Nm, Ch)
            UserButton.NameColor = New Windows.Media.SolidColorBrush( _
              Windows.Media.Colors.WhiteSmoke)
            UserButton.InitialColor = mBackground

            UserButton.HorizontalAlignment = Windows.HorizontalAlignment.Left
            UserButton.VerticalAlignment = Windows.VerticalAlignment.Top

            UserButton.Margin = New Thickness(posX, posY, 0, 0)
            mainGrd.Children.Add(UserButton)
            If UserButton.Margin.Left + UserButton.Width > maxW Then
                maxW = UserButton.Margin.Left + UserButton.Width
            End If

            If UserButton.Margin.Top + UserButton.Height > maxH Then
                maxH = UserButton.Margin.Top + UserButton.Height
            End If

            ' Every fourth grid child starts a new row 20 below this tile at X 0; otherwise the
            ' next tile goes 10 to the right.
            If mainGrd.Children.Count Mod 4 = 0 Then
                posY = UserButton.Margin.Top + UserButton.Height + 20
                posX = 0
            Else
                posX = UserButton.Margin.Left + UserButton.Width + 10
            End If

            AddHandler UserButton.Click, AddressOf User_Click
        Catch ex As Exception
            MtrMsg(ex.Message)
        End Try
    End Sub

    Private Sub User_Click(ByVal sender As Object, ByVal UserName As String)
        ' The clicked name is re-encoded to find its registry value; an empty value means the
        ' account is accepted without a password.
        Dim AccountID As String = Base64Encode(UserName)
        Dim myPassword As String = CStr(ReadRegKey("CU", "Software\ICanZoomit\account", AccountID, False))
        If myPassword = "" Then
            MyAccountID = AccountID
            Me.Close()
            Exit Sub
        End If
        loginPwd.Password = ""
        ' The account ID and stored value are joined by a tab here and split apart again in the OK
        ' handler.
        loginPwd.Tag = AccountID & vbTab & myPassword

        mainGrd.Visibility = Windows.Visibility.Hidden
        loginArea.Opacity = 0
        loginArea.Visibility = Windows.Visibility.Visible
        WpfStoryBoard.FadeInOutAnimation(loginArea, 0, 1, 0.5, Nothing, FillBehavior.HoldEnd)
    End Sub

    Private Sub loginOk_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) _
      Handles loginOk.PreviewMouseLeftButtonUp
        Dim s() As String = Split(CStr(loginPwd.Tag), vbTab)
        If loginPwd.Password = "" Then
            MtrMsg(Localization.res.m196)
            Exit Sub
        End If
        ' s(1) is the stored value from User_Click, compared with getSHA256Encrypt of the typed
        ' password.
        If getSHA256Encrypt(loginPwd.Password) = s(1) Then
            MyAccountID = s(0)
            Me.Close()
            Exit Sub
        Else
            MtrMsg(Localization.res.m197)
            Exit Sub
        End If
    End Sub
    Private Sub loginCancel_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) _
      Handles loginCancel.PreviewMouseLeftButtonUp
        ' Cancel hides the login panel and fades the tile grid back in, mirroring User_Click.
        loginArea.Visibility = Windows.Visibility.Hidden
        mainGrd.Opacity = 0
        mainGrd.Visibility = Windows.Visibility.Visible
        WpfStoryBoard.FadeInOutAnimation(mainGrd, 0, 1, 0.5, Nothing, FillBehavior.HoldEnd)
    End Sub
End Class
