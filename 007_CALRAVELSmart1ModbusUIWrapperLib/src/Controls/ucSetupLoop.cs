/*
 * Builds the two-loop setup page in code. AddLoop lays out each loop's column (x 10 and 210) and
 * hands its controls back through out parameters. A hidden dash label is then placed over each 4
 * mA, 20 mA and break field. LoadAfterReading must run before the type lists have any items, since
 * the constructor leaves them empty. Each Set button copies its loop's fields into the form's
 * LOOPn_ properties, with values in tenths, sets ActionNow, and calls the form's WriteOutput1_2
 * with that loop's variable id.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>
    /// Setup page of the two 4-20 mA loops (type, value at 4 mA and at 20 mA, break level), shown
    /// by fURTBB instead of ucSetupOutput while the loops are enabled.
    /// </summary>
    public class ucSetupLoop : UserControl
    {
        /// <summary>
        /// This reference is replaced by every LoadAfterReading call.
        /// </summary>
        private fURTBB fURTBB_formInvoke;
        public ComboBox cbTypeLoop1, cbTypeLoop2, cbAlarmLoop1, cbAlarmLoop2;
        public NumericUpDown nuUpDown4mA_Loop1, nuUpDown20mA_Loop1, nuUpDown4mA_Loop2, nuUpDown20mA_Loop2;
        public Button bSetLoop1, bSetLoop2;
        /// <summary>"-" over each field while its loop is DISABLED.</summary>
        public Label lbMenoIn_nuUpDown4mA_Loop1, lbMenoIn_nuUpDown20mA_Loop1, lbMenoIn_cbAlarmLoop1;
        public Label lbMenoIn_nuUpDown4mA_Loop2, lbMenoIn_nuUpDown20mA_Loop2, lbMenoIn_cbAlarmLoop2;
        /// <summary>Last values read from the device.</summary>
        public decimal valorePrec_nuUpDown4mA_Loop1, valorePrec_nuUpDown20mA_Loop1;
        public decimal valorePrec_nuUpDown4mA_Loop2, valorePrec_nuUpDown20mA_Loop2;

        public ucSetupLoop(fURTBB formInvoke)
        {
            fURTBB_formInvoke = formInvoke;
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            Build.Page(this, "ucSetupLoop", "Setup Loop 4-20 mA");
            AddLoop(1, 10, out cbTypeLoop1, out nuUpDown4mA_Loop1, out nuUpDown20mA_Loop1, out cbAlarmLoop1, out bSetLoop1);
            AddLoop(2, 210, out cbTypeLoop2, out nuUpDown4mA_Loop2, out nuUpDown20mA_Loop2, out cbAlarmLoop2, out bSetLoop2);
            lbMenoIn_nuUpDown4mA_Loop1 = Build.Dash(nuUpDown4mA_Loop1);
            lbMenoIn_nuUpDown20mA_Loop1 = Build.Dash(nuUpDown20mA_Loop1);
            lbMenoIn_cbAlarmLoop1 = Build.Dash(cbAlarmLoop1);
            lbMenoIn_nuUpDown4mA_Loop2 = Build.Dash(nuUpDown4mA_Loop2);
            lbMenoIn_nuUpDown20mA_Loop2 = Build.Dash(nuUpDown20mA_Loop2);
            lbMenoIn_cbAlarmLoop2 = Build.Dash(cbAlarmLoop2);
            bSetLoop1.Click += new EventHandler(bSetLoop1_Click);
            bSetLoop2.Click += new EventHandler(bSetLoop2_Click);
            ResumeLayout(false);
        }

        /// <summary>
        /// Each column gets rows at y 78, 108, 138 and 168, with inputs 75 pixels right of their
        /// captions and the Set button at y 200.
        /// </summary>
        private void AddLoop(int n, int x, out ComboBox type, out NumericUpDown low, out NumericUpDown high, out ComboBox alarm, out Button set)
        {
            Build.Add(this, new Label(), "lLoop" + n, "Loop " + n, x, 50, 200);
            Build.Add(this, new Label(), "lTypeLoop" + n, "Type", x, 78, 70);
            type = Build.Add(this, new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList }, "cbTypeLoop" + n, "", x + 75, 76, 110);
            Build.Add(this, new Label(), "l4mA_Loop" + n, "4 mA", x, 108, 70);
            // One decimal between -2000.0 and 2000.0, so the tenths sent range from -20000 to
            // 20000, within a signed 16-bit word.
            low = Build.Add(this, new NumericUpDown { DecimalPlaces = 1, Minimum = -2000, Maximum = 2000 }, "nuUpDown4mA_Loop" + n, "", x + 75, 106, 90);
            Build.Add(this, new Label(), "l20mA_Loop" + n, "20 mA", x, 138, 70);
            high = Build.Add(this, new NumericUpDown { DecimalPlaces = 1, Minimum = -2000, Maximum = 2000 }, "nuUpDown20mA_Loop" + n, "", x + 75, 136, 90);
            Build.Add(this, new Label(), "lAlarmLoop" + n, "Break", x, 168, 70);
            alarm = Build.Add(this, new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList }, "cbAlarmLoop" + n, "", x + 75, 166, 90);
            // The break item's text, not its index, is handed to the form.
            alarm.Items.AddRange(new object[] { "3.5mA", "21.5mA" });
            set = Build.Add(this, new Button(), "bSetLoop" + n, "Set Loop " + n, x + 75, 200, 110);
        }

        /// <summary>Fills the type lists for the form's sensor type: a PT100 has no humidity or dew point.</summary>
        public void LoadAfterReading(fURTBB formInvoke)
        {
            // Keeps the form passed here for later Set clicks.
            fURTBB_formInvoke = formInvoke;
            foreach (ComboBox cb in new[] { cbTypeLoop1, cbTypeLoop2 })
            {
                // Clearing first keeps repeated calls from stacking duplicate items, and it also
                // drops any earlier selection.
                cb.Items.Clear();
                // Only the exact text "PT100" gives the two-item list; any other type, including
                // an empty one, gets all four.
                if (formInvoke.SensorType == "PT100")
                    cb.Items.AddRange(new object[] { "DISABLED", "TEMP" });
                else
                    cb.Items.AddRange(new object[] { "DISABLED", "UR", "TEMP", "DEW POINT" });
            }
        }

        private void bSetLoop1_Click(object sender, EventArgs e)
        {
            fURTBB_formInvoke.bTimeOutErrShown = false;
            // ActionNow tells the form's handlers which loop this write belongs to.
            fURTBB_formInvoke.ActionNow = fURTBB.Action.Setup1Writing;
            // Type and break go over as the shown text, which is empty when nothing is selected in
            // a drop-down list.
            fURTBB_formInvoke.LOOP1_TYPE_Value = cbTypeLoop1.Text;
            // Tenths: 12.5 becomes 125 and -40.0 becomes -400. With one decimal place the product
            // is already whole, so nothing is rounded.
            fURTBB_formInvoke.LOOP1_LOW_Value = Convert.ToInt32(nuUpDown4mA_Loop1.Value * 10);
            fURTBB_formInvoke.LOOP1_HIGH_Value = Convert.ToInt32(nuUpDown20mA_Loop1.Value * 10);
            fURTBB_formInvoke.LOOP1_BREAK_Value = cbAlarmLoop1.Text;
            // The id names loop 1's write; bSetLoop2_Click uses the LOOP2 id.
            fURTBB_formInvoke.WriteOutput1_2("VARS_FD_SETUP_LOOP1_WRITE");
        }

        private void bSetLoop2_Click(object sender, EventArgs e)
        {
            fURTBB_formInvoke.bTimeOutErrShown = false;
            // Same as loop 1, with the LOOP2 fields and Setup2Writing.
            fURTBB_formInvoke.ActionNow = fURTBB.Action.Setup2Writing;
            fURTBB_formInvoke.LOOP2_TYPE_Value = cbTypeLoop2.Text;
            fURTBB_formInvoke.LOOP2_LOW_Value = Convert.ToInt32(nuUpDown4mA_Loop2.Value * 10);
            fURTBB_formInvoke.LOOP2_HIGH_Value = Convert.ToInt32(nuUpDown20mA_Loop2.Value * 10);
            fURTBB_formInvoke.LOOP2_BREAK_Value = cbAlarmLoop2.Text;
            fURTBB_formInvoke.WriteOutput1_2("VARS_FD_SETUP_LOOP2_WRITE");
        }
    }
}
