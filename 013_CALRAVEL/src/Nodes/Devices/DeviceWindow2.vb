' Base device form that a node opens through iDeviceWindow. Init stores the device address,
' service and callback, Load builds the login, overview and manufacturer pages plus a
' DeviceWindowState, and the tree menu switches pages and starts reading the device on the first
' overview visit. Reads and writes are asynchronous: a call adds MonitoredVar entries to _dws.Vars
' or starts a service write, stamps _initTime and enables monitoring. Each _dws.UpdateUI event
' then runs UpdateUI on the UI thread until the values arrive, the write task completes or 60
' seconds pass, with the form disabled and an fUpdate overlay shown meanwhile. Empty Overridable
' hooks let device-specific subclasses add pages, menu entries and variables.
Imports CALRAVEL.Nodes.DeviceNodePlus
Imports CALRAVEL.Controls
Imports ZabutLegacy
Imports ZabutLegacy.SysUt
Imports ZabutLegacy.Dorsara
Imports System.Threading
Namespace Nodes.Devices
 Partial Public Class DeviceWindow2
    Inherits Form
    Implements iDeviceWindow


#Region " Base window "

    ''' <summary>
    ''' Device address passed to every service call. Only Init sets it, so Init must run before
    ''' LoadOverview, ReadSerialNumber or WriteInit use it.
    ''' </summary>
    Protected _address As String
    Protected _service As IDeviceService
    Protected WithEvents _serviceCallBack As IDeviceCallBack

    Private Event DisposedEx() Implements iDeviceWindow.Disposed

    ''' <summary>
    ''' Reason reported to FormClosing subscribers. None means no reason has been fixed yet, so
    ''' whichever comes first, Close or the base closing event, decides it.
    ''' </summary>
    Private _closeReason As CloseReason
    ''' <summary>
    ''' Shadows the base FormClosing event with a ByRef argument. DeviceWindow_FormClosing raises
    ''' it, and the Handles Me.FormClosing clause further down binds to this event rather than the
    ''' base one.
    ''' </summary>
    Public Event FormClosing(ByVal sender As Object, ByRef e As FormClosingEventArgs)
    Protected ReadOnly Property CloseReason As CloseReason
        Get
            Return _closeReason
        End Get
    End Property

    ''' <summary>
    ''' DeviceNodePlus call this method instead of standard Show()
    ''' </summary>
    ''' <param name="Address"></param>
    ''' <param name="Service"></param>
    ''' <param name="ServiceCallBack"></param>
    Public Overloads Sub Init(ByVal Address As String, ByVal Service As IDeviceService, ByVal ServiceCallBack As IDeviceCallBack) Implements iDeviceWindow.Init
        _address = Address
        _service = Service
        _serviceCallBack = ServiceCallBack
        ' Resetting the reason lets the next close take its reason afresh.
        _closeReason = CloseReason.None
    End Sub
    Public Overloads Sub Show() Implements iDeviceWindow.Show
        MyBase.Show()
        ' Activate brings an already visible window to the front; the owner overload does not do
        ' this.
        MyBase.Activate()
    End Sub
    Public Overloads Sub Show(ByVal owner As IWin32Window) Implements iDeviceWindow.Show
        MyBase.Show(owner)
    End Sub
    Public Overloads Sub ShowDialog() Implements iDeviceWindow.ShowDialog
        MyBase.ShowDialog()
    End Sub
    Public Overloads Sub ShowDialog(owner As IWin32Window) Implements iDeviceWindow.ShowDialog
        MyBase.ShowDialog(owner)
    End Sub
    Public Overloads Sub Close() Implements iDeviceWindow.Close
        ' Marks the close as programmatic before the base Close raises FormClosing. MyFormClosing
        ' then sees a reason other than UserClosing and runs Destroy.
        _closeReason = CloseReason.ApplicationExitCall

        MyBase.Close()
    End Sub

    Private Sub DeviceWindow_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' A reason set earlier by Close wins over the one Windows reports. Otherwise the reported
        ' reason is kept, e.g. UserClosing for the title bar button.
        If _closeReason = CloseReason.None Then
            _closeReason = e.CloseReason
        End If
        ' A fresh args object carries the stored reason, because the reason on the base args
        ' cannot be changed. Copying Cancel back afterwards lets subscribers veto the close.
        Dim closeArgs As New FormClosingEventArgs(_closeReason, e.Cancel)

        RaiseEvent FormClosing(sender, closeArgs)
        e.Cancel = closeArgs.Cancel

    End Sub
    Private Sub DeviceWindow_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Forwarded as the iDeviceWindow Disposed event under a private name, since Form already
        ' has its own Disposed event.
        RaiseEvent DisposedEx()
    End Sub

    ''' <summary>
    ''' Bound by Ucog UserLogon property
    ''' </summary>
    Public Property IsUserLogon As Boolean Implements iDeviceWindow.IsUserLogon
        Get
            Return _IsUserLogon
        End Get
        Set(value As Boolean)
            _IsUserLogon = value
            ' Setting through the property runs the subclass hook. The login handlers below assign
            ' the backing fields directly and so skip these hooks.
            OnUserLogon(value)
        End Set
    End Property
    Protected _IsUserLogon As Boolean = False
    ''' <summary>
    ''' Bound by Ucog ManufacturerLogon property
    ''' </summary>
    Public Property IsManufacturerLogon As Boolean Implements iDeviceWindow.IsManufacturerLogon
        Get
            Return _IsManufacturerLogon
        End Get
        Set(value As Boolean)
            _IsManufacturerLogon = value
            OnManufacturerLogon(value)
        End Set
    End Property
    Protected _IsManufacturerLogon As Boolean = False
    ''' <summary>
    ''' Bound by Ucog MaintenanceLogon property
    ''' </summary>
    Public Property IsMaintenanceLogon As Boolean Implements iDeviceWindow.IsMaintenanceLogon
        Get
            Return _IsMaintenanceLogon
        End Get
        Set(value As Boolean)
            _IsMaintenanceLogon = value
            OnMaintenanceLogon(value)
        End Set
    End Property
    Protected _IsMaintenanceLogon As Boolean = False

