// Smart1 HTTP (006) driven as the program drives it: Nodes.Add loads the library by file name and
// the node's worker runs the tasks through the device. No SQL Server runs here: the registry's
// "Data Source" and the port addresses name a closed port on this machine, so every query stops
// at connecting, which is where these tests look.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using CALRAVEL.Exceptions;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices;
using CALRAVEL.Smart1.HTTP.WrapperLib.Tasks;
using CALRAVEL.Tasks;
using CALRAVEL.Vars;
using Microsoft.Win32;
using Xunit;

public class Smart1HTTPTests : IDisposable
{
    /// <summary>
    /// The comma form names host and port as a SQL Server Data Source does, so this is port 1 on
    /// the loopback address.
    /// </summary>
    private const string ClosedServer = "127.0.0.1,1";
    /// <summary>
    /// With 8-byte pointers the process is 64-bit and the path goes through Wow6432Node, the key
    /// that 32-bit processes see as Software, so both kinds of process write the same registry
    /// value.
    /// </summary>
    private readonly string _keyPath = IntPtr.Size == 8 ? @"Software\Wow6432Node\Ralravik\Telecontrollo" : @"Software\Ralravik\Telecontrollo";
    /// <summary>
    /// Holds the value from before the test, or null when there was none, so that Dispose can put
    /// it back or remove it.
    /// </summary>
    private readonly object _oldDataSource;

