namespace CALRAVEL.Smart1.HTTP.UI.WrapperLib
{
    partial class fDeviceAddressConfig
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
            this.label3 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.cbGateway = new System.Windows.Forms.ComboBox();
            this.cbDeviceID = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            //
            //label3
            //
            this.label3.Location = new System.Drawing.Point(7, 17);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(92, 28);
            this.label3.TabIndex = 18;
            this.label3.Text = "Gateway ID:";
            //
            //label1
            //
            this.label1.Location = new System.Drawing.Point(7, 55);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(92, 19);
            this.label1.TabIndex = 16;
            this.label1.Text = "Device ID:";
            //
            //cbGateway
            //
            this.cbGateway.FormattingEnabled = true;
            this.cbGateway.Location = new System.Drawing.Point(106, 15);
            this.cbGateway.Name = "cbGateway";
            this.cbGateway.Size = new System.Drawing.Size(532, 24);
            this.cbGateway.TabIndex = 19;
            this.cbGateway.SelectedValueChanged += new System.EventHandler(this.cbGateway_SelectedValueChanged);
            //
            //cbDeviceID
            //
            this.cbDeviceID.FormattingEnabled = true;
            this.cbDeviceID.Location = new System.Drawing.Point(105, 53);
            this.cbDeviceID.Name = "cbDeviceID";
            this.cbDeviceID.Size = new System.Drawing.Size(532, 24);
            this.cbDeviceID.TabIndex = 20;
            //
            //fDeviceAddressConfig
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(654, 161);
            this.Controls.Add(this.cbDeviceID);
            this.Controls.Add(this.cbGateway);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label1);
            this.Name = "fDeviceAddressConfig";
            this.Text = "Device Address Config";
            this.Load += new System.EventHandler(this.fDeviceAddressConfig_Load);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cbGateway, 0);
            this.Controls.SetChildIndex(this.cbDeviceID, 0);
            this.ResumeLayout(false);

        }
        #endregion


        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cbGateway;
        private System.Windows.Forms.ComboBox cbDeviceID;

    }
}
