' Shows a device configuration form that first asks the service for the device model, then reads
' the firmware version and serial number in the background, with a floating progress window on
' screen meanwhile. Each read or write begins by queuing MonitoredVar entries or starting a
' variable write. It then resets _initTime and turns on _dws monitoring. The UpdateUI event of
' _dws then drives the polling handler, which branches on the number of pending variables and ends
' each operation by turning monitoring off and clearing the list. Empty overridable hooks let
' derived windows add tabs, variables and write handling.
Imports System.Threading
Imports PeldedorLegacy.Dorsara
Imports CALRAVEL.Controls

Namespace Nodes.Devices
Public Class DeviceWindowPlus
    Inherits DeviceWindow

    ''' <summary>
    ''' State object shared by all reads and writes: its Vars list, MonitorEnabled flag and UpdateUI
    ''' event drive the polling, and its EnableCtls event switches the tab pages.
    ''' </summary>
    Protected WithEvents _dws As DeviceWindowState

#Region " variabili protette e variabili comuni a batches diversi "
    Protected _title As String = "CALRAVEL Driver for Generic Device"
    Protected _model As String = ""
    Protected _modelVerbose As String = "Generic Device"
    Protected _firmwareVersion As String = ""
    Protected _serialNumber As String = ""
    Protected _addressDriver As String = ""
    ''' <summary>
    ''' Single progress window shared by SetUpdating and SetWriting; it is Nothing whenever no
    ''' operation is being shown.
    ''' </summary>
    Protected _UpWin As fUpdate
    ''' <summary>
    ''' Pending asynchronous write: WriteInit sets it and WriteResult clears it once the write
    ''' completes.
    ''' </summary>
    Protected _tar As TaskAsyncResult
    ''' <summary>
    ''' A non-empty value tells the zero-variable branch of _dws_UpdateUI that a write is in
    ''' progress rather than a read.
    ''' </summary>
    Protected _writeVariable As String = ""
    Protected _writeArg As Object = Nothing
    ''' <summary>
    ''' Start of the current wait; it is reset at each read or write start and compared with
    ''' MAX_WAITING_SECONDS on every UpdateUI.
    ''' </summary>
    Protected _initTime As DateTime
    Protected Const MAX_WAITING_SECONDS As Integer = 60
    ''' <summary>
    ''' Window in seconds during which MyOnLoad keeps retrying the model query.
    ''' </summary>
    Protected Const ATTESA_SERVIZIO_SECS As Integer = 5
    Protected Const TAB_INFO As Integer = 0
    ''' <summary>
    ''' A field rather than a constant, so a derived window can assign a different tab index.
    ''' </summary>
    Protected TAB_MANUFACTURER As Integer = 1
#End Region

