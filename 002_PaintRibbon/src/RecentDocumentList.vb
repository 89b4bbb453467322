' Keeps a list of at most ten documents, most recent last, deduplicated by file path through
' DocumentInfo.Equals.
Imports System.Collections.ObjectModel

Public Class RecentDocumentList
    Inherits ObservableCollection(Of DocumentInfo)

    Private mMaxItem As Integer = 10

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As DocumentInfo)
        ' A document already in the list is moved to the end rather than added again. A new one
        ' that brings the count past ten pushes out the item at index 0.
        If Me.Contains(item) Then
            Dim itemIndex As Integer = Me.IndexOf(item)
            Me.Move(itemIndex, Me.Count - 1)
        Else
            MyBase.InsertItem(index, item)

            If Me.Count > mMaxItem Then
                Me.RemoveAt(0)
            End If
        End If
    End Sub
End Class
