/*
 * Lets the user configure two switching outputs, each with a type, a threshold and a hysteresis,
 * and sends each output's setup through the owning fLoRaWAN form. LoadAfterReading must run first:
 * it stores the form, fills both Type lists according to the form's SensorType, lays a "-" label
 * over each of the four numeric boxes, records their starting values, and attaches range checks to
 * their inner text boxes. Changing a Type then sets the numeric ranges and shows or hides the
 * overlays. The text, key and tooltip handlers keep typed values inside those ranges, and the Set
 * buttons scale values by ten before writing.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucSetupOutput_LoRa : UserControl
    {
        /// <summary>
        /// Owning form, assigned only by LoadAfterReading; the Set buttons, tooltips, Type handlers
        /// and key filters all read SensorType, stored values or helpers from it.
        /// </summary>
        fLoRaWAN thisformInvoke;

        /// <summary>
        /// Overlay labels showing "-" on top of each numeric box. They are created in
        /// LoadAfterReading and shown or hidden by the Type handlers, so they are null until
        /// LoadAfterReading has run.
        /// </summary>
        public Label lbMenoIn_nuUpDownThreshold_Output1;
        public Label lbMenoIn_nuUpDownHysteresis_Output1;

        public Label lbMenoIn_nuUpDownThreshold_Output2;
        public Label lbMenoIn_nuUpDownHysteresis_Output2;

        /// <summary>
        /// Last accepted value of each numeric box. An out-of-range entry is rolled back to it, and
        /// the Validated handlers move it forward when an entry is accepted.
        /// </summary>
        public decimal valorePrec_nuUpDownThreshold_Output1, valorePrec_nuUpDownHysteresis_Output1;

        public decimal valorePrec_nuUpDownThreshold_Output2, valorePrec_nuUpDownHysteresis_Output2;

        /// <summary>
        /// InitializeComponent builds the designer controls, toolTipX among them, so it has to run
        /// before toolTipX is configured. AutomaticDelay sets the tooltip's initial, reshow and
        /// auto-pop delays together, so 0 sets all of them to zero.
        /// </summary>
        public ucSetupOutput_LoRa()
        {
            InitializeComponent();

            // Set up the delays for the ToolTip.
            toolTipX.AutomaticDelay = 0;
        }

        /// <summary>
        /// Prepares the control once the device values are available and may be called more than
        /// once. Call it before the user changes a Type: the SelectedValueChanged handlers read the
        /// overlay labels and thisformInvoke, which are only set here.
        /// </summary>
        public void LoadAfterReading(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;

            // Both lists are emptied first so that a repeated call does not add the entries a
            // second time.
            cbTypeOutput1.Items.Clear();
            cbTypeOutput2.Items.Clear();

            // "Urt Singola" and "Urt Doppia" get the full list of seven types. "PT100" gets only
            // DISABLED and the two TEMP entries. For any other SensorType both lists stay empty
            // and DropDownStyle keeps its designer value.
            if (formInvoke.SensorType == "Urt Singola" || formInvoke.SensorType == "Urt Doppia")
            {
                // DropDownList limits Text to a listed entry, so Text can only be empty or one of
                // these seven strings. The Type and tooltip switches depend on that.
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

            // Any overlay from an earlier call is disposed before a new one is made, so a numeric
            // box never holds two "-" labels.
            if (lbMenoIn_nuUpDownThreshold_Output1 != null) lbMenoIn_nuUpDownThreshold_Output1.Dispose();
            lbMenoIn_nuUpDownThreshold_Output1 = new Label();
            lbMenoIn_nuUpDownThreshold_Output1.Text = "-";
            lbMenoIn_nuUpDownThreshold_Output1.AutoSize = false;
            lbMenoIn_nuUpDownThreshold_Output1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownThreshold_Output1.BackColor = System.Drawing.SystemColors.Window;
            lbMenoIn_nuUpDownThreshold_Output1.ForeColor = System.Drawing.Color.Black;
            lbMenoIn_nuUpDownThreshold_Output1.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Bold);

            // The label is 20 pixels narrower and 3 pixels shorter than the numeric box. Starting
            // at (2,2), it covers the text area and leaves the right-hand up/down buttons
            // uncovered.
            lbMenoIn_nuUpDownThreshold_Output1.Size = new System.Drawing.Size(nuUpDownThreshold_Output1.Width - 20, nuUpDownThreshold_Output1.Height - 3);

            //Posizioniamo la Label all'interno del NumericUpDown a partire dal secondo pixel 
            //in modo da riservare spazio per il cursore di editing(?).
            lbMenoIn_nuUpDownThreshold_Output1.Location = new System.Drawing.Point(2, 2);

            // Anchoring on all four sides makes the overlay resize along with the numeric box.
            lbMenoIn_nuUpDownThreshold_Output1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            // Aggiunge la Label alla lista dei Controls del NumericUpDown
            nuUpDownThreshold_Output1.Controls.Add(lbMenoIn_nuUpDownThreshold_Output1);

            // The overlay starts out visible, so the box shows "-" whatever its Value until a Type
            // other than DISABLED hides it.
            lbMenoIn_nuUpDownThreshold_Output1.Visible = true;

            //Porta la label davanti al NumericUpDown
            lbMenoIn_nuUpDownThreshold_Output1.BringToFront();



            // Same overlay construction for the Output 1 hysteresis box.
            if (lbMenoIn_nuUpDownHysteresis_Output1 != null) lbMenoIn_nuUpDownHysteresis_Output1.Dispose();
            lbMenoIn_nuUpDownHysteresis_Output1 = new Label();
            lbMenoIn_nuUpDownHysteresis_Output1.Text = "-";
            lbMenoIn_nuUpDownHysteresis_Output1.AutoSize = false;
            lbMenoIn_nuUpDownHysteresis_Output1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownHysteresis_Output1.BackColor = System.Drawing.SystemColors.Window;
            lbMenoIn_nuUpDownHysteresis_Output1.ForeColor = System.Drawing.Color.Black;
            lbMenoIn_nuUpDownHysteresis_Output1.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Bold);

            lbMenoIn_nuUpDownHysteresis_Output1.Size = new System.Drawing.Size(nuUpDownHysteresis_Output1.Width - 20, nuUpDownHysteresis_Output1.Height - 3);

            //Posizioniamo la Label all'interno del NumericUpDown a partire dal secondo pixel 
            //in modo da riservare spazio per il cursore di editing(?).
            lbMenoIn_nuUpDownHysteresis_Output1.Location = new System.Drawing.Point(2, 2);

            lbMenoIn_nuUpDownHysteresis_Output1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            // Aggiunge la Label alla lista dei Controls del NumericUpDown
            nuUpDownHysteresis_Output1.Controls.Add(lbMenoIn_nuUpDownHysteresis_Output1);

            lbMenoIn_nuUpDownHysteresis_Output1.Visible = true;

            //Porta la label davanti al NumericUpDown
            lbMenoIn_nuUpDownHysteresis_Output1.BringToFront();


            // Same overlay construction for the Output 2 threshold box.
            if (lbMenoIn_nuUpDownThreshold_Output2 != null) lbMenoIn_nuUpDownThreshold_Output2.Dispose();
            lbMenoIn_nuUpDownThreshold_Output2 = new Label();
            lbMenoIn_nuUpDownThreshold_Output2.Text = "-";
            lbMenoIn_nuUpDownThreshold_Output2.AutoSize = false;
            lbMenoIn_nuUpDownThreshold_Output2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownThreshold_Output2.BackColor = System.Drawing.SystemColors.Window;
            lbMenoIn_nuUpDownThreshold_Output2.ForeColor = System.Drawing.Color.Black;
            lbMenoIn_nuUpDownThreshold_Output2.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Bold);

            lbMenoIn_nuUpDownThreshold_Output2.Size = new System.Drawing.Size(nuUpDownThreshold_Output2.Width - 20, nuUpDownThreshold_Output2.Height - 3);

            //Posizioniamo la Label all'interno del NumericUpDown a partire dal secondo pixel 
            //in modo da riservare spazio per il cursore di editing(?).
            lbMenoIn_nuUpDownThreshold_Output2.Location = new System.Drawing.Point(2, 2);

            lbMenoIn_nuUpDownThreshold_Output2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            // Aggiunge la Label alla lista dei Controls del NumericUpDown
            nuUpDownThreshold_Output2.Controls.Add(lbMenoIn_nuUpDownThreshold_Output2);

            lbMenoIn_nuUpDownThreshold_Output2.Visible = true;

            //Porta la label davanti al NumericUpDown
            lbMenoIn_nuUpDownThreshold_Output2.BringToFront();



            // Same overlay construction for the Output 2 hysteresis box.
            if (lbMenoIn_nuUpDownHysteresis_Output2 != null) lbMenoIn_nuUpDownHysteresis_Output2.Dispose();
            lbMenoIn_nuUpDownHysteresis_Output2 = new Label();
            lbMenoIn_nuUpDownHysteresis_Output2.Text = "-";
            lbMenoIn_nuUpDownHysteresis_Output2.AutoSize = false;
            lbMenoIn_nuUpDownHysteresis_Output2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            lbMenoIn_nuUpDownHysteresis_Output2.BackColor = System.Drawing.SystemColors.Window;
            lbMenoIn_nuUpDownHysteresis_Output2.ForeColor = System.Drawing.Color.Black;
            lbMenoIn_nuUpDownHysteresis_Output2.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Bold);

            lbMenoIn_nuUpDownHysteresis_Output2.Size = new System.Drawing.Size(nuUpDownThreshold_Output2.Width - 20, nuUpDownThreshold_Output2.Height - 3);

            //Posizioniamo la Label all'interno del NumericUpDown a partire dal secondo pixel 
            //in modo da riservare spazio per il cursore di editing(?).
            lbMenoIn_nuUpDownHysteresis_Output2.Location = new System.Drawing.Point(2, 2);

            lbMenoIn_nuUpDownHysteresis_Output2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            // Aggiunge la Label alla lista dei Controls del NumericUpDown
            nuUpDownHysteresis_Output2.Controls.Add(lbMenoIn_nuUpDownHysteresis_Output2);

            lbMenoIn_nuUpDownHysteresis_Output2.Visible = true;

            //Porta la label davanti al NumericUpDown
            lbMenoIn_nuUpDownHysteresis_Output2.BringToFront();

            // Current box values are the first rollback values. Until a Validated handler accepts
            // an entry, an out-of-range entry returns the box to these.
            valorePrec_nuUpDownThreshold_Output1 = nuUpDownThreshold_Output1.Value;
            valorePrec_nuUpDownHysteresis_Output1 = nuUpDownHysteresis_Output1.Value;
            valorePrec_nuUpDownThreshold_Output2 = nuUpDownThreshold_Output2.Value;
            valorePrec_nuUpDownHysteresis_Output2 = nuUpDownHysteresis_Output2.Value;

            // The NumericUpDown's edit box is a TextBox inside its Controls collection. The
            // overlay label is also in that collection but is not a TextBox, so the type test
            // skips it.
            try
            {
                foreach (Control c in nuUpDownThreshold_Output1.Controls)
                {
                    if (c is TextBox)
                    {
                        TextBox tmpTxt = c as TextBox;

                        // TextChanged checks every keystroke; Validated checks the final entry and
                        // also moves the rollback value forward.
                        tmpTxt.TextChanged += new EventHandler(TextBox_nuUpDownThreshold_Output1_TextChanged);
                        tmpTxt.Validated += new EventHandler(TextBox_nuUpDownThreshold_Output1_Validated);
                    }
                }
            }
            catch
            {
            }

            // Same hookup for the Output 1 hysteresis box.
            try
            {
                foreach (Control c in nuUpDownHysteresis_Output1.Controls)
                {
                    if (c is TextBox)
                    {
                        TextBox tmpTxt = c as TextBox;

                        tmpTxt.TextChanged += new EventHandler(TextBox_nuUpDownHysteresis_Output1_TextChanged);
                        tmpTxt.Validated += new EventHandler(TextBox_nuUpDownHysteresis_Output1_Validated);
                    }
                }
            }
            catch
            {
            }

            // Same hookup for the Output 2 threshold box.
            try
            {
                foreach (Control c in nuUpDownThreshold_Output2.Controls)
                {
                    if (c is TextBox)
                    {
                        TextBox tmpTxt = c as TextBox;

                        tmpTxt.TextChanged += new EventHandler(TextBox_nuUpDownThreshold_Output2_TextChanged);
                        tmpTxt.Validated += new EventHandler(TextBox_nuUpDownThreshold_Output2_Validated);
                    }
                }
            }
            catch
            {
            }

            // Same hookup for the Output 2 hysteresis box.
            try
            {
                foreach (Control c in nuUpDownHysteresis_Output2.Controls)
                {
                    if (c is TextBox)
                    {
                        TextBox tmpTxt = c as TextBox;

                        tmpTxt.TextChanged += new EventHandler(TextBox_nuUpDownHysteresis_Output2_TextChanged);
                        tmpTxt.Validated += new EventHandler(TextBox_nuUpDownHysteresis_Output2_Validated);
                    }
                }
            }
            catch
            {
            }
        }


        //NumericUpDown --- Threshold_Output1 & Hysteresis_Output1 ---//
        #region NumericUpDown --- Gestione di Threshold_Output1 e Hysteresis_Output1

        //Evento Validated di TextBox_nuUpDownThreshold_Output1
        private void TextBox_nuUpDownThreshold_Output1_Validated(object sender, EventArgs e)
        {
            // Runs after the edit box loses focus and validation succeeds. It parses the text with
            // decimal.TryParse, compares the number with the box's current Minimum and Maximum,
            // and either rolls back or accepts.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                // Minimum and Maximum at this point are whatever the last Type change set;
                // otherwise they are the designer default of -200 to 200.
                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    // Both bounds are inclusive. For example, with TEMP_HIGH on an "Urt Singola"
                    // sensor the range is -40 to 125: 125 is accepted, 125.1 is rejected.
                    if (tmpValue < nuUpDownThreshold_Output1.Minimum || tmpValue > nuUpDownThreshold_Output1.Maximum)
                    {
                        MessageBox.Show(String.Format("Valore inserito fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                        // Setting Value restores the last accepted number. The rollback value
                        // itself is left unchanged, so later rejections return to the same number.
                        nuUpDownThreshold_Output1.Value = valorePrec_nuUpDownThreshold_Output1;

                        return;
                    }
                }

                // Reached only when the entry is not rejected; the accepted entry becomes the
                // value later rollbacks return to.
                valorePrec_nuUpDownThreshold_Output1 = tmpValue;
            }
            catch
            {
            }
        }


        //Evento TextChanged di TextBox_nuUpDownThreshold_Output1
        private void TextBox_nuUpDownThreshold_Output1_TextChanged(object sender, EventArgs e)
        {
            // Same range test as the Validated handler, run on each text change, so a value goes
            // out of range as soon as the keystroke that makes it does. With a range of 0 to 100,
            // typing "1", "10", "105" triggers the warning at "105" and puts back the last
            // accepted value. This handler never moves the rollback value forward.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    if (tmpValue < nuUpDownThreshold_Output1.Minimum || tmpValue > nuUpDownThreshold_Output1.Maximum)
                    {
                        // The rollback below changes the text again, which raises this handler a
                        // second time; that second pass sees an in-range value and shows nothing.
                        MessageBox.Show(String.Format("Valore fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownThreshold_Output1.Value = valorePrec_nuUpDownThreshold_Output1;

                        return;
                    }
                }
            }
            catch
            {
            }
        }



        //Evento Validated di TextBox_nuUpDownHysteresis_Output1
        private void TextBox_nuUpDownHysteresis_Output1_Validated(object sender, EventArgs e)
        {
            // Output 1 hysteresis counterpart of the threshold Validated handler, using
            // nuUpDownHysteresis_Output1's own bounds and rollback value.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    if (tmpValue < nuUpDownHysteresis_Output1.Minimum || tmpValue > nuUpDownHysteresis_Output1.Maximum)
                    {
                        MessageBox.Show(String.Format("Valore inserito fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                        nuUpDownHysteresis_Output1.Value = valorePrec_nuUpDownHysteresis_Output1;

                        return;
                    }
                }

                valorePrec_nuUpDownHysteresis_Output1 = tmpValue;
            }
            catch
            {
            }
        }

        //Evento TextChanged di TextBox_nuUpDownHysteresis_Output1
        private void TextBox_nuUpDownHysteresis_Output1_TextChanged(object sender, EventArgs e)
        {
            // Output 1 hysteresis counterpart of the threshold TextChanged handler; it rolls back
            // but does not update valorePrec_nuUpDownHysteresis_Output1.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    if (tmpValue < nuUpDownHysteresis_Output1.Minimum || tmpValue > nuUpDownHysteresis_Output1.Maximum)
                    {
                        MessageBox.Show(String.Format("Valore fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                        nuUpDownHysteresis_Output1.Value = valorePrec_nuUpDownHysteresis_Output1;

                        return;
                    }
                }
            }
            catch
            {
            }
        }

        #endregion NumericUpDown --- Gestione di Threshold_Output1 e Hysteresis_Output1



        //NumericUpDown --- Threshold_Output2 & Hysteresis_Output2 ---//
        #region NumericUpDown --- Gestione di Threshold_Output2 e Hysteresis_Output2

        //Evento Validated di TextBox_nuUpDownThreshold_Output2
        private void TextBox_nuUpDownThreshold_Output2_Validated(object sender, EventArgs e)
        {
            // Output 2 threshold counterpart of the Validated check, using
            // nuUpDownThreshold_Output2's bounds and rollback value.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    if (tmpValue < nuUpDownThreshold_Output2.Minimum || tmpValue > nuUpDownThreshold_Output2.Maximum)
                    {
                        MessageBox.Show(String.Format("Valore inserito fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                        nuUpDownThreshold_Output2.Value = valorePrec_nuUpDownThreshold_Output2;

                        return;
                    }
                }

                valorePrec_nuUpDownThreshold_Output2 = tmpValue;
            }
            catch
            {
            }
        }

        //Evento TextChanged di TextBox_nuUpDownThreshold_Output2
        private void TextBox_nuUpDownThreshold_Output2_TextChanged(object sender, EventArgs e)
        {
            // Output 2 threshold counterpart of the TextChanged check.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    if (tmpValue < nuUpDownThreshold_Output2.Minimum || tmpValue > nuUpDownThreshold_Output2.Maximum)
                    {
                        MessageBox.Show(String.Format("Valore fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        nuUpDownThreshold_Output2.Value = valorePrec_nuUpDownThreshold_Output2;

                        return;
                    }
                }
            }
            catch
            {
            }
        }




        //Evento Validated di TextBox_nuUpDownHysteresis_Output2
        private void TextBox_nuUpDownHysteresis_Output2_Validated(object sender, EventArgs e)
        {
            // Output 2 hysteresis counterpart of the Validated check.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    if (tmpValue < nuUpDownHysteresis_Output2.Minimum || tmpValue > nuUpDownHysteresis_Output2.Maximum)
                    {
                        MessageBox.Show(String.Format("Valore inserito fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                        nuUpDownHysteresis_Output2.Value = valorePrec_nuUpDownHysteresis_Output2;

                        return;
                    }
                }

                valorePrec_nuUpDownHysteresis_Output2 = tmpValue;
            }
            catch
            {
            }
        }

        //Evento TextChanged di TextBox_nuUpDownHysteresis_Output2
        private void TextBox_nuUpDownHysteresis_Output2_TextChanged(object sender, EventArgs e)
        {
            // Output 2 hysteresis counterpart of the TextChanged check.
            try
            {
                decimal tmpValue = 0;

                bool isNumber = false;

                isNumber = decimal.TryParse((sender as TextBox).Text, out tmpValue);

                if (isNumber)
                {
                    if (tmpValue < nuUpDownHysteresis_Output2.Minimum || tmpValue > nuUpDownHysteresis_Output2.Maximum)
                    {
                        MessageBox.Show(String.Format("Valore fuori range: {0}", tmpValue), "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                        nuUpDownHysteresis_Output2.Value = valorePrec_nuUpDownHysteresis_Output2;

                        return;
                    }
                }
            }
            catch
            {
            }
        }

        #endregion NumericUpDown --- Gestione di Threshold_Output2 e Hysteresis_Output2




        //---------------//
        //  Button Set1  //
        //  Button Set2  //
        //---------------//

        #region Pulsante di invio delle configurazioni di Setup

        private void bSetOutput1_Click(object sender, EventArgs e)
        {
            // Compares the form's stored type, threshold and hysteresis for output 1 with the
            // control values. When all three match, it calls the form's ValoriNonCambiati(false)
            // and sends nothing.
            if (thisformInvoke.DO1_TYPE_Value == cbTypeOutput1.Text &&
                thisformInvoke.DO1_THRESHOLD_Value == nuUpDownThreshold_Output1.Value &&
                thisformInvoke.DO1_HYSTERESIS_Value == nuUpDownHysteresis_Output1.Value)
            {
                thisformInvoke.ValoriNonCambiati(false);
                return;
            }

            // An empty Type is the case where the list was left empty or nothing was selected;
            // nothing is written.
            if (cbTypeOutput1.Text == string.Empty)
            {
                MessageBox.Show("Il Campo Type (Output1) non può essere non valorizzato.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Before the write, the timeout flag is cleared and ActionNow is set to Setup1Writing,
            // so the form's state names the operation in progress.
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.ActionNow = fLoRaWAN.Action.Setup1Writing;

            // The form's stored values are overwritten before WriteOutput1_2 is called, whether or
            // not the write later succeeds.
            thisformInvoke.DO1_TYPE_Value = cbTypeOutput1.Text;
            // Values are stored in tenths as integers. For example, threshold 23.5 becomes 235,
            // hysteresis 1.5 becomes 15 and -40.0 becomes -400. Convert.ToInt32 rounds any extra
            // fraction to the nearest integer, with ties going to the even integer.
            thisformInvoke.DO1_THRESHOLD_Value = Convert.ToInt32(nuUpDownThreshold_Output1.Value * 10);
            thisformInvoke.DO1_HYSTERESIS_Value = Convert.ToInt32(nuUpDownHysteresis_Output1.Value * 10);

            // The string passed selects which output setup the form writes; output 2 uses the
            // matching "OUTPUT2" name.
            thisformInvoke.WriteOutput1_2("VARS_FD_SETUP_OUTPUT1_WRITE");
        }

        private void bSetOutput2_Click(object sender, EventArgs e)
        {
            // Same sequence for output 2: check for changes, reject an empty Type, set ActionNow
            // to Setup2Writing, store the values in tenths, then write.
            if (thisformInvoke.DO2_TYPE_Value == cbTypeOutput2.Text &&
                thisformInvoke.DO2_THRESHOLD_Value == nuUpDownThreshold_Output2.Value &&
                thisformInvoke.DO2_HYSTERESIS_Value == nuUpDownHysteresis_Output2.Value)
            {
                thisformInvoke.ValoriNonCambiati(false);
                return;
            }

            if (cbTypeOutput2.Text == string.Empty)
            {
                MessageBox.Show("Il Campo Type (Output2) non può essere non valorizzato.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.ActionNow = fLoRaWAN.Action.Setup2Writing;

            thisformInvoke.DO2_TYPE_Value = cbTypeOutput2.Text;
            thisformInvoke.DO2_THRESHOLD_Value = Convert.ToInt32(nuUpDownThreshold_Output2.Value * 10);
            thisformInvoke.DO2_HYSTERESIS_Value = Convert.ToInt32(nuUpDownHysteresis_Output2.Value * 10);

            thisformInvoke.WriteOutput1_2("VARS_FD_SETUP_OUTPUT2_WRITE");
        }

        #endregion Pulsante di invio delle configurazioni di Setup

        /// <summary>
        /// Shows the allowed range for the Output 1 threshold next to its "?" label. The texts
        /// match the Minimum and Maximum set by cbTypeOutput1_SelectedValueChanged.
        /// </summary>
        private void lToolTip1_MouseHover(object sender, EventArgs e)
        {
            // RemoveAll clears any tooltip still attached from another "?" label, so only the one
            // shown here stays up.
            toolTipX.RemoveAll();

            lToolTip1.Update();
            lToolTip1.Refresh();

            // An empty Type matches no case, so no tooltip is shown.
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
                    // For a TEMP type the range depends on the sensor: PT100 shows -200 to 800,
                    // the two "Urt" types show -40 to 125. Any other SensorType shows nothing.
                    if (thisformInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip1);
                    }

                    if (thisformInvoke.SensorType == "Urt Singola" || thisformInvoke.SensorType == "Urt Doppia")
                    {
                        toolTipX.Show("Min Value: -40 ÷ Max Value: 125", lToolTip1);
                    }

                    break;
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
                    toolTipX.Show("Min Value: -75 ÷ Max Value: 125", lToolTip1);

                    break;
            }

            lToolTip1.Update();
            lToolTip1.Refresh();
        }

        /// <summary>
        /// Hysteresis "?" for output 1. It reads cbTypeOutput1, like lToolTip1, because both sit in
        /// the Output 1 group, and the hysteresis uses the same range as the threshold.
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
                    if (thisformInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip2);
                    }

                    if (thisformInvoke.SensorType == "Urt Singola" || thisformInvoke.SensorType == "Urt Doppia")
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
        /// Output 2 threshold "?", driven by cbTypeOutput2 with the same range texts.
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
                    if (thisformInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip3);
                    }

                    if (thisformInvoke.SensorType == "Urt Singola" || thisformInvoke.SensorType == "Urt Doppia")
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
        /// Output 2 hysteresis "?", also driven by cbTypeOutput2.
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
                    if (thisformInvoke.SensorType == "PT100")
                    {
                        toolTipX.Show("Min Value: -200 ÷ Max Value: 800", lToolTip4);
                    }

                    if (thisformInvoke.SensorType == "Urt Singola" || thisformInvoke.SensorType == "Urt Doppia")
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
        /// Key filter for the Output 1 threshold box; setting e.Handled stops the character from
        /// reaching the text. The checks read Text as it is before the key is applied.
        /// </summary>
        private void nuUpDownThreshold_Output1_KeyPress(object sender, KeyPressEventArgs e)
        {
            // A comma is blocked when the text is empty or just "-", so it cannot come before any
            // digit.
            if (e.KeyChar == ',')
            {
                if (nuUpDownThreshold_Output1.Text.Length == 0)
                {
                    e.Handled = true;
                    return;
                }

                if (nuUpDownThreshold_Output1.Text == "-")
                {
                    e.Handled = true;
                    return;
                }
            }

            if (e.KeyChar == '-')
            {
                if (nuUpDownThreshold_Output1.Text.IndexOf('-') < 0 && nuUpDownThreshold_Output1.Text.Length == 0 && nuUpDownThreshold_Output1.Text.IndexOf(',') >= 0)
                {
                    return;
                }
            }

            // A comma is let through only if the text has no comma yet. A second comma falls
            // through to the IsNumeric check at the end.
            if (e.KeyChar == ',')
            {
                if (nuUpDownThreshold_Output1.Text.IndexOf(',') < 0)
                {
                    return;
                }
            }

            // A minus is let through when the text has no minus yet, wherever the caret is. A
            // second minus falls through to the final check.
            if (e.KeyChar == '-')
            {
                if (nuUpDownThreshold_Output1.Text.IndexOf('-') < 0)
                {
                    return;
                }
            }

            // Any other key is blocked unless the form's IsNumeric accepts it or it is Backspace.
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same key rules for the Output 1 hysteresis box.
        /// </summary>
        private void nuUpDownHysteresis_Output1_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == ',')
            {
                if (nuUpDownHysteresis_Output1.Text.Length == 0)
                {
                    e.Handled = true;
                    return;
                }

                if (nuUpDownHysteresis_Output1.Text == "-")
                {
                    e.Handled = true;
                    return;
                }
            }

            if (e.KeyChar == '-')
            {
                if (nuUpDownHysteresis_Output1.Text.IndexOf('-') < 0 && nuUpDownHysteresis_Output1.Text.Length == 0 && nuUpDownHysteresis_Output1.Text.IndexOf(',') >= 0)
                {
                    return;
                }
            }

            if (e.KeyChar == ',')
            {
                if (nuUpDownHysteresis_Output1.Text.IndexOf(',') < 0)
                {
                    return;
                }
            }

            if (e.KeyChar == '-')
            {
                if (nuUpDownHysteresis_Output1.Text.IndexOf('-') < 0)
                {
                    return;
                }
            }

            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same key rules for the Output 2 threshold box.
        /// </summary>
        private void nuUpDownThreshold_Output2_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == ',')
            {
                if (nuUpDownThreshold_Output2.Text.Length == 0)
                {
                    e.Handled = true;
                    return;
                }

                if (nuUpDownThreshold_Output2.Text == "-")
                {
                    e.Handled = true;
                    return;
                }
            }

            if (e.KeyChar == '-')
            {
                if (nuUpDownThreshold_Output2.Text.IndexOf('-') < 0 && nuUpDownThreshold_Output2.Text.Length == 0 && nuUpDownThreshold_Output2.Text.IndexOf(',') >= 0)
                {
                    return;
                }
            }

            if (e.KeyChar == ',')
            {
                if (nuUpDownThreshold_Output2.Text.IndexOf(',') < 0)
                {
                    return;
                }
            }

            if (e.KeyChar == '-')
            {
                if (nuUpDownThreshold_Output2.Text.IndexOf('-') < 0)
                {
                    return;
                }
            }

            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same key rules for the Output 2 hysteresis box.
        /// </summary>
        private void nuUpDownHysteresis_Output2_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == ',')
            {
                if (nuUpDownHysteresis_Output2.Text.Length == 0)
                {
                    e.Handled = true;
                    return;
                }

                if (nuUpDownHysteresis_Output2.Text == "-")
                {
                    e.Handled = true;
                    return;
                }
            }

            if (e.KeyChar == '-')
            {
                if (nuUpDownHysteresis_Output2.Text.IndexOf('-') < 0 && nuUpDownHysteresis_Output2.Text.Length == 0 && nuUpDownHysteresis_Output2.Text.IndexOf(',') >= 0)
                {
                    return;
                }
            }

            if (e.KeyChar == ',')
            {
                if (nuUpDownHysteresis_Output2.Text.IndexOf(',') < 0)
                {
                    return;
                }
            }

            if (e.KeyChar == '-')
            {
                if (nuUpDownHysteresis_Output2.Text.IndexOf('-') < 0)
                {
                    return;
                }
            }

            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Applies the chosen Type to the Output 1 boxes by enabling or disabling them, setting
        /// their ranges, and showing or hiding the "-" overlays. Assigning Minimum or Maximum moves
        /// a Value that falls outside the new range onto the nearest bound: with UR_HIGH, a Value
        /// of -30 becomes 0.
        /// </summary>
        private void cbTypeOutput1_SelectedValueChanged(object sender, EventArgs e)
        {
            switch (cbTypeOutput1.Text)
            {
                // DISABLED turns both boxes off and brings the "-" overlays in front. Minimum and
                // Maximum keep their previous values.
                case "DISABLED":
                    nuUpDownThreshold_Output1.Enabled = false;
                    nuUpDownHysteresis_Output1.Enabled = false;

                    lbMenoIn_nuUpDownThreshold_Output1.Visible = true;
                    lbMenoIn_nuUpDownThreshold_Output1.BringToFront();

                    lbMenoIn_nuUpDownHysteresis_Output1.Visible = true;
                    lbMenoIn_nuUpDownHysteresis_Output1.BringToFront();

                    break;
                // Both UR types limit threshold and hysteresis to 0 to 100 and hide the overlays
                // so the numbers show.
                case "UR_HIGH":
                case "UR_LOW":
                    nuUpDownThreshold_Output1.Enabled = true;
                    nuUpDownThreshold_Output1.Minimum = 0;
                    nuUpDownThreshold_Output1.Maximum = 100;

                    nuUpDownHysteresis_Output1.Enabled = true;
                    nuUpDownHysteresis_Output1.Minimum = 0;
                    nuUpDownHysteresis_Output1.Maximum = 100;

                    lbMenoIn_nuUpDownThreshold_Output1.Visible = false;
                    lbMenoIn_nuUpDownThreshold_Output1.SendToBack();

                    lbMenoIn_nuUpDownHysteresis_Output1.Visible = false;
                    lbMenoIn_nuUpDownHysteresis_Output1.SendToBack();

                    break;
                // The TEMP range depends on SensorType: -200 to 800 for PT100, -40 to 125 for the
                // "Urt" types. For any other sensor the Enabled state and ranges are left
                // unchanged, but the overlays are still hidden.
                case "TEMP_HIGH":
                case "TEMP_LOW":
                    if (thisformInvoke.SensorType == "PT100")
                    {
                        nuUpDownThreshold_Output1.Enabled = true;
                        nuUpDownThreshold_Output1.Minimum = -200;
                        nuUpDownThreshold_Output1.Maximum = 800;

                        nuUpDownHysteresis_Output1.Enabled = true;
                        nuUpDownHysteresis_Output1.Minimum = -200;
                        nuUpDownHysteresis_Output1.Maximum = 800;
                    }
                    if (thisformInvoke.SensorType == "Urt Singola" || thisformInvoke.SensorType == "Urt Doppia")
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
                // Both DEWPOINT types use -75 to 125.
                case "DEWPOINT_HIGH":
                case "DEWPOINT_LOW":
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
        /// Output 2 counterpart, with the same cases and ranges applied to the Output 2 boxes and
        /// overlays.
        /// </summary>
        private void cbTypeOutput2_SelectedValueChanged(object sender, EventArgs e)
        {
            switch (cbTypeOutput2.Text)
            {
                case "DISABLED":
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
                    if (thisformInvoke.SensorType == "PT100")
                    {
                        nuUpDownThreshold_Output2.Enabled = true;
                        nuUpDownThreshold_Output2.Minimum = -200;
                        nuUpDownThreshold_Output2.Maximum = 800;

                        nuUpDownHysteresis_Output2.Enabled = true;
                        nuUpDownHysteresis_Output2.Minimum = -200;
                        nuUpDownHysteresis_Output2.Maximum = 800;
                    }
                    if (thisformInvoke.SensorType == "Urt Singola" || thisformInvoke.SensorType == "Urt Doppia")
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

    }
}
