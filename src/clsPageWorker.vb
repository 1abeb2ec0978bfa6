' Converts an InkCanvas stroke collection to an array of DataParsing records and back.
' StrokeToData picks an ObjectType code from each stroke's runtime class name (0, 1, 2, 4, 101,
' 102, or 999 for any other class) and copies what that class needs. DataToStroke switches on the
' same codes to rebuild strokes, so both methods must keep one code table.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input

Public Class clsPageWorker
	''' <summary>
	''' Returns Nothing rather than an empty array for an empty collection; otherwise the array has
	''' one record per stroke, in the same order.
	''' </summary>
	Public Function StrokeToData(ByVal sourceStrokes As StrokeCollection) As DataParsing()
		If sourceStrokes.Count = 0 Then
			Return Nothing
		End If
		Dim result(sourceStrokes.Count - 1) As DataParsing
		For i As Integer = 0 To sourceStrokes.Count - 1
			result(i) = New DataParsing()
			' Matching uses the class name without its namespace, so any stroke class not named
			' here, including a subclass of a listed one, becomes a 999 record.
			Dim strokeTypeName As String = sourceStrokes(i).GetType().Name
			Select Case strokeTypeName
				Case "Stroke_Ellipse"
					result(i).ObjectType = 1
				Case "Stroke_Line"
					result(i).ObjectType = 2
				Case "Stroke_Tetragon"
					result(i).ObjectType = 4
				Case "textStroke"
					result(i).ObjectType = 0
					' FontFamily is kept as its string form, which DataToStroke passes back to the
					' textStroke constructor.
					Dim textStr As textStroke = sourceStrokes(i)
					Dim Txt_Info As Font_Info = textStr.GetTextBoxAttr()
					result(i).Text = textStr.Text
					result(i).FontSize = Txt_Info.FontSize
					result(i).Foreground = Txt_Info.Foreground
					result(i).FontStyle = Txt_Info.FontStyle
					result(i).FontWeight = Txt_Info.FontWeight
					result(i).FontFamily = Txt_Info.FontFamily.ToString()
				Case "Stroke_Check"
					result(i).ObjectType = 101
					result(i).IndexX2 = CType(sourceStrokes(i), Stroke_Check).X2Index
					result(i).IndexY2 = CType(sourceStrokes(i), Stroke_Check).Y2Index
				Case "Stroke_Number"
					result(i).ObjectType = 102
					result(i).Text = CType(sourceStrokes(i), Stroke_Number).NumText
					result(i).Foreground = CType(sourceStrokes(i), Stroke_Number).TextColor
				Case Else
					result(i).ObjectType = 999
					result(i).Stroke = sourceStrokes(i).Clone()
			End Select

			' For codes 0 to 102 the points and drawing attributes are cloned, so the record does
			' not share them with the live stroke.
			If result(i).ObjectType < 999 Then
				result(i).PropertyDataId = getPropertyStroke(sourceStrokes(i))
				result(i).stylusPoint = sourceStrokes(i).StylusPoints.Clone()
				result(i).Attributes = sourceStrokes(i).DrawingAttributes.Clone()
			End If
		Next
		Return result

	End Function
	''' <summary>
	''' Returns Nothing for Nothing input without touching the canvas; otherwise it rebuilds each
	''' record in order and also adds the new strokes to targetInkcanvas.
	''' </summary>
	Public Function DataToStroke(ByVal strokeData() As DataParsing, ByVal targetInkcanvas As InkCanvas) As StrokeCollection
		If strokeData Is Nothing Then
			Return Nothing
		End If
		Dim Result As New StrokeCollection()
		For i As Integer = 0 To strokeData.Length - 1
			Select Case strokeData(i).ObjectType
				Case 1
					Dim ellipseStrk As New Stroke_Ellipse(strokeData(i).stylusPoint, strokeData(i).Attributes)
					' Codes 1, 2 and 4 get two property entries under fresh Guids, the type code
					' and then the saved PropertyDataId, which gives getPropertyStroke its two ids
					' when the stroke is saved again.
					Dim objectIdKey As Guid = Guid.NewGuid()
					ellipseStrk.AddPropertyData(objectIdKey, 1)
					objectIdKey = Guid.NewGuid()
					ellipseStrk.AddPropertyData(objectIdKey, strokeData(i).PropertyDataId)
					Result.Add(ellipseStrk)
				Case 2
					Dim lineStrk As New Stroke_Line(strokeData(i).stylusPoint, strokeData(i).Attributes)
					Dim objectIdKey As Guid = Guid.NewGuid()
					lineStrk.AddPropertyData(objectIdKey, 2)
					objectIdKey = Guid.NewGuid()
					lineStrk.AddPropertyData(objectIdKey, strokeData(i).PropertyDataId)
					Result.Add(lineStrk)
				Case 4
					Dim Strk_tetragon As New Stroke_Tetragon(strokeData(i).stylusPoint, strokeData(i).Attributes)
					Dim objectIdKey As Guid = Guid.NewGuid()
					Strk_tetragon.AddPropertyData(objectIdKey, 4)
					objectIdKey = Guid.NewGuid()
					Strk_tetragon.AddPropertyData(objectIdKey, strokeData(i).PropertyDataId)
					Result.Add(Strk_tetragon)
				Case 0
					' The text box size comes from the saved attributes: for example, Width 120
					' and Height 40 give a Rect at 0,0 sized 120 by 40. Foreground must be set for
					' text records, since its Color is read.
					Dim TextBoxSize As New Rect(New Size(strokeData(i).Attributes.Width, strokeData(i).Attributes.Height))
					Dim txtStroke As New textStroke(strokeData(i).stylusPoint, strokeData(i).Text, strokeData(i).FontFamily, strokeData(i).FontSize, strokeData(i).Foreground.Color _
																					, strokeData(i).FontStyle, strokeData(i).FontWeight, TextBoxSize)
					Result.Add(txtStroke)
				Case 101
					Dim strkChkTick As New Stroke_Check(strokeData(i).stylusPoint, strokeData(i).Attributes, strokeData(i).IndexX2, strokeData(i).IndexY2)
					Result.Add(strkChkTick)
				Case 102
					Dim strkNum As New Stroke_Number(strokeData(i).stylusPoint, strokeData(i).Attributes, strokeData(i).Text, strokeData(i).Foreground)
					Result.Add(strkNum)
				Case 999
					Dim outStr As Stroke = strokeData(i).Stroke.Clone()
					Result.Add(outStr)
			End Select
		Next

		' A record whose code is not listed above is skipped without error; the rest are added
		' together, beside any strokes already on the canvas.
		targetInkcanvas.Strokes.Add(Result)

		Return Result
	End Function
	''' <summary>
	''' Returns the second property value as a String only when the stroke has exactly two property
	''' ids; with none, one or three it returns an empty string.
	''' </summary>
	Private Function getPropertyStroke(ByVal sourceStroke As Stroke) As String
		If sourceStroke.GetPropertyDataIds().Count = 2 Then
			Dim propertyKey As Guid() = sourceStroke.GetPropertyDataIds()
			Return CType(sourceStroke.GetPropertyData(propertyKey(1)), String)
		End If
		Return ""
	End Function


End Class
Public Class clsBlackboard_StructureData
	Public blackboardStyle As String
	Public StrokeData() As DataParsing
End Class
''' <summary>
''' Holds one record per stroke; Stroke is filled only for code 999, and IndexX2 and IndexY2 only
''' for code 101.
''' </summary>
Public Class DataParsing


	Public Property ObjectType() As Integer
	Public Property [Stroke]() As Stroke
	Public Property stylusPoint() As StylusPointCollection
	Public Property Attributes() As DrawingAttributes
	Public Property PropertyDataId() As String
	Public Property Text() As String
	Public Property FontFamily() As String
	Public Property FontSize() As Double
	Public Property Foreground() As System.Windows.Media.SolidColorBrush
	Public Property FontStyle() As System.Windows.FontStyle
	Public Property FontWeight() As System.Windows.FontWeight
	Public Property IndexX2() As Integer
	Public Property IndexY2() As Integer
End Class
