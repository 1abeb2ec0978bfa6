' Shared helpers and module-wide state for the WPF program. The public fields hold windows,
' settings and last-used data that other code reads and writes directly. The functions convert
' images between System.Drawing and WPF forms, build cursors, hash and Base64-encode text, and
' store settings in the registry. ReadRegKey, WriteRegKey and DeleteRegKey by default insert
' MyAccountID into the application's key path, so each account keeps its own settings, and the
' file dialogs remember their last folder through them. The Mtr helpers and MyDoEvents go through
' the WPF dispatcher, so worker threads can show message boxes and long loops can let the UI
' repaint.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32
Imports System.Drawing.Imaging

Module Module1

    Public Structure HighLight_Info
        Dim Radius As Double
        Dim BgAlpha As Double
    End Structure

    Public Structure Cursor_SetupInfo
        Dim color01 As Color
        Dim color02 As Color
        Dim color03 As Color
        Dim sizeRatio As Double
        Dim isShowDraw As Boolean
    End Structure

    Public Structure Font_Info
        Dim FontFamily As FontFamily
        Dim FontSize As Double
        Dim Foreground As System.Windows.Media.SolidColorBrush
        Dim FontStyle As FontStyle
        Dim FontWeight As FontWeight
    End Structure

    Public _mainWin As MainWindow
    ''' <summary>
    ''' Created on the first call to ShowToolBar when toolbar_IsUseable is True and reused
    ''' afterwards; ShowToolBar and HideToolBar only change its Visibility.
    ''' </summary>
    Public _toolBar As toolBar = Nothing
    Public _IsWin11Mode As Boolean = True
    Public _ZoomForm As frmZoom
    Public _DrawForm As frmCanvas
    Public _TimerForm As frmTimer
    Public IsTestMode As Boolean = False
    Public prgVer As String
    Public obj_Font As New clsFont
    Public isPenOnly As Boolean = False
    Public isTouchMove As Boolean = False
    Public isTouchZoom As Boolean = False
    Public touchGestureDistance As Double = 100
    Public penHeigthRatio As Double = 1
    Public penHeigthHighLighter As Boolean = True
    Public server_URL As String
    Public ScreenRectInfo() As Rect
    Public MainScreenRatio As Double
    Public HighLightInfo As HighLight_Info
    Public CursorSetupInfo As Cursor_SetupInfo
    Public toolbar_IsUseable As Boolean
    Public toolbar_IsHoverMode As Boolean
    Public PageWorker As New clsPageWorker
    Public LastWindowBgImage As System.Drawing.Bitmap = Nothing
    Public HotKey As HotkeyClass
    Public LastWindowStrokes() As DataParsing
    Public LastBlackBoardStrokes() As clsBlackboard_StructureData
    Public LastBlackBoardNo As Integer
    ''' <summary>
    ''' Inserted as a path segment by the registry helpers when IsUserAccount is True. It holds the
    ''' Base64 of "default" until reassigned, and changing it moves every per-account setting read
    ''' afterwards to another subkey.
    ''' </summary>
    Public MyAccountID As String = Base64Encode("default")
    Public IsNotLineCalibration As Boolean
    Public FncKeyTable As New Hashtable
    Public EscKey_IsExit As Boolean = False

    ''' <summary>
    ''' Pads on the left with zeros up to ulen characters, e.g. ("7", 3) gives "007"; a string
    ''' already ulen long or longer is returned unchanged, never truncated.
    ''' </summary>
    Public Function StrLen(ByVal str As String, ulen As Integer) As String
        Dim rtnStr = str
        If Len(str) < ulen Then rtnStr = str.PadLeft(ulen, "0"c)
        Return rtnStr
    End Function

    ''' <summary>
    ''' Round-trips through PNG so the result is a WPF image that does not depend on the GDI+
    ''' bitmap; the stream is disposed only after MemStreamToBitmapImage has decoded it.
    ''' </summary>
    Public Function BitmapToBitmpaImage(ByRef fBit As System.Drawing.Bitmap) As BitmapImage
        Dim bi3 As BitmapImage
        Using ms As New MemoryStream()
            fBit.Save(ms, ImageFormat.Png)
            bi3 = MemStreamToBitmapImage(ms)
        End Using
        Return bi3
    End Function

    Public Function MemStreamToBitmapImage(ByRef fMem As MemoryStream) As BitmapImage
        Dim bi3 As New BitmapImage
        bi3.BeginInit()
        ' OnLoad makes EndInit decode the whole image at once, so the result no longer needs the
        ' stream and the caller may dispose fMem right after.
        bi3.CacheOption = BitmapCacheOption.OnLoad
        bi3.StreamSource = New MemoryStream()
        ' WriteTo copies the whole buffer whatever fMem's Position is, so the caller need not
        ' rewind it. The copy is rewound, since the decoder reads from its current position.
        fMem.WriteTo(bi3.StreamSource)
        bi3.StreamSource.Position = 0
        bi3.EndInit()
        Return bi3
    End Function

    ''' <summary>
    ''' Inverts the colors of the bitmap in place and returns the same object, so the caller's
    ''' bitmap is changed too.
    ''' </summary>
    Public Function InvertBitmap(ByRef source As System.Drawing.Bitmap) As System.Drawing.Bitmap
        Dim g As System.Drawing.Graphics
        g = System.Drawing.Graphics.FromImage(source)
        ' Each color channel c becomes 1 - c (scale -1 on the diagonal, +1 in the translation row)
        ' while alpha passes through; e.g. a red channel of 200 becomes 255 - 200 = 55.
        Dim CM As ColorMatrix = New ColorMatrix(New Single()() _
        {New Single() {-1, 0, 0, 0, 0},
        New Single() {0, -1, 0, 0, 0},
        New Single() {0, 0, -1, 0, 0},
        New Single() {0, 0, 0, 1, 0},
        New Single() {1, 1, 1, 0, 1}})
        Dim IA As New ImageAttributes
        IA.SetColorMatrix(CM)
        g.DrawImage(source, New System.Drawing.Rectangle(0, 0, source.Width, source.Height), 0, 0, source.Width, source.Height, System.Drawing.GraphicsUnit.Pixel, IA)
        g.Dispose()
        Return source
    End Function

    ''' <summary>
    ''' fBitmapImage must be a BitmapSource such as a BitmapImage or RenderTargetBitmap; any other
    ''' ImageSource makes the cast throw InvalidCastException. The pixels pass through PNG encoding,
    ''' so alpha is kept.
    ''' </summary>
    Public Function ImageSourceToBitmap(ByVal fBitmapImage As ImageSource) As System.Drawing.Bitmap
        Using outStream As New MemoryStream
            Dim encoder As New PngBitmapEncoder()
            encoder.Frames.Add(BitmapFrame.Create(CType(fBitmapImage, System.Windows.Media.Imaging.BitmapSource)))
            encoder.Save(outStream)
            ' A bitmap read from a stream needs that stream for its whole life, so a copy is
            ' returned that does not.
            Using decoded As New System.Drawing.Bitmap(outStream)
                Return New System.Drawing.Bitmap(decoded)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Loads an image compiled into the application's assembly under its Images folder; fUri is the
    ''' file name or subpath relative to that folder.
    ''' </summary>
    Public Function getImageSource(fUri As String) As System.Windows.Media.ImageSource
        Dim bi3 As New BitmapImage
        bi3.BeginInit()
        bi3.UriSource = New Uri("pack://application:,,,/ICanZoomit;component/Images/" & fUri)
        bi3.EndInit()
        Return bi3
    End Function


    ''' <summary>
    ''' Returns the SHA-256 of the UTF-8 bytes of str as 64 uppercase hex characters, two per byte
    ''' via {0:X2}; the same text always gives the same result.
    ''' </summary>
    Public Function getSHA256Encrypt(str As String) As String
        Dim crypt As New SHA256Managed
        Dim crypto As Byte()
        Dim hash As New StringBuilder
        crypto = crypt.ComputeHash(Encoding.UTF8.GetBytes(str))
        For i As Integer = 0 To UBound(crypto)
            hash.Append(String.Format("{0:X2}", crypto(i)))
        Next
        Return hash.ToString()
    End Function

    ''' <summary>
    ''' Encodes the UTF-8 bytes of data; any failure, such as a Nothing argument, is rethrown as a
    ''' plain Exception whose message carries the original text.
    ''' </summary>
    Public Function Base64Encode(ByVal data As String) As String
        Try
            Return System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(data))

        Catch ex As System.Exception
            Throw New Exception("Error in Base64Encode: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inverse of Base64Encode. Text that is not valid Base64 makes FromBase64String throw, which
    ''' is rethrown with the prefix; bytes that are not valid UTF-8 do not throw but decode to
    ''' replacement characters.
    ''' </summary>
    Public Function Base64Decode(ByVal data As String) As String
        Try

            Dim encoder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding
            Dim utf8Decode As System.Text.Decoder = encoder.GetDecoder

            Dim todecode_byte As Byte() = System.Convert.FromBase64String(data)
            ' The char count is computed first so the array fits exactly; GetChars then fills it
            ' from index 0.
            Dim charCount As Integer = utf8Decode.GetCharCount(todecode_byte, 0, todecode_byte.Length)
            Dim decoded_char((charCount) - 1) As Char
            utf8Decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0)
            Dim result As String = New [String](decoded_char)
            Return result
        Catch ex As Exception
            Throw New Exception("Error in Base64Decode: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps a rendered image in an in-memory cursor file so WPF can use it as a cursor; the image
    ''' goes in as PNG data inside a single cursor entry, and w places the hot spot at (w/2, w/2).
    ''' </summary>
    Public Function MakeCursor(ByVal rtb As RenderTargetBitmap, ByVal w As Double) As System.Windows.Input.Cursor
        Using cms = New MemoryStream()
            Dim encoder As BitmapEncoder = New PngBitmapEncoder()
            encoder.Frames.Add(BitmapFrame.Create(rtb))
            encoder.Save(cms)

            Dim png As Byte() = cms.ToArray()
            Dim size As Integer = png.GetLength(0)

            Using cursorStream = New MemoryStream()
                ' The first three values form the 6-byte file header; the next 16 bytes are the
                ' one directory entry.
                cursorStream.Write(BitConverter.GetBytes(CType(0, Short)), 0, 2) '// 固定値 0:2
                cursorStream.Write(BitConverter.GetBytes(CType(2, Short)), 0, 2) ' // Cursor種類:2
                cursorStream.Write(BitConverter.GetBytes(CType(1, Short)), 0, 2) ' // Cursor枚数:1
                cursorStream.WriteByte(32) '// 幅 n/a:32 //バイト区切り
                cursorStream.WriteByte(32) '// 高さ n/a:32
                cursorStream.WriteByte(0) ' // 透過色数 n/a:0
                cursorStream.WriteByte(0) ' // 予約 n/a:0
                ' w/2 is rounded to a Short, e.g. w = 32 puts the hot spot at (16, 16); the same
                ' value serves both axes, so the image is taken as square.
                cursorStream.Write(BitConverter.GetBytes(CType((w / 2), Short)), 0, 2) '// ホットスポット（焦点）の位置：横
                cursorStream.Write(BitConverter.GetBytes(CType((w / 2), Short)), 0, 2) ' // ホットスポット（焦点）の位置：縦
                cursorStream.Write(BitConverter.GetBytes(size), 0, 4) '// データサイズ
                ' 22 is the 6-byte header plus the 16-byte entry, so the PNG bytes written next
                ' start right after the directory.
                cursorStream.Write(BitConverter.GetBytes(22), 0, 4) ' // データのオフセット
                cursorStream.Write(png, 0, size)
                ' Rewound so the Cursor constructor reads from the header; the constructor reads
                ' the stream while it is still open inside the Using blocks.
                cursorStream.Seek(0, SeekOrigin.Begin)
                Return New System.Windows.Input.Cursor(cursorStream)
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Returns the text after the last backslash. For "C:\a\b.png" InStrRev gives 5, fPoint = 10 -
    ''' 5 = 5, and Substring(5, 5) is "b.png". With no backslash InStrRev gives 0 and the whole
    ''' string comes back.
    ''' </summary>
    Public Function Get_fullPathTofileName(ByVal fPathFile As String) As String
        If fPathFile = "" Then Return ""
        Dim fPoint As Long
        Dim fName As String
        fPoint = fPathFile.Length - (InStrRev(fPathFile, "\"))
        fName = fPathFile.Substring((fPathFile.Length - fPoint), fPoint)
        Return fName
    End Function

    ''' <summary>
    ''' Returns everything up to and including the last backslash, e.g. "C:\a\b.png" gives "C:\a\";
    ''' a string with no backslash gives "".
    ''' </summary>
    Public Function Get_fullPathToPathName(ByVal fPathFile As String) As String
        Dim fPoint As Long
        Dim fName As String
        fPoint = InStrRev(fPathFile, "\")
        fName = fPathFile.Substring(0, fPoint)
        Return fName
    End Function

    ''' <summary>
    ''' Shows a save dialog starting in the folder last used for saveCode, if that folder still
    ''' exists, and returns the chosen full path, or "" when cancelled. Folders are stored per
    ''' account under the savePath key, so callers keep separate folders by passing different codes.
    ''' </summary>
    Public Function GetSaveFileName(targetFilter As String, saveCode As String, Optional DefaultFileName As String = "", Optional isOverwritePrompt As Boolean = True) As String
        Dim defaultPath As String = ReadRegKey("CU", "Software\ICanZoomit\savePath", saveCode)
        Dim fName As String = ""
        Dim saveDlg As New System.Windows.Forms.SaveFileDialog
        If defaultPath <> "" Then
            If FileIO.FileSystem.DirectoryExists(defaultPath) = True Then
                saveDlg.InitialDirectory = defaultPath
            End If
        End If
        saveDlg.Filter = targetFilter
        saveDlg.AddExtension = True
        saveDlg.CheckPathExists = True
        saveDlg.OverwritePrompt = isOverwritePrompt
        saveDlg.FileName = DefaultFileName
        If saveDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            fName = saveDlg.FileName
            ' Stored with a trailing backslash, as Get_fullPathToPathName returns it;
            ' DirectoryExists accepts that form on the next call.
            WriteRegKey("CU", "Software\ICanZoomit\savePath", saveCode, Get_fullPathToPathName(fName))
        End If
        saveDlg.Dispose()
        Return fName
    End Function

    ''' <summary>
    ''' Works like GetSaveFileName but keeps folders under a separate pathInfo key, so the open and
    ''' save folders for one saveCode are independent. A non-empty initPath replaces the stored
    ''' folder for this call only; the chosen file's folder is still stored afterwards.
    ''' </summary>
    Public Function GetOpenFileName(targetFilter As String, saveCode As String, Optional initPath As String = "") As String
        Dim defaultPath As String = ReadRegKey("CU", "Software\ICanZoomit\pathInfo", saveCode)
        Dim fName As String = ""
        Dim openDlg As New System.Windows.Forms.OpenFileDialog
        If initPath <> "" Then defaultPath = initPath
        If defaultPath <> "" Then
            If FileIO.FileSystem.DirectoryExists(defaultPath) = True Then
                openDlg.InitialDirectory = defaultPath
            End If
        End If
        openDlg.Filter = targetFilter
        openDlg.AddExtension = True
        openDlg.CheckPathExists = True
        ' CheckFileExists keeps the dialog open until an existing file is picked, so a returned
        ' name refers to a file that existed when OK was pressed.
        openDlg.CheckFileExists = True
        If openDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            fName = openDlg.FileName
            WriteRegKey("CU", "Software\ICanZoomit\pathInfo", saveCode, Get_fullPathToPathName(fName))
        End If
        openDlg.Dispose()
        Return fName
    End Function

    ''' <summary>
    ''' Returns True only when the download finished; any exception, from the delete or from the
    ''' download, gives False.
    ''' </summary>
    Public Function DownLoad_File(sourceURL As String, savePath As String) As Boolean
        Try
            Using myWebClient As New WebClient
                ' An existing file at savePath is deleted before the request, so after a failed
                ' download the earlier file is not restored.
                If Dir(savePath, FileAttribute.Archive) <> "" Then Kill(savePath)
                myWebClient.DownloadFile(sourceURL, savePath)
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Downloads the body as UTF-8 text. On failure the result is a backspace character (vbBack)
    ''' followed by the exception message, so callers can tell an error from page text by that first
    ''' character.
    ''' </summary>
    Public Function Get_Webpage_Source(fUrl As String) As String
        Dim mClient As New System.Net.WebClient
        Try
            mClient.Encoding = System.Text.Encoding.GetEncoding("utf-8") '請按照您本地的編碼運行代碼
            Dim strRtn = mClient.DownloadString(fUrl)
            mClient.Dispose()
            Return strRtn
        Catch ex As Exception
            mClient.Dispose()
            Return vbBack & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Hashes the file contents with SHA-256 and returns 64 uppercase hex digits, the same form
    ''' getSHA256Encrypt produces, once the dashes BitConverter.ToString puts between bytes are
    ''' removed. A file that cannot be opened or read gives "".
    ''' </summary>
    Public Function GetFileHash256(ByVal fName As String) As String
        Dim tHashText As String = ""
        Try
            Using fs As New System.IO.FileStream(fName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                tHashText = System.BitConverter.ToString(System.Security.Cryptography.SHA256.Create().ComputeHash(fs))
                tHashText = Replace(tHashText, "-", "")
                fs.Close()
            End Using
        Catch ex As Exception
        End Try
        Return tHashText
    End Function

    ''' <summary>
    ''' Looks up the expected hash for targetFile in a list fetched from the update server; returns
    ''' "" when the fetch fails or no line matches.
    ''' </summary>
    Public Function GetFileHashToServer(targetFile As String) As String
        Dim fileHashInfo As String
        Dim chk() As String
        Dim tmp() As String
        Try
            ' The query value is the current time to the second, so each call uses a different URL
            ' and a cached response to an earlier request is not reused.
            fileHashInfo = Get_Webpage_Source("https://updates.example/ICanNote/UpdateFileHash/filehash.asp?n=" & Format(Now(), "yyyyMMddHHmmss"))
            ' Each CRLF-separated line is expected to hold a name and a hash separated by a single
            ' tab; lines with any other number of fields are skipped. Names compare
            ' case-insensitively after trimming, and the first match wins.
            chk = Split(fileHashInfo, vbCrLf)
            For i As Integer = 0 To UBound(chk)
                tmp = Split(chk(i), vbTab)
                If tmp.Length = 2 Then
                    If LCase(Trim(tmp(0))) = LCase(targetFile) Then
                        Return Trim(tmp(1))
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Converts a WPF color to "#RRGGBB". ToHtml writes only red, green and blue for a color built
    ''' with FromArgb, so alpha is not kept and StringToMediaColor gives back an opaque color.
    ''' </summary>
    Public Function ColorToString(ByVal srcColor As Color) As String
        Return System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.FromArgb(srcColor.A, srcColor.R, srcColor.G, srcColor.B))
    End Function

    ''' <summary>
    ''' Accepts the forms ColorTranslator.FromHtml parses, such as "#RRGGBB" or a color name; text
    ''' it cannot parse makes it throw.
    ''' </summary>
    Public Function StringToColor(ByVal colorStr As String) As System.Drawing.Color
        Return System.Drawing.ColorTranslator.FromHtml(colorStr)
    End Function

    Public Function StringToMediaColor(ByVal colorStr As String) As Color
        Dim fClr As System.Drawing.Color = StringToColor(colorStr)
        Return Color.FromArgb(fClr.A, fClr.R, fClr.G, fClr.B)
    End Function

    ''' <summary>
    ''' Returns the direction from pos1 to pos2 in degrees, measured clockwise from straight up on
    ''' screen (y grows downward), in the range -180 to 180. x and y are first rounded to whole
    ''' numbers.
    ''' </summary>
    Public Function getAlgleFromPoint(ByVal pos1 As System.Windows.Point, ByVal pos2 As System.Windows.Point) As Double
        If pos1 = pos2 Then Return 0
        Dim x As Integer = pos2.X - pos1.X
        Dim y As Integer = pos2.Y - pos1.Y
        ' Worked cases: (10, -10) gives 45; (10, 10) gives 45, then 180 - 45 = 135; (-10, 10)
        ' gives 135 made negative, -135. With y = 0 the division yields infinity, and Atan gives
        ' 90 or -90.
        Dim fAngle As Double = Math.Atan(x / y)
        fAngle = fAngle * 180 / Math.PI
        If y > 0 Then
            fAngle = 180 - Math.Abs(fAngle)
        End If
        If x < 0 Then
            fAngle = -Math.Abs(fAngle)
        Else
            fAngle = Math.Abs(fAngle)
        End If
        ' NaN arises only when the rounded x and y are both 0, meaning the points differ by less
        ' than half a unit, since 0/0 is NaN.
        If Double.IsNaN(fAngle) Then
            fAngle = 0
        End If
        Return fAngle
    End Function

    ''' <summary>
    ''' Rotates pos2 about pos1 by Angle degrees. With y pointing down on screen, a positive angle
    ''' turns clockwise: pos1 (0,0), pos2 (10,0) and Angle 90 give about (0,10), directly below.
    ''' </summary>
    Public Function getPointFromAngle(ByVal pos1 As System.Windows.Point, ByVal pos2 As System.Windows.Point, ByVal Angle As Double) As Point
        ' pos2 is a ByVal structure, so shifting it relative to pos1 does not change the caller's
        ' point.
        pos2.X -= pos1.X
        pos2.Y -= pos1.Y

        Dim rd As Double = Angle * (Math.PI / 180.0#)

        Dim px As Double = Math.Cos(rd) * pos2.X - Math.Sin(rd) * pos2.Y
        Dim py As Double = Math.Sin(rd) * pos2.X + Math.Cos(rd) * pos2.Y

        px += pos1.X
        py += pos1.Y

        Return New Point(px, py)
    End Function

    ''' <summary>
    ''' Copies the shared obj_Font settings onto a WPF TextBox, with fColor as a new solid
    ''' foreground brush. The font size is used as WPF units as is, with no point-to-pixel
    ''' conversion.
    ''' </summary>
    Public Sub Set_FontAttr(txtObj As TextBox, fColor As Color)
        txtObj.FontFamily = New FontFamily(obj_Font.FontInfo.FontFamily.Name)
        txtObj.FontSize = obj_Font.FontInfo.Size
        txtObj.Foreground = New System.Windows.Media.SolidColorBrush(fColor)
        '斜體/粗體
        If obj_Font.FontInfo.Style = (System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Bold) Then
            txtObj.FontStyle = FontStyles.Italic
            txtObj.FontWeight = FontWeights.Bold
            Return
        End If
        If obj_Font.FontInfo.Style = System.Drawing.FontStyle.Italic Then txtObj.FontStyle = FontStyles.Italic Else txtObj.FontStyle = FontStyles.Normal
        If obj_Font.FontInfo.Style = System.Drawing.FontStyle.Bold Then txtObj.FontWeight = FontWeights.Bold Else txtObj.FontWeight = FontWeights.Normal
    End Sub

    ''' <summary>
    ''' Foreground must be a SolidColorBrush; any other brush type makes the assignment fail.
    ''' </summary>
    Public Function Get_FontAttr(txtObj As TextBox) As Font_Info
        Dim rtnObj As Font_Info
        rtnObj.FontFamily = txtObj.FontFamily
        rtnObj.FontSize = txtObj.FontSize
        rtnObj.Foreground = txtObj.Foreground
        rtnObj.FontStyle = txtObj.FontStyle
        rtnObj.FontWeight = txtObj.FontWeight
        Return rtnObj
    End Function

    ''' <summary>
    ''' Reverse of Set_FontAttr: builds a System.Drawing.Font from the TextBox's family, size and
    ''' italic/bold state and stores it in obj_Font.FontInfo. The foreground color is returned
    ''' separately, since the Font holds no color.
    ''' </summary>
    Public Function Set_FontAttr_Dlg(txtObj As TextBox) As Color
        Dim fontInfo As Font_Info = Get_FontAttr(txtObj)
        Dim fstyle As System.Drawing.FontStyle
        If fontInfo.FontStyle = FontStyles.Italic And fontInfo.FontWeight = FontWeights.Bold Then
            fstyle = System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Bold
        ElseIf fontInfo.FontStyle = FontStyles.Italic Then
            fstyle = System.Drawing.FontStyle.Italic
        ElseIf fontInfo.FontWeight = FontWeights.Bold Then
            fstyle = System.Drawing.FontStyle.Bold
        Else
            fstyle = System.Drawing.FontStyle.Regular
        End If
        Dim fFont As New System.Drawing.Font(fontInfo.FontFamily.ToString, CSng(fontInfo.FontSize), fstyle)
        obj_Font.FontInfo = fFont
        Return fontInfo.Foreground.Color
    End Function

    ''' <summary>
    ''' Adds or removes the current-user Run entry that starts the program at sign-in with the
    ''' WindowsAutoRun argument. IsUserAccount is False so the Run path is not rewritten to a
    ''' per-account subkey. An existing entry is left as is, even if it points to another folder.
    ''' </summary>
    Public Function SetStartUp(isAutoRun As Boolean) As Boolean
        Try
            If isAutoRun Then
                If ReadRegKey("CU", "SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "ICanZoomit", False) = "" Then
                    WriteRegKey("CU", "SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "ICanZoomit", """" & My.Application.Info.DirectoryPath & "\ICanZoomit.exe"" WindowsAutoRun", False)
                End If
            Else
                If ReadRegKey("CU", "SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "ICanZoomit", False) <> "" Then
                    DeleteRegKey("CU", "SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "ICanZoomit", False)
                End If
            End If
            Return True
        Catch ex As Exception
            Module1.MtrMsg(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates and shows the toolbar window on first use when toolbar_IsUseable is True, and
    ''' afterwards only toggles its Visibility. When disabled it is collapsed, not closed, so the
    ''' same instance is reused if it is enabled again.
    ''' </summary>
    Public Sub ShowToolBar()
        If toolbar_IsUseable = False Then
            If _toolBar IsNot Nothing Then _toolBar.Visibility = Visibility.Collapsed
        Else
            If _toolBar Is Nothing Then
                _toolBar = New toolBar
                _toolBar.Show()
            Else
                Try
                    _toolBar.Visibility = Visibility.Visible
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Public Sub HideToolBar()
        If _toolBar IsNot Nothing Then
            If _toolBar.Visibility = Visibility.Visible Then
                _toolBar.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds "shift,ctrl,alt,key" with -1 for a pressed modifier and 0 otherwise, the same
    ''' -1-for-True that GetRegValueBoolean reads. For example, left Ctrl held with key name "D5"
    ''' gives "0,-1,0,5". Only the left Shift, Ctrl and Alt keys are checked.
    ''' </summary>
    Public Function inputKeyToShotKey(keyStr As String) As String
        Dim r As String = ""
        Dim k As String = GetKeyboardChar(keyStr)
        Try
            If Input.Keyboard.IsKeyDown(Input.Key.LeftShift) Then
                r = "-1"
            Else
                r = "0"
            End If
            If Input.Keyboard.IsKeyDown(Input.Key.LeftCtrl) Then
                r += ",-1"
            Else
                r += ",0"
            End If
            If Input.Keyboard.IsKeyDown(Input.Key.LeftAlt) Then
                r += ",-1"
            Else
                r += ",0"
            End If
            r &= "," & k
            Return r
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Turns a WPF Key name into the character shown for it: "NumPad3" gives "3", "D7" gives "7",
    ''' and OEM and numpad operator names give their symbol. Any other name, such as "F5", is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetKeyboardChar(k As String) As String
        Dim rtnChar As String = k
        If UCase(Left(rtnChar, 6)) = "NUMPAD" Then
            rtnChar = Right(rtnChar, rtnChar.Length - 6)
        ElseIf rtnChar.Length = 2 And Left(rtnChar, 1) = "D" Then
            If IsNumeric(Right(rtnChar, 1)) Then
                rtnChar = Right(rtnChar, 1)
            End If
        Else
            Select Case UCase(rtnChar)
                Case "OEMTILDE" : rtnChar = "`"
                Case "OEMMINUS" : rtnChar = "-"
                Case "OEMPLUS" : rtnChar = "="
                Case "OEM3" : rtnChar = "`"
                Case "OEMOPENBRACKETS" : rtnChar = "["
                Case "OEM6" : rtnChar = "]"
                Case "OEMQUOTES", "OEM7" : rtnChar = "'"
                Case "OEM1" : rtnChar = ";"
                Case "OEMCOMMA" : rtnChar = ","
                Case "OEMPERIOD" : rtnChar = "."
                Case "OEMQUESTION" : rtnChar = "/"
                Case "OEM5" : rtnChar = "\"
                Case "DIVIDE" : rtnChar = "/"
                Case "MULTIPLY" : rtnChar = "*"
                Case "SUBTRACT" : rtnChar = "-"
                Case "ADD" : rtnChar = "+"
                Case "DECIMAL" : rtnChar = "."
            End Select
        End If
        Return rtnChar
    End Function

    ''' <summary>
    ''' Returns the horizontal device scale for the visual, e.g. 1.5 at 150% scaling. It returns 1
    ''' when the visual has no PresentationSource yet, since FromVisual then gives Nothing and the
    ''' access throws.
    ''' </summary>
    Public Function GetDisplayRatio(ByVal win As System.Windows.Media.Visual) As Double
        Try
            Return PresentationSource.FromVisual(win).CompositionTarget.TransformToDevice.M11
        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' The copy is a new element with no parent, so it can be added to another panel; only what
    ''' XamlWriter can serialize is carried over, so event handlers are not.
    ''' </summary>
    Public Function CloneElement(ByVal orig As UIElement) As UIElement
        ' Get the XAML of the orginal element
        Dim objectXaml As String = System.Windows.Markup.XamlWriter.Save(orig)

        ' parse the XAML to return a 'cloned' UIElement
        Return CType(System.Windows.Markup.XamlReader.Load(System.Xml.XmlReader.Create(New System.IO.StringReader(objectXaml), New System.Xml.XmlReaderSettings())), UIElement)
    End Function

    ''' <summary>
    ''' Shows the message on the UI thread at Background priority; Invoke is synchronous, so a
    ''' calling worker thread waits until the box is closed.
    ''' </summary>
    Public Sub MtrMsg(ByVal fmsg As String)
        Application.Current.Dispatcher.Invoke(
           System.Windows.Threading.DispatcherPriority.Background,
           New Action(Sub() MsgBox(fmsg)))
    End Sub

    ''' <summary>
    ''' The MsgBoxResult is cast by number: OK (1), Cancel (2), Yes (6) and No (7) have the same
    ''' values in MessageBoxResult, while Abort, Retry and Ignore have no named MessageBoxResult.
    ''' </summary>
    Public Function MtrConfirmMsg(ByVal fMsg As String, msgStyle As MsgBoxStyle) As MessageBoxResult
        Dim rtnVal As MessageBoxResult
        Application.Current.Dispatcher.Invoke(
           System.Windows.Threading.DispatcherPriority.Background,
           New Action(Sub() rtnVal = CType(MsgBox(fMsg, msgStyle), MessageBoxResult))
        )
        Return rtnVal
    End Function

    ''' <summary>
    ''' Runs InputBox on the UI thread and waits for it; a cancelled box returns "", the same as an
    ''' empty entry.
    ''' </summary>
    Public Function MtrInputBox(ByVal Prompt As String, Optional ByVal Title As String = "", Optional ByVal DefaultValue As String = "") As String
        Dim rtnVal As String = ""
        Application.Current.Dispatcher.Invoke(
           System.Windows.Threading.DispatcherPriority.Background,
           New Action(Sub() rtnVal = InputBox(Prompt, Title, DefaultValue))
        )
        Return rtnVal
    End Function

    ''' <summary>
    ''' Reads a value from LM, CU or CR and returns it as stored, such as a String, Integer or
    ''' Byte(). It returns "" when the value is missing, the hive code is unknown or any error
    ''' occurs.
    ''' </summary>
    Public Function ReadRegKey(ByVal HKEY As String, ByVal KeyString As String, ByVal KeyName As String, Optional ByVal IsUserAccount As Boolean = True) As Object
        Try
            ' For per-account paths, MyAccountID is appended as the next segment after the
            ' application's Software key. Replace is case-sensitive, so a path spelled
            ' "SOFTWARE\..." is not rewritten.
            If IsUserAccount Then
                KeyString = Replace(KeyString, "Software\ICanZoomit", "Software\ICanZoomit\" & MyAccountID)
            End If
            Dim RtnVal As Object
            Select Case HKEY
                Case "LM"
                    ' CreateSubKey opens the key or creates it when missing, so even a read leaves
                    ' the key path in place.
                    Using subKey As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyString)
                        RtnVal = subKey.GetValue(KeyName)
                    End Using
                Case "CU"
                    Using subKey As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyString)
                        RtnVal = subKey.GetValue(KeyName)
                    End Using
                Case "CR"
                    Using subKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(KeyString)
                        RtnVal = subKey.GetValue(KeyName)
                    End Using
                Case Else
                    RtnVal = ""
            End Select
            If RtnVal Is Nothing Then RtnVal = ""
            Return RtnVal
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes KeyValue with the registry type SetValue picks from its .NET type, creating the key
    ''' path when needed; returns False on any error, e.g. no write access to LM.
    ''' </summary>
    Public Function WriteRegKey(ByVal HKEY As String, ByVal KeyString As String, ByVal KeyName As String, ByVal KeyValue As Object, Optional ByVal IsUserAccount As Boolean = True) As Boolean
        Try
            If IsUserAccount Then KeyString = Replace(KeyString, "Software\ICanZoomit", "Software\ICanZoomit\" & MyAccountID)
            Select Case HKEY
                Case "LM"
                    Using subKey As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyString)
                        subKey.SetValue(KeyName, KeyValue)
                    End Using
                Case "CU"
                    Using subKey As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyString)
                        subKey.SetValue(KeyName, KeyValue)
                    End Using
                Case "CR"
                    Using subKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(KeyString)
                        subKey.SetValue(KeyName, KeyValue)
                    End Using
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes one value, not the key. Returns False when the key is missing, since OpenSubKey then
    ''' gives Nothing, or when the value does not exist.
    ''' </summary>
    Public Function DeleteRegKey(ByVal HKEY As String, ByVal KeyString As String, ByVal KeyName As String, Optional ByVal IsUserAccount As Boolean = True) As Boolean
        Try
            If IsUserAccount Then
                KeyString = Replace(KeyString, "Software\ICanZoomit", "Software\ICanZoomit\" & MyAccountID)
            End If
            Select Case HKEY
                Case "LM"
                    Using rst = Registry.LocalMachine.OpenSubKey(KeyString, True)
                        rst.DeleteValue(KeyName)
                    End Using
                Case "CU"
                    Using rst = Registry.CurrentUser.OpenSubKey(KeyString, True)
                        rst.DeleteValue(KeyName)
                    End Using
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored bytes of a binary value. It returns Nothing when the value is missing,
    ''' since ReadRegKey then gives "" as a String, or when the value does not cast to Byte(), such
    ''' as a DWORD.
    ''' </summary>
    Public Function ReadRegKeyBinary(ByVal HKEY As String, ByVal KeyString As String, ByVal KeyName As String) As Byte()
        Dim chkStr As Object
        chkStr = ReadRegKey(HKEY, KeyString, KeyName)
        Try
            If chkStr.GetType().Name = "String" Then
                Return Nothing
            Else
                Dim chkBin = CType(chkStr, Byte())
                Return chkBin
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The stored value is converted to String, so a DWORD of 5 returns "5"; an absent value or an
    ''' empty string returns defaultValue.
    ''' </summary>
    Public Function ReadRegKeyDefault(ByVal HKEY As String, ByVal KeyString As String, ByVal KeyName As String, defaultValue As String) As String
        Dim chkStr As String
        chkStr = ReadRegKey(HKEY, KeyString, KeyName)
        If chkStr = "" Then Return defaultValue
        Return chkStr
    End Function

    ''' <summary>
    ''' Returns the number as text despite the name. "12" gives "12", and "3.7" is numeric, so it
    ''' rounds to 4 and gives "4". An absent or non-numeric value gives defaultValue as text.
    ''' </summary>
    Public Function ReadRegKeyDefaultInt(ByVal HKEY As String, ByVal KeyString As String, ByVal KeyName As String, defaultValue As Integer) As String
        Dim chkStr As String
        chkStr = ReadRegKey(HKEY, KeyString, KeyName)
        If chkStr = "" Then Return defaultValue
        If IsNumeric(chkStr) = False Then Return defaultValue
        Return CType(chkStr, Integer)
    End Function

    ''' <summary>
    ''' Only a stored -1 counts as True, matching CInt(True) and the -1 used by inputKeyToShotKey;
    ''' 1, 0, missing and non-numeric values all give False.
    ''' </summary>
    Public Function GetRegValueBoolean(ByVal HKEY As String, ByVal KeyString As String, ByVal KeyName As String) As Boolean
        Dim chkStr As String
        chkStr = ReadRegKey(HKEY, KeyString, KeyName)
        If chkStr = "" Then Return False
        If IsNumeric(chkStr) = False Then Return False
        If CType(chkStr, Integer) = -1 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Animates the Attr property of the element named targetCtlName from sValue to eValue over
    ''' runSec seconds. Begin(ele) resolves the name in ele's name scope, so the target must be
    ''' registered there.
    ''' </summary>
    Sub MakeStoryBoard(targetCtlName As String, isIn As Boolean, sValue As Double, eValue As Double, runSec As Double, Attr As PropertyPath, ele As FrameworkElement)
        Dim myAnim As New System.Windows.Media.Animation.DoubleAnimation

        If isIn Then
            myAnim.From = sValue
            myAnim.To = eValue
            myAnim.Duration = New Duration(TimeSpan.FromSeconds(runSec))
            System.Windows.Media.Animation.Storyboard.SetTargetName(myAnim, targetCtlName)
            System.Windows.Media.Animation.Storyboard.SetTargetProperty(myAnim, Attr)
            Dim MyStoryboard As New System.Windows.Media.Animation.Storyboard
            MyStoryboard.Children.Add(myAnim)
            MyStoryboard.Begin(ele)
        End If
        If Not isIn Then
            myAnim.From = sValue
            myAnim.To = eValue
            myAnim.Duration = New Duration(TimeSpan.FromSeconds(runSec))
            System.Windows.Media.Animation.Storyboard.SetTargetName(myAnim, targetCtlName)
            System.Windows.Media.Animation.Storyboard.SetTargetProperty(myAnim, Attr)
            Dim MyStoryboard As New System.Windows.Media.Animation.Storyboard
            MyStoryboard.Children.Add(myAnim)
            MyStoryboard.Begin(ele)
        End If

    End Sub

    ''' <summary>
    ''' Lets the UI catch up during a long loop. Invoking an empty action at Background priority
    ''' returns only after the dispatcher has handled queued work of higher priority, such as input
    ''' and rendering. Without a WPF Application it falls back to the Windows Forms message pump,
    ''' and any error is ignored.
    ''' </summary>
    Public Sub MyDoEvents()
        Try
            If System.Windows.Application.Current IsNot Nothing Then
                System.Windows.Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(Sub()
                                                                                                                                         End Sub))
            Else
                System.Windows.Forms.Application.DoEvents()
            End If
        Catch ex As Exception
        End Try

    End Sub

End Module
