/*
 * Handles each completed device read for the fURTBB window. The key of the first entry in
 * _dws.Vars picks the branch, and that branch copies values fetched through _service.GetVarProp
 * into the controls and cached fields. Several branches chain reads: each stops the monitor,
 * replaces the variable list with the next one, resets _initTime and restarts it. The overview
 * runs sensor type, loop enable, overview block, hardware UUID, sensor serial number and slave
 * address, and the real-time blocks cycle while _polling is set. After a write, ActionNow makes
 * the branch treat the reread as a check, show a success or error message and return ActionNow to
 * its resting value.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using System.Xml.Serialization;
using CALRAVEL;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Devices;
using ZabutLegacy.Adranon;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
	public partial class fURTBB : DeviceWindow2, IDisposable
	{
		/// <summary>
		/// Runs on each monitor update. Only entry 0 of _dws.Vars is inspected, so every request in
		/// this file puts a single variable or block into the list, and its key must match one of
		/// the case labels below; an unmatched key falls through the switch and does nothing.
		/// </summary>
		protected override void dws_UpdateUI_Vars1()
		{
			// Vars is indexed both by position, here giving a key/value pair, and by key inside
			// each branch; each branch then looks up its own entry by the same key it switched on.
			KeyValuePair<string, MonitoredVar> firstVar = _dws.Vars[0];
			switch (firstVar.Key)
			{
			case "VAR_PASSWORD_SET":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_PASSWORD_SET"];
				// Net-scan retry guard, repeated in every branch: while _RetryCounter is below
				// _netScanRetry it is only incremented and the read is still examined; once it
				// reaches the limit, TimeoutRequest decides and a true result ends the handler.
				// With _netScanRetry at 3, the first three unsuccessful updates raise the counter
				// to 3 and the fourth consults TimeoutRequest.
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				// The reread is ignored while _writeArg is set or before a valid value has
				// arrived; the monitor is left running, so the handler is simply called again on
				// the next update.
				if (_writeArg != null || !monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				// A good read clears the retry count, so the net-scan limit applies to consecutive
				// failures only.
				_RetryCounter = 0;
				// The password register is compared with PWD_Manufactorer_Digit converted to an
				// integer. On a mismatch the branch returns with no message and leaves ActionNow,
				// the monitor and the variable list unchanged.
				PWD_Manufactorer_Reading = Convert.ToInt32(_service.GetVarProp(_address, "VAR_PASSWORD_SET", "Value"));
				if (!PWD_Manufactorer_Reading.Equals(Convert.ToInt32(PWD_Manufactorer_Digit)))
				{
					return;
				}
				// Reaching this switch means the device returned the expected password, so the
				// pending action in ActionNow may go ahead.
				switch (ActionNow)
				{
				// Manufacturer login: the form's controls are released, the request is torn down
				// and the manufacturer panel is filled from the cached sensor type, serial number,
				// loop-enable text and the password just read.
				case Action.ManufLogin:
					LoginOkManufactorer = true;
					ResettaCampi(ucManufacturer.Name);
					ucManufLogOn.txtPwdURTBB.Text = string.Empty;
					Application.DoEvents();
					SetUpdating(false, 3);
					EnableCtls(true, 3);
					Application.DoEvents();
					Enabled = true;
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					// selectedTab is set twice: tab 8 is hidden but left enabled, then tab 5 is
					// made visible and enabled, and the output panel is hidden.
					selectedTab = 8;
					Tabs[selectedTab].Visible = false;
					Tabs[selectedTab].Enabled = true;
					SetUcVisible(ucManufacturer.Name);
					Enabled = true;
					selectedTab = 5;
					Tabs[selectedTab].Visible = true;
					Tabs[selectedTab].Enabled = true;
					ucOutput.Visible = false;
					ucManufacturer.cbSensorType.SelectedItem = SensorType;
					ucManufacturer.tbSensorSN.Text = _SensorSN;
					// The serial number is trimmed at both ends ("  AB12 " becomes "AB12") and
					// kept in previousSensorSN, which the VAR_SENSOR_SN branch restores into this
					// box if a later serial-number write does not read back equal.
					ucManufacturer.tbSensorSN.Text = ucManufacturer.tbSensorSN.Text.TrimStart().TrimEnd().Trim();
					previousSensorSN = ucManufacturer.tbSensorSN.Text;
					// Only the exact text "Attiva" ticks the box; any other LoopEnabled value,
					// including null, leaves it unticked.
					ucManufacturer.chbLoopEnabled.Checked = LoopEnabled == "Attiva";
					ucManufacturer.nuUpPwdRegister.Value = PWD_Manufactorer_Reading;
					// A fresh timer is created and started after the panel is filled, and
					// SetWriting(false) ends the writing state.
					NewTimer();
					timerUrtBB.Enabled = true;
					timerUrtBB.Start();
					SetWriting(false);
					break;
				// For calibration writes the password check gates the write itself: the variable
				// set sent depends on SensorType, "PT100" or one of the two Urt names; any other
				// SensorType value sends nothing.
				case Action.SetCalParams:
				case Action.SetCalUrt_UR:
				case Action.SetCalUrt_T:
				case Action.SetCalUrt_Full:
				case Action.SetCalParams_PT100:
					if (SensorType == "PT100")
					{
						WriteVARS("VARS_FD_CAL_PT100_WRITE");
					}
					if (SensorType == "Urt Singola" || SensorType == "Urt Doppia")
					{
						WriteVARS("VARS_FD_CAL_URT_WRITE");
					}
					break;
				// Calibration actions only re-enable whichever calibration panel is visible and
				// stop the monitor; the variable list is not cleared here.
				case Action.CalWizard:
				case Action.Calibration:
					Enabled = true;
					if (ucCalURT.Visible)
					{
						ucCalURT.Enabled = true;
					}
					if (ucCalPT100.Visible)
					{
						ucCalPT100.Enabled = true;
					}
					_dws.MonitorEnabled = false;
					SetWriting(false);
					break;
				// In real-time mode a password read changes nothing.
				case Action.RealTime:
					break;
				}
				break;
			}
			// Terminal-resistor reread. ValueIsInUI is set on every valid read, but the write
			// check only runs when ActionNow is SettingsWritingTermRes; otherwise the branch
			// returns with the monitor still running.
			case "VAR_RS485_TERM_EN":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_RS485_TERM_EN"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				if (ActionNow != Action.SettingsWritingTermRes)
				{
					return;
				}
				// ActionNow goes back to Settings before the messages are shown, so a further
				// update arriving while the message box is open does not repeat the check.
				ActionNow = Action.Settings;
				bool termResReading = false;
				// Any register value above zero counts as enabled: 1 gives true, 0 gives false.
				_TerminalResistor = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_TERM_EN", "Value").ToString());
				termResReading = _TerminalResistor > 0;
				// Success means the device now matches the checkbox the user set. On a mismatch
				// the checkbox is reset to the device state so the form shows what the device
				// holds.
				if (termResReading == ucSettings.chbTerminalResistor.Checked)
				{
					MessageBox.Show("Scrittura RS485_TERM_EN avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					chbTerminalResistorChecked = termResReading;
				}
				else
				{
					MessageBox.Show("Errore di Scrittura RS485_TERM_EN.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					ucSettings.chbTerminalResistor.Checked = _TerminalResistor > 0;
					chbTerminalResistorChecked = ucSettings.chbTerminalResistor.Checked;
				}
				// Common ending used by most branches: updating state and controls of group 1 are
				// released, the form is enabled, and the monitor is stopped before the list is
				// cleared so no further updates arrive for this request.
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				DatiSettingsLoaded = true;
				break;
			}
			// Humidity reading. With the overview panel visible a single valid read ends the
			// request; otherwise ActionNow chooses between the calibration wizard and real-time
			// display.
			case "VAR_UR_OUT":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_UR_OUT"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (_writeArg != null || !monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				if (ucOverView.Visible)
				{
					Application.DoEvents();
					SetUpdating(false, 1);
					EnableCtls(true, 1);
					Application.DoEvents();
					Enabled = true;
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					return;
				}
				switch (ActionNow)
				{
				// In the calibration wizard the value is shown in the invariant culture, _initTime
				// restarts, and ReadIfNotBusy asks for the next sample, so the wizard label keeps
				// refreshing for as long as this action stays active.
				case Action.CalWizard:
					ucCalWIZ_Urt.lbUrtReadingValue.Text = Convert.ToString(_service.GetVarProp(_address, "VAR_UR_OUT", "Value"), CultureInfo.InvariantCulture);
					_initTime = DateTime.Now;
					monitoredVar.ReadIfNotBusy();
					break;
				// In real-time mode AggiornaRealTime handles the display and the monitor is left
				// running.
				case Action.RealTime:
					AggiornaRealTime();
					break;
				}
				break;
			}
			// Temperature reading of a PT100 sensor. The path splits on _writeArg: without one it
			// behaves like the humidity branch; with one it keeps sampling.
			case "VAR_PT100_OUT":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_PT100_OUT"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (_writeArg == null)
				{
					if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
					{
						return;
					}
					_RetryCounter = 0;
					if (ucOverView.Visible)
					{
						Application.DoEvents();
						SetUpdating(false, 1);
						EnableCtls(true, 1);
						Application.DoEvents();
						Enabled = true;
						_dws.MonitorEnabled = false;
						_dws.Vars.Clear();
						return;
					}
					switch (ActionNow)
					{
					case Action.CalWizard:
						ucCalWIZ_PT100.lbTempReadingValue.Text = Convert.ToString(_service.GetVarProp(_address, "VAR_PT100_OUT", "Value"), CultureInfo.InvariantCulture);
						_initTime = DateTime.Now;
						monitoredVar.ReadIfNotBusy();
						break;
					// Unlike the humidity branch, real-time mode here also releases group 3 and
					// stops the monitor, so each real-time request yields one reading.
					case Action.RealTime:
						AggiornaRealTime();
						Application.DoEvents();
						SetUpdating(false, 3);
						EnableCtls(true, 3);
						Application.DoEvents();
						Enabled = true;
						_dws.MonitorEnabled = false;
						break;
					}
				}
				else
				{
					if (!monitoredVar.ValueIsAcquired)
					{
						return;
					}
					if (monitoredVar.ValueIsValid)
					{
						_RetryCounter = 0;
						_RTFaultTimes = 0;
						AggiornaRealTime();
					}
					monitoredVar.ReadIfNotBusy();
				}
				break;
			}
			// Temperature of an Urt sensor; same gating and the same two actions as the PT100
			// branch without a write.
			case "VAR_T_OUT":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_T_OUT"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (_writeArg != null || !monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				switch (ActionNow)
				{
				// In the calibration wizard the reading goes into ucCalWIZ_Urt.lbUrtReadingValue,
				// the same label the humidity branch writes to.
				case Action.CalWizard:
					ucCalWIZ_Urt.lbUrtReadingValue.Text = Convert.ToString(_service.GetVarProp(_address, "VAR_T_OUT", "Value"), CultureInfo.InvariantCulture);
					_initTime = DateTime.Now;
					monitoredVar.ReadIfNotBusy();
					break;
				case Action.RealTime:
					AggiornaRealTime();
					Application.DoEvents();
					SetUpdating(false, 3);
					EnableCtls(true, 3);
					Application.DoEvents();
					Enabled = true;
					_dws.MonitorEnabled = false;
					break;
				}
				break;
			}
			// Sensor type. The service returns a code; "0", "1" and "2" are mapped to "Urt
			// Singola", "Urt Doppia" and "PT100" for previousSensorType, and any other text is
			// stored as it came.
			case "VAR_SENSOR_TYPE":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_SENSOR_TYPE"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				string sensorType = _service.GetVarProp(_address, "VAR_SENSOR_TYPE", "Value").ToString();
				_SensorType = sensorType;
				// SensorType first receives the raw service text. It is translated to a name only
				// in the Manufactorer path below; on the overview path it keeps the raw string.
				SensorType = sensorType;
				switch (SensorType)
				{
				case "0":
					previousSensorType = "Urt Singola";
					break;
				case "1":
					previousSensorType = "Urt Doppia";
					break;
				case "2":
					previousSensorType = "PT100";
					break;
				default:
					previousSensorType = SensorType;
					break;
				}
				// In manufacturer mode this read is the check of a sensor-type write; otherwise it
				// is the first step of the overview chain.
				if (ActionNow == Action.Manufactorer)
				{
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					switch (SensorType)
					{
					case "0":
						SensorType = "Urt Singola";
						break;
					case "1":
						SensorType = "Urt Doppia";
						break;
					case "2":
						SensorType = "PT100";
						break;
					}
					// Success means the translated type equals the text of the manufacturer combo
					// box. For example, code "1" becomes "Urt Doppia" and must match that text
					// exactly.
					if (SensorType == ucManufacturer.cbSensorType.Text)
					{
						// DatiSetupLoaded is cleared, so setup data is treated as not loaded after
						// a sensor-type change.
						DatiSetupLoaded = false;
						MessageBox.Show("Scrittura SENSOR_TYPE avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
						SensorTypeManu = SensorType;
						previousSensorType = SensorType;
						Application.DoEvents();
						SetWriting(false);
						Application.DoEvents();
						ViewManuLogin();
						Application.DoEvents();
						Enabled = true;
						Application.DoEvents();
						PulsantiManufactorer(true);
						ActionNow = Action.ManufLogin;
						// Focus is moved by sending a Tab key and then focusing the password box;
						// any exception from either call is caught and dropped, so focus handling
						// can never abort the branch.
						try
						{
							Application.DoEvents();
							SendKeys.Send("{TAB}");
							Application.DoEvents();
							ucManufLogOn.txtPwdURTBB.Focus();
						}
						catch
						{
						}
					}
					else
					{
						// On failure the combo box is reset to previousSensorType, which was just
						// derived from the code the device returned, so it shows the device's
						// current type.
						MessageBox.Show("Errore di Scrittura SENSOR_TYPE.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
						ucManufacturer.cbSensorType.Text = previousSensorType;
						// AddSecWriting is set to the seconds part of the gap between two
						// consecutive clock reads, which is well under a second, so the value
						// stored is 0.
						AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
						Enabled = true;
						ActionNow = Action.ManufLogin;
						PulsantiManufactorer(true);
						SetWriting(false);
					}
				}
				else
				{
					// Overview chain: after the sensor type is known, the list is replaced with
					// VAR_LOOP_ENABLED and monitoring restarts with a new _initTime.
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					_dws.Vars.Add("VAR_LOOP_ENABLED", new MonitoredVar("VAR_LOOP_ENABLED", _address, _service));
					_initTime = DateTime.Now;
					_dws.MonitorEnabled = true;
				}
				break;
			}
			// Loop enable. This branch accepts a read once a non-null value has been acquired; it
			// does not test ValueIsValid.
			case "VAR_LOOP_ENABLED":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_LOOP_ENABLED"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || monitoredVar.Value == null)
				{
					return;
				}
				_RetryCounter = 0;
				// In manufacturer mode the read confirms a loop-enable write: the checkbox and
				// bool_chbLoopEnabled follow the device, and the panel buttons are re-enabled with
				// ActionNow back at ManufLogin.
				if (ActionNow == Action.Manufactorer)
				{
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					monitoredVar.ValueIsInUI = true;
					_LoopEnabled = _service.GetVarProp(_address, "VAR_LOOP_ENABLED", "Value").ToString();
					LoopEnabled = _LoopEnabled;
					DatiSetupLoaded = false;
					// Only "Attiva" counts as enabled; every other string, "Disattiva" included,
					// clears both the checkbox and the flag.
					if (_LoopEnabled == "Attiva")
					{
						ucManufacturer.chbLoopEnabled.Checked = true;
						bool_chbLoopEnabled = true;
					}
					else
					{
						ucManufacturer.chbLoopEnabled.Checked = false;
						bool_chbLoopEnabled = false;
					}
					AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
					Enabled = true;
					// The LOOP_ENABLED message call receives false here; the success or failure
					// text, if any, is left to Warning_Error_Messages.
					Warning_Error_Messages(ucManufacturer.Name, "LOOP_ENABLED", false);
					ActionNow = Action.ManufLogin;
					PulsantiManufactorer(true);
				}
				else
				{
					// Overview chain: the loop-enable text is stored in _LoopEnabled and the bool
					// flag, then the overview block is requested next. LoopEnabled itself is only
					// updated in the manufacturer path.
					monitoredVar.ValueIsInUI = true;
					_LoopEnabled = _service.GetVarProp(_address, "VAR_LOOP_ENABLED", "Value").ToString();
					bool_chbLoopEnabled = _LoopEnabled == "Attiva";
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					_dws.Vars.Add("VARS_FD_OVERVIEW", new MonitoredVar("VARS_FD_OVERVIEW", _address, _service));
					_initTime = DateTime.Now;
					_dws.MonitorEnabled = true;
				}
				break;
			}
			// Overview block: model name, firmware and hardware revisions are shown, then the
			// hardware UUID is requested.
			case "VARS_FD_OVERVIEW":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_OVERVIEW"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				string revision = string.Empty;
				ucOverView.lModuloNameValue.Text = _service.GetVarProp(_address, "VAR_HW_MODEL", "Value").ToString();
				revision = _service.GetVarProp(_address, "VAR_FW_REVISION", "Value").ToString();
				ucOverView.lFirmwareRevisionValue.Text = revision;
				// Revisions are shown as two digits, a dot and the rest. "123" becomes "01.23" and
				// "1234" becomes "12.34"; any other trimmed length leaves the raw text.
				if (revision.Trim().Length == 3)
				{
					ucOverView.lFirmwareRevisionValue.Text = "0" + revision.Substring(0, 1) + "." + revision.Substring(1);
				}
				if (revision.Trim().Length == 4)
				{
					ucOverView.lFirmwareRevisionValue.Text = revision.Substring(0, 2) + "." + revision.Substring(2);
				}
				revision = _service.GetVarProp(_address, "VAR_HW_REVISION", "Value").ToString();
				ucOverView.lHardwareRevisionValue.Text = revision;
				if (revision.Trim().Length == 3)
				{
					ucOverView.lHardwareRevisionValue.Text = "0" + revision.Substring(0, 1) + "." + revision.Substring(1);
				}
				if (revision.Trim().Length == 4)
				{
					ucOverView.lHardwareRevisionValue.Text = revision.Substring(0, 2) + "." + revision.Substring(2);
				}
				// The next request is queued before the warning icon is set; the icon logic only
				// reads controls already filled above.
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				_dws.Vars.Add("VAR_HW_UUID", new MonitoredVar("VAR_HW_UUID", _address, _service));
				_initTime = DateTime.Now;
				_dws.MonitorEnabled = true;
				revision = null;
				// The warning icon is shown when the sensor type and model name disagree. An Urt
				// sensor on a model name containing "RTD-BB", or a PT100 on one containing
				// "URT-BB", shows it; a raw type code never matches and leaves it hidden.
				ucOverView.pbWarning.Visible = false;
				if (SensorType == "Urt Singola" && ucOverView.lModuloNameValue.Text.Contains("RTD-BB"))
				{
					ucOverView.pbWarning.Visible = true;
				}
				if (SensorType == "Urt Doppia" && ucOverView.lModuloNameValue.Text.Contains("RTD-BB"))
				{
					ucOverView.pbWarning.Visible = true;
				}
				if (SensorType == "PT100" && ucOverView.lModuloNameValue.Text.Contains("URT-BB"))
				{
					ucOverView.pbWarning.Visible = true;
				}
				break;
			}
			// Hardware UUID: shown on the overview panel, then group 3 is put into the updating
			// state and the sensor serial number is requested next.
			case "VAR_HW_UUID":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_HW_UUID"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				ucOverView.lUniqueID_Value.Text = _service.GetVarProp(_address, "VAR_HW_UUID", "Value").ToString();
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				SetUpdating(true, 3);
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				_dws.Vars.Add("VAR_SENSOR_SN", new MonitoredVar("VAR_SENSOR_SN", _address, _service));
				_initTime = DateTime.Now;
				_dws.MonitorEnabled = true;
				break;
			}
			// First real-time block. Urt sensors show temperature, humidity and dew point; a PT100
			// shows temperature only; any other SensorType updates none of the readings.
			case "VARS_FD_REALTIME1":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_REALTIME1"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				if (SensorType == "Urt Singola" || SensorType == "Urt Doppia")
				{
					ucRealTime.lTempValue.Text = _service.GetVarProp(_address, "VAR_T_OUT", "Value").ToString();
					ucRealTime.lURValue.Text = _service.GetVarProp(_address, "VAR_UR_OUT", "Value").ToString();
					ucRealTime.lDewPoint_Value.Text = _service.GetVarProp(_address, "VAR_DP_OUT", "Value").ToString();
				}
				if (SensorType == "PT100")
				{
					ucRealTime.lTempValue.Text = _service.GetVarProp(_address, "VAR_PT100_OUT", "Value").ToString();
				}
				// LoopEnabled picks the next block: "Disattiva" reads the digital-output types,
				// "Attiva" reads the current-loop types. Any other value either restarts this
				// block while polling or ends the request.
				if (LoopEnabled == "Disattiva")
				{
					// The status label is filled only when the type label does not read
					// "DISABLED". That label comes from the previous REALTIME2 or REALTIME3 pass,
					// so the first pass tests whatever text it already held.
					if (ucRealTime.lDo1TypeValue.Text == "DISABLED")
					{
						ucRealTime.lDo1StatusValue.Text = " - ";
					}
					else
					{
						ucRealTime.lDo1StatusValue.Text = _service.GetVarProp(_address, "VAR_DO1_STATUS", "Value").ToString();
					}
					if (ucRealTime.lDo2TypeValue.Text == "DISABLED")
					{
						ucRealTime.lDo2StatusValue.Text = " - ";
					}
					else
					{
						ucRealTime.lDo2StatusValue.Text = _service.GetVarProp(_address, "VAR_DO2_STATUS", "Value").ToString();
					}
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					_dws.Vars.Add("VARS_FD_REALTIME2", new MonitoredVar("VARS_FD_REALTIME2", _address, _service));
					// Enabled follows _polling: a one-shot request keeps the form disabled until
					// the chain finishes, while continuous polling leaves it usable.
					Enabled = _polling;
					_initTime = DateTime.Now;
					_dws.MonitorEnabled = true;
				}
				else if (LoopEnabled == "Attiva")
				{
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					_dws.Vars.Add("VARS_FD_REALTIME3", new MonitoredVar("VARS_FD_REALTIME3", _address, _service));
					Enabled = _polling;
					_initTime = DateTime.Now;
					_dws.MonitorEnabled = true;
				}
				else if (_polling)
				{
					Enabled = true;
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					_dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
					_initTime = DateTime.Now;
					_dws.MonitorEnabled = true;
				}
				else
				{
					Application.DoEvents();
					SetUpdating(false, 1);
					EnableCtls(true, 1);
					Application.DoEvents();
					Enabled = true;
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
				}
				break;
			}
			// Second block, digital outputs: type labels are filled and a "DISABLED" type blanks
			// its status label with " - ".
			case "VARS_FD_REALTIME2":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_REALTIME2"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				ucRealTime.lDo1TypeValue.Text = _service.GetVarProp(_address, "VAR_DO1_TYPE", "Value").ToString();
				ucRealTime.lDo2TypeValue.Text = _service.GetVarProp(_address, "VAR_DO2_TYPE", "Value").ToString();
				if (ucRealTime.lDo1TypeValue.Text == "DISABLED")
				{
					ucRealTime.lDo1StatusValue.Text = " - ";
				}
				if (ucRealTime.lDo2TypeValue.Text == "DISABLED")
				{
					ucRealTime.lDo2StatusValue.Text = " - ";
				}
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				// While polling, the chain loops back to REALTIME1; the return skips the final
				// enable and clear, which only run when polling has stopped.
				if (_polling)
				{
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					_dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
					_initTime = DateTime.Now;
					_dws.MonitorEnabled = true;
					return;
				}
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				break;
			}
			// Third block, current loops: the loop types go into the same type labels used for the
			// digital outputs, then REALTIME4 is requested.
			case "VARS_FD_REALTIME3":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_REALTIME3"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				ucRealTime.lDo1TypeValue.Text = _service.GetVarProp(_address, "VAR_LOOP1_TYPE", "Value").ToString();
				ucRealTime.lDo2TypeValue.Text = _service.GetVarProp(_address, "VAR_LOOP2_TYPE", "Value").ToString();
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				_dws.Vars.Add("VARS_FD_REALTIME4", new MonitoredVar("VARS_FD_REALTIME4", _address, _service));
				Enabled = _polling;
				_initTime = DateTime.Now;
				_dws.MonitorEnabled = true;
				break;
			}
			// Fourth block: loop currents fill the status labels unless the type reads "DISABLED".
			// Like REALTIME2 it loops to REALTIME1 while polling, otherwise ends the request.
			case "VARS_FD_REALTIME4":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_REALTIME4"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				if (ucRealTime.lDo1TypeValue.Text == "DISABLED")
				{
					ucRealTime.lDo1StatusValue.Text = " - ";
				}
				else
				{
					ucRealTime.lDo1StatusValue.Text = _service.GetVarProp(_address, "VAR_LOOP1_MA", "Value").ToString();
				}
				if (ucRealTime.lDo2TypeValue.Text == "DISABLED")
				{
					ucRealTime.lDo2StatusValue.Text = " - ";
				}
				else
				{
					ucRealTime.lDo2StatusValue.Text = _service.GetVarProp(_address, "VAR_LOOP2_MA", "Value").ToString();
				}
				if (_polling)
				{
					Enabled = true;
					_dws.MonitorEnabled = false;
					_dws.Vars.Clear();
					_dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
					_initTime = DateTime.Now;
					_dws.MonitorEnabled = true;
					return;
				}
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				break;
			}
			// RS485 settings: each value is put into its control and then copied back from that
			// control into the cached field, so the cache holds what the control accepted.
			case "VARS_FD_SETTINGS":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_SETTINGS"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				ucSettings.nuUpSetDevID.Value = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value"));
				// The numeric control's value is turned to text and parsed back, so a device
				// address of 17 becomes 17 in _DeviceID.
				_DeviceID = int.Parse(ucSettings.nuUpSetDevID.Value.ToString());
				ucSettings.cbBuadrate.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_BAUDRATE", "Value").ToString();
				_BaudRate = (string)ucSettings.cbBuadrate.SelectedItem;
				ucSettings.cbDataBIT.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_DATABITS", "Value").ToString();
				_DataBits = int.Parse((string)ucSettings.cbDataBIT.SelectedItem);
				string parity = _service.GetVarProp(_address, "VAR_RS485_PARITY", "Value").ToString();
				// Parity words from the device are mapped to the combo items: "NO PARITY" to
				// "NONE", "DISPARI" to "ODD", "PARI" to "EVEN". Any other word leaves the previous
				// selection, and _Parity copies that.
				switch (parity)
				{
				case "NO PARITY":
					ucSettings.cbParity.SelectedItem = "NONE";
					break;
				case "DISPARI":
					ucSettings.cbParity.SelectedItem = "ODD";
					break;
				case "PARI":
					ucSettings.cbParity.SelectedItem = "EVEN";
					break;
				}
				_Parity = (string)ucSettings.cbParity.SelectedItem;
				ucSettings.cbStopBit.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_STOPBIT", "Value").ToString();
				_StopBit = ucSettings.cbStopBit.SelectedItem.ToString();
				// The terminal resistor is treated as enabled for any value above zero, and
				// chbTerminalResistorChecked records the same state.
				_TerminalResistor = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_TERM_EN", "Value").ToString());
				ucSettings.chbTerminalResistor.Checked = _TerminalResistor > 0;
				chbTerminalResistorChecked = ucSettings.chbTerminalResistor.Checked;
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				DatiSettingsLoaded = true;
				break;
			}
			case "VARS_FD_SETUP_LOOP":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_SETUP_LOOP"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				// The values just written (4 and 20 mA in tenths, as sent), kept for the write check
				// below: the read refreshes the cached ones.
				bool loop2Written = ActionNow == Action.Setup2Writing;
				// writtenType, writtenLow, writtenHigh and writtenBreak are taken from the loop
				// that ActionNow names; outside Setup2Writing they come from loop 1.
				string writtenType = loop2Written ? LOOP2_TYPE_Value : LOOP1_TYPE_Value;
				decimal writtenLow = loop2Written ? LOOP2_LOW_Value : LOOP1_LOW_Value;
				decimal writtenHigh = loop2Written ? LOOP2_HIGH_Value : LOOP1_HIGH_Value;
				string writtenBreak = loop2Written ? LOOP2_BREAK_Value : LOOP1_BREAK_Value;
				// Loop types are mapped onto four combo items: "T_OUT", "PT100_OUT" and "TEMP" all
				// show as "TEMP", "DP_OUT" and "DEW POINT" as "DEW POINT". An unknown type leaves
				// the previous selection.
				string loopType = _service.GetVarProp(_address, "VAR_LOOP1_TYPE", "Value").ToString();
				switch (loopType)
				{
				case "DISABLED":
					ucLoop.cbTypeLoop1.SelectedItem = "DISABLED";
					break;
				case "UR":
					ucLoop.cbTypeLoop1.SelectedItem = "UR";
					break;
				case "T_OUT":
				case "PT100_OUT":
				case "TEMP":
					ucLoop.cbTypeLoop1.SelectedItem = "TEMP";
					break;
				case "DP_OUT":
				case "DEW POINT":
					ucLoop.cbTypeLoop1.SelectedItem = "DEW POINT";
					break;
				}
				// The cache takes the combo text after mapping, so LOOP1_TYPE_Value holds a
				// display name such as "TEMP", not the device string.
				LOOP1_TYPE_Value = ucLoop.cbTypeLoop1.Text;
				loopType = _service.GetVarProp(_address, "VAR_LOOP2_TYPE", "Value").ToString();
				switch (loopType)
				{
				case "DISABLED":
					ucLoop.cbTypeLoop2.SelectedItem = "DISABLED";
					break;
				case "UR":
					ucLoop.cbTypeLoop2.SelectedItem = "UR";
					break;
				case "T_OUT":
				case "PT100_OUT":
				case "TEMP":
					ucLoop.cbTypeLoop2.SelectedItem = "TEMP";
					break;
				case "DP_OUT":
				case "DEW POINT":
					ucLoop.cbTypeLoop2.SelectedItem = "DEW POINT";
					break;
				}
				LOOP2_TYPE_Value = ucLoop.cbTypeLoop2.Text;
				string lowValue = _service.GetVarProp(_address, "VAR_LOOP1_LOW", "Value").ToString();
				// For a disabled loop the overlay label is brought in front of the numeric box and
				// the value is not loaded, so the cached low value keeps whatever the control
				// already held.
				if (LOOP1_TYPE_Value == "DISABLED")
				{
					ucLoop.lbMenoIn_nuUpDown4mA_Loop1.Visible = true;
					ucLoop.lbMenoIn_nuUpDown4mA_Loop1.BringToFront();
				}
				else
				{
					ucLoop.lbMenoIn_nuUpDown4mA_Loop1.Visible = false;
					// The register word goes through ConvertWord2Short and is then divided by ten;
					// a raw 40 that the helper returns as 40 shows as 4.0. The same result is kept
					// in valorePrec_ as the control's previous value.
					ucLoop.nuUpDown4mA_Loop1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(lowValue))) / 10m;
					ucLoop.valorePrec_nuUpDown4mA_Loop1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(lowValue))) / 10m;
				}
				LOOP1_LOW_Value = ucLoop.nuUpDown4mA_Loop1.Value;
				lowValue = _service.GetVarProp(_address, "VAR_LOOP2_LOW", "Value").ToString();
				if (LOOP2_TYPE_Value == "DISABLED")
				{
					ucLoop.lbMenoIn_nuUpDown4mA_Loop2.Visible = true;
					ucLoop.lbMenoIn_nuUpDown4mA_Loop2.BringToFront();
				}
				else
				{
					ucLoop.lbMenoIn_nuUpDown4mA_Loop2.Visible = false;
					ucLoop.nuUpDown4mA_Loop2.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(lowValue))) / 10m;
					ucLoop.valorePrec_nuUpDown4mA_Loop2 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(lowValue))) / 10m;
				}
				LOOP2_LOW_Value = ucLoop.nuUpDown4mA_Loop2.Value;
				string highValue = _service.GetVarProp(_address, "VAR_LOOP1_HIGH", "Value").ToString();
				if (LOOP1_TYPE_Value == "DISABLED")
				{
					ucLoop.lbMenoIn_nuUpDown20mA_Loop1.Visible = true;
					ucLoop.lbMenoIn_nuUpDown20mA_Loop1.BringToFront();
					// cbAlarmLoop1.Enabled is set both here and in the break-alarm block below;
					// loop 2's alarm box is only enabled or disabled in that later block.
					ucLoop.cbAlarmLoop1.Enabled = false;
				}
				else
				{
					ucLoop.lbMenoIn_nuUpDown20mA_Loop1.Visible = false;
					ucLoop.nuUpDown20mA_Loop1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(highValue))) / 10m;
					ucLoop.valorePrec_nuUpDown20mA_Loop1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(highValue))) / 10m;
					ucLoop.cbAlarmLoop1.Enabled = true;
				}
				LOOP1_HIGH_Value = ucLoop.nuUpDown20mA_Loop1.Value;
				highValue = _service.GetVarProp(_address, "VAR_LOOP2_HIGH", "Value").ToString();
				if (LOOP2_TYPE_Value == "DISABLED")
				{
					ucLoop.lbMenoIn_nuUpDown20mA_Loop2.Visible = true;
					ucLoop.lbMenoIn_nuUpDown20mA_Loop2.BringToFront();
				}
				else
				{
					ucLoop.lbMenoIn_nuUpDown20mA_Loop2.Visible = false;
					ucLoop.nuUpDown20mA_Loop2.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(highValue))) / 10m;
					ucLoop.valorePrec_nuUpDown20mA_Loop2 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(highValue))) / 10m;
				}
				LOOP2_HIGH_Value = ucLoop.nuUpDown20mA_Loop2.Value;
				if (LOOP1_TYPE_Value == "DISABLED")
				{
					ucLoop.lbMenoIn_cbAlarmLoop1.Visible = true;
					ucLoop.lbMenoIn_cbAlarmLoop1.BringToFront();
					ucLoop.cbAlarmLoop1.Enabled = false;
				}
				else
				{
					ucLoop.lbMenoIn_cbAlarmLoop1.Visible = false;
					ucLoop.cbAlarmLoop1.Enabled = true;
				}
				// The break setting is selected whether or not the loop is disabled, so the cached
				// break text always follows the device.
				ucLoop.cbAlarmLoop1.SelectedItem = _service.GetVarProp(_address, "VAR_LOOP1_BREAK", "Value").ToString();
				LOOP1_BREAK_Value = ucLoop.cbAlarmLoop1.Text;
				if (LOOP2_TYPE_Value == "DISABLED")
				{
					ucLoop.lbMenoIn_cbAlarmLoop2.Visible = true;
					ucLoop.lbMenoIn_cbAlarmLoop2.BringToFront();
					ucLoop.cbAlarmLoop2.Enabled = false;
				}
				else
				{
					ucLoop.lbMenoIn_cbAlarmLoop2.Visible = false;
					ucLoop.cbAlarmLoop2.Enabled = true;
				}
				ucLoop.cbAlarmLoop2.SelectedItem = _service.GetVarProp(_address, "VAR_LOOP2_BREAK", "Value").ToString();
				LOOP2_BREAK_Value = ucLoop.cbAlarmLoop2.Text;
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				// DatiSetupLoaded marks the loop setup as loaded before any write check is shown.
				DatiSetupLoaded = true;
				// After a write, this reread decides success. The combo box and numeric controls
				// were just reloaded from the device and are compared with the values written.
				if (ActionNow == Action.Setup1Writing)
				{
					ActionNow = Action.Setup;
					// The type is compared after passing writtenType through Get_VAR_LOOP_VALUE,
					// and the currents are scaled back to tenths. A written 40 and a reread 4.0
					// compare as 40 == 40.
					if (ucLoop.cbTypeLoop1.Text == Get_VAR_LOOP_VALUE(writtenType) && ucLoop.nuUpDown4mA_Loop1.Value * 10 == writtenLow && ucLoop.nuUpDown20mA_Loop1.Value * 10 == writtenHigh && ucLoop.cbAlarmLoop1.Text == writtenBreak)
					{
						MessageBox.Show("Scrittura LOOP1_TYPE, LOOP1_LOW, LOOP1_HIGH e LOOP1_BREAK avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore di Scrittura di LOOP1_TYPE, LOOP1_LOW, LOOP1_HIGH e LOOP1_BREAK.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				else if (ActionNow == Action.Setup2Writing)
				{
					ActionNow = Action.Setup;
					if (ucLoop.cbTypeLoop2.Text == Get_VAR_LOOP_VALUE(writtenType) && ucLoop.nuUpDown4mA_Loop2.Value * 10 == writtenLow && ucLoop.nuUpDown20mA_Loop2.Value * 10 == writtenHigh && ucLoop.cbAlarmLoop2.Text == writtenBreak)
					{
						MessageBox.Show("Scrittura LOOP2_TYPE, LOOP2_LOW, LOOP2_HIGH e LOOP2_BREAK avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore di Scrittura di LOOP2_TYPE, LOOP2_LOW, LOOP2_HIGH e LOOP2_BREAK.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				break;
			}
			// Digital outputs setup. Plain Setup loads both outputs, Setup1Writing only output 1
			// and Setup2Writing only output 2; with any other ActionNow nothing is loaded, but the
			// common ending still runs.
			case "VARS_FD_SETUP_OUTPUT":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_SETUP_OUTPUT"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				bool output1 = ActionNow == Action.Setup1Writing || ActionNow == Action.Setup;
				bool output2 = ActionNow == Action.Setup2Writing || ActionNow == Action.Setup;
				// The values just written (threshold and hysteresis in tenths, as sent), kept for
				// the write check below: the read refreshes the cached ones.
				string writtenType = output1 ? DO1_TYPE_Value : DO2_TYPE_Value;
				// The written values come from output 1 whenever output1 is true, Setup included;
				// only Setup2Writing takes output 2's values.
				decimal writtenThreshold = output1 ? DO1_THRESHOLD_Value : DO2_THRESHOLD_Value;
				decimal writtenHysteresis = output1 ? DO1_HYSTERESIS_Value : DO2_HYSTERESIS_Value;
				if (output1)
				{
					ucOutput.cbTypeOutput1.SelectedItem = _service.GetVarProp(_address, "VAR_DO1_TYPE", "Value").ToString();
					DO1_TYPE_Value = ucOutput.cbTypeOutput1.Text;
				}
				if (output2)
				{
					ucOutput.cbTypeOutput2.SelectedItem = _service.GetVarProp(_address, "VAR_DO2_TYPE", "Value").ToString();
					DO2_TYPE_Value = ucOutput.cbTypeOutput2.Text;
				}
				// The output 1 threshold is fetched every time but applied only when output 1 is
				// being loaded; output 2's is fetched inside its own block.
				string threshold = _service.GetVarProp(_address, "VAR_DO1_THRESHOLD", "Value").ToString();
				if (output1)
				{
					// Threshold and hysteresis are scaled like the loop currents: the converted
					// word divided by ten, so a raw 255 returned unchanged shows as 25.5.
					ucOutput.nuUpDownThreshold_Output1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(threshold))) / 10m;
					DO1_THRESHOLD_Value = ucOutput.nuUpDownThreshold_Output1.Value;
					ucOutput.valorePrec_nuUpDownThreshold_Output1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(threshold))) / 10m;
				}
				if (output2)
				{
					threshold = _service.GetVarProp(_address, "VAR_DO2_THRESHOLD", "Value").ToString();
					ucOutput.nuUpDownThreshold_Output2.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(threshold))) / 10m;
					DO2_THRESHOLD_Value = ucOutput.nuUpDownThreshold_Output2.Value;
					ucOutput.valorePrec_nuUpDownThreshold_Output2 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(threshold))) / 10m;
				}
				string hysteresis = _service.GetVarProp(_address, "VAR_DO1_HYSTERESIS", "Value").ToString();
				if (output1)
				{
					ucOutput.nuUpDownHysteresis_Output1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(hysteresis))) / 10m;
					DO1_HYSTERESIS_Value = ucOutput.nuUpDownHysteresis_Output1.Value;
					ucOutput.valorePrec_nuUpDownHysteresis_Output1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(hysteresis))) / 10m;
				}
				if (output2)
				{
					hysteresis = _service.GetVarProp(_address, "VAR_DO2_HYSTERESIS", "Value").ToString();
					ucOutput.nuUpDownHysteresis_Output2.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(hysteresis))) / 10m;
					DO2_HYSTERESIS_Value = ucOutput.nuUpDownHysteresis_Output2.Value;
					ucOutput.valorePrec_nuUpDownHysteresis_Output2 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(hysteresis))) / 10m;
				}
				// A disabled output hides its threshold and hysteresis behind the overlay labels
				// and disables both numeric boxes; any other type shows and enables them.
				if (output1)
				{
					bool disabled1 = ucOutput.cbTypeOutput1.Text == "DISABLED";
					ucOutput.lbMenoIn_nuUpDownThreshold_Output1.Visible = disabled1;
					if (disabled1)
					{
						ucOutput.lbMenoIn_nuUpDownThreshold_Output1.BringToFront();
					}
					ucOutput.nuUpDownThreshold_Output1.Enabled = !disabled1;
					ucOutput.lbMenoIn_nuUpDownHysteresis_Output1.Visible = disabled1;
					if (disabled1)
					{
						ucOutput.lbMenoIn_nuUpDownHysteresis_Output1.BringToFront();
					}
					ucOutput.nuUpDownHysteresis_Output1.Enabled = !disabled1;
				}
				if (output2)
				{
					bool disabled2 = ucOutput.cbTypeOutput2.Text == "DISABLED";
					ucOutput.lbMenoIn_nuUpDownThreshold_Output2.Visible = disabled2;
					if (disabled2)
					{
						ucOutput.lbMenoIn_nuUpDownThreshold_Output2.BringToFront();
					}
					ucOutput.nuUpDownThreshold_Output2.Enabled = !disabled2;
					ucOutput.lbMenoIn_nuUpDownHysteresis_Output2.Visible = disabled2;
					if (disabled2)
					{
						ucOutput.lbMenoIn_nuUpDownHysteresis_Output2.BringToFront();
					}
					ucOutput.nuUpDownHysteresis_Output2.Enabled = !disabled2;
				}
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				DatiSetupLoaded = true;
				// Success is judged by comparing the reloaded controls with the values written.
				// SelectedItem must not be null here, or ToString throws.
				if (ActionNow == Action.Setup1Writing)
				{
					ActionNow = Action.Setup;
					// A written threshold of 255 in tenths passes when the control reads 25.5,
					// because 25.5 * 10 == 255.
					if (ucOutput.cbTypeOutput1.SelectedItem.ToString() == writtenType && ucOutput.nuUpDownThreshold_Output1.Value * 10 == writtenThreshold && ucOutput.nuUpDownHysteresis_Output1.Value * 10 == writtenHysteresis)
					{
						MessageBox.Show("Scrittura DO1_TYPE, DO1_THRESHOLD e DO1_HYSTERESIS avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore di Scrittura di DO1_TYPE, DO1_THRESHOLD e DO1_HYSTERESIS.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				else if (ActionNow == Action.Setup2Writing)
				{
					ActionNow = Action.Setup;
					if (ucOutput.cbTypeOutput2.SelectedItem.ToString() == writtenType && ucOutput.nuUpDownThreshold_Output2.Value * 10 == writtenThreshold && ucOutput.nuUpDownHysteresis_Output2.Value * 10 == writtenHysteresis)
					{
						MessageBox.Show("Scrittura DO2_TYPE, DO2_THRESHOLD e DO2_HYSTERESIS avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore di Scrittura di DO2_TYPE, DO2_THRESHOLD e DO2_HYSTERESIS.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				break;
			}
			// PT100 calibration reread. The check runs before the fields are reloaded at the end
			// of the branch, so it compares the text boxes with the cached gain and offset as they
			// stood when the read arrived; the reload then overwrites both.
			case "VARS_FD_CAL_PT100":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_CAL_PT100"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				// Only SetCalParams_PT100 triggers the check; it moves ActionNow to Calibration so
				// a repeated update shows no second message.
				if (ActionNow == Action.SetCalParams_PT100)
				{
					ActionNow = Action.Calibration;
					// The text, with a comma read as the decimal point, is compared with the value in
					// the invariant culture, the form the boxes show it in.
					if (ucCalPT100.tbGain_PT100.Text.Replace(',', '.') == PT100_GAIN_Value.ToString(CultureInfo.InvariantCulture) && ucCalPT100.tbOffset_PT100.Text.Replace(',', '.') == PT100_OFFSET_Value.ToString(CultureInfo.InvariantCulture))
					{
						MessageBox.Show("Calibrazione Sensore Umidità correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore Calibrazione Sensore Umidità.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
					_dws.Vars.Clear();
					_dws.MonitorEnabled = false;
					ucCalPT100.Enabled = true;
					Enabled = true;
					// As elsewhere, AddSecWriting is set to 0, the seconds part of a sub-second
					// clock difference.
					AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
				}
				// The service value is unboxed straight to float, which succeeds only when the
				// boxed value is a float. The text boxes are then rewritten in the invariant
				// culture, with a dot as the decimal point.
				PT100_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_PT100_GAIN", "Value");
				ucCalPT100.tbGain_PT100.Text = PT100_GAIN_Value.ToString(CultureInfo.InvariantCulture);
				PT100_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_PT100_OFFSET", "Value");
				ucCalPT100.tbOffset_PT100.Text = PT100_OFFSET_Value.ToString(CultureInfo.InvariantCulture);
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				break;
			}
			// Urt calibration reread. At most one of the three checks below runs: each first sets
			// ActionNow to Calibration, and the later tests no longer match.
			case "VARS_FD_CAL_URT":
			{
				MonitoredVar monitoredVar = _dws.Vars["VARS_FD_CAL_URT"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (!monitoredVar.ValueIsAcquired || !monitoredVar.ValueIsValid)
				{
					return;
				}
				_RetryCounter = 0;
				monitoredVar.ValueIsInUI = true;
				// Full calibration checks all four boxes; the humidity-only and temperature-only
				// actions check just their own gain and offset pair.
				if (ActionNow == Action.SetCalUrt_Full)
				{
					ActionNow = Action.Calibration;
					if (ucCalURT.tbUrGain.Text.Replace(',', '.') == URT_UR_GAIN_Value.ToString(CultureInfo.InvariantCulture) && ucCalURT.tbOffsetUR.Text.Replace(',', '.') == URT_UR_OFFSET_Value.ToString(CultureInfo.InvariantCulture) && ucCalURT.tbTempGain.Text.Replace(',', '.') == _URT_T_GAIN_Value.ToString(CultureInfo.InvariantCulture) && ucCalURT.tbTempOffset.Text.Replace(',', '.') == _URT_T_OFFSET_Value.ToString(CultureInfo.InvariantCulture))
					{
						MessageBox.Show("Calibrazione Sensore Umidità e Sensore Temperatura eseguita correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore Calibrazione Sensore Umidità e Sensore Temperatura.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
					_dws.Vars.Clear();
					_dws.MonitorEnabled = false;
					ucCalURT.Enabled = true;
					Enabled = true;
					AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
				}
				if (ActionNow == Action.SetCalUrt_UR)
				{
					ActionNow = Action.Calibration;
					if (ucCalURT.tbUrGain.Text.Replace(',', '.') == URT_UR_GAIN_Value.ToString(CultureInfo.InvariantCulture) && ucCalURT.tbOffsetUR.Text.Replace(',', '.') == URT_UR_OFFSET_Value.ToString(CultureInfo.InvariantCulture))
					{
						MessageBox.Show("Calibrazione Sensore Umidità eseguita correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore Calibrazione Sensore Umidità.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
					_dws.Vars.Clear();
					_dws.MonitorEnabled = false;
					ucCalURT.Enabled = true;
					Enabled = true;
					AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
				}
				if (ActionNow == Action.SetCalUrt_T)
				{
					ActionNow = Action.Calibration;
					if (ucCalURT.tbTempGain.Text.Replace(',', '.') == _URT_T_GAIN_Value.ToString(CultureInfo.InvariantCulture) && ucCalURT.tbTempOffset.Text.Replace(',', '.') == _URT_T_OFFSET_Value.ToString(CultureInfo.InvariantCulture))
					{
						MessageBox.Show("Calibrazione Sensore Temperatura eseguita correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					}
					else
					{
						MessageBox.Show("Errore Calibrazione Sensore Temperatura.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
					_dws.Vars.Clear();
					_dws.MonitorEnabled = false;
					ucCalURT.Enabled = true;
					Enabled = true;
					AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
				}
				// The four calibration values are reloaded from the device after any check and
				// shown in the invariant culture, then the request ends with the common ending.
				URT_UR_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_UR_GAIN", "Value");
				ucCalURT.tbUrGain.Text = URT_UR_GAIN_Value.ToString(CultureInfo.InvariantCulture);
				URT_UR_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_UR_OFFSET", "Value");
				ucCalURT.tbOffsetUR.Text = URT_UR_OFFSET_Value.ToString(CultureInfo.InvariantCulture);
				URT_T_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_T_GAIN", "Value");
				ucCalURT.tbTempGain.Text = URT_T_GAIN_Value.ToString(CultureInfo.InvariantCulture);
				URT_T_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_T_OFFSET", "Value");
				ucCalURT.tbTempOffset.Text = URT_T_OFFSET_Value.ToString(CultureInfo.InvariantCulture);
				Application.DoEvents();
				SetUpdating(false, 1);
				EnableCtls(true, 1);
				Application.DoEvents();
				Enabled = true;
				_dws.MonitorEnabled = false;
				_dws.Vars.Clear();
				break;
			}
			// Sensor serial number. In manufacturer mode it confirms a serial-number write;
			// otherwise it fills the overview and requests the RS485 slave address next.
			case "VAR_SENSOR_SN":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_SENSOR_SN"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (monitoredVar.ValueIsAcquired && monitoredVar.ValueIsValid)
				{
					_RetryCounter = 0;
					monitoredVar.ValueIsInUI = true;
					switch (ActionNow)
					{
					case Action.Manufactorer:
					{
						string value = _service.GetVarProp(_address, "VAR_SENSOR_SN", "Value").ToString();
						SetWriting(false);
						// Both sides are trimmed before comparing, so "  AB12 " read back matches
						// "AB12" typed; on success the value from the device, untrimmed, becomes
						// previousSensorSN and SensorSN.
						if (value.TrimStart().TrimEnd().Trim() == ucManufacturer.tbSensorSN.Text.TrimStart().TrimEnd().Trim())
						{
							MessageBox.Show("Scrittura SENSOR_SN avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
							previousSensorSN = value;
							SensorSN = value;
							ucOverView.lSensorSN_Value.Text = value;
						}
						else
						{
							MessageBox.Show("Errore di scrittura SENSOR_SN.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
							// On failure the text box goes back to the serial number that was last
							// confirmed.
							ucManufacturer.tbSensorSN.Text = previousSensorSN;
						}
						_dws.MonitorEnabled = false;
						_dws.Vars.Clear();
						Enabled = true;
						ActionNow = Action.ManufLogin;
						PulsantiManufactorer(true);
						break;
					}
					default:
						ucOverView.lSensorSN_Value.Text = _service.GetVarProp(_address, "VAR_SENSOR_SN", "Value").ToString();
						_SensorSN = ucOverView.lSensorSN_Value.Text;
						_dws.MonitorEnabled = false;
						_dws.Vars.Clear();
						_dws.Vars.Add("VAR_RS485_SLAVE_ADDR", new MonitoredVar("VAR_RS485_SLAVE_ADDR", _address, _service));
						_initTime = DateTime.Now;
						_dws.MonitorEnabled = true;
						break;
					}
				}
				// SerialN is set whenever the variable has been marked as shown, including on
				// updates that arrive after a valid read; a read that never became valid leaves it
				// unchanged.
				if (monitoredVar.ValueIsInUI)
				{
					SerialN = true;
				}
				break;
			}
			// RS485 slave address, the last step of the overview chain. When neither the overview
			// nor the settings panel is visible, the request is not ended here and the monitor
			// keeps running.
			case "VAR_RS485_SLAVE_ADDR":
			{
				MonitoredVar monitoredVar = _dws.Vars["VAR_RS485_SLAVE_ADDR"];
				if (_fromNetScan)
				{
					if (_RetryCounter < _netScanRetry)
					{
						_RetryCounter++;
					}
					else if (TimeoutRequest(monitoredVar))
					{
						return;
					}
				}
				if (monitoredVar.ValueIsAcquired && monitoredVar.ValueIsValid)
				{
					_RetryCounter = 0;
					monitoredVar.ValueIsInUI = true;
					// With the overview visible, the address is shown and the request ends with
					// the common ending.
					if (ucOverView.Visible)
					{
						ucOverView.lDeviceID_Value.Text = _service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value").ToString();
						Application.DoEvents();
						SetUpdating(false, 1);
						EnableCtls(true, 1);
						Application.DoEvents();
						Enabled = true;
						_dws.MonitorEnabled = false;
						_dws.Vars.Clear();
					}
					// With the settings panel visible, devID_Settings is set and the address goes
					// to both _DeviceID and the numeric control. Both panel checks can run on the
					// same read.
					if (ucSettings.Visible)
					{
						devID_Settings = true;
						_DeviceID = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value").ToString());
						ucSettings.nuUpSetDevID.Value = _DeviceID;
					}
					// _model is rebuilt from varModelTitle on every valid read of the address,
					// whichever panel is showing.
					_model = "Smart1 Modbus " + varModelTitle;
				}
				// deviceID is set once the address has been shown and the overview is visible,
				// including on later updates for the same variable.
				if (monitoredVar.ValueIsInUI && ucOverView.Visible)
				{
					deviceID = true;
				}
				break;
			}
			}
		}
	}
}
