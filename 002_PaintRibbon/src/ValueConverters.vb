' Converts UIModel's Boolean text flags into WPF formatting values for TextEditor's bindings: bold
' becomes a FontWeight, italic a FontStyle and underline a TextDecorationCollection. ConvertBack
' returns Nothing in each, so they only work from model to control.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows

Public Class BoldConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The implicit conversion turns Nothing into False, which gives normal weight.
        Dim isBold As Boolean = value
        Return IIf(isBold, FontWeights.Bold, FontWeights.Normal)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
Public Class ItalicConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' As in BoldConverter, Nothing converts to False, which gives the normal style.
        Dim isItalic As Boolean = value
        Return IIf(isItalic, FontStyles.Italic, FontStyles.Normal)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
Public Class UnderlineConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim isUnderline As Boolean = value
        ' A new collection is returned on each call; an empty one means no decoration.
        Dim decoration As New TextDecorationCollection
        If isUnderline Then
            decoration.Add(TextDecorations.Underline)
        End If

        Return decoration
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
