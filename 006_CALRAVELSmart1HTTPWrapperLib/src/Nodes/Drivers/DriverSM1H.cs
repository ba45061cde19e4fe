/*
 * Acts as the SM1H node's driver without network work: Connect always reports success, while
 * requests, disconnects and Terminate do nothing.
 */
using ZabutLegacy.Calcara;
using CALRAVEL.Exceptions;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Tasks;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Drivers
{
    internal class DriverSM1H : Driver
    {
        protected override void NetRequest(TaskCommandEventArgs args)
        {
        }

        public override bool Connect()
        {
            return true;
        }

        public override void Disconnect()
        {

        }

        public override void Init(CALRAVEL.Nodes.Node TheParent, NetConfig TheNetConfig)
        {
            // Init does no setup of its own beyond what the base class does.
            this.InitBase(TheParent, TheNetConfig);
        }

        override protected void Terminate()
        {
            return;
        }
    }
}
