/*
 * Reads the SQL Server address and login mode from the registry once per process, then queries the
 * DeviceConfig table to fill lists of gateway, device and variable IDs for the address dialogs'
 * combo boxes. Each load method opens its own connection and reads rows. It adds trimmed,
 * non-empty IDs not already present to a list, which it creates on the first row with a blank
 * leading entry. A list stays null until a row arrives, so callers may bind null when a query
 * returns nothing. Errors are swallowed, and the lists keep whatever they already held.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Microsoft.Win32;

namespace CALRAVEL.Smart1.HTTP.UI.WrapperLib
{
    /// <summary>
    /// Keeps the ID lists between calls. The load methods only append, so calling one twice on the
    /// same instance adds just the IDs not yet seen. GetDevicesForOneGatewayId is the exception: it
    /// rebuilds the device list.
    /// </summary>
    class WebService_DB : IDisposable
    {

        #region costanti
        /// <summary>
        /// SQL login part of the connection string, used only when the registry does not turn on
        /// integrated security.
        /// </summary>
        private const string LOGIN_VALUES = "User ID=app_user;Password=<password>";
        private const string INITIAL_CATALOG = "Initial Catalog=CEAMTF_WEBSERVICE";
        private const string INITIAL_CATALOG_CONFIG = "Initial Catalog=CEAMTF_CONFIG";
        #endregion


        #region membri statici
        /// <summary>
        /// Default server name, replaced by the static constructor with the registry value.
        /// </summary>
        private static string DataSource = ".\\sqlexpress2012";
        /// <summary>
        /// Stays false unless the registry holds a SqlIntegratedSecurity value. Boolean.Parse
        /// accepts "True" or "False" in any letter case and throws on anything else.
        /// </summary>
        private static bool SqlIntegratedSecurity = false;
        #endregion

        #region membri privati
        /// <summary>
        /// Built once by the static constructor and shared by every instance and every query.
        /// </summary>
        private static string ConnStr;

        private List<string> cGatewayIdList;
        private List<string> cDeviceIdList;
        private List<string> cVarIdList;

        /// <summary>
        /// Scratch fields reused by each query method; after a call they still hold the last
        /// command, reader and row values.
        /// </summary>
        string QueryStr;
        SqlCommand command;
        SqlDataReader reader;

        string devID;
        string gatID;
        string varID;
        string model;
        #endregion
        
        #region proprietà
        internal List<string> GatewayIdList
        {
            get { return cGatewayIdList; }
        }

        internal List<string> DeviceIdList
        {
            get { return cDeviceIdList; }
        }


        internal List<string> VarIdList
        {
            get { return cVarIdList; }
        }
        #endregion


        #region diversi

        /// <summary>
        /// Runs once before the class is first used. If a registry key is missing, OpenSubKey
        /// returns null and the next chained call throws, so every later use of the class fails
        /// with a TypeInitializationException.
        /// </summary>
        static WebService_DB()
        {
            RegistryKey rk;
            // A 32-bit process reads the key directly, while a 64-bit process reads it under
            // Wow6432Node, where Windows keeps the 32-bit view of the same key.
            if (Is32Bit())
            {
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
            }
            else
            {
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Wow6432Node").OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
            }
            DataSource = rk.GetValue("Data Source").ToString();
            object oInt = rk.GetValue("SqlIntegratedSecurity");
            if (oInt != null)
            {
                SqlIntegratedSecurity = Boolean.Parse(oInt.ToString());
            }

            if (SqlIntegratedSecurity)
            {
                // Integrated security uses the Windows identity of the process, so no login is
                // added; the catalog is written inline with the same value as INITIAL_CATALOG.
                ConnStr = "Data Source=" + DataSource + ";Integrated Security=SSPI;Initial Catalog=CEAMTF_WEBSERVICE";
            }
            else
            {
                ConnStr = "Data Source=" + DataSource + ";" + INITIAL_CATALOG + ";" + LOGIN_VALUES;
            }
        }

        /// <summary>
        /// IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one, so this tests the process,
        /// not the operating system.
        /// </summary>
        private static bool Is32Bit()
        {
            if (IntPtr.Size == 8)
            {
                return false;
            }
            return true;
        }



        /// <summary>
        /// Only drops references and forces a collection. No connection is held between calls,
        /// because each query disposes its own connection in a using block.
        /// </summary>
        public void Dispose()
        {
            cGatewayIdList = null;
            cDeviceIdList = null;

            QueryStr = null;
            command = null;
            reader = null;

            devID = null;
            gatID = null;
            varID = null;
            model = null;

            GC.Collect();
        }

        #endregion


        #region Metodi privati

        #region popolazione valori campi
        /// <summary>
        /// Fills the gateway and device lists from every DeviceConfig row, without clearing them
        /// first.
        /// </summary>
        internal void LoadWebServiceDb_Data()
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(ConnStr))
                {
                    // apro la connessione al database
                    try
                    {
                        connection.Open();
                    }
                    catch (Exception ex)
                    {
                        // The rethrown exception reaches the outer catch, which discards it, so an
                        // unreachable server just leaves the lists as they were.
                        throw ex;
                    }

                    #region Query popolazione date
                    QueryStr = "SELECT DC_DeviceID,DC_GatewayID,DC_VariableID,DC_Model " +
                               "FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfig]";
                    #endregion

                    command = new SqlCommand(QueryStr, connection);


                    reader = null;
                    reader = command.ExecuteReader();

                    // GetString throws on a NULL column, which ends the loop through the outer
                    // catch; rows already read stay in the lists.
                    while (reader.Read())
                    {
                        devID = reader.GetString(0).Trim();
                        gatID = reader.GetString(1).Trim();
                        varID = reader.GetString(2).Trim();
                        model = reader.GetString(3).Trim();

                        #region GatewayID

                        // Example: rows with gateways "G1", "G1" and "G2" give the list ["", "G1",
                        // "G2"]; the leading empty entry gives the combo box a blank choice.
                        if (this.cGatewayIdList == null)
                        {
                            this.cGatewayIdList = new List<string>();
                            this.cGatewayIdList.Add(string.Empty);
                        }

                        if (gatID != null && gatID.Length > 0 && !this.cGatewayIdList.Contains(gatID))
                        {
                            this.cGatewayIdList.Add(gatID);
                        }
                        #endregion

                        #region DeviceID

                        if (this.cDeviceIdList == null)
                        {
                            this.cDeviceIdList = new List<string>();
                            this.cDeviceIdList.Add(string.Empty);
                        }

                        if (devID != null && devID.Length > 0 && !this.cDeviceIdList.Contains(devID))
                        {
                            this.cDeviceIdList.Add(devID);
                        }

                        #endregion
                    }
                    reader.Close();

                    // chiudo la connessione al database
                    connection.Close();
                }

            }
            catch
            { }
        }

        /// <summary>
        /// Fills the variable list with the variables of one gateway and device pair. A null or
        /// empty value in either argument falls back to every variable in the table.
        /// </summary>
        internal void LoadWebServiceDb_Data(string gatewayID, string deviceID)
        {
            try
            {

                if (gatewayID == null || deviceID == null)
                {
                    LoadWebServiceDb_Data_AllVars();
                    return;
                }
                else if (gatewayID.Length == 0 || deviceID.Length == 0)
                {
                    LoadWebServiceDb_Data_AllVars();
                    return;
                }

                using (SqlConnection connection = new SqlConnection(ConnStr))
                {
                    // apro la connessione al database
                    try
                    {
                        connection.Open();
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }

                    #region Query popolazione date
                    // The IDs go in as command parameters rather than being joined into the SQL
                    // text.
                    QueryStr = "SELECT DC_VariableID FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfig] Where DC_GatewayID = @gatewayID And DC_DeviceID = @deviceID";
                    #endregion

                    command = new SqlCommand(QueryStr, connection);
                    command.Parameters.AddWithValue("@gatewayID", gatewayID);
                    command.Parameters.AddWithValue("@deviceID", deviceID);


                    reader = null;
                    reader = command.ExecuteReader();

                    while (reader.Read())
                    {
                        string varID = reader.GetString(0).Trim();

                        #region VariableID

                        // The list is not reset here, so variables from an earlier call on this
                        // instance stay in it.
                        if (this.cVarIdList == null)
                        {
                            this.cVarIdList = new List<string>();
                            this.cVarIdList.Add(string.Empty);
                        }

                        if (varID != null && varID.Length > 0 && !this.cVarIdList.Contains(varID))
                        {
                            this.cVarIdList.Add(varID);
                        }

                        #endregion
                    }
                    reader.Close();

                    // chiudo la connessione al database
                    connection.Close();
                }

            }
            catch
            { }
        }

        /// <summary>
        /// Same loop as the filtered overload but without a WHERE clause, so each distinct variable
        /// in DeviceConfig is listed once.
        /// </summary>
        private void LoadWebServiceDb_Data_AllVars()
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(ConnStr))
                {
                    // apro la connessione al database
                    try
                    {
                        connection.Open();
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }

                    #region Query popolazione date
                    QueryStr = "SELECT DC_VariableID FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfig]";
                    #endregion

                    command = new SqlCommand(QueryStr, connection);


                    reader = null;
                    reader = command.ExecuteReader();

                    while (reader.Read())
                    {
                        string varID = reader.GetString(0).Trim();

                        #region VariableID

                        if (this.cVarIdList == null)
                        {
                            this.cVarIdList = new List<string>();
                            this.cVarIdList.Add(string.Empty);
                        }

                        if (varID != null && varID.Length > 0 && !this.cVarIdList.Contains(varID))
                        {
                            this.cVarIdList.Add(varID);
                        }

                        #endregion
                    }
                    reader.Close();

                    // chiudo la connessione al database
                    connection.Close();
                }

            }
            catch
            { }
        }




        #endregion



        #region ritorno device per singolo gateway
        /// <summary>
        /// Rebuilds the device list for one gateway and also returns it. It returns null for an
        /// empty gateway, a failed query, or a gateway with no rows.
        /// </summary>
        internal List<string> GetDevicesForOneGatewayId(string gatewayID)
        {
            try
            {

                // A null gatewayID throws here and the catch turns it into null. An empty one
                // returns before the list is reset, so DeviceIdList keeps its previous contents.
                if (gatewayID.Length == 0)
                {
                    return null;
                }

                // Reset so the result holds only this gateway's devices; if no rows match, it
                // stays null.
                this.cDeviceIdList = null;

                using (SqlConnection connection = new SqlConnection(ConnStr))
                {
                    // apro la connessione al database
                    try
                    {
                        connection.Open();
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }

                    #region Query popolazione date
                    QueryStr = "SELECT DC_DeviceID FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfig] Where DC_GatewayID = @gatewayID";
                    #endregion

                    command = new SqlCommand(QueryStr, connection);
                    command.Parameters.AddWithValue("@gatewayID", gatewayID);


                    reader = null;
                    reader = command.ExecuteReader();

                    while (reader.Read())
                    {
                        this.devID = reader.GetString(0).Trim();

                        #region DeviceID

                        if (this.cDeviceIdList == null)
                        {
                            this.cDeviceIdList = new List<string>();
                            this.cDeviceIdList.Add(string.Empty);
                        }

                        if (this.devID != null && this.devID.Length > 0 && !this.cDeviceIdList.Contains(this.devID))
                        {
                            this.cDeviceIdList.Add(this.devID);
                        }

                        #endregion
                    }
                    reader.Close();

                    // chiudo la connessione al database
                    connection.Close();
                }

                // The returned list is the same object that DeviceIdList exposes afterwards.
                return this.cDeviceIdList;
            
            
            }
            catch
            { 
                return null;
            }
        }
        #endregion




        #endregion


    }
}
