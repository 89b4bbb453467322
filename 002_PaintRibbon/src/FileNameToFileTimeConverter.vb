' Shows the last write time of the file at the bound path, or the text "Not Available" when
' File.Exists is false, which includes a Nothing path.
Imports System.Windows.Data, System.IO

Public Class FileNameToFileTimeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim fileName As String = CStr(value)

        If File.Exists(fileName) Then
            Dim fi As New FileInfo(fileName)
            ' This returns a DateTime rather than a string, so the binding target's formatting
            ' decides how it is displayed.
            Return fi.LastWriteTime
        End If

        Return "Not Available"
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
