using System;
using System.Collections;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using CALRAVEL.Exceptions;
using CALRAVEL.NetScanLibrary;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Vars;
using ZabutLegacy.Adranon;
using ZabutLegacy.Calcara;
using ZabutLegacy.Castiddana;
using Xunit;

namespace Smart1Modbus.Tests
{
    /// <summary>The device jobs through the driver loaded as the program loads it (Nodes.Add of
    /// bin/CALRAVEL.Smart1.Modbus.WrapperLib.dll), the RTU master and the stand-in on a pty.</summary>
    public class DriverTests : IClassFixture<StandIn>, IDisposable
    {
        private readonly StandIn _standIn;
        private readonly CALRAVEL.Nodes.Nodes _nodes = new CALRAVEL.Nodes.Nodes();

        public DriverTests(StandIn standIn)
        {
            _standIn = standIn;
            _nodes.Online = true;
        }

        public void Dispose()
        {
            _nodes.Online = false;
            _nodes.Dispose();
        }

        private Var Add(int deviceAddress, string deviceModel, string id)
        {
            var nc = new NetConfig();
            nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/";
            nc.Assembly.FileName = "CALRAVEL.Smart1.Modbus.WrapperLib.dll";
            nc.Port.Type = PORT_TYPE.PT_485;
            nc.Port.Address = _standIn.Link;
            nc.Port.Settings = new COMMSettings(9600, 8, Parity.None, StopBits.One).ToString();
            var va = new VarAddress();
            va.NetConfig = nc;
            va.DeviceModel = deviceModel;
            va.DeviceAddress = deviceAddress.ToString();
            va.ID = id;
            return _nodes.Add(ref va);
        }

        private static void Done(TaskAsyncResult ar)
        {
            Assert.True(ar.WaitForComplete(20000), "task not completed");
            Assert.True(ar.Success, ar.Error == null ? "failed" : ar.Error.Message);
            System.Threading.Thread.Sleep(300); // a task queued while the last one finishes takes its result
        }

        private static object Read(Device device, string id)
        {
            Done(device.ExecuteVarRead(id));
            return device.GetVarProp(id, "Value");
        }

        [Fact]
        public void ScanProbeReadsModelAndSensorType()
        {
            Var hwModel = Add(1, "DM_URT", "VAR_HW_MODEL");
            Done(hwModel.Read(new ArrayList()));
            Assert.Equal("URT-BB-A", hwModel.Value.ToString().Split('\0')[0]);
            Assert.Equal("Urt Singola", Read(hwModel.Parent, "VAR_SENSOR_TYPE"));
        }

        [Fact]
        public void RealTimeBlockGivesScaledValues()
        {
            Device urt = Add(1, "DM_URT", "VARS_FD_REALTIME1").Parent;
            Read(urt, "VARS_FD_REALTIME1");
            Assert.Equal(55.2f, Convert.ToSingle(urt.GetVarProp("VAR_UR_OUT", "Value")));
            Assert.Equal(23.5f, Convert.ToSingle(urt.GetVarProp("VAR_T_OUT", "Value")));
            Assert.Equal("ON", urt.GetVarProp("VAR_DO1_STATUS", "Value"));
        }

        [Fact]
        public void SettingsWriteReachesTheDevice()
        {
            Device urt = Add(1, "DM_URT", "VAR_RS485_TERM_EN").Parent;
            Done(urt.ExecuteVarWrite("VAR_RS485_TERM_EN", 0f));
            Assert.Equal(0f, Convert.ToSingle(Read(urt, "VAR_RS485_TERM_EN")));
            Done(urt.ExecuteVarWrite("VARS_FD_SETTINGS_WRITE", BinSerializeEx.ObjectToBytes(new ushort[] { 1, 3, 8, 0, 0, 1 })));
            Read(urt, "VARS_FD_SETTINGS");
            Assert.Equal("19200", urt.GetVarProp("VAR_RS485_BAUDRATE", "Value").ToString());
        }

        [Fact]
        public void OutputBlockWriteIsReadBack()
        {
            Device urt = Add(1, "DM_URT", "VARS_FD_SETUP_OUTPUT").Parent;
            Done(urt.ExecuteVarWrite("VARS_FD_SETUP_OUTPUT2_WRITE", BinSerializeEx.ObjectToBytes(new ushort[] { 1, 450, 15 })));
            Read(urt, "VARS_FD_SETUP_OUTPUT");
            Assert.Equal(450, Convert.ToInt32(urt.GetVarProp("VAR_DO2_THRESHOLD", "Value")));
            Assert.Equal(15, Convert.ToInt32(urt.GetVarProp("VAR_DO2_HYSTERESIS", "Value")));
            // A read of the single register gives units, the tenths kept: 15 is 1.5.
            Assert.Equal(1.5f, Convert.ToSingle(Read(urt, "VAR_DO2_HYSTERESIS")));
        }

