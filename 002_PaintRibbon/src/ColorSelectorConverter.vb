' Turns a pair of mutually exclusive selection flags from a multi-binding into a 0 or 1 index, and
' splits an index back into the two flags.
Imports System.Windows.Data

Public Class ColorSelectorConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal value() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Only the first flag is read and the second is taken to be its opposite, so False in the
        ' first position always gives index 1.
        Dim is1stSelected As Boolean = CBool(value(0))

        If is1stSelected Then
            Return 0
        End If

        Return 1
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Dim index As Integer = CType(value, Integer)

        ' Any index other than 0, such as 2 or -1, comes back with the second flag set.
        If index = 0 Then
            Return New Object() {True, False}
        End If

        Return New Object() {False, True}
    End Function
End Class
