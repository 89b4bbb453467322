' Builds the window caption from the bound document, using the same format as Document.Title.
Imports System.Windows.Data

Public Class WindowTitleConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' With no document open, the caption is just the application name.
        If value Is Nothing Then
            Return "PaintRibbon"
        End If

        Dim doc As Document = CType(value, Document)
        Dim appendChar As String = If(doc.IsSaved, String.Empty, "*")
        ' FileName "cat.png" with IsSaved False gives "cat - PaintRibbon*"; a saved document drops
        ' the asterisk.
        Return String.Format("{0} - PaintRibbon{1}", IO.Path.GetFileNameWithoutExtension(doc.FileName), appendChar)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
