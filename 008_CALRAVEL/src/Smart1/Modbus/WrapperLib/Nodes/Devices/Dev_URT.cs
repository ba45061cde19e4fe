/*
 * Runs one device through the Modbus driver. It builds the device's named vars, turns UI read and
 * write calls into queued tasks, and, when a task runs, sends register requests and converts the
 * returned words into display values. CreateVars fills _vars once, keyed by VARS_MODBUS_URTBB IDs;
 * ExecuteVarRead and ExecuteVarWrite pass work to var.Read and var.Write, while ReadVar and
 * WriteVar queue TaskSmart1Modbus tasks. NetRequest then runs each command: reads go through
 * ReadProcessValue, SimpleReadRequest and ReadCommands into cmd.RtnArgs, are decoded by the
 * ReturnURT_ converters and stored with SetVarValueByNetRequestEx, and block reads spread one
 * answer over several vars. Writes rebuild cmd.Args through WriteOutput before calling the driver,
 * and in simulation mode the measured vars are replaced by simulated ones and NetRequest returns
 * at once.
 */
using System;
using CALRAVEL;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Vars;
using CALRAVEL.Vars.Internal;
using CALRAVEL.Tasks;
using CALRAVEL.Exceptions;
using ZabutLegacy.Adranon;
using CALRAVEL.Modbus;
using System.Collections;
using CALRAVEL.Smart1.Modbus.WrapperLib.Tasks;
using System.Collections.Generic;
using ZabutLegacy.Calcara;
using static CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB;
using TaskCommand = CALRAVEL.Tasks.TaskCommand;
using Task = CALRAVEL.Tasks.Task;



namespace CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices
{
    /// <summary>
    /// Device subclass whose behaviour is keyed on the VARS_MODBUS_URTBB value stored in each var's
    /// Address.EnumID. Every switch below casts that int back to the enum, so a var whose EnumID is
    /// not listed in a given switch takes that switch's default branch or no branch at all.
    /// </summary>
    public class Dev_URT : Device
    {
        #region Constructors
        #endregion

        #region Base overriden

        // info about device...
        protected DEVICE_TYPE _deviceType;
        /// <summary>
        /// Holds the text of DEVICE_MODEL_URTBB.DM_URT, written by Init and returned by
        /// DeviceModel.
        /// </summary>
        protected string _deviceModel;
        /// <summary>
        /// Set to 1 by Init; nothing else in this class writes it.
        /// </summary>
        protected short _enumDeviceModel;
        /// <summary>
        /// Holds the text of DEVICE_ORIGIN_URTBB.DO_FIELD, written by Init and returned by
        /// DeviceOrigin.
        /// </summary>
        protected string _deviceOrigin;

        /// <summary>
        /// These four overrides only return the fields Init fills, so before Init runs they give
        /// the field defaults: the enum's zero value, null for the strings and 0 for the number.
        /// </summary>
        public override DEVICE_TYPE DeviceType 
        { 
            get
            {
                return _deviceType;
            }
        }

        public override string DeviceModel
        {
            get
            {
                return _deviceModel;
            }
        }

        public override short EnumDeviceModel
        {
            get
            {
                return _enumDeviceModel;
            }
        }


        public override string DeviceOrigin
        {
            get
            {
                return _deviceOrigin;
            }
        }

		public override bool Tracing
		{
			get
			{
				throw new Exception("The method or operation is not implemented.");
			}
			set
			{
				throw new Exception("The method or operation is not implemented.");
			}
		}

        /// <summary>
        /// Each read of this property calls LoadWindow and Init again, so every caller gets a
        /// freshly initialised window bound to this device; the assembly file and type are looked
        /// up by the fixed names given here.
        /// </summary>
        protected override iDeviceWindow DeviceWindowInstance
        {
            get 
            {
                iDeviceWindow deviceWindow= LoadWindow("CALRAVEL.Smart1.Modbus.UI.WrapperLib.dll", "fURTBB");
                // The device passes itself twice, once cast to each interface; if the class
                // stopped implementing either, the cast would throw InvalidCastException at this
                // point.
                deviceWindow.Init("", (IDeviceService)this, (IDeviceCallBack)this);
                return deviceWindow;
            }
        }





        /// <summary>
        /// Looks the var up by its ID string, the enum name CreateVars gave it, then starts an
        /// asynchronous read with an empty argument list. Every case, including default, makes the
        /// same call, so the switch only lists the IDs that are expected and the result is whatever
        /// var.Read returns.
        /// </summary>
        public override TaskAsyncResult ExecuteVarRead(string VarName)
		{
			Var var= Vars.get_ItemFromID(VarName);
			// Reads carry no arguments; the register request is built later from the var ID alone
			// by ReadCommands.
			ArrayList args= new ArrayList();

            // The cast needs the var found above; its EnumID is the same int CreateVars stored.
            switch ((URTBB.VARS_MODBUS_URTBB)var.Address.EnumID)
            {
                // Block IDs such as this one are read like any single var here; NetRequest does
                // the splitting into the separate vars.
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                    return var.Read(args);
                case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                    return var.Read(args);
                // IDs outside the list, such as VAR_LOOP1_MA or VAR_DO1_STATUS, reach the same
                // call.
                default:
                    return var.Read(args);
            }
		}

		/// <summary>
		/// Turns one UI value into the argument list var.Write expects. The block-write IDs arrive
		/// as a byte array that BinSerializeEx turns back into a ushort[] or float[], and each
		/// element goes into the list on its own; every other accepted ID writes the value as a
		/// single argument. IDs outside the case list send nothing and return null.
		/// </summary>
		public override TaskAsyncResult ExecuteVarWrite(string VarName, object Value)
		{
            Var var = Vars.get_ItemFromID(VarName);
			// Cast once and reused by the if-chain below to pick the block layout.
			URTBB.VARS_MODBUS_URTBB varID = (URTBB.VARS_MODBUS_URTBB)var.Address.EnumID;

            switch (varID)
            {
                
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT1_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT2_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP1_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP2_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
                case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL:
                case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                    // One case label set covers every writable ID; the if-chain then separates
                    // block writes from single-register writes.
                    ArrayList args;
                    // Both output-setup blocks carry three words, matching the ushort[3] buffer
                    // NetRequest fills for these IDs; a serialized array {1, 500, 20} becomes
                    // three list entries 1, 500 and 20.
                    if ((varID == URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT1_WRITE) || (varID == URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT2_WRITE))
                    {
                        ushort[] tempBuff = null;
                        // BytesToObject must yield a ushort[]; any other serialized type makes
                        // this cast throw InvalidCastException, which reaches the caller.
                        tempBuff = (ushort[])(BinSerializeEx.BytesToObject((byte[])Value));
                        ArrayList records = new ArrayList(3);
                        // Elements are added one by one rather than as the array, because
                        // NetRequest's write branch unboxes each argument as a ushort.
                        foreach (ushort element in tempBuff)
                        {
                            records.Add(element);
                        }
                        return var.Write(records);
                    }
                    else if ((varID == URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP1_WRITE) || (varID == URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP2_WRITE))
                    {
                        ushort[] tempBuff = null;
                        tempBuff = (ushort[])BinSerializeEx.BytesToObject((byte[])Value);
                        // The 4 is only the list's starting capacity; the list grows to hold every
                        // element of the array.
                        ArrayList records = new ArrayList(4);
                        foreach (ushort element in tempBuff)
                        {
                            records.Add(element);
                        }
                        return var.Write(records);
                    }
                    else if (varID == URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT_WRITE)
                    {
                        float[] tempBuff = null;
                        tempBuff = (float[])BinSerializeEx.BytesToObject((byte[])Value);
                        ArrayList records = new ArrayList(4);
                        foreach (float element in tempBuff)
                        {
                            records.Add(element);
                        }
                        return var.Write(records);

                    }
                    else if (varID == URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100_WRITE)
                    {
                        float[] tempBuff = null;
                        tempBuff = (float[])BinSerializeEx.BytesToObject((byte[])Value);
                        ArrayList records = new ArrayList(2);
                        foreach (float element in tempBuff)
                        {
                            records.Add(element);
                        }
                        return var.Write(records);
                    }
                    else if (varID == URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS_WRITE)
                    {
                        ushort[] tempBuff = null;
                        tempBuff = (ushort[])BinSerializeEx.BytesToObject((byte[])Value);
                        ArrayList records = new ArrayList(6);
                        foreach (ushort element in tempBuff)
                        {
                            records.Add(element);
                        }
                        return var.Write(records);
                    }
                    else
                    {
                        args = new ArrayList();
                        args.Add(Value);
                        return var.Write(args);
                    }
            }
            // Reached only for IDs outside the case list; the caller gets null instead of a
            // TaskAsyncResult.
            return null;
        }

