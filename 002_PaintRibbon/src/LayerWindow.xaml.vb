Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Lists the current document's layers, top layer first. It keeps the document's SelectedLayer on
''' one of them: nothing else picks a layer for a new or opened document, and every editor draws on
''' the selected one.
''' </summary>
Public Class LayerWindow

    Private mDocument As Document

    Public Sub New()
        InitializeComponent()
        AddHandler UIModel.Instance.CurrentDocumentChanged, AddressOf UIModel_CurrentDocumentChanged
        If UIModel.CurrentDocument IsNot Nothing Then UIModel_CurrentDocumentChanged(Nothing, UIModel.CurrentDocument)
    End Sub

    Private Sub UIModel_CurrentDocumentChanged(ByVal oldDocument As Document, ByVal newDocument As Document)
        If mDocument IsNot Nothing Then RemoveHandler mDocument.SelectedLayerChanged, AddressOf Document_SelectedLayerChanged
        mDocument = newDocument
        If newDocument Is Nothing Then
            lstLayers.ItemsSource = Nothing
            Return
        End If

        lstLayers.ItemsSource = newDocument.Layers
        AddHandler newDocument.SelectedLayerChanged, AddressOf Document_SelectedLayerChanged
        If newDocument.SelectedLayer Is Nothing AndAlso newDocument.Layers.Count > 0 Then
            newDocument.SelectedLayer = CType(newDocument.Layers(newDocument.Layers.Count - 1), Layer)
        Else
            lstLayers.SelectedItem = newDocument.SelectedLayer
        End If
    End Sub

    Private Sub Document_SelectedLayerChanged(ByVal sender As Object, ByVal e As EventArgs)
        lstLayers.SelectedItem = mDocument.SelectedLayer
    End Sub

    Private Sub lstLayers_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles lstLayers.SelectionChanged
        ' A removed or moved item leaves the list with no selection for a moment; the document keeps
        ' its layer until the button handler picks the next one.
        If lstLayers.SelectedItem IsNot Nothing Then mDocument.SelectedLayer = CType(lstLayers.SelectedItem, Layer)
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAdd.Click
        Dim layer As New Layer(mDocument.Width, mDocument.Height)
        layer.Name = "Layer " & mDocument.Layers.Count
        mDocument.AddLayer(layer)
        mDocument.SelectedLayer = layer
    End Sub

    ''' <summary>
    ''' The last layer stays. The layer below the deleted one is selected, or the new bottom layer.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnDelete.Click
        If mDocument.Layers.Count < 2 OrElse mDocument.SelectedLayer Is Nothing Then Return
        Dim index As Integer = mDocument.Layers.IndexOf(mDocument.SelectedLayer)
        mDocument.RemoveLayer(mDocument.SelectedLayer)
        mDocument.SelectedLayer = CType(mDocument.Layers(Math.Max(index - 1, 0)), Layer)
    End Sub

    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnUp.Click
        MoveSelectedLayer(1)
    End Sub

    Private Sub btnDown_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnDown.Click
        MoveSelectedLayer(-1)
    End Sub

    ''' <summary>
    ''' Up is towards the end of the list, which is drawn on top.
    ''' </summary>
    Private Sub MoveSelectedLayer(ByVal steps As Integer)
        Dim index As Integer = mDocument.Layers.IndexOf(mDocument.SelectedLayer)
        If index < 0 OrElse index + steps < 0 OrElse index + steps >= mDocument.Layers.Count Then Return
        mDocument.Layers.Move(index, index + steps)
        lstLayers.SelectedItem = mDocument.SelectedLayer
    End Sub

    Private Sub btnMerge_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnMerge.Click
        Dim index As Integer = mDocument.Layers.IndexOf(mDocument.SelectedLayer)
        If index < 1 Then Return
        mDocument.MergeLayerDown(mDocument.SelectedLayer)
        mDocument.SelectedLayer = CType(mDocument.Layers(index - 1), Layer)
    End Sub

    Private Sub btnProperties_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnProperties.Click
        If mDocument.SelectedLayer Is Nothing Then Return
        Dim dialog As New LayerPropertiesWindow
        dialog.Owner = Me
        dialog.Layer = mDocument.SelectedLayer
        dialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' Closing only hides the window, as the colour window does.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        MyBase.Visibility = Visibility.Collapsed
        e.Cancel = True
    End Sub

    Private Sub LayerWindow_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        DirectCast(Application.Current.MainWindow, MainWindow).NotifyMouseMove(e)
    End Sub

    Private Sub LayerWindow_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseUp
        DirectCast(Application.Current.MainWindow, MainWindow).NotifyMouseUp(e)
    End Sub

    Private Sub LayerWindow_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        DirectCast(Application.Current.MainWindow, MainWindow).NotifyKeyDown(e)
    End Sub

End Class
