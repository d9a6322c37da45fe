' Stand-in for CrystalDecisions.CrystalReports.Engine of the Crystal Reports run time, which no
' registry serves. It holds only what the libraries call: a report document that keeps the text
' handed to it and exports that text.
Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits System.ComponentModel.Component

        ''' <summary>The title and the lines of the report, as the caller handed them in.</summary>
        Public Property Title As String = String.Empty
        Public ReadOnly Property Lines As New List(Of String)

        ''' <summary>The title and the lines as UTF-8 text, whatever the format.</summary>
        Public Function ExportToStream(ByVal formatType As CrystalDecisions.Shared.ExportFormatType) As Stream
            Dim text As String = Title & vbCrLf & String.Join(vbCrLf, Lines)
            Return New MemoryStream(System.Text.Encoding.UTF8.GetBytes(text))
        End Function
    End Class

End Namespace