		/// <summary>
		/// Answers a fixed set of log field names; the switch compares strings exactly, so any
		/// other name, or a name with different letter case, gives null.
		/// </summary>
		public override object GetLogVar(string Name)
		{
			switch(Name)
			{
                case "DeviceModel":
                    return "URTBB";
                case "RS485_SLAVE_ADDR":
                    // Reports the base device address, not a value read from the device register
                    // of the same name.
                    return base.Address;
                case "HW_REVISION":
                    return "_HW_REVISION";
				default:
					return null;
			}
		}

        /// <summary>
        /// Looks the var up by name, then for the listed IDs returns one of five known properties;
        /// IDs outside the list return var.Value whatever property is asked. Any exception inside,
        /// including one from the lookup, is swallowed and null is returned, so null can mean an
        /// unknown property, a failed lookup or a null value.
        /// </summary>
        public override object GetVarProp(string VarName, string PropName)
		{

			try
			{
                Var var = Vars.get_ItemFromID(VarName);

                switch ((URTBB.VARS_MODBUS_URTBB)var.Address.EnumID)
                {
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION:
                        case URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION:
                        case URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
                        case URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID:
                        case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                        case URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                            // Property names are matched exactly; an unknown name returns null.
                            switch (PropName)
                            {
                                case "VarMon":
                                    // The double cast keeps the low 16 bits as a signed number: a
                                    // VarMon that converts to 65535 as a ushort becomes -1 as a
                                    // short in the default unchecked context.
                                    return (short)(ushort)var.VarMon;
                                case "Value":
                                    return var.Value;
                                case "PolledValueAcquired":
                                    return var.PolledValueAcquired;
                                case "Interval":
                                    return var.Interval;
                                case "ValueIsValid":
                                    return var.ValueIsValid;
                                default:
                                    return null;
                            }
                        // For unlisted IDs, such as the block-write vars and VAR_PASSWORD_CTRL,
                        // PropName is ignored.
                        default:
                            return var.Value;
                }
            }
			catch
			{
			}
			// Reached only after an exception was caught above.
			return null;
		}

        /// <summary>
        /// Fills the identity fields, runs the base initialisation, then names the device after its
        /// address, so address 3 gives "URT 3".
        /// </summary>
        public override void Init(CALRAVEL.Nodes.Devices.Devices TheParent, VarAddress TheVarAddress)
        {
            // These are assigned before InitBase, so the overridden properties above already
            // return them while InitBase runs.
            _deviceType = DEVICE_TYPE.DT_WIZARD;
            _deviceModel = DEVICE_MODEL_URTBB.DM_URT.ToString();
            _enumDeviceModel = 1;
            _deviceOrigin = DEVICE_ORIGIN_URTBB.DO_FIELD.ToString();

            // Called after the identity fields are set and before Name is assigned, so any name
            // set inside InitBase is replaced by the one below.
            InitBase(TheParent, TheVarAddress);
            // compose device name by segment
            this.Name = "URT " + TheVarAddress.DeviceAddress;
        }

        public override void SetLogVar(string Name, object Value)
		{
		}

		public override void SetVarProp(string VarName, string PropName, object Value)
		{
		}

        #endregion

        #region Device abstracts

		protected override DeviceClientListener ClientListenerInstance(NetConfigPort configPort)
		{
			return null;// no listener for this device
		}

