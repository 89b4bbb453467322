' Loads the AdButton image, keeps the state for update checks and registration, and saves the
' update-check interval. On Loaded, frmMain_Loaded sets fMain and tries ImageFromWeb, which probes
' the URL through CheckURL. If that gives Nothing it falls back to
' readImageFileFromEmbeddedResources. It then calls Initialize and, when IsRegistered is False,
' either starts BGWUpdates at once, starts TMRUPD, or does neither, based on UpdatingInterval.
' SaveUpdatesInterval stores the interval and minute counters in the XML file at UpdatesFile.
Imports Microsoft.Win32
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography
Imports Fluent
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Drawing.Bitmap
Imports System.Windows.Ink
Imports System.Threading
Imports System.Diagnostics

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow
    ''' <summary>
    ''' Held as a field, not a local, so every call to readImageFileFromEmbeddedResources overwrites
    ''' it.
    ''' </summary>
    Private resFilestream As System.IO.Stream

    ''' <summary>
    ''' Gives a new Image whose Source is a BitmapImage for urlPath, or Nothing if the ping, the URL
    ''' probe or image setup fails. The URL is requested once by CheckURL and again when the
    ''' BitmapImage loads it.
    ''' </summary>
    Public Function ImageFromWeb(ByVal urlPath As String) As Image
        Dim NewImage As Image = Nothing
        Try
            ' Returns Nothing without contacting urlPath when google.com cannot be pinged, or the
            ' ping itself fails, so the caller falls back to the embedded image.
            If My.Computer.Network.Ping("google.com") Then
                If Not CheckURL(urlPath) Then Return NewImage
            Else
                Return NewImage
            End If
            Dim b As BitmapImage = New BitmapImage()
            ' UriSource has to be set between BeginInit and EndInit, because EndInit throws when
            ' no source was given.
            b.BeginInit()
            ' RelativeOrAbsolute also accepts relative strings; a malformed one throws here and
            ' the Catch returns Nothing.
            b.UriSource = New Uri(urlPath, UriKind.RelativeOrAbsolute)
            b.EndInit()
            NewImage = New Image()
            NewImage.Source = b
            Return NewImage
        Catch ex As Exception
            Return NewImage
        End Try
    End Function

    ''' <summary>
    ''' Finds the resource by name, so "defaultregister.bmp" becomes MyNamespace &amp;
    ''' ".defaultregister.bmp". It decodes the resource as a BMP and returns its first frame, or
    ''' Nothing if there is no such resource or decoding throws.
    ''' </summary>
    Public Function readImageFileFromEmbeddedResources(ByVal filename As String) As ImageSource
        readImageFileFromEmbeddedResources = Nothing
        Try
            resFilestream = ExeAssembly.GetManifestResourceStream(MyNamespace & "." & filename)
            If Not resFilestream Is Nothing Then
                ' OnLoad reads all pixels into memory while the decoder is built, so the returned
                ' frame stays valid after the Finally block closes the stream.
                Dim bmd As BmpBitmapDecoder = New BmpBitmapDecoder(resFilestream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
                readImageFileFromEmbeddedResources = bmd.Frames(0)
                ' The Finally block still runs on this return, so the stream is closed after the
                ' first frame is taken; OnLoad has decoded it by then.
                Return readImageFileFromEmbeddedResources
            End If
            resFilestream.Close()
        Catch ex As Exception
            'DO NOTHING
        Finally
            ' The Nothing check is needed because GetManifestResourceStream returns Nothing for an
            ' unknown name.
            If resFilestream IsNot Nothing Then
                resFilestream.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a response comes back; GetResponse throws a WebException for error
    ''' statuses such as 404, and that gives False. The response is closed so its connection is
    ''' released.
    ''' </summary>
    Function CheckURL(ByVal URL As String) As Boolean
        Try
            Dim oResponse As System.Net.WebResponse = Nothing
            Dim oRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(URL)
            oResponse = oRequest.GetResponse()
            oResponse.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' BackgroundWorker and timer fields are declared WithEvents, so handlers elsewhere can bind to
    ''' them with Handles clauses.
    ''' </summary>
    Private WithEvents BGWUpdates As System.ComponentModel.BackgroundWorker
    Private WithEvents BGWRegister As System.ComponentModel.BackgroundWorker
    Private WithEvents TMR As System.Timers.Timer
    ''' <summary>
    ''' Started by frmMain_Loaded only when UpdatingInterval is neither EveryStartup nor Never.
    ''' SaveUpdatesInterval stops it.
    ''' </summary>
    Private WithEvents TMRUPD As System.Timers.Timer
    Private WithEvents TMRDELAY As System.Timers.Timer
    Private mAction As WorkerActions
    Private mRegAction As RegisterActions
    Private HasPermissions As Boolean
    Private UpdatesFound As Boolean
    Private UpdaterProcess As Process
    Private CheckUpdaterIsAlive As Boolean
    Public IsRegistered As Boolean
    Private dsRegistration As DataSet
    Private RegNum As String
    Private RemInstalls As Integer
    Private UPD As PaintRibbon.UPD.kaneupd
    Private HW As Hardware

    'Delay Variables
    Private DelaySeconds As Integer
    ''' <summary>
    ''' SaveUpdatesInterval keeps MinutesElapsed and MinutesToCount only for intervals strictly
    ''' between EveryStartup and Never; other intervals are saved with both set to 0.
    ''' </summary>
    Private UpdatingInterval As pMod.UpdatesInterval
    Private MinutesElapsed As Long
    Private MinutesToCount As Long
    Private IsPopulating, IsAutoChecking, ReminderUsed As Boolean
    Private CONF As frmMessage
    Private MeTop, MeLeft As Long
    Private MeSize As Size
    Private mLayerWindow As LayerWindow
    Private mColorWindow As ColorSelectorWindow
    Private mIsInFullscreenMode As Boolean
    ''' <summary>
    ''' The tool windows' shown flags and the window state before full screen, put back after it.
    ''' </summary>
    Private mShowColorWindow, mShowLayerWindow As Boolean
    Private mWindowState As WindowState

    Private Const KeyEventF_Keydown As Integer = &H0
    Private Const KeyEventF_Keyup As Integer = &H2

    Private Const VK_Snapshot As Integer = 44
    Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer
    Declare Function keyboardevent Lib "user32" Alias "keybd_event" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer) As Integer
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    ''' <summary>
    ''' Sets the counter that SaveUpdatesInterval writes to the MinutesElapsed column.
    ''' </summary>
    Public Sub ResetMinutesElapsed(ByVal NewValue As Long)
        MinutesElapsed = NewValue
    End Sub

    ''' <summary>
    ''' Acts on a one-shot setting: it opens the backstage on the manual-update tab, then clears the
    ''' flag so later focus changes leave the backstage alone.
    ''' </summary>
    Private Sub MainWindow_GotKeyboardFocus(ByVal sender As Object, ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles Me.GotKeyboardFocus
        If My.Settings.BackstageShowUpdates Then
            MainRibbon.IsBackstageOpen = True
            UpdatesTab.IsSelected = True
            UpdateManuallyTab.IsSelected = True
            My.Settings.BackstageShowUpdates = False
        End If
    End Sub

    Private Sub frmMain_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        fMain = Me
        Dim NewImage As Image = ImageFromWeb(webpath)
        If NewImage IsNot Nothing Then
            AdButton.Source = NewImage.Source
        Else
            AdButton.Source = readImageFileFromEmbeddedResources("defaultregister.bmp")
        End If
        If Not My.Settings.AlreadyOpen Then
            My.Settings.AlreadyOpen = True
        End If
        ' IsRegistered, UpdatingInterval and ReminderUsed are read right after this call; this
        ' method sets none of them.
        Initialize()
        If Not IsRegistered Then
            ' For an unregistered copy, EveryStartup with ReminderUsed False starts the background
            ' check now. Never starts nothing. Any other interval hands off to TMRUPD.
            If UpdatingInterval = pMod.UpdatesInterval.EveryStartup And ReminderUsed = False Then
                ' Both links are disabled before the worker starts, so they cannot be used while
                ' the startup check runs.
                lnkAction.IsEnabled = False
                lnkRegister.IsEnabled = False
                mAction = WorkerActions.StopProcess
                IsAutoChecking = True
                BGWUpdates.RunWorkerAsync()
            ElseIf UpdatingInterval = pMod.UpdatesInterval.Never Then
            Else
                TMRUPD.Enabled = True
                TMRUPD.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Has three cases: the file has a row, the file has an empty table, or there is no file. Any
    ''' exception is caught and shown in one message box at the end.
    ''' </summary>
    Private Sub SaveUpdatesInterval()
        Dim DR As DataRow = Nothing
        Dim DT As DataTable = Nothing
        ErrMSG = ""
        Try
            ' TMRUPD is stopped and left disabled; nothing in this method starts it again.
            TMRUPD.Stop()
            TMRUPD.Enabled = False
            If File.Exists(UpdatesFile) Then
                dsUPD = New dsUpdates
                dsUPD.ReadXml(UpdatesFile, XmlReadMode.ReadSchema)
                DT = dsUPD.Tables("tblUpdates")
                If DT.Rows.Count > 0 Then
                    DR = DT.Rows(0)
                    ' When a row exists, its stored Interval replaces the in-memory
                    ' UpdatingInterval, so only the counters can change. For example, with a
                    ' periodic interval stored and MinutesElapsed at 30, the row keeps its
                    ' Interval and MinutesToCount and gets MinutesElapsed 30.
                    UpdatingInterval = DR("Interval")
                    ' The range test depends on the enum order: periodic intervals sit between
                    ' EveryStartup and Never.
                    If UpdatingInterval > UpdatesInterval.EveryStartup And UpdatingInterval < UpdatesInterval.Never Then
                        DR("MinutesElapsed") = MinutesElapsed
                    Else
                        DR("MinutesElapsed") = 0
                        DR("MinutesToCount") = 0
                    End If
                    dsUPD.WriteXml(UpdatesFile, XmlWriteMode.WriteSchema)
                Else
                    ' An empty table gets a new row built from the in-memory interval and
                    ' counters.
                    If UpdatingInterval > UpdatesInterval.EveryStartup And UpdatingInterval < UpdatesInterval.Never Then
                        DR = DT.NewRow
                        DR("Interval") = UpdatingInterval
                        DR("MinutesElapsed") = MinutesElapsed
                        DR("MinutesToCount") = MinutesToCount
                        DT.Rows.Add(DR)
                    Else
                        DR = DT.NewRow
                        DR("Interval") = UpdatingInterval
                        DR("MinutesElapsed") = 0
                        DR("MinutesToCount") = 0
                        DT.Rows.Add(DR)
                    End If
                    dsUPD.WriteXml(UpdatesFile, XmlWriteMode.WriteSchema)
                End If
            Else
                ' With no file, a fresh typed dataset supplies the table schema. WriteSchema
                ' stores it, so the ReadSchema load above can read the file back.
                dsUPD = New dsUpdates
                DT = dsUPD.Tables("tblUpdates")
                DR = DT.NewRow
                If UpdatingInterval > UpdatesInterval.EveryStartup And UpdatingInterval < UpdatesInterval.Never Then
                    DR("Interval") = UpdatingInterval
                    DR("MinutesElapsed") = MinutesElapsed
                    DR("MinutesToCount") = MinutesToCount
                Else
                    DR("Interval") = UpdatingInterval
                    DR("MinutesElapsed") = 0
                    DR("MinutesToCount") = 0
                End If
                DT.Rows.Add(DR)
                dsUPD.WriteXml(UpdatesFile, XmlWriteMode.WriteSchema)
            End If
        Catch ex As Exception
            ErrMSG = ex.Message
        End Try
        ' ErrMSG was cleared at the start, so the box appears only for an exception raised in this
        ' call.
        If ErrMSG.Length > 0 Then MsgBox(ErrMSG, MsgBoxStyle.Exclamation, "Error")
    End Sub

End Class
