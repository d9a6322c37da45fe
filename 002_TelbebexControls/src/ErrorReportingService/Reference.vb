Imports Telbebex.Controls
Namespace Global.ErrorReportingService

    ''' <summary>
    ''' The XML namespace must match the service's contract, or results fail to deserialize.
    ''' </summary>
    <Global.System.SerializableAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     Global.System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/Telbebex.BugReporting.DatabaseService.Common")>
    Public Enum ErrorReportResultType As Integer
        Success = 0
        Solution = 1
        Message = 2
    End Enum

    ''' <summary>
    ''' The same namespace rule applies to this type.
    ''' </summary>
    <Global.System.SerializableAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     Global.System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/Telbebex.BugReporting.DatabaseService.Common")>
    Public Enum ErrorType As Integer
        None = 0
        Proposal = 1
        ''' <summary>
        ''' Bracketed because Error is a VB keyword; the XML name stays Error.
        ''' </summary>
        [Error] = 2
    End Enum

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>
    Public Delegate Sub ReportCompletedEventHandler(ByVal sender As Object, ByVal e As ReportCompletedEventArgs)

End Namespace
