Imports System.Reflection
Imports System.Reflection.Emit
Imports Updater

''' <summary>
''' Runs the Updater's jobs through clsMain against the update service stand-in, in a temporary
''' server folder and program folder.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' The single temporary root holds both sides: the service's tree under updates/ and the
    ''' installed program under program/, and Dispose removes it whole.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The program's resources folder, where WriteDownloads puts downloads.xsd and where downloaded
    ''' resources are expected to land.
    ''' </summary>
    Private ReadOnly Res As String = Path.Combine(Root, "program", "PaintRibbon Resources")
    Private ReadOnly Server As Net.HttpListener
    ''' <summary>
    ''' Saved before the constructor moves the current directory into Root, so Dispose can put it
    ''' back.
    ''' </summary>
    Private ReadOnly OldDir As String = Environment.CurrentDirectory

    Public Sub New()
        PutProgram("updates/PaintRibbon/Free")
        ' A large file before a small one: each download overwrites the temporary file anew.
        Put("updates/PaintRibbon/Free/a.dat", New String("A"c, 1000))
        ' b.dat and c.dat exist only in the Free folder, while the Pro folder holds only a.dat.
        Put("updates/PaintRibbon/Free/b.dat", "B")
        Put("updates/PaintRibbon/Free/c.dat", "C")
        PutProgram("updates/PaintRibbon/Pro")
        Put("updates/PaintRibbon/Pro/a.dat", New String("A"c, 1000))
        ' The installed program's text differs from the served program files, so the equality
        ' checks on program/PaintRibbon.exe show whether it was replaced.
        Put("program/PaintRibbon.exe", "old program")
        Directory.CreateDirectory(Res)
        ' Binding port 0 on loopback lets the system pick a free port, which is read and released
        ' so the service can listen on it.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        ' The returned listener is closed in Dispose; that makes the service loop's GetContext
        ' throw, and the loop then leaves.
        Server = UpdateService.Service.Start(Root, port)
        ' As Main and the ServiceURL setting would leave them.
        clsTools.ServiceURL = "http://127.0.0.1:" & port & "/service.asmx"
        ' Three entries, because RunUpdater overwrites the third with the action of each test.
        pMod.Arguments = {"App:PaintRibbon", "Ver:Free", "Act:"}
        ' Relative paths now resolve inside the temporary program folder.
        Environment.CurrentDirectory = Path.Combine(Root, "program")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restored before the delete so the process no longer stands inside Root when the folder
        ' goes.
        Environment.CurrentDirectory = OldDir
        Server.Close()
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' AgeDays shifts the write time from now: -30 makes the file a month older than the freshly
    ''' written server copies, and 30 makes it a month newer.
    ''' </summary>
    Private Sub Put(ByVal RelPath As String, ByVal Text As String, Optional ByVal AgeDays As Integer = 0)
        Dim f As String = Path.Combine(Root, RelPath)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        File.WriteAllText(f, Text)
        File.SetLastWriteTime(f, Date.Now.AddDays(AgeDays))
    End Sub

    ''' <summary>
    ''' A program file that runs and ends at once: the Updater starts the program after a
    ''' successful update.
    ''' </summary>
    Private Sub PutProgram(ByVal RelDir As String)
        ' Builds a real executable rather than text, because the service reads its size and
        ' version information for tblApp.
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Root, RelDir)).FullName
        Dim ab As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("PaintRibbon"), AssemblyBuilderAccess.Save, dir)
        ' The module's file name has to match the name given to Save, or the saved assembly is not
        ' this module's executable.
        Dim tb As TypeBuilder = ab.DefineDynamicModule("PaintRibbon", "PaintRibbon.exe").DefineType("P")
        Dim main As MethodBuilder = tb.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, Nothing, Type.EmptyTypes)
        main.GetILGenerator().Emit(OpCodes.Ret)
        tb.CreateType()
        ' Without an entry point the saved file would be a library that cannot be started.
        ab.SetEntryPoint(main)
        ab.Save("PaintRibbon.exe")
    End Sub

    Private Function Content(ByVal RelPath As String) As String
        Dim f As String = Path.Combine(Root, RelPath)
        ' A missing file gives Nothing, which is what the Assert.Null checks use to prove a file
        ' was never written.
        Return If(File.Exists(f), File.ReadAllText(f), Nothing)
    End Function

    ''' <summary>
    ''' Writes downloads.xsd from the service's answer, as the paint program does.
    ''' </summary>
    Private Sub WriteDownloads(ByVal AppType As UPD.ApplicationTypes, Optional ByVal ExtraRes As String = Nothing)
        ' Passing True for resources makes the service list every file of the edition folder
        ' except the program, in name order.
        Dim ds As Data.DataSet = New UPD.kaneupd().CheckForUpdates("PaintRibbon", AppType, True, "")
        ' The extra row names a file the service never listed, with a made-up size of 8 and the
        ' current time.
        If ExtraRes IsNot Nothing Then ds.Tables("tblRes").Rows.Add(ExtraRes, ExtraRes, "", 8, Date.Now.ToFileTime)
        ds.WriteXml(Path.Combine(Res, "downloads.xsd"), Data.XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Shared because each test runs on a new instance of this class, while the UI thread and its
    ''' run count must outlive them all.
    ''' </summary>
    Private Shared UI As Control, Runs As Integer

    ''' <summary>
    ''' One UI thread for all tests, as the Updater has one: under Mono, Windows Forms does not
    ''' serve a second thread well once the first has ended. Each Application.Exit ends one run of
    ''' its loop.
    ''' </summary>
    Private Shared Sub StartUI()
        Dim ready As New Threading.ManualResetEvent(False)
        Dim t As New Threading.Thread(Sub()
                                          UI = New Control()
                                          ' Reading Handle creates the window handle on this
                                          ' thread, so later BeginInvoke calls from the test
                                          ' thread are carried out here.
                                          UI.Handle.ToString()
                                          ready.Set()
                                          Do
                                              ' Each Application.Exit ends this run, Runs counts
                                              ' it, and the loop at once starts a fresh run for
                                              ' the next test.
                                              Application.Run()
                                              Threading.Interlocked.Increment(Runs)
                                          Loop
                                      End Sub)
        t.IsBackground = True
        ' Windows Forms needs a single-threaded apartment.
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>
    ''' Runs Body on the UI thread, closes the message boxes it shows and returns their titles once
    ''' the Updater has ended after one.
    ''' </summary>
    Private Function RunUI(ByVal Body As Action) As List(Of String)
        ' runsAtBox starts at Integer.MaxValue, so the wait cannot end before some message box has
        ' been seen.
        Dim titles As New List(Of String), closed As New HashSet(Of Form), runsAtBox As Integer = Integer.MaxValue
        If UI Is Nothing Then StartUI()
        UI.BeginInvoke(Body)
        Dim deadline As Date = Date.Now.AddSeconds(60)
        ' Example: a box appears while Runs is 2, so runsAtBox becomes 2; the Updater's Exit
        ' raises Runs to 3 and the loop stops; with no box it waits the full 60 seconds.
        While Runs <= runsAtBox AndAlso Date.Now < deadline
            Threading.Thread.Sleep(100)
            ' A copy of the list, since closing forms changes OpenForms while it is walked.
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                ' closed.Add is false for a box already handled, so a box still open on the next
                ' pass is not counted twice.
                If f.GetType().Name.Contains("MessageBox") AndAlso closed.Add(f) Then
                    titles.Add(f.Text)
                    ' Set again at every new box, so the Updater has to end after its last box,
                    ' not just after any.
                    runsAtBox = Runs
                    ' The close is posted to the box's own thread rather than made from the test
                    ' thread.
                    f.BeginInvoke(New Action(AddressOf f.Close))
                End If
            Next
        End While
        ' Fails also when no box appeared, because runsAtBox then stays at Integer.MaxValue.
        Assert.True(Runs > runsAtBox, "The updater did not end: " & String.Join(",", titles))
        Return titles
    End Function

    Private Function RunUpdater(ByVal Action As String) As List(Of String)
        pMod.Arguments(2) = "Act:" & Action
        Return RunUI(Sub()
                         Dim c As New clsMain("PaintRibbon", "Free", Action)
                     End Sub)
    End Function

    <Fact>
    Public Sub StartedWithoutArgumentsTellsTheUserAndEnds()
        ' With no arguments, exactly one box titled "Updating" is expected before the Updater
        ' ends.
        Assert.Equal({"Updating"}, RunUI(Sub() clsMain.Main(New String() {})))
    End Sub

    <Fact>
    Public Sub ShowAndDownloadUpdatesReplacesMissingAndOlderFiles()
        ' The local b.dat is older than the server's and must be replaced; the local c.dat is
        ' newer and must be kept.
        Put("program/PaintRibbon Resources/b.dat", "b", -30)
        Put("program/PaintRibbon Resources/c.dat", "c", 30)
        WriteDownloads(UPD.ApplicationTypes.Free)
        Assert.Equal({"Success"}, RunUpdater("ShowAndDownloadUpdates"))
        Assert.Equal(Content("updates/PaintRibbon/Free/PaintRibbon.exe"), Content("program/PaintRibbon.exe"))
        Assert.Equal(New String("A"c, 1000), Content("program/PaintRibbon Resources/a.dat"))
        Assert.Equal("B", Content("program/PaintRibbon Resources/b.dat"))
        ' Lower-case "c" shows the newer local file survived.
        Assert.Equal("c", Content("program/PaintRibbon Resources/c.dat"))
        Assert.False(File.Exists(Path.Combine(Res, "downloads.xsd")))
    End Sub

    <Fact>
    Public Sub DownloadProVersionInstallsTheProFileAndResources()
        WriteDownloads(UPD.ApplicationTypes.Pro)
        RunUpdater("DownloadProVersion")
        Assert.Equal(Content("updates/PaintRibbon/Pro/PaintRibbon.exe"), Content("program/PaintRibbon.exe"))
        Assert.Equal(New String("A"c, 1000), Content("program/PaintRibbon Resources/a.dat"))
        Assert.False(File.Exists(Path.Combine(Res, "downloads.xsd")))
    End Sub

    <Fact>
    Public Sub AResourceTheServiceLacksEndsInAnError()
        WriteDownloads(UPD.ApplicationTypes.Free)
        File.Delete(Path.Combine(Root, "updates/PaintRibbon/Free/a.dat"))
        Assert.Equal({"Error"}, RunUpdater("ShowAndDownloadUpdates"))
        ' The 404 is the service's answer for the deleted a.dat.
        Assert.Contains("404", clsTools.ErrMSG)
        Assert.Null(Content("program/PaintRibbon Resources/a.dat"))
    End Sub

    <Fact>
    Public Sub AFailedProDownloadEndsWithTheErrorAndStartsNoWorker()
        ' The Pro download takes its resources from the edition's folder.
        WriteDownloads(UPD.ApplicationTypes.Pro)
        File.Delete(Path.Combine(Root, "updates/PaintRibbon/Free/a.dat"))
        Assert.Equal({"Error"}, RunUpdater("DownloadProVersion"))
        ' No progress window may remain open after the error.
        Assert.Empty(Application.OpenForms.OfType(Of frmProgress)())
    End Sub

    <Fact>
    Public Sub AResourceNameOutsideTheResourcesFolderIsRefused()
        ' Without the refusal the service would serve this file and it would land in program/.
        Put("updates/PaintRibbon/x", "X")
        ' From the Free folder "../x" leads to updates/PaintRibbon/x on the server, and from the
        ' resources folder it leads to program/x.
        WriteDownloads(UPD.ApplicationTypes.Free, "../x")
        Assert.Equal({"Error"}, RunUpdater("ShowAndDownloadUpdates"))
        Assert.Equal("Invalid resource file name.", clsTools.ErrMSG)
        Assert.Null(Content("program/x"))
    End Sub

    <Fact>
    Public Sub TheProxyGetsTheUpdateTablesAndARefusedRegistration()
        Dim ds As Data.DataSet = New UPD.kaneupd().CheckForUpdates("PaintRibbon", UPD.ApplicationTypes.Free, True, "")
        Dim app As Data.DataRow = ds.Tables("tblApp").Rows(0)
        Assert.Equal(New FileInfo(Path.Combine(Root, "updates/PaintRibbon/Free/PaintRibbon.exe")).Length, app("FileSize"))
        ' PutProgram sets no file version, so every part reads 0.
        Assert.Equal("0.0.0.0", app("Version"))
        Dim names = From r As Data.DataRow In ds.Tables("tblRes").Rows Select ResFile = CStr(r("ResFile")) Order By ResFile
        Assert.Equal({"a.dat", "b.dat", "c.dat"}, names)
        Dim b As Data.DataRow = ds.Tables("tblRes").Select("ResFile = 'b.dat'")(0)
        ' ModDate carries the file time as a Windows file time, the number ToFileTime gives.
        Assert.Equal(File.GetLastWriteTime(Path.Combine(Root, "updates/PaintRibbon/Free/b.dat")).ToFileTime, b("ModDate"))
        Dim reg As Data.DataSet = New UPD.kaneupd().RegisterApp("123-456", "")
        Assert.Equal(False, reg.Tables("tblReg").Rows(0)("Success"))
    End Sub

    <Fact>
    Public Sub TheUpdateCheckComparesEachVersionPartAsANumber()
        ' Parts are compared as numbers, so 10 is above 2 and the second version is Newer; as text
        ' "1.10" would sort below "1.2".
        Assert.Equal(clsTools.Versions.Newer, clsTools.CompareVersions("1.2.0.0", "1.10.0.0"))
        Assert.Equal(clsTools.Versions.Older, clsTools.CompareVersions("1.0.0.2", "1.0.0.1"))
        Assert.Equal(clsTools.Versions.Same, clsTools.CompareVersions("1.0.0.0", "1.0.0.0"))
        ' A version the rule cannot read is Unknown, not an error.
        Assert.Equal(clsTools.Versions.Unknown, clsTools.CompareVersions("1.0", "1.0.0.0"))
        Assert.Equal(clsTools.Versions.Unknown, clsTools.CompareVersions("1.0.0.0", "1.a.0.0"))
    End Sub
End Class
