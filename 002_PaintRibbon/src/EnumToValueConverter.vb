' Binds a Boolean to whether an enum property equals the member named in the converter parameter,
' and writes that member back when the Boolean is true.
Imports System.Windows.Data

Public Class EnumToValueConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim enumValue As String = value.ToString
        Dim targetValue As String = parameter.ToString

        ' The comparison is by name and ignores case, so a parameter "abc" matches a member named
        ' ABC.
        Return enumValue.Equals(targetValue, StringComparison.InvariantCultureIgnoreCase)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim useValue As Boolean = CBool(value)
        Dim targetValue As String = parameter.ToString

        If useValue Then
            ' Enum.Parse with this overload is case-sensitive, so the parameter must spell the
            ' member exactly for the write-back to work, even though Convert ignores case.
            Return [Enum].Parse(targetType, targetValue)
        End If

        Return Nothing
    End Function
End Class
