/*
 * Builds the single-loop setup page of the LoRa device in code. The type list is filled here with
 * all four types, and a dash label is placed over each dependent field. The Set button copies the
 * fields into the form's LOOP1_ properties, values in tenths, sets ActionNow, and calls
 * WriteOutput1_2, which packs them into four words.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>Setup page of the LoRa device's 4-20 mA loop, shown by fLoRaWAN while the loop is enabled.</summary>
    public class ucSetupLoop_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;
        public ComboBox cbTypeLoop1, cbAlarmLoop1;
        public NumericUpDown nuUpDown4mA_Loop1, nuUpDown20mA_Loop1;
        /// <summary>"-" over the 4 mA, 20 mA and break fields while the loop is DISABLED.</summary>
        public Label lbMenoInNumCtlr1, lbMenoInNumCtlr2, lbMenoInNumCtlr3;
        /// <summary>
        /// This class only declares these; it never sets or reads them.
        /// </summary>
        public decimal valorePrec_nuUpDown4mA_Loop1, valorePrec_nuUpDown20mA_Loop1;

        public ucSetupLoop_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            Build.Page(this, "ucSetupLoop_LoRa", "Setup Loop 4-20 mA");
            Build.Add(this, new Label(), "lTypeLoop1", "Type", 40, 78, 90);
            cbTypeLoop1 = Build.Add(this, new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList }, "cbTypeLoop1", "", 135, 76, 120);
            cbTypeLoop1.Items.AddRange(new object[] { "DISABLED", "UR", "TEMP", "DEW POINT" });
            Build.Add(this, new Label(), "l4mA_Loop1", "4 mA", 40, 108, 90);
            nuUpDown4mA_Loop1 = Build.Add(this, new NumericUpDown { DecimalPlaces = 1, Minimum = -2000, Maximum = 2000 }, "nuUpDown4mA_Loop1", "", 135, 106, 90);
            Build.Add(this, new Label(), "l20mA_Loop1", "20 mA", 40, 138, 90);
            nuUpDown20mA_Loop1 = Build.Add(this, new NumericUpDown { DecimalPlaces = 1, Minimum = -2000, Maximum = 2000 }, "nuUpDown20mA_Loop1", "", 135, 136, 90);
            Build.Add(this, new Label(), "lAlarmLoop1", "Break", 40, 168, 90);
            cbAlarmLoop1 = Build.Add(this, new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList }, "cbAlarmLoop1", "", 135, 166, 90);
            cbAlarmLoop1.Items.AddRange(new object[] { "3.5mA", "21.5mA" });
            lbMenoInNumCtlr1 = Build.Dash(nuUpDown4mA_Loop1);
            lbMenoInNumCtlr2 = Build.Dash(nuUpDown20mA_Loop1);
            lbMenoInNumCtlr3 = Build.Dash(cbAlarmLoop1);
            Build.Add(this, new Button(), "bSetLoop1", "Set", 135, 200, 90).Click += bSetLoop1_Click;
            ResumeLayout(false);
        }

        /// <summary>As ucSetupLoop's: the values in tenths, checked against the loop read back.</summary>
        private void bSetLoop1_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            // ActionNow is set before the write so the form's handlers treat the result as a loop
            // write.
            thisformInvoke.ActionNow = fLoRaWAN.Action.Setup1Writing;
            thisformInvoke.LOOP1_TYPE_Value = cbTypeLoop1.Text;
            // With one decimal place, 20.5 gives 205 and -2000.0 gives -20000.
            thisformInvoke.LOOP1_LOW_Value = Convert.ToInt32(nuUpDown4mA_Loop1.Value * 10);
            thisformInvoke.LOOP1_HIGH_Value = Convert.ToInt32(nuUpDown20mA_Loop1.Value * 10);
            thisformInvoke.LOOP1_BREAK_Value = cbAlarmLoop1.Text;
            // WriteOutput1_2 packs the type code, the two tenths values and the break code, in
            // that order.
            thisformInvoke.WriteOutput1_2("VARS_FD_SETUP_LOOP_WRITE");
        }
    }
}
