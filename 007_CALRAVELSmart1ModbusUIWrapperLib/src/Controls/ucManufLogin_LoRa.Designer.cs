namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucManufLogin_LoRa
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.bLoginManuf = new System.Windows.Forms.Button();
            this.txtPwdURTBB = new System.Windows.Forms.TextBox();
            this.picLogo = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // bLoginManuf
            // 
            this.bLoginManuf.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bLoginManuf.Location = new System.Drawing.Point(175, 202);
            this.bLoginManuf.Name = "bLoginManuf";
            this.bLoginManuf.Size = new System.Drawing.Size(166, 29);
            this.bLoginManuf.TabIndex = 1;
            this.bLoginManuf.TabStop = false;
            this.bLoginManuf.Text = "Login Manufacturer";
            this.bLoginManuf.UseVisualStyleBackColor = true;
            this.bLoginManuf.Click += new System.EventHandler(this.bLoginManuf_Click);
            // 
            // txtPwdURTBB
            // 
            this.txtPwdURTBB.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtPwdURTBB.Location = new System.Drawing.Point(175, 171);
            this.txtPwdURTBB.Name = "txtPwdURTBB";
            this.txtPwdURTBB.PasswordChar = '*';
            this.txtPwdURTBB.Size = new System.Drawing.Size(166, 23);
            this.txtPwdURTBB.TabIndex = 0;
            this.txtPwdURTBB.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPwdURTBB_KeyPress);
            // 
            // picLogo
            // 
            this.picLogo.Image = global::CALRAVEL.Smart1.Modbus.UI.WrapperLib.Properties.Resources.services_administrative;
            this.picLogo.Location = new System.Drawing.Point(133, 86);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(295, 70);
            this.picLogo.TabIndex = 2;
            this.picLogo.TabStop = false;
            // 
            // ucManufLogin_LoRa
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.picLogo);
            this.Controls.Add(this.txtPwdURTBB);
            this.Controls.Add(this.bLoginManuf);
            this.Name = "ucManufLogin_LoRa";
            this.Size = new System.Drawing.Size(571, 380);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.Button bLoginManuf;
        public System.Windows.Forms.TextBox txtPwdURTBB;
        public System.Windows.Forms.PictureBox picLogo;
    }
}
