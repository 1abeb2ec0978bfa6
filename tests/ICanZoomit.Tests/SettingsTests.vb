''' <summary>
''' Registry readers, the font kept per account, and settings export/import between accounts.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' Root is the top key under HKCU; calls without the trailing False argument read and write
    ''' through the account that TestAccount sets, while calls with False spell the account subkey
    ''' out in the path themselves.
    ''' </summary>
    Private Const Root As String = "Software\ICanZoomit"

    <Fact>
    Public Sub RegistryReaders_FallBackToTheirDefaults()
        Using account As New TestAccount
            ' The fresh account has no penHeight yet, so the fallback "100" comes back; once 150
            ' is written, the stored value wins.
            Assert.Equal("100", ReadRegKeyDefault("CU", Root, "penHeight", "100"))
            WriteRegKey("CU", Root, "penHeight", "150")
            Assert.Equal("150", ReadRegKeyDefault("CU", Root, "penHeight", "100"))

            ' The integer reader returns a string here; "many" does not parse, so the default 3
            ' comes back again, while "5" is read as stored.
            Assert.Equal("3", ReadRegKeyDefaultInt("CU", Root & "\blackboard", "count", 3))
            WriteRegKey("CU", Root & "\blackboard", "count", "many")
            Assert.Equal("3", ReadRegKeyDefaultInt("CU", Root & "\blackboard", "count", 3))
            WriteRegKey("CU", Root & "\blackboard", "count", "5")
            Assert.Equal("5", ReadRegKeyDefaultInt("CU", Root & "\blackboard", "count", 3))

            ' Only -1, as the settings dialog writes a ticked box, counts as set.
            Assert.False(GetRegValueBoolean("CU", Root & "\blackboard", "keepStroke"))
            ' "1" is not taken as set; CInt(True) in Visual Basic is -1, so the write below stores
            ' "-1" and only that reads as True.
            WriteRegKey("CU", Root & "\blackboard", "keepStroke", "1")
            Assert.False(GetRegValueBoolean("CU", Root & "\blackboard", "keepStroke"))
            WriteRegKey("CU", Root & "\blackboard", "keepStroke", CInt(True).ToString)
            Assert.True(GetRegValueBoolean("CU", Root & "\blackboard", "keepStroke"))
        End Using
    End Sub

    <Fact>
    Public Sub Font_LoadsTheAccountsFontOrTheDefault()
        Using account As New TestAccount
            Dim font As New clsFont
            ' With no font value in the account, the loader falls back to Arial.
            font.installFontLoad()
            Assert.Equal("Arial", font.FontInfo.FontFamily.Name)
            WriteRegKey("CU", Root, "font", "Times New Roman, 30pt, style=Bold")
            font.installFontLoad()
            Assert.Equal(30.0F, font.FontInfo.Size)
            Assert.True(font.FontInfo.Bold)
            ' Ctrl+wheel changes the size only.
            font.FontSize = 12
            ' Setting FontSize to 12 leaves the family and Bold from the stored string untouched.
            Assert.Equal("Times New Roman", font.FontInfo.FontFamily.Name)
            Assert.True(font.FontInfo.Bold)
        End Using
    End Sub

    <Fact>
    Public Sub Settings_ExportedFromOneAccountImportIntoAnother()
        ' The temp file is created empty, and the same file is used for the export and for the
        ' read-only case, then deleted after the source account is gone.
        Dim file As String = IO.Path.GetTempFileName
        Using source As New TestAccount
            ' A string, a binary and an integer value are exported, so the round trip covers each
            ' registry type.
            WriteRegKey("CU", Root, "skeyZoom", "0,-1,0,7")
            WriteRegKey("CU", Root, "canvasShotkey", New Byte() {1, 2, 3})
            WriteRegKey("CU", Root & "\blackboard", "count", 4)
            Dim settings As New Registry_Import_Export
            settings.RegistryInfoExport(Root & "\" & source.Id, file)

            ' The target account becomes MyAccountID here, so the reads below look in its fresh
            ' subkey and can only pass if the import copied the values.
            Using target As New TestAccount
                ' The import ends by reloading the running program's settings, which needs its main window.
                Assert.Throws(Of NullReferenceException)(Sub() settings.RegistryInfoImport(file, target.Id))
                Assert.Equal("0,-1,0,7", CStr(ReadRegKey("CU", Root, "skeyZoom")))
                Assert.Equal(New Byte() {1, 2, 3}, ReadRegKeyBinary("CU", Root, "canvasShotkey"))
                ' The integer is compared as 4, not "4", so the value keeps its integer type
                ' through the export file.
                Assert.Equal(4, ReadRegKey("CU", Root & "\blackboard", "count"))
            End Using

            ' A file that can't be written is reported like the other errors; the report needs
            ' the running program.
            IO.File.SetAttributes(file, IO.FileAttributes.ReadOnly)
            Assert.Throws(Of NullReferenceException)(Sub() settings.RegistryInfoExport(Root & "\" & source.Id, file))
            ' A read-only file cannot be deleted by File.Delete, so the attribute is cleared
            ' first.
            IO.File.SetAttributes(file, IO.FileAttributes.Normal)
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub NewAccount_CannotTakeTheNameOfAnAccountWithoutPassword()
        Using existing As New TestAccount
            ' The existing account is registered under Root\account with an empty value, matching
            ' the account without a password this test is about.
            WriteRegKey("CU", Root & "\account", existing.Id, "", False)
            WriteRegKey("CU", Root & "\" & existing.Id, "InitialColor", "#112233", False)
            Try
                TestAccount.RunSta(
                    Sub()
                        Dim form As New frm_SwitchUsers
                        ' The form gets the decoded plain name, so registering it collides with
                        ' the existing account.
                        form.txtUserName.Text = Base64Decode(existing.Id)
                        form.txtUserName.Foreground = New Media.SolidColorBrush(Media.Colors.Red)
                        form.chkNoPwd.IsChecked = True
                        ' The refusal is a message box, which needs the running program.
                        Assert.Throws(Of NullReferenceException)(
                            Sub() form.btnReg.RaiseEvent(New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) With {.RoutedEvent = UIElement.PreviewMouseLeftButtonUpEvent}))
                    End Sub)
                ' The existing account's colour is unchanged, so the refused registration did not
                ' overwrite its settings.
                Assert.Equal("#112233", ReadRegKey("CU", Root & "\" & existing.Id, "InitialColor", False))
            Finally
                ' Dispose removes only the account's own subkey tree, so the entry under
                ' Root\account is removed here.
                DeleteRegKey("CU", Root & "\account", existing.Id, False)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DefaultAccount_GetsItsColourOnAFirstStart()
        Dim defaultAccount As String = Root & "\" & Base64Encode("default")
        ' This test works on the real default account, so its current colour is kept and written
        ' back at the end.
        Dim kept As Object = ReadRegKey("CU", defaultAccount, "InitialColor", False)
        Try
            ' As on a first start: the top level holds only the install path and version.
            DeleteRegKey("CU", defaultAccount, "InitialColor", False)
            WriteRegKey("CU", Root, "ver", "0.722", False)
            Call New Registry_Import_Export().CreateDefaultAccountRegistryInfo()
            Assert.Equal("#ff000000", ReadRegKey("CU", defaultAccount, "InitialColor", False))
        Finally
            ' When there was no colour before, nothing is written back.
            If kept <> "" Then WriteRegKey("CU", defaultAccount, "InitialColor", kept, False)
        End Try
    End Sub

    <Fact>
    Public Sub AboutWindow_IsBuiltAgainAfterBeingDropped()
        TestAccount.RunSta(
            Sub()
                Dim windows = Global.ICanZoomit.My.MyWpfExtension.Windows
                Dim first As frm_ProgramInfo = windows.frm_ProgramInfo
                ' Setting the default instance to Nothing drops it, and the next read builds a new
                ' window.
                windows.frm_ProgramInfo = Nothing
                Assert.NotSame(first, windows.frm_ProgramInfo)
            End Sub)
    End Sub

End Class
