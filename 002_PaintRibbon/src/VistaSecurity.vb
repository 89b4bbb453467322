''' <summary>
''' Helpers for checking the Windows version and administrator role, building per-user and all-users
''' data folder paths, and relaunching the running executable with elevation.
''' </summary>
Friend Module VistaSecurity
    Public Function IsVistaOrHigher() As Boolean
        ' A major version of 6 or higher is treated as Vista or later.
        Return (Environment.OSVersion.Version.Major >= 6)
    End Function
    Private Const BCM_FIRST As Integer = &H1600
    Private Const BCM_SETSHIELD As Integer = (BCM_FIRST + &HC)

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    Public Function SavePath()
        Dim spath As String
        spath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        ' The fixed subfolder is appended to the roaming application-data folder. Only the path
        ' text is built, and no directory is created.
        spath += "\Sydeza\PaintRibbon"
        Return spath
    End Function
    Public Function LicPath()
        Dim spath1 As String
        spath1 = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        ' This is the machine-wide counterpart, built under the common application-data folder.
        spath1 += "\Sydeza\PaintRibbon"
        Return spath1
    End Function
    Public Function IsAdmin() As Boolean
        Dim identity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent
        Dim principal As New System.Security.Principal.WindowsPrincipal(identity)

        ' Under UAC, a filtered administrator token reports False here until the process runs
        ' elevated.
        Return principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

    Public Sub AddShieldToButton(ByRef b As System.Windows.Controls.Button)
    End Sub

    Public Sub RestartElevated()
        Dim startInfo As New System.Diagnostics.ProcessStartInfo
        startInfo.UseShellExecute = True
        startInfo.WorkingDirectory = Environment.CurrentDirectory

        startInfo.FileName = System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName
        ' The "runas" verb together with UseShellExecute asks Windows for elevation. Declining the
        ' prompt throws, the error is shown, and the current process keeps running.
        startInfo.Verb = "runas"

        Try
            System.Diagnostics.Process.Start(startInfo)
        Catch ex As Exception
            Windows.MessageBox.Show(ex.ToString)
            Return
        End Try

        ' The process exits only after a successful start, so the elevated copy replaces it.
        Environment.Exit(0)
    End Sub
End Module