#Region "funzioni pubbliche"

    ''' <summary>
    ''' Keeps the progress window in front whenever the form gains focus.
    ''' </summary>
    Private Sub DeviceWindowPlus_GotFocus(sender As Object, e As EventArgs) Handles MyBase.GotFocus
        If _UpWin IsNot Nothing Then
            _UpWin.Focus()
            _UpWin.Update()
            Me.Update()
        End If
    End Sub

    Protected Sub fSM1WC825_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyOnLoad()
    End Sub

#Region "funzioni protected"

    Protected Overridable Sub MyOnLoad()
        ' This is a shared property, so it turns off the cross-thread check for every control in
        ' the process, not only this form.
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            _dws = New DeviceWindowState
            ' Tabs and form stay disabled until the startup reads finish in _dws_UpdateUI.
            _dws_EnableCtls(False)
            Me.Enabled = False
            Dim ex As Exception = Nothing
            Dim success As Boolean = False
            Dim t As DateTime = DateTime.Now
            ' The first attempt always runs; after each failure it waits 500 ms and retries until
            ' ATTESA_SERVIZIO_SECS have passed since t, which is about ten attempts in five
            ' seconds.
            While (success = False)
                Try
                    If DateTime.Compare(DateTime.Now, t.AddSeconds(ATTESA_SERVIZIO_SECS)) > 0 Then
                        Exit While
                    End If
                    _model = (_service.GetLogVar(_address, "DeviceModel")).ToString
                    _addressDriver = (_service.GetLogVar(_address, "AddressDriver")).ToString
                    success = True
                    ex = Nothing
                Catch ex1 As Exception
                    ex = ex1
                    Thread.Sleep(500)
                End Try
            End While
            ' ex is set here only when the last attempt failed, so the final service error reaches
            ' the message box below.
            If ex IsNot Nothing Then Throw ex

            _dws.Title = _title
            Me.Text = _dws.Title

            ' The hook runs after _model and _addressDriver are known but before the two startup
            ' variables are queued.
            LoadAfterModelDetecting()

            ' notifiche
            _dws.Vars.Add("VAR_FIRMWARE_VERSION", New MonitoredVar("VAR_FIRMWARE_VERSION", _address, _service))
            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))

            ' Scheda 0 is TAB_INFO, so the info labels also show the updating text while the
            ' startup pair is read.
            SetUpdating(True, 0)
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
            Me.ctlTabs.SelectedTab = Me.ctlTabs.TabPages(0)

            LoadAfterAll()

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Protected Overridable Sub LoadAfterModelDetecting()
    End Sub

    Protected Overridable Sub LoadAfterAll()
    End Sub


    Protected Sub fSM1WC825_FormClosing(ByVal sender As System.Object, ByRef e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        MyFormClosing(e)
    End Sub

    Protected Overridable Sub MyFormClosing(ByRef e As System.Windows.Forms.FormClosingEventArgs)
        ' Only closes the user did not start mark the state as unloading; a user close skips
        ' Destroy.
        If e.CloseReason <> CloseReason.UserClosing Then
            Destroy()
        End If
        FormBeforeClosing()

        ' Runs on every close, whatever the close reason.
        _dws.MonitorEnabled = False
        If Not _UpWin Is Nothing Then
            _UpWin.Close()
            _UpWin = Nothing
        End If
    End Sub

    Protected Overridable Sub Destroy()
        Try
            If _dws IsNot Nothing Then _dws.Unloading = True
        Catch
        End Try
    End Sub

    Protected Overridable Sub FormBeforeClosing()
    End Sub


    ''' <summary>
    ''' Scheda -1 skips the per-tab label updates, and the width falls to 130 through the
    ''' two-argument overload.
    ''' </summary>
    Protected Overridable Sub SetUpdating(flag As Boolean)
        Me.SetUpdating(flag, -1)
    End Sub

    ''' <summary>
    ''' With flag True it shows and positions the shared progress window; with False it restores the
    ''' titles and disposes of the window.
    ''' </summary>
    Protected Overridable Sub SetUpdating(flag As Boolean, Scheda As Integer, width As Integer)
        If flag Then
            Dim updatingstr As String = "updating..."
            Me.Text = _dws.Title & " - " & updatingstr
            Me.lblHeader.Text = _modelVerbose & " - " & updatingstr
            If _UpWin Is Nothing Then _UpWin = New fUpdate()
            _UpWin.Show()
            _UpWin.Width = width
            ' Centres the window over ctlTabs in screen coordinates using integer division.
            ' Example: form Left 100, tab Left 10, tab width 500 and window width 130 give 100 +
            ' 10 + 185 = 295.
            _UpWin.Left = Me.Left + Me.ctlTabs.Left + (Me.ctlTabs.Width - _UpWin.Width) \ 2
            _UpWin.Top = Me.Top + Me.ctlTabs.Top + (Me.ctlTabs.Height - _UpWin.Height) \ 2

            ' A negative Scheda changes no tab. TAB_INFO gets the built-in labels, and any other
            ' index goes to SetUpdatingScheda.
            If Scheda >= 0 Then
                Select Case Scheda
                    Case TAB_INFO
                        Me.lFirmwareVersion.Text = updatingstr
                        Me.lSN.Text = updatingstr
                    Case Else
                        Me.SetUpdatingScheda(flag, Scheda)
                End Select
            End If
        Else
            Me.Text = _dws.Title
            Me.lblHeader.Text = _modelVerbose
            If Not _UpWin Is Nothing Then
                _UpWin.Close()
                _UpWin = Nothing
            End If
            'per far ridisegnare
            Me.TopMost = True
            Me.TopMost = False
        End If
    End Sub

    Protected Overridable Sub SetUpdating(flag As Boolean, Scheda As Integer)
        Me.SetUpdating(flag, Scheda, 130)
    End Sub

    Protected Overridable Sub SetUpdatingScheda(flag As Boolean, Scheda As Integer)
    End Sub

    ''' <summary>
    ''' Same pattern as SetUpdating, but with no width or per-tab handling.
    ''' </summary>
    Protected Overridable Sub SetWriting(flag As Boolean)
        If flag Then
            Dim writingstr As String = "writing..."
            Me.Text = _dws.Title & " - " & writingstr
            Me.lblHeader.Text = _modelVerbose & " - " & writingstr
            ' The Writing label is set only when the window is created here. A window left open by
            ' SetUpdating is reused with its existing label.
            If _UpWin Is Nothing Then
                _UpWin = New fUpdate()
                _UpWin.SetLabel("Writing...")
            End If
            _UpWin.Show()
            _UpWin.Left = Me.Left + Me.ctlTabs.Left + (Me.ctlTabs.Width - _UpWin.Width) \ 2
            _UpWin.Top = Me.Top + Me.ctlTabs.Top + (Me.ctlTabs.Height - _UpWin.Height) \ 2
        Else
            Me.Text = _dws.Title
            Me.lblHeader.Text = _modelVerbose
            If Not _UpWin Is Nothing Then
                _UpWin.Close()
                _UpWin = Nothing
            End If
            'per far ridisegnare
            Me.TopMost = True
            Me.TopMost = False
        End If
    End Sub

    Protected Overridable Sub EnableCtls(flag As Boolean, Scheda As Integer)
        Me.ctlTabs.TabPages(Scheda).Enabled = flag
    End Sub

    ''' <summary>
    ''' Compares dot-separated segments as numbers from left to right, so "2.10" against "2.9" gives
    ''' True because 10 &gt; 9. If FV2 runs out of segments while all earlier ones are equal, the
    ''' result is True. A segment that CInt cannot convert throws; the exception is swallowed and
    ''' False is returned.
    ''' </summary>
    Protected Overridable Function FirmwareVersionMajorEqualThen(FV1 As String, FV2 As String) As Boolean 'restituisce true se FV1>=FV2
        Dim r As Boolean = False
        Try
            If FV1 = FV2 Then
                r = True
                Exit Try
            End If
            Dim sFV1() As String = FV1.Split(".".ToCharArray)
            Dim sFV2() As String = FV2.Split(".".ToCharArray)
            For i As Integer = 0 To sFV1.Length - 1
                If sFV2.Length < i + 1 Then
                    r = True
                    Exit Try
                End If
                Dim Num1 As Integer = CInt(sFV1(i))
                Dim num2 As Integer = CInt(sFV2(i))
                If Num1 > num2 Then
                    r = True
                    Exit Try
                ElseIf Num1 < num2 Then
                    r = False
                    Exit Try
                End If
            Next
            r = True
        Catch ex As Exception
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Passes the state object's event on to an overridable handler.
    ''' </summary>
    Protected Sub _dws_EnableCtls(flag As Boolean) Handles _dws.EnableCtls
        _dwsEnableCtls(flag)
    End Sub

    ''' <summary>
    ''' By default it enables or disables every tab page together.
    ''' </summary>
    Protected Overridable Sub _dwsEnableCtls(flag As Boolean)
        For i As Integer = 0 To Me.ctlTabs.TabPages.Count - 1
            Me.ctlTabs.TabPages(i).Enabled = flag
        Next
    End Sub

    Protected Sub ctlTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ctlTabs.SelectedIndexChanged
        ctlTabs_SelectedIndexChangedInternal()
    End Sub

    Protected Overridable Sub ctlTabs_SelectedIndexChangedInternal()
        ctlTabs_SelectedIndexChangedInternalInit()
        ' The tab is matched by Name rather than by index, so this check does not depend on
        ' TAB_MANUFACTURER.
        If Me.ctlTabs.SelectedTab.Name = "tpManufacturer" Then
            ' The serial is read lazily: only once the user is authenticated and only while
            ' _serialNumber is still empty.
            If (Me.ctlPPManufacturer.PPIsAuthenticated And _serialNumber = "") Then
                Me.ReadSerialNumber()
            End If
        Else
            ctlTabs_ChangedWithoutManufacturer()
        End If
    End Sub

    Protected Overridable Sub ctlTabs_SelectedIndexChangedInternalInit()
    End Sub

    Protected Overridable Sub ctlTabs_ChangedWithoutManufacturer()
    End Sub

    ''' <summary>
    ''' Both bounds are inclusive: ("Gain", 10, 0, 10) passes, while ("Gain", 12, 0, 10) throws
    ''' "Gain must be between 0 and 10". A NaN value fails both comparisons and throws.
    ''' </summary>
    Protected Overridable Sub CheckFieldRange(valuename As String, value As Single, minvalue As Single, maxvalue As Single)
        If Not (value >= minvalue And value <= maxvalue) Then
            Throw New Exception(String.Format("{0} must be between {1} and {2}", valuename, minvalue, maxvalue))
        End If
    End Sub

    ''' <summary>
    ''' Called from _dws_UpdateUI while a write is pending. It returns False both while the write is
    ''' still running and when it failed, and True only after a successful completion. Once the
    ''' write completes it clears the write state and stops monitoring, so the result is reported
    ''' only once.
    ''' </summary>
    Protected Overridable Function WriteResult(OkMsg As String) As Boolean
        Dim fine As Boolean
        If _tar.IsCompleted Then
            Me.Enabled = True
            SetWriting(False)
            fine = _tar.Success
            If _tar.Success Then
                MessageBox.Show(OkMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(_tar.Error.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            _writeVariable = ""
            _writeArg = Nothing
            _tar = Nothing
            _dws.MonitorEnabled = False

        Else
            fine = False
        End If
        Return fine
    End Function

    ''' <summary>
    ''' Each event first checks the 60-second timeout, then branches on the number of pending
    ''' variables: none means a write or a subclass read, one means a single read, and two covers
    ''' the startup pair.
    ''' </summary>
    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        Try
            If DateTime.Compare(DateTime.Now, _initTime.AddSeconds(MAX_WAITING_SECONDS)) > 0 Then
                SetUpdating(False)
                Me.Enabled = True
                _dws.MonitorEnabled = False
                ' Clearing the list and turning monitoring off ends the operation, and re-enabling
                ' the form lets the user try again.
                _dws.Vars.Clear()
                Me.Update()
                MessageBox.Show("Timeout error", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' With no variables and _writeVariable set, a write is being polled. Writes to other
            ' variables, and plain reads with _writeVariable empty, go to dws_UpdateUI_Vars0.
            If _dws.Vars.Count = 0 Then
                Select Case _writeVariable
                    Case "VAR_SERIAL_NUMBER"
                        If WriteResult("Serial number set successfully.") Then
                            Me.lSN.Text = uctManufacturer1.txtSerialNumber.Text.Trim
                            Me.lSN.Visible = True
                            Me.lSNDescr.Visible = True
                        End If
                    Case Else ' lettura
                        dws_UpdateUI_Vars0()
                End Select
            ElseIf _dws.Vars.Count = 1 Then 'solo firmware version oppure solo serial number i dati del controllo
                Select Case _dws.Vars(0).Key
                    Case "VAR_FIRMWARE_VERSION"
                        ControlReadFirmwareVersion()
                    Case "VAR_SERIAL_NUMBER"
                        ControlReadSerialNumber()
                    Case Else
                        dws_UpdateUI_Vars1()
                End Select
            ElseIf _dws.Vars.Count = 2 Then 'tutti gli elementi vengono inizializzati
                ' Both variables are then looked up by key, so their order in Vars does not
                ' matter; any other pair goes to dws_UpdateUI_Vars2.
                If _dws.Vars(0).Key = "VAR_FIRMWARE_VERSION" Or _dws.Vars(1).Key = "VAR_FIRMWARE_VERSION" Then
                    Dim var_FirmwareVersion As MonitoredVar = _dws.Vars("VAR_FIRMWARE_VERSION")
                    Dim var_SerialNumber As MonitoredVar = _dws.Vars("VAR_SERIAL_NUMBER")
                    ' ValueIsInUI stops the same value from being handled again on later events
                    ' while the other variable is still pending.
                    If (Not var_FirmwareVersion.ValueIsInUI) AndAlso var_FirmwareVersion.ValueIsAcquired Then
                        If var_FirmwareVersion.ValueIsValid Then
                            var_FirmwareVersion.ValueIsInUI = True
                            _firmwareVersion = var_FirmwareVersion.Value.ToString
                            UpdateManufacturerUI(_firmwareVersion, _serialNumber)
                            Me.lFirmwareVersion.Text = _firmwareVersion
                            DoAfterFirmwareVersionDetect()
                        Else
                            SetUpdating(False)
                            Me.Enabled = True
                            _dws.MonitorEnabled = False
                            _dws.Vars.Clear()
                            MessageBox.Show(var_FirmwareVersion.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                    If (Not var_SerialNumber.ValueIsInUI) AndAlso var_SerialNumber.ValueIsAcquired Then
                        If var_SerialNumber.ValueIsValid Then
                            var_SerialNumber.ValueIsInUI = True
                            _serialNumber = var_SerialNumber.Value.ToString
                            Dim vettSerialNumber() As Char = _serialNumber.ToCharArray
                            ' Encoding.Unicode is little-endian UTF-16, so byte 0 is the low byte
                            ' of the first character.
                            If System.Text.Encoding.Unicode.GetBytes(vettSerialNumber)(0) <> &HFF Then
                                Me.lSN.Text = _serialNumber
                            Else ' vuol dire che non è stato mai letto
                                Me.lSNDescr.Visible = False
                                Me.lSN.Visible = False
                            End If
                            UpdateManufacturerUI(_firmwareVersion, _serialNumber)
                        Else
                            SetUpdating(False)
                            Me.Enabled = True
                            _dws.MonitorEnabled = False
                            _dws.Vars.Clear()
                            MessageBox.Show(var_SerialNumber.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                    ' Finishes only when both values are shown; until then monitoring stays on and
                    ' the next UpdateUI continues.
                    If var_SerialNumber.ValueIsInUI And var_FirmwareVersion.ValueIsInUI Then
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
        Catch ex As Exception
            ' Exceptions are only written to the console, so monitoring and the Vars list are left
            ' as they were at the moment of failure.
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the case where only the firmware version was queued. Once a value is acquired the
    ''' operation ends here whether or not it is valid, and the tabs are enabled in both cases.
    ''' </summary>
    Protected Overridable Sub ControlReadFirmwareVersion()
        Dim var_FirmwareVersion As MonitoredVar = _dws.Vars("VAR_FIRMWARE_VERSION")
        If (Not var_FirmwareVersion.ValueIsInUI) AndAlso var_FirmwareVersion.ValueIsAcquired Then
            If var_FirmwareVersion.ValueIsValid Then
                var_FirmwareVersion.ValueIsInUI = True
                _firmwareVersion = var_FirmwareVersion.Value.ToString
                ' Passes an empty serial, since no serial was read in this path.
                UpdateManufacturerUI(_firmwareVersion, "")
                Me.lFirmwareVersion.Text = _firmwareVersion
                DoAfterFirmwareVersionDetect()
            Else
                MessageBox.Show(var_FirmwareVersion.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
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
    ''' Unlike the firmware path, this leaves the tab pages unchanged; it ends the operation as soon
    ''' as a value arrives, even an invalid one.
    ''' </summary>
    Protected Overridable Sub ControlReadSerialNumber()
        Dim var_SerialNumber As MonitoredVar = _dws.Vars("VAR_SERIAL_NUMBER")
        If (Not var_SerialNumber.ValueIsInUI) AndAlso var_SerialNumber.ValueIsAcquired Then
            If var_SerialNumber.ValueIsValid Then
                var_SerialNumber.ValueIsInUI = True
                _serialNumber = var_SerialNumber.Value.ToString
                UpdateManufacturerUI(_firmwareVersion, _serialNumber)
            Else
                MessageBox.Show(var_SerialNumber.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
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

    Protected Overridable Sub DoAfterFirmwareVersionDetect()
    End Sub

    ''' <summary>
    ''' Pushes both values into the manufacturer control; callers may pass an empty serial.
    ''' </summary>
    Protected Overridable Sub UpdateManufacturerUI(firmwareVersion As String, serialNumber As String)
        uctManufacturer1.MFFirmwareVersion = firmwareVersion
        uctManufacturer1.MFSerialNumber = serialNumber
    End Sub

    ''' <summary>
    ''' Editing the serial in the manufacturer control immediately starts a device write.
    ''' </summary>
    Protected Sub uctManufacturer1_SerialNumberChanged(ByVal sn As String) Handles uctManufacturer1.MFSerialNumberChanged
        SerialNumberChanged(sn)
    End Sub

    Protected Overridable Sub SerialNumberChanged(ByVal sn As String)
        WriteSerialNumber(sn)
    End Sub

    Protected Sub ctlPPManufacturer_PPOnLogon() Handles ctlPPManufacturer.PPOnLogon
        ctlPPManufacturerLogon()
    End Sub

    ''' <summary>
    ''' After a manufacturer logon the serial is fetched only if it is not already known.
    ''' </summary>
    Protected Overridable Sub ctlPPManufacturerLogon()
        If (_serialNumber = "") Then
            Me.ReadSerialNumber()
        End If
    End Sub

    ''' <summary>
    ''' Queues the serial number as the only variable, so _dws_UpdateUI later handles it in the
    ''' one-variable branch through ControlReadSerialNumber.
    ''' </summary>
    Protected Overridable Sub ReadSerialNumber()
        SetUpdating(True)
        Me.Enabled = False
        Me.Update()
        Try
            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))
            ' Restarts the 60-second timeout for this read.
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Protected Overridable Sub WriteSerialNumber(ByVal sn As String)
        Try
            WriteInit("VAR_SERIAL_NUMBER", sn)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Protected Overridable Sub WriteInit(varID As String, arg As Object)
        WriteInit(varID, arg, Nothing)
    End Sub
    ''' <summary>
    ''' Starts an asynchronous write that _dws_UpdateUI then polls through WriteResult while Vars is
    ''' empty. storeArg replaces _writeArg only when it is not Nothing; otherwise the earlier value
    ''' stays.
    ''' </summary>
    Protected Overridable Sub WriteInit(varID As String, arg As Object, storeArg As Object)
        Try
            _writeVariable = varID
            If storeArg IsNot Nothing Then _writeArg = storeArg
            Me.Enabled = False
            SetWriting(True)
            _tar = _service.ExecuteVarWrite(_address, varID, arg)
            _initTime = DateTime.Now
            ' Turning monitoring on is what makes UpdateUI check _tar through the zero-variable
            ' branch.
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


#End Region

#End Region

End Class
End Namespace
