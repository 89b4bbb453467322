' Observable collection of pixel sources, so bound views see layers added, removed or reordered.
#Region "Imports"

Imports System.Collections.ObjectModel

Imports SWMI = System.Windows.Media.Imaging

#End Region

Public Class LayerList : Inherits ObservableCollection(Of IPixelSource)
End Class
