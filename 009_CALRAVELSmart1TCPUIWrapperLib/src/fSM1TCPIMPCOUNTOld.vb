' Designer half of a device window form whose Dispose releases the designer component container
' before the base window, and which holds tab index constants, counter type labels and fields kept
' across updates.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fSM1TCPIMPCOUNTOld
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base window is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The six tab indices run from 0 to 5 in sequence.
    ''' </summary>
    Protected Const TAB_CLOCK As Integer = 0
    Protected Const TAB_REAL_TIME As Integer = 1
    Protected Const TAB_SETTINGS As Integer = 2
    Protected Const TAB_CLEARCOUNTER As Integer = 3
    Protected Const TAB_PRINTER As Integer = 4
    Protected Const TAB_MANUFACTURER As Integer = 5

    Private _varDLTimeOldMonitorStatus As CALRAVEL.Vars.VAR_MON
    Private _varDLTimeOldInterval As Double
    Dim oldFW As Boolean = False

    ''' <summary>
    ''' Seven labels indexed 0 to 6.
    ''' </summary>
    Dim _counterTypeString() As String = {"GENERICO", "GAS", "ACQUA", "P_ATT_IN", "P_REATT_IN", "P_ATT_OUT", "P_REATT_OUT"}

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
