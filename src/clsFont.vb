''' <summary>
''' Font of new text (Module1.obj_Font), kept per account in the registry value "font".
''' </summary>
Public Class clsFont
    Public FontInfo As New System.Drawing.Font("Arial", 20)

    ' Setting the size keeps the family and style.
    Public Property FontSize As Single
        Get
            Return FontInfo.Size
        End Get
        Set(value As Single)
            FontInfo = New System.Drawing.Font(FontInfo.FontFamily, value, FontInfo.Style)
        End Set
    End Property

    Public Sub installFontLoad()
        FontInfo = New System.Drawing.FontConverter().ConvertFromInvariantString(ReadRegKeyDefault("CU", "Software\ICanZoomit", "font", "Arial, 20pt"))
    End Sub

    ''' <summary>
    ''' True when the user confirms a font; it is then kept and stored.
    ''' </summary>
    Public Function showFontDialogBox() As Boolean
        Using dlg As New System.Windows.Forms.FontDialog
            dlg.Font = FontInfo
            ' No underline/strikeout: Set_FontAttr reads only bold and italic.
            dlg.ShowEffects = False
            If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
            FontInfo = dlg.Font
        End Using
        WriteRegKey("CU", "Software\ICanZoomit", "font", New System.Drawing.FontConverter().ConvertToInvariantString(FontInfo))
        Return True
    End Function
End Class
