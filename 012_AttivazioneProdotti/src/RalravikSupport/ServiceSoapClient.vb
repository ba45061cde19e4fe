' Wraps a SOAP service behind a client built on the platform's ClientBase and exposes five
' operations, each in four forms. For each operation, a convenience overload copies its string
' arguments into a new request body and calls the matching interface implementation. That
' implementation forwards the whole request message to the channel the base class manages.
' Synchronous convenience overloads unwrap the single string result, while the asynchronous ones
' hand back the Task of the full response message. The class declares no fields, so endpoint,
' binding and channel lifetime come only from ClientBase and are fixed at construction.
Option Strict On
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.ServiceModel
Imports System.Threading.Tasks


Namespace RalravikSupport
    
    ''' <summary>
    ''' Typed client for the ServiceSoap contract. ClientBase supplies the channel, the
    ''' configuration lookup and the Open/Close/Abort lifetime, and this class only maps calls onto
    ''' it. The debugger attribute makes stepping pass over these members. Close or dispose an
    ''' instance when finished with it. Once its channel has faulted, the communication object
    ''' cannot be reused, so a new instance is needed.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of AttivazioneProdotti.RalravikSupport.ServiceSoap)
        Implements AttivazioneProdotti.RalravikSupport.ServiceSoap
        
        ''' <summary>
        ''' Reads the endpoint configured for the ServiceSoap contract from the application
        ''' configuration. ClientBase throws if it cannot pick exactly one such endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the endpoint element whose name matches endpointConfigurationName, so the same
        ''' contract can be configured several times and chosen at run time.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named endpoint's binding and behaviors but replaces its address with
        ''' remoteAddress, given as a URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string form, but takes a ready EndpointAddress, which can also carry
        ''' identity and address headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code with no configuration lookup, so both binding and
        ''' address must be supplied.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Request-message form, marked as an advanced member for IntelliSense so the string
        ''' overload shows first. Every AttivaProdotto call ends up here and goes on to Channel,
        ''' which ClientBase creates and opens on first use.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaProdotto( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest) As AttivazioneProdotti.RalravikSupport.AttivaProdottoResponse Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaProdotto
            Return MyBase.Channel.AttivaProdotto(request)
        End Function
        
        ''' <summary>
        ''' Packs the five strings into a fresh request body without any checks, so Nothing or empty
        ''' values are passed through unchanged.
        ''' </summary>
        Public Function AttivaProdotto(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest = New AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaProdottoRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            ' Casting Me to the contract routes the call through the interface implementation
            ' above, so messages built here or by a caller take the same path to the channel.
            ' Service faults and communication or timeout errors surface here as exceptions.
            Dim retVal As AttivazioneProdotti.RalravikSupport.AttivaProdottoResponse = CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaProdotto(inValue)
            ' Returns only the result string, reading it through Body without a check.
            Return retVal.Body.AttivaProdottoResult
        End Function
        
        ''' <summary>
        ''' Asynchronous request form, whose Task comes straight from the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaProdottoAsync( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoResponse) Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaProdottoAsync
            Return MyBase.Channel.AttivaProdottoAsync(request)
        End Function
        
        ''' <summary>
        ''' Builds the same body as the synchronous overload but returns the whole response message,
        ''' so the caller reads Body.AttivaProdottoResult from the awaited value.
        ''' </summary>
        Public Function AttivaProdottoAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoResponse)
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest = New AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaProdottoRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            ' There is no await here: the Task is returned as is, so this method finishes before
            ' the service replies.
            Return CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaProdottoAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Request-message form for AttivaProdottoLicenza, forwarded unchanged to the channel like
        ''' the other request forms.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaProdottoLicenza( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest) As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaResponse Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaProdottoLicenza
            Return MyBase.Channel.AttivaProdottoLicenza(request)
        End Function
        
        ''' <summary>
        ''' Takes the same five arguments in the same order as AttivaProdotto but fills an
        ''' AttivaProdottoLicenza request, so switching between the two only needs the method name
        ''' changed.
        ''' </summary>
        Public Function AttivaProdottoLicenza(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            Dim retVal As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaResponse = CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaProdottoLicenza(inValue)
            ' Unwraps the result string from the response body, as the other synchronous overloads
            ' do.
            Return retVal.Body.AttivaProdottoLicenzaResult
        End Function
        
        ''' <summary>
        ''' Task-returning request form; awaiting it is left to the caller.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaProdottoLicenzaAsync( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaResponse) Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaProdottoLicenzaAsync
            Return MyBase.Channel.AttivaProdottoLicenzaAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the full response message rather than the result string, so callers read
        ''' Body.AttivaProdottoLicenzaResult after awaiting.
        ''' </summary>
        Public Function AttivaProdottoLicenzaAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaResponse)
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            Return CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaProdottoLicenzaAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Request-message form for AttivaProdottoLicenzaSenzaReg, forwarded unchanged like the
        ''' others.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaProdottoLicenzaSenzaReg( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest) As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegResponse Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaProdottoLicenzaSenzaReg
            Return MyBase.Channel.AttivaProdottoLicenzaSenzaReg(request)
        End Function
        
        ''' <summary>
        ''' Every parameter is a String, so Option Strict cannot catch arguments passed in the wrong
        ''' order. For example, swapping Nome and Azienda still compiles and sends each value in the
        ''' other's field.
        ''' </summary>
        Public Function AttivaProdottoLicenzaSenzaReg(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            Dim retVal As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegResponse = CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaProdottoLicenzaSenzaReg(inValue)
            ' Unwraps the result string, and Nothing in that field reaches the caller as Nothing.
            Return retVal.Body.AttivaProdottoLicenzaSenzaRegResult
        End Function
        
        ''' <summary>
        ''' Asynchronous request form, returning the channel's Task directly.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaProdottoLicenzaSenzaRegAsync( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegResponse) Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaProdottoLicenzaSenzaRegAsync
            Return MyBase.Channel.AttivaProdottoLicenzaSenzaRegAsync(request)
        End Function
        
        ''' <summary>
        ''' Asynchronous convenience form; the result string is at
        ''' Body.AttivaProdottoLicenzaSenzaRegResult on the awaited response.
        ''' </summary>
        Public Function AttivaProdottoLicenzaSenzaRegAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegResponse)
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            Return CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaProdottoLicenzaSenzaRegAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Request-message form for AttivaLicenzaConProdotto, the first operation whose body also
        ''' carries a Prod field.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaLicenzaConProdotto( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest) As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoResponse Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaLicenzaConProdotto
            Return MyBase.Channel.AttivaLicenzaConProdotto(request)
        End Function
        
        ''' <summary>
        ''' Takes six strings in the order NumSerie, CodAtt, Prod, Nome, Azienda, Pass. A call with
        ''' ("A", "B", "C", "D", "E", "F") sets NumSerie to A, CodAtt to B, Prod to C, Nome to D,
        ''' Azienda to E and Pass to F.
        ''' </summary>
        Public Function AttivaLicenzaConProdotto(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            ' Prod sits third in both the parameter list and the assignment order. Inserting or
            ' reordering parameters here means updating every positional caller.
            inValue.Body.Prod = Prod
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            Dim retVal As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoResponse = CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaLicenzaConProdotto(inValue)
            ' Unwraps AttivaLicenzaConProdottoResult from the response body.
            Return retVal.Body.AttivaLicenzaConProdottoResult
        End Function
        
        ''' <summary>
        ''' Asynchronous request form whose Task completes with the full response message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaLicenzaConProdottoAsync( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoResponse) Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaLicenzaConProdottoAsync
            Return MyBase.Channel.AttivaLicenzaConProdottoAsync(request)
        End Function
        
        ''' <summary>
        ''' Uses the same six-argument order as the synchronous form but returns the Task of the
        ''' response message rather than the string.
        ''' </summary>
        Public Function AttivaLicenzaConProdottoAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoResponse)
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Prod = Prod
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            Return CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaLicenzaConProdottoAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Request-message form for AttivaLicenzaConProdottoSenzaReg, forwarded to the channel
        ''' unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaLicenzaConProdottoSenzaReg( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest) As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegResponse Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaLicenzaConProdottoSenzaReg
            Return MyBase.Channel.AttivaLicenzaConProdottoSenzaReg(request)
        End Function
        
        ''' <summary>
        ''' Differs from AttivaLicenzaConProdotto only in the request and response types it uses, so
        ''' arguments map to body fields identically.
        ''' </summary>
        Public Function AttivaLicenzaConProdottoSenzaReg(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As String
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Prod = Prod
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            Dim retVal As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegResponse = CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaLicenzaConProdottoSenzaReg(inValue)
            ' Like the other synchronous forms, this call blocks the calling thread until the
            ' service replies or the binding's timeout expires.
            Return retVal.Body.AttivaLicenzaConProdottoSenzaRegResult
        End Function
        
        ''' <summary>
        ''' Asynchronous request form, marked advanced for IntelliSense like every other
        ''' request-message member.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AttivaLicenzaConProdottoSenzaRegAsync( _
                    ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegResponse) Implements AttivazioneProdotti.RalravikSupport.ServiceSoap.AttivaLicenzaConProdottoSenzaRegAsync
            Return MyBase.Channel.AttivaLicenzaConProdottoSenzaRegAsync(request)
        End Function
        
        ''' <summary>
        ''' Fills the body exactly as its synchronous counterpart does and returns the response
        ''' Task.
        ''' </summary>
        Public Function AttivaLicenzaConProdottoSenzaRegAsync(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegResponse)
            Dim inValue As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest()
            inValue.Body = New AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequestBody()
            inValue.Body.NumSerie = NumSerie
            inValue.Body.CodAtt = CodAtt
            inValue.Body.Prod = Prod
            inValue.Body.Nome = Nome
            inValue.Body.Azienda = Azienda
            inValue.Body.Pass = Pass
            ' Returns without awaiting, so service faults surface only when the caller awaits the
            ' Task.
            Return CType(Me,AttivazioneProdotti.RalravikSupport.ServiceSoap).AttivaLicenzaConProdottoSenzaRegAsync(inValue)
        End Function
    End Class
End Namespace
