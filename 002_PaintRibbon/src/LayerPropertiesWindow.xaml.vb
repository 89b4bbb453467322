Imports System.Windows

''' <summary>
''' Edits a layer's Name and Visible; OK writes them back, Cancel leaves the layer as it was.
''' </summary>
Public Class LayerPropertiesWindow

    Private mLayer As Layer

    Public Property Layer() As Layer
        Get
            Return mLayer
        End Get
        Set(ByVal value As Layer)
            mLayer = value
            txtName.Text = value.Name
            chkVisible.IsChecked = value.Visible
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnOK.Click
        mLayer.Name = txtName.Text
        mLayer.Visible = (chkVisible.IsChecked = True)
        DialogResult = True
    End Sub

End Class
