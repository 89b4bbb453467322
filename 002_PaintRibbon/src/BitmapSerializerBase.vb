' Dispatches opening and saving by file extension. Common raster extensions go to abstract hooks
' that a subclass implements. Extensions ending in Setting.LayerFileExtension go to the
' ICustomSerializer given at construction, and anything else raises NotSupportedException. Opening
' uses one hook for every raster format, while saving picks a hook per format.
Imports SWM = System.Windows.Media
Imports SWMI = System.Windows.Media.Imaging

Public MustInherit Class BitmapSerializerBase : Implements IBitmapSerializer
#Region "Constants"

    Private Const BMP_EXT As String = ".bmp"
    Private Const JPG_EXT As String = ".jpg"
    Private Const JPEG_EXT As String = ".jpeg"
    Private Const PNG_EXT As String = ".png"
    Private Const GIF_EXT As String = ".gif"
    Private Const TIF_EXT As String = ".tif"
    Private Const TIFF_EXT As String = ".tiff"

#End Region

#Region "Ctor"

    ''' <summary>
    ''' Rejecting null here means the custom-format branches below never need to check the field.
    ''' </summary>
    Public Sub New(ByVal customSerializer As ICustomSerializer)
        If customSerializer Is Nothing Then
            Throw New ArgumentNullException("customSerializer", "Custom Serializer input cannot be null")
        End If

        mCustomSerializer = customSerializer
    End Sub

#End Region

#Region "Methods"

    Public Function Open(ByVal filePath As String) As Document Implements IBitmapSerializer.Open
        Dim fileName As String
        Dim extension As String

        fileName = IO.Path.GetFileName(filePath)
        ' Lower-casing makes the match case-insensitive, so "photo.PNG" is handled as ".png".
        extension = IO.Path.GetExtension(fileName).ToLower

        If extension = BMP_EXT Or _
           extension = JPG_EXT Or _
           extension = JPEG_EXT Or _
           extension = PNG_EXT Or _
           extension = GIF_EXT Or _
           extension = TIFF_EXT Or _
           extension = TIF_EXT Then

            Return OnOpen(filePath)
        ElseIf extension.EndsWith(Setting.LayerFileExtension) Then
            Return mCustomSerializer.Open(filePath)
        Else
            Throw New NotSupportedException(String.Format("File type {0} is not a valid image format type.", extension))
        End If
    End Function

    Public Sub Save(ByVal document As Document, ByVal filePath As String) Implements IBitmapSerializer.Save
        ' The layer check runs before the extension is examined, so even the custom format refuses
        ' an empty document.
        If document.Layers.Count = 0 Then
            Throw New Exception("Cannot save bitmap data with zero layer.")
        Else
            Dim fileName As String
            Dim extension As String

            fileName = IO.Path.GetFileName(filePath)
            extension = IO.Path.GetExtension(fileName).ToLower

            If extension = BMP_EXT Then
                OnSaveBmp(document, filePath)
            ElseIf (extension = JPG_EXT) Or (extension = JPEG_EXT) Then
                OnSaveJpg(document, filePath)
            ElseIf extension = PNG_EXT Then
                OnSavePng(document, filePath)
            ElseIf extension = GIF_EXT Then
                OnSaveGif(document, filePath)
            ElseIf (extension = TIFF_EXT) Or (extension = TIF_EXT) Then
                OnSaveTiff(document, filePath)
            ElseIf extension.EndsWith(Setting.LayerFileExtension) Then
                mCustomSerializer.Save(document, filePath)
            Else
                Throw New NotSupportedException(String.Format("File type {0} is not a valid image format type.", extension))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Subclasses supply the actual raster decoding and encoding, and any path reaching them
    ''' already carries one of the extensions listed above.
    ''' </summary>
    Protected MustOverride Function OnOpen(ByVal filePath As String) As Document
    Protected MustOverride Sub OnSaveBmp(ByVal document As Document, ByVal filePath As String)
    Protected MustOverride Sub OnSaveJpg(ByVal document As Document, ByVal filePath As String)
    Protected MustOverride Sub OnSavePng(ByVal document As Document, ByVal filePath As String)
    Protected MustOverride Sub OnSaveGif(ByVal document As Document, ByVal filePath As String)
    Protected MustOverride Sub OnSaveTiff(ByVal document As Document, ByVal filePath As String)

#End Region

#Region "Fields"
    Private mCustomSerializer As ICustomSerializer

#End Region
End Class
