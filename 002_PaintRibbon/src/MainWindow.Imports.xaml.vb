Imports Fluent.KeyTip
Imports Microsoft.Win32
Imports PaintRibbon.CustomLayerWindow
Imports System.Windows.Media.Color
Imports System.Windows.Controls
Imports System.Windows.Forms

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

End Class
