/*
 * Queues read tasks for the stale polled variables of the SM1H node's devices and reacts to each
 * finished task: failures are reported, and socket-level errors, or errors on every polled device,
 * lead to ProcessSocketError.
 */
using ZabutLegacy.Dorsara;
using CALRAVEL.Exceptions;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Tasks;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes
{
    internal class NodeSM1H : Node
    {
        public override bool Tracing { get; set; }

        private const string _friendlyName = "SM1H";
        protected override string FriendlyName
        {
            get
            {
                return _friendlyName;
            }
        }

        protected override void NodeOnline(bool online)
        {
            if (_netConfig.Simulating)
            {
            }
        }

        protected override void PollDevices()
        {
            foreach (CALRAVEL.Nodes.Devices.Device device in this.Devices)
            {
                // These are non-short-circuit operators, but the result is the same: a monitored
                // device is polled when it is connected or when network monitoring is off.
                if (device.Monitor & (device.Connected | !_netConfig.Monitor.MonitorNet))
                {
                    foreach (Vars.Var varObj in device.Vars)
                    {
                        // A read is queued only for poll-monitored variables whose value has aged
                        // and that have no read already pending, so a variable that is still
                        // waiting on a read is skipped.
                        if (varObj.VarMon == CALRAVEL.Vars.VAR_MON.POLL & varObj.PolledValueIsOld & !varObj.ReadRequested)
                        {
                            Tasks.TaskSM1H t;
                            Vars.VarAddress addr = varObj.Address;
                            // Datalogged variables get SIMULATION_READ, but CommandTaskForAction
                            // builds the same read command for both actions, so only the recorded
                            // Action differs.
                            if (addr.VarConfig.DataloggerSupported && varObj.Datalogger.Enabled)
                            {
                                t = new Tasks.TaskSM1H(TASK_ACTION.SIMULATION_READ, this.Driver, device, varObj);
                            }
                            else
                            {
                                t = new Tasks.TaskSM1H(TASK_ACTION.READ, this.Driver, device, varObj);
                            }
                            this.TaskAdd(t, ZabutLegacy.Calcara.TASK_PRIORITY.TP_NORMAL);
                        }
                    }
                }
            }
        }

        protected override void TaskExecuted(TaskExecution te)
        {
            CALRAVELException ex = null;
            Tasks.TaskSM1H t = (Tasks.TaskSM1H)te.Task;
            try
            {
                // Only failed commands that carry an exception are handled; successful ones pass
                // through untouched.
                if (!t.Command.Success && t.Command.Exception != null)
                {
                    this.ProcessTaskError(te);

                    var errCode = t.Command.Exception.ErrCode;

                    // These two codes trigger socket recovery at once; any other error does so
                    // only when every polled device is in error.
                    if (errCode == CALRAVEL_ERR.SOCKET_RECEIVE_ERROR || errCode == CALRAVEL_ERR.ITEM_NOT_FOUND)
                    {
                        this.ProcessSocketError();
                    }
                    else
                    {
                        if (this.AllPolledDevicesInError)
                        {
                            this.ProcessSocketError();
                        }
                    }
                }
            }
            catch (CALRAVELException exc)
            {
                ex = exc;
            }
            catch (System.Exception exc)
            {
                ex = new CALRAVELException(exc);
            }
            finally
            {
                // If an error is raised while handling the result, the exception is stored on the
                // command, the task is removed and disposed, and the error is rethrown wrapped; t
                // is null when te.Task was null.
                if (ex != null)
                {
                    if (t != null)
                    {
                        t.Command.Exception = ex;
                        this.TaskRemoveAndDispose(te);
                    }
                    throw new CALRAVELException(ex);
                }
            }
        }
        
        public override void Init(CALRAVEL.Nodes.Nodes TheParent, ref NetConfig TheNetConfig)
        {
            // This is set on the caller's configuration before InitBase, so the base receives a
            // configuration already named SM1H.
            TheNetConfig.Assembly.FriendlyName = _friendlyName;
            this.InitBase ( TheParent, TheNetConfig, new Drivers.DriverSM1H(), new Devices.DevicesSM1H());
        }

        override protected void Terminate()
        {
        }
    }
}
