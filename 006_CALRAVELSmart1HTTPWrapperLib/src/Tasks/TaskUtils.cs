/*
 * Maps a task action to an SM1H command: reads and writes share one command type, told apart by a
 * flag, and any other action is rejected.
 */
using System;
using CALRAVEL;
using CALRAVEL.Exceptions;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Tasks;
using CALRAVEL.Vars;
using System.Collections;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Tasks
{
    public class TaskUtils
    {

        public static TaskCommand CommandTaskForAction(TASK_ACTION action, Driver driver, Device device, Var var, ArrayList args)
        {
            TaskCommand command;
            // For example, SIMULATION_WRITE builds the same command as WRITE, with the read flag
            // false; other actions throw WRONG_INDEX.
            switch (action)
            {
                case TASK_ACTION.READ:
                case TASK_ACTION.SIMULATION_READ:
                    command = new TaskCommandSM1HSimple(driver, device, var, true);
                    break;
                case TASK_ACTION.WRITE:
                case TASK_ACTION.SIMULATION_WRITE:
                    command = new TaskCommandSM1HSimple(driver, device, var, false);
                    break;
                default:
                    throw new CALRAVELException(CALRAVEL_ERR.WRONG_INDEX, new String[] { "Task Action" });
            }
            // Recording the requested action keeps simulated and real actions distinct on
            // otherwise identical commands.
            command.Action = action;
            return command;
        }
    }
}
