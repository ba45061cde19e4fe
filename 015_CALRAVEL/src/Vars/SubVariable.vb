' Describes a sub-variable that Var collects. It holds identifiers, a numeric and a text address,
' generic parameters, the current value and a queue of datalogger blocks. Var.AddSubVariable
' stores these in a SortedList keyed by FullAddress, so FullAddress must be set, and must be
' unique within the parent, before the instance is added. Var.GetSubVariableByID later finds it by
' ID. Every property is a plain stored field except Blocks, which is fixed per instance and filled
' through EnqueueDataLoggerBlock.
Imports CALRAVEL.Vars.Datalogger
Imports StruttureDati.Datalogger

Namespace Vars
    <Serializable()> _
    Public Class SubVariable
        ''' <summary>
        ''' Starts both address strings as empty strings rather than Nothing, so adding an
        ''' unconfigured instance to Var's sorted list never uses a null key.
        ''' </summary>
        Public Sub New()
            StringAddress = ""
            FullAddress = ""
        End Sub
        Private _id As String
        Public Property ID As String
            Get
                Dim retval As String = _id
                Return retval
            End Get
            Set(ByVal value As String)
                _id = value
            End Set
        End Property

        Private _enumID As Integer
        Public Property EnumID As Integer
            Get
                Dim retval As Integer = _enumID
                Return retval
            End Get
            Set(ByVal value As Integer)
                _enumID = value
            End Set
        End Property

        Private _address As Integer
        Public Property Address As Integer
            Get
                Dim retval As Integer = _address
                Return retval
            End Get
            Set(ByVal value As Integer)
                _address = value
            End Set
        End Property

        Private _StringAddress As String
        Public Property StringAddress As String
            Get
                Return _StringAddress
            End Get
            Set(ByVal value As String)
                _StringAddress = value
            End Set
        End Property

        ''' <summary>
        ''' Each instance gets its own parameters object, so instances never share settings unless
        ''' the setter assigns a shared one.
        ''' </summary>
        Private _genericParams As New VarGenericParameters
        Public Property GenericParams As VarGenericParameters
            Get
                Dim retval As VarGenericParameters = _genericParams
                Return retval
            End Get
            Set(ByVal value As VarGenericParameters)
                _genericParams = value
            End Set
        End Property

        Private _varValue As Object 'value of type (VarX)GenericVariable.type
        Public Property VarValue As Object
            Get
                Dim retval As Object = _varValue
                Return retval
            End Get
            Set(ByVal value As Object)
                _varValue = value
            End Set
        End Property

        Private _FullAddress As String
        Public Property FullAddress As String
            Get
                Return _FullAddress
            End Get
            Set(ByVal value As String)
                _FullAddress = value
            End Set
        End Property

        ''' <summary>
        ''' Created once per instance and exposed read-only, so callers can enqueue into it but
        ''' cannot swap the queue.
        ''' </summary>
        Private _blocks As CALRAVEL.Vars.Datalogger.DLBlocks = New CALRAVEL.Vars.Datalogger.DLBlocks()
        Public ReadOnly Property Blocks As CALRAVEL.Vars.Datalogger.DLBlocks
            Get
                Return _blocks
            End Get
        End Property
        ''' <summary>
        ''' A Nothing block is ignored, so the queue only ever receives real blocks.
        ''' </summary>
        Public Sub EnqueueDataLoggerBlock(ByVal block As StruttureDati.Datalogger.DLBlock)
            If block Is Nothing Then Exit Sub
            _blocks.Enqueue(block)
        End Sub
    End Class
End Namespace
