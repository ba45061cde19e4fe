/*
 * Provides the calibration panel for a humidity and temperature probe, with four text boxes for
 * gain and offset values. The panel delegates all device work to its owning fLoRaWAN form. Each
 * button handler first sets the form's ActionNow, then calls a form method that reads values,
 * writes them, or opens the calibration wizard control. Set Parameters validates the entered
 * pairs, stores the parsed floats on the form and picks the write action before handing over to
 * the form. Key filters on the four boxes limit typing to a signed decimal using a comma.
 */
using CALRAVEL.Smart1.Modbus.UI;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
	public class ucCalibration_URT_LoRa : UserControl
	{
		/// <summary>
		/// Owning form, passed to the constructor; every handler reads or writes its state, so it
		/// must be non-null before any button is clicked.
		/// </summary>
		private fLoRaWAN thisformInvoke;

		private IContainer components;

		public SplitContainer splitContainerCalPT100;

		public GroupBox groupBoxPpanel;

		public Button bGetParams;

		public Button bSetParams;

		public Button bExit;

		public Button bCalWizard;

		public TableLayoutPanel TLP_URT;

		public Label lCalPar1;

		public TextBox tbUrGain;

		public Label lGain;

		public TextBox tbTempGain;

		public Label lCalPar2;

		public Label Label14;

		public TextBox tbOffsetUR;

		public TextBox tbTempOffset;

		public GroupBox gBTimer;

		public Label lbTimer;

		public Label lbTimer5Minuti;

		private Label labelCAL;

		/// <summary>
		/// The form is stored before InitializeComponent wires the event handlers, so it is already
		/// set by the time any handler can run.
		/// </summary>
		public ucCalibration_URT_LoRa(fLoRaWAN formInvoke)
		{
			this.thisformInvoke = formInvoke;
			this.InitializeComponent();
		}

		/// <summary>
		/// Cancel clears all four boxes, sets the form back to the manufacturer-login action and
		/// hides this panel rather than disposing it.
		/// </summary>
		private void bExit_Click(object sender, EventArgs e)
		{
			this.tbUrGain.Text = string.Empty;
			this.tbOffsetUR.Text = string.Empty;
			this.tbTempGain.Text = string.Empty;
			this.tbTempOffset.Text = string.Empty;
			this.thisformInvoke.ActionNow = fLoRaWAN.Action.ManufLogin;
			base.Visible = false;
		}

		/// <summary>
		/// Validates, then writes calibration values in a fixed order: all boxes empty does
		/// nothing; a half-filled pair warns; any value out of range warns; unchanged values go to
		/// ValoriNonCambiati; otherwise the values are parsed and stored on the form and the write
		/// starts.
		/// </summary>
		private void bSetParams_Click(object sender, EventArgs e)
		{
			if (this.tbUrGain.Text.Length == 0 && this.tbOffsetUR.Text.Length == 0 && this.tbTempGain.Text.Length == 0 && this.tbTempOffset.Text.Length == 0)
			{
				return;
			}
			// Gain and offset for UR are accepted only as a pair, both filled or both empty; the
			// same rule is applied to Temp just below.
			if (this.tbUrGain.Text.Length > 0 && this.tbOffsetUR.Text.Length == 0 || this.tbUrGain.Text.Length == 0 && this.tbOffsetUR.Text.Length > 0)
			{
				MessageBox.Show("Dati Calibrazione Insufficienti.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			if (this.tbTempGain.Text.Length > 0 && this.tbTempOffset.Text.Length == 0 || this.tbTempGain.Text.Length == 0 && this.tbTempOffset.Text.Length > 0)
			{
				MessageBox.Show("Dati Calibrazione Insufficienti.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// Range checks run only on non-empty boxes, because an empty box belongs to a pair
			// that is left out of the write.
			if (this.tbUrGain.Text.Length > 0 && fURTBB.IsOutOfCalibrationRange(this.tbUrGain.Text))
			{
				MessageBox.Show("Il Valore UR Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			if (this.tbOffsetUR.Text.Length > 0 && fURTBB.IsOutOfCalibrationRange(this.tbOffsetUR.Text))
			{
				MessageBox.Show("Il Valore UR Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			if (this.tbTempGain.Text.Length > 0 && fURTBB.IsOutOfCalibrationRange(this.tbTempGain.Text))
			{
				MessageBox.Show("Il Valore Temp Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			if (this.tbTempOffset.Text.Length > 0 && fURTBB.IsOutOfCalibrationRange(this.tbTempOffset.Text))
			{
				MessageBox.Show("Il Valore Temp Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			// Compares the trimmed text with the form's current values in their default string
			// form; only when all four match is the write skipped.
			if (this.tbUrGain.Text.Trim() == this.thisformInvoke.URT_UR_GAIN_Value.ToString() && this.tbOffsetUR.Text.Trim() == this.thisformInvoke.URT_UR_OFFSET_Value.ToString() && this.tbTempGain.Text.Trim() == this.thisformInvoke._URT_T_GAIN_Value.ToString() && this.tbTempOffset.Text.Trim() == this.thisformInvoke._URT_T_OFFSET_Value.ToString())
			{
				this.thisformInvoke.ValoriNonCambiati(false);
				return;
			}
			// Clears the form's timeout-shown flag so a timeout during this write can report
			// again.
			this.thisformInvoke.bTimeOutErrShown = false;
			this.thisformInvoke.ActionNow = fLoRaWAN.Action.SetCalParams;
			if (this.tbUrGain.Text.Length > 0)
			{
				// Comma is swapped for a dot and parsed with the invariant culture, so "1,5"
				// becomes 1.5f on any system locale; an empty box stores 0f.
				this.thisformInvoke.URT_UR_GAIN_Value = float.Parse(this.tbUrGain.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
			}
			else
			{
				this.thisformInvoke.URT_UR_GAIN_Value = 0f;
			}
			if (this.tbOffsetUR.Text.Length > 0)
			{
				this.thisformInvoke.URT_UR_OFFSET_Value = float.Parse(this.tbOffsetUR.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
			}
			else
			{
				this.thisformInvoke.URT_UR_OFFSET_Value = 0f;
			}
			if (this.tbTempGain.Text.Length > 0)
			{
				this.thisformInvoke.URT_T_GAIN_Value = float.Parse(this.tbTempGain.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
			}
			else
			{
				this.thisformInvoke.URT_T_GAIN_Value = 0f;
			}
			if (this.tbTempOffset.Text.Length > 0)
			{
				this.thisformInvoke.URT_T_OFFSET_Value = float.Parse(this.tbTempOffset.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
			}
			else
			{
				this.thisformInvoke.URT_T_OFFSET_Value = 0f;
			}
			// Later assignments override earlier ones. UR alone gives SetCalUrt_UR, Temp alone
			// gives SetCalUrt_T, and both pairs give SetCalUrt_Full.
			if (this.tbUrGain.Text.Length > 0 && this.tbOffsetUR.Text.Length > 0)
			{
				this.thisformInvoke.ActionNow = fLoRaWAN.Action.SetCalUrt_UR;
			}
			if (this.tbTempGain.Text.Length > 0 && this.tbTempOffset.Text.Length > 0)
			{
				this.thisformInvoke.ActionNow = fLoRaWAN.Action.SetCalUrt_T;
			}
			if (this.tbUrGain.Text.Length > 0 && this.tbOffsetUR.Text.Length > 0 && this.tbTempGain.Text.Length > 0 && this.tbTempOffset.Text.Length > 0)
			{
				this.thisformInvoke.ActionNow = fLoRaWAN.Action.SetCalUrt_Full;
			}
			// The write start time is recorded before ManagePasswordManufacturer runs the action
			// chosen above.
			this.thisformInvoke.StartDateWriting = DateTime.Now;
			this.thisformInvoke.ManagePasswordManufacturer();
		}

		/// <summary>
		/// Resets the wizard control on the form to its first humidity step, with Skip and Next
		/// enabled and OK disabled. It then clears this panel's boxes, shows the wizard in front
		/// and starts the first output reading through Read_UR_OUT(false).
		/// </summary>
		private void bCalWizard_Click(object sender, EventArgs e)
		{
			this.thisformInvoke.ActionNow = fLoRaWAN.Action.CalWizard;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.gBTimerWizUrt.Visible = true;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.gBTimerWizUrt.BringToFront();
			this.thisformInvoke.ucCalWIZ_Urt_Lora.bOK.Enabled = false;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.lbUrtReadingValue.Text = "-----------------------";
			this.thisformInvoke.ucCalWIZ_Urt_Lora.txtTempDes.Text = string.Empty;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.lTipoSensore.Text = "SENSORE UMIDITA'";
			this.thisformInvoke.ucCalWIZ_Urt_Lora.gbSignal.Text = "Point 1 Signal";
			this.thisformInvoke.ucCalWIZ_Urt_Lora.bSkip.Enabled = true;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.bNext.Enabled = true;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.bOK.Enabled = false;
			this.tbUrGain.Text = string.Empty;
			this.tbOffsetUR.Text = string.Empty;
			this.tbTempGain.Text = string.Empty;
			this.tbTempOffset.Text = string.Empty;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.Visible = true;
			this.thisformInvoke.ucCalWIZ_Urt_Lora.BringToFront();
			this.thisformInvoke.Read_UR_OUT(false);
		}

		/// <summary>
		/// Clears the boxes before calling GetCalibrationValues for a single URT, so the boxes show
		/// only values returned by this read.
		/// </summary>
		private void bGetParams_Click(object sender, EventArgs e)
		{
			this.thisformInvoke.bTimeOutErrShown = false;
			this.thisformInvoke.ActionNow = fLoRaWAN.Action.Calibration;
			this.tbUrGain.Text = string.Empty;
			this.tbOffsetUR.Text = string.Empty;
			this.tbTempGain.Text = string.Empty;
			this.tbTempOffset.Text = string.Empty;
			this.thisformInvoke.StartDateWriting = DateTime.Now;
			this.thisformInvoke.GetCalibrationValues(fLoRaWAN.URTBB_TYPE.UrtSingola);
		}

		/// <summary>
		/// Filters typed characters for the UR gain box; the other three boxes use the same rules
		/// on their own text. A zero is blocked as the first digit, even after a leading minus. A
		/// comma is blocked at the start or right after a lone minus. Only one comma and one minus
		/// are allowed. Other characters that the form's IsNumeric rejects are dropped, except
		/// backspace.
		/// </summary>
		private void tbUrGain_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '0' && this.tbUrGain.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '0' && this.tbUrGain.Text.Length == 1 && this.tbUrGain.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbUrGain.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbUrGain.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '-' && this.tbUrGain.Text.IndexOf('-') < 0 && this.tbUrGain.Text.Length == 0 && this.tbUrGain.Text.IndexOf(',') >= 0)
			{
				return;
			}
			// These checks look only at the current text, not at the caret position, so a first
			// comma or minus is let through wherever the caret is.
			if (e.KeyChar == ',' && this.tbUrGain.Text.IndexOf(',') < 0)
			{
				return;
			}
			if (e.KeyChar == '-' && this.tbUrGain.Text.IndexOf('-') < 0)
			{
				return;
			}
			// Setting Handled stops the character from reaching the text box; returning without
			// setting it lets the character through.
			if (!this.thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != '\b')
			{
				e.Handled = true;
			}
		}

		private void tbOffsetUR_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '0' && this.tbOffsetUR.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '0' && this.tbOffsetUR.Text.Length == 1 && this.tbOffsetUR.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbOffsetUR.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbOffsetUR.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '-' && this.tbOffsetUR.Text.IndexOf('-') < 0 && this.tbOffsetUR.Text.Length == 0 && this.tbOffsetUR.Text.IndexOf(',') >= 0)
			{
				return;
			}
			if (e.KeyChar == ',' && this.tbOffsetUR.Text.IndexOf(',') < 0)
			{
				return;
			}
			if (e.KeyChar == '-' && this.tbOffsetUR.Text.IndexOf('-') < 0)
			{
				return;
			}
			if (!this.thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != '\b')
			{
				e.Handled = true;
			}
		}

		private void tbTempGain_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '0' && this.tbTempGain.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '0' && this.tbTempGain.Text.Length == 1 && this.tbTempGain.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbTempGain.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbTempGain.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '-' && this.tbTempGain.Text.IndexOf('-') < 0 && this.tbTempGain.Text.Length == 0 && this.tbTempGain.Text.IndexOf(',') >= 0)
			{
				return;
			}
			if (e.KeyChar == ',' && this.tbTempGain.Text.IndexOf(',') < 0)
			{
				return;
			}
			if (e.KeyChar == '-' && this.tbTempGain.Text.IndexOf('-') < 0)
			{
				return;
			}
			if (!this.thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != '\b')
			{
				e.Handled = true;
			}
		}

		private void tbTempOffset_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '0' && this.tbTempOffset.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '0' && this.tbTempOffset.Text.Length == 1 && this.tbTempOffset.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbTempOffset.Text.Length == 0)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == ',' && this.tbTempOffset.Text == "-")
			{
				e.Handled = true;
				return;
			}
			if (e.KeyChar == '-' && this.tbTempOffset.Text.IndexOf('-') < 0 && this.tbTempOffset.Text.Length == 0 && this.tbTempOffset.Text.IndexOf(',') >= 0)
			{
				return;
			}
			if (e.KeyChar == ',' && this.tbTempOffset.Text.IndexOf(',') < 0)
			{
				return;
			}
			if (e.KeyChar == '-' && this.tbTempOffset.Text.IndexOf('-') < 0)
			{
				return;
			}
			if (!this.thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != '\b')
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// Disposes the designer component container, if one was created, before the base control
		/// cleans up.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the layout as a 3x3 grid. Row 0 holds the UR and Temp headers, row 1 the gain
		/// boxes and row 2 the offset boxes, with UR in column 1 and Temp in column 2. This method
		/// also wires the KeyPress and Click handlers above.
		/// </summary>
		private void InitializeComponent()
		{
			this.splitContainerCalPT100 = new SplitContainer();
			this.groupBoxPpanel = new GroupBox();
			this.labelCAL = new Label();
			this.gBTimer = new GroupBox();
			this.lbTimer5Minuti = new Label();
			this.lbTimer = new Label();
			this.TLP_URT = new TableLayoutPanel();
			this.lCalPar1 = new Label();
			this.tbUrGain = new TextBox();
			this.lGain = new Label();
			this.tbTempGain = new TextBox();
			this.lCalPar2 = new Label();
			this.Label14 = new Label();
			this.tbOffsetUR = new TextBox();
			this.tbTempOffset = new TextBox();
			this.bCalWizard = new Button();
			this.bExit = new Button();
			this.bSetParams = new Button();
			this.bGetParams = new Button();
			((ISupportInitialize)this.splitContainerCalPT100).BeginInit();
			this.splitContainerCalPT100.Panel1.SuspendLayout();
			this.splitContainerCalPT100.SuspendLayout();
			this.groupBoxPpanel.SuspendLayout();
			this.gBTimer.SuspendLayout();
			this.TLP_URT.SuspendLayout();
			base.SuspendLayout();
			this.splitContainerCalPT100.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
			this.splitContainerCalPT100.Location = new Point(36, 3);
			this.splitContainerCalPT100.Name = "splitContainerCalPT100";
			this.splitContainerCalPT100.Orientation = Orientation.Horizontal;
			this.splitContainerCalPT100.Panel1.Controls.Add(this.groupBoxPpanel);
			this.splitContainerCalPT100.Panel2Collapsed = true;
			this.splitContainerCalPT100.Size = new Size(488, 337);
			this.splitContainerCalPT100.SplitterDistance = 71;
			this.splitContainerCalPT100.TabIndex = 133;
			this.groupBoxPpanel.Controls.Add(this.labelCAL);
			this.groupBoxPpanel.Controls.Add(this.gBTimer);
			this.groupBoxPpanel.Controls.Add(this.TLP_URT);
			this.groupBoxPpanel.Controls.Add(this.bCalWizard);
			this.groupBoxPpanel.Controls.Add(this.bExit);
			this.groupBoxPpanel.Controls.Add(this.bSetParams);
			this.groupBoxPpanel.Controls.Add(this.bGetParams);
			this.groupBoxPpanel.Font = new Font("Microsoft Sans Serif", 7.8f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.groupBoxPpanel.Location = new Point(12, 6);
			this.groupBoxPpanel.Name = "groupBoxPpanel";
			this.groupBoxPpanel.Size = new Size(463, 328);
			this.groupBoxPpanel.TabIndex = 133;
			this.groupBoxPpanel.TabStop = false;
			this.groupBoxPpanel.Text = "Protected Panel";
			this.labelCAL.BackColor = SystemColors.Window;
			this.labelCAL.BorderStyle = BorderStyle.FixedSingle;
			this.labelCAL.Font = new Font("Microsoft Sans Serif", 10.8f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.labelCAL.Location = new Point(77, 57);
			this.labelCAL.Name = "labelCAL";
			this.labelCAL.Size = new Size(315, 39);
			this.labelCAL.TabIndex = 161;
			this.labelCAL.Text = "Calibration";
			this.labelCAL.TextAlign = ContentAlignment.MiddleCenter;
			this.gBTimer.Controls.Add(this.lbTimer5Minuti);
			this.gBTimer.Controls.Add(this.lbTimer);
			this.gBTimer.Location = new Point(10, 225);
			this.gBTimer.Name = "gBTimer";
			this.gBTimer.Size = new Size(219, 97);
			this.gBTimer.TabIndex = 160;
			this.gBTimer.TabStop = false;
			this.lbTimer5Minuti.BackColor = Color.Black;
			this.lbTimer5Minuti.BorderStyle = BorderStyle.Fixed3D;
			this.lbTimer5Minuti.Font = new Font("LCD", 12f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.lbTimer5Minuti.ForeColor = Color.Lime;
			this.lbTimer5Minuti.Location = new Point(144, 40);
			this.lbTimer5Minuti.Name = "lbTimer5Minuti";
			this.lbTimer5Minuti.Size = new Size(69, 29);
			this.lbTimer5Minuti.TabIndex = 160;
			this.lbTimer5Minuti.Text = "5:00";
			this.lbTimer5Minuti.TextAlign = ContentAlignment.MiddleCenter;
			this.lbTimer.Anchor = AnchorStyles.None;
			this.lbTimer.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.lbTimer.Location = new Point(10, 15);
			this.lbTimer.Name = "lbTimer";
			this.lbTimer.Size = new Size(128, 76);
			this.lbTimer.TabIndex = 159;
			this.lbTimer.Text = "Tempo rimanente per la scrittura Manufacturer";
			this.lbTimer.TextAlign = ContentAlignment.MiddleLeft;
			this.TLP_URT.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single;
			this.TLP_URT.ColumnCount = 3;
			this.TLP_URT.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 20f));
			this.TLP_URT.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 40f));
			this.TLP_URT.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 40f));
			this.TLP_URT.Controls.Add(this.lCalPar1, 1, 0);
			this.TLP_URT.Controls.Add(this.tbUrGain, 1, 1);
			this.TLP_URT.Controls.Add(this.lGain, 0, 1);
			this.TLP_URT.Controls.Add(this.tbTempGain, 2, 1);
			this.TLP_URT.Controls.Add(this.lCalPar2, 2, 0);
			this.TLP_URT.Controls.Add(this.Label14, 0, 2);
			this.TLP_URT.Controls.Add(this.tbOffsetUR, 1, 2);
			this.TLP_URT.Controls.Add(this.tbTempOffset, 2, 2);
			this.TLP_URT.Location = new Point(77, 100);
			this.TLP_URT.Margin = new Padding(4);
			this.TLP_URT.Name = "TLP_URT";
			this.TLP_URT.RowCount = 3;
			this.TLP_URT.RowStyles.Add(new RowStyle(SizeType.Percent, 51.72414f));
			this.TLP_URT.RowStyles.Add(new RowStyle(SizeType.Percent, 24.13793f));
			this.TLP_URT.RowStyles.Add(new RowStyle(SizeType.Percent, 24.13793f));
			this.TLP_URT.Size = new Size(315, 125);
			this.TLP_URT.TabIndex = 146;
			this.lCalPar1.AutoSize = true;
			this.lCalPar1.Dock = DockStyle.Fill;
			this.lCalPar1.Font = new Font("Microsoft Sans Serif", 10.2f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.lCalPar1.Location = new Point(68, 1);
			this.lCalPar1.Margin = new Padding(4, 0, 4, 0);
			this.lCalPar1.Name = "lCalPar1";
			this.lCalPar1.Size = new Size(116, 62);
			this.lCalPar1.TabIndex = 4;
			this.lCalPar1.Text = "UR";
			this.lCalPar1.TextAlign = ContentAlignment.MiddleCenter;
			this.tbUrGain.Dock = DockStyle.Fill;
			this.tbUrGain.Font = new Font("Verdana", 6.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.tbUrGain.Location = new Point(68, 68);
			this.tbUrGain.Margin = new Padding(4);
			this.tbUrGain.Name = "tbUrGain";
			this.tbUrGain.Size = new Size(116, 21);
			this.tbUrGain.TabIndex = 2;
			this.tbUrGain.KeyPress += this.tbUrGain_KeyPress;
			this.lGain.AutoSize = true;
			this.lGain.Dock = DockStyle.Fill;
			this.lGain.Location = new Point(5, 64);
			this.lGain.Margin = new Padding(4, 0, 4, 0);
			this.lGain.Name = "lGain";
			this.lGain.Size = new Size(54, 29);
			this.lGain.TabIndex = 0;
			this.lGain.Text = "Gain";
			this.lGain.TextAlign = ContentAlignment.MiddleCenter;
			this.tbTempGain.Dock = DockStyle.Fill;
			this.tbTempGain.Font = new Font("Verdana", 6.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.tbTempGain.Location = new Point(193, 68);
			this.tbTempGain.Margin = new Padding(4);
			this.tbTempGain.Name = "tbTempGain";
			this.tbTempGain.Size = new Size(117, 21);
			this.tbTempGain.TabIndex = 4;
			this.tbTempGain.KeyPress += this.tbTempGain_KeyPress;
			this.lCalPar2.AutoSize = true;
			this.lCalPar2.Dock = DockStyle.Fill;
			this.lCalPar2.Font = new Font("Microsoft Sans Serif", 10.2f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.lCalPar2.Location = new Point(193, 1);
			this.lCalPar2.Margin = new Padding(4, 0, 4, 0);
			this.lCalPar2.Name = "lCalPar2";
			this.lCalPar2.Size = new Size(117, 62);
			this.lCalPar2.TabIndex = 5;
			this.lCalPar2.Text = "Temp";
			this.lCalPar2.TextAlign = ContentAlignment.MiddleCenter;
			this.Label14.AutoSize = true;
			this.Label14.Dock = DockStyle.Fill;
			this.Label14.Location = new Point(5, 94);
			this.Label14.Margin = new Padding(4, 0, 4, 0);
			this.Label14.Name = "Label14";
			this.Label14.Size = new Size(54, 30);
			this.Label14.TabIndex = 2;
			this.Label14.Text = "Offset";
			this.Label14.TextAlign = ContentAlignment.MiddleCenter;
			this.tbOffsetUR.Dock = DockStyle.Fill;
			this.tbOffsetUR.Font = new Font("Verdana", 6.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.tbOffsetUR.Location = new Point(68, 98);
			this.tbOffsetUR.Margin = new Padding(4);
			this.tbOffsetUR.Name = "tbOffsetUR";
			this.tbOffsetUR.Size = new Size(116, 21);
			this.tbOffsetUR.TabIndex = 3;
			this.tbOffsetUR.KeyPress += this.tbOffsetUR_KeyPress;
			this.tbTempOffset.Dock = DockStyle.Fill;
			this.tbTempOffset.Font = new Font("Verdana", 6.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.tbTempOffset.Location = new Point(193, 98);
			this.tbTempOffset.Margin = new Padding(4);
			this.tbTempOffset.Name = "tbTempOffset";
			this.tbTempOffset.Size = new Size(117, 21);
			this.tbTempOffset.TabIndex = 5;
			this.tbTempOffset.KeyPress += this.tbTempOffset_KeyPress;
			this.bCalWizard.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.bCalWizard.BackColor = SystemColors.Control;
			this.bCalWizard.Font = new Font("Microsoft Sans Serif", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.bCalWizard.Location = new Point(236, 279);
			this.bCalWizard.Name = "bCalWizard";
			this.bCalWizard.Size = new Size(121, 43);
			this.bCalWizard.TabIndex = 6;
			this.bCalWizard.Text = "Calibration Wizard";
			this.bCalWizard.UseVisualStyleBackColor = false;
			this.bCalWizard.Click += this.bCalWizard_Click;
			this.bExit.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.bExit.BackColor = SystemColors.Control;
			this.bExit.Font = new Font("Microsoft Sans Serif", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
			this.bExit.Location = new Point(362, 290);
			this.bExit.Name = "bExit";
			this.bExit.Size = new Size(95, 32);
			this.bExit.TabIndex = 7;
			this.bExit.Text = "Cancel";
			this.bExit.UseVisualStyleBackColor = false;
			this.bExit.Click += this.bExit_Click;
			this.bSetParams.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.bSetParams.BackColor = SystemColors.Control;
			this.bSetParams.Location = new Point(242, 23);
			this.bSetParams.Name = "bSetParams";
			this.bSetParams.Size = new Size(150, 29);
			this.bSetParams.TabIndex = 1;
			this.bSetParams.Text = "Set Parameters";
			this.bSetParams.UseVisualStyleBackColor = false;
			this.bSetParams.Click += this.bSetParams_Click;
			this.bGetParams.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.bGetParams.BackColor = SystemColors.Control;
			this.bGetParams.Location = new Point(77, 23);
			this.bGetParams.Name = "bGetParams";
			this.bGetParams.Size = new Size(150, 29);
			this.bGetParams.TabIndex = 0;
			this.bGetParams.Text = "Get Parameters";
			this.bGetParams.UseVisualStyleBackColor = false;
			this.bGetParams.Click += this.bGetParams_Click;
			base.AutoScaleDimensions = new SizeF(8f, 16f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.Controls.Add(this.splitContainerCalPT100);
			base.Name = "ucCalibration_URT_LoRa";
			base.Size = new Size(639, 343);
			this.splitContainerCalPT100.Panel1.ResumeLayout(false);
			((ISupportInitialize)this.splitContainerCalPT100).EndInit();
			this.splitContainerCalPT100.ResumeLayout(false);
			this.groupBoxPpanel.ResumeLayout(false);
			this.gBTimer.ResumeLayout(false);
			this.TLP_URT.ResumeLayout(false);
			this.TLP_URT.PerformLayout();
			base.ResumeLayout(false);
		}
	}
}