		/// <summary>
		/// Creates every var of the device in one pass. A single VarAddress instance is reused: its
		/// ID (the enum name as text) and EnumID (the enum as int) are rewritten before each
		/// _vars.Add, and the returned var gets the short-operation protocol settings, a display
		/// name and, for most setting and write vars, a value behaviour. In simulation mode the
		/// finished collection is rebuilt so the measured vars become simulated ones.
		/// </summary>
		protected override void CreateVars(VarAddress TheVarAddress)
		{
			// One VarConfig is attached to the shared address and never changed, so every var is
			// created with DataloggerSupported false.
			VarConfig varConfig= new VarConfig();
			Var var;

			// The protocol defaults come from the driver two parents up; every var below copies
			// the short-operation one.
			ProtocolConfig shortOperation= this.Parent.Parent.Driver.DefaultShortOperation;
			ProtocolConfig longOperation= this.Parent.Parent.Driver.DefaultLongOperation;
			varConfig.DataloggerSupported= false;

            //SN
            TheVarAddress.VarConfig = varConfig;
            // The ID string is what ExecuteVarRead, ExecuteVarWrite and GetVarProp look up with
            // get_ItemFromID, and EnumID is what every switch casts back, so the two must name the
            // same enum member.
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_SENSOR_SN.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_SENSOR_SN;
            // Add receives this device and the shared address; ID and EnumID must be set before
            // this call, since they are overwritten for the next var right after it.
            var = _vars.Add(this, TheVarAddress);
            // GetValuesFrom fills the new var's protocol settings from the short-operation
            // defaults.
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Sensor Serial Number";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //FW_REVISION
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_FW_REVISION.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_FW_REVISION;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Firmware Revision";

            //FD_OVERVIEW
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_OVERVIEW.ToString();
            // Block vars like this one are read as a whole; NetRequest spreads their words over
            // the single vars and then sets the block's own value to 0.
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_OVERVIEW;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Overwiew";

            //FD_REALTIME1
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_REALTIME1.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_REALTIME1;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD RealTime1";

            //FD_REALTIME2
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_REALTIME2.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_REALTIME2;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD RealTime2";

            //FD_REALTIME3
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_REALTIME3.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_REALTIME3;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            // This block gets VVB_HOLD while the other real-time blocks keep whatever behaviour
            // Add gave them.
            var.Name = "FD RealTime3";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //FD_REALTIME4
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_REALTIME4.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_REALTIME4;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD RealTime4";

            //FD_SETUP_OUTPUT
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Setup Output";


            //FD_SETUP_LOOP
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Setup Loop";

            //FD_SETTINGS
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETTINGS.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETTINGS;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Settings";

            //FD_SETUP_OUTPUT1_WRITE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT1_WRITE.ToString();
            // Write-only block: NetRequest's read switch has no case for it, so a read request
            // leaves its value as it is; like the other write blocks it gets VVB_EVENT.
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT1_WRITE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Registri Scrittura Setup Output1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //FD_SETUP_OUTPUT2_WRITE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT2_WRITE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT2_WRITE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Registri Scrittura Setup Output2";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //FD_SETUP_LOOP1_WRITE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP1_WRITE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP1_WRITE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Registri Scrittura Setup Loop1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //FD_SETUP_LOOP2_WRITE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP2_WRITE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP2_WRITE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Registri Scrittura Setup Loop2";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //FD_CAL_PT100
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_CAL_PT100.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_CAL_PT100;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Valori CAL PT100";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //FD_CAL_URT
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_CAL_URT.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_CAL_URT;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Valori CAL PT100";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //FD_CAL_URT_WRITE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_CAL_URT_WRITE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_CAL_URT_WRITE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Scrittura Valori CAL URT";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //FD_CAL_PT100_WRITE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_CAL_PT100_WRITE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_CAL_PT100_WRITE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Scrittura Valori CAL PT100";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //FD_SETTINGS_WRITE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VARS_FD_SETTINGS_WRITE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VARS_FD_SETTINGS_WRITE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "FD Scrittura Valori Settings";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //HW_REVISION
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_HW_REVISION.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_HW_REVISION;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Hardware Revision";

            //HW_MODEL
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_HW_MODEL.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_HW_MODEL;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            // HW_MODEL is filled both by its own text read and by the FD_OVERVIEW block, which
            // builds it from ten words.
            var.Name = "Modello di hardware. Stringa alfanumerica (20 char)";

            //HW_UUID
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_HW_UUID.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_HW_UUID;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Unique ID hardware (UUID microcontrollore)";

            //RS485_SLAVE_ADDR
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            // Its device value comes from a register read; GetLogVar reports base.Address under
            // the same name instead.
            var.Name = "Device ID";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //RS485_TERM_EN
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_RS485_TERM_EN.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_RS485_TERM_EN;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Abilitazione resistenza di terminazione";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //SENSOR_TYPE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_SENSOR_TYPE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_SENSOR_TYPE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Tipo Sensore";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //UR_OUT
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_UR_OUT.ToString();
            // The measured vars created from here on, together with PT100_RAW, PT100_OUT and the
            // two loop currents, are the ones the simulation block at the end replaces.
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_UR_OUT;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore di umidità media calibrata";

            //T_OUT
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_T_OUT.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_T_OUT;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore di temperatura media calibrata";

            //DP_OUT
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DP_OUT.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DP_OUT;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore Dew Point calcolato su UR_OUT e T_OUT";


            //PT100_RAW
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_PT100_RAW.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_PT100_RAW;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore di temperatura letto dal sensore PT100";

            //LOOP1_TYPE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP1_TYPE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP1_TYPE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Tipo di misura LOOP1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP1_MA
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP1_MA.ToString();
            // LOOP1_MA and LOOP2_MA are filled by the FD_REALTIME4 block as register value / 100,
            // so 1234 gives 12.34.
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP1_MA;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore scalato in mA del Loop1";

            //LOOP2_TYPE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP2_TYPE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP2_TYPE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Tipo di misura LOOP2";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP2_MA
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP2_MA.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP2_MA;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore scalato in mA del Loop2";

            //DO1_STATUS
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO1_STATUS.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO1_STATUS;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Stato dell'Uscita 1";

            //DO2_STATUS
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO2_STATUS.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO2_STATUS;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Stato dell'Uscita 2";

            //LOOP1_LOW
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP1_LOW.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP1_LOW;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            // The loop limits are read as single words and divided by 10 by the float converter,
            // while the FD_SETUP_LOOP block stores the same vars as whole words.
            var.Name = "Valore ingegneristico del Loop1 corrispondente a 4mA";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP1_HIGH
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP1_HIGH.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP1_HIGH;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore ingegneristico del Loop1 corrispondente a 20mA";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP1_BREAK
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP1_BREAK.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP1_BREAK;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Livello di break del sensore1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP2_LOW
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP2_LOW.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP2_LOW;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore ingegneristico del Loop2 corrispondente a 4mA";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP2_HIGH
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP2_HIGH.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP2_HIGH;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore ingegneristico del Loop2 corrispondente a 20mA";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP2_BREAK
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP2_BREAK.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP2_BREAK;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Livello di break del sensore2";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //DO1_TYPE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO1_TYPE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO1_TYPE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Tipo di soglia 1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //PASSWORD_CTR
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL.ToString();
            // PASSWORD_CTRL is only written: neither NetRequest's read switch nor ReadCommands has
            // a case for it.
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Registro Scrittura Password";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_EVENT);

            //DO1_THRESHOLD
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore della Soglia associata all’Uscita 1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //DO1_HYSTERESIS
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore della Isteresi associata all’Uscita 1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //DO2_TYPE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO2_TYPE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO2_TYPE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Tipo di soglia 2";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //DO2_THRESHOLD
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore della Soglia associata all’Uscita 1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //DO2_HYSTERESIS
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Valore della Isteresi associata all’Uscita 1";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //RS485_BAUDRATE
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "RS485 BAUDRATE";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //RS485_DATABITS
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_RS485_DATABITS.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_RS485_DATABITS;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Bits per dato";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //RS485_PARITY
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_RS485_PARITY.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_RS485_PARITY;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Parità";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //RS485_STOPBIT
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_RS485_STOPBIT.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_RS485_STOPBIT;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Bit di stop";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //PASSWORD_SET
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_PASSWORD_SET.ToString();
            // PASSWORD_SET is both read, through the float path, and written as a single float.
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_PASSWORD_SET;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Password Sblocco Registri Protetti";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //UR_GAIN
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_UR_GAIN.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_UR_GAIN;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Guadagno per il calcolo di UR_OUT";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //LOOP_ENABLED
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_LOOP_ENABLED.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_LOOP_ENABLED;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Abilitazione uscite 4-20 mA";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //UR_OFFSET
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_UR_OFFSET.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_UR_OFFSET;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Offset per il calcolo di UR_OUT";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //T_GAIN
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_T_GAIN.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_T_GAIN;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Guadagno per il calcolo di T_OUT";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //T_OFFSET
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_T_OFFSET.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_T_OFFSET;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Offset per il calcolo di T_OUT";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //PT100_GAIN
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_PT100_GAIN.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_PT100_GAIN;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Guadagno per il calcolo di PT100_OUT";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //PT100_OFFSET
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_PT100_OFFSET.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_PT100_OFFSET;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            var.Name = "Offset per il calcolo di PT100_OUT";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_HOLD);

            //PT100_OUT
            TheVarAddress.ID = VARS_MODBUS_URTBB.VAR_PT100_OUT.ToString();
            TheVarAddress.EnumID = (int)VARS_MODBUS_URTBB.VAR_PT100_OUT;
            var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(shortOperation);
            // PT100_OUT is created last, so every var exists before the simulation check below
            // rebuilds the collection.
            var.Name = "Valore di temperatura PT100 calibrata";

