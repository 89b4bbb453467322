''' <summary>
''' Allows direct access to the pixels contained in a layer.
''' Subsystems (e.g. the Transformer) work with image data by
''' operating on IPixelSources.
''' </summary>
''' <remarks>
''' The data for every PixelSource must be in backward-ARGB (BBGGRRAA) format.
''' </remarks>
Public Interface IPixelSource

    ReadOnly Property Image As System.Windows.Media.ImageSource

    ReadOnly Property Width As Integer
    ReadOnly Property Height As Integer

    ''' <summary>
    ''' Represents the memory layout of a pixel. Currently this system
    ''' has an assumed bytes-per-pixel value of 4 (for 32bpp).
    ''' </summary>
    ReadOnly Property BytesPerPixel As Integer

    ReadOnly Property Format As System.Windows.Media.PixelFormat
    ''' <summary>
    ''' Stride is in bytes; for 32bpp it is at least Width * 4, e.g. 400 for a layer 100 pixels
    ''' wide.
    ''' </summary>
    ReadOnly Property Stride As Integer

    ''' <summary>
    ''' One Integer holds one whole 32bpp pixel, so pixel (x, y) sits at index y * Width + x
    ''' whenever Stride is Width * 4.
    ''' </summary>
    Property Data() As Integer()

    ''' <summary>
    ''' Tells WPF to re-render the last frame.
    ''' </summary>
    Sub Invalidate()

    ''' <summary>
    ''' Tells WPF to re-render part of the last frame.
    ''' </summary>
    Sub Invalidate(x As Integer, y As Integer, width As Integer, height As Integer)

End Interface
