/*
 * Scans a range of Modbus RTU slave addresses on a serial port and lists the devices that answer;
 * it can also write one holding register on a chosen device. The Scan button starts a background
 * task whose DoWork polls each address, Progress moves the bar and Complete restores the UI.
 * Complete can queue another click to loop the scan. The settings fields, port choice and address
 * range are loaded from an ini file on Load and saved on FormClosing. The _unloading and
 * _stoppingScan flags are shared between the UI thread and the task to stop it early and to block
 * clicks while a stop is pending.
 */
using System;
using System.IO.Ports;
using System.Linq;
using System.Windows.Forms;
using Calcara = ZabutLegacy.Calcara;
using CALRAVEL.Modbus.Device;

namespace NetScan
{
    public partial class fC901NetScan : ZabutLegacy.UI.Nivina.Winbase
    {
        /// <summary>
        /// Set once the form starts closing, so the scan loop breaks and Complete no longer touches
        /// controls.
        /// </summary>
        bool _unloading = false;
        const string CAPTION_SCAN = "Scan";
        const string CAPTION_STOPSCAN = "Stop";


        public fC901NetScan()
        {
            InitializeComponent();
        }

        private void fC901NetScan_Load(object sender, EventArgs e)
        {
            // Turned off because the scan task reads the locked settings from outside the UI thread;
            // its writes to the list, log box and progress bar go through BeginInvoke.
            Control.CheckForIllegalCrossThreadCalls = false;

            // The ini file sits in the current directory and is named after the running assembly,
            // for example NetScan.exe.ini.
            this.WBSettingsFile = Environment.CurrentDirectory + @"\" + AppDomain.CurrentDomain.FriendlyName + ".ini";
            this.WBSettingsUseBounds = true;

            string[] ports = SerialPort.GetPortNames();
            foreach (string port in ports)
            {
                if (!cmbPort.Items.Contains(port))
                    cmbPort.Items.Add(port);
            }
            cmbPort.Sorted = true;
            cmbPort.DropDownStyle = ComboBoxStyle.DropDownList;
            // The port is stored by its position in the sorted list, not by name, so a saved 2
            // selects whichever port sorts third today. An index outside the list leaves nothing
            // selected.
            int portIndex = (int)this.WBSettings.GetVal(this.Name, "port", 0);
            if (portIndex >= 0 && portIndex < cmbPort.Items.Count)
                cmbPort.SelectedIndex = portIndex;


            ctltxtFromAddress.OnlyNumbers = true;
            ctltxtToAddress.OnlyNumbers = true;
            ctltxtNetRetry.OnlyNumbers = true;
            ctltxtNetTimeout.OnlyNumbers = true;

            ctltxtFromAddress.Text = (string)this.WBSettings.GetVal(this.Name, "fromAddress", "1");
            ctltxtToAddress.Text = (string)this.WBSettings.GetVal(this.Name, "toAddress", "255");
            ctltxtNetTimeout.Text = (string)this.WBSettings.GetVal(this.Name, "netTimeout", "1000");
            ctltxtNetRetry.Text = (string)this.WBSettings.GetVal(this.Name, "netRetry", "3");

            lvDevices.View = View.Details;
            lvDevices.FullRowSelect = true;
            lvDevices.GridLines = true;
            lvDevices.Columns.Add("Model", 100, HorizontalAlignment.Right);
            // A width of -2 makes WinForms size the column to fit its header.
            lvDevices.Columns.Add("Address", -2, HorizontalAlignment.Right);

            btnScan.Text = CAPTION_SCAN;
        }



        private void fC901NetScan_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Set before cancelling, so a Complete that arrives during shutdown returns at once
            // instead of updating disposed controls.
            _unloading = true;
            if (_embeddedTask != null)
            {
                while (!_embeddedTask.Cancel()) ;
            }

            this.WBSettings.SetVal(this.Name, "port", cmbPort.SelectedIndex);
            this.WBSettings.SetVal(this.Name, "fromAddress", ctltxtFromAddress.Text);
            this.WBSettings.SetVal(this.Name, "toAddress", ctltxtToAddress.Text);
            this.WBSettings.SetVal(this.Name, "netTimeout", ctltxtNetTimeout.Text);
            this.WBSettings.SetVal(this.Name, "netRetry", ctltxtNetRetry.Text);

            this.WBSettings.Save();
        }


