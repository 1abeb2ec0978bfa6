Imports System.Windows.Media

''' <summary>
''' What a toolbar press carries besides its sender: the kind ("color", "start", "monitorIndex")
''' and the swatch colour or the object (the 1-based monitor number).
''' </summary>
Public Class ToolbarButtonClickAttr
    Public ReadOnly AttrType As String
    Public ReadOnly AttrColor As Color
    Public ReadOnly AttrObject As Object

    Public Sub New(attrType As String, attrColor As Color)
        Me.AttrType = attrType
        Me.AttrColor = attrColor
    End Sub

    Public Sub New(attrType As String, attrObject As Object)
        Me.AttrType = attrType
        Me.AttrObject = attrObject
    End Sub
End Class
