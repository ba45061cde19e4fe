/*
 * This simulator adds no behaviour of its own: Init only hands the parent node to the base setup,
 * and Terminate does nothing.
 */
using ZabutLegacy.Calcara;

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Simulate
{ 
    using CALRAVEL.Simulate;                  //Simulator
    using CALRAVEL.Nodes;                     //Node


    public class SimulatorSmart1Modbus : Simulator
    {
        public override void Init(Node TheParent)
        {
            InitBase(TheParent);
        }

        protected override void Terminate()
        { }
    }
}
