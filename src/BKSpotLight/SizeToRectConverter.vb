' Turns a width and height pair from a multi-binding into a Rect anchored at the origin, e.g. 800
' and 600 give Rect(0,0,800,600).
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace BKSpotLight
Public Class SizeToRectConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Both values must be boxed Doubles in this order. Any other type, such as UnsetValue,
        ' makes DirectCast throw.
        Dim width As Double = DirectCast(values(0), Double)
        Dim height As Double = DirectCast(values(1), Double)
        Return New Rect(0, 0, width, height)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' The conversion only works one way, so binding back throws.
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
