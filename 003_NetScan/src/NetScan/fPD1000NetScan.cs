/*
 * Scans a range of Modbus RTU slave addresses on a chosen serial port and lists each device that
 * answers a holding-register read, showing its first register as the model. The scan button starts
 * an embedded command task. Its DoWork handler opens the port and polls each address, its Progress
 * handler moves the bar, and its Complete handler restores the controls and, in loop mode, queues
 * another click. The flags _unloading and _stoppingScan are shared by these handlers so that a
 * stopped or closing form does not start a new scan. Port, address range, timeout and retry count
 * are read from the settings file on load and written back on close.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.IO.Ports;

namespace NetScan
{
    public partial class fPD1000NetScan : ZabutLegacy.UI.Nivina.Winbase
    {
        #region "Scan components"

        /// <summary>
        /// Set once, on closing; the handlers check it so no new scan starts and a running poll
        /// loop stops at its next address.
        /// </summary>
        bool _unloading = false;
        const string CAPTION_SCAN = "Scan";
        const string CAPTION_STOPSCAN = "Stop";
        /// <summary>
        /// True from a stop click until the task completes; it blocks further clicks and keeps loop
        /// mode from queueing a new scan.
        /// </summary>
        bool _stoppingScan = false;

        ZabutLegacy.Calcara.EmbeddedCommandTask _embeddedTask = null;
        /// <summary>
        /// Kept alongside the task so the Complete handler can read the command's return arguments.
        /// </summary>
        ZabutLegacy.Calcara.TaskCommand _embeddedCmd = null;

        #endregion

        public fPD1000NetScan()
        {
            InitializeComponent();
        }

        private void fPD1000NetScan_Load(object sender, EventArgs e)
        {
            // Turns off the Windows Forms check that throws when a control is used from a thread
            // other than the one that created it, so the task handlers can set controls directly.
            Control.CheckForIllegalCrossThreadCalls = false;

            // Window bounds settings, forms need this settings
            WBSettingsFile = System.Environment.CurrentDirectory + "\\" + AppDomain.CurrentDomain.FriendlyName + ".ini";
            WBSettingsUseBounds = true;
            foreach (String foundPort in SerialPort.GetPortNames())
            {
                // Skips names reported more than once, so each port appears once in the list.
                if (!cmbPort.Items.Contains(foundPort))
                {
                    cmbPort.Items.Add(foundPort);
                }
            }
            cmbPort.Sorted = true;
            cmbPort.DropDownStyle = ComboBoxStyle.DropDownList;
            // Sorting is switched on before the stored index is applied, so the index refers to
            // the sorted list. An index past the ports found leaves nothing selected. The index is
            // saved again on close.
            int portIndex = (int)WBSettings.GetVal(Name, "port", 0);
            if (portIndex < cmbPort.Items.Count)
                cmbPort.SelectedIndex = portIndex;
            // Default values of controls
            ctltxtFromAddress.OnlyNumbers = true;
            ctltxtToAddress.OnlyNumbers = true;
            ctltxtNetRetry.OnlyNumbers = true;
            ctltxtNetTimeout.OnlyNumbers = true;
            // Stored values come back as strings; the second argument is the default when nothing
            // is saved, such as addresses 1 to 255, a 1000 ms timeout and 3 retries.
            ctltxtFromAddress.Text = (string)WBSettings.GetVal(Name, "fromAddress", "1");
            ctltxtToAddress.Text = (string)WBSettings.GetVal(Name, "toAddress", "255");
            ctltxtNetTimeout.Text = (string)WBSettings.GetVal(Name, "netTimeout", "1000");
            ctltxtNetRetry.Text = (string)WBSettings.GetVal(Name, "netRetry", "3");

            // listview setup
            lvDevices.View = View.Details;
            lvDevices.FullRowSelect = true;
            lvDevices.GridLines = true;
            lvDevices.Columns.Add("Model", 100, HorizontalAlignment.Right);
            // A width of -2 auto-sizes the column to its header text.
            lvDevices.Columns.Add("Address", -2, HorizontalAlignment.Right);
            btnScan.Text = CAPTION_SCAN;
        }

        private void fPD1000NetScan_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Set before cancelling so the Complete handler returns at once and the poll loop
            // breaks at its next check.
            _unloading = true;
            // Cancel is called again until it returns true, holding the close until the task
            // accepts the cancel.
            if (_embeddedTask != null)
            {
                while (!_embeddedTask.Cancel()) ;
            }

            // SelectedIndex is -1 when no port is chosen; on the next load -1 is below the item
            // count, so it is set again and the list stays unselected.
            WBSettings.SetVal(this.Name, "port", cmbPort.SelectedIndex);
            WBSettings.SetVal(this.Name, "fromAddress", ctltxtFromAddress.Text);
            WBSettings.SetVal(this.Name, "toAddress", ctltxtToAddress.Text);
            WBSettings.SetVal(this.Name, "netTimeout", ctltxtNetTimeout.Text);
            WBSettings.SetVal(this.Name, "netRetry", ctltxtNetRetry.Text);
            WBSettings.Save();
        }

        private void SetInfoText(string text)
        {
            string rt = string.Empty;
            // Once the log reaches 60000 characters the old text is dropped and only the new line
            // is kept; below that, each new line goes on top of the earlier ones.
            if (txtInfo.Text.Length < 60000)
            {
                rt = txtInfo.Text;
            }
            txtInfo.Text = text + "\r\n" + rt;
        }

        private void btnScan_Click(object sender, EventArgs e)
        {
            // A click during close or while a stop is pending does nothing.
            if (_unloading)
                return;
            if (_stoppingScan)
                return;
            // The settings stay locked while a scan runs or stops; only the Complete handler
            // unlocks them.
            pnlSettings.Enabled = false;
            try
            {
                // The caption doubles as the state: Scan starts a task, Stop cancels the running
                // one.
                if (btnScan.Text == CAPTION_SCAN)
                {
                    btnScan.Text = CAPTION_STOPSCAN;
                    // Scan of specified address range
                    _stoppingScan = false;
                    _embeddedTask = new ZabutLegacy.Calcara.EmbeddedCommandTask();
                    _embeddedCmd = _embeddedTask.Command;
                    _embeddedTask.Command.Args.Add(100);

                    // Handlers are wired before RunSync so this run's Progress and Complete events
                    // reach them.
                    _embeddedTask.DoWork += new ZabutLegacy.Calcara.d_TaskDoWork(EmbeddedTaskDoWork);
                    _embeddedTask.Progress += new ZabutLegacy.Calcara.d_TaskProgress(EmbeddedTaskProgress);
                    _embeddedTask.Complete += new ZabutLegacy.Calcara.d_TaskComplete(EmbeddedTaskComplete);
                    _embeddedTask.RunSync();
                }
                else
                {
                    // The button stays disabled until the Complete handler runs, so no second stop
                    // or new scan can begin before the cancelled task ends.
                    btnScan.Enabled = false;
                    _stoppingScan = true;

                    _embeddedTask.Cancel();
                    btnScan.Text = CAPTION_SCAN;
                }
            }
            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + " \r\n" + exc.StackTrace);
            }
        }

        private void EmbeddedTaskProgress(ZabutLegacy.Calcara.TaskProgressEventArgs args)
        {
            // The bar's bounds are reset from each report before its value is set from the
            // report's percentage.
            prgbarEmbeddedTask.Minimum = (int)args.ProgressCountLow;
            prgbarEmbeddedTask.Maximum = (int)args.ProgressCountHigh;
            prgbarEmbeddedTask.Value = (int)args.PercentComplete;
        }
        
        private void EmbeddedTaskComplete(ZabutLegacy.Calcara.TaskEventArgs args)
        {
            if (_unloading)
                return;
            try
            {
                string cmdtext = string.Empty;
                foreach (string el in _embeddedCmd.RtnArgs)
                {
                    cmdtext = el;
                    break;
                }
                btnScan.Text = CAPTION_SCAN;
                prgbarEmbeddedTask.Value = prgbarEmbeddedTask.Minimum;
                // Loop mode queues a fresh click on the UI thread. It runs after this handler has
                // reset the caption to Scan and cleared _stoppingScan, so it takes the start
                // branch. A stop click sets _stoppingScan and so ends the loop.
                if ((chkScanLoop.Checked) && (!_stoppingScan))
                {
                    btnScan.BeginInvoke(new EventHandler(btnScan_Click));
                }
                btnScan.Enabled = true;
                _stoppingScan = false;
                pnlSettings.Enabled = true;
            }
            catch (Exception)
            {
            }
        }

        private void EmbeddedTaskDoWork(ZabutLegacy.Calcara.TaskCommandEventArgs args, ref bool success)
        {
            try
            {
                // Assume success
                success = true;
                SetInfoText(System.DateTime.Now.ToString() + " Scanning...");
                // Clears the previous results before polling starts.
                lvDevices.Items.Clear();
                var to = new ZabutLegacy.Calcara.TimerTimeout();
                // With no port selected the index is -1 and this throws, which the outer catch
                // reports as a scan error.
                string portName = cmbPort.Items[cmbPort.SelectedIndex].ToString();
                // Convert.ToInt16 throws on text that is empty, not numeric or above 32767, ending
                // the scan through the outer catch.
                int from = Convert.ToInt16(ctltxtFromAddress.Text);
                int to1 = Convert.ToInt16(ctltxtToAddress.Text);
                int retry = Convert.ToInt16(ctltxtNetRetry.Text);
                int timeout = Convert.ToInt16(ctltxtNetTimeout.Text);
                using (var sp = new System.IO.Ports.SerialPort(portName))
                {
                    // Fixed line settings of 9600 baud, 8 data bits, no parity and one stop bit;
                    // only the read timeout is taken from the form.
                    sp.BaudRate = 9600;
                    sp.DataBits = 8;
                    sp.Parity = Parity.None;
                    sp.StopBits = StopBits.One;
                    sp.ReadTimeout = timeout;
                    sp.Open();

                    var master = CALRAVEL.Modbus.Device.ModbusSerialMaster.CreateRtu(sp);
                    // The retry count typed on the form is handed to the RTU transport.
                    master.Transport.Retries = retry;
                    byte slaveAddress;
                    // Every address is asked for 18 holding registers starting at 0x1000.
                    ushort startRegister = (0x1000);
                    ushort numberOfPoints = (18);

                    for (int i = from; i <= to1; i++)
                    {
                        // Cancel is polled without waiting before each address, so a stop or close
                        // takes effect once the current address is done.
                        if (_unloading || args.Command.Cancel.WaitOne(0, false))
                            break;
                        // The cast keeps the low eight bits, so an end address above 255 wraps;
                        // for example, 256 becomes 0.
                        slaveAddress = (byte)i;
                        try
                        {
                        master.ReadHoldingRegisters(slaveAddress, startRegister, numberOfPoints);
                        ushort[] holding_register = master.ReadHoldingRegisters(slaveAddress, startRegister, numberOfPoints);
                        // With 18 registers GetUpperBound(0) is 17, so registers 0 to 15 are
                        // written to the console as low and high bytes.
                        for (int x = 0; x < holding_register.GetUpperBound(0) - 1; x++)
                        {
                            byte lo = (byte)((holding_register[x] & 0xff));
                            byte hi = (byte)((holding_register[x] & 0xff00) >> 8);
                            Console.WriteLine("registro: {0}, LO {1}, HI {2}", x.ToString(), lo.ToString(), hi.ToString());
                        }
                        // The first register fills the Model column and the polled address fills
                        // the Address column.
                        ListViewItem item = new ListViewItem(holding_register[0].ToString());
                        item.SubItems.Add(i.ToString());
                        this.lvDevices.Items.Add(item);
                        Console.WriteLine("OK device: " + i + " " + holding_register[0].ToString());
                        }
                        catch
                        {
                            // A failed read, such as no reply within the timeout and retries,
                            // marks only this address as missing, and the loop goes on.
                            SetInfoText(System.DateTime.Now.ToString() + string.Format(" Device {0} not found...", slaveAddress));
                        }
                        // Progress is reported after every address, found or not.
                        args.Command.Progress(new ZabutLegacy.Calcara.TaskProgressEventArgs("progress", i, from, to1));
                    }
                }
            }
            catch (Exception exc)
            {
                // Errors outside the per-address catch, such as failing to open the port, end the
                // whole scan and mark it unsuccessful.
                success = false;
                SetInfoText(System.DateTime.Now.ToString() + " Scan error: " + exc.Message);
                Console.WriteLine(exc.Message);
            }
            // any return information needed, this is send to complete event task of main form
            args.Command.RtnArgs.Add("End EmbeddedTask DoWork");
            // Runs whether the scan succeeded, failed or was cancelled.
            SetInfoText(System.DateTime.Now.ToString() + " End scan");
        }

        #region "Designer"

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Releases the designer components only on an explicit dispose, not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button btnScan;
        private System.Windows.Forms.ListView lvDevices;
        internal System.Windows.Forms.TextBox txtInfo;
        private System.Windows.Forms.ProgressBar prgbarEmbeddedTask;
        private System.Windows.Forms.CheckBox chkScanLoop;
        private System.Windows.Forms.Panel pnlSettings;
        private System.Windows.Forms.ComboBox cmbPort;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label4;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtToAddress;
        private System.Windows.Forms.Label label5;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtNetRetry;
        private System.Windows.Forms.Label label2;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtNetTimeout;
        private System.Windows.Forms.Label label3;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtFromAddress;

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnScan = new System.Windows.Forms.Button();
            this.lvDevices = new System.Windows.Forms.ListView();
            this.txtInfo = new System.Windows.Forms.TextBox();
            this.prgbarEmbeddedTask = new System.Windows.Forms.ProgressBar();
            this.chkScanLoop = new System.Windows.Forms.CheckBox();
            this.pnlSettings = new System.Windows.Forms.Panel();
            this.cmbPort = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.ctltxtToAddress = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.label5 = new System.Windows.Forms.Label();
            this.ctltxtNetRetry = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.label2 = new System.Windows.Forms.Label();
            this.ctltxtNetTimeout = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.label3 = new System.Windows.Forms.Label();
            this.ctltxtFromAddress = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.pnlSettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnScan
            // 
            this.btnScan.BackColor = System.Drawing.SystemColors.Control;
            this.btnScan.Location = new System.Drawing.Point(12, 178);
            this.btnScan.Name = "btnScan";
            this.btnScan.Size = new System.Drawing.Size(89, 23);
            this.btnScan.TabIndex = 43;
            this.btnScan.Text = "Scan";
            this.btnScan.UseVisualStyleBackColor = false;
            this.btnScan.Click += new System.EventHandler(this.btnScan_Click);
            // 
            // lvDevices
            // 
            this.lvDevices.Location = new System.Drawing.Point(122, 2);
            this.lvDevices.Name = "lvDevices";
            this.lvDevices.Size = new System.Drawing.Size(346, 174);
            this.lvDevices.TabIndex = 44;
            this.lvDevices.UseCompatibleStateImageBehavior = false;
            // 
            // txtInfo
            // 
            this.txtInfo.Location = new System.Drawing.Point(3, 211);
            this.txtInfo.Multiline = true;
            this.txtInfo.Name = "txtInfo";
            this.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtInfo.Size = new System.Drawing.Size(465, 92);
            this.txtInfo.TabIndex = 45;
            this.txtInfo.TabStop = false;
            // 
            // prgbarEmbeddedTask
            // 
            this.prgbarEmbeddedTask.Location = new System.Drawing.Point(122, 182);
            this.prgbarEmbeddedTask.Name = "prgbarEmbeddedTask";
            this.prgbarEmbeddedTask.Size = new System.Drawing.Size(346, 19);
            this.prgbarEmbeddedTask.TabIndex = 46;
            // 
            // chkScanLoop
            // 
            this.chkScanLoop.AutoSize = true;
            this.chkScanLoop.Location = new System.Drawing.Point(12, 155);
            this.chkScanLoop.Name = "chkScanLoop";
            this.chkScanLoop.Size = new System.Drawing.Size(50, 17);
            this.chkScanLoop.TabIndex = 42;
            this.chkScanLoop.Text = "Loop";
            this.chkScanLoop.UseVisualStyleBackColor = true;
            // 
            // pnlSettings
            // 
            this.pnlSettings.Controls.Add(this.cmbPort);
            this.pnlSettings.Controls.Add(this.label1);
            this.pnlSettings.Controls.Add(this.label4);
            this.pnlSettings.Controls.Add(this.ctltxtToAddress);
            this.pnlSettings.Controls.Add(this.label5);
            this.pnlSettings.Controls.Add(this.ctltxtNetRetry);
            this.pnlSettings.Controls.Add(this.label2);
            this.pnlSettings.Controls.Add(this.ctltxtNetTimeout);
            this.pnlSettings.Controls.Add(this.label3);
            this.pnlSettings.Controls.Add(this.ctltxtFromAddress);
            this.pnlSettings.Location = new System.Drawing.Point(9, 2);
            this.pnlSettings.Name = "pnlSettings";
            this.pnlSettings.Size = new System.Drawing.Size(98, 147);
            this.pnlSettings.TabIndex = 47;
            // 
            // cmbPort
            // 
            this.cmbPort.FormattingEnabled = true;
            this.cmbPort.Location = new System.Drawing.Point(3, 18);
            this.cmbPort.Name = "cmbPort";
            this.cmbPort.Size = new System.Drawing.Size(89, 21);
            this.cmbPort.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(2, 2);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(55, 13);
            this.label1.TabIndex = 28;
            this.label1.Text = "Serial Port";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(0, 56);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(45, 13);
            this.label4.TabIndex = 28;
            this.label4.Text = "Timeout";
            // 
            // ctltxtToAddress
            // 
            this.ctltxtToAddress.Location = new System.Drawing.Point(54, 118);
            this.ctltxtToAddress.Name = "ctltxtToAddress";
            this.ctltxtToAddress.OnlyNumbers = false;
            this.ctltxtToAddress.Size = new System.Drawing.Size(38, 20);
            this.ctltxtToAddress.TabIndex = 4;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(51, 56);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(32, 13);
            this.label5.TabIndex = 28;
            this.label5.Text = "Retry";
            // 
            // ctltxtNetRetry
            // 
            this.ctltxtNetRetry.Location = new System.Drawing.Point(54, 72);
            this.ctltxtNetRetry.Name = "ctltxtNetRetry";
            this.ctltxtNetRetry.OnlyNumbers = false;
            this.ctltxtNetRetry.Size = new System.Drawing.Size(38, 20);
            this.ctltxtNetRetry.TabIndex = 2;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(3, 102);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(75, 13);
            this.label2.TabIndex = 29;
            this.label2.Text = "Address range";
            // 
            // ctltxtNetTimeout
            // 
            this.ctltxtNetTimeout.Location = new System.Drawing.Point(3, 72);
            this.ctltxtNetTimeout.Name = "ctltxtNetTimeout";
            this.ctltxtNetTimeout.OnlyNumbers = false;
            this.ctltxtNetTimeout.Size = new System.Drawing.Size(38, 20);
            this.ctltxtNetTimeout.TabIndex = 1;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(43, 121);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(10, 13);
            this.label3.TabIndex = 30;
            this.label3.Text = "-";
            // 
            // ctltxtFromAddress
            // 
            this.ctltxtFromAddress.Location = new System.Drawing.Point(3, 118);
            this.ctltxtFromAddress.Name = "ctltxtFromAddress";
            this.ctltxtFromAddress.OnlyNumbers = false;
            this.ctltxtFromAddress.Size = new System.Drawing.Size(38, 20);
            this.ctltxtFromAddress.TabIndex = 3;
            // 
            // fPD1000NetScan
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(471, 305);
            this.Controls.Add(this.btnScan);
            this.Controls.Add(this.lvDevices);
            this.Controls.Add(this.txtInfo);
            this.Controls.Add(this.prgbarEmbeddedTask);
            this.Controls.Add(this.chkScanLoop);
            this.Controls.Add(this.pnlSettings);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "fPD1000NetScan";
            this.Text = "fPD1000NetScan";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.fPD1000NetScan_FormClosing);
            this.Load += new System.EventHandler(this.fPD1000NetScan_Load);
            this.pnlSettings.ResumeLayout(false);
            this.pnlSettings.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

    }
}
