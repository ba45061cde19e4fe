/*
 * Handles one update callback at a time for a device window. It also starts a single real-time
 * read, starts or stops polling, re-arms the polling timer and switches which panel is shown. The
 * update handler checks the key of the first monitored variable and uses the shared retry counter
 * for net-scan timeouts. It refreshes the real-time view or the PT100 gain and offset boxes.
 * _writeArg is null for single reads and "polling" while polling, and the update handler's checks
 * depend on it. After the PT100 gain and offset flags are both set, it restores the controls and
 * stops monitoring.
 */
using System;
using System.Windows.Forms;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
  public partial class fURTBB : DeviceWindow2, IDisposable
  {
    /// <summary>
    /// Any exception raised here, including a failed cast of a service value, is caught and
    /// ignored, so the UI keeps its previous state.
    /// </summary>
    protected override void dws_UpdateUI_Vars2()
    {
      try
      {
        // The switch picks the case from this key; a key matching no case goes straight to the
        // calibration-panel check after the switch.
        string varStep = _dws.Vars[0].Key; // We get just one
        MonitoredVar varRead;
        switch (varStep)
        {
          case "VAR_LOOP1_TYPE":
            varRead = _dws.Vars[varStep];
            // When opened from a net scan, each callback increments _RetryCounter until it reaches
            // _netScanRetry. For example, with _netScanRetry = 3 the first three callbacks raise
            // the counter to 3. From the fourth callback on, TimeoutRequest is consulted, and a
            // true result ends the handler.
            if (_fromNetScan)
            {
              if (_RetryCounter >= _netScanRetry)
              {
                if (TimeoutRequest(varRead))
                {
                  return;
                }
              }
              else
              {
                _RetryCounter++;
              }
            }
            // The view is refreshed only in single-read mode (_writeArg null) and only for an
            // acquired, valid value. A refresh clears the retry counter so later scan timeouts
            // start from zero.
            if (_writeArg != null || !varRead.ValueIsAcquired || !varRead.ValueIsValid) break;
            _RetryCounter = 0;
            AggiornaRealTime();
            break;
          case "VAR_LOOP1_MA":
            varRead = _dws.Vars[varStep];
            if (_fromNetScan)
            {
              if (_RetryCounter >= _netScanRetry)
              {
                if (TimeoutRequest(varRead))
                {
                  return;
                }
              }
              else
              {
                _RetryCounter++;
              }
            }
            if (_writeArg != null || !varRead.ValueIsAcquired || !varRead.ValueIsValid) break;
            _RetryCounter = 0;
            AggiornaRealTime();
            break;

          case "VAR_LOOP2_TYPE":
            varRead = _dws.Vars[varStep];
            if (_fromNetScan)
            {
              if (_RetryCounter >= _netScanRetry)
              {
                if (TimeoutRequest(varRead))
                {
                  return;
                }
              }
              else
              {
                _RetryCounter++;
              }
            }
            if (_writeArg != null || !varRead.ValueIsAcquired || !varRead.ValueIsValid) break;
            _RetryCounter = 0;
            AggiornaRealTime();
            break;

          case "VAR_PT100_OUT":
            varRead = _dws.Vars[varStep];
            if (_fromNetScan)
            {
              if (_RetryCounter >= _netScanRetry)
              {
                if (TimeoutRequest(varRead))
                {
                  return;
                }
              }
              else
              {
                _RetryCounter++;
              }
            }
            // This case is the only one that also acts while polling. With _writeArg null it
            // behaves like the cases above.
            if (_writeArg == null)
            {
              if (!varRead.ValueIsAcquired || !varRead.ValueIsValid)
              {
                break;
              }
              _RetryCounter = 0;
              AggiornaRealTime();
            }
            else
            {
              // While polling, nothing is done until a value is acquired. After that, a valid
              // value refreshes the view and clears both retry and fault counters. A new read is
              // then requested whether or not the value was valid, which keeps the polling chain
              // going.
              if (!varRead.ValueIsAcquired)
              {
                break;
              }
              if (varRead.ValueIsValid)
              {
                _RetryCounter = 0;
                _RTFaultTimes = 0;
                AggiornaRealTime();
              }
              // ReSharper disable once PossibleNullReferenceException
              varRead.ReadIfNotBusy();
            }
            break;

          case "VAR_PT100_GAIN":
            varRead = _dws.Vars[varStep];
            if (_fromNetScan)
            {
              if (_RetryCounter >= _netScanRetry)
              {
                if (TimeoutRequest(varRead))
                {
                  return;
                }
              }
              else
              {
                _RetryCounter++;
              }
            }
            if (_writeArg != null || !varRead.ValueIsAcquired || !varRead.ValueIsValid) break;
            _RetryCounter = 0;
            // The value is fetched from the service by device address, variable name and the
            // "Value" property, then unboxed to float for the gain text box.
            PT100_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_PT100_GAIN", "Value");
            ucCalPT100.tbGain_PT100.Text = PT100_GAIN_Value.ToString();
            break;

          case "VAR_PT100_OFFSET":
            varRead = _dws.Vars[varStep];
            if (_fromNetScan)
            {
              if (_RetryCounter >= _netScanRetry)
              {
                if (TimeoutRequest(varRead))
                {
                  return;
                }
              }
              else
              {
                _RetryCounter++;
              }
            }
            if (_writeArg != null || !varRead.ValueIsAcquired || !varRead.ValueIsValid) break;
            _RetryCounter = 0;
            // This mirrors the gain case, filling the offset text box from the service's "Value"
            // property.
            PT100_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_PT100_OFFSET", "Value");
            ucCalPT100.tbOffset_PT100.Text = PT100_OFFSET_Value.ToString();
            break;
        }

        // This runs only while the PT100 calibration panel is shown and both flags are set.
        // Clearing the flags makes it fire once per gain/offset pair. It then lifts the updating
        // state for group 3, re-enables that group's controls and the form, and stops monitoring.
        if (ucCalPT100.Visible)
        {
          if (PT100_GAIN && PT100_OFFSET)
          {
            PT100_GAIN = false;
            PT100_OFFSET = false;

            Application.DoEvents();

            SetUpdating(false, 3);
            EnableCtls(true, 3);

            Application.DoEvents();

            Enabled = true;
            _dws.MonitorEnabled = false;

            AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
          }
        }
      }
      catch
      {
      }
    }

    #region Read RealTime
    /// <summary>
    /// "ucManufLogin" is a reserved name, not a control Name. It hides eight panels, shows and
    /// enables the login panel and its password box, then returns without touching the two wizard
    /// panels.
    /// </summary>
    public void SetUcVisible(string ucNameToView)
    {
      Application.DoEvents();
      if (ucNameToView == "ucManufLogin")
      {
        Application.DoEvents();

        ucManufacturer.Visible = false;
        ucSettings.Visible = false;
        ucOverView.Visible = false;
        ucRealTime.Visible = false;
        ucOutput.Visible = false;
        ucLoop.Visible = false;
        ucCalPT100.Visible = false;
        ucCalURT.Visible = false;

        ucManufLogOn.Visible = true;
        ucManufLogOn.Enabled = true;
        ucManufLogOn.txtPwdURTBB.Enabled = true;

        Application.DoEvents();
        Enabled = true;
        Application.DoEvents();

        return;
      }
      // For any other name, each of the ten panels is compared by its Name, so only a matching
      // panel stays visible and an unknown name hides them all.
      if (ucNameToView == ucManufacturer.Name)
      {
        ucManufacturer.Visible = true;
      }
      else
      {
        ucManufacturer.Visible = false;
      }

      if (ucNameToView == ucSettings.Name)
      {
        ucSettings.Visible = true;
      }
      else
      {
        ucSettings.Visible = false;
      }

      if (ucNameToView == ucOverView.Name)
      {
        ucOverView.Visible = true;
      }
      else
      {
        ucOverView.Visible = false;
      }

      if (ucNameToView == ucRealTime.Name)
      {
        ucRealTime.Visible = true;
      }
      else
      {
        ucRealTime.Visible = false;
      }

      if (ucNameToView == ucOutput.Name)
      {
        ucOutput.Visible = true;
      }
      else
      {
        ucOutput.Visible = false;
      }

      if (ucNameToView == ucLoop.Name)
      {
        ucLoop.Visible = true;
      }
      else
      {
        ucLoop.Visible = false;
      }

      if (ucNameToView == ucCalPT100.Name)
      {
        ucCalPT100.Visible = true;
      }
      else
      {
        ucCalPT100.Visible = false;
      }

      if (ucNameToView == ucCalURT.Name)
      {
        ucCalURT.Visible = true;
      }
      else
      {
        ucCalURT.Visible = false;
      }

      if (ucNameToView == ucCalWIZ_PT100.Name)
      {
        ucCalWIZ_PT100.Visible = true;
      }
      else
      {
        ucCalWIZ_PT100.Visible = false;
      }

      if (ucNameToView == ucCalWIZ_Urt.Name)
      {
        ucCalWIZ_Urt.Visible = true;
      }
      else
      {
        ucCalWIZ_Urt.Visible = false;
      }

      Application.DoEvents();
    }

    /// <summary>
    /// Clearing bTimeOutErrShown lets a timeout message appear again for this new read. The fields
    /// are reset before the cached sensor type is shown.
    /// </summary>
    public void BReadRealTimeClick()
    {
      bTimeOutErrShown = false;
      ResettaCampi("ucGeneric_RealTime");
      ucRealTime.lSensorTypeValue.Text = _SensorType;
      ReadRealTime();
    }

    private void ReadRealTime()
    {
      Application.DoEvents();
      SetUpdating(true, 3);
      Update();
      Application.DoEvents();

      // The monitored set is emptied so the real-time group variable becomes Vars[0], the only
      // entry the update handler examines.
      _dws.Vars.Clear();
      try
      {
        _writeArg = null;
        _dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
        // The form stays disabled until the update path re-enables it. _initTime marks the start
        // of this read.
        Enabled = false;
        _initTime = DateTime.Now;
        _dws.MonitorEnabled = true;
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message, Text + @" error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        bStopPollingClick();
      }
    }

    /// <summary>
    /// Acts as a toggle: it stops polling when _polling is true and starts it otherwise.
    /// </summary>
    public void bStopPollingClick()
    {
      bTimeOutErrShown = false;
      if (_polling)
      {
        StopPolling();
      }
      else
      {
        PollingRT();
      }
    }

    private void StopPolling()
    {
      // The timer is stopped first so its action cannot restart monitoring. Monitoring is then
      // turned off and the variables cleared. _writeArg is set back to null for single-read mode.
      ResetRealTimerX(false);
      _dws.MonitorEnabled = false;
      _dws.Vars.Clear();
      _polling = false;
      _writeArg = null;
      ucRealTime.bStopPolling.Text = @"Start Polling";
      ucRealTime.bReadRealTime.Enabled = true;
      _RTFaultTimes = 0;
    }

    private void ResetRealTimerX(bool enable)
    {
      ucRealTime.timerX.Enabled = enable;
    }

    /// <summary>
    /// Starts polling by arming the timer, disabling the single-read button and marking _polling.
    /// It then monitors the real-time group with _writeArg set to "polling".
    /// </summary>
    private void PollingRT()
    {
      ResetRealTimerX(true);
      ucRealTime.bReadRealTime.Enabled = false;
      ucRealTime.bStopPolling.Enabled = true;
      ucRealTime.bStopPolling.Text = @"Stop Polling";
      _polling = true;
      Update();

      _dws.Vars.Clear();
      try
      {
        _writeArg = "polling";
        _dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
        _initTime = DateTime.Now;
        _dws.MonitorEnabled = true;
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message, Text + @" error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        // Here _polling is already true, so the toggle stops polling and restores the buttons.
        bStopPollingClick();
      }
    }

    /// <summary>
    /// Called from the timer action. If single reads are enabled (polling is off), monitoring
    /// stops. Otherwise, after a 15 s wait that keeps the UI responsive, monitoring restarts in
    /// single-read mode (_writeArg null) while polling is still on, and the timer is re-armed.
    /// </summary>
    public async void ResetTimerX_ActionTime()
    {
      // An enabled single-read button means polling is off, so the timer and monitoring are simply
      // shut down.
      if (ucRealTime.bReadRealTime.Enabled)
      {
        _dws.MonitorEnabled = false;
        ResetRealTimerX(false);
      }
      else
      {
        _dws.MonitorEnabled = false; // Probably redundant
        ResetRealTimerX(false);
        await System.Threading.Tasks.Task.Delay(15000);
        // The form may be closed or polling stopped during the 15 s delay. Returning here keeps a
        // disposed or stopped window from restarting monitoring and the timer.
        if (IsDisposed || !_polling) return;
        _writeArg = null;
        _initTime = DateTime.Now;
        _dws.MonitorEnabled = true;
        ResetRealTimerX(true);
      }
    }
    #endregion
  }
}
