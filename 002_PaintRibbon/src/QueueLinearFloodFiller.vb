' Fills a connected region of old-colour pixels by horizontal runs, using a queue in place of
' recursion. LinearFill paints from a seed leftwards and rightwards, stopping at the edge, at a
' checked pixel, or at a colour that fails CheckColor against the old colour. It marks each
' painted pixel in mPixelsChecked and queues the run. FloodFill keeps dequeuing runs and seeds
' LinearFill at every unchecked old-colour pixel in the rows just above and below. mPixelsChecked
' is allocated once in the constructor, and FloodFill does not clear it. The overloads taking
' another layer repeat each write there but test only this bitmap.
#Region "Imports"
#End Region

Public Class QueueLinearFloodFiller
    Inherits FloodFillerBase
#Region "Fields"
    Private mRanges As New FloodFillRangeQueue
    Private mPixelsChecked() As Boolean
#End Region
#Region "Methods"
    Public Overrides Sub FloodFill(ByVal x As Integer, ByVal y As Integer)
        Dim aboveRow As Integer
        Dim belowRow As Integer
        Dim currentPixelCheckedPosition As Integer

        ' Queue sized from the bitmap dimensions, so a 100 x 60 bitmap gives (100 + 60) / 2 x 5 =
        ' 400.
        mRanges = New FloodFillRangeQueue((mBitmapWidth + mBitmapHeight) / 2 * 5)
        LinearFill(x, y, mOldColor, mFillColor)

        While mRanges.Count > 0
            Dim range As FloodFillRange = mRanges.Dequeue

            aboveRow = range.Y - 1 ' row above
            belowRow = range.Y + 1 ' row below

            ' At the top or bottom edge, clamping turns the neighbour row into the run's own row,
            ' whose pixels LinearFill already marked as checked, so nothing is refilled there.
            aboveRow = If((aboveRow < 0), 0, aboveRow)
            belowRow = If((belowRow >= mBitmapHeight), mBitmapHeight - 1, belowRow)

            For index As Integer = range.StartX To range.EndX
                currentPixelCheckedPosition = mBitmapWidth * aboveRow + index

                ' A pixel seeds a new run only if it is unchecked and still matches the old
                ' colour, and the checked flag keeps a run from being queued twice.
                If (range.Y >= 0) And
                   Not mPixelsChecked(currentPixelCheckedPosition) And
                   CheckColor(mBitmapData(aboveRow * mBitmapWidth + index), mOldColor) Then

                    LinearFill(index, aboveRow, mOldColor, mFillColor)
                End If

                currentPixelCheckedPosition = mBitmapWidth * belowRow + index

                If (range.Y <= mBitmapHeight) And
                   Not mPixelsChecked(currentPixelCheckedPosition) And
                   CheckColor(mBitmapData(belowRow * mBitmapWidth + index), mOldColor) Then

                    LinearFill(index, belowRow, mOldColor, mFillColor)
                End If
            Next
        End While
    End Sub

    Public Overrides Sub FloodFill(ByVal x As Integer, ByVal y As Integer, ByVal otherLayer As IPixelSource)
        Dim aboveRow As Integer
        Dim belowRow As Integer
        Dim currentPixelCheckedPosition As Integer

        ' Same walk as the overload above, with every fill also written to otherLayer.
        mRanges = New FloodFillRangeQueue((mBitmapWidth + mBitmapHeight) / 2 * 5)
        LinearFill(otherLayer.Data, x, y, mOldColor, mFillColor)

        While mRanges.Count > 0
            Dim range As FloodFillRange = mRanges.Dequeue

            aboveRow = range.Y - 1 ' row above
            belowRow = range.Y + 1 ' row below

            aboveRow = If((aboveRow < 0), 0, aboveRow)
            belowRow = If((belowRow >= mBitmapHeight), mBitmapHeight - 1, belowRow)

            For index As Integer = range.StartX To range.EndX
                currentPixelCheckedPosition = mBitmapWidth * aboveRow + index

                If (range.Y >= 0) And
                   Not mPixelsChecked(currentPixelCheckedPosition) And
                   CheckColor(mBitmapData(aboveRow * mBitmapWidth + index), mOldColor) Then

                    LinearFill(otherLayer.Data, index, aboveRow, mOldColor, mFillColor)
                End If

                currentPixelCheckedPosition = mBitmapWidth * belowRow + index

                If (range.Y <= mBitmapHeight) And
                   Not mPixelsChecked(currentPixelCheckedPosition) And
                   CheckColor(mBitmapData(belowRow * mBitmapWidth + index), mOldColor) Then

                    LinearFill(otherLayer.Data, index, belowRow, mOldColor, mFillColor)
                End If
            Next
        End While
    End Sub
    ''' <summary>
    ''' The seed pixel is painted before any test, so callers must pass a pixel already known to
    ''' match. Example: with the old colour at x = 3 to 7 and seed 5, the left walk paints 5, 4, 3
    ''' and stops at 2. The right walk then paints 5, 6, 7, and the queued range is 3 to 7 on row y.
    ''' </summary>
    Public Sub LinearFill(ByVal x As Integer, ByVal y As Integer, ByVal oldColor As Integer, ByVal newColor As Integer)
        Dim range As New FloodFillRange(0, 0, y)
        Dim startingXIndex As Integer

        startingXIndex = x

        Do
            mBitmapData(y * mBitmapWidth + startingXIndex) = newColor
            mPixelsChecked(y * mBitmapWidth + startingXIndex) = True
            range.StartX = startingXIndex
            startingXIndex -= 1
            ' Each step stops at the left edge, at a pixel some run already claimed, or at a
            ' colour that no longer matches.
            If (startingXIndex < 0) _
                Then Exit Do

            If mPixelsChecked(y * mBitmapWidth + startingXIndex) _
                Then Exit Do

            If Not CheckColor(mBitmapData(y * mBitmapWidth + startingXIndex), oldColor) _
                Then Exit Do
        Loop

        ' Restarts at the seed, which is painted again, and walks right under the same stopping
        ' rules.
        startingXIndex = x

        Do
            mBitmapData(y * mBitmapWidth + startingXIndex) = newColor
            mPixelsChecked(y * mBitmapWidth + startingXIndex) = True
            range.EndX = startingXIndex
            startingXIndex += 1
            If (startingXIndex >= mBitmapWidth) Then Exit Do

            If mPixelsChecked(y * mBitmapWidth + startingXIndex) _
                Then Exit Do

            If Not CheckColor(mBitmapData(y * mBitmapWidth + startingXIndex), oldColor) _
                Then Exit Do
        Loop

        ' Queued so FloodFill can later examine the rows above and below this run.
        mRanges.Enqueue(range)
    End Sub
    ''' <summary>
    ''' otherBitmapData is indexed with this bitmap's width, so it must share the same layout, and
    ''' colour tests read only mBitmapData.
    ''' </summary>
    Public Sub LinearFill(ByVal otherBitmapData() As Integer, ByVal x As Integer, ByVal y As Integer, ByVal oldColor As Integer, ByVal newColor As Integer)
        Dim range As New FloodFillRange(0, 0, y)
        Dim startingXIndex As Integer

        startingXIndex = x
        Do
            mBitmapData(y * mBitmapWidth + startingXIndex) = newColor
            otherBitmapData(y * mBitmapWidth + startingXIndex) = newColor
            mPixelsChecked(y * mBitmapWidth + startingXIndex) = True
            range.StartX = startingXIndex
            startingXIndex -= 1
            If (startingXIndex < 0) Then Exit Do

            If mPixelsChecked(y * mBitmapWidth + startingXIndex) Then Exit Do

            If Not CheckColor(mBitmapData(y * mBitmapWidth + startingXIndex), oldColor) Then Exit Do
        Loop

        startingXIndex = x

        Do
            mBitmapData(y * mBitmapWidth + startingXIndex) = newColor
            otherBitmapData(y * mBitmapWidth + startingXIndex) = newColor
            mPixelsChecked(y * mBitmapWidth + startingXIndex) = True
            range.EndX = startingXIndex
            startingXIndex += 1
            If (startingXIndex >= mBitmapWidth) Then Exit Do

            If mPixelsChecked(y * mBitmapWidth + startingXIndex) Then Exit Do

            If Not CheckColor(mBitmapData(y * mBitmapWidth + startingXIndex), oldColor) Then Exit Do
        Loop

        mRanges.Enqueue(range)
    End Sub
#End Region

#Region "Ctor"
    Public Sub New(ByVal bitmap As IPixelSource, ByVal oldColor As Integer, ByVal fillColor As Integer)
        MyBase.New(bitmap, oldColor, fillColor)
        ' One flag per pixel, shared by every LinearFill call of a fill.
        mPixelsChecked = New Boolean((mBitmapWidth * mBitmapHeight) - 1) {}
    End Sub
#End Region
End Class
