' Turns a WPF Color into a new SolidColorBrush for one-way binding. It returns Nothing when the
' value is not a Color or the requested target type is not Brush.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

<ValueConversion(GetType(Color), GetType(Brush))> _
Public Class ColorToBrushConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The check is exact Type identity, so a binding whose target type is SolidColorBrush or
        ' Object also gets Nothing.
        If targetType IsNot GetType(Brush) Then Return Nothing
        If Not TypeOf value Is Color Then Return Nothing
        Return New SolidColorBrush(CType(value, Color))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
