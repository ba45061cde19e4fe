namespace CALRAVEL.Smart1.HTTP.UI.WrapperLib
{
    partial class fVarAddressConfig
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label2 = new System.Windows.Forms.Label();
            this.cbVars = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            //
            //label2
            //
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 13);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(123, 17);
            this.label2.TabIndex = 21;
            this.label2.Text = "Indirizzo Variabile:";
            //
            //cbVars
            //
            this.cbVars.FormattingEnabled = true;
            this.cbVars.Location = new System.Drawing.Point(142, 10);
            this.cbVars.Name = "cbVars";
            this.cbVars.Size = new System.Drawing.Size(557, 24);
            this.cbVars.TabIndex = 22;
            //
            //fVarAddressConfig
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(742, 99);
            this.Controls.Add(this.cbVars);
            this.Controls.Add(this.label2);
            this.Name = "fVarAddressConfig";
            this.Text = "Var Address Config";
            this.Load += new System.EventHandler(this.fVarAddressConfig_Load);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cbVars, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion


        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cbVars;
    }
}
