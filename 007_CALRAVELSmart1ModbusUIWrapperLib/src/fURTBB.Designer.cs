namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    partial class fURTBB
    {
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.timerUrtBB = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // timerUrtBB
            // 
            this.timerUrtBB.Interval = 1000;
            this.timerUrtBB.Tick += new System.EventHandler(this.timerUrt_Tick);
            // 
            // fURTBB
            // 
            this.Name = "fURTBB";
            this.Load += new System.EventHandler(this.fURTBB_Load);
            this.ResumeLayout(false);
        }
    }
}
