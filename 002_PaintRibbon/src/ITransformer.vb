''' <summary>
''' Defines operations to modify image data.
''' </summary>
Public Interface ITransformer

    ''' <summary>
    ''' Rotate, Flip, Resize and Crop each take a Document and return a Document.
    ''' </summary>
    Function Rotate(originalDocument As Document, angle As Double) As Document

    Function Flip(originalDocument As Document, orientation As FlipOrientation) As Document
    Function Resize(originalDocument As Document, width As Integer, height As Integer, stretchMode As System.Windows.Media.Stretch) As Document
    Function Crop(originalDocument As Document, rect As System.Windows.Int32Rect) As Document
    ''' <summary>
    ''' Returns nothing, so grayscale output has to land in the given layer's own pixels.
    ''' </summary>
    Sub ApplyGrayscale(layer As IPixelSource)

End Interface
