Imports System.Windows

''' <summary>
''' A selected area: a box at X, Y of Width by Height pixels, and a mask with one Integer per pixel
''' of the box, row by row. A pixel is selected when the alpha byte of its entry is 255.
''' </summary>
Public MustInherit Class SelectionBase
    Inherits FrameworkElement

    Private mMask As Integer()

    Public Property X As Double
    Public Property Y As Double

    ''' <summary>
    ''' Whether pixel (x, y) of the shape, drawn width by height, is selected.
    ''' </summary>
    Protected MustOverride Function IsSelected(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean

    Protected Shared Function IsSelected(ByVal maskValue As Integer) As Boolean
        Return ((maskValue >> 24) And &HFF) = 255
    End Function

    ''' <summary>
    ''' With no mask yet, or one too small for the box, the mask is built for the box itself.
    ''' </summary>
    Public Function GetSelectionMask() As Integer()
        If mMask Is Nothing OrElse mMask.Length < CInt(Width) * CInt(Height) Then SetSelectionMask(X, Y, Width, Height)
        Return mMask
    End Function

    Protected Sub SetSelectionMask(ByVal mask As Integer())
        mMask = mask
    End Sub

    ''' <summary>
    ''' Builds the mask of the shape drawn at x, y, width by height, and keeps the part that lies in
    ''' the box; box pixels outside the shape are not selected.
    ''' </summary>
    Public Sub SetSelectionMask(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
        Dim w As Integer = Me.Width, h As Integer = Me.Height
        Dim shapeWidth As Integer = width, shapeHeight As Integer = height
        Dim dx As Integer = CInt(Me.X) - CInt(x), dy As Integer = CInt(Me.Y) - CInt(y)
        Dim mask(Math.Max(w * h, 0) - 1) As Integer
        For row As Integer = 0 To h - 1
            For column As Integer = 0 To w - 1
                Dim sx As Integer = column + dx, sy As Integer = row + dy
                If sx >= 0 AndAlso sy >= 0 AndAlso sx < shapeWidth AndAlso sy < shapeHeight AndAlso IsSelected(sx, sy, shapeWidth, shapeHeight) Then
                    mask(row * w + column) = &HFF000000
                End If
            Next
        Next
        mMask = mask
    End Sub

    ''' <summary>
    ''' The box of the entries equal to color, as Int32Rect(minX, minY, maxX, maxY): Width and
    ''' Height hold the inclusive right and bottom. Int32Rect.Empty when none matches.
    ''' </summary>
    Public Shared Function FindMaskBounds(ByVal width As Integer, ByVal height As Integer, ByVal data As Integer(), ByVal color As Integer) As Int32Rect
        Dim minX As Integer = width, minY As Integer = height, maxX As Integer = -1, maxY As Integer = -1
        For y As Integer = 0 To height - 1
            For x As Integer = 0 To width - 1
                If data(y * width + x) = color Then
                    minX = Math.Min(minX, x)
                    minY = Math.Min(minY, y)
                    maxX = Math.Max(maxX, x)
                    maxY = Math.Max(maxY, y)
                End If
            Next
        Next
        If maxX < 0 Then Return Int32Rect.Empty
        Return New Int32Rect(minX, minY, maxX, maxY)
    End Function
End Class
