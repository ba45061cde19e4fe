' Turns the form's controls into device writes and routes its buttons to read, write and polling
' actions. Printer settings and Ethernet auto-reset are filled in from the UI, serialized to bytes
' with BinSerializeEx and handed to WriteInit under a named variable key. A factory reset sends a
' plain value under its own key. Auto-reset reading works differently: it registers a monitored
' variable and switches monitoring on. Each operation catches its own exceptions and shows them in
' an error box instead of passing them on.
Option Strict Off
Option Explicit On

Imports CALRAVEL.Smart1.TCP.WrapperLib.Smart1TCPImpCount
Imports ZabutLegacy.Adranon

Imports CALRAVEL.Smart1.TCP.WrapperLib
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices

Partial Public Class fSM1TCPImpCount
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus

    ''' <summary>
    ''' Builds a PrintSettings from the two header boxes and four identical counter groups. A
    ''' counter that is not enabled gets all its flags forced to False and its UM cleared, so
    ''' options still ticked on screen are never sent. For example, with cbEnable2 unchecked and
    ''' cbEnMean2 checked, Counters(1).EnMedia is still False.
    ''' </summary>
    Private Sub WritePrinterSettings()

        Try
            Dim pS As New PrintSettings

            ' Header texts are trimmed; the UM texts further down are copied as typed.
            pS.Intestazione_1 = tbText1.Text.Trim
            pS.Intestazione_2 = tbText2.Text.Trim

            pS.Counters(0).Enable = cbEnable1.Checked
            If cbEnable1.Checked Then
                pS.Counters(0).EnMedia = cbEnMean1.Checked
                pS.Counters(0).EnTotale = cbEnTotal1.Checked
                pS.Counters(0).EnMediaRT = cbEnMeanRT1.Checked
                pS.Counters(0).EnTotaleRes = cbEnTotalRes1.Checked
                pS.Counters(0).UM = tbUM1.Text
            Else
                pS.Counters(0).EnMedia = False
                pS.Counters(0).EnTotale = False
                pS.Counters(0).EnMediaRT = False
                pS.Counters(0).EnTotaleRes = False
                pS.Counters(0).UM = ""
            End If
            pS.Counters(1).Enable = cbEnable2.Checked
            If cbEnable2.Checked Then
                pS.Counters(1).EnMedia = cbEnMean2.Checked
                pS.Counters(1).EnTotale = cbEnTotal2.Checked
                pS.Counters(1).EnMediaRT = cbEnMeanRT2.Checked
                pS.Counters(1).EnTotaleRes = cbEnTotalRes2.Checked
                pS.Counters(1).UM = tbUM2.Text
            Else
                pS.Counters(1).EnMedia = False
                pS.Counters(1).EnTotale = False
                pS.Counters(1).EnMediaRT = False
                pS.Counters(1).EnTotaleRes = False
                pS.Counters(1).UM = ""
            End If
            pS.Counters(2).Enable = cbEnable3.Checked
            If cbEnable3.Checked Then
                pS.Counters(2).EnMedia = cbEnMean3.Checked
                pS.Counters(2).EnTotale = cbEnTotal3.Checked
                pS.Counters(2).EnMediaRT = cbEnMeanRT3.Checked
                pS.Counters(2).EnTotaleRes = cbEnTotalRes3.Checked
                pS.Counters(2).UM = tbUM3.Text
            Else
                pS.Counters(2).EnMedia = False
                pS.Counters(2).EnTotale = False
                pS.Counters(2).EnMediaRT = False
                pS.Counters(2).EnTotaleRes = False
                pS.Counters(2).UM = ""
            End If
            pS.Counters(3).Enable = cbEnable4.Checked
            If cbEnable4.Checked Then
                pS.Counters(3).EnMedia = cbEnMean4.Checked
                pS.Counters(3).EnTotale = cbEnTotal4.Checked
                pS.Counters(3).EnMediaRT = cbEnMeanRT4.Checked
                pS.Counters(3).EnTotaleRes = cbEnTotalRes4.Checked
                pS.Counters(3).UM = tbUM4.Text
            Else
                pS.Counters(3).EnMedia = False
                pS.Counters(3).EnTotale = False
                pS.Counters(3).EnMediaRT = False
                pS.Counters(3).EnTotaleRes = False
                pS.Counters(3).UM = ""
            End If
            ' EnablePrinter is only assigned for R2 firmware; otherwise it keeps whatever value a
            ' new PrintSettings starts with.
            If _ISfirmwareVersionR2 Then
                pS.EnablePrinter = cbEnPrinter.Checked
            End If


            ' Failures while building, serializing or in WriteInit all end in the catch below, so
            ' nothing partial is reported as an error elsewhere.
            Dim buff = BinSerializeEx.ObjectToBytes(pS)
            WriteInit("VAR_PRINTER_SETTINGS", buff)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The whole form is disabled and repainted before the monitored variable is registered. This
    ''' function re-enables it only if registration fails.
    ''' </summary>
    Protected Sub ReadAutoReset()
        ' The form is marked as updating, disabled and repainted before registration, so the user
        ' sees the disabled state before the call that may block.
        SetUpdating(True, TAB_MANUFACTURER)
        Me.Enabled = False
        Me.Update()
        Try

            ' If this Add throws, the catch undoes the disabling in the reverse order it was
            ' applied.
            _dws.Vars.Add("VAR_RESET_ETH", New CALRAVEL.Nodes.Devices.MonitoredVar("VAR_RESET_ETH", _address, _service))

            ' The start time is stored just before monitoring is enabled, marking when this read
            ' began.
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True

        Catch ex As Exception
            Me.Enabled = True
            SetUpdating(False, TAB_MANUFACTURER)
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Protected Sub WriteAutoReset()
        Try

            Dim aR As New AutoReset
            If CbEthReset.Checked Then
                aR.Enable = True
                ' CByte throws on non-numeric text or on values outside 0 to 255, such as "300".
                ' The catch then shows the message and nothing is written. Hours and minutes are
                ' not checked against 23 or 59 here.
                aR.Hours = CByte(EthTimeH.Text)
                aR.Minutes = CByte(EthTimeM.Text)
            Else
                ' When auto-reset is off, the time boxes are ignored and zeros are sent, so bad
                ' text in them cannot make the write fail.
                aR.Enable = False
                aR.Hours = 0
                aR.Minutes = 0
            End If

            Dim buff = BinSerializeEx.ObjectToBytes(aR)
            WriteInit("VAR_RESET_ETH", buff)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    Protected Sub WriteFactorySettings()
        Try

            ' The factory-reset value is the integer 1 passed directly as an Object. Unlike the
            ' other writes, it is not serialized with BinSerializeEx first.
            Dim fS As Object = 1
            WriteInit("VAR_FACTORY_SETTINGS", fS)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub bStartPolling_Click(sender As Object, e As EventArgs) Handles bStartPolling.Click
        ' A single button toggles polling, and _polling decides whether this click stops or starts
        ' it.
        If _polling Then
            StopPolling()
        Else
            PollingRT()
        End If
    End Sub

    Private Sub bReadRT_Click(sender As Object, e As EventArgs) Handles bReadRT.Click
        ReadSample()
    End Sub


    Private Sub bReadSetup_Click(sender As Object, e As EventArgs) Handles bReadSetup.Click
        ReadSetup()
    End Sub

    Private Sub bWriteSetup_Click(sender As Object, e As EventArgs) Handles bWriteSetup.Click
        WriteSetup()
    End Sub

    Private Sub BtnSetTc_Click(sender As Object, e As EventArgs) Handles BtnSetTc.Click
        WriteTriggerTime()
    End Sub

    Private Sub btnSync_Click(sender As Object, e As EventArgs) Handles btnSync.Click
        WriteDLTime()
    End Sub

    Private Sub ClearCountBtn_Click(sender As Object, e As EventArgs) Handles ClearCountBtn.Click
        ClearCounters()
    End Sub

    Private Sub bReadPrinter_Click(sender As Object, e As EventArgs) Handles bReadPrinter.Click
        ReadPrinterSettings()
    End Sub

    Private Sub bSetPrinter_Click(sender As Object, e As EventArgs) Handles bSetPrinter.Click
        WritePrinterSettings()
    End Sub

    Private Sub SetETH_Click(sender As Object, e As EventArgs) Handles SetETH.Click
        WriteAutoReset()
    End Sub

    Private Sub BtnFlash_Click(sender As Object, e As EventArgs) Handles BtnFlash.Click
        ' The factory reset runs only when the user answers Yes. Answering No, or closing the box,
        ' does nothing.
        If MsgBox("Are you sure to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "CALRAVEL") = MsgBoxResult.Yes Then
            WriteFactorySettings()
        End If
    End Sub
End Class
