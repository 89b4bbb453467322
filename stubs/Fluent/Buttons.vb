' Stand-in for the Fluent ribbon control library (see Ribbon.vb): the ribbon's buttons, menu
' item and spinner, each a plain WPF control whose Header is the text it shows.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

Public Class Button
    Inherits System.Windows.Controls.Button

    Public Property Header As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property
End Class

''' <summary>
''' A toggle button. Buttons that share a GroupName act as one choice: checking one unchecks the
''' others, and clicking the checked one leaves it checked.
''' </summary>
Public Class ToggleButton
    Inherits System.Windows.Controls.Primitives.ToggleButton

    Private Shared ReadOnly mAll As New List(Of WeakReference)
    Public Property GroupName As String

    Public Sub New()
        mAll.Add(New WeakReference(Me))
    End Sub

    Public Property Header As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property

    Protected Overrides Sub OnToggle()
        If String.IsNullOrEmpty(GroupName) OrElse IsChecked <> True Then MyBase.OnToggle()
    End Sub

    Protected Overrides Sub OnChecked(e As RoutedEventArgs)
        MyBase.OnChecked(e)
        If String.IsNullOrEmpty(GroupName) Then Return
        mAll.RemoveAll(Function(r) Not r.IsAlive)
        For Each r In mAll.ToArray()
            Dim other = TryCast(r.Target, ToggleButton)
            If other IsNot Nothing AndAlso other IsNot Me AndAlso other.GroupName = GroupName Then other.IsChecked = False
        Next
    End Sub
End Class

''' <summary>A button that opens its items in a menu below it.</summary>
<ContentProperty("Items")>
Public Class DropDownButton
    Inherits System.Windows.Controls.Button

    Private ReadOnly mMenu As New ContextMenu

    Public Sub New()
        ' A click on a button among the items closes the menu, as a menu item click does.
        mMenu.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(Sub() mMenu.IsOpen = False))
    End Sub

    Public ReadOnly Property Items As ItemCollection
        Get
            Return mMenu.Items
        End Get
    End Property

    Public Property Header As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property

    Protected Overrides Sub OnClick()
        MyBase.OnClick()
        mMenu.PlacementTarget = Me
        mMenu.Placement = PlacementMode.Bottom
        mMenu.IsOpen = True
    End Sub
End Class

Public Class SplitButton
    Inherits DropDownButton
End Class

Public Class MenuItem
    Inherits System.Windows.Controls.MenuItem
End Class

''' <summary>A number between Minimum and Maximum, chosen in whole steps.</summary>
Public Class Spinner
    Inherits Slider

    Public Sub New()
        Width = 100
        TickFrequency = 1
        IsSnapToTickEnabled = True
    End Sub
End Class
