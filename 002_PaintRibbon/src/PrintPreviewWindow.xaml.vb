Imports System.Windows.Documents

''' <summary>
''' Shows the document to print; the viewer's toolbar prints it.
''' </summary>
Public Class PrintPreviewWindow

    Public Property Document() As IDocumentPaginatorSource
        Get
            Return viewer.Document
        End Get
        Set(ByVal value As IDocumentPaginatorSource)
            viewer.Document = value
        End Set
    End Property

End Class
