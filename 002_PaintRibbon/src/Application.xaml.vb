' Restores drawing and window preferences from Setting.ini into UIModel at startup and writes them
' back at exit, copying the same nine values in each direction.
Partial Public Class Application

    Protected Overrides Sub OnStartup(ByVal e As System.Windows.StartupEventArgs)
        MyBase.OnStartup(e)
        ' Any exception from loading is swallowed, so startup goes on with whatever UIModel held
        ' before the failure, including values assigned before the throw.
        Try
            LoadSettings()
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnExit(ByVal e As System.Windows.ExitEventArgs)
        MyBase.OnExit(e)
        ' Saving is not wrapped in a Try, so an exception from it reaches the caller of OnExit.
        SaveSettings()
    End Sub

    Private Sub LoadSettings()
        Setting.LoadSettings("Setting.ini")
        UIModel.ForeColor = Setting.ForeColor
        UIModel.BackColor = Setting.BackColor
        UIModel.StrokeThickness = Setting.LineWidth
        UIModel.BrushMode = Setting.BrushMode
        UIModel.StrokeMode = Setting.StrokeMode
        UIModel.ShowStatusBar = Setting.ShowStatusBar
        UIModel.ShowLayerWindow = Setting.ShowLayerWindow
        UIModel.ShowColorWindow = Setting.ShowColorWindow
        UIModel.RecentDocuments = Setting.RecentDocuments
    End Sub

    Private Sub SaveSettings()
        Setting.ForeColor = UIModel.ForeColor
        Setting.BackColor = UIModel.BackColor
        ' CInt rounds to the nearest integer with ties to even, so a thickness of 2.5 is saved as
        ' 2 and 3.5 as 4.
        Setting.LineWidth = CInt(UIModel.StrokeThickness)
        Setting.BrushMode = UIModel.BrushMode
        Setting.StrokeMode = UIModel.StrokeMode
        Setting.ShowStatusBar = UIModel.ShowStatusBar
        Setting.ShowLayerWindow = UIModel.ShowLayerWindow
        Setting.ShowColorWindow = UIModel.ShowColorWindow
        Setting.RecentDocuments = UIModel.RecentDocuments
        Setting.SaveSettings("Setting.ini")
    End Sub
End Class