        [Fact]
        public void CalibrationGainAndOffsetWritesAreReadBackLowWordFirst()
        {
            Device pt100 = Add(2, "DM_PT100", "VAR_PT100_GAIN").Parent;
            Done(pt100.ExecuteVarWrite("VAR_PT100_GAIN", 1.25f));
            Assert.Equal(1.25f, Convert.ToSingle(Read(pt100, "VAR_PT100_GAIN")));
            using (var port = new SerialPort(_standIn.Link))
            {
                port.Open();   // 1.25f is 0x3FA00000: the low word goes to the first register
                Assert.Equal(new ushort[] { 0x0000, 0x3FA0 }, CALRAVEL.Modbus.Device.ModbusSerialMaster.CreateRtu(port).ReadHoldingRegisters(2, 1108, 2));
            }
            Done(pt100.ExecuteVarWrite("VARS_FD_CAL_URT_WRITE", BinSerializeEx.ObjectToBytes(new float[] { 1.5f, -2.25f, 0.75f, 3f })));
            Read(pt100, "VARS_FD_CAL_URT");
            Assert.Equal(-2.25f, Convert.ToSingle(pt100.GetVarProp("VAR_UR_OFFSET", "Value")));
            Assert.Equal(3f, Convert.ToSingle(pt100.GetVarProp("VAR_T_OFFSET", "Value")));
        }

        [Fact]
        public void ManufacturerPasswordIsCheckedByTheDevice()
        {
            Device urt = Add(1, "DM_URT", "VAR_PASSWORD_CTRL").Parent;
            TaskAsyncResult wrong = urt.ExecuteVarWrite("VAR_PASSWORD_CTRL", 4321);
            Assert.True(wrong.WaitForComplete(20000));
            System.Threading.Thread.Sleep(300);
            Assert.False(wrong.Success);
            Assert.Equal(CALRAVEL_ERR.ERR_MOD_PWD_MANUFACTURER_ERRATA, ((CALRAVELException)wrong.Error).ErrCode);
            Done(urt.ExecuteVarWrite("VAR_PASSWORD_CTRL", 1234));
            Done(urt.ExecuteVarWrite("VAR_PASSWORD_SET", 777f));
            Assert.Equal(777f, Convert.ToSingle(Read(urt, "VAR_PASSWORD_SET")));
        }

        [Fact]
        public void ManufacturerSensorSerialNumberIsWrittenOneCharacterPerRegister()
        {
            Device urt = Add(2, "DM_PT100", "VAR_SENSOR_SN").Parent;
            Done(urt.ExecuteVarWrite("VAR_SENSOR_SN", "AB12"));
            Assert.StartsWith("AB12004002", Read(urt, "VAR_SENSOR_SN").ToString());
        }

        [Fact]
        public void LoRaDeviceReadsAndWritesThroughItsOwnChain()
        {
            Device lora = Add(3, "DM_URT_BB_L", "VARS_FD_REALTIME1").Parent;
            Read(lora, "VARS_FD_REALTIME1");
            Assert.Equal(23.5f, Convert.ToSingle(lora.GetVarProp("VAR_T_OUT_URT", "Value")));
            _standIn.Measure(3, 107, -125);   // below zero: a single read keeps the sign
            Assert.Equal(-12.5f, Convert.ToSingle(Read(lora, "VAR_T_OUT_URT")));
            _standIn.Measure(3, 107, 235);
            Assert.Equal(new[] { "ON", "OFF", "OFF", "ON" }, new[] { "VAR_DO1_ST_RTD", "VAR_DO2_ST_RTD", "VAR_DI1_ST_URT", "VAR_DI2_ST_URT" }.Select(id => lora.GetVarProp(id, "Value").ToString()));
            Done(lora.ExecuteVarWrite("VAR_LOOP_HIGH", 80f));
            Read(lora, "VARS_FD_SETUP_LOOP");
            Assert.Equal(80d, Convert.ToDouble(lora.GetVarProp("VAR_LOOP_HIGH", "Value")));
            Done(lora.ExecuteVarWrite("VAR_LORA_TYPE", 2f));
            Assert.Equal("2", lora.GetVarProp("VAR_LORA_TYPE", "Value").ToString());
            Done(lora.ExecuteVarWrite("VAR_PT100_OFFSET", -0.5f));
            Assert.Equal(-0.5f, Convert.ToSingle(Read(lora, "VAR_PT100_OFFSET")));
            Done(lora.ExecuteVarWrite("VAR_PT100_TX_ENABLE", 0f));
            Read(lora, "VARS_FD_ANALOG_INPUT");
            Assert.Equal("OFF", lora.GetVarProp("VAR_PT100_TX_ENABLE", "Value"));
        }

        [Fact]
        public void Smart1ModbusScanListsTheDevicesByModel()
        {
            var found = new List<string>();
            var complete = new System.Threading.ManualResetEvent(false);
            var scan = new Scan
            {
                deviceType = Scan.DEVTYPE_ENUM.SMART1_MODBUS, portType = PORT_TYPE.RS485_PORT, address = _standIn.Link,
                fromAddress = 1, toAddress = 5, timeout = 500, retry = 1, IsNetScan = true,
                filePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/",
            };
            scan.AddScanResult += (model, address, sr) => found.Add(address + " " + model);
            scan.LabelStatus += text => { };
            var info = new List<string>();
            scan.InfoText += text => info.Add(text);
            scan.ProgressBar += (minimum, maximum, value) => { };
            scan.ScanComplete += () => complete.Set();
            // A stop while idle leaves the next start free.
            scan.StopScan();
            Assert.True(scan.StartScan(), scan.myEx.Message);
            Assert.True(complete.WaitOne(120000), "scan not complete");
            Assert.True(found.Count == 4, string.Join("; ", found) + " / " + string.Join("; ", info));
            Assert.Contains(found, f => f.StartsWith("1 URT-BB"));
            Assert.Contains(found, f => f.StartsWith("3 URT-BB-L"));
        }
    }
}
