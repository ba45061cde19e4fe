using CALRAVEL.Tasks;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Vars;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Tasks
{
    /// <summary>
    /// Adds no members of its own; the constructor passes driver, device, variable and poll flag
    /// unchanged to TaskCommand, so all behaviour comes from there.
    /// </summary>
    public class TaskCommandSM1HSimple : TaskCommand
    {
        /// <summary>
        /// The constructor 
        /// </summary>
        /// <param name="driver">The driver on which the task is running</param>
        /// <param name="device">The device / client associated with the task</param>
        /// <param name="var">The variable the command operates on</param>
        /// <param name="pollRequest">Indicates if the task is a polling task</param>
        public TaskCommandSM1HSimple(Driver driver, Device device, Var var, bool pollRequest) : base(driver, device, var, pollRequest)
        {

        }
    }
}
