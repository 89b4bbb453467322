' Identifies a document by its file path and a display name taken from that path. Equality and
' hashing use only the path, so collections can detect duplicates.
Imports System.IO

''' <summary>
''' Represents basic information of a document.
''' </summary>
Public Class DocumentInfo
    Private mFileName As String = String.Empty
    Private mName As String = String.Empty

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Sub New(ByVal filePath As String)
        ' For "pics/cat.png", Name becomes "cat"; setting FileName later does not update Name.
        mFileName = filePath : mName = Path.GetFileNameWithoutExtension(filePath)
    End Sub

    Public Overrides Function Equals(ByVal obj As System.Object) As Boolean
        Return TypeOf (obj) Is DocumentInfo AndAlso CType(obj, DocumentInfo).FileName = mFileName
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' XOR with zero leaves the FileName hash unchanged, which keeps hashing consistent with
        ' Equals, since both use only FileName.
        Dim hashCode As Integer = 0
        hashCode = hashCode Xor mFileName.GetHashCode
        Return hashCode
    End Function
End Class
