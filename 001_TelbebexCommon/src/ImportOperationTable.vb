''' <summary>
''' The rows that a report hands back to create an operation from (ReportsResultStructure.ResultTable).
''' </summary>
Public Class ImportOperationTable
    Inherits DataTable
End Class
