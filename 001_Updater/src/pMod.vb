''' <summary>
''' Shares one frmDummy form reference and the argument strings program-wide.
''' </summary>
Public Module pMod

    Public fDummy As frmDummy
    Public Arguments() As String
End Module
