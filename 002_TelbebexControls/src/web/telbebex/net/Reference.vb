' Sends a single report object to a SOAP error-reporting service and returns the service's reply,
' either synchronously through Report or asynchronously through ReportAsync, whose completion
' raises ReportCompleted with a ReportCompletedEventArgs that wraps the result array. The
' constructor reads the endpoint from application settings. If that endpoint is a localhost
' address on port 1024 or above, it turns on default credentials without marking them as
' explicitly chosen. The shadowed Url and UseDefaultCredentials properties share one flag, so a
' later move away from localhost drops only those implied credentials. Error and ErrorReportResult
' are the XML shapes carried in the Object-typed message, and their Specified flags decide whether
' enum and integer values are written.
Imports Telbebex.Controls
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Global.web.telbebex.net

    ''' <summary>
    ''' Report takes and returns Object, so the XmlInclude entries let XmlSerializer write and read
    ''' Error and ErrorReportResult as concrete types, tagging them with xsi:type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.6387"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BasicHttpBinding_IErrorReportingService", [Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType([Error])),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ErrorReportResult))>  _
    Public Class ErrorReportingService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Created on the first ReportAsync call and reused by every later asynchronous call.
        ''' </summary>
        Private ReportOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' True once a caller has set UseDefaultCredentials, or when the constructor found a
        ''' non-local endpoint; the Url setter resets credentials only while this is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter below, not straight to the base
            ' property.
            Me.Url = Global.Telbebex.Controls.My.MySettings.Default.Controls_web_telbebex_net_ErrorReportingService
            ' For example, localhost on port 8080 gives default credentials with the flag left
            ' False, so a later Url change can undo them; a remote host, or localhost on port 80,
            ' only sets the flag to True.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, the credentials came
                ' from the constructor rather than the caller, and the new URL is not local; for
                ' example, moving from localhost:8080 to a remote host turns default credentials
                ' off.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writing the base property skips the shadowed setter, which would otherwise
                    ' set the flag to True and stop later resets.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any caller assignment, even one that repeats the current value, pins the setting
                ' so later Url changes leave it alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        Public Event ReportCompleted As ReportCompletedEventHandler

        ''' <summary>
        ''' The action and namespaces must match the service contract; wrapped literal style sends
        ''' the argument as a "report" element inside a Report wrapper element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IErrorReportingService/Report", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Report(<System.Xml.Serialization.XmlElementAttribute("report", IsNullable:=true)> ByVal report1 As Object) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> Object
            ' Invoke serializes the argument, posts the request and returns the deserialized
            ' response parts, whose first element is the operation's return value; SOAP faults and
            ' transport failures come back as exceptions.
            Dim results() As Object = Me.Invoke("Report", New Object() {report1})
            Return CType(results(0),Object)
        End Function

        Public Overloads Sub ReportAsync(ByVal report1 As Object)
            ' Passes Nothing as the user state for this call.
            Me.ReportAsync(report1, Nothing)
        End Sub

        Public Overloads Sub ReportAsync(ByVal report1 As Object, ByVal userState As Object)
            If (Me.ReportOperationCompleted Is Nothing) Then
                Me.ReportOperationCompleted = AddressOf Me.OnReportOperationCompleted
            End If
            ' InvokeAsync returns at once and later calls the stored callback with an
            ' InvokeCompletedEventArgs that holds the results or the error.
            Me.InvokeAsync("Report", New Object() {report1}, Me.ReportOperationCompleted, userState)
        End Sub

        Private Sub OnReportOperationCompleted(ByVal arg As Object)
            ' ReportCompletedEvent is the event's hidden backing delegate, so event args are built
            ' only when at least one handler is attached.
            If (Not (Me.ReportCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The error and cancel flag travel with the results; reading Result on the args
                ' rethrows a failure instead of returning data.
                RaiseEvent ReportCompleted(Me, New ReportCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call that was started with the same userState.
            MyBase.CancelAsync(userState)
        End Sub

        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' One report as the service expects it, with contact details, culture, product, message, log
    ''' text and an optional screenshot; null strings are sent as nil elements rather than left out.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.6421"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Telbebex.BugReporting.DatabaseService")>  _
    Public Class [Error]

        Private cultureField As String

        Private descriptionField As String

        Private emailField As String

        Private errorLogField As String

        Private errorMessageField As String

        Private nameField As String

        Private phoneField As String

        Private productIdField As Integer

        ''' <summary>
        ''' XmlSerializer writes ProductId only when this is True, so the default False leaves it
        ''' out even after ProductId has been assigned.
        ''' </summary>
        Private productIdFieldSpecified As Boolean

        ''' <summary>
        ''' Serialized as base64 text; Nothing is written as a nil element.
        ''' </summary>
        Private screenshotField() As Byte

        Private typeField As ErrorType

        ''' <summary>
        ''' Type is written only when this is True, following the same pattern as
        ''' ProductIdSpecified.
        ''' </summary>
        Private typeFieldSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Culture() As String
            Get
                Return Me.cultureField
            End Get
            Set
                Me.cultureField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property ErrorLog() As String
            Get
                Return Me.errorLogField
            End Get
            Set
                Me.errorLogField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Phone() As String
            Get
                Return Me.phoneField
            End Get
            Set
                Me.phoneField = value
            End Set
        End Property

        Public Property ProductId() As Integer
            Get
                Return Me.productIdField
            End Get
            Set
                Me.productIdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ProductIdSpecified() As Boolean
            Get
                Return Me.productIdFieldSpecified
            End Get
            Set
                Me.productIdFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
        Public Property Screenshot() As Byte()
            Get
                Return Me.screenshotField
            End Get
            Set
                Me.screenshotField = value
            End Set
        End Property

        Public Property Type() As ErrorType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property TypeSpecified() As Boolean
            Get
                Return Me.typeFieldSpecified
            End Get
            Set
                Me.typeFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The reply shape a caller can cast Report's Object result to, with a message, an optional URL
    ''' and a result kind.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.6421"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Telbebex.BugReporting.DatabaseService")>  _
    Public Class ErrorReportResult

        Private messageField As String

        Private typeField As ErrorReportResultType

        ''' <summary>
        ''' Type is read from or written to XML only when this is True.
        ''' </summary>
        Private typeFieldSpecified As Boolean

        Private urlField As String

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property

        Public Property Type() As ErrorReportResultType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property TypeSpecified() As Boolean
            Get
                Return Me.typeFieldSpecified
            End Get
            Set
                Me.typeFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Url() As String
            Get
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.6387"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ReportCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend, so only this assembly creates these args, which it does from the completion
        ''' callback.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object
            Get
                ' If the call failed this throws a TargetInvocationException that wraps the error,
                ' and if it was cancelled it throws an InvalidOperationException; otherwise the
                ' first result is returned.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' XmlSerializer maps these members by name, so each name must match the value string the
    ''' service sends.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.6421"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/Telbebex.BugReporting.DatabaseService.Common")>  _
    Public Enum ErrorReportResultType

        Success

        Solution

        Message
    End Enum

    ''' <summary>
    ''' The member names are serialized as text, so renaming any of them changes what goes on the
    ''' wire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.6421"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/Telbebex.BugReporting.DatabaseService.Co"& _ 
        "mmon")>  _
    Public Enum ErrorType

        None

        Proposal

        ''' <summary>
        ''' The brackets escape the Visual Basic keyword, but the serialized value is still the
        ''' plain name.
        ''' </summary>
        [Error]
    End Enum

    ''' <summary>
    ''' The handler signature for ReportCompleted, raised once for each finished ReportAsync call
    ''' while a handler is attached.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.6387")>  _
    Public Delegate Sub ReportCompletedEventHandler(ByVal sender As Object, ByVal e As ReportCompletedEventArgs)

End Namespace
