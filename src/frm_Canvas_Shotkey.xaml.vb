Imports ICanZoomit.HotKey
Imports System.Windows
Imports System.Windows.Media

Public Class frm_Canvas_Shotkey
    ''' <summary>
    ''' Vertical offset for the next row added to grdList. InsertControl raises it by 35 after each
    ''' row, so the rows stack downward in the order they are inserted.
    ''' </summary>
    Dim NextTopPosY As Int32 = 0

    ''' <summary>
    ''' These are working copies cloned from the shared tables on load, so edits in this window
    ''' leave the shared tables untouched until Save replaces HashArry. HashArry maps a setting
    ''' string to a function value, and HashTitle maps that function value to "title#help".
    ''' </summary>
    Dim HashArry As Hashtable
    Dim HashTitle As Hashtable
    Dim DisAbleArry As Hashtable

    ''' <summary>
    ''' The outer loops walk the index lists, which fixes the display order of the rows. Each inner
    ''' loop only finds the matching hashtable entry, so the order of hashtable enumeration never
    ''' affects the layout.
    ''' </summary>
    Private Sub frm_Canvas_Shotkey_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            HashArry = _HashArry.Clone
            HashTitle = _HashTitle.Clone
            DisAbleArry = _DisAbleArry.Clone

            Dim IsCtrl, IsShift, IsAlt As Boolean, ShotKey, functionId As String

            '===============================================================================================
            For i As Int32 = 0 To _HotkeyIndex.Count - 1
                For Each item As DictionaryEntry In HashArry
                    If _HotkeyIndex(i).ToString() = item.Value.ToString Then
                        If getHotkey(item.Key.ToString(), IsCtrl, IsShift, IsAlt, ShotKey, functionId) = False Then
                            Exit For
                        End If
                        ' The title is the part before "#" and the help text is the part after it.
                        Dim TitleHelp() As String = HashTitle.Item(item.Value).ToString.Split("#")
                        Me.InsertControl(TitleHelp(0), IsCtrl, IsShift, IsAlt, ShotKey, TitleHelp(1), functionId)
                        Exit For
                    End If
                Next
            Next i

            ' The second pass adds read-only rows for disabled entries below the editable ones. An
            ' entry whose title is "-" gets no row.
            For i As Int32 = 0 To _DisAbleArry.Count - 1
                For Each item As DictionaryEntry In DisAbleArry
                    If _DisAbleIndex(i).ToString() = item.Value.ToString Then
                        If getDisableHotkey(item.Key.ToString(), IsCtrl, IsShift, IsAlt, ShotKey, functionId) = False Then
                            Exit For
                        End If
                        Dim TitleHelp() As String = HashTitle.Item(item.Value).ToString.Split("#")
                        If TitleHelp(0) = "-" Then
                            Exit For
                        End If
                        Me.InsertControl(TitleHelp(0), IsCtrl, IsShift, IsAlt, ShotKey, TitleHelp(1), functionId, True)
                        Exit For
                    End If
                Next
            Next i

        Catch ex As Exception
            ' The error is reported, but any rows added before it stay in the grid.
            MtrMsg(Localization.res.m168 + vbCrLf + vbCrLf + ex.Message)
        End Try
    End Sub

    Private Sub InsertControl(Title As String, isCtrl As Boolean, isShift As Boolean, isAlt As Boolean, charStr As String, helpStr As String, OrgKeyValue As String, Optional IsReadOnly As Boolean = False)
        Dim userCtl As New Ctl_HotKey()

        ' A key string containing the UnUsedKey marker is shown as blank rather than showing the
        ' marker.
        If InStr(charStr, UnUsedKey) > 0 Then
            charStr = ""
        End If

        userCtl.VerticalAlignment = VerticalAlignment.Top
        userCtl.Margin = New Thickness(0, Me.NextTopPosY, 0, 0)
        userCtl.SetHotkeyData(Title, isCtrl, isShift, isAlt, charStr, helpStr, OrgKeyValue, IsReadOnly)
        ' Every row's ChangeHotkey event reruns the duplicate check over all rows.
        AddHandler userCtl.ChangeHotkey, AddressOf HotkeyChange

        grdList.Children.Add(userCtl)

        Me.NextTopPosY += 35
    End Sub

    ''' <summary>
    ''' The arguments are ignored. Any change recolours every row, because a single edit can create
    ''' or resolve a clash with any other row.
    ''' </summary>
    Private Sub HotkeyChange(sender As Object, isCtrl As Boolean, isShift As Boolean, isAlt As Boolean, charStr As String, OrgKeyValue As String)
        Try
            ' 중복된 단축키 동시에 변경되지 않도록 전부 체크 ... 2016.04.16
            CheckDuplicateShotKey()
        Catch ex As Exception
            MtrMsg(Localization.res.m162 & "(1029-1049)" + vbCrLf + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rows are scanned from last to first. Read-only rows come last in the grid, so they are
    ''' registered first, and an editable row matching one of them turns red. Between two editable
    ''' rows with equal values, the later row keeps black and the earlier one turns red. For
    ''' example, with rows 0 and 2 equal, row 2 is seen first, so row 0 is red. Rows with the value
    ''' "0_0_0_" are never marked.
    ''' </summary>
    Private Sub CheckDuplicateShotKey()
        Dim hash As New Hashtable
        Dim userCtl As Ctl_HotKey

        Dim s As String
        For i As Int32 = grdList.Children.Count - 1 To 0 Step -1
            userCtl = CType(grdList.Children(i), Ctl_HotKey)
            s = userCtl.getSettingValue

            If userCtl.IsReserveKey Then
                hash.Add(s, userCtl.getOrgKeyValue)
            Else
                If s = "0_0_0_" Then
                    userCtl.SetFontColor = New SolidColorBrush(Colors.Black)
                Else
                    If hash.ContainsKey(s) = False Then
                        hash.Add(s, userCtl.getOrgKeyValue)
                        userCtl.SetFontColor = New SolidColorBrush(Colors.Black)
                    Else
                        userCtl.SetFontColor = New SolidColorBrush(Colors.Red)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Save rebuilds the table from the rows, keyed by each row's setting value, and includes the
    ''' read-only rows.
    ''' </summary>
    Private Sub btn_Save_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btn_Save.Click
        Dim hash As New Hashtable
        Dim userCtl As Ctl_HotKey

        CheckDuplicateShotKey()

        Dim s As String
        For i As Int32 = 0 To grdList.Children.Count - 1
            userCtl = CType(grdList.Children(i), Ctl_HotKey)
            s = userCtl.getSettingValue

            If s = "0_0_0_" Then
                ' Each unassigned row gets the marker plus its row index, so several blank rows
                ' stay distinct. For example, row 3 becomes "0_0_0_" & UnUsedKey & "3".
                s &= UnUsedKey & i.ToString
            End If

            If hash.ContainsKey(s) = False Then
                hash.Add(s, userCtl.getOrgKeyValue)
            Else
                ' Any duplicate aborts the save before the registry or the file is written.
                MtrMsg(Localization.res.m161)
                Exit Sub
            End If
        Next

        HashArry.Clear()
        HashArry = hash.Clone

        ' The table is serialized to a byte array and stored as a current-user registry value.
        Dim binaryFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Try
            Using ms As New IO.MemoryStream()
                binaryFormatter.Serialize(ms, HashArry)

                WriteRegKey("CU", "Software\ICanZoomit", "canvasShotkey", ms.ToArray, True)
            End Using
        Catch ex As Runtime.Serialization.SerializationException
            MtrMsg(Localization.res.m163 + vbCrLf + vbCrLf + ex.Message)
        End Try

        ' An empty string means success, and only then does the window close. On an error the
        ' window stays open.
        Dim IsErr As String = getHotkeyToFile(False)
        If IsErr <> "" Then
            MtrMsg(IsErr)
        Else
            MtrMsg(Localization.res.m164)
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub btn_Init_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btn_Init.Click
        If MtrConfirmMsg(Localization.res.m165 + vbCrLf + Localization.res.m166, MsgBoxStyle.YesNo) = MessageBoxResult.No Then Exit Sub
        ' Only after a Yes answer is the stored value deleted and InitHotkey run. The window then
        ' closes without reloading its rows.
        DeleteRegKey("CU", "Software\ICanZoomit", "canvasShotkey", True)
        InitHotkey()
        MtrMsg(Localization.res.m167)
        Me.Close()
    End Sub
End Class
