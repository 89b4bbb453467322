' Shows the on-disk size of the file at the bound path as readable text, or "Not Available" when
' no file exists there. ConvertBack returns Nothing, so the binding is one-way.
Imports System.Windows.Data, System.IO

Public Class FileNameToFileSizeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim fileName As String = CStr(value)

        If File.Exists(fileName) Then
            Return FormatBytes(New FileInfo(fileName).Length)
        End If

        Return "Not Available"
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

    Private Function FormatBytes(ByVal bytes As Single) As String
        Dim unit As Double = bytes
        Dim order As Integer = 0
        Dim types() As String = New String() {"B", "KB", "MB", "GB", "TB"}

        ' Each pass divides by 1024 and moves up one unit while at least one whole 1024 remains.
        ' 1536 bytes takes one pass, giving unit 1.5 and "1.50 KB"; 500 bytes takes none and gives
        ' "500.00 B".
        While CInt(Math.Truncate(bytes / 1024.0F)) > 0
            unit = (bytes / 1024.0)
            order += 1
            bytes /= 1024.0F
        End While

        Return String.Format("{0:0.00} {1}", unit, types(order))
    End Function
End Class
