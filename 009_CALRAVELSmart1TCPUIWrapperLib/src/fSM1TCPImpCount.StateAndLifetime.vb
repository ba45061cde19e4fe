Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports System.ComponentModel
Imports CALRAVEL.Nodes
Imports CALRAVEL.Smart1.TCP.WrapperLib.Tools.TCP
Imports CALRAVEL.Smart1.TCP.WrapperLib
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes

Partial Public Class fSM1TCPImpCount
    Inherits DeviceWindowPlus

#Region "Variables"


    Protected _ISfirmwareVersionR2 As Boolean = False
    Protected _isNetScan As Boolean = False
    Protected _polling As Boolean = False
    Protected _oldFW As Boolean = False

    Protected _initRTC As Boolean = False

    Protected _RTFaultTimes As Integer = 0

    'Variabili per gestire I settings delle costanti letti dalla periferica in modo da poterle riportare in scrittura
    'senza modificarle se non attraverso una opzione del drag and drop
    Protected _triggerTime As Double = Double.MinValue
    Private LoginMutex As Boolean = False
    Private _counterTypeString As String() = New String() {"Generic", "Gas", "Water", "Act Pow IN", "React Pow IN", "Act Pow OUT", "React Pow OUT", "Dig. IN"}




#End Region

#Region " Component Designer generated code "

    ''' <summary>
    ''' InitializeComponent creates the designer controls, so it has to run before any other code
    ''' uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Required by the Component Designer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base class still releases the form even if disposing
        ' the components throws.
        Try
            ' Components are released only on an explicit Dispose call. During finalization,
            ' disposing is False and other managed objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                Me.components.Dispose()
            End If
        Finally
            'Release the form data
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region


End Class
