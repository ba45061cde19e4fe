/*
 * Runs part of a device window: it holds the panels the window shows, exposes configuration values
 * as plain properties, runs a five-minute countdown for the manufacturer session, turns request
 * and write errors into message boxes, and picks which output variables the monitor polls.
 * NewTimer sets the deadline, and AggiornaContatoreMinuti counts down to it and writes the time
 * left to every timed panel. At expiry, ActionNow and LoginOkManufactorer decide whether the
 * session goes back to the login panel, is logged out or gets a fresh period. TimeoutRequest and
 * TimeoutRequestWrite store an error code and call ShowMessageTmr, which turns it into text and
 * may stop real-time polling. The Read_ methods and the error paths share _dws, whose variable set
 * and MonitorEnabled flag decide what is polled.
 */
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    public partial class fLoRaWAN : CALRAVEL.Nodes.Devices.DeviceWindow2 , IDisposable
	{
		
		private bool AdvancedOverview = false;
		private bool AdvancedLoRaTx = false;
				
		/// <summary>
		/// These index the top-level nodes of tvMenu; TAB_REALTIME picks the branch whose fifth
		/// child, Nodes[4], is selected when the manufacturer countdown runs out or ViewManuLogin
		/// runs.
		/// </summary>
		private const int TAB_REALTIME = 3;
		private const int TAB_SETUP    = 4;		
		private const int TAB_SETTINGS = 5;
		
		/// <summary>
		/// AggiornaContatoreMinuti and ViewManuLogin write the lbTimer5Minuti and lbTimer labels on
		/// the manufacturer, calibration, wizard and advanced manufacturer panels, so all of those
		/// panels must exist before either method runs.
		/// </summary>
		public ucManufactorer_LoRa             ucManufacturer_Lora;
		public ucGeneric_Settings_LoRa         ucSettings_Lora;
		public ucGeneric_Overview_LoRa         ucOverView_Lora;
		public uc_RealTime_LoopEn0_LoRa        ucRealTime_Lora_LoopEnabled0;
		public uc_RealTime_LoopEn1_LoRa        ucRealTime_Lora_LoopEnabled1;
		public ucSetupOutput_LoRa              ucOutput_Lora;
		public ucSetupLoop_LoRa                ucLoop_Lora;
		public ucManufLogin_LoRa               ucManufLogOn_Lora;
		public ucCalibration_PT100_LoRa 	   ucCalPT100_Lora;
		public ucCalibration_URT_LoRa          ucCalURT_Lora;
		public ucCalWizard_PT100_LoRa          ucCalWIZ_PT100_Lora;
		public ucCalWizard_Urt_LoRa            ucCalWIZ_Urt_Lora;
		public ucOvervAdvSet_LoRa              ucOvervAdvSet_Lora;
		
		public ucLoRaTx_Adv_LoRa               ucLoRaTx_Adv_Lora;
        public ucLoRaTx_LoRa                   ucLoRaTx_Lora;
        public ucLoRaModule_LoRa               ucLoRaModule_Lora;
		public ucSettingsAdv_LoRa              ucSettingsAdv_Lora;
        public ucManufactorerAdv_LoRa          ucManufactorerAdv_Lora;
        
        
        
        string previousNodeSelect = "";
		/// <summary>
		/// ShowMessageTmr checks this: an error on the network-scan path while in RealTime stops
		/// the polling and re-enables both real-time panels.
		/// </summary>
		protected bool _polling = false;
		protected int _RTFaultTimes = 0;
		public bool loopEnableClick = false;
		
		
		/// <summary>
		/// ShowMessageTmr toggles this on the network-scan path, so only every other error there
		/// raises a box.
		/// </summary>
		public bool bTimeOutErrShown = false;
		/// <summary>
		/// ShowMessageTmr maps this code to message text. TimeoutRequest copies it from the failing
		/// variable, and TimeoutRequestWrite sets it to SOM_ERROR_MISSED_CHECKSUM_DATAGRAM.
		/// </summary>
		private CALRAVEL.Exceptions.CALRAVEL_ERR CalraVelProtocolMessError = 0;
		
		/// <summary>
		/// Picks the branch of ShowMessageTmr. Only the true branch disables the window, reads the
		/// stored error code, alternates showing the box and stops real-time polling.
		/// </summary>
		private bool _fromNetScan = false;
		/// <summary>
		/// TimeoutRequest and TimeoutRequestWrite set this back to zero whenever they report a
		/// failure.
		/// </summary>
		private int _RetryCounter = 0;
        private short _netScanRetry = 0;

		private bool VAR_LOOP1_TYPE   = false;
		private bool VAR_LOOP2_TYPE   = false;
		
		private bool VAR_LOOP1_LOW    = false;
		private bool VAR_LOOP2_LOW    = false;
				
		private bool VAR_LOOP1_HIGH   = false;
		private bool VAR_LOOP2_HIGH   = false;
		
		private bool VAR_LOOP1_BREAK  = false;
		private bool VAR_LOOP2_BREAK  = false;
				
		private bool DO1_T   = false;
		private bool DO1_THR = false;
		private bool DO1_HYS = false;
		
		private bool DO2_T   = false;
		private bool DO2_THR = false;
		private bool DO2_HYS = false;

		private bool FirmRev = false;
		private bool HardwareModel = false;
		private bool HadWareRev = false;
		private bool SerialN = false;

		private bool deviceID          = false;
		private bool uiID              = false;
		private bool devID_Settings    = false;
		
		private bool baudR       = false;
		private bool dataBits    = false;
		private bool parity      = false;
		private bool stopBit     = false;
		private bool termResistor = false;

        private bool DatiSetupLoaded = false;
        private bool DatiSettingsLoaded = false;
        private bool DatiLoRaTx        = false;
        private bool DatiLoRaModule = false;

        public bool chbTerminalResistorChecked = false;
        public bool TimeOutError = false;

        private string varModelTitle;
        private fLoRaWAN.MenuSelection selTV_Menu;
        private bool Lora_Digit_I_O_AfterW;
        private bool Lora_SamplTrans_AfterW;

        //
        // **************** SENSOR TYPE
        //
		public string SensorType {
			// This and the other value properties in this class pass straight through to their
			// backing fields, with no range check, conversion or change notice. A value read back
			// is exactly what was last stored.
			get {
				return _SensorType;
			} 
			set {
				_SensorType = value;
			}		
		}
		public string LoopEnabled {
			get {
				return _LoopEnabled;
			}
			set {
				_LoopEnabled = value;
			}
		}
        //
        //LOOP 1 TYPE
        //
		public string LOOP1_TYPE_Value {
			get {
				return _LOOP1_TYPE_Value;
			} 
			set {
				_LOOP1_TYPE_Value = value;
			}		
		}
        //
        // LOOP 2 TYPE
        //
		public string LOOP2_TYPE_Value {
			get {
				return _LOOP2_TYPE_Value;
			}
			set {
				_LOOP2_TYPE_Value = value;
			}
		}
        //
        // LOOP 1 LOW
        //
		public decimal LOOP1_LOW_Value {
			get {
				return _LOOP1_LOW_Value;
			} 
			set {
				_LOOP1_LOW_Value = value;
			}		
		}
        //
        // LOOP 2 LOW
        //
		public decimal LOOP2_LOW_Value {
			get {
				return _LOOP2_LOW_Value;
			}
			set {
				_LOOP2_LOW_Value = value;
			}
		}
        //
        // LOOP 1 HIGH
        //
		public decimal LOOP1_HIGH_Value {
			get {
				return _LOOP1_HIGH_Value;
			} 
			set {
				_LOOP1_HIGH_Value = value;
			}		
		}
        //
        // LOOP 2 HIGH
        //
		public decimal LOOP2_HIGH_Value {
			get {
				return _LOOP2_HIGH_Value;
			}
			set {
				_LOOP2_HIGH_Value = value;
			}
		}
        //
        // LOOP 1 BREAK
        //
		public string LOOP1_BREAK_Value {
			get {
				return _LOOP1_BREAK_Value;
			} 
			set {
				_LOOP1_BREAK_Value = value;
			}		
		}
        //
        // LOOP 2 BREAK
        //
		public string LOOP2_BREAK_Value {
			get {
				return _LOOP2_BREAK_Value;
			}
			set {
				_LOOP2_BREAK_Value = value;
			}
		}
        //
        // DO 1 TYPE
        //
		public string DO1_TYPE_Value {
			get {
				return _DO1_TYPE_Value;
			} 
			set {
				_DO1_TYPE_Value = value;
			}		
		}

		public decimal DO1_THRESHOLD_Value {
			get {
				return _DO1_THRESHOLD_Value;
			} 
			set {
				_DO1_THRESHOLD_Value = value;
			}		
		}

		public decimal DO1_HYSTERESIS_Value {
			get {
				return _DO1_HYSTERESIS_Value;
			} 
			set {
				_DO1_HYSTERESIS_Value = value;
			}		
		}
        //
        // DO 2 TYPE
        //
		public string DO2_TYPE_Value {
			get {
				return _DO2_TYPE_Value;
			}
			set {
				_DO2_TYPE_Value = value;
			}
		}

		public decimal DO2_THRESHOLD_Value {
			get {
				return _DO2_THRESHOLD_Value;
			}
			set {
				_DO2_THRESHOLD_Value = value;
			}
		}

		public decimal DO2_HYSTERESIS_Value {
			get {
				return _DO2_HYSTERESIS_Value;
			}
			set {
				_DO2_HYSTERESIS_Value = value;
			}
		}
        //
        //DEVICE ID
        //
        public int DeviceID
        {
            get {
                return _DeviceID;
            }
            set {
                _DeviceID   = value;
            }
        }
        public string BaudRate
        {
            get {
                return _BaudRate;
            }
            set {
                _BaudRate   = value;
            }
        }
        public int DataBits
        {
            get {
                return _DataBits;
            }
            set {
                _DataBits   = value;
            }
        }
        public string Parity
        {
            get {
                return _Parity;
            }
            set {
                _Parity   = value;
            }
        }
        public string StopBit
        {
            get {
                return _StopBit;
            }
            set {
                _StopBit   = value;
            }
        }
        public int TerminalResistor
        {
            get {
                return _TerminalResistor;
            }
            set {
                _TerminalResistor   = value;
            }
        }
        
        public string SensorSN
        {
			get {
				return _SensorSN;
			}
			set {
				_SensorSN = value;
			}
		}

        public int PASSWORD_SET_Value
        {
            get {
                return _PASSWORD_SET_Value;
            }
            set {
                _PASSWORD_SET_Value = value;
            }
        }
        
        /// <summary>
        /// Sets finoa_piuCinqueMinuti, the deadline that AggiornaContatoreMinuti counts down to,
        /// five minutes ahead at whole-second precision. Hour, minute and second come from the
        /// current clock and the fraction is dropped, so at 10:00:30.7 the deadline becomes
        /// 10:05:30. The year comes from the clock, while month and day come from d2, a copy of now
        /// that is passed through a culture-dependent string and moved five minutes ahead.
        /// </summary>
        private void NewTimer() {
            newDate             = DateTime.Now.ToString();
            var d2              = Convert.ToDateTime(newDate);
            d2                  = d2.AddMinutes(5);
            //-------------------------
            finoa_piuCinqueMinuti = new DateTime(DateTime.Now.Year, d2.Month, d2.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second).AddMinutes(5);
            var d3              = DateTime.Now;
            var ts              = finoa_piuCinqueMinuti.Subtract(d3);
        }
        private DateTime _startDateWriting;
		public DateTime StartDateWriting
		{
			get {
				return _startDateWriting;
			}
			set {
				_startDateWriting = value;
			}
		}
		private string newDate;
		private DateTime finoa_piuCinqueMinuti;
		/// <summary>
		/// Seconds of write time that AggiornaContatoreMinuti takes off the countdown; it starts at
		/// 0.
		/// </summary>
		private long AddSecWriting = 0;
		/// <summary>
		/// When true, the expiry path of AggiornaContatoreMinuti also moves the menu selection to
		/// the real-time branch.
		/// </summary>
		private bool loginAdmin = false;
		
		public bool bool_chbLoopEnabled                               = false;

		/// <summary>
		/// True while the manufacturer session is logged in. It is cleared on expiry at the login
		/// screen, by TimeManufactorerCalElapsed and by ViewManuLogin.
		/// </summary>
		private bool LoginOkManufactorer;
		private string PWD_Manufactorer_Digit;
		/// <summary>
		/// Current operation of the window; the countdown expiry path and ShowMessageTmr both
		/// branch on it.
		/// </summary>
		public fLoRaWAN.Action ActionNow;
		public string previousSensorType;
		public string previousSensorSN;

		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Countdown timer for the manufacturer session. AggiornaContatoreMinuti stops it once the
		/// time is used up and restarts it there only on the calibration or not-logged-in path.
		/// </summary>
		private System.Windows.Forms.Timer timerUrtBB;
		
		/// <summary>
		/// Recomputes the time left until finoa_piuCinqueMinuti and writes it to the countdown
		/// label of every timed panel, red in the last minute and lime or green otherwise. On
		/// expiry it stops timerUrtBB and decides whether to return to login, log out or start a
		/// fresh five-minute period.
		/// </summary>
		public void AggiornaContatoreMinuti()
		{
			
			var d3 = DateTime.Now;
			var ts = finoa_piuCinqueMinuti.Subtract(d3);
			
			//se sono in scrittura aggiungi come fattore che influenza il tempo di attesa 
			// il tempo richiesto dalla scrittura moltiplicato per il numero di letture
			ts = ts - TimeSpan.FromSeconds(AddSecWriting);
			long xts = ts.Seconds;
			// The writing delay in AddSecWriting is subtracted from the remaining time only once, on this
			// call, and then cleared, so a write shortens just one tick. For example, with 4 min 7
			// s left and AddSecWriting = 3, xts is 4 and the label reads "04:04".
			if( AddSecWriting > 0)
				AddSecWriting = 0;
			
			// ts.Minutes and ts.Seconds are components of the span, not totals, and both carry its
			// sign. Minutes always get a leading "0" and seconds are padded only when their text
			// is one character long, so 5 min gives "05:00", while a negative second count such as
			// "-3" stays unpadded.
			long minuti 	= ts.Minutes;
			string xSecondi = ( xts.ToString().Length == 1 ? "0" + xts.ToString() : xts.ToString() ) ;
			string textHour	= "0" + minuti.ToString() + ":" + xSecondi;
			
			// The same text goes to the manufacturer, PT100 and URT calibration, both wizard and
			// advanced manufacturer panels.
			ucManufacturer_Lora.lbTimer5Minuti.Text          = textHour;
			ucCalPT100_Lora.lbTimer5Minuti.Text              = textHour;
			ucCalURT_Lora.lbTimer5Minuti.Text               = textHour;
			
			ucCalPT100_Lora.lbTimer5Minuti.Text          = textHour;
			ucCalWIZ_PT100_Lora.lbTimer5Minuti.Text     = textHour;
			ucCalWIZ_Urt_Lora.lbTimer5Minuti.Text      = textHour;
			
			ucManufactorerAdv_Lora.lbTimer5Minuti.Text      = textHour;
            // With the Minutes component at 0 (under a full minute left), every countdown label
            // and lbTimer turns red. Update and Refresh repaint each lbTimer at once rather than
            // waiting for a later paint message.
            if(minuti == 0) {
                ucManufacturer_Lora.lbTimer5Minuti.ForeColor        = Color.Red;
                ucCalPT100_Lora.lbTimer5Minuti.ForeColor    = Color.Red;
                ucCalURT_Lora.lbTimer5Minuti.ForeColor     = Color.Red;
                
                ucCalPT100_Lora.lbTimer5Minuti.ForeColor    = Color.Red;
                ucCalWIZ_PT100_Lora.lbTimer5Minuti.ForeColor    = Color.Red;
                ucCalWIZ_Urt_Lora.lbTimer5Minuti.ForeColor    = Color.Red;
                
                ucManufactorerAdv_Lora.lbTimer5Minuti.ForeColor    = Color.Red;

                ucManufacturer_Lora.lbTimer.ForeColor               = Color.Red;
				ucManufacturer_Lora.lbTimer.Update();
				ucManufacturer_Lora.lbTimer.Refresh();
				
				ucCalPT100_Lora.lbTimer.ForeColor  = Color.Red;
				ucCalPT100_Lora.lbTimer.Update();
				ucCalPT100_Lora.lbTimer.Refresh();
				
				ucCalURT_Lora.lbTimer.ForeColor   = Color.Red;
				ucCalURT_Lora.lbTimer.Update();
				ucCalURT_Lora.lbTimer.Refresh();
				
				ucCalWIZ_PT100_Lora.lbTimer.ForeColor           = Color.Red;
				ucCalWIZ_PT100_Lora.lbTimer.Update();
				ucCalWIZ_PT100_Lora.lbTimer.Refresh();
				
				ucCalWIZ_Urt_Lora.lbTimer.ForeColor         = Color.Red;
				ucCalWIZ_Urt_Lora.lbTimer.Update();
				ucCalWIZ_Urt_Lora.lbTimer.Refresh();
				
				ucManufactorerAdv_Lora.lbTimer.ForeColor         = Color.Red;
				ucManufactorerAdv_Lora.lbTimer.Update();
				ucManufactorerAdv_Lora.lbTimer.Refresh();
			}
            else
            {
				ucManufacturer_Lora.lbTimer5Minuti.ForeColor        = Color.Lime;
                ucCalPT100_Lora.lbTimer5Minuti.ForeColor    = Color.Lime;
                ucCalURT_Lora.lbTimer5Minuti.ForeColor     = Color.Lime;
                
                ucCalPT100_Lora.lbTimer5Minuti.ForeColor    = Color.Lime;
                ucCalWIZ_PT100_Lora.lbTimer5Minuti.ForeColor    = Color.Lime;
                ucCalWIZ_Urt_Lora.lbTimer5Minuti.ForeColor    = Color.Lime;
                
                ucManufactorerAdv_Lora.lbTimer5Minuti.ForeColor    = Color.Lime;

                ucManufacturer_Lora.lbTimer.ForeColor               = Color.Green;
				ucManufacturer_Lora.lbTimer.Update();
				ucManufacturer_Lora.lbTimer.Refresh();
				
				ucCalPT100_Lora.lbTimer.ForeColor  = Color.Green;
				ucCalPT100_Lora.lbTimer.Update();
				ucCalPT100_Lora.lbTimer.Refresh();
				
				ucCalURT_Lora.lbTimer.ForeColor   = Color.Green;
				ucCalURT_Lora.lbTimer.Update();
				ucCalURT_Lora.lbTimer.Refresh();
				
				ucCalWIZ_PT100_Lora.lbTimer.ForeColor           = Color.Green;
				ucCalWIZ_PT100_Lora.lbTimer.Update();
				ucCalWIZ_PT100_Lora.lbTimer.Refresh();
				
				ucCalWIZ_Urt_Lora.lbTimer.ForeColor         = Color.Green;
				ucCalWIZ_Urt_Lora.lbTimer.Update();
				ucCalWIZ_Urt_Lora.lbTimer.Refresh();
				
				ucManufactorerAdv_Lora.lbTimer.ForeColor         = Color.Green;
				ucManufactorerAdv_Lora.lbTimer.Update();
				ucManufactorerAdv_Lora.lbTimer.Refresh();
            }
            // Expiry test: both components are zero, as with 0.4 s left, or either is negative,
            // which holds once the deadline has passed because the components share the span's
            // sign.
            if (( (xts == 0 && minuti == 0) || (xts < 0 || minuti < 0) ))
            {
                //Spengo il timer
                timerUrtBB.Stop();
                timerUrtBB.Enabled = false;

                ucManufacturer_Lora.lbTimer5Minuti.Text             = "00:00";
				ucManufacturer_Lora.lbTimer5Minuti.Update();
				ucManufacturer_Lora.lbTimer5Minuti.Refresh();
				
				ucCalPT100_Lora.lbTimer5Minuti.Text         = "00:00";
				ucCalPT100_Lora.lbTimer5Minuti.Update();
				ucCalPT100_Lora.lbTimer5Minuti.Refresh();
				
				ucCalURT_Lora.lbTimer5Minuti.Text          = "00:00";
				ucCalURT_Lora.lbTimer5Minuti.Update();
				ucCalURT_Lora.lbTimer5Minuti.Refresh();
				
				ucCalPT100_Lora.lbTimer5Minuti.Text         = "00:00";
				ucCalPT100_Lora.lbTimer5Minuti.Update();
				ucCalPT100_Lora.lbTimer5Minuti.Refresh();
				
				ucCalWIZ_PT100_Lora.lbTimer5Minuti.Text              = "00:00";
				ucCalWIZ_PT100_Lora.lbTimer5Minuti.Update();
				ucCalWIZ_PT100_Lora.lbTimer5Minuti.Refresh();
				
				ucCalWIZ_Urt_Lora.lbTimer5Minuti.Text             = "00:00";
				ucCalWIZ_Urt_Lora.lbTimer5Minuti.Update();
				ucCalWIZ_Urt_Lora.lbTimer5Minuti.Refresh();

                ucManufactorerAdv_Lora.lbTimer5Minuti.Text             = "00:00";
                ucManufactorerAdv_Lora.lbTimer5Minuti.Update();
                ucManufactorerAdv_Lora.lbTimer5Minuti.Refresh();

                if (loginAdmin)
                {
					// Selects the fifth child of the real-time branch; indexing throws if that
					// branch has fewer than five children.
					tvMenu.Nodes[TAB_REALTIME].Nodes[4].Expand();
					tvMenu.SelectedNode = tvMenu.Nodes[TAB_REALTIME].Nodes[4];
					
					tvMenu.Update();
					tvMenu.Refresh();
                }
                //Sono nel manufacturer e ho scaduto il tempo di inserimento della password sul manufacturer
                if (ActionNow == Action.ManufLogin)
                {
                    // Sleep blocks the UI thread for 4 s before the login panel is shown. The
                    // DoEvents calls between steps let pending paint and input messages run, so
                    // each change shows before the next.
                    System.Threading.Thread.Sleep(4000);
                    Application.DoEvents();
                    LoginOkManufactorer = false;
                    Application.DoEvents();
                    SetUcVisible(ucManufLogOn_Lora.Name);
                    Application.DoEvents();
                    ResettaCampi(ucManufacturer_Lora.Name);
                    Application.DoEvents();
                    // Tabs[8] is made visible and enabled as the login screen, so Tabs must hold
                    // at least nine entries.
                    selectedTab = 8;
                    Tabs[selectedTab].Visible = true;
                    Tabs[selectedTab].Enabled = true;
                    try
                    {
                        Application.DoEvents();
                        // A Tab key is queued and focus is moved to the password box. Any
                        // exception from these calls is ignored, so the expiry handling still
                        // completes.
                        SendKeys.Send("{TAB}");
                        Application.DoEvents();
                        ucManufLogOn_Lora.txtPwdURTBB.Focus();
                    }
                    catch { }
                }
                else
                {
                    // Outside login, a logged-in session that is not in a calibration or wizard
                    // action is simply logged out. Calibration actions, or no login at all, take
                    // the else branch, which resets the fields, runs ManagePasswordManufacturer
                    // and starts a new five-minute period instead of logging out.
                    if (LoginOkManufactorer && ActionNow != Action.CalWizard && ActionNow != Action.Calibration && ActionNow != Action.SetCalParams && ActionNow != Action.SetCalUrt_Full && ActionNow != Action.SetCalUrt_T && ActionNow != Action.SetCalUrt_UR)
                    {
                        TimeManufactorerCalElapsed();    
                    }
                    else
                    {
						ResettaCampi(ucManufacturer_Lora.Name);
						ManagePasswordManufacturer();
                        NewTimer();
                        timerUrtBB.Enabled = true;
                        timerUrtBB.Start();

                        // Calibration panels are re-enabled only when they are currently visible.
                        if (ucCalURT_Lora.Visible)
                        {
                            ucCalURT_Lora.Enabled = true;
                        }
                        
                        if (ucCalPT100_Lora.Visible)
                        {
                            ucCalPT100_Lora.Enabled = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Forces the manufacturer login screen at once. It stops the countdown, zeroes every
        /// countdown label, selects the real-time menu child, drops the manufacturer login and
        /// shows the login panel and Tabs[8]. Unlike the expiry path, it does this whatever
        /// ActionNow and loginAdmin are, and it pauses 1.5 s instead of 4 s.
        /// </summary>
        private void ViewManuLogin()
        {
            Application.DoEvents();
            //Spengo il timer
            timerUrtBB.Stop();
            timerUrtBB.Enabled = false;

            ucManufacturer_Lora.lbTimer5Minuti.Text             = "00:00";
            ucManufacturer_Lora.lbTimer5Minuti.Update();
            ucManufacturer_Lora.lbTimer5Minuti.Refresh();

            ucCalPT100_Lora.lbTimer5Minuti.Text         = "00:00";
            ucCalPT100_Lora.lbTimer5Minuti.Update();
            ucCalPT100_Lora.lbTimer5Minuti.Refresh();

            ucCalURT_Lora.lbTimer5Minuti.Text          = "00:00";
            ucCalURT_Lora.lbTimer5Minuti.Update();
            ucCalURT_Lora.lbTimer5Minuti.Refresh();

            ucCalPT100_Lora.lbTimer5Minuti.Text         = "00:00";
            ucCalPT100_Lora.lbTimer5Minuti.Update();
            ucCalPT100_Lora.lbTimer5Minuti.Refresh();

            ucCalWIZ_PT100_Lora.lbTimer5Minuti.Text              = "00:00";
            ucCalWIZ_PT100_Lora.lbTimer5Minuti.Update();
            ucCalWIZ_PT100_Lora.lbTimer5Minuti.Refresh();

            ucCalWIZ_Urt_Lora.lbTimer5Minuti.Text             = "00:00";
            ucCalWIZ_Urt_Lora.lbTimer5Minuti.Update();
            ucCalWIZ_Urt_Lora.lbTimer5Minuti.Refresh();

            ucManufactorerAdv_Lora.lbTimer5Minuti.Text             = "00:00";
            ucManufactorerAdv_Lora.lbTimer5Minuti.Update();
            ucManufactorerAdv_Lora.lbTimer5Minuti.Refresh();

            Application.DoEvents();

            tvMenu.Nodes[TAB_REALTIME].Nodes[4].Expand();
            tvMenu.SelectedNode = tvMenu.Nodes[TAB_REALTIME].Nodes[4];

            tvMenu.Update();
            tvMenu.Refresh();

            LoginOkManufactorer = false;
            SetUcVisible(ucManufLogOn_Lora.Name);
            Application.DoEvents();
            Thread.Sleep(1500);
            Application.DoEvents();
            ResettaCampi(ucManufacturer_Lora.Name);
            selectedTab = 8;
            Tabs[selectedTab].Visible = true;
            Tabs[selectedTab].Enabled = true;
        }
        #region FUNZIONI GENERALI
        /// <summary>
        /// Shows the error box for a failed request. When not started from a network scan, it
        /// always reports "Timeout Error". Otherwise the text comes from CalraVelProtocolMessError,
        /// and any code not listed is shown as "Unexpected Error".
        /// </summary>
        protected override void ShowMessageTmr()
		{
			try
			{
			if(!_fromNetScan)
			{
				tmrText = "Timeout Error";
				
				base.ShowMessageTmr();
                if (ActionNow == Action.ManufLogin)
                {
                    ucManufLogOn_Lora.Enabled = true;
                }
            }
			else
			{
				// The window is disabled and marked as updating while the box is prepared, then
				// re-enabled at the end of this branch.
				Enabled = false;
				SetUpdating(true);
				
				tmrTitle = "CALRAVEL Driver for Smart1 Modbus " + 
						   (varModelTitle == null ? "" : varModelTitle);				
				
                switch(CalraVelProtocolMessError)
                {
                    case CALRAVEL.Exceptions.CALRAVEL_ERR.SOM_ERROR_MISSED_CHECKSUM_DATAGRAM: 
                        tmrText = "Timeout Error"; 
                        break;
                    case CALRAVEL.Exceptions.CALRAVEL_ERR.TKE_CONNECTION_ERROR: 
                        tmrText = "Network Error"; 
                        break;
                    case CALRAVEL.Exceptions.CALRAVEL_ERR.TKE_DEVICE_DISCONNECTED: 
                        tmrText = "Device Disconnected"; 
                        break;
                    case CALRAVEL.Exceptions.CALRAVEL_ERR.TKE_DEVICE_NOT_READY:
                        tmrText = "Device Not Ready"; 
                        break;
                    case CALRAVEL.Exceptions.CALRAVEL_ERR.TKE_HYBRID_CONNECTION_ERROR:
                        tmrText = "Connection Error"; 
                        break;
                    case CALRAVEL.Exceptions.CALRAVEL_ERR.TKE_INTERNAL_ERROR:
                        tmrText = "Internal Error"; 
                        break;
                    case CALRAVEL.Exceptions.CALRAVEL_ERR.TKE_UNSUPPORTED_DEVICE:
                        tmrText = "Unsupported Device"; 
                        break;
			        default:
						tmrText = "Unexpected Error";
                        break;
                }
				tmrButtons	= MessageBoxButtons.OK;
				tmrIcon		= MessageBoxIcon.Warning;
		
			    // The first error shows the box and sets the flag; the next one only clears it.
			    // With three errors in a row, the first and third are shown and the second is not.
			    // SetUpdating(false) runs on both paths.
			    if(!bTimeOutErrShown) 
			    {
				    base.ShowMessageTmr();
				    bTimeOutErrShown = true;
				    SetUpdating(false);
				    
			    }
			    else 
			    {
				    bTimeOutErrShown = false; 
				    SetUpdating(false);
			    }
						
				
                if (ActionNow == Action.ManufLogin)
                {
                    ucManufLogOn_Lora.Enabled = true;
                }
                // An error while real-time polling is active stops the polling and re-enables both
                // real-time panels.
                if((ActionNow == Action.RealTime) && _polling)
				{
					bStopPollingClick(); 
					ucRealTime_Lora_LoopEnabled0.Enabled = true;
					ucRealTime_Lora_LoopEnabled1.Enabled = true;
				}
				
				Enabled = true;
			}
			}
			catch
			{
				// If anything above throws, the updating state is cleared and the window is
				// re-enabled, so it is not left disabled.
				SetUpdating(false);
				Enabled = true;
			}
		}
        /// <summary>
        /// Returns true when the monitored variable carries an error code other than SOM_SUCCESS.
        /// Monitoring is switched off, the retry counter is zeroed, the code is stored for
        /// ShowMessageTmr and the message is shown. A null Error counts as success and returns
        /// false. Any exception, including one from a null vTemp, is swallowed and returns true, so
        /// callers treat it as a failure.
        /// </summary>
        private bool TimeoutRequest(CALRAVEL.Nodes.Devices.MonitoredVar vTemp)
        {
			try
			{
            if(vTemp.Error != null && vTemp.Error.ErrCode != CALRAVEL.Exceptions.CALRAVEL_ERR.SOM_SUCCESS)
            {
                _RetryCounter = 0;
				_dws.MonitorEnabled = false;
				
                CalraVelProtocolMessError = vTemp.Error.ErrCode;
				ShowMessageTmr();
                return true;
				
            }
            else
                return false;
			}catch{ return true;}
		}
		
		/// <summary>
		/// Only a non-null result whose Error is set counts as a failed write; a null result or
		/// null Error returns false. On failure it ends the writing state, stops monitoring,
		/// empties the variable set and stores SOM_ERROR_MISSED_CHECKSUM_DATAGRAM, which
		/// ShowMessageTmr shows as "Timeout Error" on either branch. An exception inside also
		/// returns true.
		/// </summary>
		private bool TimeoutRequestWrite(ZabutLegacy.Calcara.TaskAsyncResult tarError)
        {
			try
			{
            if(tarError != null )
			{
				if(tarError.Error != null )
				{
					tarError = null;
					_RetryCounter = 0;
					SetWriting( false );
					_dws.MonitorEnabled = false;
					
					// After this Clear, variables must be added again before monitoring is
					// switched back on.
					_dws.Vars.Clear();
					//
					// Timeout Error on Writing
					//
					CalraVelProtocolMessError = CALRAVEL.Exceptions.CALRAVEL_ERR.SOM_ERROR_MISSED_CHECKSUM_DATAGRAM;
					ShowMessageTmr();
					return true;
				}
				else
					return false;
			}
            else
                return false;
			}catch{ return true;}
		}

        /// <summary>
        /// Ends the manufacturer session without showing the login panel or restarting the
        /// countdown. The expiry path calls it for a logged-in session that is not in a calibration
        /// action.
        /// </summary>
        private void TimeManufactorerCalElapsed()
        {
            LoginOkManufactorer = false;
            ResettaCampi(ucManufacturer_Lora.Name);
        }
		#endregion
        //
        // **************** PT100_OUT
        //
        public float PT100_GAIN_Value
        {
            get {
                return _PT100_GAIN_Value;
            }
            set {
                _PT100_GAIN_Value   = value;
            }
        }
        /// <summary>
        /// This field is public and starts at 0; the property below only wraps it, so a write
        /// through either name changes the same value.
        /// </summary>
        public float _PT100_OFFSET_Value                       = 0;
        public float PT100_OFFSET_Value
        {
            get {
                return _PT100_OFFSET_Value;
            }
            set {
                _PT100_OFFSET_Value   = value;
            }
        }
        private bool PT100_GAIN                = false; 
		private bool PT100_OFFSET              = false;
        /// <summary>
        /// Switches the monitor to the PT100 output alone. Both branches stop monitoring and empty
        /// the variable set. The reading branch then adds VAR_PT100_OUT_RTD for the current
        /// _address and _service, records the start time in _initTime and turns monitoring back on,
        /// so the set changes only while monitoring is off.
        /// </summary>
        public void Read_PT100_OUT(bool stopReading = false)
        {
            if (stopReading)
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();
            }
            else
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();

                if (!_dws.Vars.ContainsKey("VAR_PT100_OUT_RTD"))
                {
                    _dws.Vars.Add("VAR_PT100_OUT_RTD", new CALRAVEL.Nodes.Devices.MonitoredVar("VAR_PT100_OUT_RTD", _address, _service));
                }

                _initTime = DateTime.Now;
                _dws.MonitorEnabled = true;
            }
        }

        public float URT_UR_GAIN_Value
        {
            get {
                return _URT_UR_GAIN_Value;
            }
            set {
                _URT_UR_GAIN_Value   = value;
            }
        }
        /// <summary>
        /// This field is public and starts at 0; writing it or URT_UR_OFFSET_Value changes the same
        /// value.
        /// </summary>
        public float _URT_UR_OFFSET_Value                     = 0;
        public float URT_UR_OFFSET_Value
        {
            get {
                return _URT_UR_OFFSET_Value;
            }
            set {
                _URT_UR_OFFSET_Value   = value;
            }
        }
        //
        // **************** URT_T
        //
        public float URT_T_GAIN_Value
        {
            get {
                return _URT_T_GAIN_Value;
            }
            set {
                _URT_T_GAIN_Value   = value;
            }
        }
        /// <summary>
        /// This field is public and starts at 0; writing it or URT_T_OFFSET_Value changes the same
        /// value.
        /// </summary>
        public float _URT_T_OFFSET_Value                       = 0;
        public float URT_T_OFFSET_Value
        {
            get {
                return _URT_T_OFFSET_Value;
            }
            set {
                _URT_T_OFFSET_Value   = value;
            }
        }
		private bool UR_GAIN                   = false; 
		private bool UR_OFFSET                 = false;
		
		private bool T_GAIN                   = false; 
		private bool T_OFFSET                 = false;

        /// <summary>
        /// Follows the same pattern as Read_PT100_OUT for VAR_UR_OUT_URT. Whatever was monitored
        /// before is dropped, so this variable is the only one polled afterwards.
        /// </summary>
        public void Read_UR_OUT(bool stopReading = false)
        {
            if (stopReading)
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();
            }
            else
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();

                if (!_dws.Vars.ContainsKey("VAR_UR_OUT_URT"))
                    _dws.Vars.Add("VAR_UR_OUT_URT", new CALRAVEL.Nodes.Devices.MonitoredVar("VAR_UR_OUT_URT", _address, _service));

                _initTime = DateTime.Now;
                _dws.MonitorEnabled = true;
            }
        }

        /// <summary>
        /// Unlike Read_UR_OUT, the reading branch neither stops monitoring nor clears the set, so
        /// VAR_T_OUT_URT joins whatever is already monitored; after Read_UR_OUT, both URT outputs
        /// are polled. The ContainsKey check stops a repeated call from adding the key twice, and
        /// the stop branch still clears everything.
        /// </summary>
        public void Read_T_OUT(bool stopReading = false)
        {
            if (stopReading)
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();
            }
            else
            {
                if (!_dws.Vars.ContainsKey("VAR_T_OUT_URT"))
                    _dws.Vars.Add("VAR_T_OUT_URT", new CALRAVEL.Nodes.Devices.MonitoredVar("VAR_T_OUT_URT", _address, _service));

                _initTime = DateTime.Now;
                _dws.MonitorEnabled = true;
            }
        }
    }
}
