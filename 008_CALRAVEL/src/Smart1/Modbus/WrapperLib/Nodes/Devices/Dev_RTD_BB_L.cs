/*
 * Exposes one Modbus field device as a set of named variables and turns user reads and writes of
 * those variables into driver requests, with reads using holding registers. Init fixes the model
 * fields and display name, and CreateVars registers every variable on one shared VarAddress,
 * copying the driver's short-operation protocol settings into each. User code reaches the device
 * through ExecuteVarRead, ExecuteVarWrite and GetVarProp, and WriteVar queues the accepted writes
 * as TACTION_WRITE tasks. NetRequest serves task commands. For writes it repacks the arguments and
 * sends them with WriteOutput; for reads it sends one request through ReadProcessValue and
 * SimpleReadRequest, converts the reply and spreads block words over the field variables before
 * setting the block variable to 0. Every switch keys on the variable's EnumID, so an ID must be
 * handled consistently across CreateVars, the public entry points, ReadCommands and NetRequest.
 */
using CALRAVEL.Exceptions;
using CALRAVEL.Modbus;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Drivers;
using CALRAVEL.Smart1.Modbus.WrapperLib.Tasks;
using CALRAVEL.Tasks;
using CALRAVEL.Vars;
using CALRAVEL.Vars.Internal;
using System;
using System.Collections;
using System.Collections.Generic;
using ZabutLegacy;
using ZabutLegacy.Adranon;
using ZabutLegacy.Calcara;
using TaskCommand = CALRAVEL.Tasks.TaskCommand;

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices
{
    /// <summary>
    /// Each instance owns the variable set built by CreateVars. Every dispatch below casts the
    /// variable's Address.EnumID to URTBB.VARS_MODBUS_LoRaWAN, so a variable only matches these
    /// switches if it was registered with an EnumID taken from that enum.
    /// </summary>
    class Dev_RTD_BB_L : Dev_URT
    {

        /// <summary>
        /// LoadWindow is called on every access of this property, using the wrapper UI assembly
        /// name and the second argument "fLoRaWAN". The window is then initialised with an empty
        /// first argument and this device passed for both remaining arguments, and only after that
        /// is it returned to the caller.
        /// </summary>
        protected override CALRAVEL.Nodes.Devices.iDeviceWindow DeviceWindowInstance {
            get {
                CALRAVEL.Nodes.Devices.iDeviceWindow window = base.LoadWindow("CALRAVEL.Smart1.Modbus.UI.WrapperLib.dll", "fLoRaWAN");
                window.Init("", this, this);
                return window;
            }
        }


        /// <summary>
        /// The device type, the model (as the enum member's name and as its integer value) and the
        /// origin are all set before InitBase runs. They therefore already hold this model's values
        /// during base initialisation.
        /// </summary>
        public override void Init(CALRAVEL.Nodes.Devices.Devices TheParent, VarAddress TheVarAddress) {

            _deviceType = DEVICE_TYPE.DT_DEVICE;
            // The model is stored twice, once as text and once as an int. Both forms must name the
            // same DEVICE_MODEL_URTBB member, so a change to one needs the same change to the
            // other.
            _deviceModel = URTBB.DEVICE_MODEL_URTBB.DM_RTD_BB_L.ToString();
            _enumDeviceModel = (int)URTBB.DEVICE_MODEL_URTBB.DM_RTD_BB_L;

            _deviceOrigin = URTBB.DEVICE_ORIGIN_URTBB.DO_FIELD.ToString();

            // InitBase receives the same parent and address that Init was given. Name is assigned
            // only after InitBase returns, so any name set during base initialisation is replaced
            // here.
            base.InitBase(TheParent, TheVarAddress);

            // The display name is built from the device address, e.g. DeviceAddress 7 gives "PT100
            // 7".
            Name = "PT100 " + TheVarAddress.DeviceAddress;

        }



        /// <summary>
        /// Crea le variabili del dispositivo 
        /// </summary>
        protected override void CreateVars(VarAddress TheVarAddress) {
            // Create default config of vars in this device

            CALRAVEL.Vars.VarConfig cfg = new VarConfig();
            // Both protocol defaults come from the driver two levels up the parent chain. Every
            // variable below copies classicProto through GetValuesFrom, so changing the driver's
            // short-operation defaults changes the protocol settings of all of this device's
            // variables at once.
            ProtocolConfig classicProto = base.Parent.Parent.Driver.DefaultShortOperation;
            ProtocolConfig longProto = base.Parent.Parent.Driver.DefaultLongOperation;

            // Datalogger support is switched off on the single VarConfig shared by all variables.
            cfg.DataloggerSupported = false;

            // The config is attached to TheVarAddress before the first Add, so every registration
            // below is made while this config is set on the address.
            TheVarAddress.VarConfig = cfg;

            // Each registration repeats the same steps on the shared TheVarAddress. ID is set to
            // the enum member's name, EnumID to its integer value, then _vars.Add is called and
            // the returned Var is configured. ID and EnumID must be set before Add, because Add
            // takes the address object itself, and every switch in this class later dispatches on
            // the Address.EnumID of the variable it gets back.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP_WRITE;
            // The returned Var is configured right away: it gets the short-operation protocol
            // values, then a display name, and for many variables a value behaviour.
            CALRAVEL.Vars.Var VVARS_FD_SETUP_LOOP_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_SETUP_LOOP_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            // VAR_VALUE_ON_WRITE is given to the block-write variables and command registers,
            // which are the IDs ExecuteVarWrite and WriteVar accept for packing. Their read-side
            // block counterparts get VAR_VALUE_SYNC_BEFORE_POLL or keep the default behaviour.
            VVARS_FD_SETUP_LOOP_WRITE.Name = "FD Registro Scrittura Setup Loop";
            ((iVarToDriver)VVARS_FD_SETUP_LOOP_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // VARS_FD_SETUP_LOOP is a read block. NetRequest reads four words for it and spreads
            // them over VAR_LOOP_TYPE, VAR_LOOP_LOW, VAR_LOOP_HIGH and VAR_LOOP_BREAK, then stores
            // 0 in the block variable itself.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP;
            CALRAVEL.Vars.Var VVARS_FD_SETUP_LOOP = _vars.Add(this, TheVarAddress);
            VVARS_FD_SETUP_LOOP.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SETUP_LOOP.Name = "FD Setup Loop";

            // VARS_FD_CAL_PT100_WRITE carries two floats. ExecuteVarWrite unpacks them from a byte
            // array, and NetRequest copies them into a float[2] before sending.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_CAL_PT100_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_CAL_PT100_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_CAL_PT100_WRITE.Name = "FD Scrittura Valori CAL PT100";
            ((iVarToDriver)VVARS_FD_CAL_PT100_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // VAR_PASSWORD_CTRL reaches the device through the default branch of NetRequest's
            // write switch. That branch converts the single argument with Convert.ToSingle and
            // sends it as one float.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL;
            CALRAVEL.Vars.Var VVAR_PASSWORD_CTRL = _vars.Add(this, TheVarAddress);
            VVAR_PASSWORD_CTRL.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PASSWORD_CTRL.Name = "Registro Scrittura Password";
            ((iVarToDriver)VVAR_PASSWORD_CTRL).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // VARS_FD_CAL_PT100 is read as four words. NetRequest joins words 0-1 and 2-3 with
            // ConvertDWord2Single into VAR_PT100_GAIN and VAR_PT100_OFFSET.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100;
            CALRAVEL.Vars.Var VARS_FD_CAL_PT100 = _vars.Add(this, TheVarAddress);
            VARS_FD_CAL_PT100.ProtocolConfig.GetValuesFrom(classicProto);
            VARS_FD_CAL_PT100.Name = "FD Valori CAL PT100";
            ((iVarToDriver)VARS_FD_CAL_PT100).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);


            // VARS_FD_CAL_URT is read as eight words, paired into four floats for VAR_UR_GAIN,
            // VAR_UR_OFFSET, VAR_T_GAIN and VAR_T_OFFSET in that order.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT;
            CALRAVEL.Vars.Var VARS_FD_CAL_URT = _vars.Add(this, TheVarAddress);
            VARS_FD_CAL_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VARS_FD_CAL_URT.Name = "FD Valori CAL PT100";
            ((iVarToDriver)VARS_FD_CAL_URT).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // This is the write side of the URT calibration block. NetRequest copies the arguments
            // into a float[4], so a fifth value would overflow that array and fewer than four
            // leave the remaining floats at 0.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_CAL_URT_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_CAL_URT_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_CAL_URT_WRITE.Name = "FD Scrittura Valori CAL URT";
            ((iVarToDriver)VVARS_FD_CAL_URT_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // VAR_LORA_RTC is read as two words, which ConvertUShortsToDateTime turns into a local
            // DateTime. Its writable counterpart is VAR_LORA_RTC_WRITE further down.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC;
            CALRAVEL.Vars.Var VAR_LORA_RTC = _vars.Add(this, TheVarAddress);
            VAR_LORA_RTC.ProtocolConfig.GetValuesFrom(classicProto);
            VAR_LORA_RTC.Name = "FD VAR_LORA_RTC";

            // VARS_FD_SETTINGS is the six-word serial settings block. NetRequest maps word 1 to
            // baud-rate text, words 3 and 4 to parity and stop-bit text, and stores words 0, 2 and
            // 5 as raw numbers.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS;
            CALRAVEL.Vars.Var VVARS_FD_SETTINGS = _vars.Add(this, TheVarAddress);
            VVARS_FD_SETTINGS.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SETTINGS.Name = "FD Settings";

            // VARS_FD_SETUP_OUTPUT is one read block that feeds both outputs. Words 0-2 belong to
            // output 1 and words 4-6 to output 2, while word 3 is not used.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT;
            CALRAVEL.Vars.Var VVARS_FD_SETUP_OUTPUT = _vars.Add(this, TheVarAddress);
            VVARS_FD_SETUP_OUTPUT.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SETUP_OUTPUT.Name = "FD Setup Output";

            // This is a two-word block. Word 0 is copied unchanged into VAR_LORA_SAMPLING_TIME and
            // word 1 into VAR_LORA_TX_TIME.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION;
            CALRAVEL.Vars.Var VVARS_FD_SAMPLING_TRANSMISSION = _vars.Add(this, TheVarAddress);
            VVARS_FD_SAMPLING_TRANSMISSION.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SAMPLING_TRANSMISSION.Name = "FD Sampling Transmission";

            // VARS_FD_ANALOG_INPUT supplies three ON/OFF flags, taken from words 0, 3 and 5. Any
            // nonzero word gives "ON" and zero gives "OFF".
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT;
            CALRAVEL.Vars.Var VVARS_FD_ANALOG_INPUT = _vars.Add(this, TheVarAddress);
            VVARS_FD_ANALOG_INPUT.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_ANALOG_INPUT.Name = "FD Digital Input/Output";

            // VARS_FD_LORA_MODULE returns nine words. Eight become a spaced hex string in
            // VAR_LORA_ENCRYPT_KEY, and the ninth is stored as VAR_LORA_NET_SECURITY.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE;
            CALRAVEL.Vars.Var VVARS_FD_LORA_MODULE = _vars.Add(this, TheVarAddress);
            VVARS_FD_LORA_MODULE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_LORA_MODULE.Name = "FD Registri LoRa Module";

            // Only word 0 of this block is used, stored into VAR_LORA_OUT_PWR.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2;
            CALRAVEL.Vars.Var VARS_FD_LORA_MODULE2 = _vars.Add(this, TheVarAddress);
            VARS_FD_LORA_MODULE2.ProtocolConfig.GetValuesFrom(classicProto);
            VARS_FD_LORA_MODULE2.Name = "FD Registri LoRa Module2";

            // Words 0 and 1 of this block become ON/OFF values for auto join and adaptive rate.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3;
            CALRAVEL.Vars.Var VARS_FD_LORA_MODULE3 = _vars.Add(this, TheVarAddress);
            VARS_FD_LORA_MODULE3.ProtocolConfig.GetValuesFrom(classicProto);
            VARS_FD_LORA_MODULE3.Name = "FD Registri LoRa Module3";

            // VARS_FD_DIGITAL_INPUT_OUTPUT is the twelve-flag block. Each word maps in order onto
            // the enable, rising-edge and falling-edge variables of DI1, DI2, DO1 and DO2.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT;
            CALRAVEL.Vars.Var VVARS_FD_DIGITAL_INPUT_OUTPUT = _vars.Add(this, TheVarAddress);
            VVARS_FD_DIGITAL_INPUT_OUTPUT.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_DIGITAL_INPUT_OUTPUT.Name = "FD Analog Input";

            // VAR_LOOP_TYPE holds text. NetRequest stores the LOOP_TYPE_LoRa member name for codes
            // 0-4 and the number as text for any other code.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE;
            CALRAVEL.Vars.Var VVAR_LOOP_TYPE = _vars.Add(this, TheVarAddress);
            VVAR_LOOP_TYPE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LOOP_TYPE.Name = "Loop Type";

            // The input-state variables are filled with "ON"/"OFF" by the VARS_FD_REALTIME1 read.
            // When read on their own they hold a raw float instead.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT;
            CALRAVEL.Vars.Var VAR_DI1_ST_URT = _vars.Add(this, TheVarAddress);
            VAR_DI1_ST_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VAR_DI1_ST_URT.Name = "Stato Ingresso 1";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT;
            CALRAVEL.Vars.Var VAR_DI2_ST_URT = _vars.Add(this, TheVarAddress);
            VAR_DI2_ST_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VAR_DI2_ST_URT.Name = "Stato Ingresso 2";

            // VAR_HW_UUID is stored as the block's words written in decimal and separated by dots.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID;
            CALRAVEL.Vars.Var VVAR_HW_UUID = _vars.Add(this, TheVarAddress);
            VVAR_HW_UUID.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_HW_UUID.Name = "Unique ID hardware (UUID microcontrollore)";

            // One read of VARS_FD_OVERVIEW fills the firmware revision, the hardware revision and
            // the ten-character hardware model.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW;
            CALRAVEL.Vars.Var VVARS_FD_OVERVIEW = _vars.Add(this, TheVarAddress);
            VVARS_FD_OVERVIEW.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_OVERVIEW.Name = "FD Overwiew";

            #region LoRa

            // VARS_LORA_INFORMATION is one 19-word block that feeds the VARS_LORA_* information
            // variables below. NetRequest's read switch has no case for reading any of those
            // variables on its own.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION;
            CALRAVEL.Vars.Var VVARS_LORA_INFORMATION = _vars.Add(this, TheVarAddress);
            VVARS_LORA_INFORMATION.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_INFORMATION.Name = "FD LoRa Information";

            // This value is set from words 0-1 of the information block, written as two decimal
            // numbers with nothing between them.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION;
            CALRAVEL.Vars.Var VVARS_LORA_FW_REVISION = _vars.Add(this, TheVarAddress);
            VVARS_LORA_FW_REVISION.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_FW_REVISION.Name = "Advanced LoRa Information FM Revision";

            // This value is set from words 2-5 of the information block, as four byte-swapped
            // four-digit hex groups, each followed by a space.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI;
            CALRAVEL.Vars.Var VVARS_LORA_DEVEUI = _vars.Add(this, TheVarAddress);
            VVARS_LORA_DEVEUI.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_DEVEUI.Name = "Advanced LoRa Information DEVEUI";

            // This value is set from words 10-13 of the information block, written as decimal
            // numbers run together with no separator, e.g. 1 and 23 give "123".
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI;
            CALRAVEL.Vars.Var VVARS_LORA_APPEUI = _vars.Add(this, TheVarAddress);
            VVARS_LORA_APPEUI.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_APPEUI.Name = "Advanced LoRa Information APPEUI";

            // This value is set from words 14-15 of the information block, concatenated in
            // decimal.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_NET_ID.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_NET_ID;
            CALRAVEL.Vars.Var VVARS_LORA_NET_ID = _vars.Add(this, TheVarAddress);
            VVARS_LORA_NET_ID.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_NET_ID.Name = "Advanced LoRa Information NET ID";

            // Word 16 of the information block is stored unchanged. RSSI and exec status follow
            // from words 17 and 18 in the same way.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS;
            CALRAVEL.Vars.Var VVARS_LORA_DEV_STATUS = _vars.Add(this, TheVarAddress);
            VVARS_LORA_DEV_STATUS.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_DEV_STATUS.Name = "Advanced LoRa Information DEV Status";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI;
            CALRAVEL.Vars.Var VVARS_LORA_RSSI = _vars.Add(this, TheVarAddress);
            VVARS_LORA_RSSI.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_RSSI.Name = "Advanced LoRa Information RSSI";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS;
            CALRAVEL.Vars.Var VVARS_LORA_EXEC_STATUS = _vars.Add(this, TheVarAddress);
            VVARS_LORA_EXEC_STATUS.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_LORA_EXEC_STATUS.Name = "Advanced LoRa Information Exec Status";

            // VARS_FD_REALTIME1 is the live-measurement block. NetRequest scales words 0, 4, 5 and
            // 7 and turns words 10-13 into ON/OFF states.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1;
            CALRAVEL.Vars.Var VVARS_FD_REALTIME1 = _vars.Add(this, TheVarAddress);
            VVARS_FD_REALTIME1.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_REALTIME1.Name = "FD RealTime1";

            // VARS_FD_REALTIME2 is read as words, but only words 0 and 4 are used, as the two
            // output type names.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2;
            CALRAVEL.Vars.Var VVARS_FD_REALTIME2 = _vars.Add(this, TheVarAddress);
            VVARS_FD_REALTIME2.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_REALTIME2.Name = "FD RealTime2";

            // VAR_LORA_SEND_DATA and the reset and delete commands below share one NetRequest
            // case. That case ignores the given argument and sends 1. VAR_LORA_RTC_WRITE, which
            // sits among them here, does not use that case.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SEND_DATA.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SEND_DATA;
            CALRAVEL.Vars.Var VVAR_LORA_SEND_DATA = _vars.Add(this, TheVarAddress);
            VVAR_LORA_SEND_DATA.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_SEND_DATA.Name = "FD LoRa TX Advanced Send Data";
            ((iVarToDriver)VVAR_LORA_SEND_DATA).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DELETE_STORED_DATA.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DELETE_STORED_DATA;
            CALRAVEL.Vars.Var VVAR_DELETE_STORED_DATA = _vars.Add(this, TheVarAddress);
            VVAR_DELETE_STORED_DATA.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DELETE_STORED_DATA.Name = "FD LoRa DEV ADVANCED DELETE_STORED_DATA";
            ((iVarToDriver)VVAR_DELETE_STORED_DATA).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_FACTORY_RESET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_FACTORY_RESET;
            CALRAVEL.Vars.Var VVAR_DEVICE_FACTORY_RESET = _vars.Add(this, TheVarAddress);
            VVAR_DEVICE_FACTORY_RESET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DEVICE_FACTORY_RESET.Name = "FD LoRa DEV ADVANCED DEVICE_FACTORY_RESET";
            ((iVarToDriver)VVAR_DEVICE_FACTORY_RESET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_RESET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_RESET;
            CALRAVEL.Vars.Var VVAR_DEVICE_RESET = _vars.Add(this, TheVarAddress);
            VVAR_DEVICE_RESET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DEVICE_RESET.Name = "FD LoRa DEV ADVANCED DEVICE_RESET";
            ((iVarToDriver)VVAR_DEVICE_RESET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // The RTC write takes two words, which NetRequest copies into a ushort[2].
            // ExecuteVarWrite expects them packed in a byte array.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC_WRITE;
            CALRAVEL.Vars.Var VVAR_LORA_RTC_WRITE = _vars.Add(this, TheVarAddress);
            VVAR_LORA_RTC_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_RTC_WRITE.Name = "FD Device Time Write";
            ((iVarToDriver)VVAR_LORA_RTC_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RESET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RESET;
            CALRAVEL.Vars.Var VVAR_LORA_RESET = _vars.Add(this, TheVarAddress);
            VVAR_LORA_RESET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_RESET.Name = "FD LoRa TX Advanced LORA_RESET";
            ((iVarToDriver)VVAR_LORA_RESET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_FACTORY_RESET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_FACTORY_RESET;
            CALRAVEL.Vars.Var VVAR_LORA_FACTORY_RESET = _vars.Add(this, TheVarAddress);
            VVAR_LORA_FACTORY_RESET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_FACTORY_RESET.Name = "FD LoRa TX Advanced FACTORY_RESET";
            ((iVarToDriver)VVAR_LORA_FACTORY_RESET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // VAR_SENSOR_SN is text in both directions. A write sends the first argument as a
            // string, and a read expects the driver to return a string.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN;
            CALRAVEL.Vars.Var VVAR_SENSOR_SN = _vars.Add(this, TheVarAddress);
            VVAR_SENSOR_SN.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_SENSOR_SN.Name = "Sensor Serial Number";
            ((iVarToDriver)VVAR_SENSOR_SN).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);


            // VAR_LORA_ACK is read through the word-array path. It is stored as "ON" when word 0
            // is nonzero and "OFF" otherwise.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK;
            CALRAVEL.Vars.Var VVAR_LORA_ACK = _vars.Add(this, TheVarAddress);
            VVAR_LORA_ACK.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_ACK.Name = "FD LoRa TX Advanced LORA_ACK";
            ((iVarToDriver)VVAR_LORA_ACK).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);


            // VAR_LORA_RETRIES is read through the word-array path, and word 0 is stored as the
            // retry count.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES;
            CALRAVEL.Vars.Var VVAR_LORA_RETRIES = _vars.Add(this, TheVarAddress);
            VVAR_LORA_RETRIES.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_RETRIES.Name = "VAR_LORA_RETRIES";
            ((iVarToDriver)VVAR_LORA_RETRIES).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // NetRequest sends the VAR_LORA_TYPE argument as a float but keeps its text form as
            // the variable's value.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TYPE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TYPE;
            CALRAVEL.Vars.Var VVAR_LORA_TYPE = _vars.Add(this, TheVarAddress);
            VVAR_LORA_TYPE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_TYPE.Name = "VAR_LORA_TYPE";
            ((iVarToDriver)VVAR_LORA_TYPE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // The *_TX_ENABLE_WRITE variables take the default write path in NetRequest: one
            // argument converted to float and sent.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE_WRITE;
            CALRAVEL.Vars.Var VVAR_URT_TX_ENABLE_WRITE = _vars.Add(this, TheVarAddress);
            VVAR_URT_TX_ENABLE_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_URT_TX_ENABLE_WRITE.Name = "VAR_URT_TX_ENABLE_WRITE";
            ((iVarToDriver)VVAR_URT_TX_ENABLE_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE_WRITE;
            CALRAVEL.Vars.Var VVAR_DP_TX_ENABLE_WRITE = _vars.Add(this, TheVarAddress);
            VVAR_DP_TX_ENABLE_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DP_TX_ENABLE_WRITE.Name = "VAR_DP_TX_ENABLE_WRITE";
            ((iVarToDriver)VVAR_DP_TX_ENABLE_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE_WRITE;
            CALRAVEL.Vars.Var VVAR_PT100_TX_ENABLE_WRITE = _vars.Add(this, TheVarAddress);
            VVAR_PT100_TX_ENABLE_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PT100_TX_ENABLE_WRITE.Name = "VAR_PT100_TX_ENABLE_WRITE";
            ((iVarToDriver)VVAR_PT100_TX_ENABLE_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // Key and security values come from the VARS_FD_LORA_MODULE block read, not from a
            // read of these variables themselves.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY;
            CALRAVEL.Vars.Var VVAR_LORA_ENCRYPT_KEY = _vars.Add(this, TheVarAddress);
            VVAR_LORA_ENCRYPT_KEY.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_ENCRYPT_KEY.Name = "VAR_LORA_ENCRYPT_KEY";
            ((iVarToDriver)VVAR_LORA_ENCRYPT_KEY).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY;
            CALRAVEL.Vars.Var VVAR_LORA_NET_SECURITY = _vars.Add(this, TheVarAddress);
            VVAR_LORA_NET_SECURITY.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_NET_SECURITY.Name = "VAR_LORA_NET_SECURITY";
            ((iVarToDriver)VVAR_LORA_NET_SECURITY).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // Output power comes from word 0 of VARS_FD_LORA_MODULE2.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR;
            CALRAVEL.Vars.Var VVAR_LORA_OUT_PWR = _vars.Add(this, TheVarAddress);
            VVAR_LORA_OUT_PWR.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_OUT_PWR.Name = "VAR_LORA_OUT_PWR";
            ((iVarToDriver)VVAR_LORA_OUT_PWR).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // Auto join and adaptive rate are filled as ON/OFF from words 0 and 1 of
            // VARS_FD_LORA_MODULE3.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN;
            CALRAVEL.Vars.Var VVAR_LORA_AUTO_JOIN = _vars.Add(this, TheVarAddress);
            VVAR_LORA_AUTO_JOIN.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_AUTO_JOIN.Name = "VAR_LORA_AUTO_JOIN";
            ((iVarToDriver)VVAR_LORA_AUTO_JOIN).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE;
            CALRAVEL.Vars.Var VVAR_LORA_ADAPTIVE_RATE = _vars.Add(this, TheVarAddress);
            VVAR_LORA_ADAPTIVE_RATE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_ADAPTIVE_RATE.Name = "VAR_LORA_ADAPTIVE_RATE";
            ((iVarToDriver)VVAR_LORA_ADAPTIVE_RATE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE;
            CALRAVEL.Vars.Var VAR_LORA_ADAPTIVE_RATE = _vars.Add(this, TheVarAddress);
            VAR_LORA_ADAPTIVE_RATE.ProtocolConfig.GetValuesFrom(classicProto);
            VAR_LORA_ADAPTIVE_RATE.Name = "VAR_LORA_ADAPTIVE_RATE";
            ((iVarToDriver)VAR_LORA_ADAPTIVE_RATE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);
            #endregion


            #region Lettura VARIABILI
            // Firmware and hardware revisions are filled either from the overview block or by
            // single reads. A single read expects the driver to return a boxed float.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION;
            CALRAVEL.Vars.Var VVAR_FW_REVISION = _vars.Add(this, TheVarAddress);
            VVAR_FW_REVISION.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_FW_REVISION.Name = "Firmware Revision";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION;
            CALRAVEL.Vars.Var VVAR_HW_REVISION = _vars.Add(this, TheVarAddress);
            VVAR_HW_REVISION.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_HW_REVISION.Name = "Hardware Revision";

            // A single read of VAR_HW_MODEL goes through the string overload of ReadProcessValue,
            // so the driver must return a string in RtnArgs[0]. The overview block fills the same
            // variable from ten character words.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL;
            CALRAVEL.Vars.Var VVAR_HW_MODEL = _vars.Add(this, TheVarAddress);
            VVAR_HW_MODEL.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_HW_MODEL.Name = "Modello di hardware. Stringa alfanumerica (20 char)";

            // The RS485 variables can be written one at a time through the default float path.
            // They are read either singly or all together through VARS_FD_SETTINGS.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR;
            CALRAVEL.Vars.Var VVAR_RS485_SLAVE_ADDR = _vars.Add(this, TheVarAddress);
            VVAR_RS485_SLAVE_ADDR.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_RS485_SLAVE_ADDR.Name = "Device ID";
            ((iVarToDriver)VVAR_RS485_SLAVE_ADDR).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN;
            CALRAVEL.Vars.Var VVAR_RS485_TERM_EN = _vars.Add(this, TheVarAddress);
            VVAR_RS485_TERM_EN.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_RS485_TERM_EN.Name = "Abilitazione resistenza di terminazione";
            ((iVarToDriver)VVAR_RS485_TERM_EN).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // VAR_SENSOR_TYPE is shown as text. Codes 0, 1 and 2 map to fixed labels, and any
            // other code stays as its number in text form.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE;
            CALRAVEL.Vars.Var VVAR_SENSOR_TYPE = _vars.Add(this, TheVarAddress);
            VVAR_SENSOR_TYPE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_SENSOR_TYPE.Name = "Tipo Sensore";
            ((iVarToDriver)VVAR_SENSOR_TYPE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // The calibrated outputs are stored divided by ten, e.g. a register value of 235
            // becomes 23.5.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT;
            CALRAVEL.Vars.Var VVAR_UR_OUT_URT = _vars.Add(this, TheVarAddress);
            VVAR_UR_OUT_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_UR_OUT_URT.Name = "Valore di umidità media calibrata";

            // A single read of an output state stores the raw float. The REALTIME1 block stores
            // "ON"/"OFF" in the same variable, so the value's type depends on which read ran last.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD;
            CALRAVEL.Vars.Var VVAR_DO1_ST_RTD = _vars.Add(this, TheVarAddress);
            VVAR_DO1_ST_RTD.ProtocolConfig.GetValuesFrom(classicProto);

            VVAR_DO1_ST_RTD.Name = "Stato dell'Uscita 1";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT;
            CALRAVEL.Vars.Var VVAR_DI1_ST_URT = _vars.Add(this, TheVarAddress);
            VVAR_DI1_ST_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI1_ST_URT.Name = "VAR_DI1_ST_URT";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT;
            CALRAVEL.Vars.Var VVAR_DI2_ST_URT = _vars.Add(this, TheVarAddress);
            VVAR_DI2_ST_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI2_ST_URT.Name = "VAR_DI2_ST_URT";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD;
            CALRAVEL.Vars.Var VVAR_DO2_ST_RTD = _vars.Add(this, TheVarAddress);
            VVAR_DO2_ST_RTD.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO2_ST_RTD.Name = "Stato dell'Uscita 2";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT;
            CALRAVEL.Vars.Var VVAR_T_OUT_URT = _vars.Add(this, TheVarAddress);
            VVAR_T_OUT_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_T_OUT_URT.Name = "Valore di temperatura media calibrata";

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT;
            CALRAVEL.Vars.Var VVAR_DP_OUT_URT = _vars.Add(this, TheVarAddress);
            VVAR_DP_OUT_URT.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DP_OUT_URT.Name = "Valore Dew Point calcolato su UR_OUT e T_OUT";

            // For this register the driver must return a boxed short, so the value is already
            // signed when it arrives. It is then divided by ten, e.g. -105 gives -10.5.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW;
            CALRAVEL.Vars.Var VVAR_PT100_RAW = _vars.Add(this, TheVarAddress);
            VVAR_PT100_RAW.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PT100_RAW.Name = "Valore di temperatura letto dal sensore PT100";

            // The loop current is read as one float, divided by 100 and rounded to two decimals,
            // so 1234 becomes 12.34.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA;
            CALRAVEL.Vars.Var VVAR_LOOP1_MA = _vars.Add(this, TheVarAddress);
            VVAR_LOOP1_MA.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LOOP1_MA.Name = "Valore scalato in mA del Loop1";

            #region CONFIGURATION Read Variabiles

            // The output-type variables hold DO1_2_TYPE member names for codes 0-8 and the number
            // as text for any other code.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE;
            CALRAVEL.Vars.Var VVAR_DO1_TYPE = _vars.Add(this, TheVarAddress);
            VVAR_DO1_TYPE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO1_TYPE.Name = "Tipo di soglia 1";
            ((iVarToDriver)VVAR_DO1_TYPE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE;
            CALRAVEL.Vars.Var VVAR_DO2_TYPE = _vars.Add(this, TheVarAddress);
            VVAR_DO2_TYPE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO2_TYPE.Name = "Tipo di soglia 1";
            ((iVarToDriver)VVAR_DO2_TYPE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL;
            CALRAVEL.Vars.Var var = _vars.Add(this, TheVarAddress);
            var.ProtocolConfig.GetValuesFrom(classicProto);
            var.Name = "Registro Scrittura Password";
            ((iVarToDriver)var).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // Thresholds and hysteresis read singly are divided by ten. When they are filled from
            // VARS_FD_SETUP_OUTPUT they keep the raw register value.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD;
            CALRAVEL.Vars.Var VVAR_DO1_THRESHOLD = _vars.Add(this, TheVarAddress);
            VVAR_DO1_THRESHOLD.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO1_THRESHOLD.Name = "Valore della Soglia associata all’Uscita 1";
            ((iVarToDriver)VVAR_DO1_THRESHOLD).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // Loop low and high come from words 1 and 2 of VARS_FD_SETUP_LOOP and are stored as
            // whole numbers.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW;
            CALRAVEL.Vars.Var VVAR_LOOP_LOW = _vars.Add(this, TheVarAddress);
            VVAR_LOOP_LOW.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LOOP_LOW.Name = "VAR_LOOP_LOW";
            ((iVarToDriver)VVAR_LOOP_LOW).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH;
            CALRAVEL.Vars.Var VVAR_LOOP_HIGH = _vars.Add(this, TheVarAddress);
            VVAR_LOOP_HIGH.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LOOP_HIGH.Name = "VAR_LOOP_HIGH";
            ((iVarToDriver)VVAR_LOOP_HIGH).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // VAR_LOOP_BREAK is stored as the decimal text of word 3 of the loop block.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK;
            CALRAVEL.Vars.Var VVAR_LOOP_BREAK = _vars.Add(this, TheVarAddress);
            VVAR_LOOP_BREAK.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LOOP_BREAK.Name = "VAR_LOOP_BREAK";
            ((iVarToDriver)VVAR_LOOP_BREAK).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS;
            CALRAVEL.Vars.Var VVAR_DO1_HYSTERESIS = _vars.Add(this, TheVarAddress);
            VVAR_DO1_HYSTERESIS.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO1_HYSTERESIS.Name = "Valore della Isteresi associata all’Uscita 1";
            ((iVarToDriver)VVAR_DO1_HYSTERESIS).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE;
            CALRAVEL.Vars.Var VAR_DO2_TYPE = _vars.Add(this, TheVarAddress);
            VAR_DO2_TYPE.ProtocolConfig.GetValuesFrom(classicProto);
            VAR_DO2_TYPE.Name = "Tipo di soglia 2";
            ((iVarToDriver)VAR_DO2_TYPE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD;
            CALRAVEL.Vars.Var VVAR_DO2_THRESHOLD = _vars.Add(this, TheVarAddress);
            VVAR_DO2_THRESHOLD.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO2_THRESHOLD.Name = "Valore della Soglia associata all’Uscita 1";
            ((iVarToDriver)VVAR_DO2_THRESHOLD).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS;
            CALRAVEL.Vars.Var VVAR_DO2_HYSTERESIS = _vars.Add(this, TheVarAddress);
            VVAR_DO2_HYSTERESIS.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO2_HYSTERESIS.Name = "Valore della Isteresi associata all’Uscita 1";
            ((iVarToDriver)VVAR_DO2_HYSTERESIS).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // Baud-rate codes 0-6 map to 2400, 4800, 9600, 19200, 38400, 57600 and 115200. Any
            // other code stays as the raw number.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE;
            CALRAVEL.Vars.Var VVAR_RS485_BAUDRATE = _vars.Add(this, TheVarAddress);
            VVAR_RS485_BAUDRATE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_RS485_BAUDRATE.Name = "RS485 BAUDRATE";
            ((iVarToDriver)VVAR_RS485_BAUDRATE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS;
            CALRAVEL.Vars.Var VVAR_RS485_DATABITS = _vars.Add(this, TheVarAddress);
            VVAR_RS485_DATABITS.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_RS485_DATABITS.Name = "Bits per dato";
            ((iVarToDriver)VVAR_RS485_DATABITS).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // Parity codes 0, 1 and 2 are shown as "NO PARITY", "DISPARI" and "PARI". Stop-bit
            // codes 0, 1 and 2 are shown as "1", "1.5" and "2".
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY;
            CALRAVEL.Vars.Var VVAR_RS485_PARITY = _vars.Add(this, TheVarAddress);
            VVAR_RS485_PARITY.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_RS485_PARITY.Name = "Parità";
            ((iVarToDriver)VVAR_RS485_PARITY).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT;
            CALRAVEL.Vars.Var VVAR_RS485_STOPBIT = _vars.Add(this, TheVarAddress);
            VVAR_RS485_STOPBIT.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_RS485_STOPBIT.Name = "Bit di stop";
            ((iVarToDriver)VVAR_RS485_STOPBIT).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // VAR_PASSWORD_SET is read as a float and passed through unchanged by the float
            // conversion helper.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET;
            CALRAVEL.Vars.Var VVAR_PASSWORD_SET = _vars.Add(this, TheVarAddress);
            VVAR_PASSWORD_SET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PASSWORD_SET.Name = "Password Sblocco Registri Protetti";
            ((iVarToDriver)VVAR_PASSWORD_SET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // The gain and offset values are floats split over two registers each. Block reads
            // combine the two words with ConvertDWord2Single, while single reads expect the driver
            // to return a boxed float.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN;
            CALRAVEL.Vars.Var VVAR_UR_GAIN = _vars.Add(this, TheVarAddress);
            VVAR_UR_GAIN.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_UR_GAIN.Name = "Guadagno per il calcolo di UR_OUT";
            ((iVarToDriver)VVAR_UR_GAIN).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            // VAR_LOOP_ENABLED is shown as "Disattiva" for 0 and "Attiva" for 1, with any other
            // code kept as its number.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED;
            CALRAVEL.Vars.Var VVAR_LOOP_ENABLED = _vars.Add(this, TheVarAddress);
            VVAR_LOOP_ENABLED.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LOOP_ENABLED.Name = "Abilitazione uscite 4-20 mA";
            ((iVarToDriver)VVAR_LOOP_ENABLED).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET;
            CALRAVEL.Vars.Var VVAR_UR_OFFSET = _vars.Add(this, TheVarAddress);
            VVAR_UR_OFFSET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_UR_OFFSET.Name = "Offset per il calcolo di UR_OUT";
            ((iVarToDriver)VVAR_UR_OFFSET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN;
            CALRAVEL.Vars.Var VVAR_T_GAIN = _vars.Add(this, TheVarAddress);
            VVAR_T_GAIN.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_T_GAIN.Name = "Guadagno per il calcolo di T_OUT";
            ((iVarToDriver)VVAR_T_GAIN).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET;
            CALRAVEL.Vars.Var VVAR_T_OFFSET = _vars.Add(this, TheVarAddress);
            VVAR_T_OFFSET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_T_OFFSET.Name = "Offset per il calcolo di T_OUT";
            ((iVarToDriver)VVAR_T_OFFSET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN;
            CALRAVEL.Vars.Var VVAR_PT100_GAIN = _vars.Add(this, TheVarAddress);
            VVAR_PT100_GAIN.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PT100_GAIN.Name = "Guadagno per il calcolo di PT100_OUT";
            ((iVarToDriver)VVAR_PT100_GAIN).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET;
            CALRAVEL.Vars.Var VVAR_PT100_OFFSET = _vars.Add(this, TheVarAddress);
            VVAR_PT100_OFFSET.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PT100_OFFSET.Name = "Offset per il calcolo di PT100_OUT";
            ((iVarToDriver)VVAR_PT100_OFFSET).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_SYNC_BEFORE_POLL);
            #endregion

            // The calibrated PT100 value uses the same divide-by-ten scaling as the URT outputs.
            // It is also filled from word 7 of the REALTIME1 block.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD;
            CALRAVEL.Vars.Var VVAR_PT100_OUT_RTD = _vars.Add(this, TheVarAddress);
            VVAR_PT100_OUT_RTD.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PT100_OUT_RTD.Name = "Valore di temperatura PT100 calibrata";
            #endregion

            #region CONFIGURATION Write Variabiles

            // The block-write variables from here on take a byte array in ExecuteVarWrite, which
            // unpacks it into words or floats. The number of values must not exceed the fixed
            // array size NetRequest allocates for each ID.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT1_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT1_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_SETUP_OUTPUT1_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_SETUP_OUTPUT1_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SETUP_OUTPUT1_WRITE.Name = "FD Registri Scrittura Setup Output1";
            ((iVarToDriver)VVARS_FD_SETUP_OUTPUT1_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // Two words are written here: sampling time, then transmission time.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_SAMPLING_TRANSMISSION_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_SAMPLING_TRANSMISSION_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SAMPLING_TRANSMISSION_WRITE.Name = "FD Registri Scrittura VARS_FD_SAMPLING_TRANSMISSION_WRITE";
            ((iVarToDriver)VVARS_FD_SAMPLING_TRANSMISSION_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);


            // Three words are written here, in the same layout as output 1.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT2_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT2_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_SETUP_OUTPUT2_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_SETUP_OUTPUT2_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SETUP_OUTPUT2_WRITE.Name = "FD Registri Scrittura Setup Output1";
            ((iVarToDriver)VVARS_FD_SETUP_OUTPUT2_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // NetRequest copies up to six words for this write, matching the six-word
            // VARS_FD_SETTINGS read block.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_SETTINGS_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_SETTINGS_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_SETTINGS_WRITE.Name = "FD Scrittura Valori Settings";
            ((iVarToDriver)VVARS_FD_SETTINGS_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // Twelve words are written, one per flag, in the same order as the
            // VARS_FD_DIGITAL_INPUT_OUTPUT read.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_DIGITAL_INPUT_OUTPUT_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_DIGITAL_INPUT_OUTPUT_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_DIGITAL_INPUT_OUTPUT_WRITE.Name = "FD Registri Scrittura Digital I/O";
            ((iVarToDriver)VVARS_FD_DIGITAL_INPUT_OUTPUT_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // Nine words are written, matching the nine words of the VARS_FD_LORA_MODULE read
            // block.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE;
            CALRAVEL.Vars.Var VVARS_FD_LORA_MODULE_WRITE = _vars.Add(this, TheVarAddress);
            VVARS_FD_LORA_MODULE_WRITE.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_LORA_MODULE_WRITE.Name = "FD Registri Scrittura Module 1";
            ((iVarToDriver)VVARS_FD_LORA_MODULE_WRITE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE2.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE2;
            CALRAVEL.Vars.Var VVARS_FD_LORA_MODULE_WRITE2 = _vars.Add(this, TheVarAddress);
            VVARS_FD_LORA_MODULE_WRITE2.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_LORA_MODULE_WRITE2.Name = "FD Registri Scrittura Module 2";
            ((iVarToDriver)VVARS_FD_LORA_MODULE_WRITE2).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // Two words are written, copied by NetRequest into a ushort[2].
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE3.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE3;
            CALRAVEL.Vars.Var VVARS_FD_LORA_MODULE_WRITE3 = _vars.Add(this, TheVarAddress);
            VVARS_FD_LORA_MODULE_WRITE3.ProtocolConfig.GetValuesFrom(classicProto);
            VVARS_FD_LORA_MODULE_WRITE3.Name = "FD Registri Scrittura Module 3";
            ((iVarToDriver)VVARS_FD_LORA_MODULE_WRITE3).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE;
            CALRAVEL.Vars.Var VVAR_URT_TX_ENABLE = _vars.Add(this, TheVarAddress);
            VVAR_URT_TX_ENABLE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_URT_TX_ENABLE.Name = "Invio Dati URT sincrono";
            ((iVarToDriver)VVAR_URT_TX_ENABLE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // Sampling and transmission times written singly go through NetRequest's default float
            // path. When read back they come from VARS_FD_SAMPLING_TRANSMISSION.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME;
            CALRAVEL.Vars.Var VVAR_LORA_SAMPLING_TIME = _vars.Add(this, TheVarAddress);
            VVAR_LORA_SAMPLING_TIME.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_SAMPLING_TIME.Name = "LORA_SAMPLING_TIME";
            ((iVarToDriver)VVAR_LORA_SAMPLING_TIME).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TX_TIME.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TX_TIME;
            CALRAVEL.Vars.Var VVAR_LORA_TX_TIME = _vars.Add(this, TheVarAddress);
            VVAR_LORA_TX_TIME.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_LORA_TX_TIME.Name = "LORA_TX_TIME";
            ((iVarToDriver)VVAR_LORA_TX_TIME).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // The transmission enables are written as single floats and read back as "ON"/"OFF"
            // from VARS_FD_ANALOG_INPUT.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE;
            CALRAVEL.Vars.Var VVAR_DP_TX_ENABLE = _vars.Add(this, TheVarAddress);
            VVAR_DP_TX_ENABLE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DP_TX_ENABLE.Name = "Abilitazione Invio Sensore Virtuale URT";
            ((iVarToDriver)VVAR_DP_TX_ENABLE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE;
            CALRAVEL.Vars.Var VVAR_PT100_TX_ENABLE = _vars.Add(this, TheVarAddress);
            VVAR_PT100_TX_ENABLE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_PT100_TX_ENABLE.Name = "Abilitazione Invio Sensore PT100";
            ((iVarToDriver)VVAR_PT100_TX_ENABLE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            // The edge and enable flags are written one at a time and read back as "ON"/"OFF" from
            // the twelve-word digital I/O block.
            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_TX_ENABLE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_TX_ENABLE;
            CALRAVEL.Vars.Var VVAR_DI1_TX_ENABLE = _vars.Add(this, TheVarAddress);
            VVAR_DI1_TX_ENABLE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI1_TX_ENABLE.Name = "Abilitazione Invio Stato Ingresso 1 Asincrona";
            ((iVarToDriver)VVAR_DI1_TX_ENABLE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_RISE_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_RISE_EDGE;
            CALRAVEL.Vars.Var VVAR_DI1_RISE_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DI1_RISE_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI1_RISE_EDGE.Name = "Abilitazione Invio Stato Ingresso 1 Asincrono Fronte Salita";
            ((iVarToDriver)VVAR_DI1_RISE_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_FALLING_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_FALLING_EDGE;
            CALRAVEL.Vars.Var VVAR_DI1_FALLING_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DI1_FALLING_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI1_FALLING_EDGE.Name = "Abilitazione Invio Stato Ingresso 1 Asincrono Fronte Discesa";
            ((iVarToDriver)VVAR_DI1_FALLING_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_TX_ENABLE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_TX_ENABLE;
            CALRAVEL.Vars.Var VVAR_DI2_TX_ENABLE = _vars.Add(this, TheVarAddress);
            VVAR_DI2_TX_ENABLE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI2_TX_ENABLE.Name = "Abilitazione Invio Stato Ingresso 2 Asincrona";
            ((iVarToDriver)VVAR_DI2_TX_ENABLE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_RISE_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_RISE_EDGE;
            CALRAVEL.Vars.Var VVAR_DI2_RISE_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DI2_RISE_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI2_RISE_EDGE.Name = "Abilitazione Invio Stato Ingresso 1 Asincrono Fronte Salita";
            ((iVarToDriver)VVAR_DI2_RISE_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_FALLING_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_FALLING_EDGE;
            CALRAVEL.Vars.Var VVAR_DI2_FALLING_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DI2_FALLING_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DI2_FALLING_EDGE.Name = "Abilitazione Invio Stato Ingresso 2 Asincrono Fronte Discesa";
            ((iVarToDriver)VVAR_DI2_FALLING_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TX_ENABLE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TX_ENABLE;
            CALRAVEL.Vars.Var VVAR_DO1_TX_ENABLE = _vars.Add(this, TheVarAddress);
            VVAR_DO1_TX_ENABLE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO1_TX_ENABLE.Name = "Abilitazione Invio Stato Uscita 1 Asincrona";
            ((iVarToDriver)VVAR_DO1_TX_ENABLE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_RISE_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_RISE_EDGE;
            CALRAVEL.Vars.Var VVAR_DO1_RISE_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DO1_RISE_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO1_RISE_EDGE.Name = "Abilitazione Invio Stato Uscita 1 Asincrono Fronte Salita";
            ((iVarToDriver)VVAR_DO1_RISE_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_FALLING_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_FALLING_EDGE;
            CALRAVEL.Vars.Var VVAR_DO1_FALLING_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DO1_FALLING_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO1_FALLING_EDGE.Name = "Abilitazione Invio Stato Uscita 2 Asincrono Fronte Discesa";
            ((iVarToDriver)VVAR_DO1_FALLING_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TX_ENABLE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TX_ENABLE;
            CALRAVEL.Vars.Var VVAR_DO2_TX_ENABLE = _vars.Add(this, TheVarAddress);
            VVAR_DO2_TX_ENABLE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO2_TX_ENABLE.Name = "Abilitazione Invio Stato Uscita 2 Asincrono";
            ((iVarToDriver)VVAR_DO2_TX_ENABLE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_RISE_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_RISE_EDGE;
            CALRAVEL.Vars.Var VVAR_DO2_RISE_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DO2_RISE_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO2_RISE_EDGE.Name = "Abilitazione Invio Stato Uscita 2 Asincrono Fronte Salita";
            ((iVarToDriver)VVAR_DO2_RISE_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);

            TheVarAddress.ID = URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_FALLING_EDGE.ToString();
            TheVarAddress.EnumID = (int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_FALLING_EDGE;
            CALRAVEL.Vars.Var VVAR_DO2_FALLING_EDGE = _vars.Add(this, TheVarAddress);
            VVAR_DO2_FALLING_EDGE.ProtocolConfig.GetValuesFrom(classicProto);
            VVAR_DO2_FALLING_EDGE.Name = "Abilitazione Invio Stato Uscita 2 Asincrono Fronte Discesa";
            ((iVarToDriver)VVAR_DO2_FALLING_EDGE).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_ON_WRITE);
            #endregion
        }

        #region ---| Public Methods |--------------------------------------------------------------
        /// <summary>
        /// Interface for variables IN user code.
        /// </summary>
        public override TaskAsyncResult ExecuteVarRead(string VarName) {

            // The variable is looked up by its ID string, and the switch keys on its EnumID.
            Var aVar = Vars.get_ItemFromID(VarName);

            // Listed and unlisted IDs both end in the same Read call with an empty argument list,
            // so adding or removing a case here does not change what happens.
            switch ((URTBB.VARS_MODBUS_LoRaWAN)aVar.Address.EnumID) {

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_NET_ID:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:

                    // Read gets no extra arguments. What is actually requested is decided later
                    // from the variable's EnumID in NetRequest's read branch.
                    return aVar.Read(new ArrayList());

                default:

                    return aVar.Read(new ArrayList());
            }
        }

        /// <summary>
        /// Interface for variables OUT user code.
        /// </summary>
        /// <param name="VarName"></param>
        /// <param name="Value"></param>
        public override TaskAsyncResult ExecuteVarWrite(string VarName, object Value) {
            // The variable found by ID decides how Value is packed. For block writes Value must be
            // a byte array that BytesToObject turns into a ushort[] or float[], otherwise the
            // casts below throw InvalidCastException.
            Var aVar = Vars.get_ItemFromID(VarName);

            URTBB.VARS_MODBUS_LoRaWAN varID = (URTBB.VARS_MODBUS_LoRaWAN)aVar.Address.EnumID;

            // Only the listed IDs are passed on. Any other ID leaves the switch, and the method
            // returns null without writing.
            switch (varID) {


                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT1_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT2_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE2:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE3:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_FACTORY_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DELETE_STORED_DATA:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TX_TIME:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SEND_DATA:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_FACTORY_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL:
                    ArrayList args;

                    // The output setup blocks carry three words. The ArrayList capacity is only an
                    // initial size, so the real count is whatever the byte array held, and
                    // NetRequest later copies those values into a ushort[3].
                    if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT1_WRITE ||
                        varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT2_WRITE) {
                        ushort[] regsValues = null;

                        // Each element is added as a boxed ushort, which is the type NetRequest
                        // unboxes with (ushort)item. Adding any other numeric type here would make
                        // that unboxing throw.
                        regsValues = (ushort[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(3);

                        foreach (ushort data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE) {
                        // The digital I/O block carries twelve words, one per flag.
                        ushort[] regsValues = null;

                        regsValues = (ushort[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(12);

                        foreach (ushort data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP_WRITE ||
                        varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS_WRITE) {
                        // NetRequest uses four words for the loop block and six for the settings
                        // block. The shared initial capacity of 4 limits neither.
                        ushort[] regsValues = null;

                        regsValues = (ushort[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(4);

                        foreach (ushort data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE) {
                        // The LoRa module block carries nine words.
                        ushort[] regsValues = null;

                        regsValues = (ushort[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(9);

                        foreach (ushort data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE3 ||
                        varID == URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC_WRITE) {
                        // Module block 3 and the RTC write both take two words.
                        ushort[] regsValues = null;

                        regsValues = (ushort[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(2);

                        foreach (ushort data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION_WRITE) {
                        // The sampling/transmission block takes two words.
                        ushort[] regsValues = null;

                        regsValues = (ushort[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(2);

                        foreach (ushort data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT_WRITE) {
                        // Calibration writes are floats, not words, so the byte array must unpack
                        // to float[]. Each float is boxed so that NetRequest's (float)item
                        // unboxing succeeds; the URT block has four values.
                        float[] regsValues = null;
                        regsValues = (float[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(4);

                        foreach (float data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else if (varID == URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100_WRITE) {
                        // The PT100 calibration block takes two floats, following the same rules
                        // as the URT block.
                        float[] regsValues = null;
                        regsValues = (float[])((byte[])Value).BytesToObject();
                        ArrayList lista = new ArrayList(2);

                        foreach (float data in regsValues) { lista.Add(data); }

                        return aVar.Write(lista);
                    }
                    else {
                        // Every other accepted ID sends Value unchanged as the single argument.
                        // NetRequest converts it with Convert.ToSingle, casts it to string for
                        // VAR_SENSOR_SN, or ignores it for the command IDs.
                        args = new ArrayList();
                        args.Add(Value);
                        return aVar.Write(args);
                    }

            }

            // This line is reached only by IDs missing from the case list above.
            return null;

        }
        #endregion


        #region ---| Protected Methods |-----------------------------------------------------------

        /// <summary>
        /// Serves one task command for this device. For writes it copies the command's arguments
        /// into the payload the driver expects, sends it through WriteOutput, and stores the sent
        /// value locally with SetVarValueByNetRequestEx. For reads it sends one holding-register
        /// request through ReadProcessValue, converts the reply, and for block variables spreads
        /// the words over the field variables before storing 0 in the block variable. Actions other
        /// than the two write kinds and the two read kinds do nothing.
        /// </summary>
        protected override void NetRequest(TaskCommandEventArgs args) {

            // WriteOutput and SimpleReadRequest overwrite the command's Args. Every case therefore
            // copies what it needs from Args before calling them.
            TaskCommand _thisCommand = (TaskCommand)args.Command;
            // The three result lists start empty. Each read case passes the list whose element
            // type selects the ReadProcessValue overload it needs.
            List<float> OutPutValue = new List<float>();
            List<string> OutPutString = new List<string>();
            List<ushort> OutPutshort = new List<ushort>();
            // Dispatch uses the variable's EnumID, not its name.
            URTBB.VARS_MODBUS_LoRaWAN varID = (URTBB.VARS_MODBUS_LoRaWAN)_thisCommand.Var.Address.EnumID;
            // aggiunta is the write index into the fixed-size arrays below and is reset to 0
            // before each copy.
            int aggiunta = 0;

            switch (_thisCommand.Action) {
                case TASK_ACTION.TACTION_WRITE:
                case TASK_ACTION.TACTION_SILENT_WRITE:
                    switch (varID) {
                        // This block takes four words. A fifth argument would throw
                        // IndexOutOfRangeException, and fewer arguments leave the trailing words
                        // at 0.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP_WRITE:
                            ushort[] regsValue_SetupLoopWrite = null;
                            aggiunta = 0;
                            regsValue_SetupLoopWrite = new ushort[4];
                            foreach (object item in _thisCommand.Args) {
                                // (ushort)item is an unboxing cast, so each argument must be a
                                // boxed ushort, as ExecuteVarWrite builds them; a boxed int would
                                // throw InvalidCastException.
                                regsValue_SetupLoopWrite[aggiunta] = (ushort)item;
                                aggiunta++;
                            }

                            // The array is filled before WriteOutput clears Args.
                            // SetVarValueByNetRequestEx then stores that same array as the
                            // variable's value.
                            WriteOutput(varID, regsValue_SetupLoopWrite, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_SetupLoopWrite);

                            break;

                        // The two output setup writes share a three-word layout and reuse the
                        // array variable declared in the case above.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT1_WRITE:
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT2_WRITE:

                            aggiunta = 0;
                            regsValue_SetupLoopWrite = new ushort[3];
                            foreach (object item in _thisCommand.Args) {
                                regsValue_SetupLoopWrite[aggiunta] = (ushort)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_SetupLoopWrite, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_SetupLoopWrite);
                            break;

                        // The serial number is sent as a string. Args[0] must already be a string,
                        // or the cast throws InvalidCastException.
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:

                            string regsValue_SENSOR_SN = (string)_thisCommand.Args[0];

                            WriteOutput(varID, regsValue_SENSOR_SN, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_SENSOR_SN);
                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TYPE:

                            // The value is sent as a float but stored as the argument's string
                            // form, taken before WriteOutput replaces the args.
                            string regsValue_LORA_TYPE = _thisCommand.Args[0].ToString();
                            WriteOutput(varID, Convert.ToSingle(regsValue_LORA_TYPE), _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_LORA_TYPE);
                            break;
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE:
                            aggiunta = 0;
                            regsValue_SetupLoopWrite = new ushort[1];
                            foreach (object item in _thisCommand.Args) {
                                regsValue_SetupLoopWrite[aggiunta] = (ushort)item;
                                aggiunta++;
                            }
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_SetupLoopWrite);
                            break;
                        // For these command registers the float 1 is sent whatever argument
                        // arrived, and 1 is stored as the value. The int literal binds to the
                        // float overload of WriteOutput, the only one an int converts to
                        // implicitly.
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_RESET:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_FACTORY_RESET:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DELETE_STORED_DATA:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SEND_DATA:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RESET:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_FACTORY_RESET:
                            WriteOutput(varID, 1, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, 1);
                            break;


                        // Twelve words are copied, one per DI/DO flag, in the order of the read
                        // block.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE:
                            aggiunta = 0;
                            ushort[] regsValue_VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE = null;
                            regsValue_VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE = new ushort[12];
                            foreach (object item in _thisCommand.Args) {
                                regsValue_VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE[aggiunta] = (ushort)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE);

                            break;

                        // Nine words are copied for the LoRa module block.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE:
                            aggiunta = 0;
                            ushort[] regsValue_VARS_FD_LORA_MODULE_WRITE = null;
                            regsValue_VARS_FD_LORA_MODULE_WRITE = new ushort[9];
                            foreach (object item in _thisCommand.Args) {
                                regsValue_VARS_FD_LORA_MODULE_WRITE[aggiunta] = (ushort)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_VARS_FD_LORA_MODULE_WRITE, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_VARS_FD_LORA_MODULE_WRITE);

                            break;

                        // Sampling/transmission and the RTC write share one two-word copy.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION_WRITE:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC_WRITE:

                            aggiunta = 0;
                            ushort[] regsValue_VARS_FD_SAMPLING_TRANSMISSION_WRITE = null;
                            regsValue_VARS_FD_SAMPLING_TRANSMISSION_WRITE = new ushort[2];
                            foreach (object item in _thisCommand.Args) {
                                regsValue_VARS_FD_SAMPLING_TRANSMISSION_WRITE[aggiunta] = (ushort)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_VARS_FD_SAMPLING_TRANSMISSION_WRITE, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_VARS_FD_SAMPLING_TRANSMISSION_WRITE);

                            break;

                        // Six words are copied. Fewer arguments leave the remaining words at 0,
                        // and more than six throw IndexOutOfRangeException.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS_WRITE:
                            aggiunta = 0;
                            ushort[] regsValue_VARS_FD_SETTINGS_WRITE = new ushort[6];
                            foreach (object item in _thisCommand.Args) {
                                regsValue_VARS_FD_SETTINGS_WRITE[aggiunta] = (ushort)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_VARS_FD_SETTINGS_WRITE, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_VARS_FD_SETTINGS_WRITE);

                            break;

                        // Two words are copied for module block 3.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE3:
                            aggiunta = 0;
                            ushort[] regsValue_VVARS_FD_LORA_MODULE_WRITE3 = null;
                            regsValue_VVARS_FD_LORA_MODULE_WRITE3 = new ushort[2];

                            foreach (object item in _thisCommand.Args) {
                                regsValue_VVARS_FD_LORA_MODULE_WRITE3[aggiunta] = (ushort)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_VVARS_FD_LORA_MODULE_WRITE3, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_VVARS_FD_LORA_MODULE_WRITE3);

                            break;

                        // Four floats are copied. (float)item unboxes, so each argument must be a
                        // boxed float, which ExecuteVarWrite provides by unpacking a float[].
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT_WRITE:
                            aggiunta = 0;
                            float[] regsValue_VVARS_FD_CAL_URT_WRITE = null;
                            regsValue_VVARS_FD_CAL_URT_WRITE = new float[4];

                            foreach (object item in _thisCommand.Args) {
                                // A boxed double or int here would throw InvalidCastException,
                                // because unboxing needs the exact type.
                                regsValue_VVARS_FD_CAL_URT_WRITE[aggiunta] = (float)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_VVARS_FD_CAL_URT_WRITE, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_VVARS_FD_CAL_URT_WRITE);

                            break;

                        // Two floats are copied, under the same unboxing rule as the URT block.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100_WRITE:
                            aggiunta = 0;
                            float[] regsValue_VVARS_FD_CAL_PT100_WRITE = null;
                            regsValue_VVARS_FD_CAL_PT100_WRITE = new float[2];

                            foreach (object item in _thisCommand.Args) {
                                regsValue_VVARS_FD_CAL_PT100_WRITE[aggiunta] = (float)item;
                                aggiunta++;
                            }

                            WriteOutput(varID, regsValue_VVARS_FD_CAL_PT100_WRITE, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regsValue_VVARS_FD_CAL_PT100_WRITE);

                            break;

                        // Any other writable ID is sent as one float.
                        default:
                            // Convert.ToSingle accepts boxed numbers, booleans and numeric
                            // strings, e.g. "9600" gives 9600f. Strings are parsed with the
                            // current culture, and text that is not a number throws
                            // FormatException.
                            float regValue = Convert.ToSingle(_thisCommand.Args[0]);
                            WriteOutput(varID, regValue, _thisCommand);
                            SetVarValueByNetRequestEx(_thisCommand.Var, regValue);
                            break;
                    }
                    break;
                // Every read case below makes exactly one driver request through ReadProcessValue
                // and then converts the reply. IDs without a case send nothing.
                case TASK_ACTION.TACTION_READ:
                case TASK_ACTION.TACTION_SILENT_READ:

                    switch (varID) {

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:
                            // One float comes back, and ReturnURT_FloatValuesFromRegisters scales
                            // it by ID. Outputs, raw PT100, thresholds and hysteresis are divided
                            // by ten, baud codes become rates, and the rest pass through
                            // unchanged.
                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            // The variable is looked up again by its full address, and the scaled
                            // value, such as 23.5 or 9600, is stored there.
                            SetVarValueByNetRequestEx(Vars[_thisCommand.Var.Address.FullAddress], ReturnURT_FloatValuesFromRegisters(varID, OutPutValue));
                            break;

                        // At least seven words are needed, since words 0-2 and 4-6 are used. A
                        // shorter reply throws ArgumentOutOfRangeException from the list indexer.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT:

                            string VAR_DO1_TYPEvalue;
                            string VAR_DO2_TYPEvalue;

                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            // Type codes become DO1_2_TYPE names, e.g. 3 gives "TEMP_HIGH". Word 4
                            // is output 2's type, four words after output 1's.
                            VAR_DO1_TYPEvalue = ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE, OutPutshort[0]);
                            // Output 2's fields sit four words after output 1's, giving the pairs
                            // 0/4, 1/5 and 2/6. Threshold and hysteresis are stored as the raw
                            // ushort.
                            VAR_DO2_TYPEvalue = ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE, OutPutshort[4]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE, VAR_DO1_TYPEvalue);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE, VAR_DO2_TYPEvalue);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD, OutPutshort[1]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD, OutPutshort[5]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS, OutPutshort[2]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS, OutPutshort[6]);
                            // The block variable itself is reset to 0 once its fields are
                            // distributed. The same pattern ends each block case below.
                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP:

                            string VAR_LOOPTYPEvalue;

                            // The loop block needs four words: type, low, high and break.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            VAR_LOOPTYPEvalue = ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE, OutPutshort[0]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE, VAR_LOOPTYPEvalue);
                            // Math.Round on a whole number leaves it unchanged, so low and high
                            // are stored as the register value widened to double, e.g. 400 stays
                            // 400.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW, Math.Round((double)OutPutshort[1]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH, Math.Round((double)OutPutshort[2]));
                            // The break word has no table, so the ushort text helper returns it as
                            // its decimal text, e.g. "2".
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK, OutPutshort[3]));
                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID:

                            string VAR_IDvalue = string.Empty;

                            // The words are joined with dots. [12, 345, 6] first gives
                            // "12.345.6.", and trimming at the last dot leaves "12.345.6".
                            ReadProcessValue(_thisCommand, varID, OutPutshort);

                            for (int i = 0; i < OutPutshort.Count; i++) {
                                VAR_IDvalue = VAR_IDvalue + OutPutshort[i].ToString() + ".";
                            }
                            // An empty reply leaves no dot, so LastIndexOf returns -1 and
                            // Substring throws ArgumentOutOfRangeException.
                            VAR_IDvalue = VAR_IDvalue.Substring(0, VAR_IDvalue.LastIndexOf("."));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID, VAR_IDvalue);

                            break;
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA:

                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            // The register is in hundredths: 1234 / 100.0 gives 12.34, rounded to
                            // two decimals and stored as a double.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA, Math.Round(OutPutValue[0] / 100.0, 2));

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS:
                            // The settings block needs six words. Words 1, 3 and 4 go through the
                            // ushort text mapping, e.g. baud code 2 gives "9600", while words 0, 2
                            // and 5 are stored as raw numbers.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR, OutPutshort[0]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE, OutPutshort[1]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS, OutPutshort[2]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY, OutPutshort[3]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT, OutPutshort[4]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN, OutPutshort[5]);
                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS, 0);
                            break;
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
                            // One float comes back and the float-list text helper maps it by ID.
                            // For example, VAR_SENSOR_TYPE 2 gives "PT100", and an unknown code
                            // gives the number as text.
                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            SetVarValueByNetRequestEx(Vars[_thisCommand.Var.Address.FullAddress], ReturnURT_StringValuesFromRegisters(varID, OutPutValue));
                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                            // These two IDs come back from the driver as a string and are stored
                            // as they are.
                            ReadProcessValue(_thisCommand, varID, OutPutString);
                            SetVarValueByNetRequestEx(Vars[_thisCommand.Var.Address.FullAddress], ReturnURT_StringValuesFromRegisters(varID, OutPutString));
                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW:

                            string VAR_IDstring;
                            // Words 0 and 4 are the revisions, and words 5-14 hold one character
                            // each, so the reply needs at least 15 words.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);

                            VAR_IDstring = string.Empty;
                            for (int i = 5; i <= 14; i++) {
                                // Convert.ToChar takes each word as a UTF-16 code unit, e.g. 80
                                // gives 'P'. A zero word adds a '\0' character rather than ending
                                // the string.
                                VAR_IDstring = VAR_IDstring + Convert.ToChar(OutPutshort[i]).ToString();
                            }
                            // The revision words are stored as raw ushort numbers.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION, OutPutshort[0]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION, OutPutshort[4]);
                            // The ten-character string goes into VAR_HW_MODEL, the same variable
                            // that a single read fills from a driver string.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL, VAR_IDstring);

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW, 0);
                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION:

                            string VAR_IDstring_VARS_LORA_INFORMATION;
                            string VAR_IDstring_VARS_LORA_DEVEUI;
                            string VAR_IDstring_VARS_LORA_APPEUI;
                            string VAR_IDstring_VARS_LORA_NET_ID;

                            // The information block needs at least 19 words, since the highest
                            // index used is 18.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            VAR_IDstring_VARS_LORA_INFORMATION = "";

                            // Words 0 and 1 are written in decimal with nothing between them, e.g.
                            // 1 and 5 give "15".
                            for (int i = 0; i < 2; i++) {
                                VAR_IDstring_VARS_LORA_INFORMATION = VAR_IDstring_VARS_LORA_INFORMATION + Convert.ToString(OutPutshort[i]);
                            }

                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION, VAR_IDstring_VARS_LORA_INFORMATION);

                            VAR_IDstring_VARS_LORA_DEVEUI = "";
                            string dla;

                            // Each of words 2-5 becomes four lowercase hex digits, padded with
                            // zeros on the left, and then has its two bytes swapped. For example,
                            // 0x1A2B gives "1a2b" and then "2b1a", and 0xF gives "000f" and then
                            // "0f00".
                            for (int i = 2; i <= 5; i++) {
                                dla = Convert.ToString(OutPutshort[i], 16);

                                // The do-while runs only when the string has fewer than four
                                // digits and pads it to exactly four. A ushort in base 16 never
                                // needs more than four digits.
                                if (dla.ToString().Length < 4) {
                                    do {
                                        dla = "0" + dla;
                                    }
                                    while (dla.ToString().Length < 4);
                                }
                                // Substring(2,2) takes the low byte's digits and Substring(0,2)
                                // the high byte's, so each word's bytes appear in reverse order in
                                // the text.
                                dla = dla.ToString().Substring(2, 2) + dla.ToString().Substring(0, 2);
                                VAR_IDstring_VARS_LORA_DEVEUI = VAR_IDstring_VARS_LORA_DEVEUI + dla + " ";
                            }
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI, VAR_IDstring_VARS_LORA_DEVEUI);
                            VAR_IDstring_VARS_LORA_APPEUI = "";

                            // Words 10-13 are concatenated in decimal with no separator. Words 6-9
                            // are not used by this case.
                            for (int i = 10; i <= 13; i++) {
                                VAR_IDstring_VARS_LORA_APPEUI = VAR_IDstring_VARS_LORA_APPEUI + Convert.ToString(OutPutshort[i]);
                            }

                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI, VAR_IDstring_VARS_LORA_APPEUI);
                            VAR_IDstring_VARS_LORA_APPEUI = "";
                            VAR_IDstring_VARS_LORA_NET_ID = "";
                            // Words 14-15 are concatenated in decimal in the same way.
                            for (int i = 14; i <= 15; i++) {
                                VAR_IDstring_VARS_LORA_NET_ID = VAR_IDstring_VARS_LORA_NET_ID + Convert.ToString(OutPutshort[i]);
                            }

                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_NET_ID, VAR_IDstring_VARS_LORA_NET_ID);
                            // Status, RSSI and exec status are stored as the raw ushort values of
                            // words 16-18.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS, OutPutshort[16]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI, OutPutshort[17]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS, OutPutshort[18]);

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION, 0);


                            break;

                        // A single read of a state variable stores the raw float, e.g. 1. The
                        // REALTIME1 block writes "ON"/"OFF" to the same variables instead.
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD:

                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD, OutPutValue[0]);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT:

                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT, OutPutValue[0]);

                            break;
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT:

                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT, OutPutValue[0]);

                            break;
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD:

                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD, OutPutValue[0]);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1:

                            // The block needs at least 14 words. Each word is converted to float
                            // first, then cast to Int16 and divided by 10, for example 235 becomes
                            // 23.5.
                            ReadProcessValue(_thisCommand, varID, OutPutValue);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT, OutPutValue[0]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT, OutPutValue[4]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT, OutPutValue[5]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD, ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD, OutPutValue[7]));

                            // Any nonzero state word gives "ON" and zero gives "OFF". Words 10-13
                            // cover output 1, output 2, input 1 and input 2 in that order.
                            if (OutPutValue[10] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD, "OFF");
                            if (OutPutValue[11] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD, "OFF");
                            if (OutPutValue[12] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT, "OFF");
                            if (OutPutValue[13] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT, "OFF");

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1, 0);
                            break;

                        // Only words 0 and 4 are used, so at least five words are required.
                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2:

                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE, OutPutshort[0]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE, OutPutshort[4]));
                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2, 0);

                            break;
                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:

                            // VAR_LOOP_TYPE comes back as one boxed ushort, not an array, as its
                            // return case in ReadProcessValue expects.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE, ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE, OutPutshort[0]));

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION:

                            // The two words are copied unchanged.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME, OutPutshort[0]);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TX_TIME, OutPutshort[1]);

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT:

                            // Words 0, 3 and 5 are the flags, so at least six words are required.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            if (OutPutshort[0] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE, "OFF");
                            if (OutPutshort[3] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE, "OFF");
                            if (OutPutshort[5] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE, "OFF");

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE:

                            string VAR_IDstring_VARS_FD_LORA_MODULE;
                            string VAR_IDstring1;

                            // Nine words are needed: words 0-7 form the key text and word 8 is the
                            // security value.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            VAR_IDstring_VARS_FD_LORA_MODULE = "";
                            VAR_IDstring1 = "";

                            // This uses the same pad-and-swap as DEVEUI: each word becomes four
                            // hex digits with its bytes swapped, followed by a space. Eight words
                            // therefore give eight groups and a trailing space.
                            for (int i = 0; i < 8; i++) {
                                VAR_IDstring1 = Convert.ToString(OutPutshort[i], 16);

                                if (VAR_IDstring1.ToString().Length < 4) {
                                    do {
                                        VAR_IDstring1 = "0" + VAR_IDstring1;
                                    }
                                    while (VAR_IDstring1.ToString().Length < 4);
                                }
                                VAR_IDstring1 = VAR_IDstring1.ToString().Substring(2, 2) + VAR_IDstring1.ToString().Substring(0, 2);
                                VAR_IDstring_VARS_FD_LORA_MODULE = VAR_IDstring_VARS_FD_LORA_MODULE + VAR_IDstring1 + " ";
                            }

                            // The key text is stored exactly as built, including its trailing
                            // space.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY, VAR_IDstring_VARS_FD_LORA_MODULE);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY, OutPutshort[8]);

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2:

                            // Only word 0 is used.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);

                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR, OutPutshort[0]);

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3:

                            ReadProcessValue(_thisCommand, varID, OutPutshort);

                            // A nonzero word means "ON".
                            if (OutPutshort[0] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN, "OFF");
                            if (OutPutshort[1] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE, "OFF");

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:

                            // VAR_LORA_ACK goes through the array path, because its
                            // ReadProcessValue case breaks instead of returning. Only word 0 is
                            // used.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            if (OutPutshort[0] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK, "OFF");

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:

                            // This also goes through the array path, and word 0 is stored as the
                            // retry count.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES, OutPutshort[0]);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC:
                            ushort wordA = new ushort();
                            ushort wordB = new ushort();

                            // Word 0 is passed as the low word and word 1 as the high word, with
                            // the swap flag set, so seconds = word1 × 65536 + word0.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            System.DateTime OutputValueDATE;

                            wordA = OutPutshort[0];
                            wordB = OutPutshort[1];
                            // For words [0, 1] the result is 65536 seconds after the epoch,
                            // converted to local time.
                            OutputValueDATE = ConvertUShortsToDateTime(wordA, wordB, true);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC, OutputValueDATE);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT:

                            // The twelve flag words come in a fixed order: DI1 enable, rise, fall;
                            // DI2 enable, rise, fall; then the same three for DO1 and for DO2.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            if (OutPutshort[0] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_TX_ENABLE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_TX_ENABLE, "OFF");
                            if (OutPutshort[1] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_RISE_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_RISE_EDGE, "OFF");
                            if (OutPutshort[2] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_FALLING_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_FALLING_EDGE, "OFF");
                            if (OutPutshort[3] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_TX_ENABLE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_TX_ENABLE, "OFF");
                            if (OutPutshort[4] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_RISE_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_RISE_EDGE, "OFF");
                            if (OutPutshort[5] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_FALLING_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_FALLING_EDGE, "OFF");

                            // Words 6-11 are the output flags, so the reply must have at least
                            // twelve words.
                            if (OutPutshort[6] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TX_ENABLE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TX_ENABLE, "OFF");
                            if (OutPutshort[7] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_RISE_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_RISE_EDGE, "OFF");
                            if (OutPutshort[8] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_FALLING_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_FALLING_EDGE, "OFF");
                            if (OutPutshort[9] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TX_ENABLE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TX_ENABLE, "OFF");
                            if (OutPutshort[10] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_RISE_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_RISE_EDGE, "OFF");
                            if (OutPutshort[11] > 0) SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_FALLING_EDGE, "ON"); else SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_FALLING_EDGE, "OFF");

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT:

                            // Eight words become four floats. In each pair the first word is
                            // passed as Data1, which ConvertDWord2Single places in the lower two
                            // bytes.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            // For example, words 0x0000 and 0x3F80 give a gain of 1.0 on a
                            // little-endian machine.
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN, ConvertDWord2Single(OutPutshort[0], OutPutshort[1]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET, ConvertDWord2Single(OutPutshort[2], OutPutshort[3]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN, ConvertDWord2Single(OutPutshort[4], OutPutshort[5]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET, ConvertDWord2Single(OutPutshort[6], OutPutshort[7]));

                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT, 0);

                            break;

                        case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100:
                            // Four words give two floats: gain from words 0-1 and offset from
                            // words 2-3.
                            ReadProcessValue(_thisCommand, varID, OutPutshort);
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN, ConvertDWord2Single(OutPutshort[0], OutPutshort[1]));
                            SetVarValueByNetRequestEx((int)URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET, ConvertDWord2Single(OutPutshort[2], OutPutshort[3]));
                            SetVarValueByNetRequestEx((Int32)URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100, 0);
                            break;

                    }
                    // An action other than the four handled read and write kinds falls through
                    // both switches and does nothing.
                    break;
            }
        }

        /// <summary>
        /// Joins two registers into a count of seconds since the Unix epoch in UTC and returns it
        /// as local time. With isWordSwap true, wordHigh is the upper half: wordHigh 1 and wordLow
        /// 0 give 65536 seconds, which is 18 h 12 min 16 s after the epoch before ToLocalTime
        /// shifts it to the machine's time zone.
        /// </summary>
        private DateTime ConvertUShortsToDateTime(ushort wordLow, ushort wordHigh, bool isWordSwap) {
            System.DateTime dt1970 = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
            DateTime conversion;
            uint seconds;

            // Each ushort is promoted to int before the shift. In the default unchecked context
            // the (uint) cast keeps the 32-bit pattern, so the full unsigned range of seconds is
            // possible.
            if (isWordSwap)
                seconds = (uint)((wordHigh << 16) | wordLow);
            else
                seconds = (uint)((wordLow << 16) | wordHigh);

            // AddSeconds takes a double, and even the largest uint stays within DateTime's range.
            conversion = dt1970.AddSeconds(seconds);
            // The conversion depends on the time-zone settings of the machine running it, so the
            // same registers can show different clock times on different hosts.
            return conversion.ToLocalTime();
        }

        /// <summary>
        /// Replaces the command's arguments with [varID, payload] and hands the command to the
        /// driver. Args is cleared first, so callers must copy the original arguments before
        /// calling. The four overloads differ only in payload type, and C# picks one by the static
        /// type of the argument.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_LoRaWAN varID, float Output, TaskCommand cmd) {
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            // A new TaskCommandEventArgs wraps the same command object, so the driver sees the
            // rebuilt Args on it.
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));
        }

        /// <summary>
        /// This overload takes a ushort[] payload for word blocks. The array is added as one
        /// element, so Args holds exactly two entries.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_LoRaWAN varID, ushort[] Output, TaskCommand cmd) {
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));
        }
        /// <summary>
        /// This overload takes a float[] payload, used by the calibration blocks.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_LoRaWAN varID, float[] Output, TaskCommand cmd) {
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));
        }

        /// <summary>
        /// This overload takes a string payload, used for the serial number.
        /// </summary>
        private void WriteOutput(URTBB.VARS_MODBUS_LoRaWAN varID, string Output, TaskCommand cmd) {
            cmd.Args.Clear();
            cmd.Args.Add(varID);
            cmd.Args.Add(Output);
            cmd.DriverRequest(new TaskCommandEventArgs(cmd));
        }

        /// <summary>
        /// Sends the read for the two text variables and expects RtnArgs[0] to be a string. Any
        /// other ID sends nothing and leaves the list empty.
        /// </summary>
        private void ReadProcessValue(TaskCommand cmd, URTBB.VARS_MODBUS_LoRaWAN VarID, List<String> processValue) {
            switch (VarID) {

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                    SimpleReadRequest(VarID, cmd);
                    // The string cast throws InvalidCastException if the driver returns anything
                    // else, and a null reply adds null.
                    processValue.Add((string)cmd.RtnArgs[0]);
                    break;
            }
        }

        /// <summary>
        /// Word reads come in two forms. Cases that break expect RtnArgs[0] to be a ushort[] and
        /// copy every word at the end, while cases that return expect a single boxed ushort. Every
        /// ID that NetRequest passes here has a case.
        /// </summary>
        private void ReadProcessValue(TaskCommand cmd, URTBB.VARS_MODBUS_LoRaWAN VarID, List<ushort> processValue) {
            ushort[] strs = null;
            switch (VarID) {

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK, cmd);

                    break;
                // For single-word outputs the reply is unboxed as ushort, so a boxed short or int
                // would throw InvalidCastException.
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT, cmd);
                    processValue.Add((ushort)(cmd.RtnArgs[0]));
                    return;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT, cmd);
                    processValue.Add((ushort)(cmd.RtnArgs[0]));
                    return;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT, cmd);
                    processValue.Add((ushort)(cmd.RtnArgs[0]));
                    return;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID, cmd);
                    break;
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION, cmd);
                    break;

                // VAR_LOOP_TYPE uses the single-word form.
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE, cmd);
                    processValue.Add((ushort)(cmd.RtnArgs[0]));
                    return;
            }
            // This is the shared array path. Words are appended in order, so a list index equals
            // the word's offset within the block.
            strs = (ushort[])cmd.RtnArgs[0];

            foreach (ushort value in strs) {
                processValue.Add(value);
            }
        }


        /// <summary>
        /// For float reads, most cases unbox RtnArgs[0] directly as float, which works only if the
        /// driver returns a boxed float. Loop low/high expect a boxed ushort and PT100_RAW a boxed
        /// short, each widened to float. The block IDs near the end only send the request and add
        /// nothing, except VARS_FD_REALTIME1.
        /// </summary>
        private void ReadProcessValue(TaskCommand cmd, URTBB.VARS_MODBUS_LoRaWAN VarID, List<float> processValue) {
            switch (VarID) {
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW, cmd);
                    // (float)(ushort) unboxes first and then widens. A plain (float) cast would
                    // throw on a boxed ushort.
                    processValue.Add((float)(ushort)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH, cmd);
                    processValue.Add((float)(ushort)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW, cmd);
                    // Unboxing as short keeps the sign, so -105 stays -105.
                    processValue.Add((float)(short)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL, cmd);
                    // This unboxing needs a boxed float. A ushort reply would throw
                    // InvalidCastException.
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;
                #region OTHERVARS
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;
                // The block IDs from here on only send the request. The list stays empty, so a
                // caller indexing it would get ArgumentOutOfRangeException.
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION:

                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION, cmd);
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_NET_ID:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS, cmd);

                    break;

                // VARS_FD_REALTIME1 is the only block in this overload whose words are copied, so
                // NetRequest can index words 0-13 of its reply.
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1, cmd);

                    ushort[] strs = null;

                    // strs is a local of this switch section, and each ushort widens to float
                    // exactly.
                    strs = (ushort[])cmd.RtnArgs[0];
                    foreach (ushort value in strs) {
                        processValue.Add((float)value);
                    }
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE, cmd);
                    processValue.Add((float)(cmd.RtnArgs[0]));
                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN, cmd);

                    break;

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE:
                    SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE, cmd);

                    break;

                #endregion
            }
        }

        /// <summary>
        /// Every read goes through here. Args is replaced by the single action list from
        /// ReadCommands and the command is passed to the driver. Callers read cmd.RtnArgs straight
        /// afterwards, so they rely on the reply being present when DriverRequest returns.
        /// </summary>
        private void SimpleReadRequest(URTBB.VARS_MODBUS_LoRaWAN varID, TaskCommand cmd) {
            cmd.Args.Clear();
            cmd.Args.Add(ReadCommands(varID));

            cmd.DriverRequest(new TaskCommandEventArgs(cmd));
        }

        /// <summary>
        /// Builds an action list holding one READ_HOLDING_REGISTERS action for any known readable
        /// ID and returns it through the action's Parent. Nothing here sets an address or a count.
        /// Unknown IDs throw CALRAVELException with the invalid-address code, which propagates out
        /// through SimpleReadRequest and NetRequest.
        /// </summary>
        private PRITAVIKActions ReadCommands(URTBB.VARS_MODBUS_LoRaWAN varID) {
            PRITAVIKActions actions = new PRITAVIKActions();
            PRITAVIKAction action;

            switch (varID) {

                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_NET_ID:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:

                    // Every listed ID gets the same action type; the ID itself is not recorded on
                    // the action here.
                    action = actions.Add(PRITAVIKActionType.CWSACTIONTYPE_READ_HOLDING_REGISTERS);

                    break;

                default:
                    // Any ID missing from the list above ends here, so a new readable variable
                    // needs a case here before NetRequest can read it.
                    throw new CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_MODBUS_HOLDING_INVALIDADDRESS, "ReadCommands: Unknown VarID");

            }
            // The default case throws, so every path reaching this line has assigned action.
            return action.Parent;
        }
        /// <summary>
        /// Handler for properties USER code.
        /// </summary>
        /// <param name="VarName"></param>
        /// <param name="PropName"></param>
        public override object GetVarProp(string VarName, string PropName) {
            // Looks the variable up by ID. For listed IDs it returns the property named by
            // PropName, and unknown property names give null. For any unlisted ID it returns Value
            // whatever PropName is.
            try {
                CALRAVEL.Vars.Var aVar = Vars.get_ItemFromID(VarName);

                switch ((URTBB.VARS_MODBUS_LoRaWAN)aVar.Address.EnumID) {

                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_FW_REVISION:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEVEUI:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_APPEUI:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_NET_ID:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_DEV_STATUS:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_RSSI:
                    case URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_EXEC_STATUS:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_TX_ENABLE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_RISE_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_FALLING_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_TX_ENABLE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_RISE_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_FALLING_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TX_ENABLE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_RISE_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_FALLING_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TX_ENABLE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_RISE_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_FALLING_EDGE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ENCRYPT_KEY:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_NET_SECURITY:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_OUT_PWR:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_AUTO_JOIN:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ADAPTIVE_RATE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:
                        switch (PropName) {
                            case "VarMon":
                                // VarMon is cast to Int16 before boxing, so the caller receives a
                                // short.
                                return (Int16)aVar.VarMon;

                            case "Value":
                                return aVar.Value;
                            case "PolledValueAcquired":
                                return aVar.PolledValueAcquired;
                            case "Interval":
                                return aVar.Interval;
                            case "ValueIsValid":
                                return aVar.ValueIsValid;
                            default:
                                return null;
                        }
                    default:
                        // Unlisted IDs, such as the write-only block and command variables, return
                        // Value for any PropName.
                        return aVar.Value;

                }
            } catch {
                // Any exception from the lookup, the cast or a property read is swallowed and
                // returns null, so callers cannot tell a missing variable from a null value.
                return null;
            }
        }


        /// <summary>
        /// Maps one float register value to display text by ID. Codes are compared through
        /// float.ToString(), so only whole numbers such as 2 (text "2") match a table entry, while
        /// 2.5 falls to the default and is returned as "2.5". An empty list throws inside the try,
        /// and the catch reads the same index again, so that exception escapes.
        /// </summary>
        private String ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN VarID, List<float> RegistersValues) {
            string retval = string.Empty;

            float value_float1;
            try {
                switch (VarID) {
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                        value_float1 = RegistersValues[0];
                        // Stop-bit codes map as 0 → "1", 1 → "1.5" and 2 → "2".
                        switch (value_float1.ToString()) {
                            case "0":
                                retval = "1";
                                return retval;

                            case "1":
                                retval = "1.5";
                                return retval;

                            case "2":
                                retval = "2";
                                return retval;

                            default:
                                value_float1 = RegistersValues[0];
                                return value_float1.ToString();
                        }
                    // Loop-enable codes map as 0 → "Disattiva" and 1 → "Attiva".
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
                        value_float1 = RegistersValues[0];
                        switch (value_float1.ToString()) {
                            case "0":
                                retval = "Disattiva";
                                return retval;

                            case "1":
                                retval = "Attiva";
                                return retval;

                            default:
                                value_float1 = RegistersValues[0];
                                return value_float1.ToString();
                        }
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                        value_float1 = RegistersValues[0];
                        switch (value_float1.ToString()) {
                            case "0":
                                retval = "NO PARITY";
                                return retval;

                            case "1":
                                retval = "DISPARI";
                                return retval;

                            case "2":
                                retval = "PARI";
                                return retval;

                            default:
                                value_float1 = RegistersValues[0];

                                return value_float1.ToString();
                        }

                    // Sensor-type codes map as 0 → "Urt Singola", 1 → "Urt Doppia" and 2 →
                    // "PT100".
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                        value_float1 = RegistersValues[0];
                        switch (value_float1.ToString()) {
                            case "0":
                                retval = "Urt Singola";
                                return retval;

                            case "1":
                                retval = "Urt Doppia";
                                return retval;

                            case "2":
                                retval = "PT100";
                                return retval;

                            default:
                                value_float1 = RegistersValues[0];

                                return value_float1.ToString();
                        }
                    // Output-type codes 0-8 map to DO1_2_TYPE members. Enum ToString yields the
                    // member name, e.g. 5 gives "DEWPOINT_HIGH".
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:

                        value_float1 = RegistersValues[0];
                        switch (value_float1.ToString()) {
                            case "0":
                                retval = URTBB.DO1_2_TYPE.DISABLED.ToString();
                                return retval;

                            case "1":
                                retval = URTBB.DO1_2_TYPE.UR_HIGH.ToString();
                                return retval;

                            case "2":
                                retval = URTBB.DO1_2_TYPE.UR_LOW.ToString();
                                return retval;

                            case "3":
                                retval = URTBB.DO1_2_TYPE.TEMP_HIGH.ToString();
                                return retval;

                            case "4":
                                retval = URTBB.DO1_2_TYPE.TEMP_LOW.ToString();
                                return retval;

                            case "5":
                                retval = URTBB.DO1_2_TYPE.DEWPOINT_HIGH.ToString();
                                return retval;

                            case "6":
                                retval = URTBB.DO1_2_TYPE.DEWPOINT_LOW.ToString();
                                return retval;

                            case "7":
                                retval = URTBB.DO1_2_TYPE.PT100_HIGH.ToString();
                                return retval;

                            case "8":
                                retval = URTBB.DO1_2_TYPE.PT100_LOW.ToString();
                                return retval;
                            default:
                                value_float1 = RegistersValues[0];
                                return value_float1.ToString();
                        }

                    // Any other ID, including VAR_RS485_BAUDRATE, returns the number as text.
                    default:
                        value_float1 = RegistersValues[0];
                        return value_float1.ToString();
                }
            } catch {
                // The catch returns the same first element as text, so it only helps when the
                // failure came after the list read.
                value_float1 = RegistersValues[0];
                return value_float1.ToString();
            }
        }
        /// <summary>
        /// Applies the same kinds of table to a single ushort and adds loop type and baud rate.
        /// Codes outside a table return the number as text. An ID with no case returns an empty
        /// string, so an unexpected ID gives "" rather than a number.
        /// </summary>
        private String ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN VarID, UInt16 regValue) {

            string retval = string.Empty;

            switch (VarID) {

                // Loop-type codes 0-4 map to LOOP_TYPE_LoRa names, e.g. 2 gives "T_OUT".
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:

                    switch (regValue.ToString()) {
                        case "0":
                            retval = URTBB.LOOP_TYPE_LoRa.DISABLED.ToString();
                            return retval;

                        case "1":
                            retval = URTBB.LOOP_TYPE_LoRa.UR_OUT.ToString();
                            return retval;

                        case "2":
                            retval = URTBB.LOOP_TYPE_LoRa.T_OUT.ToString();
                            return retval;

                        case "3":
                            retval = URTBB.LOOP_TYPE_LoRa.DP_OUT.ToString();
                            return retval;

                        case "4":
                            retval = URTBB.LOOP_TYPE_LoRa.PT100_OUT.ToString();
                            return retval;

                        default:
                            return regValue.ToString();

                    }

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:

                    switch (regValue.ToString()) {
                        case "0":
                            retval = URTBB.DO1_2_TYPE.DISABLED.ToString();
                            return retval;

                        case "1":
                            retval = URTBB.DO1_2_TYPE.UR_HIGH.ToString();
                            return retval;

                        case "2":
                            retval = URTBB.DO1_2_TYPE.UR_LOW.ToString();
                            return retval;

                        case "3":
                            retval = URTBB.DO1_2_TYPE.TEMP_HIGH.ToString();
                            return retval;

                        case "4":
                            retval = URTBB.DO1_2_TYPE.TEMP_LOW.ToString();
                            return retval;

                        case "5":
                            retval = URTBB.DO1_2_TYPE.DEWPOINT_HIGH.ToString();
                            return retval;

                        case "6":
                            retval = URTBB.DO1_2_TYPE.DEWPOINT_LOW.ToString();
                            return retval;

                        case "7":
                            retval = URTBB.DO1_2_TYPE.PT100_HIGH.ToString();
                            return retval;

                        case "8":
                            retval = URTBB.DO1_2_TYPE.PT100_LOW.ToString();
                            return retval;

                        default:
                            return regValue.ToString();

                    }

                // Baud codes map to rate text, e.g. 6 gives "115200".
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:

                    switch (regValue.ToString()) {
                        case "0":
                            retval = "2400";
                            return retval;

                        case "1":
                            retval = "4800";
                            return retval;

                        case "2":
                            retval = "9600";
                            return retval;

                        case "3":
                            retval = "19200";
                            return retval;

                        case "4":
                            retval = "38400";
                            return retval;

                        case "5":
                            retval = "57600";
                            return retval;

                        case "6":
                            retval = "115200";
                            return retval;

                        default:
                            return regValue.ToString();

                    }

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                    switch (regValue.ToString()) {
                        case "0":
                            retval = "NO PARITY";
                            return retval;

                        case "1":
                            retval = "DISPARI";
                            return retval;

                        case "2":
                            retval = "PARI";
                            return retval;

                        default:
                            return regValue.ToString();

                    }

                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                    switch (regValue.ToString()) {
                        case "0":
                            retval = "1";
                            return retval;

                        case "1":
                            retval = "1.5";
                            return retval;

                        case "2":
                            retval = "2";
                            return retval;

                        default:
                            return regValue.ToString();

                    }

                // Loop break has no table, so the raw code is returned as text.
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK:
                    return regValue.ToString();


            }
            // Only IDs without a case reach this line.
            return string.Empty;
        }

        /// <summary>
        /// Returns the first string for any ID. An empty list throws in the try and again in the
        /// catch, so the exception escapes. A null first element makes ToString throw
        /// NullReferenceException, which the catch raises again.
        /// </summary>
        private String ReturnURT_StringValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN VarID, List<string> RegistersValues) {
            string retval = string.Empty;

            try {
                switch (VarID) {
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                        String value_string = Convert.ToString(RegistersValues[0]);
                        return value_string.ToString();
                    default:

                        return RegistersValues[0].ToString();
                }
            } catch {
                return RegistersValues[0].ToString();
            }
        }

        /// <summary>
        /// Scales one register value by ID. The four output IDs are cast to Int16 and divided by
        /// ten, e.g. 235 gives 23.5, while other IDs return the value unchanged.
        /// </summary>
        private float ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN VarID, float RegistersValues) {
            float retval = -1;
            try {
                switch (VarID) {
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:


                        // The float-to-Int16 cast truncates toward zero, which is exact for whole
                        // values within the Int16 range.
                        retval = (Int16)RegistersValues;

                        retval = (float)(retval / 10);

                        return (retval);
                    default:
                        retval = RegistersValues;
                        return retval;
                }
            } catch {
                retval = RegistersValues;
                return retval;
            }
        }

        /// <summary>
        /// Scales element 0 of the list by ID for single reads. Baud codes become rates; outputs,
        /// raw PT100, loop limits, thresholds and hysteresis are divided by ten; loop current is
        /// divided by one hundred. An empty list throws from the indexer, and the catch reads the
        /// same element again, so the exception escapes.
        /// </summary>
        private float ReturnURT_FloatValuesFromRegisters(URTBB.VARS_MODBUS_LoRaWAN VarID, List<float> RegistersValues) {
            float retval = -1;
            double ret = -1;
            Int16 signed;

            try {
                switch (VarID) {
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
                        float value_float1 = RegistersValues[0];
                        // The code is matched through its text form, e.g. 3f prints "3" and gives
                        // 19200f. Unlisted codes return the raw value.
                        switch (value_float1.ToString()) {
                            case "0":
                                retval = 2400;
                                return (retval);

                            case "1":
                                retval = 4800;
                                return (retval);

                            case "2":
                                retval = 9600;
                                return (retval);

                            case "3":
                                retval = 19200;
                                return (retval);

                            case "4":
                                retval = 38400;
                                return (retval);

                            case "5":
                                retval = 57600;
                                return (retval);

                            case "6":
                                retval = 115200;
                                return (retval);

                            default:
                                return RegistersValues[0];
                        }

                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:
                        // The Int16 cast gives the sign, which a negative reading keeps, so -12.5
                        // stays -12.5.
                        retval = (Int16)RegistersValues[0];
                        if (retval.ToString().Substring(0, 1) == "-")
                            retval = -Math.Abs(retval);

                        // retval is a float, so the division keeps the fraction: 235 gives 23.5,
                        // not 23.
                        retval = (float)(retval / 10);

                        return (retval);

                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA:

                        // A float divided by an int is float division, so 1234 gives 12.34. That
                        // value is rounded to two decimals as a double and narrowed back to float.
                        ret = Math.Round((double)(RegistersValues[0] / 100), 2);
                        return (float)ret;

                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                    case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                        // signed / 10f keeps the fraction, so 235 gives 23.5.
                        signed = (Int16)RegistersValues[0];
                        // signed / 10f is float division, so -105 gives -10.5 and 400 gives 40.
                        return (signed / 10f);

                    default:
                        retval = RegistersValues[0];
                        return retval;
                }
            } catch {
                retval = RegistersValues[0];
                return retval;
            }
        }

        #endregion
        /// <summary>
        /// Accepts only the listed writable IDs. Each becomes a TaskSmart1Modbus carrying
        /// TACTION_WRITE, this device, the variable and the given args, queued through TaskAdd at
        /// async-command priority, and the returned TaskAsyncResult tracks it. Any other ID throws
        /// CALRAVELException with the invalid-address code, so a new writable variable must be
        /// added here as well as in ExecuteVarWrite.
        /// </summary>
        protected override TaskAsyncResult WriteVar(Var var, ArrayList args) {
            TaskSmart1Modbus Task;
            TaskAsyncResult ret = null;

            URTBB.VARS_MODBUS_LoRaWAN varID = (URTBB.VARS_MODBUS_LoRaWAN)var.Address.EnumID;

            switch (varID) {
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT1_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT2_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE2:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE3:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_FACTORY_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DELETE_STORED_DATA:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS_WRITE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TX_TIME:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SEND_DATA:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_FACTORY_RESET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:
                case URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL:
                    // The args list goes to the task unchanged, so its element types must match
                    // the casts in NetRequest's write branch.
                    Task = new TaskSmart1Modbus(TASK_ACTION.TACTION_WRITE, _parent.Parent.Driver, this, var, args);
                    ret = TaskAdd(Task, TASK_PRIORITY.PRIORITYASYNCCMD);
                    break;
                default:
                    // Throwing here stops an unlisted variable before any task is queued.
                    throw new CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_MODBUS_HOLDING_INVALIDADDRESS, "WriteVar - invalid variable");
            }
            return ret;
        }

        /// <summary>
        /// Rebuilds an IEEE-754 single from two registers. Data1's two bytes fill bytes 0-1 and
        /// Data2's fill bytes 2-3, and BitConverter uses the machine's byte order for both steps.
        /// On a little-endian machine Data1 is therefore the low word: Data1 0x0000 and Data2
        /// 0x3F80 give 1.0f.
        /// </summary>
        private float ConvertDWord2Single(ushort Data1, ushort Data2) {
            byte[] Data1LoWord = BitConverter.GetBytes(Data1); //ottengo i 2 byte della registro
            byte[] Data2HiWord = BitConverter.GetBytes(Data2); //ottengo i 2 byte del registro

            byte[] byteRead = new byte[4];

            // The loop copies two bytes from each word, so byteRead always holds exactly four
            // bytes.
            for (int i = 0; i < 2; i++) {
                byteRead[i] = Data1LoWord[i];
                byteRead[i + 2] = Data2HiWord[i];
            }

            float ret;

            // ToSingle accepts any bit pattern without throwing. For example, Data2 0x7F80 with
            // Data1 0 gives positive infinity on a little-endian machine.
            ret = BitConverter.ToSingle(byteRead, 0);
            return ((float)(ret));
        }


    }
}
