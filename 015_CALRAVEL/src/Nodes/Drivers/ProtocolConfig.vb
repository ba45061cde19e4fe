Imports ZabutLegacy

Namespace Nodes.Drivers
    ''' <summary>
    ''' parametri legge protocollo aggiornabili dopo caricamento nodo
    ''' </summary>
    <Serializable()> Public Class ProtocolConfigTimeouts
        Public Retry As Short                 ' nr. invii prima di andare in errore
        Public BetweenRequestsMsecs As Int32  ' intervallo tra due richieste  
        Public ReadTimeoutMsecs As Int32      ' se non si riceve risposta dopo il timeout si ritenta o si va in  errore  
        Public WriteTimeoutMsecs As Int32     ' timeout all'invio (lato pc) pensato per comunicazione tcp
        Public WriteCompleteMsecs As Int32    ' secondi di attesa per scrittura nr. bytes 
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Friend constructor: only this assembly creates instances, and Timeouts is set from the
    ''' start.
    ''' </summary>
    <Serializable()> Public Class ProtocolConfig
        Private _timeouts As ProtocolConfigTimeouts

        Friend Sub New()
            _timeouts = New ProtocolConfigTimeouts()
        End Sub
        Public ReadOnly Property Timeouts() As ProtocolConfigTimeouts
            Get
                Return _timeouts
            End Get
        End Property

        Public Function Clone() As ProtocolConfig
            ' Both classes stay Serializable because Clone and GetValuesFrom pass them to
            ' ObjectCopy.
            Clone = CType(Adranon.BinSerializeEx.ObjectCopy(Me), ProtocolConfig)
        End Function
        Public Sub GetValuesFrom(ByVal pc As ProtocolConfig)
            ' Only the timeouts are taken from pc, and _timeouts is replaced rather than updated
            ' field by field.
            _timeouts = CType(Adranon.BinSerializeEx.ObjectCopy(pc.Timeouts), ProtocolConfigTimeouts)
        End Sub
    End Class

    ''' <summary>
    ''' A Structure, so assigning or passing it by value copies every field.
    ''' </summary>
    <Serializable()> Public Structure NetConfigPort
        Public Type As PORT_TYPE
        ''' <summary>
        ''' COM1, etc...
        ''' </summary>
        ''' <remarks></remarks>
        Public Address As String
        ''' <summary>
        ''' 9600, 8, N, 1
        ''' </summary>
        ''' <remarks></remarks>
        Public Settings As String
        Public RTSEnabled As Boolean
        Public DTREnabled As Boolean
        Public KeepPortOpenedWhenSocketError As Boolean

        Function IsSerialPort() As Boolean
            Select Case Type
                ' A virtual pair counts as serial, the same as a physical RS232 or RS485 port.
                Case PORT_TYPE.PT_232, PORT_TYPE.PT_485, PORT_TYPE.PT_232_VIRTUAL_PAIR
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Overrides Function ToString() As String
            Dim sType As String
            Select Case Type
                Case PORT_TYPE.PT_232, PORT_TYPE.PT_232_VIRTUAL_PAIR
                    sType = "RS232 "
                Case PORT_TYPE.PT_485
                    sType = "RS485 "
                Case PORT_TYPE.PT_TCP
                    sType = "TCP "
                Case Else
                    sType = String.Empty
            End Select
            ' Type PT_232 with Address "COM1" and Settings "9600, 8, N, 1" gives "RS232 COM1 9600,
            ' 8, N, 1". An unknown type has no prefix.
            Return sType & Address & " " & Settings
        End Function
    End Structure


End Namespace
