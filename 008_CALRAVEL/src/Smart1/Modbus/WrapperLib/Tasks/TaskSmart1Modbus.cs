/*
 * Turns an action, driver, device and variable into a task by building its command through
 * TaskUtils, and names the task from that command.
 */
using System.Collections;                       //ArrayList
using System.Diagnostics;                       //Stopwatch

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Tasks
{

    using CALRAVEL.Exceptions;                        //CALRAVELException
    using CALRAVEL.Tasks;                             //TaskCommand, TaskException, TaskNode
    using CALRAVEL.Nodes.Drivers;                     //Driver
    using CALRAVEL.Nodes.Devices;                     //Device
    using CALRAVEL.Vars;                              //Variable

    public class TaskSmart1Modbus : Task
    {
        public override string Name
        {
            get
            {
                // An empty string means the name has not been computed yet, so the command's text
                // is built on the first read and then reused.
                if (_name.Length == 0)
                {
                    _name = Command.ToString();
                }

                return _name;
            }
        }
        /// <summary>
        /// Passing null args means plain reads and writes built here carry no extra arguments.
        /// </summary>
        public TaskSmart1Modbus(TASK_ACTION action, Driver driver, Device device, Var var)
            : base(TaskUtils.CommandTaskForAction(action, driver, device, var, null))
        { }

        public TaskSmart1Modbus(TASK_ACTION action, Driver driver, Device device, Var var, ArrayList args)
            : base(TaskUtils.CommandTaskForAction(action, driver, device, var, args))
        { }

        private string _name = string.Empty;
    }

}