#Region "proprietà fisse per tutti json..."
    'Proprietà fisse di uso generale da impostare obbligatoriamente nelle classi specifiche SMxx
    'Required by the extensions, set them with a fixed value.

    ''' <summary>
    ''' This string will be seen in CALRAVEL manager window. Change it in specific SMxx class create one Json file for each device
    ''' </summary>  
    Protected _title As String = "CALRAVEL Driver for Generic Device"
    ''' <summary>
    ''' Stays empty until LoadOverview reads DeviceModel. MenuSelect treats the empty value as the
    ''' sign that the overview has not been loaded yet.
    ''' </summary>
    Protected _model As String = ""
    ''' <summary>
    ''' Shown in the header label, either alone or followed by a status suffix such as
    ''' "updating...".
    ''' </summary>
    Protected _modelVerbose As String = "Generic Device"
    Protected _firmwareVersion As String = ""
    Protected _serialNumber As String = ""
    ''' <summary>
    ''' Read from the service together with the model in LoadOverview.
    ''' </summary>
    Protected _addressDriver As String = ""


#End Region

    Protected Overridable Sub OnManufacturerLogon(value As Boolean)

    End Sub
    Protected Overridable Sub OnMaintenanceLogon(value As Boolean)

    End Sub
    Protected Overridable Sub OnUserLogon(value As Boolean)

    End Sub
    ''' <summary>
    ''' Created in MyOnLoad. Its Vars collection holds the variables being read, and MonitorEnabled
    ''' starts and stops monitoring. Its UpdateUI and EnableCtls events drive the handlers in this
    ''' form.
    ''' </summary>
    Protected WithEvents _dws As DeviceWindowState
#End Region

#Region " Firmware update"
    ''' <summary>
    ''' Avoid user hides the window during firmware upgrade
    ''' </summary>    
    Protected _UpWin As fUpdate
    ''' <summary>
    ''' While the overlay exists, focus given to the main window is handed to the overlay, so it
    ''' stays in front during a read or write.
    ''' </summary>
    Private Sub DeviceWindowPlus_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        If _UpWin IsNot Nothing Then
            _UpWin.Focus()
            _UpWin.Update()
            MyBase.Update()
        End If
    End Sub
#End Region

