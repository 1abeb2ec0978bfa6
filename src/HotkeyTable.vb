''' <summary>
''' Canvas hotkey table. Keys are HotkeyEncode strings "ctrl_shift_alt_KEY" (-1 pressed, 0 not).
''' A function's id is its built-in key string, the combination ShotKeyProcess tests.
''' </summary>
Module HotkeyTable
    ''' <summary>
    ''' Editable map from a pressed combination to a function id. InitHotkey binds each id to its
    ''' own key, and getHotkeyToFile may then replace the whole map with the saved one.
    ''' </summary>
    Public _HashArry As New Hashtable   ' key -> id, editable
    ''' <summary>
    ''' Fixed combinations that the saved table never replaces. GetPressKeysToShotkeys looks here
    ''' before it looks in _HashArry.
    ''' </summary>
    Public _DisAbleArry As New Hashtable   ' key -> id, fixed
    Public _HashTitle As New Hashtable   ' id -> "Title#Help" ("-" hides the row)
    ''' <summary>
    ''' Hashtable enumeration order is not defined, so these lists keep the rows in table order.
    ''' </summary>
    Public _HotkeyIndex As New List(Of String)
    Public _DisAbleIndex As New List(Of String)
    ' Marks a cleared row's key so it never matches a pressed key
    Public Const UnUsedKey As String = "UNUSED"

    ''' <summary>
    ''' Each entry is key#Title#Help. InitHotkey splits at the first # only, so the title keeps its
    ''' help text.
    ''' </summary>
    Private ReadOnly EditKeys() As String = {
        "0_0_0_P#Pen#Draw with the pen",
        "0_0_0_M#Marker#Draw with the highlighter",
        "0_0_0_S#Select#Select strokes",
        "0_0_0_T#Text#Type text",
        "0_0_0_D#Eraser#Erase strokes",
        "0_0_0_E#Clear#Erase all strokes",
        "0_0_0_F6#Check#Add check marks",
        "0_0_0_F7#Number#Add numbers",
        "0_0_0_H#Spotlight#Spotlight on/off",
        "0_0_0_W#White#Pen colour",
        "0_0_0_K#Black#Pen colour",
        "0_0_0_R#Red#Pen colour",
        "0_0_0_G#Green#Pen colour",
        "0_0_0_B#Blue#Pen colour",
        "0_0_0_O#Orange#Pen colour",
        "0_0_0_Y#Yellow#Pen colour",
        "0_0_0_L#Lime#Pen colour",
        "0_-1_0_K#Blackboard#Blackboard on/off",
        "-1_-1_0_R#Recent drawing#Restore the last drawing",
        "-1_-1_0_C#Area copy#Copy an area to the clipboard"}

    ''' <summary>
    ''' The last three rows have an empty key part, so they stand for Ctrl, Shift or Ctrl+Shift held
    ''' with no other key. Their title starts with "-".
    ''' </summary>
    Private ReadOnly FixedKeys() As String = {
        "-1_0_0_Z#Undo#",
        "-1_0_0_Y#Redo#",
        "-1_0_0_C#Copy#Selected strokes or the screen",
        "-1_0_0_V#Paste#",
        "-1_0_0_S#Save#Save the screen",
        "0_0_0_SPACE#Centre mouse#",
        "0_0_0_DELETE#Delete#Delete selected strokes",
        "0_0_0_ESCAPE#Esc#Exit or step back",
        "0_0_0_TAB#Circle#Hold and drag",
        "-1_0_0_#-#",
        "0_-1_0_#-#",
        "-1_-1_0_#-#"}

    Public Function HotkeyEncode(isCtrl As Boolean, isShift As Boolean, isAlt As Boolean, shotKey As String) As String
        ' CInt(True) is -1 in VB, so HotkeyEncode(True, False, False, "Z") gives "-1_0_0_Z", the
        ' Undo row of FixedKeys.
        Return CInt(isCtrl) & "_" & CInt(isShift) & "_" & CInt(isAlt) & "_" & shotKey
    End Function

    Public Function getHotkey(key As String, ByRef isCtrl As Boolean, ByRef isShift As Boolean, ByRef isAlt As Boolean, ByRef shotKey As String, ByRef functionId As String) As Boolean
        ' A Hashtable lookup of a missing key gives Nothing, so functionId is Nothing for an
        ' unbound key. The result only tells whether key could be split.
        functionId = _HashArry(key)
        Return DecodeKey(key, isCtrl, isShift, isAlt, shotKey)
    End Function

    Public Function getDisableHotkey(key As String, ByRef isCtrl As Boolean, ByRef isShift As Boolean, ByRef isAlt As Boolean, ByRef shotKey As String, ByRef functionId As String) As Boolean
        functionId = _DisAbleArry(key)
        Return DecodeKey(key, isCtrl, isShift, isAlt, shotKey)
    End Function

    Private Function DecodeKey(key As String, ByRef isCtrl As Boolean, ByRef isShift As Boolean, ByRef isAlt As Boolean, ByRef shotKey As String) As Boolean
        ' The limit of 4 leaves any further underscores inside the key part. "-1_0_0_" splits into
        ' "-1", "0", "0" and "", so shotKey comes back empty.
        Dim a() As String = Split(key, "_", 4)
        If a.Length < 4 Then Return False
        ' Any part other than "0" counts as held, which matches the -1 that HotkeyEncode writes.
        isCtrl = a(0) <> "0" : isShift = a(1) <> "0" : isAlt = a(2) <> "0" : shotKey = a(3)
        Return True
    End Function

    ''' <summary>
    ''' Loads the saved table (registry value canvasShotkey) over the defaults; isInit resets to
    ''' the defaults first. Returns "" or the error text.
    ''' </summary>
    Public Function getHotkeyToFile(isInit As Boolean) As String
        If isInit Then InitHotkey()
        Dim b() As Byte = ReadRegKeyBinary("CU", "Software\ICanZoomit", "canvasShotkey")
        ' With no saved value, the table as it now stands is kept and no error is reported. That
        ' is the defaults when isInit is True.
        If b Is Nothing Then Return ""
        Try
            Using ms As New IO.MemoryStream(b)
                ' The saved map replaces _HashArry whole, while the fixed map, titles and index
                ' lists keep what InitHotkey built. If Deserialize throws, the assignment never
                ' happens and _HashArry stays as it was.
                _HashArry = CType(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(ms), Hashtable)
            End Using
            Return ""
        Catch ex As Exception
            Return Localization.res.m168 & vbCrLf & vbCrLf & ex.Message
        End Try
    End Function

    Public Sub InitHotkey()
        _HashArry.Clear() : _DisAbleArry.Clear() : _HashTitle.Clear() : _HotkeyIndex.Clear() : _DisAbleIndex.Clear()
        For Each s As String In EditKeys
            Dim a() As String = Split(s, "#", 2)
            ' "0_0_0_P#Pen#Draw with the pen" gives key "0_0_0_P" and title "Pen#Draw with the
            ' pen". A repeated key would overwrite its hashtable entries but appear twice in the
            ' index list.
            _HashArry(a(0)) = a(0) : _HotkeyIndex.Add(a(0)) : _HashTitle(a(0)) = a(1)
        Next
        For Each s As String In FixedKeys
            Dim a() As String = Split(s, "#", 2)
            _DisAbleArry(a(0)) = a(0) : _DisAbleIndex.Add(a(0)) : _HashTitle(a(0)) = a(1)
        Next
    End Sub
End Module
