using System;
using System.Linq;

using ZabutLegacy.Adranon;
using ZabutLegacy.Batia;

using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Exceptions;
using CALRAVEL.Vars;

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices
{
    /// <summary>
    /// 'URT+BB' Wrapper for Base,  extends Devices, and implements all CALTARIA.FARM specific stuff. 
    /// PRITAVIK as well as WireRunners will now be able to drive the 'URT+BB' CaltaRia Farm addon to 'URT+BB' protocols. 
    /// 
    /// NOTE: CALTARIA has never had a stand-alone protcol to drive these addons, their functionality has always 
    ///        been combined with the MicroGuard at the top level of a tree (as a URTBB device). 
    ///        Now we can put them anywhere as a 'URTBB' device.
    ///        
    /// NOTE: 'URT+BB' modes are handled diffrently for the  MicroGuard and the  S-xxx series top level device.
    /// </summary> 
    public class URTBB : CALRAVEL.Nodes.Devices.Devices  // extends Devices only (not BaseXxx)
    {
        /// <summary>
        /// Names must match the model strings parsed in Add, because ToEnumItem maps
        /// TheVarAddress.DeviceModel by name. Renaming a member silently turns that model into
        /// DM_UNKNOWN, which Add rejects as unsupported.
        /// </summary>
        public enum DEVICE_MODEL_URTBB
        {
            /// <summary>
            /// Fallback from the parse in Add. It has no device class and always ends in
            /// UNSUPPORTED_DEVICE.
            /// </summary>
            DM_UNKNOWN,
            DM_URT,
            DM_PT100,
            DM_RTD_BB_L,
            DM_URT_BB_L,
        }

        /// <summary>
        /// Each Init stores the ToString() of one of these members as _deviceOrigin. Renaming a
        /// member changes that stored text.
        /// </summary>
        public enum DEVICE_ORIGIN_URTBB
        {
            /// <summary>
            /// Every device Init shown here uses DO_FIELD, so DO_FILE is never set by this code.
            /// </summary>
            DO_FIELD,
            DO_FILE,
        }

        /// <summary>
        /// Member order sets the underlying values 0..8, with DISABLED = 0. Inserting or reordering
        /// members shifts every later value.
        /// </summary>
        public enum DO1_2_TYPE
        {
            DISABLED,
            UR_HIGH,
            UR_LOW,
            TEMP_HIGH,
            TEMP_LOW,
            DEWPOINT_HIGH,
            DEWPOINT_LOW,
            PT100_HIGH,
            PT100_LOW,
        }

        /// <summary>
        /// Ordinal values 0..4 with DISABLED = 0. Keep the order stable, because any stored or
        /// transferred numeric value depends on it.
        /// </summary>
        public enum LOOP1_2_TYPE
        {
            DISABLED,
            UR,
            TEMP,
            DEW_POINT,
            PT100_OUT,
        }

        /// <summary>
        /// The LoRa loop type has its own list, separate from LOOP1_2_TYPE, although the members
        /// line up by position (UR_OUT with UR, and so on).
        /// </summary>
        public enum LOOP_TYPE_LoRa
        {
            DISABLED,
            UR_OUT,
            T_OUT,
            DP_OUT,
            PT100_OUT,
        }




        /// <summary>
        /// LoRaWAN Communication Module and 'URT+BB'
        /// </summary>
        #region LoRaWAN 'URT+BB'

        public enum VARS_MODBUS_LoRaWAN // field and file mode together
        {
            /// <summary>
            /// Sentinel for "no variable". -1 cannot collide with any register address or page id
            /// below.
            /// </summary>
            VAR_NONE = -1,
            VAR_SENSOR_SN = 0x0000A02A, // read only
            VAR_FW_REVISION = 0x00007531, // read only
            VAR_HW_REVISION = 0x00007535, // read only
            VAR_HW_MODEL = 0x00007536, // read only


            /// <summary>
            /// The same register address is used for the slave address in both the LoRaWAN and
            /// generic maps.
            /// </summary>
            VAR_RS485_SLAVE_ADDR = 0x00009CA5, // read/write  - always read into LoRaWAN_ValidationPrefix

            VAR_SENSOR_TYPE = 0x0000A029, // read only

            VAR_UR_OUT_URT = 0x00007598, // MGHUMD command=0x02, varuint=0x0000 	variable=UR_OUT read into screen
            VAR_T_OUT_URT = 0x0000759C, // MGHUMD command=0x02, varint=0x04 	   variable=T_OUT read into screen
            VAR_DP_OUT_URT = 0x0000759D, // MGHUMD command=0x02, varint=0x05 	   variable=DP_OUT read into screen
            VAR_PT100_OUT_RTD = 0x0000759F, // MGHUMD command=0x02, varint=0x07 	   variable=PT100_OUT read into screen

            VAR_LOOP1_MA = 0x000075A0, // MGHUMD command=0x02, varuint=0x02 	   variable=LOOP1_mA read into screen

            /// <summary>
            /// The same address as VAR_LOOP2_TYPE in the generic map. The LoRaWAN model has a
            /// single loop, so its loop block starts at 0x9D0D rather than 0x9D09.
            /// </summary>
            VAR_LOOP_TYPE = 0x00009D0D, // MGHUMD command=0x03, varuint=0x0000 	
                                               // variable=LOOP_TYPE write/read from screen
                                               // variable=TYPE read as LoRaWAN_ValidationPrefix for all other
                                               //      		     MGHUMD commands
            VAR_LOOP_LOW = 0x00009D0E, // MGHUMD command=0x03, varuint=0x01 	   variable=LOOP_Low write/read from screen
            VAR_LOOP_HIGH = 0x00009D0F, // MGHUMD command=0x03, varuint=0x02 	   variable=LOOP_High write/read from screen

            VAR_LOOP_BREAK = 0x00009D10, // MGHUMD command=0x03, varuint=0x03	       variable=LOOP_Break write/read from screen

            VAR_DO1_TYPE = 0x00009D6D, // MGHUMD command=0x05, varuint=0x0000       variable=DO1_Type write/read from screen
            VAR_DO1_THRESHOLD = 0x00009D6E, // MGHUMD command=0x05, varuint=0x0001       variable=DO1_Threshold write/read from screen
            VAR_DO1_HYSTERESIS = 0x00009D6F, // MGHUMD command=0x05, varuint=0x0002       variable=DO1_Hysteresis write/read from screen

            VAR_DO2_TYPE = 0x00009D71, // MGHUMD command=0x05, varuint=0x0004       variable=DO2_Type write/read from screen
            VAR_DO2_THRESHOLD = 0x00009D72, // MGHUMD command=0x05, varuint=0x0005       variable=DO2_Threshold write/read from screen
            VAR_DO2_HYSTERESIS = 0x00009D73, // MGHUMD command=0x05, varuint=0x0006       variable=DO2_Hysteresis write/read from screen

            VAR_RS485_BAUDRATE = 0x00009CA6, // MGHUMD command=0x01, varuint=0x01      variable=RS485_baudrate write/read from screen
            VAR_RS485_DATABITS = 0x00009CA7, // MGHUMD command=0x01, varuint=0x02      variable=RS485_dataBits write/read from screen
            VAR_RS485_PARITY = 0x00009CA8, // MGHUMD command=0x01, varuint=0x03      variable=RS485_parity write/read from screen
            VAR_RS485_STOPBIT = 0x00009CA9, // MGHUMD command=0x01, varuint=0x04      variable=RS485_stopbit write/read from screen
            VAR_RS485_TERM_EN = 0x00009CAA, // MGHUMD command=0x01, varuint=0x05      variable=RS485_term_en write/read from screen

            /// <summary>
            /// The sampling and transmission times sit in adjacent registers, 0x9DA1 and 0x9DA2.
            /// </summary>
            VAR_LORA_SAMPLING_TIME = 0x00009DA1, // MGHUMD command=0x07, varuint=0x0008      variable=Sampling_time write/read from screen
            VAR_LORA_TX_TIME = 0x00009DA2, // MGHUMD command=0x07, varuint=0x0009      variable=Tx_time write/read from screen

            /// <summary>
            /// The per-quantity transmit enables are not contiguous: 0x9DA9, 0x9DAC, 0x9DAE. Do not
            /// derive them by offset.
            /// </summary>
            VAR_URT_TX_ENABLE = 0x00009DA9, // MGHUMD command=0x07, varuint=0x0030      variable=URT_Tx_enable write/read from screen
            VAR_DP_TX_ENABLE = 0x00009DAC, // MGHUMD command=0x07, varuint=0x0033      variable=DP_Tx_enable write/read from screen
            VAR_PT100_TX_ENABLE = 0x00009DAE, // MGHUMD command=0x07, varuint=0x0035      variable=PT100_Tx_enable write/read from screen

            /// <summary>
            /// Digital input and output transmit flags use groups of three registers (enable,
            /// rising edge, falling edge), from 0x9DBC to 0x9DC7.
            /// </summary>
            VAR_DI1_TX_ENABLE = 0x00009DBC, // MGHUMD command=0x08, varuint=0x0000      variable=DI1_Tx_enable write/read from screen
            VAR_DI1_RISE_EDGE = 0x00009DBD, // MGHUMD command=0x08, varuint=0x0001      variable=DI1_rise_edge write/read from screen
            VAR_DI1_FALLING_EDGE = 0x00009DBE, // MGHUMD command=0x08, varuint=0x0002     variable=DI1_falling_edge write/read from screen

            VAR_DI2_TX_ENABLE = 0x00009DBF, // MGHUMD command=0x08, varuint=0x0003      variable=DI2_Tx_enable write/read from screen
            VAR_DI2_RISE_EDGE = 0x00009DC0, // MGHUMD command=0x08, varuint=0x0004      variable=DI2_rise_edge write/read from screen
            VAR_DI2_FALLING_EDGE = 0x00009DC1, // MGHUMD command=0x08, varuint=0x0005     variable=DI2_falling_edge write/read from screen

            VAR_DO1_TX_ENABLE = 0x00009DC2, // MGHUMD command=0x08, varuint=0x0006      variable=DO1_Tx_enable write/read from screen
            VAR_DO1_RISE_EDGE = 0x00009DC3, // MGHUMD command=0x08, varuint=0x0007      variable=DO1_rise_edge write/read from screen
            VAR_DO1_FALLING_EDGE = 0x00009DC4, // MGHUMD command=0x08, varuint=0x0008       variable=DO1_falling_edge write/read from screen

            VAR_DO2_TX_ENABLE = 0x00009DC5, // MGHUMD command=0x08, varuint=0x0009      variable=DO2_Tx_enable write/read from screen
            VAR_DO2_RISE_EDGE = 0x00009DC6, // MGHUMD command=0x08, varuint=0x000A       variable=DO2_rise_edge write/read from screen
            VAR_DO2_FALLING_EDGE = 0x00009DC7, // MGHUMD command=0x08, varuint=0x000B      variable=DO2_falling_edge write/read from screen

            VAR_LOOP_ENABLED = 0x0000A099, // MGHUMD command=0x09, varuint=0x0024       variable=LOOP1_enable write/read from screen

            /// <summary>
            /// The password update address matches the generic map, but the LoRaWAN password auth
            /// address 0xA411 differs from the generic 0xA0F1.
            /// </summary>
            VAR_PASSWORD_SET = 0x0000A40F, // MGHUMD command=0x0B, varuint=0x0270       variable=Password_update write to sensor
            VAR_PASSWORD_CTRL = 0x0000A411, // MGHUMD command=0x0B, varuint=0x02A2       variable=Password_auth write to sensor
            //                                                                                Password_auth read from screen


            VAR_UR_GAIN = 0x0000A08D, // MGHUMD command=0x09, varuint=0x0028       variable=UR_Gain write/read from screen
            VAR_UR_OFFSET = 0x0000A08F, // MGHUMD command=0x09, varuint=0x002A       variable=UR_Offset write/read from screen

            VAR_T_GAIN = 0x0000A091, // MGHUMD command=0x09, varuint=0x002C       variable=T_Gain write/read from screen
            VAR_T_OFFSET = 0x0000A093, // MGHUMD command=0x09, varuint=0x002E       variable=T_Offset write/read from screen

            VAR_PT100_GAIN = 0x0000A095, // MGHUMD command=0x09, varuint=0x0030       variable=PT100_Gain write/read from screen
            VAR_PT100_OFFSET = 0x0000A097, // MGHUMD command=0x09, varuint=0x0032      variable=PT100_Offset write/read from screen

            /// <summary>
            /// These status registers share their addresses with VAR_DO1_STATUS and VAR_DO2_STATUS
            /// in the generic map.
            /// </summary>
            VAR_DO1_ST_RTD = 0x000075A2, // MGHUMD command=0x02, varint=0x06       variable=DO1_ST read into screen
            VAR_DO2_ST_RTD = 0x000075A3, // MGHUMD command=0x02, varint=0x07       variable=DO2_ST read into screen

            VAR_PT100_RAW = 0x0000759E, // MGHUMD command=0x02, varint=0x03       variable=PT100_RAW read into screen


            /// <summary>
            /// 0x75A4 and 0x75A5 directly follow the DO status registers, so 0x75A2 to 0x75A5 form
            /// one four-register status run.
            /// </summary>
            VAR_DI1_ST_URT = 0x000075A4, // MGHUMD command=0x02, varint=0x08       variable=DI1_ST read into screen
            VAR_DI2_ST_URT = 0x000075A5, // MGHUMD command=0x02, varint=0x09       variable=DI2_ST read into screen

            // new LoRaWAN ALL variables need to be here too
            VAR_HW_UUID = 0x0000754A,

            /// <summary>
            /// Field,File Variables
            /// </summary>
            VARS_FD_OVERVIEW = 6000,

            // identical in filemode = fields and file collections
            VARS_FD_REALTIME1 = 6001,
            /// <summary>
            /// Page and command ids live in the 6000 to 7000 decimal range, well below the
            /// 0x7531-and-up register addresses. Keep new ids in that gap so they never equal a
            /// real register.
            /// </summary>
            VARS_FD_REALTIME2 = 6002,

            // identical in filemode = fields and file collections
            VARS_FD_SETUP_OUTPUT = 6005,

            /// <summary>
            /// 6017 comes after 6008 to 6013, so the output-2 write id is not consecutive with
            /// output 1.
            /// </summary>
            VARS_FD_SETUP_OUTPUT1_WRITE = 6007,
            VARS_FD_SETUP_OUTPUT2_WRITE = 6017,


            /// <summary>
            /// 7000 is a page id. The VARS_LORA_* entries that follow it are register addresses
            /// starting at 0x7563.
            /// </summary>
            VARS_LORA_INFORMATION = 7000,
            VARS_LORA_FW_REVISION = 0x00007563,
            VARS_LORA_DEVEUI = 0x00007565,
            VARS_LORA_APPEUI = 0x0000756D,
            VARS_LORA_NET_ID = 0x00007571,
            VARS_LORA_DEV_STATUS = 0x00007573,
            VARS_LORA_RSSI = 0x00007574,
            VARS_LORA_EXEC_STATUS = 0x00007575,

            // identical in filemode = fields and file collections
            VARS_FD_SETTINGS = 6008,


            VARS_FD_CAL_PT100 = 6009,
            VARS_FD_CAL_URT = 6010,

            VARS_FD_CAL_URT_WRITE = 6011,
            VARS_FD_CAL_PT100_WRITE = 6012,

            VARS_FD_SETTINGS_WRITE = 6013,

            // identical in filemode = fields and file collections
            VARS_FD_ANALOG_INPUT = 6018,



            // identical in filemode = fields and file collections
            VARS_FD_DIGITAL_INPUT_OUTPUT = 6019,

            /// <summary>
            /// In this enum 6018 to 6020 are analog and digital pages. In VARS_MODBUS_URTBB the
            /// same numbers mean loop writes, so the two enums cannot be mixed by value.
            /// </summary>
            VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE = 6020,

            // identical in filemode = fields and file collections
            VARS_FD_SAMPLING_TRANSMISSION = 6021,

            VARS_FD_SAMPLING_TRANSMISSION_WRITE = 6022,

            VARS_FD_LORA_MODULE = 6023,
            VARS_FD_LORA_MODULE2 = 6024,
            VARS_FD_LORA_MODULE3 = 6025,

            VARS_FD_LORA_MODULE_WRITE = 6026,
            VARS_FD_LORA_MODULE_WRITE2 = 6027,
            VARS_FD_LORA_MODULE_WRITE3 = 6028,



            // Field Mode Only Commands
            VAR_LORA_ACK = 0x00009DA3,
            VAR_LORA_RETRIES = 0x00009DE4,
            VAR_LORA_SEND_DATA = 0x00009E03,
            VAR_LORA_RESET = 0x00009E04,
            VAR_LORA_FACTORY_RESET = 0x00009E05,
            VAR_LORA_ENCRYPT_KEY = 0x00009DD1,
            VAR_LORA_NET_SECURITY = 0x00009DD9,
            VAR_LORA_OUT_PWR = 0x00009DDC,
            VAR_LORA_AUTO_JOIN = 0x00009DE1,
            VAR_LORA_ADAPTIVE_RATE = 0x00009DE2,
            /// <summary>
            /// Decimal ids in this block are commands without a register. The hex entries above are
            /// real registers.
            /// </summary>
            VAR_LORA_RTC = 6029,
            VAR_LORA_RTC_WRITE = 6030,
            VAR_DEVICE_RESET = 6031,
            VAR_DEVICE_FACTORY_RESET = 6032,
            VAR_DELETE_STORED_DATA = 6033,
            VAR_URT_TX_ENABLE_WRITE = 6034,
            VAR_DP_TX_ENABLE_WRITE = 6035,
            VAR_PT100_TX_ENABLE_WRITE = 6036,
            VAR_LORA_TYPE = 6037,
            /// <summary>
            /// In this enum the loop setup page is 6038, while VARS_MODBUS_URTBB uses 6006 for the
            /// same name.
            /// </summary>
            VARS_FD_SETUP_LOOP = 6038,
            VARS_FD_SETUP_LOOP_WRITE = 6039,
        }
        #endregion LoRaWAN 'URT+BB'




        /// <summary>
        /// Generic  WRR , S-xxx, MG = 'URT+BB' (non-LoRaWAN)
        /// </summary>
        #region Generic 'URTBB'

        /// <summary>
        /// URTBB Variables - PAGE and Exec VARS and cache collections 
        /// 
        /// field,file (time based ones), and ascending = all get cached,..
        /// The Fields,File and Ascending page VarCaches are cached just like always.
        /// </summary>
        public enum VARS_MODBUS_URTBB
        {
            VAR_NONE = -1,

            /// <summary>
            /// The generic map shares the identification and setting addresses with the LoRaWAN
            /// map, except for VAR_HW_UUID and VAR_PASSWORD_CTRL.
            /// </summary>
            VAR_SENSOR_SN = 0x0000A02A, // read only,  we now get from outside Mode=UseAll1, BCast1..URTBB..0x00002710))) )
            VAR_FW_REVISION = 0x00007531, // we now get from outside Mode=UseAll1, BCast1..URTBB..0x00002710))) )
            VAR_HW_REVISION = 0x00007535,
            VAR_HW_MODEL = 0x00007536, // we now get from outside Mode=UseAll1, BCast1..URTBB..0x00002710))) )
            /// <summary>
            /// 0x7540 here, while the LoRaWAN map uses 0x754A for the same name.
            /// </summary>
            VAR_HW_UUID = 0x00007540,

            VAR_RS485_SLAVE_ADDR = 0x00009CA5, // read/write

            VAR_SENSOR_TYPE = 0x0000A029, // read only

            VAR_UR_OUT = 0x00007598, // PT100 command=0x02, varuint=0x0005 	   variable=UR_OUT read into screen
            VAR_T_OUT = 0x0000759C, // PT100 command=0x02, varint=0x07 	   variable=T_OUT read into screen
            VAR_DP_OUT = 0x0000759D, // PT100 command=0x02, varint=0x08 	   variable=DP_OUT read into screen

            /// <summary>
            /// Loop 1 uses 0x9D09 to 0x9D0C and loop 2 uses 0x9D0D to 0x9D10, each as type, low,
            /// high, break.
            /// </summary>
            VAR_LOOP1_TYPE = 0x00009D09, // PT100 command=0x03, varuint=0x0000 	write/read from screen	   LOOP1 variable=LOOP_TYPE
            VAR_LOOP1_MA = 0x000075A0, // PT100 command=0x02, varuint=0x0002 	   variable=LOOP1_mA read into screen
            VAR_PT100_OUT = 0x0000759F, // PT100 command=0x02, varuint=0x0003 	   variable=PT100_OUT read into screen

            VAR_LOOP2_TYPE = 0x00009D0D, // PT100 command=0x03, varuint=0x0004 	write/read from screen	   LOOP2 variable=LOOP_TYPE
            VAR_LOOP2_MA = 0x000075A1, // PT100 command=0x02, varuint=0x0006 	   variable=LOOP2_mA read into screen

            VAR_LOOP1_LOW = 0x00009D0A, // PT100 command=0x03, varuint=0x0001 	   variable=LOOP1_Low write/read from screen
            VAR_LOOP1_HIGH = 0x00009D0B, // PT100 command=0x03, varuint=0x0002 	   variable=LOOP1_High write/read from screen
            VAR_LOOP1_BREAK = 0x00009D0C, // PT100 command=0x03, varuint=0x0003	       variable=LOOP1_Break

            VAR_LOOP2_LOW = 0x00009D0E, // PT100 command=0x03, varuint=0x0005 	write/read from screen	    LOOP2 variable=LOOP_Low
            VAR_LOOP2_HIGH = 0x00009D0F, // PT100 command=0x03, varuint=0x0006 	   variable=LOOP2_High write/read from screen
            VAR_LOOP2_BREAK = 0x00009D10, // PT100 command=0x03, varuint=0x0007	       variable=LOOP2_Break

            VAR_DO1_TYPE = 0x00009D6D, // PT100 command=0x05, varuint=0x0000 	   variable=DO1_Type write/read from screen
            VAR_DO1_THRESHOLD = 0x00009D6E, // PT100 command=0x05, varuint=0x0001 	   variable=DO1_Threshold write/read from screen
            VAR_DO1_HYSTERESIS = 0x00009D6F, // PT100 command=0x05, varuint=0x0002	       variable=DO1_Hysteresis write/read from screen

            VAR_DO2_TYPE = 0x00009D71, // PT100 command=0x05, varuint=0x0004 	   variable=DO2_Type write/read from screen
            VAR_DO2_THRESHOLD = 0x00009D72, // PT100 command=0x05, varuint=0x0005	       variable=DO2_Threshold write/read from screen
            VAR_DO2_HYSTERESIS = 0x00009D73, // PT100 command=0x05, varuint=0x0006	       variable=DO2_Hysteresis write/read from screen

            VAR_RS485_BAUDRATE = 0x00009CA6, // PT100 command=0x01, varuint=0x01        variable=RS485_baudrate write/read from screen
            VAR_RS485_DATABITS = 0x00009CA7, // PT100 command=0x01, varuint=0x02        variable=RS485_dataBits write/read from screen
            VAR_RS485_PARITY = 0x00009CA8, // PT100 command=0x01, varuint=0x03        variable=RS485_parity write/read from screen
            VAR_RS485_STOPBIT = 0x00009CA9, // PT100 command=0x01, varuint=0x04        variable=RS485_stopbit write/read from screen
            VAR_RS485_TERM_EN = 0x00009CAA, // PT100 command=0x01, varuint=0x05        variable=RS485_term_en write/read from screen

            VAR_LOOP_ENABLED = 0x0000A099, // PT100 command=0x09, varuint=0x0024       variable=LOOP1_enable write/read from screen

            VAR_PASSWORD_SET = 0x0000A40F, // PT100 command=0x0B, varuint=0x0272       variable=Password_update write to sensor
            VAR_PASSWORD_CTRL = 0x0000A0F1, // PT100 command=0x0B, varuint=0x02A2       variable=Password_auth write to sensor
            //                                                                                Password_auth read from screen

            VAR_UR_GAIN = 0x0000A08D, // PT100 command=0x09, varuint=0x0028       variable=UR_Gain write/read from screen
            VAR_UR_OFFSET = 0x0000A08F, // PT100 command=0x09, varuint=0x002A       variable=UR_Offset write/read from screen

            VAR_T_GAIN = 0x0000A091, // PT100 command=0x09, varuint=0x002C       variable=T_Gain write/read from screen
            VAR_T_OFFSET = 0x0000A093, // PT100 command=0x09, varuint=0x002E       variable=T_Offset write/read from screen

            VAR_PT100_GAIN = 0x0000A095, // PT100 command=0x09, varuint=0x0030       variable=PT100_Gain write/read from screen
            VAR_PT100_OFFSET = 0x0000A097, // PT100 command=0x09, varuint=0x0032       variable=PT100_Offset write/read from screen

            VAR_DO1_STATUS = 0x000075A2, // PT100 command=0x02, varint=0x03       variable=DO1_ST read into screen
            VAR_DO2_STATUS = 0x000075A3, // PT100 command=0x02, varint=0x04       variable=DO2_ST read into screen

            VAR_PT100_RAW = 0x0000759E, // PT100 command=0x02, varint=0x05       variable=PT100_RAW read into screen



            /// <summary>
            /// Field,File Variables
            /// </summary>
            VARS_FD_OVERVIEW = 6000,


            // identical in filemode = fields and file collections
            VARS_FD_REALTIME1 = 6001,
            /// <summary>
            /// REALTIME3 and REALTIME4 exist only in the generic map, which has four realtime pages
            /// to LoRaWAN's two.
            /// </summary>
            VARS_FD_REALTIME2 = 6002,
            VARS_FD_REALTIME3 = 6003,
            VARS_FD_REALTIME4 = 6004,


            // identical in filemode = fields and file collections
            VARS_FD_SETUP_OUTPUT = 6005,
            VARS_FD_SETUP_LOOP = 6006,

            VARS_FD_SETUP_OUTPUT1_WRITE = 6007,
            VARS_FD_SETUP_OUTPUT2_WRITE = 6017,
            /// <summary>
            /// 6018 and 6019 overlap the LoRaWAN ids VARS_FD_ANALOG_INPUT and
            /// VARS_FD_DIGITAL_INPUT_OUTPUT.
            /// </summary>
            VARS_FD_SETUP_LOOP1_WRITE = 6018,
            VARS_FD_SETUP_LOOP2_WRITE = 6019,



            // identical in filemode = fields and file collections
            VARS_FD_SETTINGS = 6008,

            VARS_FD_CAL_PT100 = 6009,
            VARS_FD_CAL_URT = 6010,

            VARS_FD_CAL_URT_WRITE = 6011,
            VARS_FD_CAL_PT100_WRITE = 6012,
            VARS_FD_SETTINGS_WRITE = 6013,
        }
        #endregion Generic 'URTBB'






        #region URTBB Introduction

        /// <summary>
        /// No state is set up here. Init(Node) must be called before use.
        /// </summary>
        public URTBB()
        {
        }
        #endregion URTBB Introduction


        #region URTBB Add

        /// <summary>
        /// Add  Device,set _parentNode = Parent and _rootNode = Root
        /// _deviceType is then set.
        /// _deviceModel is then set.
        /// _deviceOrigin is then set.
        /// Commits changes to  node base _xml and does a Save on base->Root.
        /// </summary>
        /// <param name="TheVarAddress"></param>
        /// <returns></returns>
        public override Device Add(ref VarAddress TheVarAddress)
        {
            // Assigned in every non-throwing branch of the switch below.
            Device d = null;


            // Default used when DeviceModel does not name a known member.
            DEVICE_MODEL_URTBB u = DEVICE_MODEL_URTBB.DM_UNKNOWN;


            // Adding the same device address twice returns the existing node unchanged, even if
            // the model text differs.
            if (this.Contains(TheVarAddress.DeviceAddress))
                return this[TheVarAddress.DeviceAddress]; // we already know it


            // Determine hat device model it is  from the wireXamlStyle tag. 
            u = SafeTo.ToEnumItem<DEVICE_MODEL_URTBB>(TheVarAddress.DeviceModel, DEVICE_MODEL_URTBB.DM_UNKNOWN);


            // users can convert the underlying object as so, and access complex methods not extended
            // into the Nodes class, an acess is a pointer into the main _pritavik DeviceTree structure.   
            switch (u)
            {
                // Each model maps to its own class. Dev_PT100 derives from Dev_URT, and
                // Dev_URT_BB_L derives from Dev_RTD_BB_L.
                case DEVICE_MODEL_URTBB.DM_URT:
                    d = new Dev_URT();
                    break;

                case DEVICE_MODEL_URTBB.DM_PT100:
                    d = new Dev_PT100();
                    break;

                case DEVICE_MODEL_URTBB.DM_RTD_BB_L:
                    d = new Dev_RTD_BB_L();
                    break;

                case DEVICE_MODEL_URTBB.DM_URT_BB_L:
                    d = new Dev_URT_BB_L();
                    break;



                // DM_UNKNOWN and any unparsed model land here. No node is created or added.
                default:
                    throw new CALRAVELException(CALRAVEL_ERR.UNSUPPORTED_DEVICE);
            }

            // Init must run before this.Add so the node has its parent, model and address before
            // it joins the collection.
            d.Init(this, TheVarAddress); // void Amnd Add(ref VarAddress TheVarAddress), so TheVarAddress holds data now
            this.Add(d);

            return d;
        }
        #endregion URTBB Add


        #region overridden base

        /// <summary>
        /// The parent link is set through InitBase only. No children are created here.
        /// </summary>
        public override void Init(Node TheParent)
        {
            this.InitBase(TheParent);
        }
        #endregion overridden base
    }








    // For URTBB LoRaWAN device (Modbus protocol v0x04), we derive from Dev_RTD_BB_L
    #region Dev_URT_BB_L                                                           ////////////// Dev_URT_BB_L URTBB LoRaWAN   ////////////
    internal class Dev_URT_BB_L : Dev_RTD_BB_L
    {
        /// <summary>
        /// This is passed bu reference in t=>
        /// VarAddress va = new VarAddress(Modbus.BROADCAST_ADDRESS, Dev_URT_... etc
        /// </summary>
        /// <param name="TheParent"></param>
        /// <param name="TheVarAddress"></param>
        /// 
        /// Determines icon to use, parent and type of parent.
        /// Sets specialization of the _hasChildren, _hasVars and _hasExecs by setting/overriding the
        /// specialized _xml._getter.
        /// Calls complex device init.
        /// Sets up  defaults 
        /// Calls SetDefaults
        /// Calls our base .xml collection setup  InitCollections();
        /// Sets our _isDirty, until user changes something by running _Window call to EditedTrue().
        /// 
        public override void Init(CALRAVEL.Nodes.Devices.Devices TheParent, VarAddress TheVarAddress)
        {
            // These fields are set before InitBase, so they are already populated when InitBase
            // runs.
            base._deviceType = DEVICE_TYPE.Sensor;   // device type/droid
            // Stored as the enum name, "DM_URT_BB_L", which is the same text that Add parses back.
            base._deviceModel = URTBB.DEVICE_MODEL_URTBB.DM_URT_BB_L.ToString();
            base._enumDeviceModel = (int)URTBB.DEVICE_MODEL_URTBB.DM_URT_BB_L; // we're an URTBB..
            base._deviceOrigin = URTBB.DEVICE_ORIGIN_URTBB.DO_FIELD.ToString();

            // Must follow the field assignments above.
            base.InitBase(TheParent, TheVarAddress);


            // Init complex device stuff here 
            this.Name = "URT " + TheVarAddress.DeviceAddress;
        }

        /// <summary>
        ///  This needs to be overridden by any device, if the correct Window is to load up!
        /// </summary>
        protected override iDeviceWindow DeviceWindowInstance
        {
            get
            {
                // The window class is looked up by name in the given assembly. The LoRaWAN model
                // uses "fLoRaWAN", while Dev_PT100 uses "fURTBB".
                iDeviceWindow w = this.LoadWindow("CALRAVEL.Smart1.Modbus.UI.WrapperLib.dll", "fLoRaWAN");
                // Each property read loads and initialises a new window, passing this device as
                // both the service and the callback.
                w.Init("", (IDeviceService)this, (IDeviceCallBack)this);
                return w;
            }
        }


    }

    #endregion Dev_URT_BB_L                                                           ////////////// Dev_URT_BB_L LoRaWAN   ////////////

}
