' Updates an application in the working folder by downloading files from folders next to the web
' service address, checking each against a SHA-256 hash the service supplies, and moving them into
' place. Main lets a single instance run, strips the three prefixed arguments and builds clsMain,
' whose constructor calls ParseArguments before anything else. That call either installs the Pro
' executable and its resources at once, or lets ShowUpdates turn the downloads.xsd list into
' Items. The constructor then shows the progress form and starts BGWUpdates; DoWork downloads each
' item and the completion handler reports, restarts the app and exits. Failures are kept as
' messages in Exc and clsTools.ErrMSG rather than thrown on.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Public Class clsMain

    ''' <summary>
    ''' mAppName and mAppVersion build both the download URLs and the local paths; the resource
    ''' branches reload them from Arguments before each file.
    ''' </summary>
    Private mAppName As String
    Private mAppVersion As String
    ''' <summary>
    ''' Selects the branch in ParseArguments: only "DownloadProVersion" and "ShowAndDownloadUpdates"
    ''' act, and any other value leaves Items empty.
    ''' </summary>
    Private mUPDAction As String

    ''' <summary>
    ''' Message of a failure in ParseArguments or ShowUpdates. It is Nothing until ParseArguments
    ''' sets it to empty, and an empty value lets the constructor go on to show progress and start
    ''' the worker.
    ''' </summary>
    Private Exc As String
    Private PROG As New Updater.frmProgress
    ''' <summary>
    ''' Its Url is the base of every download address, and it supplies IsServiceReady and the
    ''' expected hashes.
    ''' </summary>
    Private UPD As New Updater.UPD.kaneupd
    Private tblApp As DataTable = Nothing
    Private tblRes As DataTable = Nothing
    Private WithEvents BGWUpdates As New BackgroundWorker
    ''' <summary>
    ''' Update items in the order ShowUpdates added them, keyed by unique string tags; BGWUpdates
    ''' reads them on its worker thread.
    ''' </summary>
    Private Items As New Collection

    Public Shared Sub Main(ByVal Args As String())
        Dim appName As String, appVersion As String, Action As String
        Dim IsFirstInstance As Boolean = False
        Arguments = Args
        '//   'Ensures that only one instance of the updater can be run
        Dim mtxGate As New System.Threading.Mutex(True, "KanesUpdater", IsFirstInstance)
        Try
            ' A second copy finds the named mutex already held, does nothing and only disposes its
            ' handle.
            If IsFirstInstance = True Then
                System.Windows.Forms.Application.EnableVisualStyles()
                System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
                '/////If no args are present, do not permit operation
                If Args.Length < 3 Then
                    MsgBox("You must start the Sydeza updater from the application you wish to update.", MsgBoxStyle.Information, "Updating")
                    Application.Exit()
                    Exit Sub
                End If
                ' Replace strips the prefix wherever it appears, so "App:Foo" gives "Foo"; an
                ' argument without the prefix is used as given.
                appName = Arguments(0).Replace("App:", "")
                appVersion = Arguments(1).Replace("Ver:", "")
                Action = Arguments(2).Replace("Act:", "")
                ' The constructor does all checking, and for the Pro action all downloading,
                ' before this line returns.
                Dim updateRun As New clsMain(appName, appVersion, Action)
                fDummy = New frmDummy
                ' Blocks until Application.Exit is called, keeping the mutex held for the whole
                ' run; a run that the constructor ended with an error has no loop to enter.
                If updateRun.Exc.Length = 0 Then Application.Run(fDummy)
                mtxGate.ReleaseMutex()
            End If
        Finally
            mtxGate.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Url must be set before ParseArguments, since every download address is cut from it.
    ''' ParseArguments must run first because it fills Items, which the worker reads, and on error
    ''' it has already told the user, so no window is shown.
    ''' </summary>
    Public Sub New(ByVal AppName As String, ByVal AppVersion As String, ByVal UPDAction As String)
        mAppName = AppName
        mAppVersion = AppVersion
        mUPDAction = UPDAction

        UPD.Url = clsTools.ServiceURL
        BGWUpdates.WorkerReportsProgress = True
        BGWUpdates.WorkerSupportsCancellation = True

        ParseArguments()
        If Exc.Length > 0 Then Exit Sub
        PROG.IsUpdating = True
        PROG.TopMost = True
        PROG.SetPercent(0)
        PROG.StartPosition = FormStartPosition.CenterScreen

        PROG.Show()
        ' DoWork runs on another thread while Main enters the message loop; the completion handler
        ' is what finally exits.
        BGWUpdates.RunWorkerAsync()
    End Sub

    '// Gets web data and updates when determined application is out of date.
    Private Sub ParseArguments()
        ' Scratch file named by clsTools.GetTimeStamp. FileMode.Create truncates it for every
        ' download and Move consumes it after each one, so all downloads share this name.
        Dim TempFile As String = clsTools.GetTimeStamp()
        Dim Buffer As Byte()
        Dim bytesRead As Integer
        Dim expectedHash As String = "", actualHash As String
        Dim readStrm As IO.FileStream
        Dim row As DataRow = Nothing
        Dim ds1 As DataSet = Nothing

        Exc = ""
        Try

            If mUPDAction = "DownloadProVersion" Then
                If UPD.IsServiceReady Then
                    ' The last path segment of the service URL is cut off: for a Url ending in
                    ' /svc/upd.asmx the file comes from /svc/updates/<app>/Pro/<app>.exe. A Url
                    ' with no slash makes Substring throw, which ends up in Exc.
                    Dim fileURL As String = UPD.Url.Substring(0, UPD.Url.LastIndexOf("/")) & "/updates/" & mAppName & "/Pro/" & mAppName & ".exe"
                    Dim webReq As HttpWebRequest = WebRequest.Create(fileURL)
                    Dim webResp As HttpWebResponse = webReq.GetResponse()

                    ' The hash is requested for the same path below the app folder that the URL
                    ' uses.
                    expectedHash = UPD.GetFileHash(mAppName, "Pro/" & mAppName & ".exe", True, "")

                    Dim fileStrm As New IO.FileStream(TempFile, IO.FileMode.Create)

                    ' Reads 4096-byte chunks until Read returns 0; a chunk may be shorter, so only
                    ' bytesRead bytes are written.
                    Do
                        Buffer = New [Byte](4095) {}

                        bytesRead = webResp.GetResponseStream().Read(Buffer, 0, 4096)
                        If bytesRead = 0 Then
                            Exit Do
                        End If

                        fileStrm.Write(Buffer, 0, bytesRead)
                    Loop
                    webResp.GetResponseStream().Close()

                    fileStrm.Close()
                    System.Threading.Thread.Sleep(1000)

                    Dim objSHA256 As New SHA256Managed
                    Dim hashBytes() As Byte

                    readStrm = IO.File.OpenRead(TempFile)
                    hashBytes = objSHA256.ComputeHash(readStrm)
                    ' BitConverter gives dashed uppercase pairs, so bytes AB 01 become "AB-01" and
                    ' then "AB01"; Equals is ordinal, so a match needs the service to return the
                    ' 64-character hash in uppercase.
                    actualHash = BitConverter.ToString(hashBytes).Replace("-", String.Empty)
                    readStrm.Close()
                    ' Verification comes before FindAndStopProcess, so a bad download never stops
                    ' the running app or touches its executable.
                    If expectedHash.Equals(actualHash) = False Then
                        IO.File.Delete(TempFile)
                        Throw New Exception("File is corrupt.")
                    End If

                    ' FindAndStopProcess records failures in clsTools.ErrMSG instead of throwing,
                    ' so replacement is still attempted; a file that is still locked makes Delete
                    ' throw into Exc.
                    FindAndStopProcess()
                    System.Threading.Thread.Sleep(1000)

                    ' The executable is addressed relative to the current directory.
                    If IO.File.Exists(mAppName & ".exe") Then IO.File.Delete(mAppName & ".exe")
                    IO.File.Move(TempFile, mAppName & ".exe")

                    If IO.File.Exists(IO.Path.Combine(mAppName & " Resources", "downloads.xsd")) Then
                        ds1 = New DataSet
                        ds1.ReadXml(IO.Path.Combine(mAppName & " Resources", "downloads.xsd"), XmlReadMode.ReadSchema)
                        tblRes = ds1.Tables("tblRes")

                        ' Pro resources come from the version folder, not Pro, one row at a time;
                        ' the first failure stops the loop and leaves downloads.xsd in place.
                        For Each row In tblRes.Rows
                            mAppName = Arguments(0).Replace("App:", "")
                            mAppVersion = Arguments(1).Replace("Ver:", "")
                            ' ResourcePath runs before the download, so a ResFile that leaves the
                            ' resources folder aborts without any network use.
                            Dim resPath As String = ResourcePath(CStr(row("ResFile")))
                            fileURL = UPD.Url.Substring(0, UPD.Url.LastIndexOf("/")) & "/updates/" & mAppName & "/" & mAppVersion & "/" & row("ResFile")

                            webReq = WebRequest.Create(fileURL)
                            webResp = webReq.GetResponse()

                            expectedHash = UPD.GetFileHash(mAppName, row("ResFile"), False, mAppVersion)

                            fileStrm = New IO.FileStream(TempFile, IO.FileMode.Create)

                            Do
                                Buffer = New [Byte](4095) {}

                                bytesRead = webResp.GetResponseStream().Read(Buffer, 0, 4096)
                                If bytesRead = 0 Then
                                    Exit Do
                                End If

                                fileStrm.Write(Buffer, 0, bytesRead)
                            Loop
                            webResp.GetResponseStream().Close()

                            fileStrm.Close()
                            System.Threading.Thread.Sleep(1000)

                            objSHA256 = New SHA256Managed
                            readStrm = IO.File.OpenRead(TempFile)
                            hashBytes = objSHA256.ComputeHash(readStrm)
                            actualHash = BitConverter.ToString(hashBytes).Replace("-", String.Empty)
                            readStrm.Close()
                            If expectedHash.Equals(actualHash) = False Then
                                IO.File.Delete(TempFile)
                                Throw New Exception("File is corrupt.")
                            End If
                            System.Threading.Thread.Sleep(1000)

                            If IO.File.Exists(resPath) Then IO.File.Delete(resPath)
                            IO.File.Move(TempFile, resPath)

                        Next
                        ' Reached only after every row was installed.
                        IO.File.Delete(IO.Path.Combine(mAppName & " Resources", "downloads.xsd"))
                    End If
                Else
                    Throw New System.Exception("Web service is not available.")
                End If
            ElseIf mUPDAction = "ShowAndDownloadUpdates" Then
                ' ShowUpdates writes its own failures to Exc, which the check below then reports.
                ShowUpdates()
            End If
        Catch ex As Exception
            Exc = ex.Message
        End Try

        ' Any failure above ends the updater: the constructor then shows no progress and starts no
        ' worker. A successful Pro download also exits since nothing else is queued.
        If Exc.Length > 0 Then
            MsgBox("The updater has caused an error and will be closed.", MsgBoxStyle.Critical, "Error")
            Application.Exit()
        ElseIf mUPDAction = "DownloadProVersion" Then
            Application.Exit()
        End If

    End Sub

    ''' <summary>
    ''' True only when &lt;app&gt;.exe exists relative to the current directory; FindAndStopProcess
    ''' skips the process search otherwise.
    ''' </summary>
    Private Function IsAppFilePresent() As Boolean
        If File.Exists(mAppName & ".exe") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resolves ResFile against the full path of "&lt;app&gt; Resources" and rejects any result
    ''' outside it, ignoring case. The trailing separator matters: without it a sibling folder such
    ''' as "&lt;app&gt; Resources2" would pass the prefix test. For example "..\x.dll" resolves
    ''' beside the folder and throws, while "icons\a.ico" stays inside and is returned.
    ''' </summary>
    Private Function ResourcePath(ByVal ResFile As String) As String
        Dim baseDir As String = IO.Path.GetFullPath(mAppName & " Resources")
        If Not baseDir.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then baseDir &= IO.Path.DirectorySeparatorChar
        Dim target As String = IO.Path.GetFullPath(IO.Path.Combine(baseDir, ResFile))
        If Not target.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New Exception("Invalid resource file name.")
        End If
        Return target
    End Function

    '// Stops the primary app from running to replace its executable file.
    Private Sub FindAndStopProcess()
        Dim processFileName As String, appInstancePath As String, updaterFolder As String
        Dim oProc As Process, wmiProcess As Object

        clsTools.ErrMSG = ""
        Try
            'First pause for a little bit in case the program was just closed....
            System.Threading.Thread.Sleep(1000)

            '// In order to prevent attempts to update all the apps on the system same name,
            '// We will determine that the app is in the current path directory.
            '// Also, if the application is not present, cancel the search for it.
            processFileName = ""
            ' Only instances whose executable folder equals the updater's startup folder, ignoring
            ' case, are killed; copies of the same name elsewhere keep running.
            updaterFolder = Application.StartupPath
            appInstancePath = ""
            If IsAppFilePresent() Then
                'Go through each running process and see if it's the app
                For Each oProc In Process.GetProcesses()
                    ' ProcessName has no extension, so ".exe" is added before the case-insensitive
                    ' compare with the app's file name.
                    processFileName = oProc.ProcessName & ".exe"
                    If LCase(processFileName).Equals(LCase(mAppName & ".exe")) Then
                        'Close the application from running
                        For Each wmiProcess In GetObject("winmgmts:").ExecQuery("Select * from Win32_Process where ProcessId=" & oProc.Id)
                            appInstancePath = IO.Path.GetDirectoryName(wmiProcess.executablepath)
                            If LCase(appInstancePath).Equals(LCase(updaterFolder)) Then
                                oProc.Kill()
                                ' Exit For leaves only the WMI loop; the outer loop goes on, so
                                ' every matching instance is killed.
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            ' Errors are recorded, not rethrown, so callers carry on; in DoWork the message stays
            ' in clsTools.ErrMSG and makes the completion handler report a failure.
            clsTools.ErrMSG = ex.Message
        End Try

    End Sub

    Private Delegate Sub DoUpdateProgress(ByVal Percent As Integer)

    ''' <summary>
    ''' Called from the worker thread. Invoke blocks it until the progress form's thread runs this
    ''' same method again, where InvokeRequired is False and SetPercent is applied.
    ''' </summary>
    Private Sub UpdateProgress(ByVal Percent As Integer)
        If Not PROG Is Nothing Then
            If PROG.InvokeRequired Then
                Dim callback As New DoUpdateProgress(AddressOf UpdateProgress)
                PROG.Invoke(callback, New Object() {Percent})
            Else
                PROG.SetPercent(Percent)
            End If
        End If
    End Sub

    '//Determine if the resources need updating or the application needs updating.
    Private Sub ShowUpdates()
        Dim row As DataRow = Nothing
        Dim ds1 As DataSet = Nothing
        Dim fi As IO.FileInfo = Nothing
        Dim itm As clsItem = Nothing
        Dim itemKey As Long = 0
        Dim fModTime As Long = 0
        Exc = ""
        Try
            ' Keys start at the current file time and rise by one per row, skipped resource rows
            ' included, so each tag is unique; with Now as N, the first app row gets N+1.
            ' Collection.Add would throw on a repeated key.
            itemKey = DateTime.Now.ToFileTime
            ' Without downloads.xsd nothing is added, Items stays empty, and the worker reports
            ' success without downloading anything.
            If File.Exists(IO.Path.Combine(mAppName & " Resources", "downloads.xsd")) Then
                Items.Clear()
                ds1 = New DataSet
                ds1.ReadXml(IO.Path.Combine(mAppName & " Resources", "downloads.xsd"), XmlReadMode.ReadSchema)
                tblApp = ds1.Tables("tblApp")
                tblRes = ds1.Tables("tblRes")

                '1.Parse App Data
                For Each row In tblApp.Rows
                    itemKey += 1
                    itm = New clsItem(True, row("Info"), row("Description"), mAppName, row("FileSize"))
                    itm.Version = row("Version")
                    itm.Tag = CStr(itemKey)
                    Items.Add(itm, itm.Tag)
                Next

                '2.Parse Resource Data
                For Each row In tblRes.Rows
                    itemKey += 1
                    If IO.File.Exists(IO.Path.Combine(mAppName & " Resources", row("ResFile"))) Then
                        fi = New IO.FileInfo(IO.Path.Combine(mAppName & " Resources", row("ResFile")))
                        fModTime = fi.LastWriteTime.ToFileTime
                        ' ModDate is a Windows file time. A resource is queued when the server
                        ' value is newer than the local last-write time, for example 1000 against
                        ' 900, and skipped when equal or older; missing files are always queued.
                        If CLng(row("ModDate")) > fModTime Then
                            itm = New clsItem(False, row("Info"), row("Description"), row("ResFile"), row("FileSize"))
                            itm.ModDate = DateTime.FromFileTime(row("ModDate"))
                            itm.Tag = CStr(itemKey)
                            Items.Add(itm, itm.Tag)
                        End If
                    Else
                        itm = New clsItem(False, row("Info"), row("Description"), row("ResFile"), row("FileSize"))
                        itm.ModDate = DateTime.FromFileTime(row("ModDate"))
                        itm.Tag = CStr(itemKey)
                        Items.Add(itm, itm.Tag)
                    End If
                Next
                ' The list is deleted once parsed, so it is acted on only once.
                IO.File.Delete(IO.Path.Combine(mAppName & " Resources", "downloads.xsd"))
            End If
        Catch ex As Exception
            Exc = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Decimal division followed by Convert.ToInt32, which rounds halves to even: 1 of 3 gives 33,
    ''' 2 of 3 gives 67, 1 of 8 (12.5) gives 12. The result is clamped to 0..100; a Total of 0 would
    ''' throw, but it is only called inside the item loop, where Count is at least 1.
    ''' </summary>
    Private Function GetPercent(ByVal Current As Integer, ByVal Total As Integer) As Integer
        Dim ret As Integer = 0
        Dim exactPercent As Decimal = 100D * Current / Total
        ret = Convert.ToInt32(exactPercent)
        If ret > 100 Then ret = 100
        If ret < 0 Then ret = 0
        Return ret
    End Function

    ''' <summary>
    ''' Runs on a pool thread and works through Items in order. Any exception ends the loop and is
    ''' stored in clsTools.ErrMSG rather than reaching e.Error, so RunWorkerCompleted judges by that
    ''' message.
    ''' </summary>
    Private Sub BGWUpdates_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BGWUpdates.DoWork
        Dim TempFile As String = clsTools.GetTimeStamp()
        Dim expectedHash As String = ""
        Dim percent As Integer = 0, done As Integer = 0
        Dim Buffer As Byte()
        clsTools.ErrMSG = ""
        Dim itm As clsItem
        Try
            If UPD.IsServiceReady Then
                For Each itm In Items
                    ' done counts the item being handled, so progress after the last item reaches
                    ' 100.
                    done += 1
                    '/////////////////////////////////////////////////////////////////////
                    '// Update languagem, iconsm and other files that do not require
                    '// the current application to be closed during the process.
                    '/////////////////////////////////////////////////////////////////////

                    If itm.IsApp Then
                        Dim fileURL As String, webReq As HttpWebRequest, webResp As HttpWebResponse
                        Dim actualHash As String, objSHA256 As SHA256Managed, hashBytes() As Byte
                        Dim readStrm As IO.FileStream, bytesRead As Integer
                        Dim fileStrm As IO.FileStream
                        ' Unlike the Pro path, the executable comes from the version folder, and
                        ' its hash is requested with the version inside the path and an empty
                        ' version argument.
                        fileURL = UPD.Url.Substring(0, UPD.Url.LastIndexOf("/")) & "/updates/" & mAppName & "/" & mAppVersion & "/" & mAppName & ".exe"
                        webReq = WebRequest.Create(fileURL)
                        webResp = webReq.GetResponse()

                        expectedHash = UPD.GetFileHash(mAppName, mAppVersion & "/" & mAppName & ".exe", True, "")

                        fileStrm = New IO.FileStream(TempFile, IO.FileMode.Create)

                        Do
                            Buffer = New [Byte](4095) {}

                            bytesRead = webResp.GetResponseStream().Read(Buffer, 0, 4096)
                            If bytesRead = 0 Then
                                Exit Do
                            End If

                            fileStrm.Write(Buffer, 0, bytesRead)
                        Loop
                        webResp.GetResponseStream().Close()

                        fileStrm.Close()
                        System.Threading.Thread.Sleep(1000)

                        objSHA256 = New SHA256Managed
                        readStrm = IO.File.OpenRead(TempFile)
                        hashBytes = objSHA256.ComputeHash(readStrm)
                        actualHash = BitConverter.ToString(hashBytes).Replace("-", String.Empty)
                        readStrm.Close()
                        If expectedHash.Equals(actualHash) = False Then
                            IO.File.Delete(TempFile)
                            Throw New Exception("File is corrupt.")
                        End If

                        ' Same order as the Pro path: verify, stop the app, then replace.
                        FindAndStopProcess()
                        System.Threading.Thread.Sleep(1000)

                        If IO.File.Exists(mAppName & ".exe") Then IO.File.Delete(mAppName & ".exe")
                        IO.File.Move(TempFile, mAppName & ".exe")

                        percent = GetPercent(done, Items.Count)
                        UpdateProgress(percent)
                    Else
                        Dim webReq As HttpWebRequest, webResp As HttpWebResponse
                        Dim fileURL As String, objSHA256 As SHA256Managed
                        Dim hashBytes() As Byte, actualHash As String
                        Dim fileStrm As IO.FileStream, bytesRead As Integer
                        Dim readStrm As IO.FileStream

                        ' Reloading the names from Arguments keeps the URL and ResourcePath based
                        ' on the original arguments.
                        mAppName = Arguments(0).Replace("App:", "")
                        mAppVersion = Arguments(1).Replace("Ver:", "")
                        ' itm.Text is used as the resource file name; ResourcePath rejects it
                        ' before download if it points outside the resources folder.
                        Dim resPath As String = ResourcePath(itm.Text)
                        fileURL = UPD.Url.Substring(0, UPD.Url.LastIndexOf("/")) & "/updates/" & mAppName & "/" & mAppVersion & "/" & itm.Text

                        webReq = WebRequest.Create(fileURL)
                        webResp = webReq.GetResponse()

                        expectedHash = UPD.GetFileHash(mAppName, itm.Text, False, mAppVersion)

                        fileStrm = New IO.FileStream(TempFile, IO.FileMode.Create)

                        Do
                            Buffer = New [Byte](4095) {}

                            bytesRead = webResp.GetResponseStream().Read(Buffer, 0, 4096)
                            If bytesRead = 0 Then
                                Exit Do
                            End If

                            fileStrm.Write(Buffer, 0, bytesRead)
                        Loop
                        webResp.GetResponseStream().Close()

                        fileStrm.Close()
                        System.Threading.Thread.Sleep(1000)

                        objSHA256 = New SHA256Managed
                        readStrm = IO.File.OpenRead(TempFile)
                        hashBytes = objSHA256.ComputeHash(readStrm)
                        actualHash = BitConverter.ToString(hashBytes).Replace("-", String.Empty)
                        readStrm.Close()
                        If expectedHash.Equals(actualHash) = False Then
                            IO.File.Delete(TempFile)
                            Throw New Exception("File is corrupt.")
                        End If
                        System.Threading.Thread.Sleep(1000)

                        If IO.File.Exists(resPath) Then IO.File.Delete(resPath)
                        IO.File.Move(TempFile, resPath)

                        percent = GetPercent(done, Items.Count)
                        UpdateProgress(percent)
                    End If
                    System.Threading.Thread.Sleep(500)
                Next
                ' Reached only after every item was installed.
                PROG.IsUpdating = False
            Else
                Throw New System.Exception("The web service is not available.")
            End If
        Catch ex As Exception
            clsTools.ErrMSG = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' On success it restarts &lt;app&gt;.exe from the current directory if present; either way
    ''' Application.Exit ends the loop in Main, which then releases the mutex.
    ''' </summary>
    Private Sub BGWUpdates_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGWUpdates.RunWorkerCompleted
        If clsTools.ErrMSG.Length = 0 Then
            MsgBox("Updates successfully completed.", MsgBoxStyle.Information, "Success")
            If IO.File.Exists(mAppName & ".exe") Then
                Process.Start(mAppName & ".exe")
            End If
            System.Windows.Forms.Application.Exit()
        Else
            MsgBox("The updater has caused an error and will be closed." & vbCrLf & clsTools.ErrMSG, MsgBoxStyle.Exclamation, "Error")
            Application.Exit()
        End If
    End Sub

End Class
