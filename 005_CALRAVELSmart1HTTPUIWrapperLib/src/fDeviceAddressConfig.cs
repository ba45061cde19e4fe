/*
 * Dialog that edits a device address of the form "gateway;;device", offering gateway and device
 * IDs read through WebService_DB. Load fills both combo boxes and splits the current address into
 * them. A gateway change requeries the devices for that gateway, and ValidaCampi writes the two
 * trimmed values back in the same format.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using CALRAVEL.Nodes.Devices;



using System.Data.SqlClient;

using Microsoft.Win32;


namespace CALRAVEL.Smart1.HTTP.UI.WrapperLib
{
    public partial class fDeviceAddressConfig : DeviceAddressConfigDialog, IDisposable
    {

        #region Private Members

        private WebService_DB WEb_S_DB;
        private String[] splitString;
        private char[] sep;


        #endregion

        #region Costruttori
        public fDeviceAddressConfig()
            : base()
        { 
            InitializeComponent();
            base.IsConfiguringPort = true;

            // Places the panel 8 pixels from the bottom-right corner of the client area; this
            // needs InitializeComponent to have set the client size first.
            this.TableLayoutPanel2.Location = new Point(this.ClientSize.Width - this.TableLayoutPanel2.ClientSize.Width - 8, this.ClientSize.Height - this.TableLayoutPanel2.ClientSize.Height - 8);
        }
        #endregion

        #region Eventi

        private void fDeviceAddressConfig_Load(object sender, EventArgs e)
        {
            try
            {
                this.Text = "Configurazione Campo Ip Nodo Variabile C313";

                this.WEb_S_DB = new WebService_DB();
                this.WEb_S_DB.LoadWebServiceDb_Data();

                this.cbGateway.DataSource = this.WEb_S_DB.GatewayIdList;
                this.cbDeviceID.DataSource = this.WEb_S_DB.DeviceIdList;

                try
                {
                    this.sep = new char[2];
                    this.sep.SetValue(';', 0);
                    this.sep.SetValue(';', 1);
                    // Example: "GW1;;D7" splits into ["GW1", "", "D7"], so index 0 is the gateway
                    // and index 2 the device. With fewer than two separators, GetValue(2) throws
                    // and the inner catch leaves the device box unset.
                    this.splitString = base.Address.Split(this.sep);

                    this.cbGateway.Text = splitString.GetValue(0).ToString();
                    this.cbDeviceID.Text = splitString.GetValue(2).ToString();

                }
                catch
                { }

            }
            catch
            {
            }
        }
        #endregion

        #region Metodi

        /// <summary>
        /// Drops references to the parsing state and the database helper, runs the base disposal,
        /// then forces a collection.
        /// </summary>
        public void Dispose()
        {
            this.splitString = null;
            this.sep = null;
            this.WEb_S_DB = null;

            base.Dispose();
            GC.Collect();
        }



        #region Protected

        protected override bool ValidaCampi()
        {
            try
            {
                if (this.cbGateway.Text.Trim().Length == 0)
                {
                    MessageBox.Show("Il campo 'Gateway ID' non può essere vuoto", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return false;
                }
                else if (this.cbDeviceID.Text.Trim().Length == 0)
                {
                    MessageBox.Show("Il campo 'Device ID' non può essere vuoto", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return false;
                }

   
                // Writes the same "gateway;;device" format that the Load handler splits, so GW1
                // and D7 become "GW1;;D7".
                base.Address = this.cbGateway.Text.Trim() + ";;" + this.cbDeviceID.Text.Trim();
                return true;

            }
            catch
            {
                return false;
            }
        }


        #endregion



        #endregion

        /// <summary>
        /// Refreshes the device choices for the typed or selected gateway and selects the blank
        /// leading entry. If the gateway has no devices, the box is bound to null, SelectedIndex =
        /// 0 throws, and the catch leaves the box empty.
        /// </summary>
        private void cbGateway_SelectedValueChanged(object sender, EventArgs e)
        {
            try
            {

                this.WEb_S_DB.GetDevicesForOneGatewayId(this.cbGateway.Text);

                this.cbDeviceID.DataSource = null;
                this.cbDeviceID.DataSource = this.WEb_S_DB.DeviceIdList;
                this.cbDeviceID.SelectedIndex = 0;
            }
            catch
            { }
        }
    }
}
