' Stand-in for CrystalDecisions.Shared of the Crystal Reports run time, which no registry serves:
' the export options and the parameter list that the libraries name.
Namespace CrystalDecisions.Shared

    Public Enum ExportFormatType
        CrystalReport
        RichText
        WordForWindows
        Excel
        PortableDocFormat
        ExcelRecord
        EditableRTF
        Xml
    End Enum

    Public Enum AreaSectionKind
        WholeReport
    End Enum

    ''' <summary>The options of one export format.</summary>
    Public Interface ExportFormatOptions
    End Interface

    Public Class ExcelFormatOptions
        Implements ExportFormatOptions
        Public Property ExcelUseConstantColumnWidth As Boolean
        Public Property ExcelAreaType As AreaSectionKind
    End Class

    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property FormatOptions As ExportFormatOptions
    End Class

    Public Class ExportRequestContext
        Public Property ExportInfo As ExportOptions
    End Class

    ''' <summary>The parameters of a report; the stand-in's reports take none.</summary>
    Public Class ParameterFields
        Inherits System.Collections.CollectionBase
    End Class

End Namespace
