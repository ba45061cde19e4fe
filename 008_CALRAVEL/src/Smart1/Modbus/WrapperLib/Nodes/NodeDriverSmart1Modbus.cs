using System;
using ZabutLegacy.Calcara;                      //TASK_PRIORITY
using System.Collections;                       //ArrayList
using System.Diagnostics;                       //Stopwatch

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Nodes
{
    using CALRAVEL.Exceptions;                        //CALRAVELException
    using CALRAVEL.Nodes;                             //Node
    using CALRAVEL.Nodes.Devices;                     //Device
    using CALRAVEL.Nodes.Drivers;                     //Driver
    using CALRAVEL.Tasks;                             //TaskCommand, TaskExecution, TaskNode (!Task!)
    using CALRAVEL.Vars;                              //Variable
    using CALRAVEL.Smart1.Modbus.WrapperLib.Simulate;
    using CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices;
    using CALRAVEL.Smart1.Modbus.WrapperLib.Tasks;

    class NodeDriverSmart1Modbus : Node
    {
        #region FIELDS

        private bool _bTracing = false;


        private const string _friendlyName = "URTBB";
        #endregion

        #region PROPERTIES
        public override bool Tracing
        {
            get
            {
                return _bTracing;
            }
            set
            {
                _bTracing = value;
            }
        }

        protected override string FriendlyName
        {
            get
            {
                return _friendlyName;
            }
        }
        #endregion

        #region NODE OVERRIDES
        public override void Init(CALRAVEL.Nodes.Nodes TheParent, ref NetConfig TheNetConfig)
        {
            // Validation runs before anything else so a bad config throws without changing
            // FriendlyName or starting the node.
            CALRAVELException coe = Globals.ValidateNetConfig(TheNetConfig);
            if (coe != null) throw coe;

            TheNetConfig.Assembly.FriendlyName = _friendlyName;

            // A simulator is passed only when Simulating is set; otherwise null makes the node use
            // the real device.
            InitBase(TheParent, TheNetConfig, new CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Drivers.DriverSmart1Modbus(), new CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB(), TheNetConfig.Simulating ? new SimulatorSmart1Modbus() : null);
 
        }

        protected override void NodeOnline(bool online)
        {
            if (!_netConfig.Simulating)
            {
            }
        }

        protected override void PollDevices()
        {
            //All polling tasks are low-priority, so we want to prevent the task 
            //queue from building up with poll tasks.DO NOT queue another poll task
            //if there already is a pending poll task for a given device.
            foreach (Device d in Devices)
            {
                // When network monitoring is off, devices are polled whether or not they report as
                // connected.
                if (d.Connected || !_netConfig.Monitor.MonitorNet)
                {
                    foreach (Var v in d.Vars)
                    {
                        //Poll if VarMon=VM_POLL, the polled value is old AND the var's read has not been requested
                        if (v.VarMon == VAR_MON.VM_POLL && v.PolledValueIsOld && !v.ReadRequested)
                        {
                            // A due variable gets both a standard read and a high-priority read,
                            // both queued at TP_STANDARD.
                            TaskSmart1Modbus taskNew = new TaskSmart1Modbus(TASK_ACTION.TOA_READ, Driver, d, v);
                            TaskAdd(taskNew, TASK_PRIORITY.TP_STANDARD);

                            TaskSmart1Modbus taskNewHighPri = new TaskSmart1Modbus(TASK_ACTION.TOA_READ_HIGH_PRI, Driver, d, v);
                            TaskAdd(taskNewHighPri, TASK_PRIORITY.TP_STANDARD);
                        }
                    }
                }
            }
        }

        protected override void TaskExecuted(TaskExecution te)
        {
            CALRAVELException coeFinal = null;
            // The cast assumes every task on this node is a TaskSmart1Modbus; any other type
            // throws InvalidCastException, which the catch below wraps.
            TaskSmart1Modbus taskSmart1Modbus = (TaskSmart1Modbus)te.Task;

            try
            {
                if (taskSmart1Modbus.Command.Success)
                {
                }
                else if (taskSmart1Modbus.Command.Exception != null)
                {
                    //returns CDCONNECT (Not connected to CD device)
                    ProcessTaskError(te);

                    //Check exceptions for stuff besides "not connected to CD device".  At least one
                    //read/write exception occurred...
                    CALRAVEL_ERR iErrCode = taskSmart1Modbus.Command.Exception.ErrCode;
                    // Communication and timeout errors always reset the socket; other errors do so
                    // only when every polled device is in error.
                    if (iErrCode == CALRAVEL_ERR.E_CALRAVEL_COMMUNICATION || iErrCode == CALRAVEL_ERR.E_CALRAVEL_TIMEOUT)
                    {
                        //Take socket level actions on the node
                        ProcessSocketError();
                    }
                    else
                    {
                        if (this.AllPolledDevicesInError)
                        {
                            ProcessSocketError();
                        }
                    }
                }
            }
            catch (CALRAVELException coe)
            {
                coeFinal = coe;
            }
            catch (Exception e)
            {
                coeFinal = new CALRAVELException(e);
            }
            finally
            {
                //If there's an exception, remove and dispose the task but throw anyway
                if (coeFinal != null)
                {
                    if (taskSmart1Modbus != null)
                    {
                        // The failure is stored on the command before the task is removed, so it
                        // stays readable from the command.
                        taskSmart1Modbus.Command.Exception = coeFinal;
                        TaskRemoveAndDispose(te);
                    }

                    // Wrapping means even a CALRAVELException from the try block reaches the
                    // caller as a new outer exception.
                    throw new CALRAVELException((Exception)coeFinal);
                }
            }
        }

        protected override void Terminate()
        {
        }

        #endregion
    }
}
