' Provides the manufacturer tab of the Smart1 D9018 gateway window, on top of the shared device
' window. Reads run as a chain through the monitored-variable list of _dws: the micro reset count
' is queued first, and each completed read in dws_UpdateUI_Vars1 clears the list and queues the
' next, ending with the timeout minutes. Writes go through WriteInit. dws_UpdateUI_Vars0 reports
' each finished write, keyed on _writeVariable. After a counter reset it queues a read-back of
' that counter, while the timeout write ends monitoring with no read-back.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Public Class fSM1TCPD9018
    Inherits DeviceWindowPlus

    'Designer: Manufacturer tab

    Protected Overrides Sub LoadAfterModelDetecting()
        MyBase.LoadAfterModelDetecting()

        ' Pins the manufacturer control near the top of its tab.
        Me.uctManufacturer1.Top = 10

        _modelVerbose = "Smart1 D9018 Gateway"
        _title = "CALRAVEL Driver for Smart1 D9018 Gateway"
        lblHeader.Text = _modelVerbose
        _dws.Title = _title
        Me.Text = _dws.Title
        lModel.Text = _modelVerbose
        lAddress.Text = _addressDriver
        ' _isNetScan stays False unless the service object is a Device.
        If TypeOf _service Is Device Then _isNetScan = True

    End Sub


    'Manufacturer stuff

    Protected _isNetScan As Boolean = False
    ''' <summary>
    ''' -1 means the micro reset count has not been read yet. A failed read leaves it at -1, so the
    ''' next tab selection or logon tries again.
    ''' </summary>
    Protected _MicroResetCount As Integer = -1

    Protected Overrides Sub ctlTabs_SelectedIndexChangedInternal()
        ctlTabs_SelectedIndexChangedInternalInit()

        ' The chain starts only after the manufacturer panel is authenticated. The serial number
        ' comes first, so the reset counters are read only once _serialNumber is set, and the
        ' chain is skipped if the count is already known.
        If ctlTabs.SelectedTab.Name = "tpManufacturer" Then
            If ctlPPManufacturer.PPIsAuthenticated Then
                If _serialNumber = "" Then
                    ReadSerialNumber()
                ElseIf _MicroResetCount = -1 Then
                    ReadMicroReset()
                End If
            End If
        Else
            ctlTabs_ChangedWithoutManufacturer()
        End If
    End Sub

    ''' <summary>
    ''' Does the same serial-then-counter check as the tab handler, so logging on while the tab is
    ''' open starts the reads at once.
    ''' </summary>
    Protected Overrides Sub ctlPPManufacturerLogon()
        If _serialNumber = "" Then
            ReadSerialNumber()
        ElseIf _MicroResetCount = -1 Then
            ReadMicroReset()
        End If
    End Sub

    Protected Overrides Sub dws_UpdateUI_Vars0()
        MyBase.dws_UpdateUI_Vars0()

        ' Runs only while a write is pending; _writeVariable names the variable being written.
        Select Case _writeVariable
        Case "VAR_MICRO_RESET_COUNT"
            If _tar.IsCompleted Then
                If _tar.Success Then
                    MessageBox.Show("Micro reset counter reset successfully.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(_tar.Error.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                _tar = Nothing
                _writeVariable = ""

                ' The reset result is confirmed by queuing a read of the same counter and
                ' restarting the monitor. _writeArg is not cleared here, so dws_UpdateUI_Vars1
                ' treats that read as a read-back and stops the chain there.
                _dws.Vars.Add("VAR_MICRO_RESET_COUNT", New MonitoredVar("VAR_MICRO_RESET_COUNT", _address, _service))
                _initTime = Date.Now
                _dws.MonitorEnabled = True
            End If

        Case "VAR_TIMEOUT_RESET_COUNT"
            If _tar.IsCompleted Then
                If _tar.Success Then
                    MessageBox.Show("Timeout counter reset successfully.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(_tar.Error.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                _tar = Nothing
                _writeVariable = ""

                _dws.Vars.Add("VAR_TIMEOUT_RESET_COUNT", New MonitoredVar("VAR_TIMEOUT_RESET_COUNT", _address, _service))
                _initTime = Date.Now
                _dws.MonitorEnabled = True
            End If

        Case "VAR_TIMEOUT_RESET_MIN"
            If _tar.IsCompleted Then
                ' A timeout write re-enables the form itself and stops monitoring, because nothing
                ' is read back afterwards.
                Me.Enabled = True
                SetWriting(False)
                If _tar.Success Then
                    MessageBox.Show("Timeout set successfully.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(_tar.Error.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                _writeArg = Nothing
                _tar = Nothing
                _writeVariable = ""
                _dws.MonitorEnabled = False
            End If
        End Select
    End Sub

    Protected Overrides Sub dws_UpdateUI_Vars1()
        ' Each step clears the list before adding the next variable, so entry 0 is the read in
        ' progress.
        Dim kvp = _dws.Vars(0)

        Select Case kvp.Key
        Case "VAR_MICRO_RESET_COUNT"
            Dim readVar = _dws.Vars("VAR_MICRO_RESET_COUNT")
            ' A value is handled once: ValueIsInUI is set only on a valid read, after which later
            ' UI passes skip it.
            If Not readVar.ValueIsInUI AndAlso readVar.ValueIsAcquired Then
                ' A non-Nothing _writeArg marks this as a read-back after a write, so the writing
                ' state is cleared.
                If Not _writeArg Is Nothing Then SetWriting(False)

                If readVar.ValueIsValid Then
                    readVar.ValueIsInUI = True
                    ' Storing the count makes later tab selections skip the read, because the
                    ' chain starts only when the count is -1.
                    _MicroResetCount = CInt(_service.Var_GetValue(_address, "VAR_MICRO_RESET_COUNT"))
                    lMicResCount.Text = _MicroResetCount.ToString
                Else
                    MessageBox.Show(readVar.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' On a normal read the chain goes on to the timeout counter. On a read-back it
                ' ends here with the form enabled and the list empty.
                If _writeArg Is Nothing Then
                    _dws.Vars.Clear()
                    _dws.Vars.Add("VAR_TIMEOUT_RESET_COUNT", New MonitoredVar("VAR_TIMEOUT_RESET_COUNT", _address, _service))
                    _initTime = Date.Now
                Else
                    Me.Enabled = True
                    _dws.MonitorEnabled = False
                    _writeArg = Nothing

                    _dws.Vars.Clear()
                End If
            End If

        Case "VAR_TIMEOUT_RESET_COUNT"
            Dim readVar = _dws.Vars("VAR_TIMEOUT_RESET_COUNT")
            If Not readVar.ValueIsInUI AndAlso readVar.ValueIsAcquired Then
                If Not _writeArg Is Nothing Then SetWriting(False)

                If readVar.ValueIsValid Then
                    readVar.ValueIsInUI = True
                    lResTimCount.Text = _service.Var_GetValue(_address, "VAR_TIMEOUT_RESET_COUNT").ToString
                Else
                    MessageBox.Show(readVar.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' Next link: the timeout counter is followed by the timeout minutes, unless this
                ' is a read-back.
                If _writeArg Is Nothing Then
                    _dws.Vars.Clear()
                    _dws.Vars.Add("VAR_TIMEOUT_RESET_MIN", New MonitoredVar("VAR_TIMEOUT_RESET_MIN", _address, _service))
                    _initTime = Date.Now
                Else
                    Me.Enabled = True
                    _dws.MonitorEnabled = False
                    _writeArg = Nothing

                    _dws.Vars.Clear()
                End If
            End If

        Case "VAR_TIMEOUT_RESET_MIN"
            Dim readVar = _dws.Vars("VAR_TIMEOUT_RESET_MIN")
            If Not readVar.ValueIsInUI AndAlso readVar.ValueIsAcquired Then
                SetUpdating(False, TAB_MANUFACTURER)

                If readVar.ValueIsValid Then
                    readVar.ValueIsInUI = True
                    ' The value must fit in UShort, the same type SetTimeout writes back from this
                    ' control.
                    nusResTimMins.Value = CUShort(_service.Var_GetValue(_address, "VAR_TIMEOUT_RESET_MIN"))
                Else
                    MessageBox.Show(readVar.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' Last link of the chain: the tab's controls and the form are enabled again and
                ' monitoring stops.
                EnableCtls(True, TAB_MANUFACTURER)
                Me.Enabled = True
                _dws.MonitorEnabled = False
                _dws.Vars.Clear()
            End If
        End Select
    End Sub

    Private Sub ReadMicroReset()
        SetUpdating(True, TAB_MANUFACTURER)
        ' The form stays disabled until the chain finishes or queuing fails. Update repaints it at
        ' once, before the monitor starts.
        Me.Enabled = False
        Me.Update()

        Try
            _dws.Vars.Add("VAR_MICRO_RESET_COUNT", New MonitoredVar("VAR_MICRO_RESET_COUNT", _address, _service))
            _initTime = Date.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            Me.Enabled = True
            SetUpdating(False, TAB_MANUFACTURER)
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Protected Sub ResetMicroCount()
        Try
            ' A reset writes zero, boxed as an Integer object, and passes the same object as both
            ' value arguments of WriteInit.
            Dim newValue As Object = CType(0, Integer)
            WriteInit("VAR_MICRO_RESET_COUNT", newValue, newValue)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Protected Sub ResetTimeoutCount()
        Try
            Dim newValue As Object = CType(0, Integer)
            WriteInit("VAR_TIMEOUT_RESET_COUNT", newValue, newValue)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Protected Sub SetTimeout()
        Try
            ' Writes the control's current minutes as a UShort. For example, a control showing 30
            ' sends 30 to the timeout variable.
            Dim newValue As Object = CType(nusResTimMins.Value, UShort)
            WriteInit("VAR_TIMEOUT_RESET_MIN", newValue)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub bResetCount_Click(sender As Object, e As EventArgs) Handles bResetCount.Click
        ResetMicroCount()
    End Sub

    Private Sub bResetTimeoutCount_Click(sender As Object, e As EventArgs) Handles bResetTimeoutCount.Click
        ResetTimeoutCount()
    End Sub

    Private Sub bSetTimeout_Click(sender As Object, e As EventArgs) Handles bSetTimeout.Click
        SetTimeout()
    End Sub
End Class
