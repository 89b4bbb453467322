''' <summary>
''' State shared by the main window, its dialogs and the update and registration checks.
''' </summary>
Friend Module pMod

    ''' <summary>
    ''' Stored as its number in the Interval column of the updates file.
    ''' </summary>
    Enum UpdatesInterval
        EveryStartup = 0
        Dayly = 1
        Weekly = 2
        Monthly = 3
        Never = 4
    End Enum

    Public fMain As MainWindow
    Public fManualReg As frmManualReg
    Public dsUPD As dsUpdates
    Public dsLIC As lic
    Public CustomMessageBoxLoaded As Boolean
End Module
