' Gathers contracts for saving and opening a Document by file path, editing and undo hooks, and
' enums for drawing, wallpaper and flip choices.
Imports System.Windows.Controls

Public Enum WallpaperStyle
    Fill
    Fit
    Stretch
    Tile
    Center
End Enum

Public Interface IBitmapSerializer
    Sub Save(document As Document, filePath As String)
    Function Open(filePath As String) As Document
End Interface

Public Interface ICursorEditor
    Overloads Sub SetSelection(selection As SelectionBase)
    ''' <summary>
    ''' Image here is the WPF Image control from the imported System.Windows.Controls namespace.
    ''' </summary>
    Overloads Sub SetSelection(image As Image)
End Interface

Public Interface ICustomSerializer
    Sub Save(document As Document, filePath As String)
    Function Open(filePath As String) As Document

End Interface

Public Interface ISelectionEditor
    Sub ClearSelection()
End Interface

Public Interface IUndoableCommand
    Sub Undo()
    Sub Redo()
End Interface

Public Enum SettingStorage
    File
    Machine
End Enum

Public Enum StrokeMode
    FullLine
    DottedLine
    NoLine
End Enum

<Flags()>
Public Enum ArrowEnds
    None = 0
    Start = 1
    [End] = 2
    ''' <summary>
    ''' Both equals 3, the bitwise union of Start and End, so testing for a single end needs And
    ''' rather than equality.
    ''' </summary>
    Both = Start + [End]
End Enum

Public Enum BrushMode
    Filled
    Unfilled
End Enum

Public Enum FlipOrientation
    Horizontal
    Vertical
End Enum
