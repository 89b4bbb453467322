Imports Microsoft.Win32, System.IO, System.Reflection
''' <summary>
''' Shared settings and helpers for updates and storage locations.
''' </summary>
Public Class clsTools
    ''' <summary>
    ''' Falls back to the built-in address when the ServiceURL key is absent from the application
    ''' configuration.
    ''' </summary>
    Public Shared ServiceURL As String = If(Configuration.ConfigurationManager.AppSettings("ServiceURL"), "http://updates.example/service.asmx")
    Public Shared UpdaterFile As String = "Updater.exe"
    Public Shared DownloadResources As Boolean = True
    Public Shared PSW As String = "YOUR_PASSWORD"
    Public Shared MD5PSW As String = "YOUR_HASH_PASSWORD"
    Public Shared ErrMSG As String = ""
    Public Shared ReadOnly Property SaveFolder() As String
        Get
            ' Read fresh from VistaSecurity on each access rather than cached here.
            Return VistaSecurity.SavePath
        End Get
    End Property

    ''' <summary>
    ''' Built from the current working directory, not the executable's folder, so the path changes
    ''' if the working directory changes.
    ''' </summary>
    Public Shared ReadOnly Property ResourcesFolder() As String
        Get
            Return Directory.GetCurrentDirectory & "\" & My.Application.Info.ProductName & " Resources"
        End Get
    End Property

    ''' <summary>
    ''' Fields are joined without separators or zero padding, so the length of the result varies.
    ''' </summary>
    Public Shared Function GetTimeStamp() As String
        Dim strStamp As String = ""
        ' Each field reads DateTime.Now separately, so fields can come from different instants if
        ' the clock moves between reads; the integers become strings through implicit conversion.
        Dim timestamp() As String = _
        New String() {DateTime.Now.Day, DateTime.Now.Month, DateTime.Now.Year, _
         DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second, _
         DateTime.Now.Millisecond}
        strStamp = String.Concat(timestamp)
        Return strStamp
    End Function
    Enum ApplicationTypes
        Free = 0
        Pro = 1
    End Enum
    ''' <summary>
    ''' Each value describes the remote version relative to the current one.
    ''' </summary>
    Enum Versions
        Same = 0
        Newer = 1
        Older = 2
        Unknown = 3
    End Enum
    Public Shared Function CompareVersions(CurrentVersion As String, RemoteVersion As String) As Versions
        Dim ver As Versions = Versions.Unknown
        Dim s() As String = CurrentVersion.Split(".")
        Dim r() As String = RemoteVersion.Split(".")
        Dim n1, n2, n3, n4, r1, r2, r3, r4 As Integer
        ' Fewer than four fields raises an index error and a non-numeric field raises a conversion
        ' error; both are caught and give Unknown, while any fields after the fourth are ignored.
        Try
            'Current Version
            n1 = s(0) : n2 = s(1) : n3 = s(2) : n4 = s(3)
            'Remote Version
            r1 = r(0) : r2 = r(1) : r3 = r(2) : r4 = r(3)
            If r1 > n1 Then
                ver = Versions.Newer
                Return ver
            ElseIf r1 < n1 Then
                ver = Versions.Older
                Return ver
            ElseIf r1 = n1 Then
                If r2 > n2 Then
                    ver = Versions.Newer
                    Return ver
                ElseIf r2 < n2 Then
                    ver = Versions.Older
                    Return ver
                ElseIf r2 = n2 Then
                    If r3 > n3 Then
                        ver = Versions.Newer
                        Return ver
                    ElseIf r3 < n3 Then
                        ver = Versions.Older
                        Return ver
                    ElseIf r3 = n3 Then
                        If r4 > n4 Then
                            ver = Versions.Newer
                            Return ver
                        ElseIf r4 < n4 Then
                            ver = Versions.Older
                            Return ver
                        ElseIf r4 = n4 Then
                            ver = Versions.Same
                            Return ver
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ver = Versions.Unknown
        End Try
        ' Reached only after an exception, so the result is always Unknown at this point.
        Return ver
    End Function
End Class
