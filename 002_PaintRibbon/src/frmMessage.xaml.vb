' A WPF dialog that offers to download a new version; the clicked button sets the value exposed by
' Result, which the caller reads once the window closes, and closing clears the shared
' CustomMessageBoxLoaded flag.
Imports System.Windows
Imports System.Windows.Controls

Class frmMessage

    Enum MessageResult
        Cancel
        DownloadNow
        RemindAndCancel
        OpenBackstage
    End Enum

    ''' <summary>
    ''' Starts as Cancel, so closing the window without clicking a button reports Cancel.
    ''' </summary>
    Dim mResult As MessageResult = MessageResult.Cancel

    Public Sub New()
        InitializeComponent()
        Title = "Download Updates"
        lblMessage.Content = "A new version of " & My.Application.Info.ProductName & " is available, download now?"
    End Sub

    Public ReadOnly Property Result As MessageResult
        Get
            Return mResult
        End Get
    End Property

#Region " Forms "

    Private Sub btnDownload_Click(sender As Object, e As RoutedEventArgs) Handles btnDownload.Click
        mResult = MessageResult.DownloadNow
        ' Only changes the in-memory setting; nothing here saves it.
        My.Settings.BackstageShowUpdates = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click

        ' IsChecked is a nullable Boolean; Nothing counts as False, giving Cancel.
        If chkRemind.IsChecked Then
            mResult = MessageResult.RemindAndCancel
        Else
            mResult = MessageResult.Cancel
        End If

        Me.Close()

    End Sub

    Private Sub frmMessage_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        CustomMessageBoxLoaded = False
    End Sub

#End Region

End Class
