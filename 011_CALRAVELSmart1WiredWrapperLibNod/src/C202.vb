' Plain serializable holders for device settings that only store values and do no validation, so
' any range checks belong to the code that fills them.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes

#Region "DEVICE STUCTURES"

<Serializable()>
Public Class C202URT_CALIBR
    ''' <summary>
    ''' Explicit numbers fix the integer each member stores as, so saved or serialized values stay
    ''' the same if members are reordered.
    ''' </summary>
    Public Enum COMPORTAMENTO_CONDENSA
        CC_ULTIMOVALORE = 0
        CC_VALOREALTO = 1
        CC_VALOREBASSO = 2
    End Enum
    Public Enum COMPORTAMENTO_SONDAROTTA
        CS_ULTIMOVALORE = 0
        CS_VALOREALTO = 1
        CS_VALOREBASSO = 2
    End Enum

    Private _ComportamentoCondensa As COMPORTAMENTO_CONDENSA
    Private _ComportamentoSondaRotta As COMPORTAMENTO_SONDAROTTA

    Public Property ComportamentoCondensa As COMPORTAMENTO_CONDENSA
        Get
            Return _ComportamentoCondensa
        End Get
        Set(ByVal value As COMPORTAMENTO_CONDENSA)
            _ComportamentoCondensa = value
        End Set
    End Property
    Public Property ComportamentoSondaRotta As COMPORTAMENTO_SONDAROTTA
        Get
            Return _ComportamentoSondaRotta
        End Get
        Set(ByVal value As COMPORTAMENTO_SONDAROTTA)
            _ComportamentoSondaRotta = value
        End Set
    End Property
End Class

<Serializable>
Public Class C202DP_Probe
    Public Address As Byte
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so it can be compared without a null check
    ''' unless reassigned.
    ''' </summary>
    Public Type As String = ""
End Class

<Serializable()>
Public Class C202DP_RiscaldatoreURT
    Public Enable As Boolean
    Public ValoreAccensione As Single = 0
    Public ValoreSpegnimento As Single = 0
End Class

<Serializable()>
Public Class C202DP_Pump
    Public Enabled As Boolean = False
    ''' <summary>
    ''' Short caps these values at 32767, and assigning more overflows.
    ''' </summary>
    Public ProbeSamplingMins As Short = 0
    Public PumpONSecs As Short = 0
End Class

#End Region