            // When simulating, the device's measured vars are the core's simulated ones, with the
            // same settings, so that the node's simulator generates them. The others hold what the
            // simulated model, an RTD-BB-A, reports: a PT100 sensor with its loops off.
            if (TheVarAddress.NetConfig.Simulating)
            {
                // The original collection is kept as the loop source while _vars is replaced, so
                // the loop never adds to the collection it is walking.
                CALRAVEL.Vars.Vars plain = _vars;
                _vars = new CALRAVEL.Vars.Vars();
                // Only IDs in this array are replaced; an ID listed here but never created above
                // is simply never met in the loop.
                VARS_MODBUS_URTBB[] measured = { VARS_MODBUS_URTBB.VAR_UR_OUT, VARS_MODBUS_URTBB.VAR_T_OUT, VARS_MODBUS_URTBB.VAR_DP_OUT,
                    VARS_MODBUS_URTBB.VAR_PT100_RAW, VARS_MODBUS_URTBB.VAR_PT100_OUT, VARS_MODBUS_URTBB.VAR_LOOP1_MA, VARS_MODBUS_URTBB.VAR_LOOP2_MA };
                foreach (Var v in plain)
                {
                    // IndexOf gives -1 when the ID is not in the array, and such vars move across
                    // as the same objects.
                    if (Array.IndexOf(measured, (VARS_MODBUS_URTBB)v.Address.EnumID) < 0)
                    {
                        _vars.Add(v);
                        continue;
                    }
                    // The replacement is built on the original's address and then copies its
                    // protocol settings, name and value behaviour, so lookups by ID or EnumID find
                    // it just as before.
                    CALRAVEL.Simulate.Vars.SimVarAnalog simulated = new CALRAVEL.Simulate.Vars.SimVarAnalog(this, v.Address);
                    simulated.ProtocolConfig.GetValuesFrom(v.ProtocolConfig);
                    simulated.Name = v.Name;
                    ((iVarToDriver)simulated).SetVarValueBehaviour(v.ValueBehaviour);
                    _vars.Add(simulated);
                }
                // Set after the rebuild so the values land on vars in the new collection; while
                // simulating, NetRequest returns before its read branch, so no device read
                // replaces these three values.
                SetVarValueByNetRequestEx((int)VARS_MODBUS_URTBB.VAR_HW_MODEL, "RTD-BB-A");
                SetVarValueByNetRequestEx((int)VARS_MODBUS_URTBB.VAR_SENSOR_TYPE, "PT100");
                SetVarValueByNetRequestEx((int)VARS_MODBUS_URTBB.VAR_LOOP_ENABLED, "Disattiva");
            }
		}

