/*
 * Dialog that picks a variable address from the DeviceConfig variables, narrowed to the gateway
 * and device in the node's "gateway;;device" string when it has one. Load parses that string, asks
 * WebService_DB for the matching variables and preselects the current address. ValidaCampi stores
 * the trimmed choice back.
 */
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using CALRAVEL.Nodes.Devices;



using System.Data.SqlClient;

using Microsoft.Win32;
using CALRAVEL.Smart1.HTTP.UI.WrapperLib;

namespace CALRAVEL.Smart1.HTTP.UI.WrapperLib
{ 
    public partial class fVarAddressConfig : VarAddressConfigDialog, IDisposable
    {

        #region Private Members

        private String[] splitString;
        private char[] sep;
        private WebService_DB WEb_S_DB;

        private string gatewayID;
        private string deviceID;


        #endregion

        #region Costruttori
        public fVarAddressConfig()
            : base()
        { 
            InitializeComponent();
            this.TableLayoutPanel1.Location = new Point(this.ClientSize.Width - this.TableLayoutPanel1.ClientSize.Width - 8, this.ClientSize.Height - this.TableLayoutPanel1.ClientSize.Height - 8);
        }
        #endregion

        #region Eventi

        private void fVarAddressConfig_Load(object sender, EventArgs e)
        {
            try
            {
                this.Text = "Configurazione Campo Indirizzo Variabile C313";
                this.WEb_S_DB = new WebService_DB();

                this.gatewayID = string.Empty;
                this.deviceID = string.Empty;
                // Without ";;" both IDs stay empty, which makes WebService_DB list every variable.
                // "A;;" splits into ["A", "", ""], so the empty device also falls back to all
                // variables.
                if (base.VarNodoIpString != null && base.VarNodoIpString.Length > 0 && base.VarNodoIpString.Contains(";;"))
                { 
                    this.sep = new char[2];
                    this.sep.SetValue(';', 0);
                    this.sep.SetValue(';', 1);
                    this.splitString = base.VarNodoIpString.Split(this.sep);
                    this.gatewayID = splitString.GetValue(0).ToString();
                    this.deviceID = splitString.GetValue(2).ToString();
                
                }


                // Example: "GW1;;D7" lists only the variables of gateway GW1 and device D7.
                this.WEb_S_DB.LoadWebServiceDb_Data(gatewayID, deviceID);
                // VarIdList is null when the query returns no rows, which leaves the box without a
                // data source.
                this.cbVars.DataSource = this.WEb_S_DB.VarIdList;
                
                try
                {
                    // Preselects the stored address when it matches one of the listed items.
                    this.cbVars.SelectedItem = base.VarAddress;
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

        #region Protected

        protected override bool ValidaCampi()
        {
            try
            {
                // Rejects only an empty entry; typed text that is not in the list is accepted.
                if (this.cbVars.Text.Length == 0)
                {
                    MessageBox.Show("Il campo 'Indirizzo Variabile' non può essere vuoto", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return false;
                }

                base.VarAddress = this.cbVars.Text.Trim();
                return true;

            }
            catch
            {
                return false;
            }
        }


        #endregion

        public void Dispose()
        {
            this.splitString = null;
            this.sep = null;
            this.WEb_S_DB = null;

            this.gatewayID = null;
            this.deviceID = null;

            base.Dispose();
            GC.Collect();
        }
        #endregion

 
    }
}
