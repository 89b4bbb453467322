' Holds the paint program's user preferences as shared, process-wide fields that start with
' defaults, and saves or loads them in one of two forms. One form is a text file
' "UserSettings.set" with one value per line, kept in the per-user, per-assembly isolated store.
' The other is an XML "Settings" document kept in clsTools.SaveFolder. Callers choose the form by
' calling LoadSettings or SaveSettings with or without a file name. In both cases the
' recent-document list is stored separately as "RecentList.set" in isolated storage. A loader
' overwrites fields only when its file exists, so the defaults stay in force until something has
' been saved.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows.Media
Imports System.Xml.Linq

Public Class Setting
    ''' <summary>
    ''' Element names for the XML config file; renaming one makes files written earlier unreadable,
    ''' because LoadFromConfigFile looks up each element by exactly these names.
    ''' </summary>
    Const LAYER_FILE_EXT As String = "LayerFileExtension"
    Const SETTING_STORAGE As String = "SettingStorage"
    Const FORE_COLOR As String = "ForeColor"
    Const BACK_COLOR As String = "BackColor"
    Const LINE_WIDTH As String = "LineWidth"
    Const BRUSH_MODE As String = "BrushMode"
    Const STROKE_MODE As String = "StrokeMode"
    Const SHOW_STATUS_BAR As String = "ShowStatusBar"
    Const SHOW_LAYER_WINDOW As String = "ShowLayerWindow"
    Const SHOW_COLOR_WINDOW As String = "ShowColorWindow"

    Private Shared mSettingStorage As SettingStorage = PaintRibbon.SettingStorage.File
    Private Shared mLayerFileExtension As String = "pnt"
    ''' <summary>
    ''' Defaults used on a first run, or whenever the chosen load source has no stored file; a
    ''' successful load replaces every one of them except the storage choice.
    ''' </summary>
    Private Shared mForeColor As System.Windows.Media.Color = Colors.Black
    Private Shared mBackColor As System.Windows.Media.Color = Colors.White
    Private Shared mLineWidth As Integer = 1
    Private Shared mBrushMode As BrushMode = BrushMode.Filled
    Private Shared mStrokeMode As StrokeMode = StrokeMode.FullLine
    Private Shared mShowStatusBar As Boolean = True
    Private Shared mShowLayerWindow As Boolean = True
    Private Shared mShowColorWindow As Boolean = True
    ''' <summary>
    ''' Starts empty; LoadRecentList swaps in a new list only when "RecentList.set" exists, so with
    ''' no saved file this instance is the one that gets filled and saved.
    ''' </summary>
    Private Shared mRecentDocuments As New RecentDocumentList

    Public Shared Property SettingStorage() As SettingStorage
        Get
            Return mSettingStorage
        End Get
        Set(ByVal value As SettingStorage)
            mSettingStorage = value
        End Set
    End Property
    Public Shared Property LayerFileExtension() As String
        Get
            Return mLayerFileExtension
        End Get
        Set(ByVal value As String)
            mLayerFileExtension = value
        End Set
    End Property
    Public Shared Property ForeColor() As System.Windows.Media.Color
        Get
            Return mForeColor
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            mForeColor = value
        End Set
    End Property
    Public Shared Property BackColor() As System.Windows.Media.Color
        Get
            Return mBackColor
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            mBackColor = value
        End Set
    End Property
    Public Shared Property LineWidth() As Integer
        Get
            Return mLineWidth
        End Get
        Set(ByVal value As Integer)
            mLineWidth = value
        End Set
    End Property
    Public Shared Property BrushMode() As BrushMode
        Get
            Return mBrushMode
        End Get
        Set(ByVal value As BrushMode)
            mBrushMode = value
        End Set
    End Property
    Public Shared Property StrokeMode() As StrokeMode
        Get
            Return mStrokeMode
        End Get
        Set(ByVal value As StrokeMode)
            mStrokeMode = value
        End Set
    End Property
    Public Shared Property ShowStatusBar() As Boolean
        Get
            Return mShowStatusBar
        End Get
        Set(ByVal value As Boolean)
            mShowStatusBar = value
        End Set
    End Property
    Public Shared Property ShowLayerWindow() As Boolean
        Get
            Return mShowLayerWindow
        End Get
        Set(ByVal value As Boolean)
            mShowLayerWindow = value
        End Set
    End Property
    Public Shared Property ShowColorWindow() As Boolean
        Get
            Return mShowColorWindow
        End Get
        Set(ByVal value As Boolean)
            mShowColorWindow = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing the list here changes what SaveRecentList writes next, because that method
    ''' enumerates whatever object this field holds at save time.
    ''' </summary>
    Public Shared Property RecentDocuments() As RecentDocumentList
        Get
            Return mRecentDocuments
        End Get
        Set(ByVal value As RecentDocumentList)
            mRecentDocuments = value
        End Set
    End Property

    ''' <summary>
    ''' Reads preferences from the isolated-store text file, then the recent list; each step does
    ''' nothing when its file is missing, so calling this on a fresh install is harmless.
    ''' </summary>
    Public Shared Sub LoadSettings()
        LoadFromLocalMachine()
        LoadRecentList()
    End Sub

    ''' <summary>
    ''' Same as the parameterless overload, except preferences come from the XML file; the recent
    ''' list still comes from isolated storage.
    ''' </summary>
    Public Shared Sub LoadSettings(ByVal filePath As String)
        LoadFromConfigFile(filePath)
        LoadRecentList()
    End Sub

    Private Shared Sub LoadFromConfigFileOLD(ByVal fileName As String)

        Dim ExeName As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        Dim CurrDir As String = Path.GetDirectoryName(ExeName)
        Dim FileDir As String = Path.Combine(CurrDir, "PaintRibbon Resources")

        Dim fileNamePath As String = Path.Combine(FileDir, fileName)
        If Not File.Exists(fileNamePath) Then Exit Sub
        Dim settings As XDocument = XDocument.Load(fileNamePath)
        Dim SettingsElement As XElement
        SettingsElement = settings.Element("Settings")
        mLayerFileExtension = SettingsElement.Element(LAYER_FILE_EXT).Value
        mForeColor = ColorConverter.ConvertFromString(SettingsElement.Element(FORE_COLOR).Value)
        mBackColor = ColorConverter.ConvertFromString(SettingsElement.Element(BACK_COLOR).Value)
        mLineWidth = Integer.Parse(SettingsElement.Element(LINE_WIDTH).Value)
        mBrushMode = [Enum].Parse(GetType(BrushMode), SettingsElement.Element(BRUSH_MODE).Value)
        mStrokeMode = [Enum].Parse(GetType(StrokeMode), SettingsElement.Element(STROKE_MODE).Value)
        mShowStatusBar = Boolean.Parse(SettingsElement.Element(SHOW_STATUS_BAR).Value)
        mShowLayerWindow = Boolean.Parse(SettingsElement.Element(SHOW_LAYER_WINDOW).Value)
        mShowColorWindow = Boolean.Parse(SettingsElement.Element(SHOW_COLOR_WINDOW).Value)
    End Sub
    ''' <summary>
    ''' Resolves the name against clsTools.SaveFolder. Path.Combine returns the second argument
    ''' unchanged when it is rooted, so an absolute path bypasses the folder.
    ''' </summary>
    Private Shared Sub LoadFromConfigFile(ByVal fileName As String)
        Dim SaveFolder As String = clsTools.SaveFolder
        Dim fileNamePath As String = Path.Combine(SaveFolder, fileName)

        ' A missing file leaves every current value untouched rather than resetting to defaults.
        If Not File.Exists(fileNamePath) Then Exit Sub
        Dim settings As XDocument = XDocument.Load(fileNamePath)
        Dim SettingsElement As XElement
        ' Every element must be present and parseable; if one is missing, Element returns Nothing
        ' and .Value throws, leaving the fields assigned before it already updated.
        SettingsElement = settings.Element("Settings")
        mLayerFileExtension = SettingsElement.Element(LAYER_FILE_EXT).Value
        ' Color.ToString writes the "#AARRGGBB" form, which ColorConverter parses back; a
        ' malformed string throws a FormatException.
        mForeColor = ColorConverter.ConvertFromString(SettingsElement.Element(FORE_COLOR).Value)
        mBackColor = ColorConverter.ConvertFromString(SettingsElement.Element(BACK_COLOR).Value)
        mLineWidth = Integer.Parse(SettingsElement.Element(LINE_WIDTH).Value)
        ' Enum.Parse expects the member name, which is what the XElement content holds when
        ' SaveToConfigFile wrote the enum value.
        mBrushMode = [Enum].Parse(GetType(BrushMode), SettingsElement.Element(BRUSH_MODE).Value)
        mStrokeMode = [Enum].Parse(GetType(StrokeMode), SettingsElement.Element(STROKE_MODE).Value)
        ' Boolean.Parse ignores case, so the lowercase "true"/"false" that XElement writes for
        ' Boolean content reads back correctly.
        mShowStatusBar = Boolean.Parse(SettingsElement.Element(SHOW_STATUS_BAR).Value)
        mShowLayerWindow = Boolean.Parse(SettingsElement.Element(SHOW_LAYER_WINDOW).Value)
        mShowColorWindow = Boolean.Parse(SettingsElement.Element(SHOW_COLOR_WINDOW).Value)
    End Sub
    Private Shared Sub LoadFromLocalMachine()
        Dim files As String()
        Dim fileStream As IsolatedStorageFileStream

        Dim storage As IsolatedStorageFile
        ' The store is scoped to the current user and this assembly, so another user, or another
        ' build with a different assembly identity, sees its own copy.
        storage = IsolatedStorageFile.GetUserStoreForAssembly()
        files = storage.GetFileNames("UserSettings.set")

        ' GetFileNames with an exact name returns zero or one entry; zero means nothing has been
        ' saved yet, so the defaults are kept.
        If files.Length = 0 Then Exit Sub

        fileStream = New IsolatedStorageFileStream("UserSettings.set", FileMode.Open, storage)
        Using reader As New StreamReader(fileStream)
            mLayerFileExtension = reader.ReadLine()
            mForeColor = ColorConverter.ConvertFromString(reader.ReadLine())
            mBackColor = ColorConverter.ConvertFromString(reader.ReadLine())
            mLineWidth = Integer.Parse(reader.ReadLine())
            ' The enum lines are assigned from strings through Visual Basic's implicit conversion
            ' rather than Enum.Parse, so their form must match what the two WriteLine calls for
            ' these fields produce.
            mBrushMode = reader.ReadLine()
            mStrokeMode = reader.ReadLine()
            ' If the file has fewer lines than expected, ReadLine returns Nothing and the parse
            ' throws, with the earlier fields already overwritten.
            mShowStatusBar = Boolean.Parse(reader.ReadLine())
            mShowLayerWindow = Boolean.Parse(reader.ReadLine())
            mShowColorWindow = Boolean.Parse(reader.ReadLine())
        End Using
        fileStream.Close()
    End Sub
    Private Shared Sub LoadFromLocalMachineOLD()
        Dim files As String()
        Dim fileStream As IsolatedStorageFileStream

        Dim storage As IsolatedStorageFile
        storage = IsolatedStorageFile.GetUserStoreForAssembly()
        files = storage.GetFileNames("UserSettings.set")

        If files.Length = 0 Then Exit Sub

        fileStream = New IsolatedStorageFileStream("UserSettings.set", FileMode.Open, storage)
        Using reader As New StreamReader(fileStream)
            mLayerFileExtension = reader.ReadLine()
            mForeColor = ColorConverter.ConvertFromString(reader.ReadLine())
            mBackColor = ColorConverter.ConvertFromString(reader.ReadLine())
            mLineWidth = Integer.Parse(reader.ReadLine())
            mBrushMode = reader.ReadLine()
            mStrokeMode = reader.ReadLine()
            mShowStatusBar = Boolean.Parse(reader.ReadLine())
            mShowLayerWindow = Boolean.Parse(reader.ReadLine())
            mShowColorWindow = Boolean.Parse(reader.ReadLine())
        End Using
        fileStream.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds the recent list from "RecentList.set", one document per line, in file order, so the
    ''' saved order is kept.
    ''' </summary>
    Private Shared Sub LoadRecentList()
        Dim files As String()
        Dim fileStream As IsolatedStorageFileStream

        Dim storage As IsolatedStorageFile
        storage = IsolatedStorageFile.GetUserStoreForAssembly()
        files = storage.GetFileNames("RecentList.set")

        If files.Length = 0 Then Exit Sub

        fileStream = New IsolatedStorageFileStream("RecentList.set", FileMode.Open, storage)
        Using reader As New StreamReader(fileStream)
            ' A new list is created only after the file is confirmed to exist; otherwise the
            ' current list, possibly empty, stays in place.
            mRecentDocuments = New RecentDocumentList
            Do Until reader.EndOfStream
                ' Each line, including a blank one, becomes a DocumentInfo; a round trip depends
                ' on the constructor accepting the FileName value that SaveRecentList wrote.
                Dim doc As New DocumentInfo(reader.ReadLine())
                mRecentDocuments.Add(doc)
            Loop
        End Using
        fileStream.Close()

    End Sub

    Private Shared Sub LoadRecentListXP()
        Dim files As String()
        Dim fileStream As IsolatedStorageFileStream

        Dim storage As IsolatedStorageFile
        storage = IsolatedStorageFile.GetUserStoreForAssembly()
        files = storage.GetFileNames("RecentList.set")

        If files.Length = 0 Then Exit Sub

        fileStream = New IsolatedStorageFileStream("RecentList.set", FileMode.Open, storage)
        Using reader As New StreamReader(fileStream)
            mRecentDocuments = New RecentDocumentList
            Do Until reader.EndOfStream
                Dim doc As New DocumentInfo(reader.ReadLine())
                mRecentDocuments.Add(doc)
            Loop
        End Using
        fileStream.Close()

    End Sub
    ''' <summary>
    ''' Writes preferences to the isolated-store text file and then the recent list, which mirrors
    ''' the parameterless LoadSettings so a later load sees the same values.
    ''' </summary>
    Public Shared Sub SaveSettings()
        SaveToLocalMachine()
        SaveRecentList()
    End Sub

    ''' <summary>
    ''' XML counterpart of the overload above; pass the same name to LoadSettings(filePath) to read
    ''' these values back.
    ''' </summary>
    Public Shared Sub SaveSettings(ByVal filePath As String)
        SaveToConfigFile(filePath)
        SaveRecentList()
    End Sub

    Private Shared Sub SaveToConfigFileOLD(ByVal fileName As String)

        Dim ExeName As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        Dim CurrDir As String = Path.GetDirectoryName(ExeName)
        Dim FileDir As String = Path.Combine(CurrDir, "PaintRibbon Resources")

        Dim fileNamePath As String = Path.Combine(FileDir, fileName)
        If Not Directory.Exists(FileDir) Then Directory.CreateDirectory(FileDir)
        If Not File.Exists(fileNamePath) Then
            Dim stream As FileStream = File.Create(fileNamePath)
            stream.Close()
        End If

        Dim settings As New XDocument(New XDeclaration("1.0", "utf-8", "yes"))
        Dim SettingsElement As New XElement("Settings")
        SettingsElement.Add(New XElement(LAYER_FILE_EXT, mLayerFileExtension), _
                            New XElement(FORE_COLOR, mForeColor.ToString), _
                            New XElement(BACK_COLOR, mBackColor.ToString), _
                            New XElement(LINE_WIDTH, mLineWidth), _
                            New XElement(BRUSH_MODE, mBrushMode), _
                            New XElement(STROKE_MODE, mStrokeMode), _
                            New XElement(SHOW_STATUS_BAR, mShowStatusBar), _
                            New XElement(SHOW_LAYER_WINDOW, mShowLayerWindow), _
                            New XElement(SHOW_COLOR_WINDOW, mShowColorWindow))

        settings.Add(SettingsElement)
        settings.Save(fileNamePath)

    End Sub
    ''' <summary>
    ''' Rewrites the whole XML document each time, so the file only ever holds the current values,
    ''' under a single root element "Settings".
    ''' </summary>
    Private Shared Sub SaveToConfigFile(ByVal fileName As String)

        Dim SaveFolder As String = clsTools.SaveFolder
        Dim fileNamePath As String = Path.Combine(SaveFolder, fileName)

        ' The folder may not exist on the first save; without this, creating the file would fail
        ' with DirectoryNotFoundException.
        If Not Directory.Exists(SaveFolder) Then Directory.CreateDirectory(SaveFolder)
        If Not File.Exists(fileNamePath) Then
            Dim stream As FileStream = File.Create(fileNamePath)
            stream.Close()
        End If

        Dim settings As New XDocument(New XDeclaration("1.0", "utf-8", "yes"))
        Dim SettingsElement As New XElement("Settings")
        ' Colours are saved as strings explicitly. Integer and Boolean content is formatted by
        ' XElement, and enums are written as member names, matching what the Parse calls in
        ' LoadFromConfigFile expect.
        SettingsElement.Add(New XElement(LAYER_FILE_EXT, mLayerFileExtension), _
                            New XElement(FORE_COLOR, mForeColor.ToString), _
                            New XElement(BACK_COLOR, mBackColor.ToString), _
                            New XElement(LINE_WIDTH, mLineWidth), _
                            New XElement(BRUSH_MODE, mBrushMode), _
                            New XElement(STROKE_MODE, mStrokeMode), _
                            New XElement(SHOW_STATUS_BAR, mShowStatusBar), _
                            New XElement(SHOW_LAYER_WINDOW, mShowLayerWindow), _
                            New XElement(SHOW_COLOR_WINDOW, mShowColorWindow))

        settings.Add(SettingsElement)
        ' Save replaces any existing content at the path with the document built above.
        settings.Save(fileNamePath)

    End Sub
    ''' <summary>
    ''' Writes one value per line in a fixed order that LoadFromLocalMachine reads back by position.
    ''' </summary>
    Private Shared Sub SaveToLocalMachine()
        Dim files As String()
        Dim fileStream As IsolatedStorageFileStream

        Dim storage As IsolatedStorageFile
        storage = IsolatedStorageFile.GetUserStoreForAssembly()
        files = storage.GetFileNames("UserSettings.set")

        ' The old file is removed first, so the write below always starts from an empty file.
        If files.Length > 0 Then storage.DeleteFile("UserSettings.set")

        ' FileMode.Create writes a new file in the same user-and-assembly store that the loaders
        ' open.
        fileStream = New IsolatedStorageFileStream("UserSettings.set", FileMode.Create, storage)
        Using writer As New StreamWriter(fileStream)
            ' The line order from here to the end of this block is the file format; keep it
            ' identical to the reads in LoadFromLocalMachine.
            writer.WriteLine(mLayerFileExtension)
            writer.WriteLine(mForeColor.ToString)
            writer.WriteLine(mBackColor.ToString)
            writer.WriteLine(mLineWidth.ToString)
            writer.WriteLine(mBrushMode)
            writer.WriteLine(mStrokeMode)
            writer.WriteLine(mShowStatusBar)
            writer.WriteLine(mShowLayerWindow)
            writer.WriteLine(mShowColorWindow)
        End Using
        fileStream.Close()
    End Sub
    Private Shared Sub SaveToLocalMachineXP()
        Dim files As String()
        Dim fileStream As IsolatedStorageFileStream

        Dim storage As IsolatedStorageFile
        storage = IsolatedStorageFile.GetUserStoreForAssembly()
        files = storage.GetFileNames("UserSettings.set")

        If files.Length > 0 Then storage.DeleteFile("UserSettings.set")

        fileStream = New IsolatedStorageFileStream("UserSettings.set", FileMode.Create, storage)
        Using writer As New StreamWriter(fileStream)
            writer.WriteLine(mLayerFileExtension)
            writer.WriteLine(mForeColor.ToString)
            writer.WriteLine(mBackColor.ToString)
            writer.WriteLine(mLineWidth.ToString)
            writer.WriteLine(mBrushMode)
            writer.WriteLine(mStrokeMode)
            writer.WriteLine(mShowStatusBar)
            writer.WriteLine(mShowLayerWindow)
            writer.WriteLine(mShowColorWindow)
        End Using
        fileStream.Close()
    End Sub

    ''' <summary>
    ''' Writes one line per recent document, in list order, replacing any previous "RecentList.set";
    ''' an empty list leaves an empty file, which loads back as an empty list.
    ''' </summary>
    Private Shared Sub SaveRecentList()
        Dim files As String()
        Dim fileStream As IsolatedStorageFileStream

        Dim storage As IsolatedStorageFile
        storage = IsolatedStorageFile.GetUserStoreForAssembly()
        files = storage.GetFileNames("RecentList.set")

        If files.Length > 0 Then storage.DeleteFile("RecentList.set")

        fileStream = New IsolatedStorageFileStream("RecentList.set", FileMode.Create, storage)
        Using writer As New StreamWriter(fileStream)
            Dim doc As DocumentInfo
            ' Only FileName is stored, so any other data in DocumentInfo is not kept between
            ' sessions.
            For Each doc In mRecentDocuments
                writer.WriteLine(doc.FileName)
            Next
        End Using
        fileStream.Close()
    End Sub
End Class
