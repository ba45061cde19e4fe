// The Smart1 HTTP address dialogs (005) as the program opens them. With no SQL Server here their
// lists stay empty (the loads swallow the connection error), and the typed address is what OK
// hands back.
using System;
using System.Windows.Forms;
using CALRAVEL.Smart1.HTTP.UI.WrapperLib;
using Microsoft.Win32;
using Xunit;

public class Smart1HTTPUITests : IDisposable
{
    private readonly string _keyPath = IntPtr.Size == 8 ? @"Software\Wow6432Node\Ralravik\Telecontrollo" : @"Software\Ralravik\Telecontrollo";
    private readonly object _oldDataSource;

    public Smart1HTTPUITests()
    {
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(_keyPath))
        {
            _oldDataSource = key.GetValue("Data Source");
            key.SetValue("Data Source", "127.0.0.1,1");
        }
    }

    public void Dispose()
    {
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(_keyPath))
        {
            if (_oldDataSource == null) key.DeleteValue("Data Source", false);
            else key.SetValue("Data Source", _oldDataSource);
        }
    }

    private static Control Find(Form f, string name)
    {
        return f.Controls.Find(name, true)[0];
    }

    [Fact]
    public void TheDeviceDialogShowsTheGivenAddressAndHandsBackGatewayAndDevice()
    {
        using (fDeviceAddressConfig f = new fDeviceAddressConfig())
        {
            f.Address = "GW1;;DEV7";
            f.Show();
            Application.DoEvents();
            Assert.True(f.IsConfiguringPort);
            Assert.Equal("GW1", Find(f, "cbGateway").Text);
            Assert.Equal("DEV7", Find(f, "cbDeviceID").Text);

            Find(f, "cbDeviceID").Text = " DEV8 ";
            f.Button1.PerformClick();
            Assert.Equal(DialogResult.OK, f.DialogResult);
            Assert.Equal("GW1;;DEV8", f.Address);
        }
    }

    [Fact]
    public void TheVarDialogHandsBackTheChosenVariableAndASecondDialogStillHasTheServer()
    {
        using (fVarAddressConfig f = new fVarAddressConfig())
        {
            f.VarNodoIpString = "GW1;;DEV7";
            f.Show();
            Application.DoEvents();
            Assert.Equal(0, ((ComboBox)Find(f, "cbVars")).Items.Count);

            Find(f, "cbVars").Text = " temp ";
            f.OK_Button.PerformClick();
            Assert.Equal(DialogResult.OK, f.DialogResult);
            Assert.Equal("temp", f.VarAddress);
        }

        // Disposing one reader leaves the shared connection string to the next dialog.
        Type db = typeof(fVarAddressConfig).Assembly.GetType("CALRAVEL.Smart1.HTTP.UI.WrapperLib.WebService_DB");
        ((IDisposable)Activator.CreateInstance(db, true)).Dispose();
        string connStr = (string)db.GetField("ConnStr", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null);
        Assert.Contains("Data Source=127.0.0.1,1", connStr);
    }
}
