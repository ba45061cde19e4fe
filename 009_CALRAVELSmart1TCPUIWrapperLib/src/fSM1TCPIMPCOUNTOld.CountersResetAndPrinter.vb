' Gives a device window the handlers for resetting its counters, scheduling the Ethernet
' auto-reset and reading and writing the printer settings. Each button handler disables its own
' button, builds or requests a device variable through _service at _address, waits on the result
' with TaskAsyncResult.WaitForComplete, and then checks Success. A failed result's error is thrown
' into the same Catch that handles local errors, and Finally re-enables the button. The checkbox
' handlers only keep dependent controls enabled, disabled or cleared so that the read and write
' handlers see consistent values.
Imports CALRAVEL.Smart1.TCP.WrapperLib
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon


Partial Public Class fSM1TCPIMPCOUNTOld
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow

    ''' <summary>
    ''' Writes one integer to VAR_RESET that selects which of the four counters to clear.
    ''' </summary>
    Private Sub ClearCountBtn_Click(sender As Object, e As EventArgs) Handles ClearCountBtn.Click
        ' Keeps the button from being clicked again while the write is pending; Finally turns it
        ' back on after success or error.
        ClearCountBtn.Enabled = False
        Try
            ' Each checkbox sets its own bit, so the value ranges from 0 to 15. For example,
            ' CheckBox1 and CheckBox3 checked give 1 + 4 = 5.
            Dim value As Integer = 0
            If CheckBox1.Checked Then value += 1
            If CheckBox2.Checked Then value += 2
            If CheckBox3.Checked Then value += 4
            If CheckBox4.Checked Then value += 8
            ' The write is sent even when no box is checked, in which case the value is 0.
            Dim res = _service.ExecuteVarWrite(_address, "VAR_RESET", value)
            TaskAsyncResult.WaitForComplete(res)
            ' Throwing here sends a device-side failure to the same error box as a local
            ' exception, so the success message is shown only when the write succeeded.
            If Not res.Success Then Throw res.Error
            MessageBox.Show("Counters cleared", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            ' Shows the exception text in an error box instead of letting it leave the event
            ' handler.
            MessageBox.Show(ex.Message, Me.Name + " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ClearCountBtn.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all four daily checkboxes. It compares the sender so that only the
    ''' matching hour and minute fields change.
    ''' </summary>
    Private Sub Cbdaily_CheckedChanged(sender As Object, e As EventArgs) Handles CbDaily1.CheckedChanged, CbDaily2.CheckedChanged, CbDaily3.CheckedChanged, CbDaily4.CheckedChanged
        If (sender.equals(CbDaily1)) Then
            ' Checking daily disables that counter's time factor fields, and unchecking enables
            ' them again.
            TimeFactorH1.Enabled = Not CbDaily1.Checked()
            TimeFactorM1.Enabled = Not CbDaily1.Checked()
        ElseIf (sender.equals(CbDaily2)) Then
            TimeFactorH2.Enabled = Not CbDaily2.Checked()
            TimeFactorM2.Enabled = Not CbDaily2.Checked()
        ElseIf (sender.equals(CbDaily3)) Then
            TimeFactorH3.Enabled = Not CbDaily3.Checked()
            TimeFactorM3.Enabled = Not CbDaily3.Checked()
        ElseIf (sender.equals(CbDaily4)) Then
            TimeFactorH4.Enabled = Not CbDaily4.Checked()
            TimeFactorM4.Enabled = Not CbDaily4.Checked()
        End If
    End Sub

    ''' <summary>
    ''' Enables the Ethernet reset time fields only while the reset is checked, which is the
    ''' opposite sense to the daily checkboxes.
    ''' </summary>
    Private Sub CbEthReset_CheckedChanged(sender As Object, e As EventArgs) Handles CbEthReset.CheckedChanged

        EthTimeH.Enabled = CbEthReset.Checked
        EthTimeM.Enabled = CbEthReset.Checked

    End Sub
    ''' <summary>
    ''' Sends the Ethernet auto-reset setting as a serialized AutoReset object to VAR_RESET_ETH.
    ''' </summary>
    Private Sub SetETH_Click(sender As Object, e As EventArgs) Handles SetETH.Click
        SetETH.Enabled = False
        Try
            Dim Data As New AutoReset()
            If CbEthReset.Checked Then
                Data.Enable = True
                ' CByte throws on text that is not numeric or is outside 0 to 255. The Catch
                ' reports it and nothing is written. For example, "7" and "30" give Hours 7 and
                ' Minutes 30.
                Data.Hours = CByte(EthTimeH.Text)
                Data.Minutes = CByte(EthTimeM.Text)
            Else
                ' When disabled, the time is forced to zero whatever the text boxes hold, so the
                ' payload does not depend on leftover input.
                Data.Enable = False
                Data.Hours = 0
                Data.Minutes = 0
            End If


            ' The object is turned into bytes by BinSerializeEx before the write. bReadPrinter
            ' uses BytesToObject to go the other way.
            Dim var As Object = BinSerializeEx.ObjectToBytes(Data)
            Dim res = _service.ExecuteVarWrite(_address, "VAR_RESET_ETH", var)
            TaskAsyncResult.WaitForComplete(res)
            If Not res.Success Then Throw res.Error
            MessageBox.Show("Parameters Set successfully", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name + " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetETH.Enabled = True
        End Try
    End Sub

#Region "Print settings"

    ''' <summary>
    ''' Counter 1's print options can be edited only while counter 1 is enabled.
    ''' </summary>
    Private Sub cbEnable1_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnable1.CheckedChanged
        cbEnMean1.Enabled = cbEnable1.Checked
        cbEnTotal1.Enabled = cbEnable1.Checked
        cbEnMeanRT1.Enabled = cbEnable1.Checked
        cbEnTotalRes1.Enabled = cbEnable1.Checked
        tbUM1.Enabled = cbEnable1.Checked

        ' Clearing the options on disable keeps hidden stale choices from showing up again when
        ' the counter is re-enabled.
        If (Not cbEnable1.Checked) Then
            cbEnMean1.Checked = False
            cbEnTotal1.Checked = False
            cbEnMeanRT1.Checked = False
            cbEnTotalRes1.Checked = False
            tbUM1.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Applies the same enable-and-clear rule to counter 2's options.
    ''' </summary>
    Private Sub cbEnable2_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnable2.CheckedChanged
        cbEnMean2.Enabled = cbEnable2.Checked
        cbEnTotal2.Enabled = cbEnable2.Checked
        cbEnMeanRT2.Enabled = cbEnable2.Checked
        cbEnTotalRes2.Enabled = cbEnable2.Checked
        tbUM2.Enabled = cbEnable2.Checked
        If (Not cbEnable2.Checked) Then
            cbEnMean2.Checked = False
            cbEnTotal2.Checked = False
            cbEnMeanRT2.Checked = False
            cbEnTotalRes2.Checked = False
            tbUM2.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Applies the same enable-and-clear rule to counter 3's options.
    ''' </summary>
    Private Sub cbEnable3_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnable3.CheckedChanged
        cbEnMean3.Enabled = cbEnable3.Checked
        cbEnTotal3.Enabled = cbEnable3.Checked
        cbEnMeanRT3.Enabled = cbEnable3.Checked
        cbEnTotalRes3.Enabled = cbEnable3.Checked
        tbUM3.Enabled = cbEnable3.Checked
        If (Not cbEnable3.Checked) Then
            cbEnMean3.Checked = False
            cbEnTotal3.Checked = False
            cbEnMeanRT3.Checked = False
            cbEnTotalRes3.Checked = False
            tbUM3.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Applies the same enable-and-clear rule to counter 4's options.
    ''' </summary>
    Private Sub cbEnable4_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnable4.CheckedChanged
        cbEnMean4.Enabled = cbEnable4.Checked
        cbEnTotal4.Enabled = cbEnable4.Checked
        cbEnMeanRT4.Enabled = cbEnable4.Checked
        cbEnTotalRes4.Enabled = cbEnable4.Checked
        tbUM4.Enabled = cbEnable4.Checked
        If (Not cbEnable4.Checked) Then
            cbEnMean4.Checked = False
            cbEnTotal4.Checked = False
            cbEnMeanRT4.Checked = False
            cbEnTotalRes4.Checked = False
            tbUM4.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Reads VAR_PRINTER_SETTINGS from the device and loads the two header lines and the four
    ''' counters' options into the form.
    ''' </summary>
    Private Sub bReadPrinter_Click(sender As Object, e As EventArgs) Handles bReadPrinter.Click
        bReadPrinter.Enabled = False
        Try
            ' The read has to complete before GetVarProp below, which fetches the value the read
            ' produced.
            Dim res = _service.ExecuteVarRead(_address, "VAR_PRINTER_SETTINGS")
            TaskAsyncResult.WaitForComplete(res)
            If Not res.Success Then Throw res.Error
            Dim bytes As Byte()
            ' Takes the raw bytes from the variable's Value property once the read has succeeded.
            bytes = _service.GetVarProp(_address, "VAR_PRINTER_SETTINGS", "Value")
            ' A payload that is not a PrintSettings makes CType throw, and the Catch reports it.
            Dim PrinterParam As PrintSettings = CType(BinSerializeEx.BytesToObject(bytes), PrintSettings)
            tbText1.Text = PrinterParam.Intestazione_1

            tbText2.Text = PrinterParam.Intestazione_2

            ' Counters entries 0 to 3 map to the form's control groups 1 to 4. Fewer than four
            ' entries makes the indexing throw, which the Catch reports.
            cbEnMean1.Checked = PrinterParam.Counters(0).EnMedia
            cbEnTotal1.Checked = PrinterParam.Counters(0).EnTotale
            cbEnMeanRT1.Checked = PrinterParam.Counters(0).EnMediaRT
            cbEnTotalRes1.Checked = PrinterParam.Counters(0).EnTotaleRes
            tbUM1.Text = PrinterParam.Counters(0).UM
            ' Enable is assigned after the option values. If this changes its state, its
            ' CheckedChanged handler runs on the loaded values, and on disable it clears them.
            cbEnable1.Checked = PrinterParam.Counters(0).Enable

            cbEnMean2.Checked = PrinterParam.Counters(1).EnMedia
            cbEnTotal2.Checked = PrinterParam.Counters(1).EnTotale
            cbEnMeanRT2.Checked = PrinterParam.Counters(1).EnMediaRT
            cbEnTotalRes2.Checked = PrinterParam.Counters(1).EnTotaleRes
            tbUM2.Text = PrinterParam.Counters(1).UM
            cbEnable2.Checked = PrinterParam.Counters(1).Enable


            cbEnMean3.Checked = PrinterParam.Counters(2).EnMedia
            cbEnTotal3.Checked = PrinterParam.Counters(2).EnTotale
            cbEnMeanRT3.Checked = PrinterParam.Counters(2).EnMediaRT
            cbEnTotalRes3.Checked = PrinterParam.Counters(2).EnTotaleRes
            tbUM3.Text = PrinterParam.Counters(2).UM
            cbEnable3.Checked = PrinterParam.Counters(2).Enable

            cbEnMean4.Checked = PrinterParam.Counters(3).EnMedia
            cbEnTotal4.Checked = PrinterParam.Counters(3).EnTotale
            cbEnMeanRT4.Checked = PrinterParam.Counters(3).EnMediaRT
            cbEnTotalRes4.Checked = PrinterParam.Counters(3).EnTotaleRes
            tbUM4.Text = PrinterParam.Counters(3).UM
            cbEnable4.Checked = PrinterParam.Counters(3).Enable

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name + " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            bReadPrinter.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds a PrintSettings from the form and writes it serialized to VAR_PRINTER_SETTINGS.
    ''' </summary>
    Private Sub bSetPrinter_Click(sender As Object, e As EventArgs) Handles bSetPrinter.Click
        bSetPrinter.Enabled = False
        Try
            ' The indexing below relies on a new PrintSettings already holding Counters entries 0
            ' to 3.
            Dim PrinterParam As New PrintSettings()
            ' Header lines are trimmed, but the unit text boxes below are sent as typed.
            PrinterParam.Intestazione_1 = tbText1.Text.Trim
            PrinterParam.Intestazione_2 = tbText2.Text.Trim

            PrinterParam.Counters(0).Enable = cbEnable1.Checked
            ' A disabled counter is always sent with every option false and an empty unit,
            ' whatever its controls show.
            If (cbEnable1.Checked) Then
                PrinterParam.Counters(0).EnMedia = cbEnMean1.Checked
                PrinterParam.Counters(0).EnTotale = cbEnTotal1.Checked
                PrinterParam.Counters(0).EnMediaRT = cbEnMeanRT1.Checked
                PrinterParam.Counters(0).EnTotaleRes = cbEnTotalRes1.Checked
                PrinterParam.Counters(0).UM = tbUM1.Text
            Else
                PrinterParam.Counters(0).EnMedia = False
                PrinterParam.Counters(0).EnTotale = False
                PrinterParam.Counters(0).EnMediaRT = False
                PrinterParam.Counters(0).EnTotaleRes = False
                PrinterParam.Counters(0).UM = ""
            End If


            PrinterParam.Counters(1).Enable = cbEnable2.Checked
            If (cbEnable2.Checked) Then
                PrinterParam.Counters(1).EnMedia = cbEnMean2.Checked
                PrinterParam.Counters(1).EnTotale = cbEnTotal2.Checked
                PrinterParam.Counters(1).EnMediaRT = cbEnMeanRT2.Checked
                PrinterParam.Counters(1).EnTotaleRes = cbEnTotalRes2.Checked
                PrinterParam.Counters(1).UM = tbUM2.Text
            Else
                PrinterParam.Counters(1).EnMedia = False
                PrinterParam.Counters(1).EnTotale = False
                PrinterParam.Counters(1).EnMediaRT = False
                PrinterParam.Counters(1).EnTotaleRes = False
                PrinterParam.Counters(1).UM = ""
            End If

            PrinterParam.Counters(2).Enable = cbEnable3.Checked
            If (cbEnable3.Checked) Then
                PrinterParam.Counters(2).EnMedia = cbEnMean3.Checked
                PrinterParam.Counters(2).EnTotale = cbEnTotal3.Checked
                PrinterParam.Counters(2).EnMediaRT = cbEnMeanRT3.Checked
                PrinterParam.Counters(2).EnTotaleRes = cbEnTotalRes3.Checked
                PrinterParam.Counters(2).UM = tbUM3.Text
            Else
                PrinterParam.Counters(2).EnMedia = False
                PrinterParam.Counters(2).EnTotale = False
                PrinterParam.Counters(2).EnMediaRT = False
                PrinterParam.Counters(2).EnTotaleRes = False
                PrinterParam.Counters(2).UM = ""
            End If
            PrinterParam.Counters(3).Enable = cbEnable4.Checked
            If (cbEnable4.Checked) Then
                PrinterParam.Counters(3).EnMedia = cbEnMean4.Checked
                PrinterParam.Counters(3).EnTotale = cbEnTotal4.Checked
                PrinterParam.Counters(3).EnMediaRT = cbEnMeanRT4.Checked
                PrinterParam.Counters(3).EnTotaleRes = cbEnTotalRes4.Checked
                PrinterParam.Counters(3).UM = tbUM4.Text
            Else
                PrinterParam.Counters(3).EnMedia = False
                PrinterParam.Counters(3).EnTotale = False
                PrinterParam.Counters(3).EnMediaRT = False
                PrinterParam.Counters(3).EnTotaleRes = False
                PrinterParam.Counters(3).UM = ""
            End If
            ' Uses the same BinSerializeEx format that bReadPrinter reads back.
            Dim var As Object = BinSerializeEx.ObjectToBytes(PrinterParam)
            Dim res = _service.ExecuteVarWrite(_address, "VAR_PRINTER_SETTINGS", var)
            TaskAsyncResult.WaitForComplete(res)
            If Not res.Success Then Throw res.Error
            MessageBox.Show("Parameters Set successfully", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name + " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs after success or failure, so the button never stays disabled.
            bSetPrinter.Enabled = True

        End Try
    End Sub
#End Region
End Class
