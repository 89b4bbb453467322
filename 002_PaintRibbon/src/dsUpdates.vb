''' <summary>
''' The update-check settings file: the chosen interval and the minutes left until and between
''' automatic checks.
''' </summary>
Public Class dsUpdates
    Inherits DataSet

    Public Sub New()
        DataSetName = "dsUpdates"
        Dim tblUpdates As DataTable = Tables.Add("tblUpdates")
        tblUpdates.Columns.Add("Interval", GetType(Integer))
        tblUpdates.Columns.Add("MinutesElapsed", GetType(Long))
        tblUpdates.Columns.Add("MinutesToCount", GetType(Long))
    End Sub
End Class
