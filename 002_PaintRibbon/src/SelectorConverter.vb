' Reports whether a selection exists, giving True for any SelectionBase and False for Nothing;
' ConvertBack returns Nothing.
Imports System.Windows.Data

Public Class SelectorConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A bound value that is not a SelectionBase makes CType throw instead of returning False.
        Dim selection As SelectionBase = CType(value, SelectionBase)
        Return Not selection Is Nothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
