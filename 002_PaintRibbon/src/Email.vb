Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows

''' <summary>
''' Opens a new message in the user's mail program through Simple MAPI, with the files attached,
''' for the user to finish and send.
''' </summary>
Public Class Email

    Private Const MAPI_LOGON_UI As Integer = &H1
    Private Const MAPI_DIALOG As Integer = &H8
    Private Const MAPI_TO As Integer = 1
    Private Const MAPI_USER_ABORT As Integer = 1

    ''' <summary>
    ''' These three layouts must match the native Simple MAPI structures field for field and in
    ''' order. CharSet.Ansi marshals each String as a char pointer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure MapiMessage
        Public ulReserved As Integer
        Public lpszSubject As String
        Public lpszNoteText As String
        Public lpszMessageType As String
        Public lpszDateReceived As String
        Public lpszConversationID As String
        Public flFlags As Integer
        Public lpOriginator As IntPtr
        Public nRecipCount As Integer
        Public lpRecips As IntPtr
        Public nFileCount As Integer
        Public lpFiles As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure MapiRecipDesc
        Public ulReserved As Integer
        Public ulRecipClass As Integer
        Public lpszName As String
        Public lpszAddress As String
        Public ulEIDSize As Integer
        Public lpEntryID As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure MapiFileDesc
        Public ulReserved As Integer
        Public flFlags As Integer
        Public nPosition As Integer
        Public lpszPathName As String
        Public lpszFileName As String
        Public lpFileType As IntPtr
    End Structure

    ''' <summary>
    ''' The message is passed ByRef, so the marshaller hands the native function a pointer to a copy
    ''' of the structure.
    ''' </summary>
    Private Declare Ansi Function MAPISendMail Lib "mapi32.dll" (ByVal lhSession As IntPtr, ByVal ulUIParam As IntPtr, ByRef lpMessage As MapiMessage, ByVal flFlags As Integer, ByVal ulReserved As Integer) As Integer

    ''' <summary>
    ''' The list is never cleared, so each call to SendMailPopup attaches every file added so far.
    ''' </summary>
    Private mAttachments As New List(Of String)

    Public Sub AddAttachment(ByVal filePath As String)
        mAttachments.Add(filePath)
    End Sub

    ''' <summary>
    ''' An empty toAddress leaves the recipient for the user to fill in.
    ''' </summary>
    Public Sub SendMailPopup(ByVal toAddress As String, ByVal subject As String)
        Dim message As New MapiMessage
        Dim files As New List(Of MapiFileDesc)
        Dim result As Integer

        For Each filePath As String In mAttachments
            ' nPosition -1 leaves the attachment out of the body text. The full path tells MAPI
            ' which file to read, and the short name is the one shown.
            files.Add(New MapiFileDesc With {.nPosition = -1, .lpszPathName = Path.GetFullPath(filePath), .lpszFileName = Path.GetFileName(filePath)})
        Next

        message.lpszSubject = subject
        If Not String.IsNullOrEmpty(toAddress) Then
            message.nRecipCount = 1
            ' The "SMTP:" prefix gives the address type along with the address. Without an
            ' address, nRecipCount stays 0 and lpRecips stays zero.
            message.lpRecips = ToMemory({New MapiRecipDesc With {.ulRecipClass = MAPI_TO, .lpszName = toAddress, .lpszAddress = "SMTP:" & toAddress}})
        End If
        message.nFileCount = files.Count
        ' With no attachments, ToMemory returns IntPtr.Zero, which pairs with a count of 0.
        message.lpFiles = ToMemory(files.ToArray())

        Try
            ' MAPI_DIALOG shows the message to the user instead of sending it.
            result = MAPISendMail(IntPtr.Zero, IntPtr.Zero, message, MAPI_LOGON_UI Or MAPI_DIALOG, 0)
        Finally
            ' These calls sit in Finally so the unmanaged blocks and their marshalled strings are
            ' freed even when the native call throws.
            FreeMemory(Of MapiRecipDesc)(message.lpRecips, message.nRecipCount)
            FreeMemory(Of MapiFileDesc)(message.lpFiles, message.nFileCount)
        End Try

        If result > MAPI_USER_ABORT Then
            MessageBox.Show(String.Format("The e-mail program could not be opened (MAPI error {0}).", result))
        End If
    End Sub

    ''' <summary>
    ''' Copies the items into one unmanaged block, one after another. For three items the offsets
    ''' are 0, size and 2*size. fDeleteOld is False because the block is freshly allocated.
    ''' </summary>
    Private Shared Function ToMemory(Of T As Structure)(ByVal items As T()) As IntPtr
        If items.Length = 0 Then Return IntPtr.Zero
        Dim size As Integer = Marshal.SizeOf(GetType(T))
        Dim memory As IntPtr = Marshal.AllocHGlobal(size * items.Length)
        For i As Integer = 0 To items.Length - 1
            Marshal.StructureToPtr(items(i), IntPtr.Add(memory, i * size), False)
        Next
        Return memory
    End Function

    ''' <summary>
    ''' The count must be the one used in ToMemory. DestroyStructure frees the strings that
    ''' StructureToPtr allocated before the block itself is released.
    ''' </summary>
    Private Shared Sub FreeMemory(Of T As Structure)(ByVal memory As IntPtr, ByVal count As Integer)
        If memory = IntPtr.Zero Then Return
        Dim size As Integer = Marshal.SizeOf(GetType(T))
        For i As Integer = 0 To count - 1
            Marshal.DestroyStructure(IntPtr.Add(memory, i * size), GetType(T))
        Next
        Marshal.FreeHGlobal(memory)
    End Sub

End Class