#Region " Tab management"
    ''' <summary>
    ''' The indices match the order in which MyOnLoad adds controls to Tabs: login control 0,
    ''' overview 1, manufacturer 2.
    ''' </summary>
    Protected Const TAB_LOGIN As Integer = 0
    Protected Const TAB_INFO As Integer = 1
    ''' <summary>
    ''' Declared as a field rather than a constant, so a subclass can reassign it.
    ''' </summary>
    Protected TAB_MANUFACTURER As Integer = 2
    Protected ucOv As ucOverview
    Protected WithEvents ucManuf As ucManufacturer
    ''' <summary>
    ''' Pending write task returned by the service, or Nothing when no write is running. WriteResult
    ''' polls it and clears it once complete.
    ''' </summary>
    Protected _tar As TaskAsyncResult = Nothing
    ''' <summary>
    ''' Key of the variable being written. UpdateUI checks it when no variables are monitored, to
    ''' see which write is pending.
    ''' </summary>
    Protected _writeVariable As String = ""
    Protected _writeArg As Object = Nothing
    ''' <summary>
    ''' All controls added to tabs  
    ''' </summary>    
    Protected Tabs As New List(Of Control)

    ''' <summary>
    ''' Index into Tabs of the visible page; the window starts on the login page.
    ''' </summary>
    Protected selectedTab As Integer = 0
    ''' <summary>
    ''' Reset whenever a read or write starts. UpdateUI gives up MAX_WAITING_SECONDS after this
    ''' moment.
    ''' </summary>
    Protected _initTime As DateTime ' initialization time



#End Region

#Region "Constants"
    ''' <summary>
    ''' Seconds UpdateUI waits for monitored values or a write before reporting a timeout.
    ''' </summary>
    Protected Const MAX_WAITING_SECONDS As Integer = 60
    ''' <summary>
    ''' Seconds LoadOverview keeps retrying the model read before rethrowing the last error.
    ''' </summary>
    Protected Const ATTESA_SERVIZIO_SECS As Integer = 5

    ''' <summary>
    ''' These strings are also the tree node texts. MenuSelect compares node text against them, so
    ''' they must match the added nodes exactly.
    ''' </summary>
    Protected Const _strLogin As String = "Login"
    Protected Const _strOverview As String = "Overview"
    Protected Const _strManufacturer As String = "Manufacturer"
#End Region

#Region " LOAD"
    ''' <summary>Form Load Event</summary>
    Protected Sub fSM1WC825_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Tabs and _dws must exist before ManagePasswords runs, because LoginAdmin selects a node
        ' that can start LoadOverview.
        MyOnLoad()
        ManagePasswords()

    End Sub
    Protected Overridable Sub MyOnLoad()
        ' This is a shared setting, so it turns off the cross-thread access check for every
        ' control in the process, not just this form.
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            'Aggiunta tabs ed eventuali controlli figli 
            Tabs.Add(ucLog)
            ' ucLog, added just before, is not placed into pData here. The two new pages go into
            ' pData hidden, and MenuSelect shows one page at a time.
            ucOv = New ucOverview
            Tabs.Add(ucOv)
            pData.Controls.Add(ucOv)
            ucOv.Visible = False
            ucManuf = New ucManufacturer
            Tabs.Add(ucManuf)
            pData.Controls.Add(ucManuf)
            ucManuf.Visible = False
            ' Pages a subclass appends here come after index 2.
            AddControls()
            _dws = New DeviceWindowState
            ' The subclass must set _title before Load, since it is copied here only once.
            _dws.Title = _title
            Me.Text = _dws.Title
        Catch ex As Exception
            ' An error is only reported; the steps after the failing line do not run.
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Protected Overridable Sub AddControls()

    End Sub
    Protected Overridable Sub ManagePasswords()
        ' Handles a manufacturer logon set through IsManufacturerLogon before the form loaded. The
        ' menu is built without passing through the login page.
        If _IsManufacturerLogon Then
            LoginAdmin()
        End If
    End Sub

    Protected Overridable Sub LoadOverview()
        Try

            ' Disables every page and the form for the duration of the read. UpdateUI enables them
            ' again when the values arrive or on timeout.
            _dws_EnableCtls(False)
            Me.Enabled = False
            Dim exMsg As Exception = Nothing
            Dim commOk As Boolean = False
            Dim commStart As DateTime = Date.Now
            ' Each failed read sleeps 500 ms, so about ten attempts fit in the 5 seconds. When
            ' time runs out, exMsg still holds the last error and is rethrown below; a successful
            ' read clears it.
            Do Until commOk
                Try
                    If Date.Now > commStart.AddSeconds(ATTESA_SERVIZIO_SECS) Then Exit Do
                    _model = _service.GetLogVar(_address, "DeviceModel").ToString
                    _addressDriver = _service.GetLogVar(_address, "AddressDriver").ToString
                    commOk = True
                    exMsg = Nothing
                Catch ex As Exception
                    exMsg = ex
                    Threading.Thread.Sleep(500)
                End Try
            Loop
            If exMsg IsNot Nothing Then
                Throw exMsg
            End If

            'Abilitazione interfacce controlli via firmware 
            LoadAfterModelDetecting()

            ' Two variables make UpdateUI take its two-variable branch, which fills in firmware
            ' version and serial number and then ends the load.
            _dws.Vars.Add("VAR_FIRMWARE_VERSION", New MonitoredVar("VAR_FIRMWARE_VERSION", _address, _service))
            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))

            ' Scheda 1 puts "updating..." into the overview firmware and serial labels while the
            ' overlay is shown.
            SetUpdating(True, 1)
            ' _initTime must be set before monitoring starts. Otherwise the first UpdateUI would
            ' compare against an older time and could time out at once.
            _initTime = Date.Now
            _dws.MonitorEnabled = True
            LoadAfterAll()
        Catch ex As Exception
            ' Reached when the model read gives up, or when any later step throws.
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    Protected Overridable Sub LoadAfterModelDetecting()

    End Sub
    Protected Overridable Sub LoadAfterAll()

    End Sub
