' Base form for device windows. Init stores the address, service and callback, and the Show and
' ShowDialog overloads expose the form through iDeviceWindow. Closing goes through a custom
' FormClosing event with a by-reference argument. A close reason is recorded once, either
' ApplicationExitCall from Close or the reason from the first native closing event, and the
' handlers' Cancel decision is copied back to the form. Logon flags are stored here and passed on
' to overridable hooks for subclasses.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports PeldedorLegacy
Namespace Nodes.Devices
Public Class DeviceWindow
	Inherits Form
    Implements iDeviceWindow, ILogonHandler

    Protected _address As String
    Protected _service As IDeviceService
    Protected WithEvents _serviceCallBack As IDeviceCallBack
    ''' <summary>
    ''' Stays CloseReason.None until Close or the first FormClosing sets it; derived classes read it
    ''' through the CloseReason property.
    ''' </summary>
    Private _closeReason As CloseReason

    Public Sub Init(ByVal Address As String, ByVal Service As IDeviceService, ByVal ServiceCallBack As IDeviceCallBack) Implements iDeviceWindow.Init

        Me._address = Address
        Me._service = Service
        Me._serviceCallBack = ServiceCallBack
        Me._closeReason = CloseReason.None

    End Sub

    Public Overloads Sub Show() Implements iDeviceWindow.Show

        MyBase.Show()
        ' Activate also brings an already visible window to the front.
        Me.Activate()

    End Sub

    Public Overloads Sub Show(ByVal owner As IWin32Window) Implements iDeviceWindow.Show

        MyBase.Show(owner)

    End Sub

    Public Overloads Sub ShowDialog() Implements iDeviceWindow.ShowDialog

        MyBase.ShowDialog()

    End Sub

    Public Overloads Sub ShowDialog(ByVal owner As IWin32Window) Implements iDeviceWindow.ShowDialog

        MyBase.ShowDialog(owner)

    End Sub

    Private Sub DeviceWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DrawDefault()

    End Sub

    'Nascondere i pulsanti di sistema non mi azzera il valore di ritorno dei 
    'pulsanti presenti, quindi non posso usare anche il CancelEventArgs.Cancel
    'per la conferma della chiusura mediante alt+F4.
    'Devo usare questa strategia. 
	Public Event FormClosing(ByVal sender As Object, ByRef e As FormClosingEventArgs)
    ''' <summary>
    ''' Private event that callers see only as iDeviceWindow.Disposed; it is raised from the form's
    ''' own Disposed handler.
    ''' </summary>
    Private Event DisposedEx() Implements iDeviceWindow.Disposed

	Public Overloads Sub Close() Implements iDeviceWindow.Close

		Me._closeReason = CloseReason.ApplicationExitCall
		MyBase.Close()

	End Sub

	Private Sub DeviceWindow_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

		' Nothing compares equal to CloseReason.None, so a reason already set by Close is kept,
		' and the native reason is used only when none was recorded.
		If Me._closeReason = Nothing Then
			Me._closeReason = e.CloseReason
		End If

		' A new args object is raised so handlers see the stored reason rather than the native
		' one; its Cancel value is then copied back to stop the close.
		Dim singleEvent As New FormClosingEventArgs(Me._closeReason, e.Cancel)
		RaiseEvent FormClosing(sender, singleEvent)
		e.Cancel = singleEvent.Cancel

	End Sub

	Protected ReadOnly Property CloseReason() As CloseReason
		Get

			Return Me._closeReason

		End Get
	End Property


    Private Sub DeviceWindow_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        RaiseEvent DisposedEx()
    End Sub

    Private Sub DeviceWindow_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        DrawDefault()
    End Sub

#Region "Privilegi"
    Protected _IsManufacturerLogon As Boolean = False
    Protected _IsMaintenanceLogon As Boolean = False

    Property IsManufacturerLogon As Boolean Implements ILogonHandler.IsManufacturerLogon, iDeviceWindow.IsManufacturerLogon
        Get
            Return _IsManufacturerLogon
        End Get
        Set(ByVal value As Boolean)
            _IsManufacturerLogon = value
            ' The setter calls the hook on every assignment, even when the value does not change.
            OnManufacturerLogon(value)
        End Set
    End Property
    Property IsMaintenanceLogon As Boolean Implements ILogonHandler.IsMaintenanceLogon, iDeviceWindow.IsMaintenanceLogon
        Get
            Return _IsMaintenanceLogon
        End Get
        Set(ByVal value As Boolean)
            _IsMaintenanceLogon = value
            OnMaintenanceLogon(value)
        End Set
    End Property

    Protected Overridable Sub OnManufacturerLogon(ByVal value As Boolean)

    End Sub
    Protected Overridable Sub OnMaintenanceLogon(ByVal value As Boolean)

    End Sub
#End Region


    Private Sub DrawDefault()


    End Sub

    Public Property IsUserLogon As Boolean Implements ILogonHandler.IsUserLogon, iDeviceWindow.IsUserLogon
        Get
            ' User logon is never reported, and assignments are discarded.
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property
End Class
End Namespace
