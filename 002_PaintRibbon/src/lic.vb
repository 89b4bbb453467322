''' <summary>
''' The licence file's data: one License row holding the registration number and the drive and
''' machine it was made on. Saved encrypted, with its schema.
''' </summary>
Public Class lic
    Inherits DataSet

    Public Sub New()
        DataSetName = "lic"
        Dim License As DataTable = Tables.Add("License")
        License.Columns.Add("RegNum", GetType(String))
        License.Columns.Add("DriveType", GetType(String))
        License.Columns.Add("DriveSN", GetType(String))
        License.Columns.Add("MachineID", GetType(String))
    End Sub
End Class