#End Region
#Region " FormClosing"
    ''' <summary>
    ''' Handles the shadowed FormClosing event declared above, so e carries the reason stored in
    ''' _closeReason.
    ''' </summary>
    Protected Sub fSM1WC825_FormClosing(sender As Object, ByRef e As FormClosingEventArgs) Handles Me.FormClosing
        MyFormClosing(e)
    End Sub


    Protected Overridable Sub MyFormClosing(ByRef e As System.Windows.Forms.FormClosingEventArgs)

        ' Destroy runs for programmatic or system closes, for example Close through the interface,
        ' which gives ApplicationExitCall. It does not run when the user closes the window.
        If e.CloseReason <> CloseReason.UserClosing Then
            Destroy()
        End If
        FormBeforeClosing()

        ' Monitoring is stopped whatever the close reason. Any overlay is closed so it does not
        ' outlive the window.
        _dws.MonitorEnabled = False

        If _UpWin IsNot Nothing Then
            _UpWin.Close()
            _UpWin = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Sets the Unloading flag on the window state. Any error is swallowed so that closing
    ''' continues.
    ''' </summary>
    Protected Overridable Sub Destroy()
        Try
            If _dws IsNot Nothing Then
                _dws.Unloading = True
            End If
        Catch
        End Try
    End Sub
    Protected Overridable Sub FormBeforeClosing()

    End Sub
#End Region

#Region " Enable Controls "



    ''' <summary>
    ''' Scheda -1 leaves all page labels untouched, and the two-argument overload supplies the
    ''' default width of 130.
    ''' </summary>
    Protected Overridable Sub SetUpdating(ByVal flag As Boolean)
        SetUpdating(flag, -1)
    End Sub

    ''' <summary>
    ''' With flag True it shows or reuses the overlay, sets its width and centres it over pData.
    ''' With flag False it restores the plain title and header and closes the overlay.
    ''' </summary>
    Protected Overridable Sub SetUpdating(ByVal flag As Boolean, ByVal Scheda As Integer, ByVal width As Integer)
        If flag Then
            Dim msg As String = "updating..."
            Me.Text = _dws.Title & " - " & msg
            Me.lblHeader.Text = _modelVerbose & " - " & msg
            If _UpWin Is Nothing Then
                _UpWin = New fUpdate
            End If
            _UpWin.Show()
            _UpWin.Width = width
            ' Screen position relative to the form. For example, form Left 100, pData Left 200,
            ' pData Width 600 and overlay width 130 give 100 + 200 + (600 - 130) \ 2 = 535.
            _UpWin.Left = Me.Left + pData.Left + (pData.Width - _UpWin.Width) \ 2
            _UpWin.Top = Me.Top + pBody.Top + pData.Top + (pData.Height - _UpWin.Height) \ 2
            ' A negative Scheda touches no labels, and 1 is the overview page. Any other index
            ' goes to SetUpdatingScheda for subclass pages.
            If Scheda >= 0 Then
                Select Case Scheda
                    Case 1
                        ucOv.lFirmRev.Text = msg
                        ucOv.lSerialNumber.Text = msg
                    Case Else
                        SetUpdatingScheda(flag, Scheda)
                End Select

            End If
        Else
            Me.Text = _dws.Title
            Me.lblHeader.Text = _modelVerbose
            If _UpWin IsNot Nothing Then
                _UpWin.Close()
                _UpWin = Nothing
            End If
            ' Toggling TopMost brings the form in front of other windows once the overlay is gone,
            ' without leaving it always on top.
            Me.TopMost = True
            Me.TopMost = False
        End If
    End Sub

    Protected Overridable Sub SetUpdating(ByVal flag As Boolean, ByVal Scheda As Integer)
        SetUpdating(flag, Scheda, 130)
    End Sub
    Protected Overridable Sub SetUpdatingScheda(ByVal flag As Boolean, ByVal Scheda As Integer)

    End Sub

    ''' <summary>
    ''' Works like SetUpdating but sets no page labels or width. The "Writing..." label is set only
    ''' when a new overlay is created, so an overlay left over from SetUpdating keeps its own text.
    ''' </summary>
    Protected Overridable Sub SetWriting(ByVal flag As Boolean)
        If flag Then
            Dim msg As String = "writing..."
            Me.Text = _dws.Title & " - " & msg
            Me.lblHeader.Text = _modelVerbose & " - " & msg
            If _UpWin Is Nothing Then
                _UpWin = New fUpdate
                _UpWin.SetLabel("Writing...")
            End If
            _UpWin.Show()
            _UpWin.Left = Me.Left + pData.Left + (pData.Width - _UpWin.Width) \ 2
            _UpWin.Top = Me.Top + pBody.Top + pData.Top + (pData.Height - _UpWin.Height) \ 2
        Else
            Me.Text = _dws.Title
            Me.lblHeader.Text = _modelVerbose
            If _UpWin IsNot Nothing Then
                _UpWin.Close()
                _UpWin = Nothing
            End If
            Me.TopMost = True
            Me.TopMost = False
        End If
    End Sub

#Region " Enable Controls "
    Protected Overridable Sub EnableCtls(ByVal flag As Boolean, ByVal Scheda As Integer)
        ' Scheda is an index into Tabs, such as TAB_INFO or TAB_MANUFACTURER.
        Tabs(Scheda).Enabled = flag
    End Sub

