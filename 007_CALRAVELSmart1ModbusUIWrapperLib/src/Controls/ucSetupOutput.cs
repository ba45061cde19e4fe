/*
 * Drives a panel that configures two outputs, each with a type list, a threshold box and a
 * hysteresis box, for a host form of type fURTBB that supplies the sensor type, the stored output
 * settings and the write call. LoadAfterReading has to run first: it keeps the host, fills the
 * type lists, lays a "-" label over each numeric box and hooks each box's inner edit control.
 * Picking a type then sets both boxes' range and shows or hides their overlays. Key, text and
 * validation handlers hold typed numbers inside that range, falling back to a last accepted value
 * kept per box. The set buttons copy the type and the boxes, scaled by ten, onto the host and
 * start its write, and the "?" labels show the range for the current type in a tooltip.
 */
using System;
using System.Globalization;
using System.Windows.Forms;
using System.Drawing;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucSetupOutput : UserControl
    {
        /// <summary>
        /// Host form stored by LoadAfterReading and read by the set buttons, the tooltips, the key
        /// filters and the type handlers. It stays null until that call, so those handlers depend
        /// on it having run.
        /// </summary>
        private fURTBB fURTBB_formInvoke;
        /// <summary>
        /// Overlay labels showing "-" over each numeric box. LoadAfterReading creates them visible,
        /// DISABLED shows them again, and every other known type hides them.
        /// </summary>
        public Label lbMenoIn_nuUpDownThreshold_Output1;
        public Label lbMenoIn_nuUpDownHysteresis_Output1;
        public Label lbMenoIn_nuUpDownThreshold_Output2;
        public Label lbMenoIn_nuUpDownHysteresis_Output2;
        /// <summary>
        /// Last accepted value per box. It is taken from the boxes in LoadAfterReading and renewed
        /// by each Validated handler for an in-range number. It is written back into the box
        /// whenever a typed number falls outside the box's current range.
        /// </summary>
        public decimal valorePrec_nuUpDownThreshold_Output1;
        public decimal valorePrec_nuUpDownHysteresis_Output1;
        public decimal valorePrec_nuUpDownThreshold_Output2;
        public decimal valorePrec_nuUpDownHysteresis_Output2;

        public ucSetupOutput()
        {
            InitializeComponent();
            // AutomaticDelay derives the tooltip's initial, reshow and auto-pop delays, so 0
            // zeroes them. The hover handlers below show their text with explicit Show calls.
            toolTipX.AutomaticDelay = 0;
        }

        #region metodi ed eventi

        /// <summary>
        /// Fills the type lists for formInvoke's sensor type, adds the overlay labels, records the
        /// current box values and hooks the inner edit boxes. Each call replaces the four labels and
        /// attaches the text handlers again, on top of those from any earlier call.
        /// </summary>
        public void LoadAfterReading(fURTBB formInvoke)
        {
            // Stored first, because the type handlers fired by later selection changes and the set
            // buttons read SensorType and the DO fields from it.
            fURTBB_formInvoke = formInvoke;

            // Clearing before adding keeps repeated calls from piling up duplicate entries. For a
            // sensor type matching neither test below, both lists stay empty.
            cbTypeOutput1.Items.Clear();
            cbTypeOutput2.Items.Clear();

            // The two Urt sensor types get all seven types. DropDownList stops free typing, so
            // Text can only be a listed item or empty.
            if (formInvoke.SensorType == "Urt Singola" || formInvoke.SensorType == "Urt Doppia")
            {
                cbTypeOutput1.DropDownStyle = ComboBoxStyle.DropDownList;
                cbTypeOutput1.Items.Add("DISABLED");
                cbTypeOutput1.Items.Add("UR_HIGH");
                cbTypeOutput1.Items.Add("UR_LOW");
                cbTypeOutput1.Items.Add("TEMP_HIGH");
                cbTypeOutput1.Items.Add("TEMP_LOW");
                cbTypeOutput1.Items.Add("DEWPOINT_HIGH");
                cbTypeOutput1.Items.Add("DEWPOINT_LOW");

                cbTypeOutput2.DropDownStyle = ComboBoxStyle.DropDownList;
                cbTypeOutput2.Items.Add("DISABLED");
                cbTypeOutput2.Items.Add("UR_HIGH");
                cbTypeOutput2.Items.Add("UR_LOW");
                cbTypeOutput2.Items.Add("TEMP_HIGH");
                cbTypeOutput2.Items.Add("TEMP_LOW");
                cbTypeOutput2.Items.Add("DEWPOINT_HIGH");
                cbTypeOutput2.Items.Add("DEWPOINT_LOW");
            }
            // PT100 offers only DISABLED and the two TEMP types, which matches the ranges the type
            // handlers know for it.
            if (formInvoke.SensorType == "PT100")
            {
                cbTypeOutput1.DropDownStyle = ComboBoxStyle.DropDownList;
                cbTypeOutput1.Items.Add("DISABLED");
                cbTypeOutput1.Items.Add("TEMP_HIGH");
                cbTypeOutput1.Items.Add("TEMP_LOW");

                cbTypeOutput2.DropDownStyle = ComboBoxStyle.DropDownList;
                cbTypeOutput2.Items.Add("DISABLED");
                cbTypeOutput2.Items.Add("TEMP_HIGH");
                cbTypeOutput2.Items.Add("TEMP_LOW");
            }

            #region lbMenoIn_nuUpDownThreshold_Output1

            // Disposing the label from an earlier call also detaches it from its box, so each box
            // carries one overlay at a time.
            if (lbMenoIn_nuUpDownThreshold_Output1 != null) lbMenoIn_nuUpDownThreshold_Output1.Dispose();
            lbMenoIn_nuUpDownThreshold_Output1 = new Label();
            lbMenoIn_nuUpDownThreshold_Output1.Text = "-";
            lbMenoIn_nuUpDownThreshold_Output1.AutoSize = false;
            lbMenoIn_nuUpDownThreshold_Output1.TextAlign = ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownThreshold_Output1.BackColor = SystemColors.Window;
            lbMenoIn_nuUpDownThreshold_Output1.ForeColor = Color.Black;
            lbMenoIn_nuUpDownThreshold_Output1.Font = new Font("Arial", 10F, FontStyle.Bold);
            // The label is 20 pixels narrower and 3 pixels shorter than the box and placed at (2,
            // 2), so the right end of the box stays uncovered. For the 90 x 22 threshold box this
            // gives 70 x 19. The four-side anchor keeps those margins if the box is resized.
            lbMenoIn_nuUpDownThreshold_Output1.Size = new Size(nuUpDownThreshold_Output1.Width - 20, nuUpDownThreshold_Output1.Height - 3);
            lbMenoIn_nuUpDownThreshold_Output1.Location = new Point(2, 2);
            lbMenoIn_nuUpDownThreshold_Output1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            // As a child of the box brought to the front, the label hides the number until a type
            // other than DISABLED is chosen.
            nuUpDownThreshold_Output1.Controls.Add(lbMenoIn_nuUpDownThreshold_Output1);
            lbMenoIn_nuUpDownThreshold_Output1.Visible = true;
            lbMenoIn_nuUpDownThreshold_Output1.BringToFront();

            #endregion

            #region lbMenoIn_nuUpDownHysteresis_Output1
            // Same overlay for the hysteresis box of output 1, built the same way.
            if (lbMenoIn_nuUpDownHysteresis_Output1 != null) lbMenoIn_nuUpDownHysteresis_Output1.Dispose();
            lbMenoIn_nuUpDownHysteresis_Output1 = new Label();
            lbMenoIn_nuUpDownHysteresis_Output1.Text = "-";
            lbMenoIn_nuUpDownHysteresis_Output1.AutoSize = false;
            lbMenoIn_nuUpDownHysteresis_Output1.TextAlign = ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownHysteresis_Output1.BackColor = SystemColors.Window;
            lbMenoIn_nuUpDownHysteresis_Output1.ForeColor = Color.Black;
            lbMenoIn_nuUpDownHysteresis_Output1.Font = new Font("Arial", 10F, FontStyle.Bold);
            lbMenoIn_nuUpDownHysteresis_Output1.Size = new Size(nuUpDownHysteresis_Output1.Width - 20, nuUpDownHysteresis_Output1.Height - 3);
            lbMenoIn_nuUpDownHysteresis_Output1.Location = new Point(2, 2);
            lbMenoIn_nuUpDownHysteresis_Output1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            nuUpDownHysteresis_Output1.Controls.Add(lbMenoIn_nuUpDownHysteresis_Output1);
            lbMenoIn_nuUpDownHysteresis_Output1.Visible = true;
            lbMenoIn_nuUpDownHysteresis_Output1.BringToFront();
            #endregion

            #region lbMenoIn_nuUpDownThreshold_Output2

            // Same overlay for the threshold box of output 2.
            if (lbMenoIn_nuUpDownThreshold_Output2 != null) lbMenoIn_nuUpDownThreshold_Output2.Dispose();
            lbMenoIn_nuUpDownThreshold_Output2 = new Label();
            lbMenoIn_nuUpDownThreshold_Output2.Text = "-";
            lbMenoIn_nuUpDownThreshold_Output2.AutoSize = false;
            lbMenoIn_nuUpDownThreshold_Output2.TextAlign = ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownThreshold_Output2.BackColor = SystemColors.Window;
            lbMenoIn_nuUpDownThreshold_Output2.ForeColor = Color.Black;
            lbMenoIn_nuUpDownThreshold_Output2.Font = new Font("Arial", 10F, FontStyle.Bold);
            lbMenoIn_nuUpDownThreshold_Output2.Size = new Size(nuUpDownThreshold_Output2.Width - 20, nuUpDownThreshold_Output2.Height - 3);
            lbMenoIn_nuUpDownThreshold_Output2.Location = new Point(2, 2);
            lbMenoIn_nuUpDownThreshold_Output2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            nuUpDownThreshold_Output2.Controls.Add(lbMenoIn_nuUpDownThreshold_Output2);
            lbMenoIn_nuUpDownThreshold_Output2.Visible = true;
            lbMenoIn_nuUpDownThreshold_Output2.BringToFront();

            #endregion

            #region lbMenoIn_nuUpDownHysteresis_Output2
            // Same overlay for the hysteresis box of output 2.
            if (lbMenoIn_nuUpDownHysteresis_Output2 != null) lbMenoIn_nuUpDownHysteresis_Output2.Dispose();
            lbMenoIn_nuUpDownHysteresis_Output2 = new Label();
            lbMenoIn_nuUpDownHysteresis_Output2.Text = "-";
            lbMenoIn_nuUpDownHysteresis_Output2.AutoSize = false;
            lbMenoIn_nuUpDownHysteresis_Output2.TextAlign = ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownHysteresis_Output2.BackColor = SystemColors.Window;
            lbMenoIn_nuUpDownHysteresis_Output2.ForeColor = Color.Black;
            lbMenoIn_nuUpDownHysteresis_Output2.Font = new Font("Arial", 10F, FontStyle.Bold);
            lbMenoIn_nuUpDownHysteresis_Output2.Size = new Size(nuUpDownThreshold_Output2.Width - 20, nuUpDownThreshold_Output2.Height - 3);
            lbMenoIn_nuUpDownHysteresis_Output2.Location = new Point(2, 2);
            lbMenoIn_nuUpDownHysteresis_Output2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            nuUpDownHysteresis_Output2.Controls.Add(lbMenoIn_nuUpDownHysteresis_Output2);
            lbMenoIn_nuUpDownHysteresis_Output2.Visible = true;
            lbMenoIn_nuUpDownHysteresis_Output2.BringToFront();
            #endregion

            // The fallback values are read after the overlays are placed and before any edit
            // handler is hooked. The first out-of-range entry in a box therefore falls back to
            // what the box holds at this moment.
            valorePrec_nuUpDownThreshold_Output1 = nuUpDownThreshold_Output1.Value;
            valorePrec_nuUpDownHysteresis_Output1 = nuUpDownHysteresis_Output1.Value;
            valorePrec_nuUpDownThreshold_Output2 = nuUpDownThreshold_Output2.Value;
            valorePrec_nuUpDownHysteresis_Output2 = nuUpDownHysteresis_Output2.Value;

            #region nuUpDownThreshold_Output1
            // The inner edit control is found by scanning the box's children for a TextBox; the
            // overlay Label just added fails the type test. Its TextChanged sees every keystroke
            // and its Validated sees the finished entry. A second call hooks both again, so each
            // then runs twice per event, and any exception while hooking is swallowed, leaving
            // that box unchecked.
            try
            {
                foreach (Control c in nuUpDownThreshold_Output1.Controls)
                    if (c as TextBox != null)
                    {
                        ((TextBox)c).TextChanged += new EventHandler(TextBox_nuUpDownThreshold_Output1_TextChanged);
                        ((TextBox)c).Validated += new EventHandler(TextBox_nuUpDownThreshold_Output1_Validated);
                    }
            }
            catch { }
            #endregion

            #region nuUpDownHysteresis_Output1
            // Same hookup for the hysteresis box of output 1.
            try
            {
                foreach (Control c in nuUpDownHysteresis_Output1.Controls)
                    if (c as TextBox != null)
                    {
                        ((TextBox)c).TextChanged += new EventHandler(TextBox_nuUpDownHysteresis_Output1_TextChanged);
                        ((TextBox)c).Validated += new EventHandler(TextBox_nuUpDownHysteresis_Output1_Validated);
                    }
            }
            catch { }
            #endregion

            #region nuUpDownThreshold_Output2
            // Same hookup for the threshold box of output 2.
            try
            {
                foreach (Control c in nuUpDownThreshold_Output2.Controls)
                    if (c as TextBox != null)
                    {
                        ((TextBox)c).TextChanged += new EventHandler(TextBox_nuUpDownThreshold_Output2_TextChanged);
                        ((TextBox)c).Validated += new EventHandler(TextBox_nuUpDownThreshold_Output2_Validated);
                    }
            }
            catch { }
            #endregion

            #region nuUpDownHysteresis_Output2
            // Same hookup for the hysteresis box of output 2.
            try
            {
                foreach (Control c in nuUpDownHysteresis_Output2.Controls)
                    if (c as TextBox != null)
                    {
                        ((TextBox)c).TextChanged += new EventHandler(TextBox_nuUpDownHysteresis_Output2_TextChanged);
                        ((TextBox)c).Validated += new EventHandler(TextBox_nuUpDownHysteresis_Output2_Validated);
                    }
            }
            catch { }
            #endregion
        }

        /// <summary>
        /// Checks each change of the threshold text of output 1 against the box's current range.
        /// Text that does not parse, such as empty text or a lone "-", is left alone. With range
        /// 0..100, typing 1, 5, 0 gives "1" and "15", which pass, then "150", which brings up the
        /// warning and puts the kept value back.
        /// </summary>
        private void TextBox_nuUpDownThreshold_Output1_TextChanged(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                // TryParse reads the text with the current culture. That is why the key filter
                // turns typed separators into that culture's decimal separator.
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownThreshold_Output1.Minimum || d1 > nuUpDownThreshold_Output1.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        // Setting Value rewrites the edit text and fires this handler again, which
                        // passes once the kept value is in range. If the kept value lies outside a
                        // range narrowed since it was stored, the setter throws and the catch
                        // leaves the typed text as it is.
                        nuUpDownThreshold_Output1.Value = valorePrec_nuUpDownThreshold_Output1;
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Runs once the edit has passed validation, usually on leaving the box. An in-range number
        /// becomes the new fallback. An out-of-range one is warned about and replaced by the kept
        /// value.
        /// </summary>
        private void TextBox_nuUpDownThreshold_Output1_Validated(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownThreshold_Output1.Minimum || d1 > nuUpDownThreshold_Output1.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore inserito fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownThreshold_Output1.Value = valorePrec_nuUpDownThreshold_Output1;
                        // Returning here keeps the old fallback, so a rejected number never
                        // becomes the value later entries fall back to.
                        return;
                    }
                }
                valorePrec_nuUpDownThreshold_Output1 = d1;
            }
            catch { }
        }

        /// <summary>
        /// Same check as the threshold handler of output 1, against the hysteresis box of output 1
        /// and its own kept value.
        /// </summary>
        private void TextBox_nuUpDownHysteresis_Output1_TextChanged(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownHysteresis_Output1.Minimum || d1 > nuUpDownHysteresis_Output1.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownHysteresis_Output1.Value = valorePrec_nuUpDownHysteresis_Output1;
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Same commit logic as the threshold Validated handler of output 1, for the hysteresis box
        /// of output 1.
        /// </summary>
        private void TextBox_nuUpDownHysteresis_Output1_Validated(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownHysteresis_Output1.Minimum || d1 > nuUpDownHysteresis_Output1.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore inserito fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownHysteresis_Output1.Value = valorePrec_nuUpDownHysteresis_Output1;
                        return;
                    }
                }
                valorePrec_nuUpDownHysteresis_Output1 = d1;
            }
            catch { }
        }

        /// <summary>
        /// Same keystroke check for the threshold box of output 2 and its kept value.
        /// </summary>
        private void TextBox_nuUpDownThreshold_Output2_TextChanged(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownThreshold_Output2.Minimum || d1 > nuUpDownThreshold_Output2.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownThreshold_Output2.Value = valorePrec_nuUpDownThreshold_Output2;
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Same commit logic for the threshold box of output 2.
        /// </summary>
        private void TextBox_nuUpDownThreshold_Output2_Validated(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownThreshold_Output2.Minimum || d1 > nuUpDownThreshold_Output2.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore inserito fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownThreshold_Output2.Value = valorePrec_nuUpDownThreshold_Output2;
                        return;
                    }
                }
                valorePrec_nuUpDownThreshold_Output2 = d1;
            }
            catch { }
        }

        /// <summary>
        /// Same keystroke check for the hysteresis box of output 2 and its kept value.
        /// </summary>
        private void TextBox_nuUpDownHysteresis_Output2_TextChanged(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownHysteresis_Output2.Minimum || d1 > nuUpDownHysteresis_Output2.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownHysteresis_Output2.Value = valorePrec_nuUpDownHysteresis_Output2;
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Same commit logic for the hysteresis box of output 2.
        /// </summary>
        private void TextBox_nuUpDownHysteresis_Output2_Validated(object sender, EventArgs e)
        {
            try
            {
                decimal d1;
                if (Decimal.TryParse(((TextBox)sender).Text, out d1))
                {
                    if (d1 < nuUpDownHysteresis_Output2.Minimum || d1 > nuUpDownHysteresis_Output2.Maximum)
                    {
                        MessageBox.Show(string.Format("Valore inserito fuori range: {0}", d1), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownHysteresis_Output2.Value = valorePrec_nuUpDownHysteresis_Output2;
                        return;
                    }
                }
                valorePrec_nuUpDownHysteresis_Output2 = d1;
            }
            catch { }
        }

        /// <summary>
        /// Writes output 1's settings to the host. When the type and both box values equal the
        /// host's DO1 fields, nothing is written and the host is told through
        /// ValoriNonCambiati(false). That test runs before the empty-type check, so an empty type
        /// reaches the warning only when the values differ from the host's.
        /// </summary>
        private void bSetOutput1_Click(object sender, EventArgs e)
        {
            if (fURTBB_formInvoke.DO1_TYPE_Value == cbTypeOutput1.Text && fURTBB_formInvoke.DO1_THRESHOLD_Value == nuUpDownThreshold_Output1.Value && fURTBB_formInvoke.DO1_HYSTERESIS_Value == nuUpDownHysteresis_Output1.Value)
            {
                fURTBB_formInvoke.ValoriNonCambiati(false);
                return;
            }

            // An empty type is possible when the list has no selection, for example when the
            // sensor type filled neither list.
            if (cbTypeOutput1.Text == string.Empty)
            {
                MessageBox.Show("Il Campo Type (Output1) non può essere non valorizzato.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // The timeout flag and the current action are set on the host before the values and
            // the write call, so the write starts with the host in the Setup1Writing state.
            fURTBB_formInvoke.bTimeOutErrShown = false;
            fURTBB_formInvoke.ActionNow = fURTBB.Action.Setup1Writing;
            fURTBB_formInvoke.DO1_TYPE_Value = cbTypeOutput1.Text;
            // The host receives tenths as whole numbers: 23.5 becomes 235 and -12.3 becomes -123.
            // With one decimal place in the box the product is already whole, and Convert.ToInt32
            // rounds any leftover fraction to the nearest integer, with halves going to the even
            // one.
            fURTBB_formInvoke.DO1_THRESHOLD_Value = (Decimal)Convert.ToInt32(nuUpDownThreshold_Output1.Value * 10);
            fURTBB_formInvoke.DO1_HYSTERESIS_Value = (Decimal)Convert.ToInt32(nuUpDownHysteresis_Output1.Value * 10);
            // Called last, once the type and scaled values are on the host; the call itself passes
            // only a name.
            fURTBB_formInvoke.WriteOutput1_2("VARS_FD_SETUP_OUTPUT1_WRITE");
        }

        /// <summary>
        /// Same steps as bSetOutput1_Click for output 2. It compares against the host's DO2 fields,
        /// uses Setup2Writing and passes the output 2 write name.
        /// </summary>
        private void bSetOutput2_Click(object sender, EventArgs e)
        {
            if (fURTBB_formInvoke.DO2_TYPE_Value == cbTypeOutput2.Text && fURTBB_formInvoke.DO2_THRESHOLD_Value == nuUpDownThreshold_Output2.Value && fURTBB_formInvoke.DO2_HYSTERESIS_Value == nuUpDownHysteresis_Output2.Value)
            {
                fURTBB_formInvoke.ValoriNonCambiati(false);
                return;
            }

            if (cbTypeOutput2.Text == string.Empty)
            {
                MessageBox.Show("Il Campo Type (Output2) non può essere non valorizzato.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            fURTBB_formInvoke.bTimeOutErrShown = false;
            fURTBB_formInvoke.ActionNow = fURTBB.Action.Setup2Writing;
            fURTBB_formInvoke.DO2_TYPE_Value = cbTypeOutput2.Text;
            fURTBB_formInvoke.DO2_THRESHOLD_Value = (Decimal)Convert.ToInt32(nuUpDownThreshold_Output2.Value * 10);
            fURTBB_formInvoke.DO2_HYSTERESIS_Value = (Decimal)Convert.ToInt32(nuUpDownHysteresis_Output2.Value * 10);
            fURTBB_formInvoke.WriteOutput1_2("VARS_FD_SETUP_OUTPUT2_WRITE");
        }

        /// <summary>
        /// Shows, beside the threshold box of output 1, the range that
        /// cbTypeOutput1_SelectedValueChanged gives that box for the current type. RemoveAll first
        /// clears text left by another "?" label. An empty or unknown type shows nothing.
        /// </summary>
        private void lToolTip1_MouseHover(object sender, EventArgs e)
        {
            toolTipX.RemoveAll();
            lToolTip1.Update();
            lToolTip1.Refresh();

            switch (cbTypeOutput1.Text)
            {
                case "DISABLED":
                    toolTipX.Show("Type disabilitato: Valore di Default 0", lToolTip1);
                    break;
                case "UR_HIGH":
                case "UR_LOW":
                    toolTipX.Show("Min Value: 0 ÷ Max Value: 100", lToolTip1);
                    break;
                case "TEMP_HIGH":
                case "TEMP_LOW":
                    // For TEMP types the range depends on the host's sensor type. The two tests
                    // exclude each other, so at most one Show runs, and a sensor type matching
                    // neither shows nothing.
                    if (fURTBB_formInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip1);
                    }
                    if (fURTBB_formInvoke.SensorType == "Urt Singola" || fURTBB_formInvoke.SensorType == "Urt Doppia")
                    {
                        toolTipX.Show("Min Value: -40 ÷ Max Value: 125", lToolTip1);
                    }
                    break;
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
                    toolTipX.Show("Min Value: -75 ÷ Max Value: 125", lToolTip1);
                    break;
            }
            // The label is repainted before and after the tooltip changes.
            lToolTip1.Update();
            lToolTip1.Refresh();
        }

        /// <summary>
        /// Same text as lToolTip1_MouseHover, shown on the "?" beside the hysteresis box. It also
        /// follows output 1's type, since both boxes of an output get one range.
        /// </summary>
        private void lToolTip2_MouseHover(object sender, EventArgs e)
        {
            toolTipX.RemoveAll();
            lToolTip2.Update();
            lToolTip2.Refresh();

            switch (cbTypeOutput1.Text)
            {
                case "DISABLED":
                    toolTipX.Show("Type disabilitato: Valore di Default 0", lToolTip2);
                    break;
                case "UR_HIGH":
                case "UR_LOW":
                    toolTipX.Show("Min Value: 0 ÷ Max Value: 100", lToolTip2);
                    break;
                case "TEMP_HIGH":
                case "TEMP_LOW":
                    if (fURTBB_formInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip2);
                    }
                    if (fURTBB_formInvoke.SensorType == "Urt Singola" || fURTBB_formInvoke.SensorType == "Urt Doppia")
                    {
                        toolTipX.Show("Min Value: -40 ÷ Max Value: 125", lToolTip2);
                    }
                    break;
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
                    toolTipX.Show("Min Value: -75 ÷ Max Value: 125", lToolTip2);
                    break;
            }
            lToolTip2.Update();
            lToolTip2.Refresh();
        }

        /// <summary>
        /// Tooltip for the threshold box of output 2, chosen by output 2's type and the host's
        /// sensor type with the same ranges.
        /// </summary>
        private void lToolTip3_MouseHover(object sender, EventArgs e)
        {
            toolTipX.RemoveAll();
            lToolTip3.Update();
            lToolTip3.Refresh();

            switch (cbTypeOutput2.Text)
            {
                case "DISABLED":
                    toolTipX.Show("Type disabilitato: Valore di Default 0", lToolTip3);
                    break;
                case "UR_HIGH":
                case "UR_LOW":
                    toolTipX.Show("Min Value: 0 ÷ Max Value: 100", lToolTip3);
                    break;
                case "TEMP_HIGH":
                case "TEMP_LOW":
                    if (fURTBB_formInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip3);
                    }
                    if (fURTBB_formInvoke.SensorType == "Urt Singola" || fURTBB_formInvoke.SensorType == "Urt Doppia")
                    {
                        toolTipX.Show("Min Value: -40 ÷ Max Value: 125", lToolTip3);
                    }
                    break;
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
                    toolTipX.Show("Min Value: -75 ÷ Max Value: 125", lToolTip3);
                    break;
            }
            lToolTip3.Update();
            lToolTip3.Refresh();
        }

        /// <summary>
        /// Tooltip for the hysteresis box of output 2, with the same text as lToolTip3_MouseHover.
        /// </summary>
        private void lToolTip4_MouseHover(object sender, EventArgs e)
        {
            toolTipX.RemoveAll();
            lToolTip4.Update();
            lToolTip4.Refresh();

            switch (cbTypeOutput2.Text)
            {
                case "DISABLED":
                    toolTipX.Show("Type disabilitato: Valore di Default 0", lToolTip4);
                    break;
                case "UR_HIGH":
                case "UR_LOW":
                    toolTipX.Show("Min Value: 0 ÷ Max Value: 100", lToolTip4);
                    break;
                case "TEMP_HIGH":
                case "TEMP_LOW":
                    if (fURTBB_formInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip4);
                    }
                    if (fURTBB_formInvoke.SensorType == "Urt Singola" || fURTBB_formInvoke.SensorType == "Urt Doppia")
                    {
                        toolTipX.Show("Min Value: -40 ÷ Max Value: 125", lToolTip4);
                    }
                    break;
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
                    toolTipX.Show("Min Value: -75 ÷ Max Value: 125", lToolTip4);
                    break;
            }
            lToolTip4.Update();
            lToolTip4.Refresh();
        }

        /// <summary>
        /// Filters keys typed into output 1's threshold box. ',' is refused on an empty text or a
        /// lone "-"; ',' or '.' passes when the text holds neither yet, typed as the current
        /// culture's decimal separator, the one the box parses with. '-' passes whenever the text
        /// has no '-', at any position. Other keys pass only if IsNumeric accepts them or they are
        /// backspace (8).
        /// </summary>
        private void nuUpDownThreshold_Output1_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == ',' && nuUpDownThreshold_Output1.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }
            if (e.KeyChar == ',' && nuUpDownThreshold_Output1.Text == "-")
            {
                e.Handled = true;
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownThreshold_Output1.Text.IndexOf('-') < 0 && nuUpDownThreshold_Output1.Text.Length == 0 && nuUpDownThreshold_Output1.Text.IndexOf(',') >= 0)
            {
                return;
            }
            else if ((e.KeyChar == ',' || e.KeyChar == '.') && nuUpDownThreshold_Output1.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                // For example, on a culture whose separator is ',', a typed '.' is passed on as
                // ','. A second separator of either kind fails this test and falls through to the
                // IsNumeric test below.
                e.KeyChar = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownThreshold_Output1.Text.IndexOf('-') < 0)
            {
                // Where the minus goes is not checked: with the caret at the end, "12" followed by
                // '-' becomes "12-".
                return;
            }
            else if (!fURTBB_formInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
            {
                // Marking the key handled keeps the character out of the edit.
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same key filter as the threshold box of output 1, applied to the hysteresis box of
        /// output 1.
        /// </summary>
        private void nuUpDownHysteresis_Output1_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == ',' && nuUpDownHysteresis_Output1.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }
            if (e.KeyChar == ',' && nuUpDownHysteresis_Output1.Text == "-")
            {
                e.Handled = true;
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownHysteresis_Output1.Text.IndexOf('-') < 0 && nuUpDownHysteresis_Output1.Text.Length == 0 && nuUpDownHysteresis_Output1.Text.IndexOf(',') >= 0)
            {
                return;
            }
            else if ((e.KeyChar == ',' || e.KeyChar == '.') && nuUpDownHysteresis_Output1.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                e.KeyChar = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownHysteresis_Output1.Text.IndexOf('-') < 0)
            {
                return;
            }
            else if (!fURTBB_formInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same key filter, applied to the threshold box of output 2.
        /// </summary>
        private void nuUpDownThreshold_Output2_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == ',' && nuUpDownThreshold_Output2.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && nuUpDownThreshold_Output2.Text == "-")
            {
                e.Handled = true;
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownThreshold_Output2.Text.IndexOf('-') < 0 && nuUpDownThreshold_Output2.Text.Length == 0 && nuUpDownThreshold_Output2.Text.IndexOf(',') >= 0)
            {
                return;
            }
            else if ((e.KeyChar == ',' || e.KeyChar == '.') && nuUpDownThreshold_Output2.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                e.KeyChar = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownThreshold_Output2.Text.IndexOf('-') < 0)
            {
                return;
            }
            else if (!fURTBB_formInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same key filter, applied to the hysteresis box of output 2.
        /// </summary>
        private void nuUpDownHysteresis_Output2_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == ',' && nuUpDownHysteresis_Output2.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && nuUpDownHysteresis_Output2.Text == "-")
            {
                e.Handled = true;
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownHysteresis_Output2.Text.IndexOf('-') < 0 && nuUpDownHysteresis_Output2.Text.Length == 0 && nuUpDownHysteresis_Output2.Text.IndexOf(',') >= 0)
            {
                return;
            }
            else if ((e.KeyChar == ',' || e.KeyChar == '.') && nuUpDownHysteresis_Output2.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                e.KeyChar = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
                return;
            }
            else if (e.KeyChar == '-' && nuUpDownHysteresis_Output2.Text.IndexOf('-') < 0)
            {
                return;
            }
            else if (!fURTBB_formInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Sets both boxes of output 1 for the chosen type. Every type except DISABLED enables
        /// them, hides the overlays and gives threshold and hysteresis one shared range. Narrowing
        /// Minimum or Maximum pulls the current Value inside the new range; for example, 150
        /// becomes 100 when a UR type sets 0..100.
        /// </summary>
        private void cbTypeOutput1_SelectedValueChanged(object sender, EventArgs e)
        {
            switch (cbTypeOutput1.Text)
            {
                case "DISABLED":
                    // DISABLED leaves the ranges and values as they were; the set button still
                    // reads and sends those values.
                    nuUpDownThreshold_Output1.Enabled = false;
                    nuUpDownHysteresis_Output1.Enabled = false;
                    // Showing the overlays and bringing them to the front puts the "-" over each
                    // disabled box.
                    lbMenoIn_nuUpDownThreshold_Output1.Visible = true;
                    lbMenoIn_nuUpDownThreshold_Output1.BringToFront();
                    lbMenoIn_nuUpDownHysteresis_Output1.Visible = true;
                    lbMenoIn_nuUpDownHysteresis_Output1.BringToFront();
                    break;
                case "UR_HIGH":
                case "UR_LOW":
                    nuUpDownThreshold_Output1.Enabled = true;
                    // UR types get 0..100 for both boxes.
                    nuUpDownThreshold_Output1.Minimum = 0;
                    nuUpDownThreshold_Output1.Maximum = 100;
                    nuUpDownHysteresis_Output1.Enabled = true;
                    nuUpDownHysteresis_Output1.Minimum = 0;
                    nuUpDownHysteresis_Output1.Maximum = 100;
                    lbMenoIn_nuUpDownThreshold_Output1.Visible = false;
                    // Hiding the overlay and sending it back puts the edit control on top again.
                    lbMenoIn_nuUpDownThreshold_Output1.SendToBack();
                    lbMenoIn_nuUpDownHysteresis_Output1.Visible = false;
                    lbMenoIn_nuUpDownHysteresis_Output1.SendToBack();
                    break;
                case "TEMP_HIGH":
                case "TEMP_LOW":
                    // PT100 gets -200..800 and the Urt types get -40..125. Any other sensor type
                    // runs neither block, so the boxes keep their earlier enabled state and range
                    // while the overlays are still hidden.
                    if (fURTBB_formInvoke.SensorType == "PT100")
                    {
                        nuUpDownThreshold_Output1.Enabled = true;
                        nuUpDownThreshold_Output1.Minimum = -200;
                        nuUpDownThreshold_Output1.Maximum = 800;
                        nuUpDownHysteresis_Output1.Enabled = true;
                        nuUpDownHysteresis_Output1.Minimum = -200;
                        nuUpDownHysteresis_Output1.Maximum = 800;
                    }
                    if (fURTBB_formInvoke.SensorType == "Urt Singola" || fURTBB_formInvoke.SensorType == "Urt Doppia")
                    {
                        nuUpDownThreshold_Output1.Enabled = true;
                        nuUpDownThreshold_Output1.Maximum = 125;
                        nuUpDownThreshold_Output1.Minimum = -40;
                        nuUpDownHysteresis_Output1.Enabled = true;
                        nuUpDownHysteresis_Output1.Minimum = -40;
                        nuUpDownHysteresis_Output1.Maximum = 125;
                    }
                    lbMenoIn_nuUpDownThreshold_Output1.Visible = false;
                    lbMenoIn_nuUpDownThreshold_Output1.SendToBack();
                    lbMenoIn_nuUpDownHysteresis_Output1.Visible = false;
                    lbMenoIn_nuUpDownHysteresis_Output1.SendToBack();
                    break;
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
                    // DEWPOINT types get -75..125, the same range the tooltip shows for them.
                    nuUpDownThreshold_Output1.Enabled = true;
                    nuUpDownThreshold_Output1.Minimum = -75;
                    nuUpDownThreshold_Output1.Maximum = 125;
                    nuUpDownHysteresis_Output1.Enabled = true;
                    nuUpDownHysteresis_Output1.Minimum = -75;
                    nuUpDownHysteresis_Output1.Maximum = 125;
                    lbMenoIn_nuUpDownThreshold_Output1.Visible = false;
                    lbMenoIn_nuUpDownThreshold_Output1.SendToBack();
                    lbMenoIn_nuUpDownHysteresis_Output1.Visible = false;
                    lbMenoIn_nuUpDownHysteresis_Output1.SendToBack();
                    break;
            }
        }

        /// <summary>
        /// Mirror of cbTypeOutput1_SelectedValueChanged for output 2's boxes and overlays, with the
        /// same ranges per type and sensor type.
        /// </summary>
        private void cbTypeOutput2_SelectedValueChanged(object sender, EventArgs e)
        {
            switch (cbTypeOutput2.Text)
            {
                case "DISABLED":
                    // As for output 1, DISABLED only turns the boxes off and covers them; their
                    // ranges and values stay.
                    nuUpDownThreshold_Output2.Enabled = false;
                    nuUpDownHysteresis_Output2.Enabled = false;
                    lbMenoIn_nuUpDownThreshold_Output2.Visible = true;
                    lbMenoIn_nuUpDownThreshold_Output2.BringToFront();
                    lbMenoIn_nuUpDownHysteresis_Output2.Visible = true;
                    lbMenoIn_nuUpDownHysteresis_Output2.BringToFront();
                    break;
                case "UR_HIGH":
                case "UR_LOW":
                    nuUpDownThreshold_Output2.Enabled = true;
                    nuUpDownThreshold_Output2.Minimum = 0;
                    nuUpDownThreshold_Output2.Maximum = 100;
                    nuUpDownHysteresis_Output2.Enabled = true;
                    nuUpDownHysteresis_Output2.Minimum = 0;
                    nuUpDownHysteresis_Output2.Maximum = 100;
                    lbMenoIn_nuUpDownThreshold_Output2.Visible = false;
                    lbMenoIn_nuUpDownThreshold_Output2.SendToBack();
                    lbMenoIn_nuUpDownHysteresis_Output2.Visible = false;
                    lbMenoIn_nuUpDownHysteresis_Output2.SendToBack();
                    break;
                case "TEMP_HIGH":
                case "TEMP_LOW":
                    // Here Minimum is set before Maximum for both sensor types, unlike output 1's
                    // Urt block. Within each block the range is the same for threshold and
                    // hysteresis.
                    if (fURTBB_formInvoke.SensorType == "PT100")
                    {
                        nuUpDownThreshold_Output2.Enabled = true;
                        nuUpDownThreshold_Output2.Minimum = -200;
                        nuUpDownThreshold_Output2.Maximum = 800;
                        nuUpDownHysteresis_Output2.Enabled = true;
                        nuUpDownHysteresis_Output2.Minimum = -200;
                        nuUpDownHysteresis_Output2.Maximum = 800;
                    }
                    if (fURTBB_formInvoke.SensorType == "Urt Singola" || fURTBB_formInvoke.SensorType == "Urt Doppia")
                    {
                        nuUpDownThreshold_Output2.Enabled = true;
                        nuUpDownThreshold_Output2.Minimum = -40;
                        nuUpDownThreshold_Output2.Maximum = 125;
                        nuUpDownHysteresis_Output2.Enabled = true;
                        nuUpDownHysteresis_Output2.Minimum = -40;
                        nuUpDownHysteresis_Output2.Maximum = 125;
                    }
                    lbMenoIn_nuUpDownThreshold_Output2.Visible = false;
                    lbMenoIn_nuUpDownThreshold_Output2.SendToBack();
                    lbMenoIn_nuUpDownHysteresis_Output2.Visible = false;
                    lbMenoIn_nuUpDownHysteresis_Output2.SendToBack();
                    break;
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
                    nuUpDownThreshold_Output2.Enabled = true;
                    nuUpDownThreshold_Output2.Minimum = -75;
                    nuUpDownThreshold_Output2.Maximum = 125;
                    nuUpDownHysteresis_Output2.Enabled = true;
                    nuUpDownHysteresis_Output2.Minimum = -75;
                    nuUpDownHysteresis_Output2.Maximum = 125;
                    lbMenoIn_nuUpDownThreshold_Output2.Visible = false;
                    lbMenoIn_nuUpDownThreshold_Output2.SendToBack();
                    lbMenoIn_nuUpDownHysteresis_Output2.Visible = false;
                    lbMenoIn_nuUpDownHysteresis_Output2.SendToBack();
                    break;
            }
        }
        #endregion
    }
}