        /// <summary>
        /// Prepends the line so the newest entry is on top. Once the box holds 60000 characters or
        /// more, the old text is dropped and the box restarts with just the new line.
        /// </summary>
        private void SetInfoText(string text)
        {
            if (InvokeRequired) { BeginInvoke(new Action<string>(SetInfoText), text); return; }
            string tmp = string.Empty;
            if (txtInfo.Text.Length < 60000)
                tmp = txtInfo.Text;
            txtInfo.Text = text + "\r\n" + tmp;
        }
        /// <summary>
        /// True from a Stop click until Complete runs, and it makes btnScan_Click ignore clicks in
        /// that window.
        /// </summary>
        bool _stoppingScan = false;
        // SCAN
        Calcara.EmbeddedCommandTask _embeddedTask;
        Calcara.TaskCommand _embeddedCmd;
        /// <summary>
        /// The button's caption picks the action: "Scan" starts a new task and "Stop" cancels the
        /// running one. The settings panel is disabled on both paths and is enabled again only in
        /// EmbeddedTaskComplete.
        /// </summary>
        private void btnScan_Click(object sender, EventArgs e)
        {
            if (_unloading || _stoppingScan)
                return;

            pnlSettings.Enabled = false;
            try
            {
                if (btnScan.Text == CAPTION_SCAN)
                {
                    btnScan.Text = CAPTION_STOPSCAN;
                    _stoppingScan = false;
                    _embeddedTask = new Calcara.EmbeddedCommandTask();
                    // Kept so Complete can read the RtnArgs that DoWork filled.
                    _embeddedCmd = _embeddedTask.Command;
                    _embeddedTask.Command.Args.Add(100);
                    _embeddedTask.DoWork += new Calcara.d_TaskDoWork(EmbeddedTaskDoWork);
                    _embeddedTask.Progress += new Calcara.d_TaskProgress(EmbeddedTaskProgress);
                    _embeddedTask.Complete += new Calcara.d_TaskComplete(EmbeddedTaskComplete);
                    _embeddedTask.RunAsync();
                } else
                {
                    // The button stays disabled until Complete re-enables it, so Stop can't be
                    // pressed twice for one task.
                    btnScan.Enabled = false;
                    _stoppingScan = true;
                    _embeddedTask.Cancel();
                    btnScan.Text = CAPTION_SCAN;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + " \r\n" + ex.StackTrace);
            }
        }


        private void EmbeddedTaskProgress(Calcara.TaskProgressEventArgs args)
        {
            // Runs again on the UI thread when raised from the task thread. The bar's range comes
            // from the args each time, so it follows the from and to addresses.
            if (InvokeRequired) { BeginInvoke(new Calcara.d_TaskProgress(EmbeddedTaskProgress), args); return; }
            prgbarEmbeddedTask.Minimum = (int)args.ProgressCountLow;
            prgbarEmbeddedTask.Maximum = (int)args.ProgressCountHigh;
            prgbarEmbeddedTask.Value = (int)args.PercentComplete;

        }

        private void EmbeddedTaskComplete(Calcara.TaskEventArgs args)
        {
            if (_unloading)
                return;
            try
            { // w8 for unexpect continue on dispose ...
                // Control.BeginInvoke may throw once the form is disposed, and the empty catch
                // swallows that.
                if (InvokeRequired) { BeginInvoke(new Calcara.d_TaskComplete(EmbeddedTaskComplete), args); return; }
                string badmsgs = string.Empty;
                foreach (object item in _embeddedCmd.RtnArgs)
                {
                    badmsgs = (string)item;
                    break;
                }

                btnScan.Text = CAPTION_SCAN;
                prgbarEmbeddedTask.Value = prgbarEmbeddedTask.Minimum;

                // The queued click runs after the lines below, so by then the caption is "Scan"
                // and _stoppingScan is false, and it starts a fresh scan instead of returning
                // early. A scan ended by Stop doesn't loop.
                if (chkScanLoop.Checked && !_stoppingScan)
                    btnScan.BeginInvoke(new EventHandler(btnScan_Click));
                btnScan.Enabled = true;
                _stoppingScan = false;
                pnlSettings.Enabled = true;
            }
            catch { }
        }