    public Smart1HTTPTests()
    {
        // CreateSubKey opens the key, creating it when missing; writing under HKEY_LOCAL_MACHINE
        // needs the rights to that hive.
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(_keyPath))
        {
            _oldDataSource = key.GetValue("Data Source");
            key.SetValue("Data Source", ClosedServer);
        }
    }

    public void Dispose()
    {
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(_keyPath))
        {
            // Passing false makes DeleteValue do nothing, rather than throw, when the value is
            // already gone.
            if (_oldDataSource == null) key.DeleteValue("Data Source", false);
            else key.SetValue("Data Source", _oldDataSource);
        }
    }

    /// <summary>
    /// FilePath is the test's base directory with exactly one trailing backslash, so FilePath plus
    /// FileName names the library next to the test assembly. The port text goes both into
    /// NetConfig.Port.Address and into DeviceAddress.
    /// </summary>
    private static VarAddress Address(string port, string id)
    {
        NetConfig nc = new NetConfig();
        nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\') + "\\";
        nc.Assembly.FileName = "CALRAVEL.Smart1.HTTP.WrapperLib.dll";
        nc.Port.Type = PORT_TYPE.PT_TCP;
        nc.Port.Address = port;
        VarAddress va = new VarAddress();
        va.DeviceModel = "DM_SM1H_GENERIC_SMART1_HTTP_DEVICE";
        va.DeviceAddress = port;
        va.ID = id;
        va.NetConfig = nc;
        return va;
    }

    /// <summary>
    /// Looks up a non-public method on the device class (v.Parent); FlattenHierarchy adds inherited
    /// static methods only. Static methods are invoked with a null target. Invoke copies ref and
    /// out results back into the args array, which GatewayDeviceSource reads.
    /// </summary>
    private static object CallDevice(Var v, string method, params object[] args)
    {
        System.Reflection.MethodInfo m = v.Parent.GetType().GetMethod(method, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.FlattenHierarchy);
        object r = m.Invoke(m.IsStatic ? null : v.Parent, args);
        return r;
    }

    private static string[] GatewayDeviceSource(Var v, string portAddress)
    {
        NetConfig nc = new NetConfig();
        nc.Port.Address = portAddress;
        object[] args = { nc, "", "", "" };
        CallDevice(v, "GetGatDevID", args);
        return new[] { (string)args[2], (string)args[1], (string)args[3] };
    }

    [Fact]
    public void TheChosenAddressCreatesTheDeviceWhoseAddressNamesGatewayDeviceAndServer()
    {
        using (Nodes nodes = new Nodes())
        {
            VarAddress va = Address("GW1;;DEV7;;" + ClosedServer, "temp");
            Var v = nodes.Add(ref va, new VarGenericParameters());
            Assert.Equal("DeviceSM1HGenericHTTPDevice", v.Parent.GetType().Name);
            Assert.NotNull(v.Parent.Vars.get_ItemFromID("VAR_MODEL"));

            Assert.Equal(new[] { "GW1", "DEV7", ClosedServer }, GatewayDeviceSource(v, "GW1;;DEV7;;" + ClosedServer));
            // The address dialog's "gateway;;device" keeps the registry's server; a trailing
            // ":port" is dropped and inner ':' stay in the device id.
            Assert.Equal(new[] { "GW1", "DEV:7", "" }, GatewayDeviceSource(v, "GW1;;DEV:7:9"));
        }
    }

    [Fact]
    public void TheNodesPollOfALoggedVarReachesTheDevicesDataloggerRead()
    {
        using (Nodes nodes = new Nodes())
        {
            VarAddress va = Address("GW1;;DEV8;;" + ClosedServer, "temp");
            Var v = nodes.Add(ref va, new VarGenericParameters());
            // A logged var polled every second lets the node's worker pick it up on its own as
            // soon as the nodes go online.
            v.Datalogger.Enabled = true;
            v.Interval = 1;
            v.VarMon = VAR_MON.POLL;
            nodes.Online = true;
            // The node polls a logged var with SIMULATION_READ, which the device takes as
            // READ_VAR_REAL_WAIT: the first one picks this var as the one that reads the table.
            System.Reflection.FieldInfo firstTime = v.Parent.GetType().GetField("_FirstTime", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            // The 30-second bound turns a device that never clears _FirstTime into a failed
            // assertion instead of a hung test.
            DateTime until = DateTime.Now.AddSeconds(30);
            while ((bool)firstTime.GetValue(v.Parent) && DateTime.Now < until) Thread.Sleep(50);
            Assert.False((bool)firstTime.GetValue(v.Parent));
            Assert.Null(v.Exception);

            // The next one queries the device's table, and stops at connecting.
            ZabutLegacy.Calcara.TaskAsyncResult r = v.Read(new ArrayList());
            // WaitForComplete returns false on timeout. Going offline before the asserts stops the
            // worker from polling any more.
            Assert.True(r.WaitForComplete(20000));
            nodes.Online = false;
            // The cast throws, and so fails the test, if the error is not a CALRAVELException.
            Assert.Equal(CALRAVEL_ERR.ERR_NETWORK, ((CALRAVELException)r.Error).ErrCode);
        }
    }

    [Fact]
    public void AModelReadPassesTaskUtilsAndQueriesTheServerOfThePort()
    {
        using (Nodes nodes = new Nodes())
        {
            // The port address is the server alone, with no gateway or device part.
            VarAddress va = Address(ClosedServer, "temp");
            Var data = nodes.Add(ref va, new VarGenericParameters());
            Var model = data.Parent.Vars.get_ItemFromID("VAR_MODEL");
            nodes.Online = true;
            ZabutLegacy.Calcara.TaskAsyncResult r = model.Read(new ArrayList());
            Assert.True(r.WaitForComplete(20000));
            nodes.Online = false;
            Assert.False(r.Success);
            Assert.Equal(CALRAVEL_ERR.ERR_NETWORK, ((CALRAVELException)r.Error).ErrCode);

            // Only the four read and write actions make a command.
            CALRAVELException ex = Assert.Throws<CALRAVELException>(() => TaskUtils.CommandTaskForAction(TASK_ACTION.TA_POLL_VAR, null, null, null, null));
            Assert.Equal(CALRAVEL_ERR.WRONG_INDEX, ex.ErrCode);
        }
    }

    [Fact]
    public void TheModelListJoinsEachDevicesVariablesAsTheScanSplitsThem()
    {
        using (Nodes nodes = new Nodes())
        {
            VarAddress va = Address("GW1;;DEV9", "temp");
            Var v = nodes.Add(ref va, new VarGenericParameters());
            // Entries take the form "model;;;gateway;;device". "unknown;;;D2" has no entry in
            // vars, so it comes back unchanged.
            List<string> devices = new List<string> { "RALRAVIK-T0;;;GW1;;D1", "unknown;;;D2" };
            Dictionary<string, List<string>> vars = new Dictionary<string, List<string>> { { "RALRAVIK-T0;;;GW1;;D1", new List<string> { "temp", "hum" } } };
            List<string> list = (List<string>)CallDevice(v, "FormatModelList", devices, vars);
            // Each device's variables are joined with ";" and appended after a further ";;;".
            Assert.Equal(new List<string> { "RALRAVIK-T0;;;GW1;;D1;;;temp;hum", "unknown;;;D2" }, list);
            // Splitting on ";;;" gives back the model, the "gateway;;device" pair and the variable
            // list, so the inner ";;" survives.
            Assert.Equal(new[] { "RALRAVIK-T0", "GW1;;D1", "temp;hum" }, list[0].Split(new[] { ";;;" }, StringSplitOptions.RemoveEmptyEntries));
        }
    }
}
