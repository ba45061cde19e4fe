' Wraps a remote SOAP web service in a client proxy with five operations, each sending NumSerie,
' CodAtt, Nome, Azienda and Pass strings (plus Prod for two of them) and getting back one string.
' Every operation has a blocking form that calls Invoke and returns the first result. It also has
' an event-based form that calls InvokeAsync and later raises a matching Completed event, whose
' args class exposes that string. The endpoint URL comes from application settings at
' construction. The Url and UseDefaultCredentials wrappers share one flag, so default credentials
' switched on for a localhost endpoint are dropped when the URL moves elsewhere, unless the caller
' set them.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace it.ceamsupport.www
    
    ''' <summary>
    ''' SOAP-over-HTTP client for the ServiceSoap binding. Each instance keeps its own URL,
    ''' credential setting and per-operation completion callbacks, so one instance can serve many
    ''' calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="https://www.ceamsupport.it")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback handed to InvokeAsync for AttivaProdotto. It is created on the first
        ''' async call and reused afterwards; the four fields below do the same for the other
        ''' operations.
        ''' </summary>
        Private AttivaProdottoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AttivaProdottoLicenzaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AttivaProdottoLicenzaSenzaRegOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AttivaLicenzaConProdottoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AttivaLicenzaConProdottoSenzaRegOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has assigned UseDefaultCredentials, or when the constructor's URL was
        ''' not local. While False, the Url setter may turn default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Reads the endpoint from the application's settings, so a changed setting redirects
            ' every instance created afterwards.
            Me.Url = Global.AttivazioneProdotti.My.MySettings.Default.AttivazioneProdotti_it_ceamsupport_www_Service
            ' A localhost endpoint on port 1024 or above gets the process's default credentials
            ' automatically. The flag stays False so that moving Url to a non-local address later
            ' clears them again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Any other endpoint leaves UseDefaultCredentials as the base class has it and
                ' marks it settled, so later Url changes never touch it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that a URL change can also undo the automatic local credentials
        ''' chosen by the constructor.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, credentials were
                ' switched on automatically rather than by a caller, and the new URL is not local.
                ' Example: constructed with a localhost URL on port 8080 and then set to a remote
                ' host, default credentials go back to False. Had the caller assigned
                ' UseDefaultCredentials in between, they would stay as set.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit flag stays False. Going
                    ' through Me.UseDefaultCredentials would record the change as the caller's own
                    ' choice.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any caller assignment, True or False, is remembered
        ''' and protected from the Url setter's automatic reset.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Set after the write, so even assigning the value already in place counts as an
                ' explicit choice.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised once per AttivaProdottoAsync call, after the reply, error or cancellation
        ''' arrives. The four events below do the same for the other operations.
        ''' </summary>
        Public Event AttivaProdottoCompleted As AttivaProdottoCompletedEventHandler
        
        Public Event AttivaProdottoLicenzaCompleted As AttivaProdottoLicenzaCompletedEventHandler
        
        Public Event AttivaProdottoLicenzaSenzaRegCompleted As AttivaProdottoLicenzaSenzaRegCompletedEventHandler
        
        Public Event AttivaLicenzaConProdottoCompleted As AttivaLicenzaConProdottoCompletedEventHandler
        
        Public Event AttivaLicenzaConProdottoSenzaRegCompleted As AttivaLicenzaConProdottoSenzaRegCompletedEventHandler
        
        ''' <summary>
        ''' The first argument is the SOAPAction header value. Wrapped/Literal style puts the
        ''' parameters inside one element named after the operation in the service namespace, with
        ''' parameter names as child element names, so renaming a parameter changes the message.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ceamsupport.it/AttivaProdotto", RequestNamespace:="https://www.ceamsupport.it", ResponseNamespace:="https://www.ceamsupport.it", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AttivaProdotto(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            ' Invoke finds this method's SOAP metadata by the name passed in, so the string must
            ' match the method name, and the array must list arguments in parameter order. The
            ' call blocks until the reply arrives and throws a SoapException when the service
            ' returns a SOAP fault.
            Dim results() As Object = Me.Invoke("AttivaProdotto", New Object() {NumSerie, CodAtt, Nome, Azienda, Pass})
            ' The reply carries one return value, so element 0 is the service's string result.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Overload without userState; the result is only reachable through the
        ''' AttivaProdottoCompleted event.
        ''' </summary>
        Public Overloads Sub AttivaProdottoAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            Me.AttivaProdottoAsync(NumSerie, CodAtt, Nome, Azienda, Pass, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState travels back in the Completed event and is the token CancelAsync uses to find
        ''' this call.
        ''' </summary>
        Public Overloads Sub AttivaProdottoAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String, ByVal userState As Object)
            ' Builds the bridging callback only on first use.
            If (Me.AttivaProdottoOperationCompleted Is Nothing) Then
                Me.AttivaProdottoOperationCompleted = AddressOf Me.OnAttivaProdottoOperationCompleted
            End If
            ' InvokeAsync returns at once. When the exchange ends, the callback is posted through
            ' the synchronization context captured here, such as the UI thread in a forms
            ' application.
            Me.InvokeAsync("AttivaProdotto", New Object() {NumSerie, CodAtt, Nome, Azienda, Pass}, Me.AttivaProdottoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Bridges the base class's completion callback to the public event; arg is the
        ''' InvokeCompletedEventArgs that InvokeAsync hands to its callback.
        ''' </summary>
        Private Sub OnAttivaProdottoOperationCompleted(ByVal arg As Object)
            ' AttivaProdottoCompletedEvent is the hidden field VB declares for the event. Testing
            ' it skips building args when nobody has subscribed, so with no handler the result, or
            ' any error, goes unobserved.
            If (Not (Me.AttivaProdottoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied across unchanged. Reading
                ' Result on the new args throws if Error is set or the call was cancelled.
                RaiseEvent AttivaProdottoCompleted(Me, New AttivaProdottoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same five-string message and flow as AttivaProdotto, sent under the
        ''' AttivaProdottoLicenza SOAP action and operation element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ceamsupport.it/AttivaProdottoLicenza", RequestNamespace:="https://www.ceamsupport.it", ResponseNamespace:="https://www.ceamsupport.it", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AttivaProdottoLicenza(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim results() As Object = Me.Invoke("AttivaProdottoLicenza", New Object() {NumSerie, CodAtt, Nome, Azienda, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub AttivaProdottoLicenzaAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            Me.AttivaProdottoLicenzaAsync(NumSerie, CodAtt, Nome, Azienda, Pass, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy callback and InvokeAsync flow as AttivaProdottoAsync, completing through
        ''' AttivaProdottoLicenzaCompleted.
        ''' </summary>
        Public Overloads Sub AttivaProdottoLicenzaAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String, ByVal userState As Object)
            If (Me.AttivaProdottoLicenzaOperationCompleted Is Nothing) Then
                Me.AttivaProdottoLicenzaOperationCompleted = AddressOf Me.OnAttivaProdottoLicenzaOperationCompleted
            End If
            Me.InvokeAsync("AttivaProdottoLicenza", New Object() {NumSerie, CodAtt, Nome, Azienda, Pass}, Me.AttivaProdottoLicenzaOperationCompleted, userState)
        End Sub
        
        Private Sub OnAttivaProdottoLicenzaOperationCompleted(ByVal arg As Object)
            ' Skips raising when no handler is attached to AttivaProdottoLicenzaCompleted.
            If (Not (Me.AttivaProdottoLicenzaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AttivaProdottoLicenzaCompleted(Me, New AttivaProdottoLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Again the five-string shape; only the SOAP action and operation element name differ from
        ''' AttivaProdotto.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ceamsupport.it/AttivaProdottoLicenzaSenzaReg", RequestNamespace:="https://www.ceamsupport.it", ResponseNamespace:="https://www.ceamsupport.it", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AttivaProdottoLicenzaSenzaReg(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim results() As Object = Me.Invoke("AttivaProdottoLicenzaSenzaReg", New Object() {NumSerie, CodAtt, Nome, Azienda, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub AttivaProdottoLicenzaSenzaRegAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            Me.AttivaProdottoLicenzaSenzaRegAsync(NumSerie, CodAtt, Nome, Azienda, Pass, Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback field for this operation is filled once and reused for every later call.
        ''' </summary>
        Public Overloads Sub AttivaProdottoLicenzaSenzaRegAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String, ByVal userState As Object)
            If (Me.AttivaProdottoLicenzaSenzaRegOperationCompleted Is Nothing) Then
                Me.AttivaProdottoLicenzaSenzaRegOperationCompleted = AddressOf Me.OnAttivaProdottoLicenzaSenzaRegOperationCompleted
            End If
            Me.InvokeAsync("AttivaProdottoLicenzaSenzaReg", New Object() {NumSerie, CodAtt, Nome, Azienda, Pass}, Me.AttivaProdottoLicenzaSenzaRegOperationCompleted, userState)
        End Sub
        
        Private Sub OnAttivaProdottoLicenzaSenzaRegOperationCompleted(ByVal arg As Object)
            If (Not (Me.AttivaProdottoLicenzaSenzaRegCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AttivaProdottoLicenzaSenzaRegCompleted(Me, New AttivaProdottoLicenzaSenzaRegCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Adds Prod as the third parameter. Because the wrapped message orders child elements by
        ''' parameter, Prod is written between CodAtt and Nome.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ceamsupport.it/AttivaLicenzaConProdotto", RequestNamespace:="https://www.ceamsupport.it", ResponseNamespace:="https://www.ceamsupport.it", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AttivaLicenzaConProdotto(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            ' The array must follow the six parameters in order, because Invoke maps each position
            ' to the method's parameter at that position.
            Dim results() As Object = Me.Invoke("AttivaLicenzaConProdotto", New Object() {NumSerie, CodAtt, Prod, Nome, Azienda, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub AttivaLicenzaConProdottoAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            Me.AttivaLicenzaConProdottoAsync(NumSerie, CodAtt, Prod, Nome, Azienda, Pass, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy callback and InvokeAsync flow as the five-string operations, carrying six
        ''' arguments.
        ''' </summary>
        Public Overloads Sub AttivaLicenzaConProdottoAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String, ByVal userState As Object)
            If (Me.AttivaLicenzaConProdottoOperationCompleted Is Nothing) Then
                Me.AttivaLicenzaConProdottoOperationCompleted = AddressOf Me.OnAttivaLicenzaConProdottoOperationCompleted
            End If
            Me.InvokeAsync("AttivaLicenzaConProdotto", New Object() {NumSerie, CodAtt, Prod, Nome, Azienda, Pass}, Me.AttivaLicenzaConProdottoOperationCompleted, userState)
        End Sub
        
        Private Sub OnAttivaLicenzaConProdottoOperationCompleted(ByVal arg As Object)
            ' With no subscriber the completed call is dropped, including any error it carried.
            If (Not (Me.AttivaLicenzaConProdottoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AttivaLicenzaConProdottoCompleted(Me, New AttivaLicenzaConProdottoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Six-string shape like AttivaLicenzaConProdotto, under its own SOAP action and operation
        ''' element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ceamsupport.it/AttivaLicenzaConProdottoSenzaReg", RequestNamespace:="https://www.ceamsupport.it", ResponseNamespace:="https://www.ceamsupport.it", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AttivaLicenzaConProdottoSenzaReg(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim results() As Object = Me.Invoke("AttivaLicenzaConProdottoSenzaReg", New Object() {NumSerie, CodAtt, Prod, Nome, Azienda, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub AttivaLicenzaConProdottoSenzaRegAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            Me.AttivaLicenzaConProdottoSenzaRegAsync(NumSerie, CodAtt, Prod, Nome, Azienda, Pass, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is passed through to AttivaLicenzaConProdottoSenzaRegCompleted and can be
        ''' given to CancelAsync to stop this call.
        ''' </summary>
        Public Overloads Sub AttivaLicenzaConProdottoSenzaRegAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String, ByVal userState As Object)
            If (Me.AttivaLicenzaConProdottoSenzaRegOperationCompleted Is Nothing) Then
                Me.AttivaLicenzaConProdottoSenzaRegOperationCompleted = AddressOf Me.OnAttivaLicenzaConProdottoSenzaRegOperationCompleted
            End If
            Me.InvokeAsync("AttivaLicenzaConProdottoSenzaReg", New Object() {NumSerie, CodAtt, Prod, Nome, Azienda, Pass}, Me.AttivaLicenzaConProdottoSenzaRegOperationCompleted, userState)
        End Sub
        
        Private Sub OnAttivaLicenzaConProdottoSenzaRegOperationCompleted(ByVal arg As Object)
            ' Same subscriber check and argument copy as the other completion bridges.
            If (Not (Me.AttivaLicenzaConProdottoSenzaRegCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AttivaLicenzaConProdottoSenzaRegCompleted(Me, New AttivaLicenzaConProdottoSenzaRegCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending event-based call started with the same userState. Its Completed
        ''' event then reports Cancelled as True, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats an endpoint as local when its host is localhost in any letter case and its port
        ''' is at least 1024. Example: host LOCALHOST with port 8080 gives True, while a remote host
        ''' on port 8080 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' No URL means not local, which also keeps Nothing away from the Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string, so such a
            ' value fails here, inside the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Port reports the scheme's default when none is written. An http URL to localhost
            ' without a port is therefore 80 and does not count as local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Handler signature for AttivaProdottoCompleted; the four delegates below follow the same
    ''' pattern with their own args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub AttivaProdottoCompletedEventHandler(ByVal sender As Object, ByVal e As AttivaProdottoCompletedEventArgs)
    
    ''' <summary>
    ''' Completion data for AttivaProdottoAsync. Error, Cancelled and UserState come from the base
    ''' class, and the raw results stay private until Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AttivaProdottoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values from the call, with the string result at index 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the Service completion handlers, can
        ''' create these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws TargetInvocationException wrapping Error if the call failed, or
                ' InvalidOperationException if it was cancelled. Result therefore never returns a
                ' value from a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' Casts the first result to String; the single return element of the wrapped reply
                ' lands at index 0.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub AttivaProdottoLicenzaCompletedEventHandler(ByVal sender As Object, ByVal e As AttivaProdottoLicenzaCompletedEventArgs)
    
    ''' <summary>
    ''' Completion data for AttivaProdottoLicenzaAsync, built the same way as
    ''' AttivaProdottoCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AttivaProdottoLicenzaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Checks Error and Cancelled before touching the results, so a failed call
                ' surfaces as an exception rather than a missing value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub AttivaProdottoLicenzaSenzaRegCompletedEventHandler(ByVal sender As Object, ByVal e As AttivaProdottoLicenzaSenzaRegCompletedEventArgs)
    
    ''' <summary>
    ''' Completion data for AttivaProdottoLicenzaSenzaRegAsync; the string result is held in the
    ''' private array until Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AttivaProdottoLicenzaSenzaRegCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Same guard as the other Result getters: it throws on error or cancellation.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub AttivaLicenzaConProdottoCompletedEventHandler(ByVal sender As Object, ByVal e As AttivaLicenzaConProdottoCompletedEventArgs)
    
    ''' <summary>
    ''' Completion data for AttivaLicenzaConProdottoAsync, the first of the six-parameter
    ''' operations.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AttivaLicenzaConProdottoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Only a call that completed without error or cancellation reaches the cast below.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub AttivaLicenzaConProdottoSenzaRegCompletedEventHandler(ByVal sender As Object, ByVal e As AttivaLicenzaConProdottoSenzaRegCompletedEventArgs)
    
    ''' <summary>
    ''' Completion data for AttivaLicenzaConProdottoSenzaRegAsync, which like the others exposes one
    ''' string through Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AttivaLicenzaConProdottoSenzaRegCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows the recorded failure or reports cancellation before the string is
                ' returned.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
