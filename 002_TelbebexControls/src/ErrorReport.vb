Imports System.IO
Imports System.Reflection
Imports Telbebex.Common

''' <summary>
''' Writes error details to a log file and can show a reporting dialog.
''' </summary>
Public Class ErrorReport

#Region "Properties"
    Private Shared _ProductName As String
    Public Shared Property ProductName() As String

        Get
            Return ErrorReport._ProductName
        End Get
        Set(ByVal Value As String)
            ErrorReport._ProductName = Value
        End Set

    End Property

    Private Shared _AppPath As String
    Public Shared Property AppPath() As String

        Get
            Return ErrorReport._AppPath
        End Get
        Set(ByVal value As String)
            ErrorReport._AppPath = value
        End Set

    End Property
#End Region

    ''' <summary>
    ''' Метод за работа в глобалното събитите, настъпващи при възникване на грешки
    ''' </summary>
    ''' <param name="Ex">Изключението, настъпило в текущата сесия</param>
    ''' <param name="Method">Името на метода, който е създал възникването на грешката</param>
    Public Shared Sub ShowError(ByVal Ex As Exception, ByVal Method As String, Optional ByVal ErrorCaption As String = "")
        Dim assemblyName As AssemblyName
        Dim NameOfProblemModule As String
        Dim BuildVersion As String
        Dim ErrorMessage As String

        assemblyName = System.Reflection.Assembly.GetEntryAssembly.GetName()
        NameOfProblemModule = String.Empty
        ' TargetSite is Nothing for an exception that was never thrown. The module name then
        ' stays empty.
        If Not Ex.TargetSite Is Nothing Then
            NameOfProblemModule = Ex.TargetSite.ReflectedType.Module.Name
        End If

        BuildVersion = ""
        BuildVersion &= " " & assemblyName.Version.Major.ToString               '"connect major version chanes
        BuildVersion &= "." & assemblyName.Version.Minor.ToString("00")       '"connect minor version changes
        BuildVersion &= "." & assemblyName.Version.Build.ToString("000") & " "        '"connect release version
        BuildVersion &= "(Build " & assemblyName.Version.Revision.ToString & ")"     '"connect build version

        ErrorMessage = ""
        ErrorMessage &= "User OS Version: " & Common.GetOSVersion.ToString & vbNewLine
        ErrorMessage &= "Date & Time: " & Format(Now, "dd.MM.yyyy HH:mm:ss") & vbNewLine
        ErrorMessage &= "Build version: " & BuildVersion & vbNewLine
        ErrorMessage &= "Module name: " & NameOfProblemModule & vbNewLine
        ErrorMessage &= "Method name: " & Method & vbNewLine
        ErrorMessage &= "Exception: " & Ex.Message.ToString & vbNewLine
        ' StackTrace is Nothing for an exception that was never thrown, so this line ends up
        ' empty.
        ErrorMessage &= "Call stack: " & Ex.StackTrace & vbNewLine
        ' The log is appended to, so this line separates one entry from the next.
        ErrorMessage &= StrDup(100, "-") & vbNewLine

        ' Logging errors are swallowed so that the dialog is still shown.
        Try
            WriteLogContent(ErrorMessage)
        Catch
        End Try

        'If the application is silent
        If ErrorCaption = "" Then
            Busy(False)
        Else
            Busy(True)
            Dim dlgErrorReportingDialog As New ErrorReportingForm(Ex)
            dlgErrorReportingDialog.ShowDialog()
            dlgErrorReportingDialog.Dispose()
            ' Both paths end with Busy(False).
            Busy(False)
        End If
    End Sub

    ''' <summary>
    ''' Метод, който записва в log файл съдържанието на параметъра Message
    ''' </summary>
    ''' <param name="Message">Текста, който трябва да бъде записан в лог файл</param>
    Private Shared Sub WriteLogContent(ByVal Message As String)
        Dim assemblyName As String
        assemblyName = "Error"

        ' GetEntryAssembly is Nothing when there is no managed entry assembly. The name then
        ' stays "Error".
        If Not System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
            ' The main executable logs to Error.Log. Any other entry executable logs to its
            ' own file, e.g. "Tool.exe.Log".
            If Not System.Reflection.Assembly.GetEntryAssembly.ManifestModule.Name.Equals("Telbebex Warehouse.exe") Then
                assemblyName = System.Reflection.Assembly.GetEntryAssembly.ManifestModule.Name
            End If
        End If

        Dim file As System.IO.StreamWriter
        ' True appends to the file, which is created if it does not exist. AppPath must be set
        ' before the first call.
        file = New System.IO.StreamWriter(System.IO.Path.Combine(ErrorReport.AppPath, assemblyName & ".Log"), True)
        file.WriteLine(Message)
        file.Close()
    End Sub
End Class
