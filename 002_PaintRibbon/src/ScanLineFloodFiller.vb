' Fills a connected old-colour region recursively, one vertical run at a time. FloodFill paints
' the seed column downward from the seed and upward from the row above it, and records where the
' run stopped. It then walks that run four times, left neighbours downward and upward, then right
' neighbours the same way. It recurses into each neighbour that still has the old colour. Painted
' pixels stop matching the old colour, and that alone prevents double filling. Recursion depth
' grows with the region. The overload with another layer mirrors each write into that layer's
' Data.
#Region "Imports"
#End Region

Public Class ScanLineFloodFiller
    Inherits FloodFillerBase
#Region "Methods"
    Public Overrides Sub FloodFill(ByVal x As Integer, ByVal y As Integer)
        ' Quick check for no work:
        If CheckColor(mOldColor, mFillColor) Then
            Return
        End If


        ' A seed that does not match the old colour leaves everything untouched.
        If CheckColor(mBitmapData(y * mBitmapWidth + x), mOldColor) Then
            Dim currentY As Integer
            currentY = y

            ' The downward pass includes the seed, and runEnd becomes the first row past the run,
            ' or the height. Example: with the old colour at rows 2 to 6 and seed 4, rows 4, 5 and
            ' 6 are painted and runEnd is 7.
            While ((currentY < mBitmapHeight) AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mOldColor))
                mBitmapData(currentY * mBitmapWidth + x) = mFillColor
                currentY += 1
            End While
            Dim runEnd As Integer = currentY

            currentY = y - 1

            ' The upward pass starts at the row above the seed. runStart becomes the last row
            ' before the run: 1 in the example above, or -1 at the top edge.
            While (currentY >= 0 AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mOldColor))
                mBitmapData(currentY * mBitmapWidth + x) = mFillColor
                currentY -= 1
            End While
            Dim runStart As Integer = currentY

            ' These four passes walk the painted run, and no further, and branch sideways. A pixel
            ' painted by an earlier branch no longer matches the old colour, so it is not entered
            ' twice.
            currentY = y
            While ((currentY < runEnd) AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor))
                If (x > 0) Then
                    If CheckColor(mBitmapData(currentY * mBitmapWidth + (x - 1)), mOldColor) Then
                        FloodFill(x - 1, currentY)
                    End If
                End If
                currentY += 1
            End While

            currentY = (y - 1)
            ' This pass walks from y - 1 up to runStart + 1, so together with y to runEnd - 1 it
            ' covers exactly the painted run.
            While currentY > runStart AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor)
                If x > 0 AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + (x - 1)), mOldColor) Then
                    FloodFill(x - 1, currentY)
                End If
                currentY -= 1
            End While

            currentY = y
            ' The right-hand passes mirror the left ones, guarded by x < width - 1 in place of x >
            ' 0.
            While currentY < runEnd AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor)
                If ((x < (mBitmapWidth - 1)) AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + (x + 1)), mOldColor)) Then
                    FloodFill(x + 1, currentY)
                End If
                currentY += 1
            End While

            currentY = (y - 1)
            While currentY > runStart AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor)
                If ((x < (mBitmapWidth - 1)) AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + (x + 1)), mOldColor)) Then
                    FloodFill(x + 1, currentY)
                End If
                currentY -= 1
            End While
        End If
    End Sub

    Public Overrides Sub FloodFill(ByVal x As Integer, ByVal y As Integer, ByVal otherLayer As IPixelSource)
        ' Quick check for no work:
        If CheckColor(mOldColor, mFillColor) Then
            Return
        End If

        ' Same algorithm as the overload above. Tests read only this bitmap, while each painted
        ' pixel is also written to otherLayer.Data at the same index, so that layer must share
        ' this width.
        If CheckColor(mBitmapData(y * mBitmapWidth + x), mOldColor) Then
            Dim currentY As Integer
            currentY = y
            While ((currentY < mBitmapHeight) AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mOldColor))
                mBitmapData(currentY * mBitmapWidth + x) = mFillColor
                otherLayer.Data(currentY * mBitmapWidth + x) = mFillColor
                currentY += 1
            End While
            Dim runEnd As Integer = currentY

            currentY = y - 1
            While currentY >= 0 AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mOldColor)
                mBitmapData(currentY * mBitmapWidth + x) = mFillColor
                otherLayer.Data(currentY * mBitmapWidth + x) = mFillColor
                currentY -= 1
            End While
            Dim runStart As Integer = currentY

            currentY = y
            While currentY < runEnd AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor)
                If x > 0 AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x - 1), mOldColor) Then
                    ' Recursive calls pass otherLayer along so every branch keeps mirroring its
                    ' writes.
                    FloodFill(x - 1, currentY, otherLayer)
                End If
                currentY += 1
            End While

            currentY = y - 1
            While currentY > runStart AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor)
                If x > 0 AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x - 1), mOldColor) Then
                    FloodFill(x - 1, currentY, otherLayer)
                End If
                currentY -= 1
            End While

            currentY = y
            While currentY < runEnd AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor)
                If (x < mBitmapWidth - 1) AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x + 1), mOldColor) Then
                    FloodFill(x + 1, currentY, otherLayer)
                End If
                currentY += 1
            End While

            currentY = y - 1
            While currentY > runStart AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x), mFillColor)
                If (x < mBitmapWidth - 1) AndAlso CheckColor(mBitmapData(currentY * mBitmapWidth + x + 1), mOldColor) Then
                    FloodFill(x + 1, currentY, otherLayer)
                End If
                currentY -= 1
            End While
        End If
    End Sub
#End Region

#Region "Ctor"
    Public Sub New(ByVal bitmap As IPixelSource, ByVal oldColor As Integer, ByVal fillColor As Integer)
        MyBase.New(bitmap, oldColor, fillColor)
    End Sub
#End Region
End Class
