Imports System.Windows.Media

''' <summary>
''' The board under inkCanvas1. Each board's ink is kept as data and swapped in and out of
''' inkCanvas1, as is the screen ink while the board shows.
''' </summary>
Public Class ctlBlackBoard

  ' Plain colour of each style letter A to O.
  Private Const _boardColor As String = "#1F3D2B,#000000,#FFFFFF,#1B2A49,#333333,#F5F0DC,#D9D9D9,#4A3222,#0F3B3B,#DCEBF7,#E2F0D9,#2E1F3D,#3D1F1F,#3B3D1F,#808080"
  Private _IsShow As Boolean = False
  Private _Selected As Integer = 1
  Private _Style() As String
  Private _Ink()() As DataParsing
  ' Screen ink kept aside while the board shows.
  Private _ScreenInk() As DataParsing

  ''' <summary>
  ''' With swapInk True the screen ink and the selected board's ink are swapped; with swapInk
  ''' False the board is only shown or hidden. The style picker and the page bar follow the board.
  ''' </summary>
  Public Property IsShow(swapInk As Boolean) As Boolean
    Get
      Return _IsShow
    End Get
    Set(value As Boolean)
      _IsShow = value
      If swapInk Then
        If value Then
          _ScreenInk = PageWorker.StrokeToData(_DrawForm.inkCanvas1.Strokes)
          LoadInk(_Ink(_Selected - 1))
        Else
          _Ink(_Selected - 1) = PageWorker.StrokeToData(_DrawForm.inkCanvas1.Strokes)
          LoadInk(_ScreenInk)
        End If
      End If
      Dim vis As Windows.Visibility = If(value, Windows.Visibility.Visible, Windows.Visibility.Hidden)
      Me.Visibility = vis
      _DrawForm.blackBoard_Style.Visibility = vis
      _DrawForm.blackBoard_Nukber.Visibility = vis
    End Set
  End Property

  ''' <summary>
  ''' New records of every board's style and ink, with the live ink when the board shows.
  ''' </summary>
  Public ReadOnly Property getBlackboardData As clsBlackboard_StructureData()
    Get
      If _IsShow Then _Ink(_Selected - 1) = PageWorker.StrokeToData(_DrawForm.inkCanvas1.Strokes)
      Dim result(_Style.Length - 1) As clsBlackboard_StructureData
      For i As Integer = 0 To _Style.Length - 1
        result(i) = New clsBlackboard_StructureData With {.blackboardStyle = _Style(i), .StrokeData = _Ink(i)}
      Next
      Return result
    End Get
  End Property

  ''' <summary>
  ''' Fields are copied, so the records passed in are not changed later. Boards beyond the current
  ''' count are dropped and missing ones stay empty.
  ''' </summary>
  Public WriteOnly Property setBlackboardData As clsBlackboard_StructureData()
    Set(value As clsBlackboard_StructureData())
      For i As Integer = 0 To Math.Min(value.Length, _Style.Length) - 1
        _Style(i) = value(i).blackboardStyle
        _Ink(i) = value(i).StrokeData
      Next
      ShowStyle()
    End Set
  End Property

  ''' <summary>
  ''' The current board, 1-based. Setting it stores the current ink and loads the chosen board.
  ''' </summary>
  Public Property SelectedBlackBoard As Integer
    Get
      Return _Selected
    End Get
    Set(value As Integer)
      _Ink(_Selected - 1) = PageWorker.StrokeToData(_DrawForm.inkCanvas1.Strokes)
      _Selected = value
      LoadInk(_Ink(value - 1))
      ShowStyle()
    End Set
  End Property

  ''' <summary>
  ''' Style letter of board index, 1-based.
  ''' </summary>
  Public WriteOnly Property blackBoard(index As Integer) As String
    Set(value As String)
      _Style(index - 1) = value
    End Set
  End Property

  Public WriteOnly Property CurrentBackgroundChange As String
    Set(value As String)
      board.Background = New BrushConverter().ConvertFromString(Split(_boardColor, ",")(Asc(value) - Asc("A")))
    End Set
  End Property

  ' No frame: the board fills the size frmCanvas has just set.
  Public Sub ChangeMarginAndSize()
    board.Width = Me.Width
    board.Height = Me.Height
  End Sub

  ''' <summary>
  ''' Builds the boards in style A, count from the setting blackboard\count, and selects board n.
  ''' </summary>
  Public Sub Init_BlackBoard(n As Integer)
    Dim count As Integer = ReadRegKeyDefaultInt("CU", "Software\ICanZoomit\blackboard", "count", 3)
    ReDim _Style(count - 1)
    ReDim _Ink(count - 1)
    For i As Integer = 0 To count - 1
      _Style(i) = "A"
    Next
    ' A kept number past a lowered count falls back to board 1.
    If n > count Then n = 1
    _Selected = n
    _DrawForm.blackBoard_Nukber.Init_Number(count)
    ShowStyle()
  End Sub

  Private Sub ShowStyle()
    CurrentBackgroundChange = _Style(_Selected - 1)
    _DrawForm.blackBoard_Style.IconSelected(_Style(_Selected - 1))
    _DrawForm.blackBoard_Nukber.SelectNumber(_Selected)
  End Sub

  Private Sub LoadInk(ink() As DataParsing)
    _DrawForm.inkCanvas1.Strokes.Clear()
    PageWorker.DataToStroke(ink, _DrawForm.inkCanvas1)
    ' The swap itself went onto the undo stack.
    _DrawForm.ReUndo_Clear()
  End Sub

End Class
