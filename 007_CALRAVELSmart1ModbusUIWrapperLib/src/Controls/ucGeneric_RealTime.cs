/*
 * Holds sensor and output labels plus Read and Stop Polling buttons; button clicks and timer ticks
 * are all forwarded to the fURTBB passed to the constructor.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucGeneric_RealTime : UserControl
    {
        private fURTBB thisformInvoke = null;

        public ucGeneric_RealTime(fURTBB formInvoke) {
            this.thisformInvoke = formInvoke;
            InitializeComponent();
            // Set after InitializeComponent, which creates timerX; 60000 ms gives one tick per
            // minute once enabled.
            this.timerX.Interval = 60000;
        }
        private void bReadRealTime_Click(object sender, EventArgs e)
        {
            this.thisformInvoke.BReadRealTimeClick();
        }

        private void timerX_Tick(object sender, EventArgs e)
        {
            this.thisformInvoke.ResetTimerX_ActionTime();
        }

        private void bStopPolling_Click(object sender, EventArgs e)
        {
            this.thisformInvoke.bStopPollingClick();
        }
    }
}
