#Region "Imports "

Imports System.ComponentModel
Imports Fluent
Imports System.IO
Imports System.IO.Compression
Imports System
Imports System.Timers
Imports System.Drawing.Imaging
Imports System.Windows
Imports Microsoft.Win32
Imports System.Windows.Input
Imports System.Drawing.Printing
Imports System.Data
Imports System.Threading
Imports System.Windows.Threading
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Imports System.Windows.Media.Animation
Imports System.Windows.Shapes

#End Region


Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region "Initialize"

    Private Sub Initialize()
        Dim LICfile As String = ""
        Dim LICROW As DataRow = Nothing
        Dim SettingsTable As DataTable = Nothing
        ErrMSG = ""

        Try

            ' TMR ticks every second and starts enabled; TMRUPD (60 seconds) and TMRDELAY (1
            ' second) are created disabled and are started only elsewhere, for example TMRDELAY
            ' when the reminder popup is armed below.
            TMR = New System.Timers.Timer
            TMRUPD = New System.Timers.Timer
            TMRDELAY = New System.Timers.Timer

            BGWUpdates = New System.ComponentModel.BackgroundWorker
            BGWRegister = New System.ComponentModel.BackgroundWorker

            TMR.Enabled = True
            TMR.Interval = 1000

            TMRUPD.Enabled = False
            TMRUPD.Interval = 60000

            TMRDELAY.Enabled = False
            TMRDELAY.Interval = 1000


            ' Both workers allow progress reports and cancellation, so their work handlers can
            ' report status and stop early.
            BGWUpdates.WorkerReportsProgress = True
            BGWUpdates.WorkerSupportsCancellation = True
            BGWRegister.WorkerReportsProgress = True
            BGWRegister.WorkerSupportsCancellation = True

            lnkRegister.Content = "Register now"

            ' HasPermissions starts True and becomes False only through an
            ' UnauthorizedAccessException, which the permission check after the Try then acts on.
            HasPermissions = True
            RemInstalls = 0

            ' Registration defaults to unregistered; only a license row that matches the current
            ' hardware sets IsRegistered below.
            IsRegistered = False
            HasPermissions = True
            CheckUpdaterIsAlive = False

            lnkRegister.IsEnabled = False
            lblInfo.Content = ""
            lblInfo2.Content = ""

            'Check for licences
            Dim di As New DirectoryInfo(Directory.GetCurrentDirectory())

            ' Both folders are created before any license or settings file is read or written, so
            ' the paths built below point into existing directories.
            If Not Directory.Exists(SaveFolder) Then
                Directory.CreateDirectory(SaveFolder)
            End If

            If Not Directory.Exists(clsTools.ResourcesFolder) Then
                Directory.CreateDirectory(clsTools.ResourcesFolder)
            End If

            ' The update client gets ServiceURL here; CheckForUpdates later uses it to get version
            ' and resource information.
            UPD = New PaintRibbon.UPD.kaneupd
            UPD.Url = ServiceURL

            ' The license file sits in the resources folder and is named after the product, e.g. a
            ' product named X gives ResourcesFolder\X.lic.
            LICfile = ResourcesFolder & "\" & My.Application.Info.ProductName & ".lic"
            UpdatesFile = SaveFolder & "\" & "updates.xsd"

            ' Hardware identity is read once and used both to match an existing license and to
            ' fill a new one.
            HW = GetHardware()
            If File.Exists(LICfile) Then ' if an installation is found...
                ' LoadAndDecryptLIC catches its own exceptions and leaves the message in ErrMSG;
                ' if it returns Nothing, the next line throws and the general handler below
                ' reports the error.
                dsLIC = LoadAndDecryptLIC(LICfile)
                ' Only the first row of the License table is consulted; the creation branch below
                ' writes the file with a single row.
                LICROW = dsLIC.Tables("License").Rows(0)
                ' An empty RegNum means the license was created but never registered, so the copy
                ' stays unregistered.
                If CStr(LICROW.Item("RegNum")).Length > 0 Then
                    ' For a copy run from a removable drive the license is bound to the drive type
                    ' and volume serial instead of the motherboard serials, so the registration
                    ' moves with the drive.
                    If HW.DriveType = "Removable" Then
                        If (LICROW.Item("DriveType") = HW.DriveType) AndAlso (LICROW.Item("DriveSN") = HW.DriveSN) Then 'and registered one
                            txtRegNum.IsEnabled = False
                            lblInfo.Content = "Registered"
                            lblInfo2.Content = "Registered"
                            IsRegistered = True
                            txtRegNum.Text = LICROW.Item("RegNum")
                            lnkRegister.Content = "Show remaining installations"
                            ' The link is moved 50 units left and widened to 168 to fit the longer
                            ' caption.
                            lnkRegister.Margin = New Thickness(lnkRegister.Margin.Left - 50, lnkRegister.Margin.Top, lnkRegister.Margin.Right, lnkRegister.Margin.Bottom)
                            lnkRegister.Width = 168
                            lnkRegister.IsEnabled = True
                        End If
                    Else
                        ' On other drive types the license is bound to the MachineID that
                        ' GetHardware builds from motherboard serial numbers.
                        If LICROW.Item("MachineID") = HW.MachineID Then 'and registered one.
                            txtRegNum.IsEnabled = False
                            lblInfo.Content = "Registered"
                            lblInfo2.Content = "Registered"
                            IsRegistered = True
                            txtRegNum.Text = LICROW.Item("RegNum")
                            lnkRegister.Content = "Show remaining installations"
                            lnkRegister.Margin = New Thickness(lnkRegister.Margin.Left - 50, lnkRegister.Margin.Top, lnkRegister.Margin.Right, lnkRegister.Margin.Bottom)
                            lnkRegister.Width = 168
                            lnkRegister.IsEnabled = True
                        End If
                    End If
                End If

            Else 'if no license is found, a new one will be created.
                ' A fresh license records the current hardware with an empty RegNum, which the
                ' check above treats as unregistered on later starts.
                dsLIC = New lic
                LICROW = dsLIC.Tables("License").NewRow
                LICROW("DriveSN") = HW.DriveSN
                LICROW("DriveType") = HW.DriveType
                LICROW("MachineID") = HW.MachineID
                LICROW("RegNum") = ""
                dsLIC.Tables("License").Rows.Add(LICROW)
                ' EncryptAndSaveLIC writes dsLIC, so the new row must already be added to dsLIC
                ' before this call.
                EncryptAndSaveLIC(LICfile)
            End If

            lnkAction.IsEnabled = True

            ' Registered copies disable the update-check link and offer the registered download
            ' instead; unregistered copies keep update checks available.
            If IsRegistered Then
                lnkAction.IsEnabled = False
                lnkRegister.Content = "Click to Download Registered Version"
                lnkRegister.IsEnabled = True
            Else
                lnkAction.IsEnabled = True
                lnkRegister.Content = "Register now"
                lnkAction.Content = "Check for updates"
                lnkAction.Width = 150
            End If

            ' Update settings persist in updates.xsd in the save folder with the schema embedded,
            ' so ReadXml with ReadSchema restores the column types.
            If File.Exists(UpdatesFile) Then
                dsUPD = New dsUpdates
                dsUPD.ReadXml(UpdatesFile, XmlReadMode.ReadSchema)
                SettingsTable = dsUPD.Tables("tblUpdates")
                If SettingsTable.Rows.Count > 0 Then
                    LICROW = SettingsTable.Rows(0)
                    ' The stored integer is cast back to UpdatesInterval, and MinutesElapsed and
                    ' MinutesToCount restore the update counters.
                    UpdatingInterval = CType(LICROW.Item("Interval"), UpdatesInterval)
                    MinutesElapsed = LICROW.Item("MinutesElapsed")
                    MinutesToCount = LICROW.Item("MinutesToCount")
                Else
                    ' A settings file without rows gets a default row (check at every startup,
                    ' both counters zero), which is written back at once.
                    LICROW = SettingsTable.NewRow
                    LICROW.Item("Interval") = CInt(UpdatesInterval.EveryStartup)
                    LICROW.Item("MinutesElapsed") = 0
                    LICROW.Item("MinutesToCount") = 0
                    MinutesElapsed = 0
                    MinutesToCount = 0
                    SettingsTable.Rows.Add(LICROW)
                    dsUPD.WriteXml(UpdatesFile, XmlWriteMode.WriteSchema)
                End If
            Else
                ' Without a settings file the defaults are applied in memory and a new file is
                ' written, so later starts take the branch above.
                UpdatingInterval = UpdatesInterval.EveryStartup
                MinutesElapsed = 0
                MinutesToCount = 0
                dsUPD = New dsUpdates
                SettingsTable = dsUPD.Tables("tblUpdates")
                LICROW = SettingsTable.NewRow
                LICROW.Item("Interval") = CInt(UpdatesInterval.EveryStartup)
                LICROW.Item("MinutesElapsed") = 0
                LICROW.Item("MinutesToCount") = 0
                SettingsTable.Rows.Add(LICROW)
                dsUPD.WriteXml(UpdatesFile, XmlWriteMode.WriteSchema)
            End If

            ' IsPopulating stays True while the check boxes are set from the stored interval.
            IsPopulating = True
            ' All boxes are cleared first, so exactly one ends up checked when the interval
            ' matches one of the five cases.
            chkOnStartUp.IsChecked = False
            chkDaily.IsChecked = False
            chkWeekly.IsChecked = False
            chkMonthly.IsChecked = False
            chkNever.IsChecked = False

            Select Case UpdatingInterval

                Case UpdatesInterval.EveryStartup
                    chkOnStartUp.IsChecked = True

                Case UpdatesInterval.Dayly
                    chkDaily.IsChecked = True

                Case UpdatesInterval.Weekly
                    chkWeekly.IsChecked = True

                Case UpdatesInterval.Monthly
                    chkMonthly.IsChecked = True

                Case UpdatesInterval.Never
                    chkNever.IsChecked = True

            End Select

            IsPopulating = False

        Catch exc As UnauthorizedAccessException
            HasPermissions = False
        Catch exc As Exception
            ' Other failures disable update checks, keep the register link usable and show an
            ' error text in both info labels.
            ErrMSG = exc.Message
            lnkAction.IsEnabled = False
            lnkRegister.IsEnabled = True
            UpdateInfoLabel("Error! Try again later")

        End Try

        ' On Vista or later the process restarts elevated through VistaSecurity; on older systems
        ' the user is told which files to move, and the window closes.
        If Not HasPermissions Then
            If VistaSecurity.IsVistaOrHigher() Then
                VistaSecurity.RestartElevated()
            Else
                MsgBox("The application has not the required permissions for this folder." & vbCrLf & _
                       "Please move following items to another less restrictive folder:" & vbCrLf & _
                       My.Application.Info.ProductName & ".exe," & vbCrLf & _
                        "Updater.exe (if present)," & vbCrLf & _
                       My.Application.Info.ProductName & ".lic," & vbCrLf & _
                       "and any subfolders to " & My.Application.Info.ProductName, MsgBoxStyle.OkOnly, "Limited permissions")

                Me.Close()
            End If
        End If

        ' ErrMSG can also hold a message left by LoadAndDecryptLIC or EncryptAndSaveLIC, because
        ' they store errors there instead of throwing.
        If ErrMSG.Length > 0 Then
            MsgBox(ErrMSG, MsgBoxStyle.Exclamation, "Error")
        Else


            Try

                If (IsRegistered = True) Then

                    ' The reminder applies only to intervals whose enum value lies strictly
                    ' between EveryStartup and Never.
                    If (UpdatingInterval < UpdatesInterval.Never And UpdatingInterval > UpdatesInterval.EveryStartup) Then
                        ' The reminder file marks an earlier remind-later answer and downloads.xsd
                        ' holds the update list saved by CheckForUpdates; both must exist for the
                        ' popup to be armed.
                        If (File.Exists(clsTools.ResourcesFolder & "\reminder")) Then
                            If (File.Exists(clsTools.ResourcesFolder & "\downloads.xsd")) Then
                                If Not CustomMessageBoxLoaded Then 'Show the remind message
                                    ' With DelaySeconds at 3, the one-second TMRDELAY ticks count
                                    ' it 3 to 2, 2 to 1 and 1 to 0, and the fourth tick calls
                                    ' ShowPopup, roughly four seconds after start.
                                    DelaySeconds = 3
                                    TMRDELAY.Enabled = True
                                    TMRDELAY.Start()
                                End If

                            End If
                        End If
                    End If


                End If

            Catch exc As Exception
                ErrMSG = exc.Message

            End Try

            If ErrMSG.Length > 0 Then
                MsgBox(ErrMSG, MsgBoxStyle.Exclamation, "Error")
            End If

        End If
        ' Cleared again because an exception thrown while the check boxes were being set leaves it
        ' True.
        IsPopulating = False

    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so the countdown and ShowPopup
    ''' run off the UI thread.
    ''' </summary>
    Private Sub TMRDELAY_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TMRDELAY.Elapsed
        If DelaySeconds > 0 Then
            DelaySeconds -= 1
        Else
            ShowPopup()
        End If
    End Sub
    Private Sub ShowPopup()
        ' The timer is stopped before the dialog opens, so later ticks do not call ShowPopup again
        ' while it waits.
        TMRDELAY.Stop()
        TMRDELAY.Enabled = False

        ' The dialog is a WPF window and needs its own STA thread; Join blocks until ShowDialog
        ' returns, so CONF.Result is set when it is read below.
        Dim oThread As New System.Threading.Thread(New ThreadStart(AddressOf ShowCustomMessageBox))
        oThread.SetApartmentState(System.Threading.ApartmentState.STA)
        oThread.Start()
        oThread.Join()

        If CONF.Result = frmMessage.MessageResult.DownloadNow Then
            ' Download Now raises MinutesElapsed to at least 5, removes the reminder marker and
            ' sets mAction to DownloadUpdates for the code that acts on it.
            If MinutesElapsed < 5 Then MinutesElapsed = 5
            If File.Exists(ResourcesFolder & "\reminder") Then
                File.Delete(ResourcesFolder & "\reminder")
            End If
            CONF = Nothing
            ReminderUsed = True
            mAction = WorkerActions.DownloadUpdates

        ElseIf CONF.Result = frmMessage.MessageResult.RemindAndCancel Then
            ' Remind later creates an empty marker file, which Initialize checks on the next
            ' start.
            If Not File.Exists(ResourcesFolder & "\reminder") Then
                File.Create(ResourcesFolder & "\reminder").Close()
            End If

        ElseIf CONF.Result = frmMessage.MessageResult.Cancel Then
            ' Cancel clears ReminderUsed and removes the marker; File.Delete does not throw when
            ' the file is already absent.
            ReminderUsed = False
            File.Delete(ResourcesFolder & "\reminder")

        End If

        ' CONF is released in every case once its result has been read.
        CONF = Nothing


    End Sub

    ''' <summary>
    ''' Builds the hardware identity from the drive holding the current directory: its DriveType
    ''' name, its volume serial from GetVolumeInformation, and the motherboard serial numbers read
    ''' through WMI.
    ''' </summary>
    Private Function GetHardware() As Hardware
        Dim pcdir As String
        Dim drivetodoResult As DriveInfo
        Dim Os As String
        Dim volFlags As Integer
        Dim fileSysFlags As Integer
        Dim vol As Integer
        Dim drivetodo As String

        Dim results As Hardware


        pcdir = Directory.GetCurrentDirectory
        ' GetDirectoryRoot returns a root such as "C:\", which has the same form as
        ' DriveInfo.Name, so the loop can find the matching drive.
        drivetodo = Directory.GetDirectoryRoot(pcdir)

        For Each drivetodoResult In DriveInfo.GetDrives
            If drivetodoResult.Name.Equals(drivetodo) Then
                Dim resolve As String
                Dim returnVal As Integer
                ' Both buffers are filled with 1024 spaces so the API has room to write the volume
                ' name and the file system name.
                resolve = Space$(1024)

                Os = Space$(1024)

                returnVal = GetVolumeInformation(drivetodo, resolve, Len(resolve), vol, volFlags, fileSysFlags, Os, Len(Os))
                ' A zero return means the Win32 call failed, so no volume serial is used.
                If (returnVal = 0) Then
                    Throw New Exception("Error Getting Information")
                End If

                Dim objWMIService, objItem, colItems As Object
                Dim SerialNumber As String = ""

                colItems = Nothing
                objItem = Nothing
                objWMIService = Nothing
                ' Late-bound WMI access through the moniker; the SerialNumber of each
                ' Win32_BaseBoard instance is appended to the ID.
                objWMIService = GetObject("WinMgmts:")
                colItems = objWMIService.InstancesOf("Win32_BaseBoard")

                For Each objItem In colItems
                    SerialNumber = SerialNumber & objItem.SerialNumber
                    If SerialNumber.Length < colItems.Count Then
                        SerialNumber = SerialNumber & ","
                    End If
                Next

                results.MachineID = SerialNumber
                results.DriveType = drivetodoResult.DriveType.ToString()
                results.DriveSN = vol.ToString

                ' Only the first drive whose name matches the root is used.
                Exit For
            End If

        Next

        Return results
    End Function
    ''' <summary>
    ''' Opens the license file, decrypts it with DES using LicKey and IV through a CryptoStream, and
    ''' reads the dataset with its embedded schema; on error the message goes to ErrMSG and retDS is
    ''' returned as it stands, Nothing if the failure came before it was created.
    ''' </summary>
    Function LoadAndDecryptLIC(ByVal LicFile As String) As lic
        Dim retDS As lic = Nothing
        ErrMSG = ""
        Try

            Dim fsInput As FileStream = New FileStream(LicFile, FileMode.Open, FileAccess.Read)
            Dim desencrypt As DESCryptoServiceProvider = New DESCryptoServiceProvider
            Dim csencrypt As CryptoStream = New CryptoStream(fsInput, desencrypt.CreateDecryptor(LicKey, IV), CryptoStreamMode.Read)

            retDS = New lic
            retDS.ReadXml(csencrypt, System.Data.XmlReadMode.ReadSchema)
            csencrypt.Close()

        Catch exc As Exception
            ErrMSG = exc.Message
        End Try
        Return retDS

    End Function

    ''' <summary>
    ''' Counterpart of LoadAndDecryptLIC: writes dsLIC with its schema through a DES encryptor using
    ''' the same LicKey and IV, replacing any existing file; the two must share key and IV for the
    ''' file to be readable later.
    ''' </summary>
    Sub EncryptAndSaveLIC(ByVal LicFile As String)
        Dim csencrypt As CryptoStream
        ErrMSG = ""

        Try

            Dim fsOutput As FileStream = _
                New FileStream(LicFile, _
                                FileMode.Create, FileAccess.Write)
            Dim desencrypt As DESCryptoServiceProvider = _
                New DESCryptoServiceProvider()
            Dim encryptor As ICryptoTransform = _
                desencrypt.CreateEncryptor(LicKey, IV)
            csencrypt = New CryptoStream(fsOutput, _
                                    encryptor, CryptoStreamMode.Write)

            dsLIC.WriteXml(csencrypt, System.Data.XmlWriteMode.WriteSchema)

            ' Closing the CryptoStream writes the final padded block and closes the file stream;
            ' without it the file would be incomplete and could not be decrypted.
            csencrypt.Close()
        Catch exc As UnauthorizedAccessException
            ' Permission errors get the same elevate-or-move handling as in Initialize.
            HasPermissions = False

            If VistaSecurity.IsVistaOrHigher() Then
                VistaSecurity.RestartElevated()
            Else
                MsgBox("The application has not the required permissions for this folder." & vbCrLf & _
                       "Please move following items to another less restrictive folder:" & vbCrLf & _
                       My.Application.Info.ProductName & ".exe," & vbCrLf & _
                        "Updater.exe (if present)," & vbCrLf & _
                       My.Application.Info.ProductName & ".lic," & vbCrLf & _
                       "and any subfolders to " & My.Application.Info.ProductName, MsgBoxStyle.OkOnly, "Limited permissions")

                Me.Close()
            End If

        Catch exc As Exception
            ErrMSG = exc.Message

        End Try

    End Sub
    ''' <summary>
    ''' FindAndStopProcess searches running processes only when this returns True.
    ''' </summary>
    Private Function IsUpdaterPresent() As Boolean
        If File.Exists(UpdaterFile) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Kills a running process whose executable name equals UpdaterFile and whose executable
    ''' folder, looked up through WMI, is the current directory; updater copies started from other
    ''' folders keep running.
    ''' </summary>
    Private Sub FindAndStopProcess()


        ErrMSG = ""


        Try

            UpdateInfoLabel("Checking updater's status...")
            Thread.Sleep(500)
            Dim clsProcess As Process
            Dim ProcessFile = ""
            Dim Location = ""
            Dim curLocation = Directory.GetCurrentDirectory

            If IsUpdaterPresent() Then

                For Each clsProcess In Process.GetProcesses()
                    ProcessFile = clsProcess.ProcessName & ".exe"


                    ' Names are compared case-insensitively, e.g. process name "Updater" becomes
                    ' "updater.exe" and matches an UpdaterFile of "Updater.exe".
                    If LCase(ProcessFile).Equals(LCase(UpdaterFile)) Then
                        'look for the application directory

                        Dim strQuery As String = "Select * from Win32_Process where ProcessId=" & clsProcess.Id

                        ' The query by ProcessId selects the matching Win32_Process instance, and
                        ' its executablepath gives the folder the process was started from.
                        For Each wmiProcess As Object In GetObject("winmgmts:").ExecQuery(strQuery)
                            Location = System.IO.Path.GetDirectoryName(wmiProcess.executablepath)

                            If LCase(Location).Equals(LCase(curLocation)) Then ' The same path mean the instance run from the application base dir
                                'found!
                                clsProcess.Kill()
                                Exit For

                            End If

                        Next

                    End If

                Next

            End If


        Catch exc As Exception
            ErrMSG = exc.Message
        End Try

    End Sub
    ''' <summary>
    ''' Asks the update service for application and resource data, decides whether a newer version
    ''' or a changed resource exists, saves the result to downloads.xsd and reports it through
    ''' UpdateTextArea; during automatic checks it also asks the user whether to download now.
    ''' </summary>
    Private Sub CheckForUpdates()
        Dim IsUpdNeeded As Boolean
        Dim APPTYPE As ApplicationTypes
        Dim RESDataRow As DataRow
        Dim UPDDataset As DataSet = Nothing
        Dim FI As FileInfo
        Dim FileModDate As Long
        Dim ApplicationDataTable As DataTable = Nothing
        Dim ResourcesDataTable As DataTable = Nothing
        Dim lVersion As Versions = Versions.Unknown
        FI = Nothing
        FileModDate = 0

        ErrMSG = ""
        Dim ThreadMessage As String

        Try
            UpdatesFound = False
            ' The old download list is deleted first, so the file exists afterwards only when this
            ' check found something to download.
            Dim downloadsfile = ResourcesFolder & "\downloads.xsd"
            If System.IO.File.Exists(downloadsfile) Then
                System.IO.File.Delete(downloadsfile)
            End If

            ' The edition comes from the assembly description; any other value leaves APPTYPE at
            ' its default.
            If My.Application.Info.Description = "Free" Then
                APPTYPE = ApplicationTypes.Free
            ElseIf My.Application.Info.Description = "Pro" Then
                APPTYPE = ApplicationTypes.Pro
            End If

            UPDDataset = UPD.CheckForUpdates(My.Application.Info.ProductName, APPTYPE, clsTools.DownloadResources, PSW)

            If Not UPDDataset Is Nothing Then

                ApplicationDataTable = UPDDataset.Tables("tblApp")
                ResourcesDataTable = UPDDataset.Tables("tblRes")
                ' CompareVersions gets the running version and the server version; only a Newer
                ' result counts as an application update.
                If ApplicationDataTable.Rows.Count > 0 Then lVersion = CompareVersions(My.Application.Info.Version.ToString, ApplicationDataTable.Rows(0).Item("Version"))
                'Check resources files
                For Each RESDataRow In ResourcesDataTable.Rows
                    If System.IO.File.Exists(ResourcesFolder & "\" & RESDataRow.Item("ResFile")) Then
                        FI = New FileInfo(ResourcesFolder & "\" & RESDataRow.Item("ResFile"))
                        FileModDate = FI.LastWriteTime.ToFileTime
                        If CLng(RESDataRow.Item("ModDate")) <= FileModDate Then
                            Continue For
                        End If
                        IsUpdNeeded = True
                        Exit For
                    End If
                    IsUpdNeeded = True
                    Exit For

                Next
                ThreadMessage = ""
                ' The text area is cleared before the new result is written.
                UpdateTextArea(ThreadMessage)

                If IsUpdNeeded Or lVersion = Versions.Newer Then  'If there is some mod... Or a newer version...

                    UPDDataset.WriteXml(ResourcesFolder & "\downloads.xsd", XmlWriteMode.WriteSchema)
                    ' The details text is built only when the server sent an application row, so
                    ' an update found only in resources leaves the text area empty.
                    If ApplicationDataTable.Rows.Count > 0 Then
                        ThreadMessage = "A new version of " & ApplicationDataTable.Rows(0).Item("Info") & " has been found." & vbCrLf
                        ThreadMessage = ThreadMessage & "Version: " & ApplicationDataTable.Rows(0).Item("Version") & vbCrLf
                        ThreadMessage = ThreadMessage & "Description: " & ApplicationDataTable.Rows(0).Item("Description") & vbCrLf
                        If ResourcesDataTable.Rows.Count > 0 Then
                            ThreadMessage = ThreadMessage & vbCrLf & "Additionally, following resources have been found." & vbCrLf
                            For Each RESDataRow In ResourcesDataTable.Rows
                                ThreadMessage = ThreadMessage & RESDataRow.Item("Info") & vbCrLf
                                ThreadMessage = ThreadMessage & "Description: " & RESDataRow.Item("Description") & vbCrLf & vbCrLf
                            Next

                        End If
                        UpdateTextArea(ThreadMessage)
                    End If
                    mAction = WorkerActions.UpdatesChecked

                    ' The dialog appears only for automatic checks whose interval is not Never;
                    ' manual checks only fill the text area.
                    If IsAutoChecking AndAlso UpdatingInterval < UpdatesInterval.Never Then
                        'get dialog box result
                        Dim oThread As New System.Threading.Thread(New ThreadStart(AddressOf ShowCustomMessageBox))
                        oThread.SetApartmentState(System.Threading.ApartmentState.STA)
                        oThread.Start()
                        oThread.Join()

                        ' The dialog result is handled the same way as in ShowPopup.
                        If CONF.Result = frmMessage.MessageResult.DownloadNow Then
                            If MinutesElapsed < 5 Then MinutesElapsed = 5
                            If System.IO.File.Exists(ResourcesFolder & "\reminder") Then
                                System.IO.File.Delete(ResourcesFolder & "\reminder")
                            End If
                            CONF = Nothing
                            ReminderUsed = True
                            mAction = WorkerActions.DownloadUpdates

                        ElseIf CONF.Result = frmMessage.MessageResult.RemindAndCancel Then
                            If Not System.IO.File.Exists(ResourcesFolder & "\reminder") Then
                                System.IO.File.Create(ResourcesFolder & "\reminder").Close()
                            End If

                        ElseIf CONF.Result = frmMessage.MessageResult.Cancel Then
                            ReminderUsed = False
                            System.IO.File.Delete(ResourcesFolder & "\reminder")

                        End If

                        CONF = Nothing

                    End If
                    UpdatesFound = True

                Else
                    mAction = WorkerActions.UpdatesChecked
                    ThreadMessage = "Your application is up to date."
                    UpdateTextArea(ThreadMessage)
                End If

                ' After every response from the service MinutesElapsed is set to MinutesToCount,
                ' which also replaces the minimum of 5 set after Download Now.
                MinutesElapsed = MinutesToCount

            Else
                ' An empty response is turned into an exception so it is reported through ErrMSG
                ' like any other failure.
                Throw New Exception("No data returned.")
            End If
            mAction = WorkerActions.UpdatesChecked

        Catch exc As Exception
            ErrMSG = exc.Message
        End Try
        ' IsAutoChecking is cleared whether the check succeeded or failed, so the next check
        ' counts as manual unless it is set again.
        IsAutoChecking = False
    End Sub

    ''' <summary>
    ''' Runs on the STA thread that its callers create; sets CustomMessageBoxLoaded, which
    ''' Initialize checks before arming the reminder, and blocks in ShowDialog until the user
    ''' answers.
    ''' </summary>
    Private Sub ShowCustomMessageBox()

        CustomMessageBoxLoaded = True
        CONF = New frmMessage
        CONF.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
        CONF.Topmost = True
        ' Uses the stored MeTop, MeLeft and MeSize values rather than the main window's own
        ' properties, which belong to the UI thread.
        CONF.Top = MeTop
        CONF.Left = MeLeft
        ' For a main window at Top 100, Left 200 with size 900 by 600, this gives Top 100 + 600/3
        ' = 300 and Left 200 + 900/2 = 650.
        CONF.Top = CONF.Top + (MeSize.Height / 3)
        CONF.Left = CONF.Left + (MeSize.Width / 2)

        CONF.ShowDialog()
    End Sub

    ''' <summary>
    ''' Callable from any thread: on the labels' dispatcher thread it sets both labels directly;
    ''' otherwise it calls itself again synchronously through Dispatcher.Invoke with the
    ''' DoUpdateInfoLabel delegate.
    ''' </summary>
    Private Sub UpdateInfoLabel(ByVal MSG As String)

        If lblInfo.Dispatcher.Thread Is Thread.CurrentThread Then
            lblInfo.Content = MSG
            lblInfo2.Content = MSG
        Else

            Dim d = New DoUpdateInfoLabel(AddressOf UpdateInfoLabel)
            Dispatcher.Invoke(d, New Object() {MSG})

        End If

    End Sub
#End Region


End Class
