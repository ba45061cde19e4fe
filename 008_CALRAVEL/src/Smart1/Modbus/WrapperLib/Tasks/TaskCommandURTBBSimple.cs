/*
 * Defines a task command type that adds no fields or overrides, so all behavior comes from
 * TaskCommand.
 */
using System;

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Tasks
{
    public class TaskCommandURTBBSimple : CALRAVEL.Tasks.TaskCommand
    {
        /// <summary>
        /// All four arguments go unchanged to the base constructor, with no added checks.
        /// </summary>
        public TaskCommandURTBBSimple(CALRAVEL.Nodes.Drivers.Driver driver, CALRAVEL.Nodes.Devices.Device device, CALRAVEL.Vars.Var var, Boolean pollRequest)
            : base(driver, device, var, pollRequest)
        {

        }
    }
}
