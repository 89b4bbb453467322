' Holds helper types for MainWindow and the application's My shortcuts: a hardware record, enums
' for version, registration and worker states, and delegates taking a flag, a message or a width.
' The My module hands out Computer, User, Log and Windows objects through ThreadSafeObjectProvider
' and casts the running WPF Application to its concrete type. MyWindows keeps one lazily built
' instance per window type; reading a property builds the window if its field is Nothing, and
' setting it to Nothing drops the reference so the next read builds a new one. Resources builds
' its ResourceManager on first use, and MySettings exposes one shared synchronized settings object
' reached through My.Settings.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Media.Animation

Imports System.IO.Compression
Imports System.IO

Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Windows.Forms
Imports System.Web

Imports System.Printing


Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

    ''' <summary>
    ''' Plain value record of three strings; a new Hardware holds Nothing in every field until they
    ''' are assigned.
    ''' </summary>
    Private Structure Hardware
        Dim DriveSN As String
        Dim DriveType As String
        Dim MachineID As String
    End Structure

    ''' <summary>
    ''' The first member of each enum has value 0, so an unassigned Versions variable reads as Same,
    ''' and unassigned RegisterActions or WorkerActions variables read as Idle.
    ''' </summary>
    Enum Versions
        Same
        Newer
        Older
        Unknown
    End Enum

    ''' <summary>
    ''' Idle sits first so that a fresh or reset RegisterActions value means no action is pending.
    ''' </summary>
    Enum RegisterActions
        Idle
        SendRegistration
        UpdateLic
        GetRemInstalls
    End Enum

    ''' <summary>
    ''' As with RegisterActions, Idle is the zero value, so an uninitialized WorkerActions field
    ''' compares equal to WorkerActions.Idle.
    ''' </summary>
    Enum WorkerActions
        Idle
        StopProcess
        CheckUpdater
        CheckForUpdates
        UpdatesChecked
        StartUpdater
        DownloadProVersion
        DownloadUpdates
    End Enum

    ''' <summary>
    ''' Signatures take only a Boolean, a String or a Double, so any method with a matching
    ''' parameter can be wrapped and passed to code that expects a delegate.
    ''' </summary>
    Private Delegate Sub DoSetRegistration(Enabled As Boolean)
    Private Delegate Sub DoSetLinkAction(Enabled As Boolean)
    Private Delegate Sub DoUpdateLinkRegistration(ByVal MSG As String)
    Private Delegate Sub DoUpdateInfoLabel(ByVal MSG As String)
    Private Delegate Sub DoUpdateTextArea(ByVal MSG As String)
    Private Delegate Sub DoUpdateLinkAction(ByVal MSG As String)
    Private Delegate Sub DoUpdateLinkActionWidth(ByVal Width As Double)

End Class

Namespace My

''' <summary>
''' HideModuleName lets callers write My.Computer, My.User, My.Log and My.Windows without naming
''' MyWpfExtension.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName()> _
Module MyWpfExtension

    ''' <summary>
    ''' Each provider creates its object on the first GetInstance call and hands it out on later
    ''' calls, so none of these objects is built until its property is read.
    ''' </summary>
    Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)

    Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)

    Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)

    Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property Application() As Global.PaintRibbon.Application
        Get
            ' The cast returns Nothing when no WPF Application is running and throws
            ' InvalidCastException if the running Application is not a PaintRibbon.Application.
            Return CType(Global.System.Windows.Application.Current, Global.PaintRibbon.Application)
        End Get
    End Property

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
        Get
            Return s_Computer.GetInstance()
        End Get
    End Property

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
        Get
            Return s_User.GetInstance()
        End Get
    End Property

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
        Get
            Return s_Log.GetInstance()
        End Get
    End Property

    ''' <summary>
    ''' Entry point for the lazily created windows; every window property below goes through this
    ''' one MyWindows object.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend ReadOnly Property Windows() As MyWindows
        <Global.System.Diagnostics.DebuggerHidden()> _
        Get
            Return s_Windows.GetInstance()
        End Get
    End Property

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Friend NotInheritable Class MyWindows

        ''' <summary>
        ''' These fields are public, so reading one directly skips the lazy creation in the matching
        ''' property and can give Nothing; the properties are the way to always get a window.
        ''' </summary>
        Public m_ColorSelectorWindow As ColorSelectorWindow
        Public m_frmManualReg As frmManualReg
        Public m_frmMessage As frmMessage
        Public m_LayerPropertiesWindow As LayerPropertiesWindow
        Public m_LayerWindow As LayerWindow
        Public m_MainWindow As Global.PaintRibbon.MainWindow
        Public m_NewWindow As NewWindow
        Public m_PrintPreviewWindow As PrintPreviewWindow
        Public m_PropertiesWindow As PropertiesWindow
        Public m_TextEditorWindow As TextEditorWindow

        ''' <summary>
        ''' ThreadStatic gives each thread its own table of window types under construction, and
        ''' because a ThreadStatic field has no per-thread initializer it starts as Nothing on every
        ''' thread, which is why Create__Instance__ builds it on demand.
        ''' </summary>
        <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        <Global.System.Diagnostics.DebuggerHidden()> _
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The getter builds the window on first read and stores it back into the field; the setter
        ''' accepts only Nothing or the current instance, and Nothing clears the field so the next
        ''' read creates a fresh window.
        ''' </summary>
        Public Property ColorSelectorWindow() As ColorSelectorWindow
            Get
                Me.m_ColorSelectorWindow = Create__Instance__(Of ColorSelectorWindow)(Me.m_ColorSelectorWindow)
                Return Me.m_ColorSelectorWindow
            End Get
            Set(ByVal value As ColorSelectorWindow)
                ' Assigning the same reference, including Nothing when the field is already
                ' Nothing, is a no-op and raises no error.
                If value Is Me.m_ColorSelectorWindow Then Return
                ' Any other non-Nothing value is rejected, so outside code cannot swap in its own
                ' window object.
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                ' This only clears the stored reference; the window object itself is not closed
                ' here.
                Dispose__Instance__(Me.m_ColorSelectorWindow)
            End Set
        End Property

        Public Property frmManualReg() As frmManualReg
            Get
                Me.m_frmManualReg = Create__Instance__(Of frmManualReg)(Me.m_frmManualReg)
                Return Me.m_frmManualReg
            End Get
            Set(ByVal value As frmManualReg)
                If value Is Me.m_frmManualReg Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_frmManualReg)
            End Set
        End Property

        Public Property frmMessage() As frmMessage
            Get
                Me.m_frmMessage = Create__Instance__(Of frmMessage)(Me.m_frmMessage)
                Return Me.m_frmMessage
            End Get
            Set(ByVal value As frmMessage)
                If value Is Me.m_frmMessage Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_frmMessage)
            End Set
        End Property

        Public Property LayerPropertiesWindow() As LayerPropertiesWindow
            Get
                Me.m_LayerPropertiesWindow = Create__Instance__(Of LayerPropertiesWindow)(Me.m_LayerPropertiesWindow)
                Return Me.m_LayerPropertiesWindow
            End Get
            Set(ByVal value As LayerPropertiesWindow)
                If value Is Me.m_LayerPropertiesWindow Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_LayerPropertiesWindow)
            End Set
        End Property

        Public Property LayerWindow() As LayerWindow
            Get
                Me.m_LayerWindow = Create__Instance__(Of LayerWindow)(Me.m_LayerWindow)
                Return Me.m_LayerWindow
            End Get
            Set(ByVal value As LayerWindow)
                If value Is Me.m_LayerWindow Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_LayerWindow)
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as the other windows: for example, setting MainWindow to Nothing and then
        ''' reading MainWindow constructs a brand new MainWindow rather than returning the earlier
        ''' one.
        ''' </summary>
        Public Property MainWindow() As Global.PaintRibbon.MainWindow
            Get
                Me.m_MainWindow = Create__Instance__(Of Global.PaintRibbon.MainWindow)(Me.m_MainWindow)
                Return Me.m_MainWindow
            End Get
            Set(ByVal value As Global.PaintRibbon.MainWindow)
                If value Is Me.m_MainWindow Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_MainWindow)
            End Set
        End Property

        Public Property NewWindow() As NewWindow
            Get
                Me.m_NewWindow = Create__Instance__(Of NewWindow)(Me.m_NewWindow)
                Return Me.m_NewWindow
            End Get
            Set(ByVal value As NewWindow)
                If value Is Me.m_NewWindow Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_NewWindow)
            End Set
        End Property

        Public Property PrintPreviewWindow() As PrintPreviewWindow
            Get
                Me.m_PrintPreviewWindow = Create__Instance__(Of PrintPreviewWindow)(Me.m_PrintPreviewWindow)
                Return Me.m_PrintPreviewWindow
            End Get
            Set(ByVal value As PrintPreviewWindow)
                If value Is Me.m_PrintPreviewWindow Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_PrintPreviewWindow)
            End Set
        End Property

        Public Property PropertiesWindow() As PropertiesWindow
            Get
                Me.m_PropertiesWindow = Create__Instance__(Of PropertiesWindow)(Me.m_PropertiesWindow)
                Return Me.m_PropertiesWindow
            End Get
            Set(ByVal value As PropertiesWindow)
                If value Is Me.m_PropertiesWindow Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_PropertiesWindow)
            End Set
        End Property

        Public Property TextEditorWindow() As TextEditorWindow
            Get
                Me.m_TextEditorWindow = Create__Instance__(Of TextEditorWindow)(Me.m_TextEditorWindow)
                Return Me.m_TextEditorWindow
            End Get
            Set(ByVal value As TextEditorWindow)
                If value Is Me.m_TextEditorWindow Then Return
                If value IsNot Nothing Then Throw New System.ArgumentException("Property can only be set to Nothing")
                Dispose__Instance__(Me.m_TextEditorWindow)
            End Set
        End Property

        ''' <summary>
        ''' The type key is recorded before the constructor runs, so if the window's own constructor
        ''' reads its My.Windows property, the field is still Nothing, this branch is entered again,
        ''' the key is found and InvalidOperationException is thrown instead of recursing without
        ''' end.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerHidden()> _
        Private Shared Function Create__Instance__(Of T As {Global.System.Windows.Window, New})(ByVal Instance As T) As T
            If Instance Is Nothing Then
                ' A table that was just created is empty, so the duplicate check is needed only
                ' when the table already existed on this thread.
                If s_WindowBeingCreated IsNot Nothing Then
                    If s_WindowBeingCreated.ContainsKey(GetType(T)) Then Throw New System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                Else
                    s_WindowBeingCreated = New System.Collections.Hashtable
                End If
                ' Hashtable.Add would itself throw on a duplicate key, but the ContainsKey check
                ' above raises the clearer InvalidOperationException first.
                s_WindowBeingCreated.Add((GetType(T)), Nothing)
                Try
                    Return New T()
                Finally
                    s_WindowBeingCreated.Remove(GetType(T))
                End Try
            End If
            ' An existing instance is returned unchanged, with no check of whether that window has
            ' already been closed.
            Return Instance
        End Function

        <Global.System.Diagnostics.DebuggerHidden()> _
        Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
            instance = Nothing
        End Sub

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function Equals(ByVal o As Object) As Boolean
            Return MyBase.Equals(o)
        End Function

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function GetHashCode() As Integer
            Return MyBase.GetHashCode
        End Function

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend Overloads Function [GetType]() As Global.System.Type
            Return GetType(MyWindows)
        End Function

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides Function ToString() As String
            Return MyBase.ToString
        End Function

    End Class

End Module

End Namespace

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The base name must match the embedded resource name in this assembly, or
                    ' lookups through this manager will fail to find any resources.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PaintRibbon.Resources", GetType(Resources).Assembly)
                    ' The manager is kept in the field, so later reads reuse it instead of
                    ' reloading the resource set.
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                ' Stays Nothing until a value is assigned.
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized wraps the settings object so that reads and writes through Default are
    ''' serialized; every caller of Default shares this one instance.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' Application-scoped, so the property has no setter and the value comes from the configuration
    ''' file, falling back to the attribute default when the file has no entry.
    ''' </summary>
    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://updates.example/service.asmx")> _
    Public ReadOnly Property PaintRibbon_UPD_kaneupd() As String
        Get
            ' The indexer key must match the setting name exactly; a mismatch fails at run time,
            ' not at compile time.
            Return CType(Me("PaintRibbon_UPD_kaneupd"), String)
        End Get
    End Property

    ''' <summary>
    ''' User-scoped settings can be assigned at run time, but changes persist only when Save is
    ''' called on the settings object.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property BackstageShowUpdates() As Boolean
        Get
            Return CType(Me("BackstageShowUpdates"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("BackstageShowUpdates") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AlreadyOpen() As Boolean
        Get
            ' Defaults to False when no user value has been stored yet, as set by the attribute
            ' above.
            Return CType(Me("AlreadyOpen"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AlreadyOpen") = value
        End Set
    End Property
End Class

Namespace My

<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.PaintRibbon.MySettings
        Get
            ' My.Settings and MySettings.Default return the same synchronized instance, so a
            ' change made through one is seen through the other.
            Return Global.PaintRibbon.MySettings.Default
        End Get
    End Property
End Module
End Namespace