#End Region

    ''' <summary>
    ''' Returns True when FV1 is at least FV2, comparing dot-separated parts as integers from left
    ''' to right. "1.10" vs "1.9" gives True since 10 &gt; 9, while "1.2" vs "1.3" gives False.
    ''' Extra parts on either side after an equal prefix also give True, so "1.2.3" vs "1.2" and
    ''' "1.2" vs "1.2.3" both return True. A part that is not a number makes CType throw, and the
    ''' swallowed exception leaves False.
    ''' </summary>
    Protected Overridable Function FirmwareVersionMajorEqualThen(ByVal FV1 As String, ByVal FV2 As String) As Boolean
        Dim out As Boolean = False
        Try
            ' Equal strings return at once, which also covers identical text that is not numeric.
            If FV1 = FV2 Then
                out = True
                Exit Try
            End If
            Dim Fv() = FV1.Split(".".ToCharArray)
            Dim Fg() = FV2.Split(".".ToCharArray)
            For ch As Integer = 0 To Fv.Length - 1
                If Fg.Length < ch + 1 Then
                    out = True
                    Exit Try
                End If
                Dim n1 As Integer = CType(Fv(ch), Integer)
                Dim n2 As Integer = CType(Fg(ch), Integer)
                If n1 > n2 Then
                    out = True
                    Exit Try
                ElseIf n1 < n2 Then
                    out = False
                    Exit Try
                End If
            Next
            ' Every part compared was equal.
            out = True
        Catch ex As Exception

        End Try

        Return out
    End Function
    ''' <summary>
    ''' Runs when _dws raises EnableCtls, and LoadOverview also calls it directly.
    ''' </summary>
    Protected Sub _dws_EnableCtls(ByVal flag As Boolean) Handles _dws.EnableCtls
        _dwsEnableCtls(flag)
    End Sub
    Protected Overridable Sub _dwsEnableCtls(ByVal flag As Boolean)
        ' Includes any pages that subclasses appended in AddControls.
        For i As Integer = 0 To Tabs.Count - 1
            Tabs(i).Enabled = flag
        Next
    End Sub


