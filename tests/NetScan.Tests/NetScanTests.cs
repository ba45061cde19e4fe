using System;
using System.Diagnostics;
using System.IO.Ports;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using CALRAVEL.Modbus.Device;
using Xunit;

namespace NetScan.Tests
{
    /// <summary>The NetScan windows' own scan, set-point and settings code against the Modbus RTU stand-in.</summary>
    public class NetScanTests : IClassFixture<StandIn>
    {
        private readonly StandIn _standIn;
        public NetScanTests(StandIn standIn) { _standIn = standIn; }

        private static T Field<T>(Form form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private static void Click(Form form, string handler)
        {
            form.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
        }

        /// <summary>Shows the window with the stand-in's link among its ports (selected) and the given range, 100 ms timeout, no retry.</summary>
        private T Open<T>(T form, string from, string to) where T : Form
        {
            Field<ComboBox>(form, "cmbPort").Items.Add(_standIn.Link);
            form.Show();
            Field<ComboBox>(form, "cmbPort").SelectedItem = _standIn.Link;
            Field<TextBox>(form, "ctltxtFromAddress").Text = from;
            Field<TextBox>(form, "ctltxtToAddress").Text = to;
            Field<TextBox>(form, "ctltxtNetTimeout").Text = "100";
            Field<TextBox>(form, "ctltxtNetRetry").Text = "0";
            return form;
        }

        /// <summary>Moves the link to 38400 8N1: a pty drops parity, so glibc refuses (EINVAL) an even-parity open that
        /// changes nothing else, as the window's second open at the same speed would.</summary>
        private void ResetLink()
        {
            using (var port = new SerialPort(_standIn.Link, 38400)) port.Open();
        }

        /// <summary>The speed that the window last set on the link.</summary>
        private string LinkSpeed()
        {
            var stty = Process.Start(new ProcessStartInfo("stty", "-F " + _standIn.Link + " speed") { UseShellExecute = false, RedirectStandardOutput = true });
            string speed = stty.StandardOutput.ReadToEnd().Trim();
            stty.WaitForExit();
            return speed;
        }

        /// <summary>Clicks Scan and waits until the task's completion unlocks the settings; returns the rows as model/address.</summary>
        private string[] Scan(Form form)
        {
            ResetLink();
            Click(form, "btnScan_Click");
            var watch = Stopwatch.StartNew();
            while (!Field<Panel>(form, "pnlSettings").Enabled && watch.ElapsedMilliseconds < 30000) { Application.DoEvents(); Thread.Sleep(10); }
            Assert.True(Field<Panel>(form, "pnlSettings").Enabled, "the scan did not complete");
            return Field<ListView>(form, "lvDevices").Items.Cast<ListViewItem>().Select(i => i.Text + "/" + i.SubItems[1].Text).ToArray();
        }

        [Fact]
        public void C901ScanListsTheDevicesThatAnswerInTheRangeWithinTheTimeout()
        {
            using (var form = Open(new fC901NetScan(), "1", "5"))
            {
                // The scan writes to the window on its thread alone: the check that the window's start turned off is back on.
                Control.CheckForIllegalCrossThreadCalls = true;
                var watch = Stopwatch.StartNew();
                Assert.Equal(new[] { "901/2", "901/4" }, Scan(form));
                // Three silent addresses at the window's 100 ms and no retry; the master's own 1 s and 3 retries take 12 s.
                Assert.InRange(watch.ElapsedMilliseconds, 0, 4000);
                Assert.Contains("Device 3 not found", Field<TextBox>(form, "txtInfo").Text);
                form.Close();
            }
        }

        [Fact]
        public void SetPointWrites999ToTheSelectedDevicesRegister2()
        {
            using (var form = Open(new fC901NetScan(), "4", "4"))
            {
                Assert.Equal(new[] { "901/4" }, Scan(form));
                string scanSpeed = LinkSpeed();
                Field<ListView>(form, "lvDevices").Items[0].Selected = true;
                ResetLink();
                Click(form, "btnSetPoint_Click");
                // The device is reached at the speed the scan found it at.
                Assert.Equal(scanSpeed, LinkSpeed());
                form.Close();
            }
            using (var port = new SerialPort(_standIn.Link, 38400))
            {
                port.Open();
                var master = ModbusSerialMaster.CreateRtu(port);
                Assert.Equal(new ushort[] { 999 }, master.ReadHoldingRegisters(4, 2, 1));
                Assert.Equal(new ushort[] { 500 }, master.ReadHoldingRegisters(2, 2, 1));
            }
        }

        [Fact]
        public void PD1000ScanListsTheModelsBehindAddressesThatDoNotAnswer()
        {
            using (var form = Open(new fPD1000NetScan(), "9", "13"))
            {
                var watch = Stopwatch.StartNew();
                Assert.Equal(new[] { "1000/11", "1000/12" }, Scan(form));
                // Three silent addresses at the window's 100 ms and no retry; the master's own 1 s and 3 retries take 12 s.
                Assert.InRange(watch.ElapsedMilliseconds, 0, 4000);
                Assert.Contains("Device 9 not found", Field<TextBox>(form, "txtInfo").Text);
                form.Close();
            }
            // The saved port (the stand-in's link, after the machine's own ports) is gone on the next start: the window
            // loads the rest of its settings with no port selected.
            using (var form = new fPD1000NetScan())
            {
                form.Show();
                Assert.Equal(-1, Field<ComboBox>(form, "cmbPort").SelectedIndex);
                Assert.Equal("9", Field<TextBox>(form, "ctltxtFromAddress").Text);
                form.Close();
            }
        }

        [Fact]
        public void SettingsComeBackOnTheNextStart()
        {
            using (var form = Open(new fC901NetScan(), "7", "9"))
            {
                Field<TextBox>(form, "ctltxtNetTimeout").Text = "250";
                Field<TextBox>(form, "ctltxtNetRetry").Text = "2";
                form.Location = new System.Drawing.Point(40, 30);
                form.Close();
            }
            using (var form = new fC901NetScan())
            {
                Field<ComboBox>(form, "cmbPort").Items.Add(_standIn.Link);
                form.Show();
                Assert.Equal(_standIn.Link, Field<ComboBox>(form, "cmbPort").SelectedItem);
                Assert.Equal(new[] { "7", "9", "250", "2" },
                    new[] { "ctltxtFromAddress", "ctltxtToAddress", "ctltxtNetTimeout", "ctltxtNetRetry" }.Select(n => Field<TextBox>(form, n).Text).ToArray());
                Assert.Equal(new System.Drawing.Point(40, 30), form.Location);
                form.Close();
            }
        }

        [Fact]
        public void AnEmptyRangeScansNothingAndNoPortEndsTheScanWithAnError()
        {
            using (var form = Open(new fC901NetScan(), "5", "1"))
            {
                Assert.Empty(Scan(form));
                Assert.DoesNotContain("Scan error", Field<TextBox>(form, "txtInfo").Text);
                Field<ComboBox>(form, "cmbPort").SelectedIndex = -1;
                Field<TextBox>(form, "ctltxtToAddress").Text = "5";
                Assert.Empty(Scan(form));
                Assert.Contains("Scan error", Field<TextBox>(form, "txtInfo").Text);
                Assert.Equal("Scan", Field<Button>(form, "btnScan").Text);
                form.Close();
            }
        }
    }
}
