Imports Microsoft.Win32

''' <summary>
''' Sets the user's desktop wallpaper: the style goes in HKCU\Control Panel\Desktop, where Windows
''' reads it, and SystemParametersInfo applies the picture and tells the shell.
''' </summary>
Public Class WallpaperService

    Private Const SPI_SETDESKWALLPAPER As Integer = 20
    Private Const SPIF_UPDATEINIFILE As Integer = 1
    Private Const SPIF_SENDWININICHANGE As Integer = 2

    Private Declare Auto Function SystemParametersInfo Lib "user32.dll" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As String, ByVal fuWinIni As Integer) As Integer

    Public Shared Sub SetWallpaper(ByVal filePath As String, ByVal style As WallpaperStyle)
        ' WallpaperStyle and TileWallpaper pairs: Fill 10/0, Fit 6/0, Stretch 2/0, Tile 0/1,
        ' Center 0/0.
        Dim wallpaperStyleValue As String = "0"
        Dim tileValue As String = "0"

        Select Case style
            Case WallpaperStyle.Fill
                wallpaperStyleValue = "10"
            Case WallpaperStyle.Fit
                wallpaperStyleValue = "6"
            Case WallpaperStyle.Stretch
                wallpaperStyleValue = "2"
            Case WallpaperStyle.Tile
                tileValue = "1"
        End Select

        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Control Panel\Desktop", True)
            key.SetValue("WallpaperStyle", wallpaperStyleValue)
            key.SetValue("TileWallpaper", tileValue)
        End Using

        SystemParametersInfo(SPI_SETDESKWALLPAPER, 0, IO.Path.GetFullPath(filePath), SPIF_UPDATEINIFILE Or SPIF_SENDWININICHANGE)
    End Sub

End Class
