' Reads and writes a layered document as a flat binary stream: a header of signature, version,
' width, height and layer count, then one record per layer framed by SOL and EOL markers, and a
' closing EOF marker. Save stores each layer's displayed image as PNG with a length prefix. Open
' reads the same sequence back, checks sizes before allocating or decoding, and rebuilds each
' layer's pixel array. BinaryReader values carry no tags, so both methods must keep exactly the
' same field order and types.
Imports SWMI = System.Windows.Media.Imaging

Public Class BinaryCustomSerializer
    Implements ICustomSerializer
#Region "Ctor"

    Public Sub New()

    End Sub
#End Region

#Region "Methods"

    Public Function Open(ByVal filePath As String) As Document Implements ICustomSerializer.Open
        Dim fileStream As IO.FileStream
        Dim binaryReader As IO.BinaryReader
        Dim signature As String

        fileStream = IO.File.OpenRead(filePath)
        binaryReader = New IO.BinaryReader(fileStream)

        signature = binaryReader.ReadString

        Dim version As String = binaryReader.ReadString
        Dim width As Integer = binaryReader.ReadInt32
        Dim height As Integer = binaryReader.ReadInt32
        Dim layerCount As Integer = binaryReader.ReadInt32

        ' The product is computed as Long so the check cannot overflow itself: 50000 x 50000 x 4 =
        ' 10,000,000,000 exceeds Integer.MaxValue and is rejected, while 1000 x 800 x 4 =
        ' 3,200,000 passes.
        If width <= 0 OrElse height <= 0 OrElse CLng(width) * height * 4 > Integer.MaxValue Then
            Throw New IO.InvalidDataException("The file contains invalid image dimensions.")
        End If

        Dim document As New Document(width, height)

        ' Records are read while the next marker is SOL, so the EOF marker written after the last
        ' layer ends the loop; the stored layer count does not drive it.
        While binaryReader.ReadInt32 = SOL
            Dim name As String
            Dim visible As Boolean
            Dim imageLength As Integer
            Dim data() As Integer
            Dim imageStream As IO.MemoryStream
            Dim pngDecoder As SWMI.PngBitmapDecoder
            Dim layer As Layer
            Dim dataLength As Int32

            name = binaryReader.ReadString
            visible = binaryReader.ReadBoolean
            dataLength = binaryReader.ReadInt32

            ' The array length must lie between one and four Integers per pixel, so a 10 x 10
            ' document allows 100 to 400. Layer's constructor sizes Data at the upper bound.
            If dataLength < CLng(width) * height OrElse dataLength > CLng(width) * height * 4 Then
                Throw New IO.InvalidDataException("The file contains an invalid layer data length.")
            End If

            ReDim data(dataLength - 1)

            imageLength = binaryReader.ReadInt32

            ' Caps the PNG length at the bytes still left in the file, so ReadBytes is never asked
            ' for more than exists.
            If imageLength < 0 OrElse imageLength > binaryReader.BaseStream.Length - binaryReader.BaseStream.Position Then
                Throw New IO.InvalidDataException("The file contains an invalid layer image length.")
            End If

            imageStream = New IO.MemoryStream(binaryReader.ReadBytes(imageLength))

            imageStream.Seek(0, IO.SeekOrigin.Begin)

            pngDecoder = New SWMI.PngBitmapDecoder(imageStream, _
                                                   SWMI.BitmapCreateOptions.IgnoreImageCache, _
                                                   SWMI.BitmapCacheOption.Default)

            ' The copy below uses the document width for its stride, so a frame of any other size
            ' is refused.
            If pngDecoder.Frames(0).PixelWidth <> width OrElse pngDecoder.Frames(0).PixelHeight <> height Then
                Throw New IO.InvalidDataException("The layer image size does not match the document size.")
            End If

            ' Converts the frame to premultiplied BGRA at 4 bytes per pixel and copies it so each
            ' Integer holds one pixel, with width x 4 bytes per row.
            Call New SWMI.FormatConvertedBitmap(pngDecoder.Frames(0), System.Windows.Media.PixelFormats.Pbgra32, Nothing, 0).CopyPixels(data, width * 4, 0)

            imageStream.Close()

            layer = New Layer(width, height)
            layer.Name = name
            layer.Visible = visible
            ' Assigning Data leaves the layer's bitmap stale, and Invalidate copies the pixels
            ' across before the layer joins the document.
            layer.Data = data
            layer.Invalidate()
            document.AddLayer(layer)

            binaryReader.ReadInt32() ' should be equal to 65521 = EOL
        End While

        fileStream.Close()

        Return document
    End Function

    Public Sub Save(ByVal document As Document, ByVal filePath As String) Implements ICustomSerializer.Save
        Dim fileStream As IO.FileStream
        Dim binaryWriter As IO.BinaryWriter
        Dim width, height, layerCount As Integer
        Dim pngEncoder As SWMI.PngBitmapEncoder

        fileStream = IO.File.Create(filePath)

        binaryWriter = New IO.BinaryWriter(fileStream)

        width = document.Width
        height = document.Height
        layerCount = document.Layers.Count

        binaryWriter.Write(SIGNATURE)
        binaryWriter.Write(VERSION)
        binaryWriter.Write(width)
        binaryWriter.Write(height)
        binaryWriter.Write(layerCount)

        For Each layer As Layer In document.Layers
            binaryWriter.Write(SOL)
            binaryWriter.Write(layer.Name)
            binaryWriter.Write(layer.Visible)
            binaryWriter.Write(layer.Data.Length)

            Dim imageStream As New IO.MemoryStream

            pngEncoder = New SWMI.PngBitmapEncoder

            ' The encoded image is the layer's WriteableBitmap, which matches Data only as of that
            ' layer's last Invalidate.
            pngEncoder.Frames.Add(SWMI.BitmapFrame.Create(CType(layer.Image, SWMI.BitmapSource)))
            pngEncoder.Save(imageStream)

            ' The length goes first so Open can read exactly these PNG bytes.
            binaryWriter.Write(CInt(imageStream.Length))
            binaryWriter.Write(imageStream.ToArray)
            binaryWriter.Write(EOL)

            imageStream.Close()
        Next

        binaryWriter.Write(EOF)

        fileStream.Close()
    End Sub
#End Region

#Region "Fields"

    Private Const SIGNATURE As String = "PT"
    Private Const VERSION As String = "1.0"
    Private Const SOL As Integer = 65520
    Private Const EOL As Integer = 65521
    Private Const EOF As Integer = 65522

#End Region
End Class