		/// <summary>
		/// Runs one queued task command against the driver. Reads pick a ReadProcessValue overload
		/// by the form the answer is decoded from (float list, word list or text list), decode it
		/// and store the result with SetVarValueByNetRequestEx; block reads set several vars from
		/// fixed word positions. Writes copy command.Args into a typed buffer, send it through
		/// WriteOutput and then store the written value on the var. Actions other than TA_READ,
		/// TA_READ_POLLING and TA_WRITE do nothing.
		/// </summary>
		protected override void NetRequest(TaskCommandEventArgs args)
		{
			// The command's Var, Action, Args and RtnArgs drive everything below; Args is
			// overwritten by each request sent.
			TaskCommand command= (TaskCommand)args.Command;
			// When simulating, a request sends nothing and leaves the value the node's simulator
			// gave the var.
			if (command.Var.Address.NetConfig.Simulating) return;
            // One result list per ReadProcessValue overload; each branch fills only the list it
            // uses, and all three start empty for every command.
            List<float> processValues = new List<float>();
            List<string> processStringValues = new List<string>();
            List<ushort> processWordValues = new List<ushort>();
            // The var's EnumID, cast back to the enum, selects every branch below.
            URTBB.VARS_MODBUS_URTBB varID = (URTBB.VARS_MODBUS_URTBB)command.Var.Address.EnumID;
            // offset is the next free slot when command.Args is copied into a write buffer.
            int offset = 0;
            ushort[] ptrWriteBuffer;
            float[] ptrWriteFloatBuffer;

            // TA_READ and TA_READ_POLLING share one path, so polled and one-off reads decode the
            // same way.
            switch(command.Action)
			{
				case TASK_ACTION.TA_READ:
				case TASK_ACTION.TA_READ_POLLING:
                    switch (varID)
                    {
                       
                        // These IDs are read as one float and scaled by
                        // ReturnURT_FloatValuesFromRegisters: divided by 10 for the signed
                        // outputs, PT100_RAW, thresholds, hysteresis and loop limits, by 100 for
                        // the loop currents, mapped to a bit rate for the baud code, and passed
                        // through for the rest.
                        case URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION:
                        case URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION:
                        case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_MA:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                        case URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                        case URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
                        case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                            // The converter reads only element 0 of the list filled here.
                            ReadProcessValue(command, varID, processValues);
                            // The target var is found by the FullAddress of the command's own var,
                            // whereas the block cases below address vars by enum ID.
                            SetVarValueByNetRequestEx(_vars[command.Var.Address.FullAddress], ReturnURT_FloatValuesFromRegisters(varID, processValues));
                            break;

                        // The UUID comes back as words and is shown as their decimal values joined
                        // by dots.
                        case URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID:
                            ReadProcessValue(command, varID, processWordValues);
                            String tempVal = string.Empty;
                            // Words 4660, 22136 and 1 give "4660.22136.1." here and "4660.22136.1"
                            // once the trailing dot is cut below.
                            for (int i = 0; i < processWordValues.Count; i += 1)
                            {
                                tempVal += processWordValues[i].ToString() + ".";
                                
                            }

                            // With no words the text stays empty, LastIndexOf returns -1 and
                            // Substring throws ArgumentOutOfRangeException.
                            tempVal = tempVal.Substring(0, tempVal.LastIndexOf("."));
                            // The UUID text is stored by enum ID rather than through the command's
                            // var.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID, tempVal);

                            break;

                        // A direct status read stores the raw number, while the FD_REALTIME1 block
                        // stores "ON" or "OFF" for the same var.
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS:
                            ReadProcessValue(command, varID, processValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS, processValues[0]);
                            break;
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS:
                            ReadProcessValue(command, varID, processValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS, processValues[0]);
                            break;

                        // Coded settings: the number read is turned into a label by the float-list
                        // string converter, so parity 2 gives "PARI", and a code it does not know
                        // is shown as the number itself.
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                        case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                        case URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
                            ReadProcessValue(command, varID, processValues);
                            SetVarValueByNetRequestEx(_vars[command.Var.Address.FullAddress], ReturnURT_StringValuesFromRegisters(varID, processValues));
                            break;

                        // These two come back from the driver as text and take the string-list
                        // path unchanged.
                        case URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
                        case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                            ReadProcessValue(command, varID, processStringValues);
                            SetVarValueByNetRequestEx(_vars[command.Var.Address.FullAddress], ReturnURT_StringValuesFromRegisters(varID, processStringValues));
                            break;


                        // Overview block: word 0 is the firmware revision, word 4 the hardware
                        // revision and words 5 to 14 the model text, so the answer needs at least
                        // 15 words or the indexing throws ArgumentOutOfRangeException.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW:
                            ReadProcessValue(command, varID, processWordValues);
                            // Both revisions are stored as raw words here, with no scaling.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION, processWordValues[0]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION, processWordValues[4]);
                            String readVal = string.Empty;
                            // Each word becomes one character by its code, so 85 gives 'U'; ten
                            // words always give ten characters, and a word of 0 gives a NUL
                            // character.
                            for (int i = 5; i <= 14; i++)
                            {
                                readVal += Convert.ToChar(processWordValues[i]);
                            }
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL, readVal);
                            // The block var itself is reset to 0 after its parts are stored; every
                            // block case below ends the same way.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW, 0);
                            break;
                        // Real-time block read through the float path: index 0 is humidity, 4
                        // temperature, 5 dew point, 7 calibrated PT100, and 10 and 11 the two
                        // output states, so at least 12 values are needed.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1:
                            ReadProcessValue(command, varID, processValues);
                            // Each value goes through the single-float converter, which truncates
                            // it to a signed 16-bit number and divides by 10, so 512 gives 51.2.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT, processValues[0]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_T_OUT, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_T_OUT, processValues[4]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT, processValues[5]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT, processValues[7]));
                            // Any value above 0 counts as ON, so 1 and 255 both give "ON" and only
                            // 0 gives "OFF".
                            if (processValues[10] > 0)
                                SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS, "ON");
                            else
                                SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS, "OFF");
                            if (processValues[11] > 0)
                                SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS, "ON");
                            else
                                SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS, "OFF");
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1, 0);
                            break;
                        // Words 0 and 4 are the types of outputs 1 and 2; the words in between are
                        // read but not stored by this case.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2:
                            ReadProcessValue(command, varID, processWordValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE, processWordValues[0]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE, processWordValues[4]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2, 0);
                            break;
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3:
                            ReadProcessValue(command, varID, processWordValues);
                            // Words 0 and 4 carry the loop 1 and loop 2 types, decoded with the
                            // same labels as the FD_SETUP_LOOP block.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE, processWordValues[0]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE, processWordValues[4]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3, 0);
                            break;
                        // Loop currents are hundredths of a mA: 1234 / 100.00 gives 12.34, rounded
                        // to two places as a double.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4:
                            ReadProcessValue(command, varID, processWordValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA, Math.Round(processWordValues[0] / 100.00, 2));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_MA, Math.Round(processWordValues[1] / 100.00, 2));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4, 0);
                            break;
                        // Output setup: words 0 to 2 are type, threshold and hysteresis of output
                        // 1, words 4 to 6 the same for output 2, so at least 7 words are needed;
                        // threshold and hysteresis are stored as the raw word values.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT:
                            ReadProcessValue(command, varID, processWordValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE, processWordValues[0]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE, processWordValues[4]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD, processWordValues[1]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD, processWordValues[5]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS, processWordValues[2]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS, processWordValues[6]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT, 0);
                            break;
                        // Loop setup: words 0 to 3 are type, low, high and break of loop 1, words
                        // 4 to 7 the same for loop 2; the words are whole numbers, so Math.Round
                        // leaves them unchanged and stores them as doubles.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP:
                            ReadProcessValue(command, varID, processWordValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE, processWordValues[0]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW, Math.Round((float)processWordValues[1], 0));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH, Math.Round((float)processWordValues[2], 0));
                            // Break code 0 gives "3.5mA", 1 gives "21.5mA", and any other code its
                            // number as text.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK, processWordValues[3]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE, processWordValues[4]));
                            // Math.Round without a digit count rounds to a whole number, the same
                            // as the loop 1 calls with 0 digits.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW, Math.Round((float)processWordValues[5]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH, Math.Round((float)processWordValues[6]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK, processWordValues[7]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP, 0);
                            break;
                        // Settings block: address, baud code, data bits, parity code, stop-bit
                        // code and termination flag in words 0 to 5; only the coded words become
                        // labels, so baud code 2 gives "9600".
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS:
                            ReadProcessValue(command, varID, processWordValues);
                            // Slave address, data bits and termination are stored as raw words.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR, processWordValues[0]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE, processWordValues[1]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS, processWordValues[2]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY, processWordValues[3]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT, processWordValues[4]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN, processWordValues[5]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS, 0);
                            break;
                        // Each float spans two words, with the lower-indexed word passed as Data1
                        // to ConvertDWord2Single.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100:
                            ReadProcessValue(command, varID, processWordValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN, ConvertDWord2Single(processWordValues[0], processWordValues[1]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET, ConvertDWord2Single(processWordValues[2], processWordValues[3]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100, 0);
                            break;
                        // Four floats in eight words: humidity gain and offset, then temperature
                        // gain and offset.
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT:
                            ReadProcessValue(command, varID, processWordValues);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN, ConvertDWord2Single(processWordValues[0], processWordValues[1]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET, ConvertDWord2Single(processWordValues[2], processWordValues[3]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN, ConvertDWord2Single(processWordValues[4], processWordValues[5]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET, ConvertDWord2Single(processWordValues[6], processWordValues[7]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT, 0);
                            break;
                    }
                    break;
				// Every write case follows the same order: copy the arguments, send them, then
				// store the sent value on the var without reading it back.
				case TASK_ACTION.TA_WRITE:
                    switch (varID)
                    {
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT1_WRITE:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT2_WRITE:
                            // The arguments are copied into the buffer before WriteOutput, because
                            // WriteOutput clears command.Args and puts the ID and buffer in their
                            // place.
                            offset = 0;
                            ptrWriteBuffer = new ushort[3];
                            // Each entry must be a boxed ushort, as ExecuteVarWrite produces; more
                            // than three entries throw IndexOutOfRangeException, and fewer leave
                            // the remaining slots at 0.
                            foreach (object item in command.Args)
                            {
                                ptrWriteBuffer[offset] = (ushort)item;
                                offset += 1;
                            }
                            WriteOutput(varID, ptrWriteBuffer, command);
                            // The var takes the buffer that was sent; the device value is not read
                            // back here.
                            SetVarValueByNetRequestEx(command.Var, ptrWriteBuffer);
                            break;
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP1_WRITE:
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP2_WRITE:
                            offset = 0;
                            // Four-word buffer for the loop blocks, with the same copy rules as
                            // above.
                            ptrWriteBuffer = new ushort[4];
                            foreach (object item in command.Args)
                            {
                                ptrWriteBuffer[offset] = (ushort)item;
                                offset += 1;
                            }
                            WriteOutput(varID, ptrWriteBuffer, command);
                            SetVarValueByNetRequestEx(command.Var, ptrWriteBuffer);
                            break;
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT_WRITE:
                            offset = 0;
                            // Entries are unboxed with a float cast, so a boxed double throws
                            // InvalidCastException; more than four entries overflow the buffer.
                            ptrWriteFloatBuffer = new float[4];
                            foreach (object item in command.Args)
                            {
                                ptrWriteFloatBuffer[offset] = (float)item;
                                offset += 1;
                            }
                            WriteOutput(varID, ptrWriteFloatBuffer, command);
                            SetVarValueByNetRequestEx(command.Var, ptrWriteFloatBuffer);
                            break;
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100_WRITE:
                            offset = 0;
                            // Two-float buffer for PT100 calibration; a third entry throws
                            // IndexOutOfRangeException.
                            ptrWriteFloatBuffer = new float[2];
                            foreach (object item in command.Args)
                            {
                                ptrWriteFloatBuffer[offset] = (float)item;
                                offset += 1;
                            }
                            WriteOutput(varID, ptrWriteFloatBuffer, command);
                            SetVarValueByNetRequestEx(command.Var, ptrWriteFloatBuffer);
                            break;
                        case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS_WRITE:
                            offset = 0;
                            // Six-word buffer for the settings block, filled in the order
                            // NetRequest decodes it on read.
                            ptrWriteBuffer = new ushort[6];
                            foreach (object item in command.Args)
                            {
                                ptrWriteBuffer[offset] = (ushort)item;
                                offset += 1;
                            }
                            WriteOutput(varID, ptrWriteBuffer, command);
                            SetVarValueByNetRequestEx(command.Var, ptrWriteBuffer);
                            break;

                        case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                            // The serial number is written as text; a first argument that is not a
                            // string throws InvalidCastException.
                            string strWrite = (string)command.Args[0];
                            WriteOutput(varID, strWrite, command);
                            SetVarValueByNetRequestEx(command.Var, strWrite);
                            break;

                        // Every other writable ID sends one float. Convert.ToSingle accepts any
                        // IConvertible, so a boxed ushort 5 becomes 5f and the string "12.5" is
                        // parsed with the current culture; the value is sent without scaling.
                        default:
                            float writeOutput = Convert.ToSingle(command.Args[0]);
                            WriteOutput(varID, writeOutput, command);
                            SetVarValueByNetRequestEx(command.Var, writeOutput);
                            break;
                    }

                    break;
			}
		}

        #endregion

        #region URT Conversion (Registers to Actual Value - Actual Value to Registers)

        /// <summary>
        /// Turns the first value of a read into the display number for VarID. Signed outputs,
        /// PT100_RAW, thresholds, hysteresis and loop limits are truncated to Int16 and divided by
        /// 10, loop currents are divided by 100, baud codes 0 to 6 become bit rates, and any other
        /// ID passes through unchanged. Cases that break rather than return reach the final return.
        /// </summary>
        private float ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_URTBB VarID, List<float> RegistersValues)
        {
            // -1 is only a starting value; every path either sets retValue or returns directly.
            float retValue = -1;
            double roundedValue = -1;
            Int16 sintValue = -1;

            try
            {
                switch (VarID)
                {
                    case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                        // The code is matched as text, so a whole-number float 3 gives "3" and
                        // maps to 19200, while 3.5 or 7 fall to the default and come back
                        // unchanged.
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = (float)2400;
                                break;
                            case "1":
                                retValue = (float)4800;
                                break;
                            case "2":
                                retValue = (float)9600;
                                break;
                            case "3":
                                retValue = (float)19200;
                                break;
                            case "4":
                                retValue = (float)38400;
                                break;
                            case "5":
                                retValue = (float)57600;
                                break;
                            case "6":
                                retValue = (float)115200;
                                break;
                            default:
                                return RegistersValues[0];
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                    case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                    case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
                        // Casting to Int16 drops any fraction before dividing, so 235.7 becomes
                        // 235 and then 23.5.
                        sintValue = (Int16)RegistersValues[0];
                        retValue = sintValue / 10f;
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_MA:
                        // RegistersValues[0] is a float, so dividing by 100 keeps the fraction:
                        // 1234 gives 12.34, then rounding to two places.
                        roundedValue = Math.Round((float)(RegistersValues[0] / 100), 2);
                        return (float)roundedValue;
                    case URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                        // The Int16 value is divided by 10 as a float, which keeps the fraction.
                        // 235 gives 23.5 and -235 gives -23.5.
                        sintValue = (Int16)RegistersValues[0];
                        return (sintValue / 10f);
                    // Default covers the revisions, address, data bits, termination, gains,
                    // offsets and password: the raw value is returned.
                    default:
                        retValue = RegistersValues[0];
                        return retValue;
                }
            }
            catch
            {
                // With an empty list the index above throws and this read of element 0 throws
                // again, so the exception reaches the caller.
                retValue = RegistersValues[0];
                return retValue;
            }

            return retValue;
        }

        /// <summary>
        /// Single-value version used by the real-time block: the four measured outputs are
        /// truncated to Int16 and divided by 10, so 512 gives 51.2, and any other ID is returned
        /// unchanged.
        /// </summary>
        private float ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_URTBB VarID, float RegistersValues)
        {
            float retValue = -1;
            Int16 sintValue = -1;

            try
            {
                switch (VarID)
                {
                    case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                    case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                    case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
                        // The cast truncates toward zero before dividing, so 512.9 still gives
                        // 51.2.
                        sintValue = (Int16)RegistersValues;
                        retValue = sintValue / 10f;
                        break;
                    default:
                        retValue = RegistersValues;
                        break;
                }
            }
            catch
            {
                retValue = RegistersValues;
                return retValue;
            }

            return retValue;
        }

        private UInt16 ConvertShort2Word(Int16 Data)
        {
            byte[] data1 = BitConverter.GetBytes((Int16)Data);
            UInt16 converted = BitConverter.ToUInt16(data1, 0);
            return converted;
        }

        /// <summary>
        /// Word version used by the block reads: maps output type, loop type, break level, baud,
        /// parity and stop-bit codes to labels. Unknown codes return the number as text, and an ID
        /// with no case here returns the empty string rather than the number.
        /// </summary>
        private string ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB VarID, UInt16 regValue)
        {
            string retValue = string.Empty;
                switch (VarID)
                {
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                        // Codes 0 to 8 follow the order of the DO1_2_TYPE members listed, so 5
                        // gives the text of DEWPOINT_HIGH.
                        switch (regValue.ToString())
                        {
                            case "0":
                                retValue = DO1_2_TYPE.DISABLED.ToString();
                                break;
                            case "1":
                                retValue = DO1_2_TYPE.UR_HIGH.ToString();
                                break;
                            case "2":
                                retValue = DO1_2_TYPE.UR_LOW.ToString();
                                break;
                            case "3":
                                retValue = DO1_2_TYPE.TEMP_HIGH.ToString();
                                break;
                            case "4":
                                retValue = DO1_2_TYPE.TEMP_LOW.ToString();
                                break;
                            case "5":
                                retValue = DO1_2_TYPE.DEWPOINT_HIGH.ToString();
                                break;
                            case "6":
                                retValue = DO1_2_TYPE.DEWPOINT_LOW.ToString();
                                break;
                            case "7":
                                retValue = DO1_2_TYPE.PT100_HIGH.ToString();
                                break;
                            case "8":
                                retValue = DO1_2_TYPE.PT100_LOW.ToString();
                                break;
                            default:
                                return regValue.ToString();
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                        switch (regValue.ToString())
                        {
                            case "0":
                                retValue = LOOP1_2_TYPE.DISABLED.ToString();
                                break;
                            case "1":
                                retValue = LOOP1_2_TYPE.UR.ToString();
                                break;
                            case "2":
                                retValue = LOOP1_2_TYPE.TEMP.ToString();
                                break;
                            case "3":
                                // Only this label has its underscore replaced, so code 3 shows
                                // "DEW POINT" while the others keep the enum name as it is.
                                retValue = LOOP1_2_TYPE.DEW_POINT.ToString().Replace("_", " ");
                                break;
                            case "4":
                                retValue = LOOP1_2_TYPE.PT100_OUT.ToString();
                                break;
                            default:
                                return regValue.ToString();
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                        switch (regValue.ToString())
                        {
                            case "0":
                                retValue = "3.5mA";
                                break;
                            case "1":
                                retValue = "21.5mA";
                                break;
                            default:
                                return regValue.ToString();
                        }
                        break;
                    // Baud codes give the bit rate as text, so 4 gives "38400"; the float
                    // converter gives the same rate as a number.
                    case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                        switch (regValue.ToString())
                        {
                            case "0":
                                retValue = "2400";
                                break;
                            case "1":
                                retValue = "4800";
                                break;
                            case "2":
                                retValue = "9600";
                                break;
                            case "3":
                                retValue = "19200";
                                break;
                            case "4":
                                retValue = "38400";
                                break;
                            case "5":
                                retValue = "57600";
                                break;
                            case "6":
                                retValue = "115200";
                                break;
                            default:
                                return regValue.ToString();
                        }
                        break;
                    // Same labels as the float-list version, so a parity read alone and one from
                    // the settings block show the same text.
                    case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                        switch (regValue.ToString())
                        {
                            case "0":
                                retValue = "NO PARITY";
                                break;
                            case "1":
                                retValue = "DISPARI";
                                break;
                            case "2":
                                retValue = "PARI";
                                break;
                            default:
                                return regValue.ToString();
                        }
                        break;
                    // Stop-bit code 1 gives "1.5"; the label is text, not a number.
                    case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                        switch (regValue.ToString())
                        {
                            case "0":
                                retValue = "1";
                                break;
                            case "1":
                                retValue = "1.5";
                                break;
                            case "2":
                                retValue = "2";
                                break;
                            default:
                                return regValue.ToString();
                        }
                        break;
                }

            // Reached after a known code was mapped, or with the empty string when VarID has no
            // case.
            return retValue;
        }

        /// <summary>
        /// Float-list version used for single coded reads; it adds VAR_LOOP_ENABLED and
        /// VAR_SENSOR_TYPE to the codes of the word version, has no baud case, and returns the
        /// number as text for any other ID or code.
        /// </summary>
        private string ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB VarID, List<float> RegistersValues)
        {
            string retValue = string.Empty;
     
            try
            {
                switch (VarID)
                {
                    case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                        // The float is matched by its text, so 1 gives "1" and maps to "1.5",
                        // while 1.5 misses every case and comes back as "1.5" unchanged.
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = "1";
                                break;
                            case "1":
                                retValue = "1.5";
                                break;
                            case "2":
                                retValue = "2";
                                break;
                            default:
                                return RegistersValues[0].ToString();
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
                        // Code 0 gives "Disattiva", the same text the simulation stores on this
                        // var in CreateVars.
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = "Disattiva";
                                break;
                            case "1":
                                retValue = "Attiva";
                                break;
                            default:
                                return RegistersValues[0].ToString();
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = "3.5mA";
                                break;
                            case "1":
                                retValue = "21.5mA";
                                break;
                            default:
                                return RegistersValues[0].ToString();
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                    case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = DO1_2_TYPE.DISABLED.ToString();
                                break;
                            case "1":
                                retValue = DO1_2_TYPE.UR_HIGH.ToString();
                                break;
                            case "2":
                                retValue = DO1_2_TYPE.UR_LOW.ToString();
                                break;
                            case "3":
                                retValue = DO1_2_TYPE.TEMP_HIGH.ToString();
                                break;
                            case "4":
                                retValue = DO1_2_TYPE.TEMP_LOW.ToString();
                                break;
                            case "5":
                                retValue = DO1_2_TYPE.DEWPOINT_HIGH.ToString();
                                break;
                            case "6":
                                retValue = DO1_2_TYPE.DEWPOINT_LOW.ToString();
                                break;
                            case "7":
                                retValue = DO1_2_TYPE.PT100_HIGH.ToString();
                                break;
                            case "8":
                                retValue = DO1_2_TYPE.PT100_LOW.ToString();
                                break;
                            default:
                                return RegistersValues[0].ToString();
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = "NO PARITY";
                                break;
                            case "1":
                                retValue = "DISPARI";
                                break;
                            case "2":
                                retValue = "PARI";
                                break;
                            default:
                                return RegistersValues[0].ToString();
                        }
                        break;
                    // Sensor code 2 gives "PT100", matching the text the simulation stores on this
                    // var.
                    case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = "Urt Singola";
                                break;
                            case "1":
                                retValue = "Urt Doppia";
                                break;
                            case "2":
                                retValue = "PT100";
                                break;
                            default:
                                return RegistersValues[0].ToString();
                        }
                        break;
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                    case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                        switch (RegistersValues[0].ToString())
                        {
                            case "0":
                                retValue = LOOP1_2_TYPE.DISABLED.ToString();
                                break;
                            case "1":
                                retValue = LOOP1_2_TYPE.UR.ToString();
                                break;
                            case "2":
                                retValue = LOOP1_2_TYPE.TEMP.ToString();
                                break;
                            case "3":
                                retValue = LOOP1_2_TYPE.DEW_POINT.ToString().Replace("_", " ");
                                break;
                            case "4":
                                retValue = LOOP1_2_TYPE.PT100_OUT.ToString();
                                break;
                            default:
                                return RegistersValues[0].ToString();
                        }
                        break;
                    // IDs without a case here come back as the number's text, unlike the word
                    // version, which returns the empty string.
                    default:
                        return RegistersValues[0].ToString();
                }
            }
            catch
            {
                return RegistersValues[0].ToString();
            }
    

            return retValue;
        }

        /// <summary>
        /// Text version for the model and serial number: both cases, and every other ID, return the
        /// first string of the list, so the switch does not change the result.
        /// </summary>
        private string ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_URTBB VarID, List<string> RegistersValues)
        {
            string retValue = string.Empty;


            try
            {
                switch (VarID)
                {
                    case URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
                    case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                        String value = Convert.ToString(RegistersValues[0]);
                        return value.ToString();

                    default:
                        return RegistersValues[0].ToString();
                }
            }
            catch
            {
                return RegistersValues[0].ToString();
            }
        }
        #endregion

        #region Driver Operation external
        /// <summary>
        /// Replaces the command's arguments with the var ID followed by the value, then passes the
        /// command to the driver. The four overloads differ only in the value type the driver
        /// receives: one float, a ushort array, a float array or a string.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_URTBB varID, float Output, TaskCommand cmd)
        {
            // Clearing first matters: NetRequest has already copied the old arguments into its
            // buffer, and the driver should see only the ID and value added here.
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));   // execute Task
        }

        /// <summary>
        /// Word-array form, used by the output, loop and settings blocks.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_URTBB varID, UInt16[] Output, TaskCommand cmd)
        {
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));   // execute Task
        }
        /// <summary>
        /// Float-array form, used by the two calibration blocks.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_URTBB varID, float[] Output, TaskCommand cmd)
        {
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));   // execute Task
        }

        /// <summary>
        /// Text form, used only for VAR_SENSOR_SN.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_URTBB varID, string Output, TaskCommand cmd)
        {
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));   // execute Task
        }
        #endregion

        #region Driver Operation internal
        /// <summary>
        /// Word version: single-register IDs read one word and return at once, while block IDs read
        /// and then copy the whole UInt16[] answer into processValue. The driver must place a boxed
        /// UInt16 or a UInt16[] in RtnArgs[0] to match.
        /// </summary>
        private void ReadProcessValue(TaskCommand cmd, URTBB.VARS_MODBUS_URTBB VarID, List<UInt16> processValue)
        {
            UInt16[] tempValues = null;
            switch (VarID)
            {
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT, cmd);
                    // An unboxing cast needs the boxed type to be exactly UInt16; a boxed int or
                    // short here throws InvalidCastException.
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    return;
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_T_OUT, cmd);
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    return;
                case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT, cmd);
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    return;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS, cmd);
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    return;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS, cmd);
                    processValue.Add(((UInt16)cmd.RtnArgs[0]));
                    return;
                // Block IDs break rather than return, so they reach the array copy below.
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT, cmd);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID, cmd);
                    break;
            }
            // An ID with no case above sends no request and copies whatever RtnArgs[0] already
            // holds.
            tempValues = (UInt16[])cmd.RtnArgs[0];
            foreach (UInt16 item in tempValues)
            {
                processValue.Add(item);
            }
        }

        /// <summary>
        /// Float version: each ID sends one read and appends the answer as one float, except
        /// FD_REALTIME1, whose UInt16[] answer is appended word by word. The unboxing casts fix
        /// what the driver must return: a boxed float for most IDs, a short for PT100_RAW and a
        /// UInt16 for the loop limits. An ID with no case adds nothing, and the caller's read of
        /// element 0 then throws.
        /// </summary>
        private void ReadProcessValue(TaskCommand cmd, URTBB.VARS_MODBUS_URTBB VarID, List<float> processValue)
        {
            switch (VarID)
            {
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW, cmd);
                    // The short is unboxed first and then widened, so a reading of -235 stays
                    // -235.0.
                    processValue.Add((float)(short)cmd.RtnArgs[0]);
                    break;
                // HW_MODEL also has a text-list case; NetRequest uses that one.
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_T_OUT, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH, cmd);
                    // Unboxed as UInt16 and widened to float, unlike most of the neighbouring
                    // cases.
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    break;               
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW, cmd);
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH, cmd);
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW, cmd);
                    processValue.Add((UInt16)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_MA:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_MA, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN, cmd);
                    processValue.Add((float)cmd.RtnArgs[0]);
                    break;
                // Every word is widened unchanged, so 235 becomes 235.0 before NetRequest picks
                // its positions.
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1:
                    SimpleReadRequest(URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1, cmd);
                    UInt16[] tempArray= null;
                    tempArray= (UInt16[])cmd.RtnArgs[0];
                    foreach (var item in tempArray)
                    {
                        processValue.Add((float)item);
                    }
                    break;
            }
        }

        /// <summary>
        /// Text version for the model, serial number and LOOP2_BREAK; any other ID sends no request
        /// and adds nothing.
        /// </summary>
        private void ReadProcessValue(TaskCommand cmd,URTBB.VARS_MODBUS_URTBB VarID, List<string> processValue)
{
            switch (VarID)
            {
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
                    SimpleReadRequest(VarID, cmd);
                    // The answer is unboxed as a string; any other type throws
                    // InvalidCastException.
                    processValue.Add((string)cmd.RtnArgs[0]);
                    break;
            }
}

        /// <summary>
        /// Sends one read: the command's arguments are replaced by the action list from
        /// ReadCommands, and every caller takes the answer from cmd.RtnArgs right after this
        /// returns.
        /// </summary>
        private void SimpleReadRequest(URTBB.VARS_MODBUS_URTBB varID, TaskCommand cmd)
        {
            cmd.Args.Clear();
            // ReadCommands throws for IDs it does not know, before anything reaches the driver.
            cmd.Args.Add(ReadCommands(varID));
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));   // execute Task
        }
        #endregion

        #region Variables reading/writing commands
        /// <summary>
        /// Builds the read action list for an ID: every readable ID gets one action of type
        /// CWST_FC3, and the method returns the Parent of the action Add gave back. IDs with no
        /// case, such as the write blocks and VAR_PASSWORD_CTRL, throw CALRAVELException.
        /// </summary>
        private PRITAVIKActions ReadCommands(URTBB.VARS_MODBUS_URTBB varID)
        {
            PRITAVIKActions commands = new PRITAVIKActions();
            PRITAVIKAction ca;
            switch (varID)
            {
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT:
                case URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION:
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION:
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
                case URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID:
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
                case URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_MA:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
                case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                    // Nothing in the list built here depends on varID; each readable ID gets the
                    // same single action type.
                    ca = commands.Add(PRITAVIKActionType.CWST_FC3);
                    break;
                default:
                    throw new CALRAVELException(CALRAVEL_ERR.CalraVel_Err_CallFailed, "ReadCommands: Unknown VarID");
            }
            return ca.Parent;
        }

        #endregion
       

        #region Task End protocol

        /// <summary>
        /// Returns true for any pair of read tasks.
        /// </summary>
        protected override bool ReadTasksAreLinked(Task task1, Task task2)
        {
            return true;
        }

        /// <summary>
        /// Queues a TA_READ TaskSmart1Modbus for the var with the given arguments at normal
        /// priority and returns the pending result; the driver is taken from the parent's parent.
        /// </summary>
        protected override TaskAsyncResult ReadVar(Var var, ArrayList args)
        {
            TaskSmart1Modbus task= new TaskSmart1Modbus(TASK_ACTION.TA_READ, _parent.Parent.Driver, this, var, args);
            // TP_NORMAL is used for reads and writes alike.
            TaskAsyncResult result= this.TaskAdd(task, TASK_PRIORITY.TP_NORMAL);
            return result;
        }

        protected override void Terminate()
        {
        }

        protected override void VarIsChanged(Var var, VAR_CHANGED_REASON reason)
        {
        }

        /// <summary>
        /// Queues a TA_WRITE task for the same IDs that ExecuteVarWrite accepts; any other ID, such
        /// as VAR_UR_OUT, throws CALRAVELException.
        /// </summary>
        protected override TaskAsyncResult WriteVar(Var var, ArrayList args)
        {
            TaskSmart1Modbus task = null;
            TaskAsyncResult result = null;

            switch ((URTBB.VARS_MODBUS_URTBB)var.Address.EnumID)
            {
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT1_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT2_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP1_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP2_WRITE:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
                case URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
                case URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
                case URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
                case URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
                case URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
                case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL:
                case URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                    // Every accepted ID gets the same task type and priority; the ID only decides
                    // whether a task is queued at all.
                    task = new TaskSmart1Modbus(TASK_ACTION.TA_WRITE, _parent.Parent.Driver, this, var, args);
                    result = this.TaskAdd(task, TASK_PRIORITY.TP_NORMAL);
                    break;
                default:
                    throw new CALRAVELException(CALRAVEL_ERR.CalraVel_Err_CallFailed, "WriteVar - invalid variable");
            }

            return result;
        }

        #endregion

        #region 4-bytes to 1 float converter
        /// <summary>
        /// Joins two 16-bit words into one IEEE 754 single: the bytes of Data1 fill bytes 0 and 1
        /// and those of Data2 bytes 2 and 3. On a little-endian machine Data2 is therefore the high
        /// half, so Data1 0x0000 and Data2 0x3F80 give 1.0f.
        /// </summary>
        private float ConvertDWord2Single(UInt16 Data1, UInt16 Data2)
        {
            byte[] data1 = BitConverter.GetBytes((UInt16)Data1);
            byte[] data2 = BitConverter.GetBytes((UInt16)Data2);
            byte[] dataretF= new byte[4];
            // Two bytes are copied from each word; BitConverter uses the machine's byte order both
            // when splitting the words and when joining the float.
            for (int i = 0; i <= 1; i++)
            {
                dataretF[i] = data1[i];
                dataretF[i + 2] = data2[i];
            }
            float converted = BitConverter.ToSingle(dataretF, 0);
            return converted;
        }
        #endregion

    }
}
