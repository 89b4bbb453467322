' Stand-in for the Fluent ribbon control library, which the package registry here does not
' serve. It holds only the types and members that the paint program uses, built on plain WPF
' controls: the ribbon is a tab control whose first tab ("File") shows the backstage, groups
' stack their controls, and drop-down buttons open their items in a context menu.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("urn:fluent-ribbon", "Fluent")>

Public Class RibbonWindow
    Inherits Window
End Class

''' <summary>The tabs of the window; the first tab opens the backstage set as Menu.</summary>
Public Class Ribbon
    Inherits TabControl

    Private ReadOnly mFileTab As New TabItem With {.Header = "File"}
    Public Event SelectedTabChanged As EventHandler
    Public ReadOnly Property ContextualGroups As New List(Of RibbonContextualTabGroup)

    Public Property Menu As Backstage
        Get
            Return TryCast(mFileTab.Content, Backstage)
        End Get
        Set(value As Backstage)
            mFileTab.Content = value
            If Not Items.Contains(mFileTab) Then Items.Insert(0, mFileTab)
        End Set
    End Property

    Public Property IsBackstageOpen As Boolean
        Get
            Return mFileTab.IsSelected
        End Get
        Set(value As Boolean)
            If value Then
                SelectedItem = mFileTab
            ElseIf mFileTab.IsSelected AndAlso Items.Count > 1 Then
                SelectedIndex = 1
            End If
        End Set
    End Property

    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)
        ' The first ribbon tab, not the backstage, is open when the window starts.
        If Items.Count > 1 Then SelectedIndex = 1
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        RaiseEvent SelectedTabChanged(Me, EventArgs.Empty)
    End Sub
End Class

''' <summary>The backstage: its tabs listed on the left, with buttons among them.</summary>
Public Class Backstage
    Inherits TabControl

    Public Sub New()
        TabStripPlacement = Dock.Left
    End Sub

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return TypeOf item Is UIElement
    End Function

    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)
        ' The first tab, not a button, is the page shown when the backstage opens.
        SelectedItem = Items.OfType(Of TabItem)().FirstOrDefault()
    End Sub
End Class

Public Class BackstageTabItem
    Inherits TabItem
End Class

Public Class RibbonContextualTabGroup
    Inherits Control

    Public Property Header As Object
End Class

''' <summary>A ribbon tab; its groups stand side by side.</summary>
<ContentProperty("Groups")>
Public Class RibbonTabItem
    Inherits TabItem

    Public Shared ReadOnly GroupProperty As DependencyProperty = DependencyProperty.Register("Group", GetType(RibbonContextualTabGroup), GetType(RibbonTabItem))
    Public ReadOnly Property Groups As UIElementCollection

    Public Sub New()
        Dim panel As New StackPanel With {.Orientation = Orientation.Horizontal}
        Content = panel
        Groups = panel.Children
    End Sub

    Public Property Group As RibbonContextualTabGroup
        Get
            Return CType(GetValue(GroupProperty), RibbonContextualTabGroup)
        End Get
        Set(value As RibbonContextualTabGroup)
            SetValue(GroupProperty, value)
        End Set
    End Property
End Class

''' <summary>A captioned group of a tab; its controls stand in columns of three.</summary>
<ContentProperty("Items")>
Public Class RibbonGroupBox
    Inherits GroupBox

    Public ReadOnly Property Items As UIElementCollection

    Public Sub New()
        Dim panel As New WrapPanel With {.Orientation = Orientation.Vertical, .MaxHeight = 72}
        Content = panel
        Items = panel.Children
    End Sub
End Class

''' <summary>A gallery of toggle buttons laid out in rows.</summary>
Public Class InRibbonGallery
    Inherits WrapPanel

    Public Sub New()
        MaxWidth = 200
    End Sub
End Class

Public Class KeyTip
End Class
