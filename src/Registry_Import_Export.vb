''' <summary>
''' Moves this program's per-user settings between HKCU, a binary file and per-account subkeys.
''' Every value travels as a Hashtable entry keyed "CU*path*valueName", with the path rebased onto
''' the program's fixed settings root. The install-path and version values listed in defaultKey are
''' left out when reading and refused on import. Export reads RegPath's own values and one level of
''' subkeys into the table and serializes it. Import deserializes through a type-restricting binder,
''' retargets paths under an account ID, writes each value, then reloads settings through _mainWin;
''' CreateDefaultAccountRegistryInfo uses the same reader to move root values under the default
''' account.
''' </summary>
Public Class Registry_Import_Export
    ''' <summary>
    ''' Keys use the same "CU*path*valueName" form as the table entries, so one membership test
    ''' excludes exactly these two values; the stored empty strings are never read.
    ''' </summary>
    Dim defaultKey As New Hashtable

    Sub New()
        Me.defaultKey.Add("CU*Software\ICanZoomit*installpath", "")
        Me.defaultKey.Add("CU*Software\ICanZoomit*ver", "")
    End Sub

    Sub CreateDefaultAccountRegistryInfo()
        Dim htData As New Hashtable
        Dim oneValue As DictionaryEntry, xKeyInfo() As String

        Try
            ' Only the root's own values are read (empty subPath), so existing account subkeys are
            ' not moved again. A missing root key makes the reader throw, which lands in the Catch
            ' and also skips the InitialColor write below.
            Me.RegistryInfoExport_getKeyValue("Software\ICanZoomit", "", htData)
            For Each oneValue In htData
                xKeyInfo = Split(oneValue.Key, "*")
                ' Replace turns the root path into the default account's subkey: a value at the
                ' root is rewritten to the root plus "\" and the Base64Encode form of "default".
                xKeyInfo(1) = Replace(xKeyInfo(1), "Software\ICanZoomit", "Software\ICanZoomit\" & Base64Encode("default"))
                ' The write comes before the delete, so if WriteRegKey throws, the delete is
                ' skipped and the value stays at the root.
                WriteRegKey(xKeyInfo(0), xKeyInfo(1), xKeyInfo(2), oneValue.Value, False)
                DeleteRegKey(xKeyInfo(0), "Software\ICanZoomit", xKeyInfo(2), False)
            Next


            ' Written to the default account's own path, so it is set even when there was no
            ' value to move, as on a first start.
            WriteRegKey("CU", "Software\ICanZoomit\" & Base64Encode("default"), "InitialColor", "#ff000000", False)
        Catch ex As Exception
            MtrMsg(ex.Message)
        End Try

    End Sub

    Sub RegistryInfoExport(ByVal RegPath As String, ByVal saveFilePath As String)

        Dim regsetting As Microsoft.Win32.RegistryKey = Nothing
        Dim allData As New Hashtable
        Dim Fs As IO.FileStream = Nothing
        Dim binFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        Try
            Me.RegistryInfoExport_getKeyValue(RegPath, "", allData)

            ' Only direct subkeys are walked, so values in deeper subkeys are not exported.
            regsetting = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegPath)
            For Each eachSub As String In regsetting.GetSubKeyNames
                Me.RegistryInfoExport_getKeyValue(RegPath, eachSub, allData)
            Next
            regsetting.Close()
        Catch ex As Exception
            If regsetting IsNot Nothing Then regsetting.Close()
            MtrMsg(ex.Message)
            Exit Sub
        End Try

        ' The file is created, truncating any old one, only after the registry read succeeded. A
        ' failed read leaves an existing file unchanged, and a file that can't be written is
        ' reported like the other errors.
        binFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            Fs = New IO.FileStream(saveFilePath, IO.FileMode.Create)
            binFormatter.Serialize(Fs, allData)
        Catch ex As Exception
            MtrMsg(ex.Message)
            Exit Sub
        Finally
            If Not Fs Is Nothing Then Fs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Opens HKCU\RegPath[\subPath] and adds each value to refHash. The exclusion test uses the
    ''' real path, but the stored key uses the fixed root plus subPath, so values exported from an
    ''' account path are stored as if they sat at the root, ready for import under another account.
    ''' A missing key gives Nothing and a NullReferenceException, and a key already in refHash makes
    ''' Add throw; both reach the caller's Catch.
    ''' </summary>
    Private Sub RegistryInfoExport_getKeyValue(ByVal RegPath As String, ByVal subPath As String, ByRef refHash As Hashtable)
        Dim RegSetting As Microsoft.Win32.RegistryKey, oVal As String, xVal As String


        xVal = "Software\ICanZoomit"
        If subPath <> "" Then
            RegPath &= "\" & subPath
            xVal &= "\" & subPath
        End If

        RegSetting = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegPath)

        For Each oVal In RegSetting.GetValueNames
            If Me.defaultKey.ContainsKey("CU*" & RegPath & "*" & oVal) = False Then
                refHash.Add("CU*" & xVal & "*" & oVal, RegSetting.GetValue(oVal))
            End If
        Next

        RegSetting.Close()

    End Sub

    Sub RegistryInfoImport(ByVal targetFile As String, ByVal targetAccountID As String)
        Dim Fs As IO.FileStream = Nothing
        Dim binFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim allData As New Hashtable
        Dim oneValue As DictionaryEntry, oneKeyInfo() As String

        Try
            Fs = New IO.FileStream(targetFile, IO.FileMode.Open)
            ' The binder must be set before Deserialize; any type outside its list aborts the
            ' whole read before a single value is written.
            binFormatter.Binder = New RegistryDataBinder()
            allData = CType(binFormatter.Deserialize(Fs), Hashtable)

            For Each oneValue In allData
                oneKeyInfo = Split(oneValue.Key, "*")
                ' Only this program's own values are taken: HKCU, under Software\ICanZoomit, and
                ' never the install path or version that exports leave out.
                If oneKeyInfo(0) <> "CU" OrElse Me.defaultKey.ContainsKey(oneValue.Key) OrElse
                    (oneKeyInfo(1) <> "Software\ICanZoomit" AndAlso Not oneKeyInfo(1).StartsWith("Software\ICanZoomit\")) Then Continue For
                If targetAccountID <> "" Then
                    ' Replace rewrites the root text wherever it occurs. Example: with
                    ' targetAccountID "abc", an entry at root\Sub is written to root\abc\Sub; an
                    ' empty ID writes back to the root path unchanged.
                    oneKeyInfo(1) = Replace(oneKeyInfo(1), "Software\ICanZoomit", "Software\ICanZoomit\" & targetAccountID)
                End If
                WriteRegKey(oneKeyInfo(0), oneKeyInfo(1), oneKeyInfo(2), oneValue.Value, False)
            Next
        Catch ex As Exception
            MtrMsg(ex.Message)
            Exit Sub
        Finally
            If Not Fs Is Nothing Then Fs.Close()
        End Try

        ' Reached only when every value was written, since each Catch exits first.
        _mainWin.GetUserSettiong()

    End Sub

    Private Class RegistryDataBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Matches on the full type name alone and ignores assemblyName. The list covers the table,
        ''' Object() arrays, and the kinds a registry read returns: String, String(), Byte(),
        ''' Integer and Long.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim allowedTypes() As Type = {GetType(Hashtable), GetType(Object()), GetType(String), GetType(String()), GetType(Byte()), GetType(Integer), GetType(Long)}
            For Each allowedType As Type In allowedTypes
                If allowedType.FullName = typeName Then Return allowedType
            Next
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in settings file: " & typeName)
        End Function
    End Class

End Class
