Option Strict On
Option Explicit On

Namespace RalravikSupport
    ' The SOAP messages of the ServiceSoap operations: each request wraps its RequestBody (Reference.vb)
    ' in the element named after the operation, each response wraps <Op>ResponseBody in <Op>Response.

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaProdottoRequest

        ''' <summary>
        ''' With IsWrapped False no element is added around the body members, so this one member,
        ''' named by Name and not by the field, is the whole SOAP body; renaming the Body field
        ''' leaves the message unchanged, while changing Name or Namespace changes it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaProdotto", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaProdottoRequestBody
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaProdottoResponse

        ''' <summary>
        ''' The reply's body element is matched to Body by this Name and Namespace, so both must
        ''' equal what the service sends or the reply is not read into Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaProdottoResponse", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaProdottoResponseBody
    End Class

    ''' <summary>
    ''' Same namespace as the body member, so the result element is expected in the same namespace
    ''' as the response element around it.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.Ceamsupport.it")>
    Public Class AttivaProdottoResponseBody

        ''' <summary>
        ''' No Name is set, so the field name is the XML element name and renaming it changes what
        ''' is read. With EmitDefaultValue False a Nothing result is not written, and a reply
        ''' without the element leaves the field Nothing, so callers can get Nothing as well as a
        ''' string. Order 0 only matters once a second member is added.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public AttivaProdottoResult As String
    End Class

    ''' <summary>
    ''' Same shape as the AttivaProdotto pair; only the element Name and the body type differ.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaProdottoLicenzaRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaProdottoLicenza", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaProdottoLicenzaRequestBody
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaProdottoLicenzaResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaProdottoLicenzaResponse", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaProdottoLicenzaResponseBody
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.Ceamsupport.it")>
    Public Class AttivaProdottoLicenzaResponseBody

        ''' <summary>
        ''' Like AttivaProdottoResult, the element is named after this field and stays Nothing when
        ''' the reply leaves it out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public AttivaProdottoLicenzaResult As String
    End Class

    ''' <summary>
    ''' Same pattern again, with this operation's element Name and body type.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaProdottoLicenzaSenzaRegRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaProdottoLicenzaSenzaReg", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaProdottoLicenzaSenzaRegRequestBody
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaProdottoLicenzaSenzaRegResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaProdottoLicenzaSenzaRegResponse", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaProdottoLicenzaSenzaRegResponseBody
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.Ceamsupport.it")>
    Public Class AttivaProdottoLicenzaSenzaRegResponseBody

        ''' <summary>
        ''' Element named after the field; Nothing when absent from the reply.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public AttivaProdottoLicenzaSenzaRegResult As String
    End Class

    ''' <summary>
    ''' Same pattern again, with this operation's element Name and body type.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaLicenzaConProdottoRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaLicenzaConProdotto", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaLicenzaConProdottoRequestBody
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaLicenzaConProdottoResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaLicenzaConProdottoResponse", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaLicenzaConProdottoResponseBody
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.Ceamsupport.it")>
    Public Class AttivaLicenzaConProdottoResponseBody

        ''' <summary>
        ''' Element named after the field; Nothing when absent from the reply.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public AttivaLicenzaConProdottoResult As String
    End Class

    ''' <summary>
    ''' Same pattern again, with this operation's element Name and body type.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaLicenzaConProdottoSenzaRegRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaLicenzaConProdottoSenzaReg", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaLicenzaConProdottoSenzaRegRequestBody
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class AttivaLicenzaConProdottoSenzaRegResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AttivaLicenzaConProdottoSenzaRegResponse", [Namespace]:="http://www.Ceamsupport.it", Order:=0)>
        Public Body As AttivaLicenzaConProdottoSenzaRegResponseBody
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.Ceamsupport.it")>
    Public Class AttivaLicenzaConProdottoSenzaRegResponseBody

        ''' <summary>
        ''' Element named after the field; Nothing when absent from the reply.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public AttivaLicenzaConProdottoSenzaRegResult As String
    End Class
End Namespace
