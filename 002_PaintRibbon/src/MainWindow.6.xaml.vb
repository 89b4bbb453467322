Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow
    Implements System.Windows.Markup.IComponentConnector

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/PaintRibbon;component/mainwindow.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' The returned delegate is bound to this window instance, so the handler always runs against
    ''' this window's fields.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        ' The handler is looked up by its method name when the delegate is created, so renaming a
        ' handler method breaks this only at run time, not at compile time.
        ' Delegate.CreateDelegate throws if no method on this window matches the name and the
        ' delegate signature.
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