#End Region
#Region " Controlli Specific "

    Private Sub tvMenu_AfterSelect(ByVal sender As Object, e As TreeViewEventArgs) Handles tvMenu.AfterSelect
        ' The node text, not the node position, picks the page.
        MenuSelect(e.Node.Text)
    End Sub

    Protected Overridable Sub MenuSelect(ByVal node As String)
        ' The hook runs before every selection, including those for the base pages.
        MenuSelectInit(node)
        Select Case node
            Case _strLogin
                ' Selecting the current page again does nothing, so clicking Overview a second
                ' time does not reload it.
                If selectedTab <> TAB_LOGIN Then
                    Tabs(selectedTab).Visible = False
                    selectedTab = TAB_LOGIN
                    Tabs(selectedTab).Visible = True
                End If
            Case _strOverview
                If selectedTab <> TAB_INFO Then
                    Tabs(selectedTab).Visible = False
                    selectedTab = TAB_INFO
                    Tabs(selectedTab).Visible = True
                    ' The first overview visit starts the device read. If the read fails, _model
                    ' stays empty and the next visit tries again.
                    If _model = "" Then
                        LoadOverview()
                    End If
                End If
            Case _strManufacturer
                If selectedTab <> TAB_MANUFACTURER Then
                    Tabs(selectedTab).Visible = False
                    selectedTab = TAB_MANUFACTURER
                    Tabs(selectedTab).Visible = True
                End If
            Case Else
                ' Node texts that a subclass added to the menu are handled here.
                MenuSelectElse(node)

        End Select
    End Sub

    Protected Overridable Sub MenuSelectInit(ByVal node As String)

    End Sub

    Protected Overridable Sub MenuSelectElse(ByVal node As String)

    End Sub
    ''' <summary>
    ''' Applied in LoginMmi
    ''' </summary>
    Private Sub ucLog_LoginAdmin() Handles ucLog.LoginAdmin
        ' The fields are set directly, so OnManufacturerLogon and the other hooks are not called
        ' on this path.
        _IsManufacturerLogon = True
        _IsUserLogon = False
        _IsMaintenanceLogon = False
        LoginAdmin()
    End Sub
    Private Sub ucLog_LoginInstaller() Handles ucLog.LoginInstaller
        _IsMaintenanceLogon = True
        _IsManufacturerLogon = False
        _IsUserLogon = False
        LoginInstaller()
    End Sub
    Private Sub ucLog_LoginUser() Handles ucLog.LoginUser
        _IsMaintenanceLogon = False
        _IsManufacturerLogon = False
        _IsUserLogon = True
        LoginUser()
    End Sub

    ''' <summary>
    ''' With a login node already at index 0, Nodes(1) is the Overview node just added. Selecting it
    ''' raises AfterSelect, which reaches LoadOverview through MenuSelect.
    ''' </summary>
    Protected Overridable Sub LoginAdmin()
        tvMenu.Nodes.Add(_strOverview)
        tvMenu.Nodes.Add(_strManufacturer)
        tvMenu.SelectedNode = tvMenu.Nodes(1)
    End Sub
    Protected Overridable Sub LoginInstaller()
        tvMenu.Nodes.Add(_strOverview)
        tvMenu.SelectedNode = tvMenu.Nodes(1)
    End Sub
    Protected Overridable Sub LoginUser()
        tvMenu.Nodes.Add(_strOverview)
        tvMenu.SelectedNode = tvMenu.Nodes(1)
    End Sub


#End Region

#Region " Utility"
    ''' <summary>
    ''' Asserzione del range di un parametro... 
    ''' </summary>
    ''' <param name="valuename">Nome campo da aggiornare. Appare all'interno dell'eventuale Exception</param>
    ''' <param name="Value">Valore da assegnare</param>
    ''' <param name="minvalue">Valore minimo ammesso</param>
    ''' <param name="maxvalue">Valore massimo ammesso</param>
    ''' <remarks>Genera eccezione se valore non ammesso.</remarks>
    Protected Overridable Sub CheckFieldRange(ByVal valuename As String, ByVal value As Single, ByVal minvalue As Single, ByVal maxvalue As Single)
        ' Bounds are inclusive. Value 10 with range 0 to 10 passes, while 10.5 throws "<name> must
        ' be between 0 and 10". A NaN value fails both comparisons and throws too.
        If Not (value >= minvalue And value <= maxvalue) Then   'errore
            Throw New Exception(String.Format("{0} must be between {1} and {2}", valuename, minvalue, maxvalue))
        End If
    End Sub
    ''' <summary>
    ''' Polled from UpdateUI while no variables are monitored. It returns False until _tar
    ''' completes, then reports the result once and clears the write state, so later ticks find no
    ''' pending write.
    ''' </summary>
    Protected Overridable Function WriteResult(ByVal OkMsg As String) As Boolean

        If _tar.IsCompleted Then
            Me.Enabled = True
            SetWriting(False)
            ' Assigning to the function name sets the return value without leaving the function.
            WriteResult = _tar.Success
            If _tar.Success Then
                ' ShowMessage defers the message box, so the cleanup below runs before the user
                ' sees it.
                ShowMessage(OkMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ShowMessage(_tar.Error.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            _writeVariable = ""
            _writeArg = Nothing
            _tar = Nothing
            _dws.MonitorEnabled = False
        Else
            Return False
        End If
    End Function
    Protected tmrText As String = ""
    Protected tmrTitle As String = ""
    Protected tmrButtons As MessageBoxButtons
    Protected tmrIcon As MessageBoxIcon
    ''' <summary>
    ''' Stores the message in fields and shows it from a new thread. The caller, often UpdateUI on
    ''' the UI thread, therefore returns without waiting on a modal box. The fields hold one pending
    ''' message at a time.
    ''' </summary>
    Protected Overridable Sub ShowMessage(ByVal text As String, ByVal title As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)

        tmrText = text
        tmrTitle = title
        tmrButtons = buttons
        tmrIcon = icon
        Dim tmr As New Threading.Thread(AddressOf ShowMessageTmr)
        tmr.Start()

    End Sub
    Protected Delegate Sub DelegateShowMessageTmr()
    Protected Overridable Sub ShowMessageTmr()
        ' The pause lets the caller finish first. Invoke then runs this method again on the UI
        ' thread, where InvokeRequired is False and the box is shown. The worker thread stays
        ' blocked in Invoke until the box is closed.
        Threading.Thread.Sleep(100)
        If MyBase.InvokeRequired Then
            Dim myDel As New DelegateShowMessageTmr(AddressOf ShowMessageTmr)
            Me.Invoke(myDel)
        Else
            MessageBox.Show(tmrText, tmrTitle, tmrButtons, tmrIcon)
        End If
    End Sub

#End Region

#Region " Read monitored variables"
    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        UpdateUI()
    End Sub
    Protected Sub UpdateUI()
        ' When the event arrives on another thread, Invoke runs this method again on the UI thread
        ' and blocks the raising thread until it returns.
        If MyBase.InvokeRequired Then
            Dim myDel As New UpdateUIDel(AddressOf UpdateUI)
            MyBase.Invoke(myDel)
        Else
            Try
                ' Timeout check: any tick more than 60 seconds after _initTime, say at 61 seconds,
                ' stops monitoring, drops every variable and warns the user.
                If Date.Now > _initTime.AddSeconds(MAX_WAITING_SECONDS) Then
                    SetUpdating(False)
                    Me.Enabled = True
                    _dws.MonitorEnabled = False
                    _dws.Vars.Clear()
                    MyBase.Update()
                    ShowMessage("Timeout error", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    ' Dispatch on how many variables are monitored. None means a write may be
                    ' pending, one is a single read, two is the initial overview read, and more
                    ' goes to the subclass.
                    If _dws.Vars.Count = 0 Then
                        ' Only serial number writes are finished here. Other written variables and
                        ' the no-write case go to the subclass hook.
                        Select Case _writeVariable
                            Case "VAR_SERIAL_NUMBER"
                                If WriteResult("Serial number set successfully.") Then
                                    ' On success the overview shows the trimmed text the user
                                    ' typed on the manufacturer page; the value is not read back
                                    ' from the device.
                                    ucOv.lSerialNumber.Text = ucManuf.uctManufacturer1.txtSerialNumber.Text.Trim
                                    ucOv.lSerialNumber.Visible = True
                                    ucOv.lSerialNumberDescr.Visible = True
                                End If

                            Case Else
                                dws_UpdateUI_Vars0()
                        End Select
                    ElseIf _dws.Vars.Count = 1 Then
                        Select Case _dws.Vars(0).Key
                            Case "VAR_FIRMWARE_VERSION"
                                ControlReadFirmwareVersion()
                            Case "VAR_SERIAL_NUMBER"
                                ControlReadSerialNumber()
                            Case Else
                                dws_UpdateUI_Vars1()
                        End Select
                    ElseIf _dws.Vars.Count = 2 Then
                        ' Taken when either key is the firmware version. Both keys are then looked
                        ' up by name, so the other variable must be the serial number.
                        If _dws.Vars(0).Key = "VAR_FIRMWARE_VERSION" Or _dws.Vars(1).Key = "VAR_FIRMWARE_VERSION" Then
                            Dim mvFirmwareVersion As MonitoredVar = _dws.Vars("VAR_FIRMWARE_VERSION")
                            Dim mvSerialNumber As MonitoredVar = _dws.Vars("VAR_SERIAL_NUMBER")
                            ' ValueIsInUI marks a value already shown, so later ticks skip it.
                            ' Each value is handled on the first tick after it has been acquired.
                            If (Not mvFirmwareVersion.ValueIsInUI) AndAlso mvFirmwareVersion.ValueIsAcquired Then
                                If mvFirmwareVersion.ValueIsValid Then
                                    mvFirmwareVersion.ValueIsInUI = True
                                    _firmwareVersion = mvFirmwareVersion.Value.ToString
                                    Me.UpdateManufacturerUI(_firmwareVersion, _serialNumber)
                                    ucOv.lFirmRev.Text = _firmwareVersion
                                    DoAfterFirmwareVersionDetect()
                                Else
                                    ' An invalid value aborts the whole read: the overlay closes,
                                    ' the form is enabled again, the variables are dropped and the
                                    ' error is shown.
                                    SetUpdating(False)
                                    Me.Enabled = True
                                    _dws.MonitorEnabled = False
                                    _dws.Vars.Clear()
                                    MessageBox.Show(mvFirmwareVersion.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Exit Sub
                                End If
                            End If
                            If (Not mvSerialNumber.ValueIsInUI) AndAlso mvSerialNumber.ValueIsAcquired Then
                                If mvSerialNumber.ValueIsValid Then
                                    mvSerialNumber.ValueIsInUI = True
                                    _serialNumber = mvSerialNumber.Value.ToString
                                    Dim dataSn() As Char = _serialNumber.ToCharArray
                                    Dim serialNumberBytes As Byte() = System.Text.Encoding.Unicode.GetBytes(dataSn)
                                    ' Encoding.Unicode is UTF-16 little-endian, so byte 0 is the
                                    ' low byte of the first character. A first character whose
                                    ' code ends in FF, such as U+00FF, hides the serial labels
                                    ' instead of showing the text. An empty serial yields no
                                    ' bytes, and the index throws into the outer Catch.
                                    If serialNumberBytes(0) <> 255 Then 'Check for not programmed serial number
                                        ucOv.lSerialNumber.Text = _serialNumber
                                    Else
                                        ucOv.lSerialNumberDescr.Visible = False
                                        ucOv.lSerialNumber.Visible = False
                                    End If

                                    ' Runs after the firmware step of the same tick, so the
                                    ' manufacturer page receives both values once both are known.
                                    UpdateManufacturerUI(_firmwareVersion, _serialNumber)
                                Else
                                    SetUpdating(False)
                                    Me.Enabled = True
                                    _dws.MonitorEnabled = False
                                    _dws.Vars.Clear()
                                    MessageBox.Show(mvSerialNumber.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Exit Sub
                                End If
                            End If
                            ' The read ends only once both values are shown. Until then monitoring
                            ' continues, and later ticks fill in the missing value.
                            If mvSerialNumber.ValueIsInUI And mvFirmwareVersion.ValueIsInUI Then
                                SetUpdating(False)
                                EnableCtls(True, TAB_INFO)
                                EnableCtls(True, TAB_MANUFACTURER)
                                Me.Enabled = True
                                _dws.MonitorEnabled = False
                                _dws.Vars.Clear()

                            End If
                        Else
                            dws_UpdateUI_Vars2()
                        End If
                    Else
                        dws_UpdateUI_VarsMaj2()
                    End If
                End If
            Catch ex As Exception
                ' An error in a tick is only written to the console; monitoring and the disabled
                ' state stay as they were.
                Console.WriteLine(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Single-variable firmware read. Once the value arrives, valid or not, the read ends and the
    ''' form is enabled again; an invalid value only shows a warning. This path writes the version
    ''' into lHardwareRev and passes an empty serial to UpdateManufacturerUI.
    ''' </summary>
    Protected Overridable Sub ControlReadFirmwareVersion()

        Dim mvFirmwareVersion As MonitoredVar = _dws.Vars("VAR_FIRMWARE_VERSION")
        If (Not mvFirmwareVersion.ValueIsInUI) AndAlso mvFirmwareVersion.ValueIsAcquired Then
            If mvFirmwareVersion.ValueIsValid Then
                mvFirmwareVersion.ValueIsInUI = True
                _firmwareVersion = mvFirmwareVersion.Value.ToString
                UpdateManufacturerUI(_firmwareVersion, "")

                ucOv.lHardwareRev.Text = _firmwareVersion
                DoAfterFirmwareVersionDetect()
            Else
                MessageBox.Show(mvFirmwareVersion.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            SetUpdating(False)
            EnableCtls(True, TAB_INFO)
            EnableCtls(True, TAB_MANUFACTURER)
            Me.Enabled = True
            _dws.MonitorEnabled = False
            _dws.Vars.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the serial number alone, as started by ReadSerialNumber; the overview
    ''' labels are not touched.
    ''' </summary>
    Protected Overridable Sub ControlReadSerialNumber()

        Dim mvSerialNumber As MonitoredVar = _dws.Vars("VAR_SERIAL_NUMBER")

        If (Not mvSerialNumber.ValueIsInUI) AndAlso mvSerialNumber.ValueIsAcquired Then
            If mvSerialNumber.ValueIsValid Then
                mvSerialNumber.ValueIsInUI = True
                _serialNumber = mvSerialNumber.Value.ToString
                UpdateManufacturerUI(_firmwareVersion, _serialNumber)
            Else
                MessageBox.Show(mvSerialNumber.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            SetUpdating(False)
            Me.Enabled = True
            _dws.MonitorEnabled = False
            _dws.Vars.Clear()
        End If


    End Sub
    Protected Overridable Sub dws_UpdateUI_Vars0()
    End Sub

    Protected Overridable Sub dws_UpdateUI_Vars1()

    End Sub
    Protected Overridable Sub dws_UpdateUI_Vars2()

    End Sub

    Protected Overridable Sub dws_UpdateUI_VarsMaj2()

    End Sub

    Protected Delegate Sub UpdateUIDel()

    ''' <summary>
    ''' Called right after _firmwareVersion is set from a valid read, in both the one-variable and
    ''' the two-variable paths.
    ''' </summary>
    Protected Overridable Sub DoAfterFirmwareVersionDetect()
    End Sub

    ''' <summary>
    ''' Pushes the values into the manufacturer page. An empty serial clears the one shown there.
    ''' </summary>
    Protected Overridable Sub UpdateManufacturerUI(ByVal firmwareVersion As String, ByVal serialNumber As String)
        ucManuf.uctManufacturer1.MFFirmwareVersion = firmwareVersion

        ucManuf.uctManufacturer1.MFSerialNumber = serialNumber

    End Sub

#End Region
#Region " Manufacturer controls"
    ''' <summary>
    ''' The manufacturer page raises this event with the new text, and by default the text is
    ''' written to the device at once.
    ''' </summary>
    Protected Sub uctManufacturer1_SerialNumberChanged(sn As String) Handles ucManuf.MFSerialNumberChanged
        SerialNumberChanged(sn)
    End Sub
    Protected Overridable Sub SerialNumberChanged(sn As String)
        WriteSerialNumber(sn)

    End Sub
    ''' <summary>
    ''' Starts an asynchronous read of the serial number alone. UpdateUI then takes the one-variable
    ''' branch, and ControlReadSerialNumber finishes it. With Scheda -1 the overlay changes no page
    ''' labels.
    ''' </summary>
    Protected Overridable Sub ReadSerialNumber()
        SetUpdating(True)
        Me.Enabled = False
        Me.Update()
        Try
            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))
            _initTime = Date.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    Protected Overridable Sub WriteSerialNumber(sn As String)
        Try

            ' UpdateUI's zero-variable branch finishes this write by matching the key
            ' "VAR_SERIAL_NUMBER".
            WriteInit("VAR_SERIAL_NUMBER", sn)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region " Write monitored variables"
    Protected Overridable Sub WriteInit(varID As String, arg As Object)
        WriteInit(varID, arg, Nothing)
    End Sub
    ''' <summary>
    ''' storeArg goes into _writeArg only when given; Nothing leaves any earlier value in place. The
    ''' key is stored before the service call so that UpdateUI can match the result.
    ''' </summary>
    Protected Overridable Sub WriteInit(varID As String, arg As Object, storeArg As Object)
        Try

            _writeVariable = varID
            If storeArg IsNot Nothing Then
                _writeArg = storeArg
            End If

            Me.Enabled = False
            SetWriting(True)

            ' The write runs in the background. Because no variables are added, UpdateUI ticks
            ' take the zero-variable branch and poll _tar through WriteResult, within the timeout
            ' counted from _initTime.
            _tar = _service.ExecuteVarWrite(_address, varID, arg)
            _initTime = Date.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub


#End Region

 End Class

End Namespace
