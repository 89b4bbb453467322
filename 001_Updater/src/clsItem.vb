''' <summary>
''' One queued download: the program file (IsApp) or a resource named by Text.
''' </summary>
Public Class clsItem
    Public IsApp As Boolean
    Public Text As String
    Public Info, Description, FileSize As Object
    Public Version As String
    Public ModDate As Date
    Public Tag As String

    ''' <summary>
    ''' Takes the values of a tblApp or tblRes row as they come.
    ''' </summary>
    Public Sub New(ByVal IsApp As Boolean, ByVal Info As Object, ByVal Description As Object, ByVal Text As Object, ByVal FileSize As Object)
        Me.IsApp = IsApp
        Me.Info = Info
        Me.Description = Description
        Me.Text = Text
        Me.FileSize = FileSize
    End Sub
End Class
