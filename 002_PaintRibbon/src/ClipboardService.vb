Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' Image and text on the WPF clipboard.
''' </summary>
Public Class ClipboardService

    ''' <summary>
    ''' Every member forwards to System.Windows.Clipboard, which must be used from an STA thread
    ''' such as the WPF UI thread.
    ''' </summary>
    Public Shared Function ContainsImage() As Boolean
        Return Clipboard.ContainsImage()
    End Function

    Public Shared Function ContainsText() As Boolean
        Return Clipboard.ContainsText()
    End Function

    ''' <summary>
    ''' Returns Nothing when the clipboard holds no image, so callers check ContainsImage first.
    ''' </summary>
    Public Shared Function GetImage() As BitmapSource
        Return Clipboard.GetImage()
    End Function

    Public Shared Function GetText() As String
        Return Clipboard.GetText()
    End Function

    Public Shared Sub SetImage(ByVal image As BitmapSource)
        Clipboard.SetImage(image)
    End Sub

End Class
