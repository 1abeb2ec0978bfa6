' Manages local user accounts kept in the current user's registry, using a panel of user tiles, a
' login panel and an account form for creating or editing an account. Account names are
' Base64-encoded and used as value names under the account key; each value holds a password hash,
' or an empty string when the account has no password. Each account also has its own subkey, which
' holds its initial color and its settings. Clicking a tile opens the login panel, where the user
' can log in, edit, export, import or delete. Logging in sets MyAccountID and asks the main window
' to reload its settings.
Imports System.Windows.Media.Animation
Imports MS.Win32
Imports System.Management
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class frm_SwitchUsers

#Region "Window_Loaded"

    Sub New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        grdAccount.Visibility = Windows.Visibility.Hidden
        grdLogin.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' The default tile is added first, then one tile per value under the account key, in the order
    ''' the registry returns them.
    ''' </summary>
    Private Sub frm_SwitchUsers_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        '載入default帳戶
        AddUserIcon(Base64Encode("default"))
        '載入其他帳戶
        Dim pathKey As Microsoft.Win32.RegistryKey
        pathKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ICanZoomit\account")
        If Not pathKey Is Nothing Then
            Dim names() As String = pathKey.GetValueNames
            For Each name As String In names
                ' Values starting with "*" are the deletion markers written by btnDel, so deleted
                ' accounts get no tile.
                If Strings.Left(name, 1) <> "*" Then
                    AddUserIcon(name)
                End If
            Next
            pathKey.Close()
        End If

    End Sub

    Private Sub AddUserIcon(ByVal NameBase64 As String)
        ' Any failure here, such as a name that is not valid Base64, skips this icon and is
        ' reported.
        Try
            Dim name As String = Base64Decode(NameBase64)
            Dim initial As String = Strings.Left(name, 1)
            ' The color comes from the account's own subkey, where btnReg stored the name box's
            ' foreground color.
            Dim initialColor As SolidColorBrush = New SolidColorBrush(StringToMediaColor(ReadRegKey("CU", "Software\ICanZoomit\" & NameBase64, "InitialColor", False)))
            Dim nameBtn As New Ctl_User(name, initial)
            nameBtn.InitialColor = initialColor
            ' Inserting before the last child keeps the current last child at the end of the
            ' panel. On an empty panel the index is -1, Insert throws, and the Catch drops the
            ' icon with a message.
            userArea.Children.Insert(userArea.Children.Count - 1, nameBtn)
            AddHandler nameBtn.Click, AddressOf User_Click
            ' The tile of the account now logged in is shown as selected.
            If NameBase64 = MyAccountID Then nameBtn.Selected = True
        Catch ex As Exception
            MtrMsg(ex.Message)
        End Try
    End Sub

    Private Sub User_Click(ByVal sender As Object, ByVal UserName As String)
        ' A tile with an empty name and a "+" initial opens the new-account form instead of the
        ' login panel.
        If CType(sender, Ctl_User).UserName = "" AndAlso CType(sender, Ctl_User).UserInitial = "+" Then
            ' The count includes every child of the panel, so with 11 or more children a new
            ' account is refused.
            If userArea.Children.Count > 10 Then MtrMsg(Localization.res.m187) : Exit Sub
            '新增帳戶
            txtUserName.Text = ""
            txtUserName.IsReadOnly = False
            txtPwd.Password = ""
            txtPwd2.Password = ""
            chkNoPwd.IsChecked = False
            btnReg.Content = Localization.res.m176
            ' Opacity is set to 0 before the panel becomes visible, so it does not flash at its
            ' old opacity before the fade to 0.95 starts.
            grdAccount.Opacity = 0
            grdAccount.Visibility = Windows.Visibility.Visible
            WpfStoryBoard.FadeInOutAnimation(grdAccount, 0, 0.95, 1, Nothing, FillBehavior.HoldEnd)
            Exit Sub
        End If
        '登入某個帳戶
        loginName.Content = UserName
        loginPwd.Password = ""
        grdLogin.Opacity = 0
        grdLogin.Visibility = Windows.Visibility.Visible
        WpfStoryBoard.FadeInOutAnimation(grdLogin, 0, 0.95, 1, Nothing, FillBehavior.HoldEnd)
    End Sub

#End Region

    Private Sub Color_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The chosen ellipse's brush becomes the account's initial color when the form is saved.
        txtUserName.Foreground = CType(sender, Ellipse).Fill
    End Sub

#Region "註冊新帳號"
    ''' <summary>
    ''' Runs on both Checked and Unchecked. Checking clears both password boxes, so a no-password
    ''' account saves an empty value.
    ''' </summary>
    Private Sub chkNoPwd_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkNoPwd.Checked, chkNoPwd.Unchecked
        If chkNoPwd.IsChecked Then
            txtPwd.Password = ""
            txtPwd2.Password = ""
            txtPwd.IsEnabled = False
            txtPwd2.IsEnabled = False
        Else
            txtPwd.IsEnabled = True
            txtPwd2.IsEnabled = True
        End If
    End Sub

    Private Sub btnReg_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnReg.PreviewMouseLeftButtonUp
        '檢查資料是否完整
        Dim pwd As String = "", isNew As Boolean = Not txtUserName.IsReadOnly
        ' Spaces are removed before encoding, so "a b" is stored and shown as "ab".
        txtUserName.Text = Replace(txtUserName.Text, " ", "")
        Dim userName As String = Base64Encode(txtUserName.Text)
        If isNew Then
            If txtUserName.Text = "" Then MtrMsg(Localization.res.m188) : Exit Sub
            ' "default" is reserved for the built-in tile and gets the same message as a duplicate
            ' name.
            If txtUserName.Text = "default" Then MtrMsg(Localization.res.m189) : Exit Sub
            ' An account without a password is stored as an empty value, so the name itself is
            ' looked for.
            Using accounts As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ICanZoomit\account")
                If accounts.GetValue(userName) IsNot Nothing Then MtrMsg(Localization.res.m189) : Exit Sub
            End Using
        End If

        ' With the box unchecked, both new and edited accounts need a password of at least 4
        ' characters that matches the confirmation. For example, "abc" is rejected, so an edit
        ' must re-enter the password.
        If Not chkNoPwd.IsChecked Then
            If txtPwd.Password.Length < 4 Then MtrMsg(Localization.res.m190) : Exit Sub
            If txtPwd.Password <> txtPwd2.Password Then MtrMsg(Localization.res.m191) : Exit Sub
            pwd = getSHA256Encrypt(txtPwd.Password)
        End If
        '寫入登錄機碼
        WriteRegKey("CU", "Software\ICanZoomit\account", userName, pwd, False)
        WriteRegKey("CU", "Software\ICanZoomit\" & userName, "InitialColor", ColorToString(CType(txtUserName.Foreground, System.Windows.Media.SolidColorBrush).Color), False)
        '更新UserPanel
        If isNew Then
            AddUserIcon(userName)
            MtrMsg(Localization.res.m192)
        Else
            Dim usr As Ctl_User
            ' In edit mode the tile is found by its plain name, and only its color is updated.
            For idx As Integer = 0 To userArea.Children.Count - 1
                usr = DirectCast(userArea.Children(idx), Ctl_User)
                If usr.UserName = txtUserName.Text Then
                    usr.InitialColor = txtUserName.Foreground
                    Exit For
                End If
            Next
            MtrMsg(Localization.res.m193)
        End If
        ' Reuses the cancel handler to fade the form out and hide it.
        btnCancel_PreviewMouseLeftButtonUp(btnCancel, Nothing)
    End Sub

    Private Sub btnCancel_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnCancel.PreviewMouseLeftButtonUp
        ' Fades from 0.95 to 0 over 0.5; HoldEnd keeps the opacity at 0, and the callback then
        ' hides the grid.
        WpfStoryBoard.FadeInOutAnimation(grdAccount, 0.95, 0, 0.5, AddressOf grdAccount_StoryBoard_Callback, FillBehavior.HoldEnd)
    End Sub

    Private Sub grdAccount_StoryBoard_Callback(ByVal targetName As String, ByVal FadeInOutEndValue As Double)
        grdAccount.Visibility = Windows.Visibility.Hidden
    End Sub

#End Region

#Region "登入"

    Private Sub loginOk_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles loginOk.PreviewMouseLeftButtonUp
        '檢查user與密碼
        Dim usrName As String = Base64Encode(loginName.Content)
        Dim pwd As String = ReadRegKey("CU", "Software\ICanZoomit\account", usrName, False)
        ' An empty stored value means the account has no password, so any entry, including an
        ' empty one, logs in.
        If pwd = "" OrElse pwd = getSHA256Encrypt(loginPwd.Password) Then
            MyAccountID = usrName
            Call _mainWin.GetUserSettiong()
            Me.Close()
        Else
            MtrMsg(Localization.res.m194)
        End If
    End Sub

    Private Sub loginRePwd_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles loginRePwd.PreviewMouseLeftButtonUp
        ' The default account cannot be edited.
        If loginName.Content = "default" Then MtrMsg("[default] " & Localization.res.m195) : Exit Sub
        '檢查user與密碼
        Dim usrName As String = Base64Encode(loginName.Content)
        Dim pwd As String = ReadRegKey("CU", "Software\ICanZoomit\account", usrName, False)
        Dim initialColor As New SolidColorBrush(StringToMediaColor(ReadRegKey("CU", "Software\ICanZoomit\" & usrName, "InitialColor", False)))
        ' The account already logged in may be edited without its password. Any other account with
        ' a stored hash needs the correct password first.
        If MyAccountID <> usrName Then
            If pwd <> "" Then '沒有輸入密碼與密碼驗證失敗時不動作
                If loginPwd.Password = "" Then MtrMsg("[" & loginName.Content & "] " & Localization.res.m196) : Exit Sub
                If pwd <> getSHA256Encrypt(loginPwd.Password) Then MtrMsg("[" & loginName.Content & "] " & Localization.res.m197) : Exit Sub
            End If
        End If

        grdLogin.Visibility = Windows.Visibility.Hidden
        txtUserName.Text = loginName.Content
        txtUserName.Foreground = initialColor
        txtUserName.IsReadOnly = True
        txtPwd.Password = ""
        txtPwd2.Password = ""
        ' The checkbox mirrors whether a password is stored; checking it also runs
        ' chkNoPwd_Checked, which disables the password boxes.
        If ReadRegKey("CU", "Software\ICanZoomit\account", usrName, False) = "" Then
            chkNoPwd.IsChecked = True
        Else
            chkNoPwd.IsChecked = False
        End If
        btnReg.Content = Localization.res.m198
        grdAccount.Opacity = 0
        grdAccount.Visibility = Windows.Visibility.Visible
        WpfStoryBoard.FadeInOutAnimation(grdAccount, 0, 0.95, 1, Nothing, FillBehavior.HoldEnd)
    End Sub

    Private Sub loginCancel_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles loginCancel.PreviewMouseLeftButtonUp
        WpfStoryBoard.FadeInOutAnimation(grdLogin, 0.95, 0, 0.5, AddressOf grdLogin_StoryBoard_Callback, FillBehavior.HoldEnd)
    End Sub
#Region "匯出"
    Private Sub btnExport_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnExport.PreviewMouseLeftButtonUp
        ' An empty path ends the handler without exporting.
        Dim SaveFilePath As String = GetSaveFileName("ICanZoomit " & Localization.res.m199 & "(*.zsi)|*.zsi", "exportSetup", "", True)
        If SaveFilePath = "" Then Exit Sub
        '匯出 
        Dim RID As New Registry_Import_Export
        Dim usrName As String = Base64Encode(loginName.Content)
        ' Exports the whole settings subkey of the account shown in the login panel.
        RID.RegistryInfoExport("Software\ICanZoomit\" & usrName, SaveFilePath)
    End Sub
#End Region
#Region "匯入"
    Private Sub btnImport_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnImport.PreviewMouseLeftButtonUp
        Dim usrName As String = Base64Encode(loginName.Content)
        ' Settings can be imported only into the account that is logged in.
        If MyAccountID <> usrName Then MtrMsg("[" & loginName.Content & "] " & Localization.res.m200) : Exit Sub
        Dim OpenFilePath As String = GetOpenFileName("ICanZoomit " & Localization.res.m199 & "(*.zsi)|*.zsi", "exportSetup", "")
        If OpenFilePath <> "" Then
            Dim RID As New Registry_Import_Export
            RID.RegistryInfoImport(OpenFilePath, usrName)
            MtrMsg(Localization.res.m201)
        End If
    End Sub
#End Region
#Region "刪除帳號"
    Private Sub btnDel_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnDel.PreviewMouseLeftButtonUp
        Dim usrName As String = Base64Encode(loginName.Content)
        ' Neither the default account nor the logged-in account can be deleted.
        If loginName.Content = "default" Then MtrMsg("[default] " & Localization.res.m202) : Exit Sub
        If usrName = MyAccountID Then MtrMsg(Localization.res.m203) : Exit Sub
        ' As for editing, another account's password must be entered first.
        Dim pwd As String = ReadRegKey("CU", "Software\ICanZoomit\account", usrName, False)
        If pwd <> "" Then
            If loginPwd.Password = "" Then MtrMsg("[" & loginName.Content & "] " & Localization.res.m196) : Exit Sub
            If pwd <> getSHA256Encrypt(loginPwd.Password) Then MtrMsg("[" & loginName.Content & "] " & Localization.res.m197) : Exit Sub
        End If

        ' Nothing is removed unless the user answers Yes.
        Dim ret As Integer = MsgBox(Localization.res.m206, MsgBoxStyle.YesNo)
        If ret = MsgBoxResult.No Then Exit Sub

        '利用刪除自己的登入name的方式來把自己設成未登入
        '如果只是不想讓人隨便看到登入列表的話，這個方式就足夠了
        DeleteRegKey("CU", "Software\ICanZoomit\account", usrName, False) '把登入名稱才掉
        ' The marker's value is the plain name of the account that was logged in when the deletion
        ' happened.
        WriteRegKey("CU", "Software\ICanZoomit\account", "*" & usrName, Base64Decode(MyAccountID), False) '要紀錄刪除的話留下一個*帳號名
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\ICanZoomit\" & usrName) 'import設定資料已經包含在整個子機碼刪除中
        ' Exit For is needed because RemoveAt shifts the later children while the loop bound stays
        ' fixed.
        For idx As Integer = 0 To userArea.Children.Count - 1
            If CType(userArea.Children(idx), Ctl_User).UserName = loginName.Content Then
                userArea.Children.RemoveAt(idx)
                Exit For
            End If
        Next
        MtrMsg(Localization.res.m204)
        ' Closes the login panel with its normal fade-out.
        loginCancel_PreviewMouseLeftButtonUp(loginCancel, Nothing)

    End Sub
#End Region
 
    ''' <summary>
    ''' Called when the login panel's fade-out ends; hiding it keeps the invisible panel from
    ''' covering the tiles.
    ''' </summary>
    Private Sub grdLogin_StoryBoard_Callback(ByVal targetName As String, ByVal FadeInOutEndValue As Double)
        grdLogin.Visibility = Windows.Visibility.Hidden
    End Sub

#End Region

End Class
