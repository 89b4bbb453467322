Imports System.Windows

''' <summary>
''' Tells the user how to register by hand when the registration service could not do it.
''' </summary>
Class frmManualReg

    Private Sub lnkSupport_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs) Handles lnkSupport.RequestNavigate
        Process.Start(e.Uri.AbsoluteUri)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class
