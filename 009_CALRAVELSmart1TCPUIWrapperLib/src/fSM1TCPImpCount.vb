' Holds the designer-declared controls and the protected state of a device window form that
' extends DeviceWindowPlus. The controls are declared WithEvents so event handlers elsewhere in
' the class can bind to them. The protected fields and constants are shared with derived classes.
' No logic runs here; the declarations only fix names and types.
Imports CALRAVEL.Nodes
Imports CALRAVEL.GeneralFunc
Imports CALRAVEL.Nodes.DEVICES
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports CALRAVEL.Smart1.TCP.WrapperLib
Imports CALRAVEL.Smart1.Wired.WrapperLib
Imports CALRAVEL.Const
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports PeldedorLegacy.Utils
Imports CALRAVEL.Smart1.Wired.UI.WrapperLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class fSM1TCPImpCount
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' For a WithEvents field, assigning a new control detaches its Handles-clause handlers from
    ''' the old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents SetETH As Button
    Friend WithEvents BtnFlash As Button
    Friend WithEvents Label16 As Label
    Friend WithEvents EthTimeH As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents EthTimeM As TextBox
    Friend WithEvents CbEthReset As CheckBox
    Friend WithEvents Label40 As Label
    Friend WithEvents tbResH4 As TextBox
    Friend WithEvents tbResH3 As TextBox
    Friend WithEvents tbResH2 As TextBox
    Friend WithEvents tbResH1 As TextBox
    Friend WithEvents Label50 As Label
    Friend WithEvents lMean6 As Label
    Friend WithEvents Label48 As Label
    Friend WithEvents Label47 As Label
    Friend WithEvents lMean5 As Label
    Friend WithEvents lIn5 As Label
    Friend WithEvents lIn6 As Label
    Friend WithEvents Label42 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label46 As Label
    Friend WithEvents cbEnPrinter As CheckBox
    Friend WithEvents tbSetCount4 As TextBox
    Friend WithEvents tbSetCount3 As TextBox
    Friend WithEvents tbSetCount2 As TextBox
    Friend WithEvents tbSetCount1 As TextBox
    Friend WithEvents Label11 As Label

#Region "Var Declare"
    ''' <summary>
    ''' Dim inside a class declares private fields; the Double starts at zero until something
    ''' assigns it.
    ''' </summary>
    Dim _varDLTimeOldMonitorStatus As CALRAVEL.Vars.VAR_MON, _varDLTimeOldInterval As Double
#End Region

#Region "Var"

    ''' <summary>
    ''' Being Const, this string is fixed at compile time and copied into any code that reads it.
    ''' </summary>
    Protected Const _firmwareVersionR2 As String = "6.0.0"


    'this is a Flag for Init RTC

    'quando polling cerca di leggere se mai si rompe qualcosa
    ''' <summary>
    ''' Upper limit paired with _RTFaultTimes; both are Integer counts of polling read faults.
    ''' </summary>
    Protected Const _RTFaultTimesMAX As Integer = 3

    ''' <summary>
    ''' Each of these fields holds its type's default until assigned; _newSetup below has the same
    ''' KfactorStruct type as _setup.
    ''' </summary>
    Protected _setup As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.KfactorStruct
    Protected _printerSettings As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.PrintSettings
    Protected _autoReset As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.AutoReset
    Protected _offsets As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.Offsets
    Protected _newSetup As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.KfactorStruct

    ''' <summary>
    ''' Four distinct consecutive values, 1 through 4, so each tab can be told apart by a single
    ''' comparison.
    ''' </summary>
    Protected Const TAB_REALTIME As Integer = 1
    Protected Const TAB_SETUP As Integer = 2
    Protected Const TAB_DATALOGGER As Integer = 3
    Protected Const TAB_PRINTER As Integer = 4


#End Region

#Region "Security Service Var"

#End Region


End Class
