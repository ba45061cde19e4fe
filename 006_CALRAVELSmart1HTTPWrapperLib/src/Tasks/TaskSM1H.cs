/*
 * Wraps a command built by CommandTaskForAction into a task whose name is the command's text.
 */
using CALRAVEL.Tasks;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Vars;
using System.Collections;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Tasks
{
    internal class TaskSM1H : Task
    {
		public TaskSM1H(TASK_ACTION action, Driver driver, Device device, Var var) :
			base(TaskUtils.CommandTaskForAction(action, driver, device, var, null))
        {
        }

        public TaskSM1H(TASK_ACTION action, Driver driver, Device device, Var var, ArrayList args) :
			base(TaskUtils.CommandTaskForAction(action, driver, device, var, args))
        {
        }

		string _name = string.Empty;
		public override string Name
		{
			get {
				// Name is computed from Command.ToString on first access and cached; an empty
				// result is not cached, so it is recomputed the next time.
				if (_name.Length == 0)
				{
					_name = Command.ToString();
				}
				return _name;
			}
		}


	}


}
