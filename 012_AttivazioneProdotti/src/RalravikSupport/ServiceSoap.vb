' Declares the WCF service contract that a client channel uses to call five operations on a remote
' SOAP service. Each operation is declared twice: as a blocking call and as a Task-returning call.
' Both members of a pair carry the same Action, so WCF treats them as one operation on the wire.
' The Task form lets callers await the reply without blocking a thread. Every call takes one
' request message object and returns one response message object, so the values travel inside
' those wrappers rather than as separate arguments.
Option Strict On
Option Explicit On

Imports System.ServiceModel

Namespace RalravikSupport
    
    ''' <summary>
    ''' ConfigurationName is the contract name that client endpoint entries in the application's
    ''' configuration must refer to. Namespace sets the XML namespace used for the contract's
    ''' messages.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.Ceamsupport.it", ConfigurationName:="RalravikSupport.ServiceSoap")>  _
    Public Interface ServiceSoap
        
        ''' <summary>
        ''' Blocking form: the calling thread waits until the response message arrives or the
        ''' channel throws.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaProdotto", ReplyAction:="*")>  _
        Function AttivaProdotto(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest) As AttivazioneProdotti.RalravikSupport.AttivaProdottoResponse
        
        ''' <summary>
        ''' Task form of AttivaProdotto. The shared Action value is what pairs it with the blocking
        ''' method, so the two Action strings must stay identical.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaProdotto", ReplyAction:="*")>  _
        Function AttivaProdottoAsync(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoResponse)
        
        ''' <summary>
        ''' Same pairing for AttivaProdottoLicenza: one request type in, one response type out, with
        ''' blocking and Task forms under one Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaProdottoLicenza", ReplyAction:="*")>  _
        Function AttivaProdottoLicenza(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest) As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaProdottoLicenza", ReplyAction:="*")>  _
        Function AttivaProdottoLicenzaAsync(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaResponse)
        
        ''' <summary>
        ''' AttivaProdottoLicenzaSenzaReg follows the same request/response shape under its own
        ''' Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaProdottoLicenzaSenzaReg", ReplyAction:="*")>  _
        Function AttivaProdottoLicenzaSenzaReg(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest) As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaProdottoLicenzaSenzaReg", ReplyAction:="*")>  _
        Function AttivaProdottoLicenzaSenzaRegAsync(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaProdottoLicenzaSenzaRegResponse)
        
        ''' <summary>
        ''' AttivaLicenzaConProdotto has its own request and response types, still one message in
        ''' and one out.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaLicenzaConProdotto", ReplyAction:="*")>  _
        Function AttivaLicenzaConProdotto(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest) As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaLicenzaConProdotto", ReplyAction:="*")>  _
        Function AttivaLicenzaConProdottoAsync(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoResponse)
        
        ''' <summary>
        ''' AttivaLicenzaConProdottoSenzaReg is the last blocking/Task pair and uses the same shape
        ''' and Action pairing as the others.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaLicenzaConProdottoSenzaReg", ReplyAction:="*")>  _
        Function AttivaLicenzaConProdottoSenzaReg(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest) As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.Ceamsupport.it/AttivaLicenzaConProdottoSenzaReg", ReplyAction:="*")>  _
        Function AttivaLicenzaConProdottoSenzaRegAsync(ByVal request As AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegRequest) As System.Threading.Tasks.Task(Of AttivazioneProdotti.RalravikSupport.AttivaLicenzaConProdottoSenzaRegResponse)
    End Interface
    
End Namespace
