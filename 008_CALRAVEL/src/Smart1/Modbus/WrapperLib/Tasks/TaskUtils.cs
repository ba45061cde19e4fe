/*
 * Maps a task action to the command that carries it out. Every supported action builds the same
 * command type, which differs only in its boolean flag and in whether the caller's args are
 * copied. The action is recorded on the command before it is returned.
 */
using System.Diagnostics;                               //Stopwatch

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Tasks
{
    using CALRAVEL.Exceptions;                                //CALRAVELException
    using CALRAVEL.Smart1.Modbus.WrapperLib;
    using CALRAVEL.Nodes.Drivers;                             //Driver
    using CALRAVEL.Nodes.Devices;                             //Device
    using CALRAVEL.Vars;                                      //Variable
    using CALRAVEL.Tasks;
    using System.Collections;

    public class TaskUtils
    {
        public static TaskCommand CommandTaskForAction(TASK_ACTION action, Driver driver, Device device, Var var, ArrayList args)
        {
            TaskCommand tc;

            switch (action)
            {
                // Plain reads and writes pass true as the command's last argument, while the
                // high-priority and test actions pass false.
                case TASK_ACTION.TOA_READ:
                case TASK_ACTION.TOA_WRITE:
                    tc = new TaskCommandURTBBSimple(driver, device, var, true);
                    if (args != null) tc.Args.AddRange(args);
                    break;
                case TASK_ACTION.TOA_READ_HIGH_PRI:
                case TASK_ACTION.TOA_WRITE_HIGH_PRI:
                    tc = new TaskCommandURTBBSimple(driver, device, var, false);
                    break;
                case TASK_ACTION.TOA_TEST:
                    tc = new TaskCommandURTBBSimple(driver, device, var, false);
                    // The test action needs args; reads and writes copy them when given (the
                    // value of a write), the high-priority actions ignore them.
                    tc.Args.AddRange(args.GetRange(0, args.Count));
                    break;
                default:
                    // Any action not listed above is rejected as an invalid argument, so no
                    // command is returned for it.
                    throw new CALRAVELException(CALRAVEL_ERR.E_INVALIDARG, "Task Action");
            }

            // This is set after the switch so that every branch that builds a command records the
            // action it was built for.
            tc.Action = action;
            return tc;
        }
    }

}
