' Declares five data-contract message bodies that carry activation requests to a remote service.
' Each body holds the same string fields NumSerie, CodAtt, Nome, Azienda and Pass in a fixed wire
' order, and the two "ConProdotto" bodies insert Prod as the third member. No body has behaviour
' beyond its two constructors: callers fill every field at once or set fields one by one, and the
' serializer writes the members in their Order values. A field left as Nothing is dropped from the
' message instead of being sent as nil.
Namespace RalravikSupport
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these constructors. The DataContract
    ''' namespace qualifies every element name on the wire, so it must keep matching what the
    ''' service expects or the fields will not bind.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://www.Ceamsupport.it")>  _
    Public Class AttivaProdottoRequestBody
        
        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing value leaves out the NumSerie element entirely.
        ''' Order 0 makes it the first element written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public NumSerie As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodAtt As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Nome As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Azienda As String
        
        ''' <summary>
        ''' Pass is sent as a plain string member of the message, so its protection depends only on
        ''' the transport the binding uses.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Pass As String
        
        ''' <summary>
        ''' Leaves every field as Nothing, so serializing an untouched instance produces an empty
        ''' body element.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameter order follows the Order values, so a positional call maps onto the wire
        ''' order one to one.
        ''' </summary>
        Public Sub New(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            MyBase.New
            Me.NumSerie = NumSerie
            Me.CodAtt = CodAtt
            Me.Nome = Nome
            Me.Azienda = Azienda
            Me.Pass = Pass
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://www.Ceamsupport.it")>  _
    Public Class AttivaProdottoLicenzaRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public NumSerie As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodAtt As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Nome As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Azienda As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Pass As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            MyBase.New
            Me.NumSerie = NumSerie
            Me.CodAtt = CodAtt
            Me.Nome = Nome
            Me.Azienda = Azienda
            Me.Pass = Pass
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://www.Ceamsupport.it")>  _
    Public Class AttivaProdottoLicenzaSenzaRegRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public NumSerie As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodAtt As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Nome As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Azienda As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Pass As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            MyBase.New
            Me.NumSerie = NumSerie
            Me.CodAtt = CodAtt
            Me.Nome = Nome
            Me.Azienda = Azienda
            Me.Pass = Pass
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://www.Ceamsupport.it")>  _
    Public Class AttivaLicenzaConProdottoRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public NumSerie As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodAtt As String
        
        ''' <summary>
        ''' Prod takes Order 2, which shifts Nome, Azienda and Pass to 3, 4 and 5 in this type.
        ''' Orders must stay unique and ascending when members are added, or the element sequence
        ''' changes.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Prod As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Nome As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Azienda As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Pass As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Prod is the third positional argument, matching its Order of 2. Swapping arguments with
        ''' the five-field overloads in mind would silently put values into the wrong fields.
        ''' </summary>
        Public Sub New(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            MyBase.New
            Me.NumSerie = NumSerie
            Me.CodAtt = CodAtt
            Me.Prod = Prod
            Me.Nome = Nome
            Me.Azienda = Azienda
            Me.Pass = Pass
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://www.Ceamsupport.it")>  _
    Public Class AttivaLicenzaConProdottoSenzaRegRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public NumSerie As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodAtt As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Prod As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Nome As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Azienda As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Pass As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns all six fields in wire order. Passing Nothing for any argument omits that
        ''' element from the request.
        ''' </summary>
        Public Sub New(ByVal NumSerie As String, ByVal CodAtt As String, ByVal Prod As String, ByVal Nome As String, ByVal Azienda As String, ByVal Pass As String)
            MyBase.New
            Me.NumSerie = NumSerie
            Me.CodAtt = CodAtt
            Me.Prod = Prod
            Me.Nome = Nome
            Me.Azienda = Azienda
            Me.Pass = Pass
        End Sub
    End Class
End Namespace
