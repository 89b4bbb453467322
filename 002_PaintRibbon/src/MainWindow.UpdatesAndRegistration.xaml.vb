Imports System.IO

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region " Updater "
    'Updater UI
    Private Sub UpdateTextArea(ByVal MSG As String)
        ' When called off the UI thread, this wraps itself in its delegate and runs through the
        ' window's Dispatcher. That re-enters the method on the UI thread, where it takes the
        ' direct branch. Dispatcher.Invoke is synchronous, so the background caller waits until
        ' the text box has been set.
        If txtComments.Dispatcher.Thread Is Threading.Thread.CurrentThread Then
            txtComments.Text = MSG
        Else
            Dim DoAction As New DoUpdateTextArea(AddressOf UpdateTextArea)
            Me.Dispatcher.Invoke(DoAction, New Object() {(MSG)})
        End If
    End Sub
    ''' <summary>
    ''' Same marshalling pattern for the action link's caption. TMR_Elapsed calls it from the timer
    ''' thread, so the Dispatcher branch is the one normally taken there.
    ''' </summary>
    Private Sub UpdateLinkAction(ByVal MSG As String)
        If lnkAction.Dispatcher.Thread Is Threading.Thread.CurrentThread Then
            lnkAction.Content = MSG
        Else
            Dim DoAction As New DoUpdateLinkAction(AddressOf UpdateLinkAction)
            Me.Dispatcher.Invoke(DoAction, New Object() {(MSG)})
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the action link's width. The value is boxed into the Object array and
    ''' unboxed by the delegate on the UI thread.
    ''' </summary>
    Private Sub UpdateLinkActionWidth(ByVal Width As Double)
        If lnkAction.Dispatcher.Thread Is Threading.Thread.CurrentThread Then
            lnkAction.Width = Width
        Else
            Dim DoAction As New DoUpdateLinkActionWidth(AddressOf UpdateLinkActionWidth)
            Me.Dispatcher.Invoke(DoAction, New Object() {(Width)})
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the registration link's caption, used by TMR_Elapsed when it restores the
    ''' links after a wait.
    ''' </summary>
    Private Sub UpdateLinkRegistration(ByVal MSG As String)
        If lnkRegister.Dispatcher.Thread Is Threading.Thread.CurrentThread Then
            lnkRegister.Content = MSG
        Else
            Dim DoAction As New DoUpdateLinkRegistration(AddressOf UpdateLinkRegistration)
            Me.Dispatcher.Invoke(DoAction, New Object() {(MSG)})
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the action link's enabled state.
    ''' </summary>
    Private Sub SetLinkAction(ByVal Enabled As Boolean)
        If lnkAction.Dispatcher.Thread Is Threading.Thread.CurrentThread Then
            lnkAction.IsEnabled = Enabled
        Else
            Dim DoAction As New DoSetLinkAction(AddressOf SetLinkAction)
            Me.Dispatcher.Invoke(DoAction, New Object() {(Enabled)})
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the registration link's enabled state.
    ''' </summary>
    Private Sub SetRegistration(ByVal Enabled As Boolean)
        If lnkRegister.Dispatcher.Thread Is Threading.Thread.CurrentThread Then
            lnkRegister.IsEnabled = Enabled
        Else
            Dim DoAction As New DoSetRegistration(AddressOf SetRegistration)
            Me.Dispatcher.Invoke(DoAction, New Object() {(Enabled)})
        End If
    End Sub

    'Updater 

    Private Sub CheckForUpdater()
        ' Cleared first because BGWUpdates_RunWorkerCompleted treats any non-empty ErrMSG as a
        ' failed step. Every exception in this method ends up there as its message instead of
        ' escaping the worker.
        ErrMSG = ""
        Try
            Dim MyV As Versions
            MyV = Versions.Unknown

            Dim LocalVer As String = ""
            Dim UpdVer As String = ""
            Dim UpdHash As String = ""
            ' The download goes to a separate file named from GetTimeStamp(), so the current
            ' updater is only replaced after the hash check below passes.
            Dim NewUpdater As String = ResourcesFolder & "\" & GetTimeStamp()
            '---------------------------------------------------------------
            'Check if updater is ok before update
            '---------------------------------------------------------------
            If UPD.IsServiceReady Then
                If File.Exists(UpdaterFile) Then
                    LocalVer = FileVersionInfo.GetVersionInfo(UpdaterFile).FileVersion
                Else
                    'No updater, download it
                    LocalVer = "0.0.0.0"
                End If

                ' The server's version and hash for the updater are fetched before any download.
                ' The hash must be uppercase hex without dashes, because it is compared with the
                ' local hash by plain String.Equals.
                UpdVer = UPD.GetFileVersion(UpdaterFile)
                UpdHash = UPD.GetFileHash("", UpdaterFile, True, "")
                ' Only a Newer result leads to a download. Every other result, including Unknown,
                ' goes to the Else branch, which moves straight on to the next worker action.
                MyV = CompareVersions(LocalVer, UpdVer)

                If MyV = Versions.Newer And UpdVer Is Nothing = False Then
                    If UpdVer <> "0.0.0.0" Then
                        UpdateInfoLabel("Downloading new updater version...")
                        System.Threading.Thread.Sleep(1000)
                        Dim UpdaterUrl As String = ""

                        ' The base address is UPD.Url cut at its last slash: for example
                        ' "a/b/Service.asmx" becomes "a/b". The download URL is then
                        ' "a/b/updates/" plus the updater file name.
                        UpdaterUrl = UPD.Url.Substring(0, UPD.Url.LastIndexOf("/"))
                        UpdaterUrl = UpdaterUrl & "/updates/" & UpdaterFile

                        Dim updpacreq As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(UpdaterUrl)

                        ' GetResponse blocks this worker thread, and an HTTP error status throws a
                        ' WebException. That exception is caught below and becomes ErrMSG.
                        Dim updpacres As Net.HttpWebResponse = updpacreq.GetResponse
                        Dim stream As IO.FileStream = New IO.FileStream(NewUpdater, IO.FileMode.Create)
                        ' Copies the body in 4096-byte chunks until Read returns 0 at end of
                        ' stream. Only the first read bytes of each buffer are written, because
                        ' the last chunk is usually partial.
                        Do
                            Dim read As Integer
                            Dim fbuffer(4095) As Byte

                            read = updpacres.GetResponseStream.Read(fbuffer, 0, 4096)

                            If read = 0 Then Exit Do
                            stream.Write(fbuffer, 0, read)
                        Loop
                        ' Both streams are closed before hashing, so the file is fully written and
                        ' can be reopened for reading.
                        updpacres.GetResponseStream.Close()
                        stream.Close()

                        System.Threading.Thread.Sleep(1000)
                        '--------------------------------------------------------------------
                        'Check Downloaded file integrity before replacing it!
                        '--------------------------------------------------------------------
                        Dim sha256 As New System.Security.Cryptography.SHA256Managed
                        ' The SHA-256 is taken over the whole downloaded file.
                        ' BitConverter.ToString yields "AB-CD-…" and the Replace strips the
                        ' dashes, leaving 64 uppercase hex characters to compare with UpdHash.
                        Dim fs As FileStream = File.OpenRead(NewUpdater)
                        Dim Hash() As Byte = sha256.ComputeHash(fs)
                        Dim strhash As String = BitConverter.ToString(Hash).Replace("-", String.Empty)
                        fs.Close()
                        '--------------------------------------------------------------------
                        'Compare Original hash with downloaded file
                        '--------------------------------------------------------------------
                        If UpdHash.Equals(strhash) = False Then
                            ' On a mismatch the downloaded copy is deleted, so a bad download
                            ' never replaces the updater. The thrown message reaches the UI
                            ' through ErrMSG.
                            File.Delete(NewUpdater)
                            Throw New Exception("File is corrupt.")
                        End If
                        '--------------------------------------------------------------------
                        'Replace updater
                        '--------------------------------------------------------------------
                        If IO.File.Exists(UpdaterFile) Then IO.File.Delete(UpdaterFile)
                        ' The old updater is deleted first because File.Move throws when the
                        ' destination already exists.
                        IO.File.Move(NewUpdater, UpdaterFile)
                        '-------------------------------------------------------------------

                        If IsRegistered Then
                            ' With the updater now current, the next step depends on registration.
                            ' BGWUpdates_RunWorkerCompleted then either launches the pro download
                            ' (DownloadProVersion) or reruns the worker to check for updates
                            ' (CheckForUpdates).
                            UpdateInfoLabel("Downloading pro version... Please wait")
                            mAction = WorkerActions.DownloadProVersion
                        Else
                            UpdateInfoLabel("Checking for updates... Please wait")
                            mAction = WorkerActions.CheckForUpdates
                        End If
                    End If
                Else
                    ' The same choice is made when no newer updater is available, so a current
                    ' updater goes straight to the next step.
                    If IsRegistered Then
                        UpdateInfoLabel("Downloading pro version... Please wait")
                        mAction = WorkerActions.DownloadProVersion
                    Else
                        UpdateInfoLabel("Checking for updates... Please wait")
                        mAction = WorkerActions.CheckForUpdates
                    End If
                End If
            Else
                ' Thrown so that an unavailable service reaches the completion handler through
                ' ErrMSG, like any other failure.
                Throw New Exception("Service is currently not available.")
            End If
        Catch ex As Exception
            ' Exceptions must not leave DoWork here, because the completion handlers read ErrMSG,
            ' not e.Error.
            ErrMSG = ex.Message
        End Try

    End Sub
    ''' <summary>
    ''' Runs on the worker thread and branches on mRegAction. ErrMSG is the same field the update
    ''' worker uses, so the two workers' results share one error slot.
    ''' </summary>
    Private Sub BGWRegister_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BGWRegister.DoWork
        ErrMSG = ""
        If mRegAction = RegisterActions.SendRegistration Then

            Try
                'Send registration
                If UPD.IsServiceReady Then
                    ' The completion handler reads dsRegistration. When the service is not ready,
                    ' dsRegistration keeps its previous value and ErrMSG stays empty.
                    dsRegistration = UPD.RegisterApp(RegNum, PSW)
                Else
                    UpdateInfoLabel("Service unavailable.")
                End If
            Catch ex As Exception
                ErrMSG = ex.Message
            End Try

        ElseIf mRegAction = RegisterActions.GetRemInstalls Then

            Dim CurLIC As String = ""
            Dim lic As DataRow = Nothing
            ' The license file is the product name with a .lic extension, inside the resources
            ' folder; the same path is rebuilt in the completion handler.
            CurLIC = ResourcesFolder & "\" & My.Application.Info.ProductName & ".lic"

            Try
                If File.Exists(CurLIC) Then
                    dsLIC = LoadAndDecryptLIC(CurLIC)
                    ' Only the first row of the License table is used. A missing table or row
                    ' throws, and the exception is caught into ErrMSG.
                    lic = dsLIC.Tables("License").Rows(0)
                    ' RemInstalls is set here on the worker thread and shown by the completion
                    ' handler on the UI thread.
                    RemInstalls = UPD.RemainingInstallations(lic("RegNum"), PSW)
                Else
                    UpdateInfoLabel("License file not found!")
                End If
            Catch ex As Exception
                ErrMSG = ex.Message
            End Try
        End If
    End Sub

    'Registration
    Private Sub BGWRegister_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGWRegister.RunWorkerCompleted
        ' Runs on the UI thread, so controls are set directly. A click starts with mRegAction at
        ' Idle; DoWork does nothing for Idle, and this handler then switches to SendRegistration
        ' and restarts the worker for the real call.
        If ErrMSG.Length = 0 Then
            If mRegAction = RegisterActions.Idle Then
                lblInfo.Content = "Sending registration"
                lblInfo2.Content = "Sending registration"
                ' The worker is restarted from inside its own completion handler. This works
                ' because RunWorkerCompleted is raised after the worker is no longer busy.
                mRegAction = RegisterActions.SendRegistration
                BGWRegister.RunWorkerAsync()

            ElseIf mRegAction = RegisterActions.GetRemInstalls Then
                ' Reset to Idle before showing the count, so the next click starts the
                ' registration chain from its first step.
                mRegAction = RegisterActions.Idle

                lblInfo.Content = "You have " & RemInstalls & " installation(s) left"
                lblInfo2.Content = "You have " & RemInstalls & " installation(s) left"
                lnkRegister.IsEnabled = True

            ElseIf mRegAction = RegisterActions.SendRegistration Then

                ' Reset to Idle before the result is inspected, so every outcome below leaves the
                ' chain ready to be restarted.
                mRegAction = RegisterActions.Idle

                If dsRegistration IsNot Nothing Then
                    If dsRegistration.Tables("tblReg").Rows.Count > 0 Then

                        Try
                            Dim currow As DataRow = dsRegistration.Tables("tblReg").Rows(0)
                            Dim CurLIC As String = ""
                            CurLIC = ResourcesFolder & "\" & My.Application.Info.ProductName & ".lic"

                            ' Success is converted implicitly to Boolean. A DBNull or non-boolean
                            ' value throws, which the Catch turns into "Error!".
                            If currow("Success") Then
                                If File.Exists(CurLIC) Then
                                    dsLIC = LoadAndDecryptLIC(CurLIC)
                                    ' currow is reused for the License row. The entered number is
                                    ' written into it and the file is rewritten through
                                    ' EncryptAndSaveLIC.
                                    currow = dsLIC.Tables("License").Rows(0)
                                    currow("RegNum") = txtRegNum.Text
                                    EncryptAndSaveLIC(CurLIC)
                                    IsRegistered = True
                                    lblInfo.Content = "Registered"
                                    lblInfo2.Content = "Registered"
                                    ' After this change, lnkRegister_Click takes its registered
                                    ' branch, which starts the update chain at StopProcess.
                                    lnkRegister.Content = "Click to Download Registered Version"
                                    lnkRegister.IsEnabled = True
                                Else
                                    lblInfo.Content = "License file not found!"
                                    lblInfo2.Content = "License file not found!"
                                End If
                            Else
                                ' The server's own message is shown in both labels. The
                                ' manual-registration picture is offered only while the app is
                                ' still unregistered.
                                lblInfo.Content = currow("MSG")
                                lblInfo2.Content = currow("MSG")
                                If IsRegistered = False Then
                                    AskForManualRegistration()
                                End If
                            End If
                        Catch ex As Exception
                            ' Any failure while reading the result or rewriting the license shows
                            ' "Error!" and offers manual registration.
                            lblInfo.Content = "Error!"
                            lblInfo2.Content = "Error!"
                            If IsRegistered = False Then
                                AskForManualRegistration()
                            End If
                        End Try
                    Else
                        lblInfo.Content = "Error!"
                        lblInfo2.Content = "Error!"
                        If IsRegistered = False Then
                            AskForManualRegistration()
                        End If
                    End If
                Else
                    lblInfo.Content = "Error!"
                    lblInfo2.Content = "Error!"
                    If IsRegistered = False Then
                        AskForManualRegistration()
                    End If
                End If
            End If
        Else
            ' A non-empty ErrMSG from DoWork shows the same error and offers manual registration.
            lblInfo.Content = "Error!"
            lblInfo2.Content = "Error!"
            If IsRegistered = False Then
                AskForManualRegistration()
            End If
        End If
    End Sub

    'Updates
    Private Sub BGWUpdates_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BGWUpdates.DoWork


        ' Each DoWork runs one step picked by mAction, and the completion handler chooses the next
        ' step and restarts the worker. The path runs StopProcess, then CheckUpdater, then
        ' CheckForUpdates or DownloadProVersion.
        If mAction = WorkerActions.StopProcess Then
            FindAndStopProcess()
        ElseIf mAction = WorkerActions.CheckUpdater Then
            CheckForUpdater()

        ElseIf mAction = WorkerActions.CheckForUpdates Then

            ' The completion handler reruns the worker, with no change to mAction, whenever
            ' mAction is still CheckForUpdates and ErrMSG is empty.
            CheckForUpdates()

        ElseIf mAction = WorkerActions.UpdatesChecked Then

            ' Only when updates were found does this step move to StartUpdater, which the
            ' completion handler then launches. Otherwise the state stays UpdatesChecked.
            If UpdatesFound = True Then
                mAction = WorkerActions.StartUpdater
            End If

        ElseIf mAction = WorkerActions.DownloadProVersion Then

            ' DownloadProVersion passes straight through to StartUpdater, so the completion
            ' handler starts the updater with ShowAndDownloadUpdates.
            mAction = WorkerActions.StartUpdater
        End If
    End Sub
    Private Sub BGWUpdates_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGWUpdates.RunWorkerCompleted

        ' The whole chain stops on the first step that left a message in ErrMSG; the Else branch
        ' at the end resets the links.
        If ErrMSG.Length = 0 Then

            If mAction = WorkerActions.StopProcess Then

                ' After the stop step the updater is checked next, and the worker is restarted for
                ' it.
                mAction = WorkerActions.CheckUpdater
                BGWUpdates.RunWorkerAsync()
            ElseIf mAction = WorkerActions.CheckForUpdates Then

                If ErrMSG.Length = 0 Then
                    BGWUpdates.RunWorkerAsync()
                Else
                    lnkAction.IsEnabled = False
                    lnkRegister.IsEnabled = lnkAction.IsEnabled
                    lnkAction.Content = "Check for Updates"
                    lnkAction.Width = 150
                    UpdateInfoLabel("Error! Try again later.")
                    Wait(2)
                End If

            ElseIf mAction = WorkerActions.UpdatesChecked Then

                If ErrMSG.Length = 0 Then
                    UpdateInfoLabel("")
                    ' With updates found the link is enabled. Clicking it while mAction is still
                    ' UpdatesChecked reruns the worker, and DoWork then moves to StartUpdater.
                    If UpdatesFound = True Then
                        lnkAction.IsEnabled = True
                        lnkRegister.IsEnabled = lnkAction.IsEnabled
                        lnkAction.Content = "New updates found! Click to download."
                        lnkAction.Width = 230
                        UpdateInfoLabel("")
                    Else
                        ' With no updates, Wait(2) lets TMR_Elapsed restore both links and set
                        ' mAction back to Idle once the countdown ends.
                        lnkAction.Content = "Check for updates"
                        lnkAction.Width = 150
                        UpdateInfoLabel("")
                        Wait(2)
                    End If
                Else
                    lnkAction.IsEnabled = False
                    lnkRegister.IsEnabled = True
                    lnkAction.Content = "Check for updates"
                    lnkAction.Width = 150
                    UpdateInfoLabel("Error! Try again later.")
                    Wait(2)
                End If

            ElseIf mAction = WorkerActions.StartUpdater Then

                If ErrMSG.Length = 0 Then
                    Try
                        ' The reminder file in the resources folder is removed before the updater
                        ' is launched.
                        If File.Exists(ResourcesFolder & "\reminder") Then File.Delete(ResourcesFolder & "\reminder")
                        lnkAction.Content = "Starting updater"
                        lnkAction.IsEnabled = False
                        lnkRegister.IsEnabled = lnkAction.IsEnabled
                        ' IsWaiting is cleared so TMR_Elapsed uses its process-watching branch
                        ' instead of the countdown.
                        IsWaiting = False
                        ' The updater gets three space-separated arguments: App: with the product
                        ' name, Ver: with the assembly Description (not its version number), and
                        ' Act:ShowAndDownloadUpdates.
                        UpdaterProcess = Process.Start("Updater.exe", "App:" & My.Application.Info.ProductName & " Ver:" & My.Application.Info.Description & " Act:ShowAndDownloadUpdates")
                        ' Set after a successful start, so TMR_Elapsed polls
                        ' UpdaterProcess.HasExited on each tick.
                        CheckUpdaterIsAlive = True
                    Catch ex As Exception
                        lnkAction.IsEnabled = False
                        lnkRegister.IsEnabled = True
                        lnkAction.Content = "Check for updates"
                        lnkAction.Width = 150
                        UpdateInfoLabel("Error! Try again later.")
                        Wait(2)
                    End Try
                Else
                    lnkAction.IsEnabled = False
                    lnkRegister.IsEnabled = True
                    lnkAction.Content = "Check for updates"
                    lnkAction.Width = 150
                    UpdateInfoLabel("Error! Try again later.")
                    Wait(2)
                End If

            ElseIf mAction = WorkerActions.DownloadProVersion Then

                '-------------------signal updater to download updates------------------------------------------
                Try
                    ' Both links stay disabled while the pro catalog is fetched and the updater is
                    ' started.
                    lnkAction.IsEnabled = False
                    lnkRegister.IsEnabled = lnkAction.IsEnabled
                    IsWaiting = False
                    '-----------------------------------------------------------------------------------
                    ' Write downloads.xsd file with info of updates
                    '-----------------------------------------------------------------------------------
                    Dim UpdDS As DataSet = Nothing
                    Dim UpdDT As DataTable = Nothing
                    Dim ResDT As DataTable = Nothing
                    Dim UpdDR As DataRow = Nothing
                    Dim DecVer As clsTools.Versions = clsTools.Versions.Unknown
                    Dim IsUpdNeeded As Boolean = False
                    Dim FI As FileInfo = Nothing
                    Dim FileModDate As Long = 0

                    ' Asks the service for the Pro catalog. tblApp's first row holds the
                    ' application version, which is compared with the running assembly version;
                    ' tblRes lists the resource files.
                    UpdDS = UPD.CheckForUpdates(My.Application.Info.ProductName, PaintRibbon.UPD.ApplicationTypes.Pro, True, PSW)

                    If UpdDS Is Nothing = False Then
                        UpdDT = UpdDS.Tables("tblApp")
                        ResDT = UpdDS.Tables("tblRes")
                        DecVer = CompareVersions(My.Application.Info.Version.ToString(), UpdDT.Rows(0).Item("Version"))
                        '----------------------------------------------------------
                        'Get first Resource that Needs Update and quit Loop
                        '----------------------------------------------------------
                        For Each UpdDR In ResDT.Rows
                            ' A resource needs an update if its file is missing or its ModDate is
                            ' larger than the local LastWriteTime as a FILETIME. For example,
                            ' ModDate 133000000000000000 against a local 132900000000000000 needs
                            ' one. The scan stops at the first such resource.
                            If File.Exists(ResourcesFolder & "\" & UpdDR("ResFile")) Then
                                FI = New FileInfo(ResourcesFolder & "\" & UpdDR("ResFile"))
                                FileModDate = FI.LastWriteTime.ToFileTime
                                If CLng(UpdDR("ModDate")) > FileModDate Then
                                    IsUpdNeeded = True
                                    Exit For
                                End If
                            Else
                                IsUpdNeeded = True
                                Exit For
                            End If
                        Next
                        ' downloads.xsd is written, as XML data with an inline schema, only when a
                        ' resource or the application itself is newer. The updater is started
                        ' either way.
                        If IsUpdNeeded Or DecVer = clsTools.Versions.Newer Then
                            UpdDS.WriteXml(ResourcesFolder & "\" & "downloads.xsd", XmlWriteMode.WriteSchema)
                        End If
                    End If

                    '-----------------------------------------------------------------------------------------
                    UpdaterProcess = Process.Start("Updater.exe", "App:" & My.Application.Info.ProductName & " Ver:" & My.Application.Info.Description & " Act:DownloadProVersion")
                    ' Set after the launch, so TMR_Elapsed starts watching for the updater to
                    ' exit.
                    CheckUpdaterIsAlive = True
                Catch ex As Exception
                    ' Any exception from the catalog call, the file write or Process.Start resets
                    ' the links and starts the two-tick wait.
                    lnkAction.IsEnabled = False
                    lnkRegister.IsEnabled = True
                    lnkAction.Content = "Check for updates"
                    lnkAction.Width = 150
                    UpdateInfoLabel("Error! Try again later.")
                    Wait(2)
                End Try
            End If
        Else
            ' Reached whenever the finished step left a message in ErrMSG.
            lnkAction.IsEnabled = False
            lnkRegister.IsEnabled = True
            lnkAction.Content = "Check for updates"
            lnkAction.Width = 150
            UpdateInfoLabel("Error! Try again later.")
            Wait(2)
        End If
    End Sub
    ''' <summary>
    ''' Starts the countdown kept by TMR_Elapsed. For example, Wait(2) counts 2 to 1 and 1 to 0 on
    ''' two ticks, and the third tick restores the links and sets mAction to Idle.
    ''' </summary>
    Private Sub Wait(ByVal Seconds As Integer)
        mSeconds = Seconds
        IsWaiting = True
    End Sub

    ''' <summary>
    ''' Only shows the picture; picManualReg_MouseUp hides it again and opens the manual
    ''' registration form.
    ''' </summary>
    Private Sub AskForManualRegistration()
        picManualReg.Visibility = Windows.Visibility.Visible
    End Sub


    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a pool thread unless it is given a
    ''' SynchronizingObject, so link changes here go through the Dispatcher helpers. The countdown
    ''' has priority over watching the updater process.
    ''' </summary>
    Private Sub TMR_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TMR.Elapsed
        If IsWaiting = True Then
            If mSeconds > 0 Then
                mSeconds -= 1
            Else
                ' In the registered branch the register link gets the download caption. Both links
                ' still end up enabled because of the two calls after the If.
                If IsRegistered Then
                    SetLinkAction(False)
                    UpdateLinkRegistration("Click to Download Registered Version")
                    SetRegistration(True)
                Else
                    UpdateLinkRegistration("Register now")
                    UpdateLinkAction("Check for updates")
                End If
                SetLinkAction(True)
                SetRegistration(True)
                IsWaiting = False
                ' Back to Idle, so lnkAction_Click and the automatic check can start a new chain
                ' at StopProcess.
                mAction = WorkerActions.Idle

            End If
        ElseIf CheckUpdaterIsAlive = True AndAlso UpdaterProcess IsNot Nothing Then
            ' Once the updater process has exited, the watch is dropped, "Update cancelled" is
            ' shown and a two-tick wait restores the links.
            If UpdaterProcess.HasExited Then
                UpdaterProcess = Nothing
                CheckUpdaterIsAlive = False
                UpdateInfoLabel("Update cancelled")
                Wait(2)
            Else
                UpdateInfoLabel("Downloading Latest PaintRibbon Version Now...")
            End If
        End If
    End Sub

    Private Sub lnkAction_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles lnkAction.Click

        ' A manual click clears IsAutoChecking. The click starts the worker only from Idle or
        ' UpdatesChecked, so it does nothing while a chain is running.
        IsAutoChecking = False
        lnkAction.IsEnabled = False
        lnkRegister.IsEnabled = False
        If mAction = WorkerActions.Idle Then
            mAction = WorkerActions.StopProcess
            BGWUpdates.RunWorkerAsync()
        ElseIf mAction = WorkerActions.UpdatesChecked Then
            BGWUpdates.RunWorkerAsync()
        End If
    End Sub

    Private Sub lnkRegister_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles lnkRegister.Click
        ' An unregistered user starts the registration chain at Idle. A registered user starts the
        ' update chain at StopProcess, whose updater check then picks DownloadProVersion.
        If IsRegistered = False Then
            lnkRegister.IsEnabled = False
            txtRegNum.IsEnabled = False

            mRegAction = RegisterActions.Idle
            RegNum = txtRegNum.Text
            BGWRegister.RunWorkerAsync()
        Else
            lnkRegister.IsEnabled = False
            mAction = WorkerActions.StopProcess
            BGWUpdates.RunWorkerAsync()
        End If
    End Sub
    Private Sub txtRegNum_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtRegNum.TextChanged
        ' The register link is enabled only when the trimmed text is exactly 32 characters.
        ' Non-empty text is rewritten trimmed and uppercased, and the caret is moved to its end.
        lnkRegister.IsEnabled = (Trim(txtRegNum.Text).Length = 32)
        If Trim(txtRegNum.Text).Length > 0 Then
            txtRegNum.Text = UCase(Trim(txtRegNum.Text))
            txtRegNum.SelectionStart = Trim(txtRegNum.Text).Length
        End If
    End Sub
#End Region

    Private Sub picManualReg_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles picManualReg.MouseUp
        ' ShowDialog is modal, so this handler returns only after the manual registration form
        ' closes.
        picManualReg.Visibility = Visibility.Hidden
        fManualReg = New frmManualReg
        fManualReg.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
        fManualReg.ShowDialog()

    End Sub

    Private Sub TMRUPD_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TMRUPD.Elapsed
        ' The countdown runs only for intervals strictly between EveryStartup and Never. Each tick
        ' lowers MinutesElapsed by one, and at zero an automatic check starts the same way
        ' lnkAction_Click does.
        If UpdatingInterval < UpdatesInterval.Never And UpdatingInterval > UpdatesInterval.EveryStartup Then
            If MinutesElapsed > 0 Then
                MinutesElapsed -= 1
            Else
                'Start automatic check
                IsAutoChecking = True
                If mAction = WorkerActions.Idle Then
                    mAction = WorkerActions.StopProcess
                    ' RunWorkerAsync is invoked on the UI thread so that the completion handler,
                    ' which sets controls directly, is raised on that thread.
                    Dispatcher.Invoke(New Action(AddressOf BGWUpdates.RunWorkerAsync))
                ElseIf mAction = WorkerActions.UpdatesChecked Then
                    Dispatcher.Invoke(New Action(AddressOf BGWUpdates.RunWorkerAsync))
                End If
            End If
        End If
    End Sub

    Private Sub frmMain_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        ' The window's position and render size are copied into fields on every resize.
        MeTop = Me.Top
        MeLeft = Me.Left
        MeSize = Me.RenderSize
    End Sub

    Private Sub frmMain_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        SaveUpdatesInterval()
    End Sub


    ''' <summary>
    ''' Loads the update settings file, or creates an empty one, and keeps exactly one working row.
    ''' It applies the checked interval, writes the file back, then updates the interval fields and
    ''' the countdown timer.
    ''' </summary>
    Private Sub UpdateInterval()
        ErrMSG = ""
        Dim UpdDR As DataRow = Nothing
        Dim UpdDT As DataTable = Nothing
        Try

            ' An existing file gives its first row, or a newly added row if the table is empty. A
            ' missing file gives a fresh dataset with one new row.
            If File.Exists(UpdatesFile) Then
                dsUPD = New dsUpdates
                dsUPD.ReadXml(UpdatesFile, XmlReadMode.ReadSchema)
                UpdDT = dsUPD.Tables("tblUpdates")
                If UpdDT.Rows.Count > 0 Then
                    UpdDR = UpdDT.Rows(0)
                Else
                    UpdDR = UpdDT.NewRow()
                    UpdDT.Rows.Add(UpdDR)
                End If
            Else
                dsUPD = New dsUpdates
                UpdDT = dsUPD.Tables("tblUpdates")
                UpdDR = UpdDT.NewRow()
                UpdDT.Rows.Add(UpdDR)
            End If

            ' The first checked option in this order wins. If none is checked, the row keeps its
            ' loaded values and is still written back.
            If chkOnStartUp.IsChecked Then
                UpdDR("MinutesElapsed") = 0
                UpdDR("MinutesToCount") = 0
                fMain.ResetMinutesElapsed(UpdDR("MinutesElapsed"))
                UpdDR("Interval") = UpdatesInterval.EveryStartup
            ElseIf chkDaily.IsChecked Then
                ' One day is 60 × 24 = 1440 minutes, which is both the starting countdown and the
                ' reset value.
                UpdDR("MinutesElapsed") = (60 * 24) '1440
                UpdDR("MinutesToCount") = (60 * 24) '1440
                fMain.ResetMinutesElapsed(UpdDR("MinutesElapsed"))
                UpdDR("Interval") = UpdatesInterval.Dayly
            ElseIf chkWeekly.IsChecked Then
                ' One week is 60 × 24 × 7 = 10080 minutes.
                UpdDR("MinutesElapsed") = (60 * 24 * 7) '10080
                UpdDR("MinutesToCount") = (60 * 24 * 7) '10080
                fMain.ResetMinutesElapsed(UpdDR("MinutesElapsed"))
                UpdDR("Interval") = UpdatesInterval.Weekly
            ElseIf chkMonthly.IsChecked Then
                ' A month is counted as 30 days: 60 × 24 × 30 = 43200 minutes.
                UpdDR("MinutesElapsed") = (60 * 24 * 30) '43200
                UpdDR("MinutesToCount") = (60 * 24 * 30) '43200
                fMain.ResetMinutesElapsed(UpdDR("MinutesElapsed"))
                UpdDR("Interval") = UpdatesInterval.Monthly
            ElseIf chkNever.IsChecked Then
                UpdDR("MinutesElapsed") = 0
                UpdDR("MinutesToCount") = 0
                fMain.ResetMinutesElapsed(UpdDR("MinutesElapsed"))
                UpdDR("Interval") = UpdatesInterval.Never
            End If
            ' The file is written before the fields change, so a failed write leaves
            ' UpdatingInterval and the timer as they were and shows the message box.
            dsUPD.WriteXml(UpdatesFile, XmlWriteMode.WriteSchema)
            UpdatingInterval = UpdDR("Interval")
            MinutesToCount = UpdDR("MinutesToCount")
            ' The countdown timer runs only for an unregistered app with a Daily, Weekly or
            ' Monthly setting. For example, Weekly and unregistered enables it, and Weekly and
            ' registered disables it.
            TMRUPD.Enabled = Not IsRegistered AndAlso UpdatingInterval > UpdatesInterval.EveryStartup AndAlso UpdatingInterval < UpdatesInterval.Never

        Catch ex As Exception
            ErrMSG = ex.Message
        End Try
        If ErrMSG.Length > 0 Then
            MsgBox(ErrMSG, MsgBoxStyle.Exclamation, "Error")
        End If
    End Sub


End Class
