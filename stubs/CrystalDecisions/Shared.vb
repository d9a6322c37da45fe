' Stand-in for CrystalDecisions.Shared of the Crystal Reports run time, which no registry serves:
' the export options that the libraries name.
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

End Namespace
