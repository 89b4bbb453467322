Imports System.Collections.Generic
Imports System.Windows

''' <summary>
''' Undo and redo lists of layer pixels. Every push comes before the pixels change; a new push
''' empties the redo list, and a new document empties both.
''' </summary>
Public Class UndoService

    Private Shared mUndoList As New Stack(Of IUndoableCommand)
    Private Shared mRedoList As New Stack(Of IUndoableCommand)

    Shared Sub New()
        AddHandler UIModel.Instance.CurrentDocumentChanged, AddressOf UIModel_CurrentDocumentChanged
    End Sub

    Public Shared Sub PushUndo(ByVal layer As Layer)
        PushUndo(layer, New Int32Rect(0, 0, layer.Width, layer.Height))
    End Sub

    ''' <summary>
    ''' The rectangle is clipped the way Layer.GetBounds clips it, so the kept pixels can be written
    ''' back with SetBounds, which does not clip.
    ''' </summary>
    Public Shared Sub PushUndo(ByVal layer As Layer, ByVal bounds As Int32Rect)
        Dim x As Integer = If(bounds.X < 0, 0, bounds.X)
        Dim y As Integer = If(bounds.Y < 0, 0, bounds.Y)
        Dim width As Integer = If(x + bounds.Width > layer.Width, layer.Width - x, bounds.Width)
        Dim height As Integer = If(y + bounds.Height > layer.Height, layer.Height - y, bounds.Height)
        If width <= 0 Or height <= 0 Then Return

        mUndoList.Push(New LayerPixelsCommand(layer, New Int32Rect(x, y, width, height)))
        mRedoList.Clear()
    End Sub

    Public Shared Sub Undo()
        If mUndoList.Count = 0 Then Return
        Dim command As IUndoableCommand = mUndoList.Pop()
        command.Undo()
        mRedoList.Push(command)
    End Sub

    Public Shared Sub Redo()
        If mRedoList.Count = 0 Then Return
        Dim command As IUndoableCommand = mRedoList.Pop()
        command.Redo()
        mUndoList.Push(command)
    End Sub

    Private Shared Sub UIModel_CurrentDocumentChanged(ByVal oldDocument As Document, ByVal newDocument As Document)
        mUndoList.Clear()
        mRedoList.Clear()
    End Sub

End Class

''' <summary>
''' Keeps one rectangle of a layer. Undo and Redo both swap the kept pixels with the layer's
''' current ones, so each step holds what the other step puts back.
''' </summary>
Public Class LayerPixelsCommand
    Implements IUndoableCommand

    Private mLayer As Layer
    Private mBounds As Int32Rect
    Private mPixels As Integer()

    Public Sub New(ByVal layer As Layer, ByVal bounds As Int32Rect)
        mLayer = layer
        mBounds = bounds
        mPixels = CopyPixels()
    End Sub

    Private Function CopyPixels() As Integer()
        Dim pixels As Integer() = mLayer.GetBounds(mBounds)
        ReDim Preserve pixels(mBounds.Width * mBounds.Height - 1)
        Return pixels
    End Function

    Private Sub Swap()
        Dim current As Integer() = CopyPixels()
        ' SetBounds invalidates the layer, which refreshes the board and marks the document unsaved.
        mLayer.SetBounds(mBounds, mPixels)
        mPixels = current
    End Sub

    Public Sub Undo() Implements IUndoableCommand.Undo
        Swap()
    End Sub

    Public Sub Redo() Implements IUndoableCommand.Redo
        Swap()
    End Sub

End Class
