Imports System.Data.Common
Imports ClassiBase.GlobalFunctions

''' <summary>
''' Table collection contract for grouped objects; it adds the group settings and this enum.
''' </summary>
Public Interface IMyTableCollBaseGroup(Of T1 As {IMyCollObj(Of T2)}, T2 As IComparable) : Inherits IMyTableCollBase(Of T1, T2)
    ''' <summary>
    ''' The members keep the fixed values 0 and 1.
    ''' </summary>
    Enum TIPO_PARAMETRO
        TP_INTEGER = 0
        TP_STRING = 1
    End Enum

    Property CampoGruppo As String

    Property StoredProcedureGruppi As String

    Property Parametro As String

    Property TipoParametro As TIPO_PARAMETRO

End Interface
