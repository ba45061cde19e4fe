using System.Linq;

using ZabutLegacy.Adranon;
using ZabutLegacy.Batia;

using CALRAVEL.Vars;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Exceptions;


namespace CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices
{
    /// <summary>
    /// Driving 'CaltaRia Farm' URT+BB addon and allowing it to be driven by PRITAVIK and any other WireRunner.
    /// <para>
    /// XML == xml root element for all of DeltaT
    /// CHILDREN == XMLChildrenCollections in xml for all of DeltaT
    /// VARSCACHE == XMLCacheCollections in  xml for all of DeltaT
    /// Behaviors for getting an xml element
    /// Behaviors for getting a variable from its cache
    /// Access to device service(s) using the IDeviceService
    /// Access to device callbacks  using the  ICallback
    /// </para>
    /// </summary>
    internal class Dev_PT100 : Dev_URT // Dev_URT, Dev_URT_BB_L, Dev_RTD_BB_L, Dev_PT100  - all use same UI Wrappers
    {
        /// <summary>
        /// This is passed bu reference in t=>
        /// VarAddress va = new VarAddress(Modbus.BROADCAST_ADDRESS, Dev_PT100_.., etc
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
            // Set before InitBase, and this overrides the model that Dev_URT would set.
            base._deviceType = DEVICE_TYPE.Sensor;   // device type/droid
            base._deviceModel = URTBB.DEVICE_MODEL_URTBB.DM_PT100.ToString();
            base._enumDeviceModel = (int)URTBB.DEVICE_MODEL_URTBB.DM_PT100; // we're an URTBB..
            base._deviceOrigin = URTBB.DEVICE_ORIGIN_URTBB.DO_FIELD.ToString();

            // Must follow the model and origin assignments above.
            base.InitBase(TheParent, TheVarAddress);


            // Init complex device stuff here 
            this.Name = "PT100 " + TheVarAddress.DeviceAddress;
        }

        /// <summary>
        ///  This needs to be overridden by any device, if the correct Window is to load up!
        /// </summary>
        protected override iDeviceWindow DeviceWindowInstance
        {
            get
            {
                // Loads the shared "fURTBB" window by name. A new instance is created on every
                // read.
                iDeviceWindow w = this.LoadWindow("CALRAVEL.Smart1.Modbus.UI.WrapperLib.dll", "fURTBB");
                // The device acts as both the service and the callback for the window.
                w.Init("", (IDeviceService)this, (IDeviceCallBack)this);
                return w;
            }
        }


    }
}
