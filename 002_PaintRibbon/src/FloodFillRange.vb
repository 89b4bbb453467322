' Holds horizontal pixel runs on one row, for a scanline flood fill, and queues them first in,
' first out in a growable array. Enqueue writes after the live block that starts at head, Dequeue
' advances head, and the array is regrown when the tail reaches its end.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential)> _
Public Structure FloodFillRange
    Public StartX As Integer
    Public EndX As Integer
    Public Y As Integer

    Public Sub New(ByVal startX As Integer, ByVal endX As Integer, ByVal y As Integer)
        Me.New()
        Me.StartX = startX : Me.EndX = endX : Me.Y = y
    End Sub
End Structure

Public Class FloodFillRangeQueue
    Private rangeArray As FloodFillRange()
    Private size, head As Integer

    Public ReadOnly Property Count() As Integer
        Get
            Return Me.size
        End Get
    End Property

    Public Sub New()
        Me.New(10000)
    End Sub

    Public Sub New(ByVal initialSize As Integer)
        rangeArray = New FloodFillRange(initialSize - 1) {} : head = 0 : size = 0
    End Sub

    Public ReadOnly Property First() As FloodFillRange
        Get
            Return rangeArray(head)
        End Get
    End Property

    Public Sub Enqueue(ByRef r As FloodFillRange)
        ' The array grows when the tail reaches its end, even if dequeued slots before head are
        ' free. With length 4, head 2 and size 2, the array becomes length 8 with the two live
        ' ranges moved to slots 0 and 1.
        If size + head = rangeArray.Length Then
            Dim newArray As FloodFillRange() = New FloodFillRange((2 * rangeArray.Length) - 1) {}
            Array.Copy(rangeArray, head, newArray, 0, size)
            rangeArray = newArray : head = 0
        End If

        rangeArray(head + size) = r : size += 1
    End Sub

    Public Function Dequeue() As FloodFillRange
        ' On an empty queue the default range, with every field zero, is returned without an
        ' error, so only Count tells it apart from a real range at 0,0.
        Dim r As New FloodFillRange

        If size > 0 Then
            r = rangeArray(head)
            rangeArray(head) = New FloodFillRange()
            head += 1 : size -= 1
        End If

        Return r
    End Function
End Class