        /// <summary>
        /// Runs on the task thread. One address that fails is logged and skipped, and success turns
        /// false only when the setup fails, for example no selected port, text that Convert.ToInt16
        /// rejects, or a port that can't be opened.
        /// </summary>
        private void EmbeddedTaskDoWork(Calcara.TaskCommandEventArgs args, ref bool success)
        {
            try
            {
                success = true;
                this.SetInfoText(DateTime.Now.ToString() + " Scanning...");
                // The list is cleared by a queued call on the UI thread, so rows from an earlier
                // scan are removed before the rows this scan queues.
                lvDevices.BeginInvoke(new MethodInvoker(lvDevices.Items.Clear));
                Calcara.TimerTimeout pollwatch = new Calcara.TimerTimeout();

                string portname = cmbPort.Items[cmbPort.SelectedIndex].ToString();
                int fromAddress = Convert.ToInt16(ctltxtFromAddress.Text);
                int toAddress = Convert.ToInt16(ctltxtToAddress.Text);
                int timeoutRetry = Convert.ToInt16(ctltxtNetRetry.Text);
                int timeout = Convert.ToInt16(ctltxtNetTimeout.Text);

                using (SerialPort serialport = new SerialPort(portname))
                {
                    // The scan and the setpoint open the port alike: 4800 baud, 8 data bits, even
                    // parity and two stop bits.
                    serialport.BaudRate = 4800;
                    serialport.DataBits = 8;
                    serialport.Parity = Parity.Even;
                    serialport.StopBits = StopBits.Two;
                    serialport.ReadTimeout = timeout;
                    serialport.Open();

                    ModbusSerialMaster master = ModbusSerialMaster.CreateRtu(serialport);
                    // Each read can be retried this many times, each attempt limited by the
                    // ReadTimeout set above.
                    master.Transport.Retries = timeoutRetry;

                    byte slaveAddress;
                    ushort startAddress = 1;
                    ushort numofPoints = 1;

                    // The range is inclusive: from 1 to 3 polls addresses 1, 2 and 3. If from is
                    // greater than to, nothing is polled.
                    for (int number = fromAddress; number <= toAddress; number++)
                    {
                        // WaitOne(0) only tests the cancel signal without blocking, so a Stop
                        // takes effect before the next address.
                        if (_unloading || args.Command.Cancel.WaitOne(0, false))
                            break;
                        slaveAddress = (byte)number;

                        try
                        {
                            ushort[] response0 = master.ReadHoldingRegisters(slaveAddress, startAddress, numofPoints);
                            ushort[] response = master.ReadHoldingRegisters(slaveAddress, startAddress, numofPoints);

                            // The value read from holding register 1 fills the Model column and
                            // the polled address fills the Address column.
                            ListViewItem newItem = new ListViewItem(response[0].ToString());
                            newItem.SubItems.Add(number.ToString());
                            lvDevices.BeginInvoke(new Func<ListViewItem, ListViewItem>(lvDevices.Items.Add), newItem);
                            Console.WriteLine("OK device: " + number + " " + response[0].ToString());
                        }
                        catch
                        {
                            this.SetInfoText(DateTime.Now.ToString() + string.Format(" Device {0} not found...", slaveAddress));
                        }
                        // Progress is reported after every address, whether or not the device
                        // answered.
                        args.Command.Progress(new Calcara.TaskProgressEventArgs("progress", number, fromAddress, toAddress));
                    }
                }
            }
            catch (Exception ex)
            {
                success = false;
                this.SetInfoText(DateTime.Now.ToString() + " Scan error: " + ex.Message);
                Console.WriteLine(ex.Message);
            }
            // These two lines sit outside the try, so they run after a scan that ended in an error
            // too; Complete reads this first return value.
            args.Command.RtnArgs.Add("End EmbeddedTask DoWork");
            this.SetInfoText(DateTime.Now.ToString() + " End scan");
        }

        /// <summary>
        /// Runs on the UI thread, so the form does not respond while the port is open and the
        /// Modbus calls run. If no row is selected, SelectedItems[0] throws and the catch below
        /// logs the message and shows it.
        /// </summary>
        private void btnSetPoint_Click(object sender, EventArgs e)
        {
            try
            {
                this.SetInfoText(DateTime.Now.ToString() + " Setpoint...");
                ListViewItem selectedItem = lvDevices.SelectedItems[0];

                string portname = cmbPort.Items[cmbPort.SelectedIndex].ToString();
                // The address is read back from the list's second column, which the scan filled
                // with the polled number.
                int deviceAddress = Convert.ToInt16(selectedItem.SubItems[1].Text);
                int timeoutRetry = Convert.ToInt16(ctltxtNetRetry.Text);
                int timeout = Convert.ToInt16(ctltxtNetTimeout.Text);

                using (SerialPort serialport = new SerialPort(portname))
                {
                    serialport.BaudRate = 4800;
                    serialport.DataBits = 8;
                    serialport.Parity = Parity.Even;
                    serialport.StopBits = StopBits.Two;
                    serialport.ReadTimeout = timeout;
                    serialport.Open();

                    ModbusSerialMaster master = ModbusSerialMaster.CreateRtu(serialport);
                    master.Transport.Retries = timeoutRetry;

                    byte slaveAddress;
                    ushort registerAddress = 2;
                    ushort numofPoints = 1;
                    slaveAddress = (byte)deviceAddress;

                    ushort[] response0 = master.ReadHoldingRegisters(slaveAddress, registerAddress, numofPoints);
                    ushort[] response = master.ReadHoldingRegisters(slaveAddress, registerAddress, numofPoints);
                    Console.WriteLine("OK device: " + deviceAddress + " " + response[0].ToString());

                    master.WriteSingleRegister(slaveAddress, registerAddress, (ushort)999);
                }
            }
            catch (Exception ex)
            {
                this.SetInfoText(DateTime.Now.ToString() + " Scan error: " + ex.Message);
                Console.WriteLine(ex.Message);
                MessageBox.Show(ex.Message + " \r\n" + ex.StackTrace);
            }
        }
    }
}
