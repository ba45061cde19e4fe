/*
 * Builds the LoRaWAN device window's panels and switches which one is on screen. AddControls
 * creates each panel, and AddSingleControl registers it in Tabs and on pData, hidden.
 * ManageUserControls later shows one panel and hides the rest, and ViewAdvancedSettings uses it
 * together with a menu selection that depends on loginAdmin. ResettaCampi puts placeholder dashes
 * back into a named panel's labels, and AggiornaRealTime fills the real-time panel from _service
 * for _address. The display methods read fields that AddControls assigns, and their empty catch
 * blocks swallow any error.
 */
namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    using CALRAVEL.Nodes;
    using CALRAVEL.Nodes.Devices;
    using System;
    using System.Drawing;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public partial class fLoRaWAN : DeviceWindow2, IDisposable
    {
        /// <summary>
        /// Shows the advanced settings panel, then moves the menu to match it. An admin gets the
        /// first child of the fourth child of the fourth root node, and anyone else gets the first
        /// child of that root's second child. The index paths are fixed, so a menu tree with fewer
        /// nodes throws ArgumentOutOfRangeException, and nothing here catches it.
        /// </summary>
        public void ViewAdvancedSettings()
        {
            ManageUserControls(ucSettingsAdv_Lora);
            if (this.loginAdmin)
            {
                TreeNode node = this.tvMenu.Nodes[3].Nodes[3];
                // The child is expanded before it is selected so that its own children are listed
                // when the selection lands on it.
                this.tvMenu.Nodes[3].Nodes[3].Nodes[0].Expand();
                node.Nodes[0].Expand();
                // Update and Refresh make the tree repaint now, so the new selection appears
                // before any further work on the UI thread.
                this.tvMenu.SelectedNode = node.Nodes[0];
                this.tvMenu.Update();
                this.tvMenu.Refresh();
            }
            else
            {
                TreeNode node2 = this.tvMenu.Nodes[3].Nodes[1];
                this.tvMenu.Nodes[3].Nodes[1].Nodes[0].Expand();
                node2.Nodes[0].Expand();
                this.tvMenu.SelectedNode = node2.Nodes[0];
                this.tvMenu.Update();
                this.tvMenu.Refresh();
            }
        }

        /// <summary>
        /// Only controls in Tabs that are visible right now are considered. Each is hidden unless
        /// its Name equals the target's Name. The target is then shown whether or not it was in
        /// that set. For example, with the overview visible and settings as the target, the
        /// overview is hidden and settings appears. Matching is by Name, not reference, so another
        /// control sharing the name stays visible. A null target throws, and the empty catch ends
        /// the call quietly.
        /// </summary>
        public void ManageUserControls(UserControl ucNameToVisible)
        {
            try
            {
                // ToList fixes the set of visible controls before any Visible value changes in the
                // loop below.
                foreach (Control control in (from uc in this.Tabs
                                             where uc.Visible
                                             select uc).ToList<Control>())
                {
                    if (control.Name == ucNameToVisible.Name)
                    {
                        control.Visible = true;
                    }
                    else
                    {
                        control.Visible = false;
                    }
                }
                ucNameToVisible.Visible = true;
            }
            catch
            {
            }
        }

        /// <summary>
        /// The key is a panel name. Each panel case resets that panel's value labels to the dash
        /// placeholder and returns at once. A key that matches no case changes nothing. Labels not
        /// listed keep their current text.
        /// </summary>
        public void ResettaCampi(string userControl)
        {
            try
            {
                switch (userControl)
                {
                    case "ucGeneric_Overview":
                        this.ucOverView_Lora.lModuloNameValue.Text = "---------------------------";
                        this.ucOverView_Lora.lFirmwareRevisionValue.Text = "---------------------------";
                        this.ucOverView_Lora.lHardwareRevisionValue.Text = "---------------------------";
                        this.ucOverView_Lora.lUniqueID_Value.Text = "---------------------------";
                        this.ucOverView_Lora.lSensorSN_Value.Text = "---------------------------";
                        this.ucOverView_Lora.lDeviceID_Value.Text = "---------------------------";
                        return;

                    case "uc_RealTime_LoopEn0_LoRa":
                        this.ucRealTime_Lora_LoopEnabled0.lURValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lTempValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lDewPoint_Value.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lDo1TypeValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lDo1StatusValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lDo2TypeValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lDo2StatusValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lDI1StatusValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled0.lDI2StatusValue.Text = "---------------------------";
                        return;

                    case "uc_RealTime_LoopEn1_LoRa":
                        this.ucRealTime_Lora_LoopEnabled1.lURValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled1.lTempValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled1.lDewPoint_Value.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled1.lDI1StatusValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled1.lDI2StatusValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled1.lLoopTypeValue.Text = "---------------------------";
                        this.ucRealTime_Lora_LoopEnabled1.lLoopScaledValue.Text = "---------------------------";
                        return;

                    // The advanced overview case resets the module fields only, such as DevEUI,
                    // AppEUI and RSSI.
                    case "ucOvervAdvSet_LoRa":
                        this.ucOvervAdvSet_Lora.lFirmwareRevValue.Text = "---------------------------";
                        this.ucOvervAdvSet_Lora.lDevEUIValue.Text = "---------------------------";
                        this.ucOvervAdvSet_Lora.lAppEUIValue.Text = "---------------------------";
                        this.ucOvervAdvSet_Lora.lNetworkID_Value.Text = "---------------------------";
                        this.ucOvervAdvSet_Lora.lDeviceStateValue.Text = "---------------------------";
                        this.ucOvervAdvSet_Lora.lRSSI_Value.Text = "---------------------------";
                        this.ucOvervAdvSet_Lora.lExecutionStatusValue.Text = "---------------------------";
                        return;

                    // This key recolours timer labels across the manufacturer and calibration
                    // panels. Five-minute timers turn Lime and the other timers turn Green, and
                    // their text is left alone.
                    case "ucManufactorer":
                        this.ucCalPT100_Lora.lbTimer5Minuti.ForeColor = Color.Lime;
                        this.ucCalURT_Lora.lbTimer5Minuti.ForeColor = Color.Lime;
                        this.ucCalWIZ_PT100_Lora.lbTimer5Minuti.ForeColor = Color.Lime;
                        this.ucCalWIZ_Urt_Lora.lbTimer5Minuti.ForeColor = Color.Lime;
                        this.ucManufacturer_Lora.lbTimer.ForeColor = Color.Green;
                        this.ucCalPT100_Lora.lbTimer.ForeColor = Color.Green;
                        this.ucCalURT_Lora.lbTimer.ForeColor = Color.Green;
                        this.ucCalWIZ_PT100_Lora.lbTimer.ForeColor = Color.Green;
                        this.ucCalWIZ_Urt_Lora.lbTimer.ForeColor = Color.Green;
                        break;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Refreshes the LoopEn0 real-time panel from live values. Each value comes from
        /// GetVarProp(_address, name, "Value") converted with ToString, so a null result throws and
        /// is swallowed by the catch.
        /// </summary>
        private void AggiornaRealTime()
        {
            try
            {
                // The sensor type picks the temperature source. "Urt Singola" and "Urt Doppia"
                // both read VAR_T_OUT_URT, and "PT100" reads VAR_PT100_OUT_RTD. Any other value
                // leaves the temperature label unchanged.
                switch (this._SensorType)
                {
                    case "Urt Singola":
                        this.ucRealTime_Lora_LoopEnabled0.lTempValue.Text = this._service.GetVarProp(this._address, "VAR_T_OUT_URT", "Value").ToString();
                        break;

                    case "Urt Doppia":
                        this.ucRealTime_Lora_LoopEnabled0.lTempValue.Text = this._service.GetVarProp(this._address, "VAR_T_OUT_URT", "Value").ToString();
                        break;

                    case "PT100":
                        this.ucRealTime_Lora_LoopEnabled0.lTempValue.Text = this._service.GetVarProp(this._address, "VAR_PT100_OUT_RTD", "Value").ToString();
                        break;
                }
                // Humidity, dew point and the digital outputs that this panel's captions name are
                // read for every sensor type. If one read throws, the labels after it keep their
                // old text and the labels before it keep the new values, because the catch is empty.
                this.ucRealTime_Lora_LoopEnabled0.lURValue.Text = this._service.GetVarProp(this._address, "VAR_UR_OUT_URT", "Value").ToString();
                this.ucRealTime_Lora_LoopEnabled0.lDewPoint_Value.Text = this._service.GetVarProp(this._address, "VAR_DP_OUT_URT", "Value").ToString();
                this.ucRealTime_Lora_LoopEnabled0.lDo1TypeValue.Text = this._service.GetVarProp(this._address, "VAR_DO1_TYPE", "Value").ToString();
                this.ucRealTime_Lora_LoopEnabled0.lDo1StatusValue.Text = this._service.GetVarProp(this._address, "VAR_DO1_ST_RTD", "Value").ToString();
                // lDo2StatusValue, lDI1StatusValue and lDI2StatusValue are not written here, so
                // they keep whatever text they had, including ResettaCampi's dashes.
                this.ucRealTime_Lora_LoopEnabled0.lDo2TypeValue.Text = this._service.GetVarProp(this._address, "VAR_DO2_TYPE", "Value").ToString();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Runs the base setup first, then creates every LoRa panel and registers it through
        /// AddSingleControl. The order of these calls sets the order of Tabs and of pData.Controls.
        /// Most panels receive this form in their constructor.
        /// </summary>
        protected override void AddControls()
        {
            base.AddControls();
            this.ucOverView_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucGeneric_Overview_LoRa(this);
            this.AddSingleControl(this.ucOverView_Lora);
            this.ucRealTime_Lora_LoopEnabled0 = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.uc_RealTime_LoopEn0_LoRa(this);
            this.AddSingleControl(this.ucRealTime_Lora_LoopEnabled0);
            this.ucRealTime_Lora_LoopEnabled1 = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.uc_RealTime_LoopEn1_LoRa(this);
            this.AddSingleControl(this.ucRealTime_Lora_LoopEnabled1);
            this.ucSettings_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucGeneric_Settings_LoRa(this);
            this.AddSingleControl(this.ucSettings_Lora);
            this.ucManufacturer_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucManufactorer_LoRa(this);
            this.AddSingleControl(this.ucManufacturer_Lora);
            // The output setup panel is the one constructed without a reference to this form.
            this.ucOutput_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucSetupOutput_LoRa();
            this.AddSingleControl(this.ucOutput_Lora);
            this.ucLoop_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucSetupLoop_LoRa(this);
            this.AddSingleControl(this.ucLoop_Lora);
            this.ucManufLogOn_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucManufLogin_LoRa(this);
            this.AddSingleControl(this.ucManufLogOn_Lora);
            this.ucCalPT100_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucCalibration_PT100_LoRa(this);
            this.AddSingleControl(this.ucCalPT100_Lora);
            this.ucCalURT_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucCalibration_URT_LoRa(this);
            this.AddSingleControl(this.ucCalURT_Lora);
            this.ucCalWIZ_PT100_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucCalWizard_PT100_LoRa(this);
            this.AddSingleControl(this.ucCalWIZ_PT100_Lora);
            this.ucCalWIZ_Urt_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucCalWizard_Urt_LoRa(this);
            this.AddSingleControl(this.ucCalWIZ_Urt_Lora);
            this.ucOvervAdvSet_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucOvervAdvSet_LoRa(this);
            this.AddSingleControl(this.ucOvervAdvSet_Lora);
            this.ucLoRaTx_Adv_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucLoRaTx_Adv_LoRa(this);
            this.AddSingleControl(this.ucLoRaTx_Adv_Lora);
            this.ucLoRaTx_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucLoRaTx_LoRa(this);
            this.AddSingleControl(this.ucLoRaTx_Lora);
            this.ucLoRaModule_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucLoRaModule_LoRa(this);
            this.AddSingleControl(this.ucLoRaModule_Lora);
            // ViewAdvancedSettings shows this panel.
            this.ucSettingsAdv_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucSettingsAdv_LoRa(this);
            this.AddSingleControl(this.ucSettingsAdv_Lora);
            this.ucManufactorerAdv_Lora = new CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls.ucManufactorerAdv_LoRa(this);
            this.AddSingleControl(this.ucManufactorerAdv_Lora);
        }

        /// <summary>
        /// Registers a panel in two places. Tabs is the list that ManageUserControls scans, and
        /// pData.Controls makes pData the panel's parent so that it is drawn there. Adding the same
        /// control twice puts it in Tabs twice.
        /// </summary>
        private void AddSingleControl(UserControl uc)
        {
            this.Tabs.Add(uc);
            this.pData.Controls.Add(uc);
            // Every panel starts hidden. Without this step, all of them would be drawn on top of
            // one another on pData until the first ManageUserControls call hid all but one.
            uc.Visible = false;
        }
    }
}
