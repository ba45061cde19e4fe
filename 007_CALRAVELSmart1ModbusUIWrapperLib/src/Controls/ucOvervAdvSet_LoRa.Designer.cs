namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucOvervAdvSet_LoRa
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lRSSI_Value = new System.Windows.Forms.Label();
            this.lAppEUIValue = new System.Windows.Forms.Label();
            this.lDevEUIValue = new System.Windows.Forms.Label();
            this.lFirmwareRevValue = new System.Windows.Forms.Label();
            this.lNetworkID_Value = new System.Windows.Forms.Label();
            this.lDeviceStateValue = new System.Windows.Forms.Label();
            this.lRSSI = new System.Windows.Forms.Label();
            this.lDeviceState = new System.Windows.Forms.Label();
            this.lNetworkID = new System.Windows.Forms.Label();
            this.lAppEUI = new System.Windows.Forms.Label();
            this.lDevEUI = new System.Windows.Forms.Label();
            this.lFirmwareRev = new System.Windows.Forms.Label();
            this.lExecutionStatusValue = new System.Windows.Forms.Label();
            this.lExecutionStatus = new System.Windows.Forms.Label();
            this.lbTitle = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // lRSSI_Value
            this.lRSSI_Value.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lRSSI_Value.AutoSize = true;
            this.lRSSI_Value.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lRSSI_Value.Location = new System.Drawing.Point(274, 275);
            this.lRSSI_Value.Name = "lRSSI_Value";
            this.lRSSI_Value.Size = new System.Drawing.Size(197, 17);
            this.lRSSI_Value.TabIndex = 82;
            this.lRSSI_Value.Text = "---------------------------";
            this.lRSSI_Value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lAppEUIValue
            this.lAppEUIValue.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lAppEUIValue.AutoSize = true;
            this.lAppEUIValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lAppEUIValue.Location = new System.Drawing.Point(274, 143);
            this.lAppEUIValue.Name = "lAppEUIValue";
            this.lAppEUIValue.Size = new System.Drawing.Size(197, 17);
            this.lAppEUIValue.TabIndex = 80;
            this.lAppEUIValue.Text = "---------------------------";
            this.lAppEUIValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lDevEUIValue
            this.lDevEUIValue.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lDevEUIValue.AutoSize = true;
            this.lDevEUIValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDevEUIValue.Location = new System.Drawing.Point(274, 102);
            this.lDevEUIValue.Name = "lDevEUIValue";
            this.lDevEUIValue.Size = new System.Drawing.Size(197, 17);
            this.lDevEUIValue.TabIndex = 78;
            this.lDevEUIValue.Text = "---------------------------";
            this.lDevEUIValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lFirmwareRevValue
            this.lFirmwareRevValue.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lFirmwareRevValue.AutoSize = true;
            this.lFirmwareRevValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lFirmwareRevValue.Location = new System.Drawing.Point(274, 62);
            this.lFirmwareRevValue.Name = "lFirmwareRevValue";
            this.lFirmwareRevValue.Size = new System.Drawing.Size(197, 17);
            this.lFirmwareRevValue.TabIndex = 76;
            this.lFirmwareRevValue.Text = "---------------------------";
            this.lFirmwareRevValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lNetworkID_Value
            this.lNetworkID_Value.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lNetworkID_Value.AutoSize = true;
            this.lNetworkID_Value.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lNetworkID_Value.Location = new System.Drawing.Point(274, 187);
            this.lNetworkID_Value.Name = "lNetworkID_Value";
            this.lNetworkID_Value.Size = new System.Drawing.Size(197, 17);
            this.lNetworkID_Value.TabIndex = 84;
            this.lNetworkID_Value.Text = "---------------------------";
            this.lNetworkID_Value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lDeviceStateValue
            this.lDeviceStateValue.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lDeviceStateValue.AutoSize = true;
            this.lDeviceStateValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDeviceStateValue.Location = new System.Drawing.Point(274, 232);
            this.lDeviceStateValue.Name = "lDeviceStateValue";
            this.lDeviceStateValue.Size = new System.Drawing.Size(197, 17);
            this.lDeviceStateValue.TabIndex = 86;
            this.lDeviceStateValue.Text = "---------------------------";
            this.lDeviceStateValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lRSSI
            this.lRSSI.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lRSSI.AutoSize = true;
            this.lRSSI.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lRSSI.Location = new System.Drawing.Point(62, 275);
            this.lRSSI.Name = "lRSSI";
            this.lRSSI.Size = new System.Drawing.Size(54, 17);
            this.lRSSI.TabIndex = 81;
            this.lRSSI.Text = "RSSI: ";
            this.lRSSI.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lDeviceState
            this.lDeviceState.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lDeviceState.AutoSize = true;
            this.lDeviceState.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDeviceState.Location = new System.Drawing.Point(62, 232);
            this.lDeviceState.Name = "lDeviceState";
            this.lDeviceState.Size = new System.Drawing.Size(107, 17);
            this.lDeviceState.TabIndex = 85;
            this.lDeviceState.Text = "Device State: ";
            this.lDeviceState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lNetworkID
            this.lNetworkID.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lNetworkID.AutoSize = true;
            this.lNetworkID.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lNetworkID.Location = new System.Drawing.Point(62, 187);
            this.lNetworkID.Name = "lNetworkID";
            this.lNetworkID.Size = new System.Drawing.Size(98, 17);
            this.lNetworkID.TabIndex = 83;
            this.lNetworkID.Text = "Network ID: ";
            this.lNetworkID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lAppEUI
            this.lAppEUI.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lAppEUI.AutoSize = true;
            this.lAppEUI.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lAppEUI.Location = new System.Drawing.Point(62, 143);
            this.lAppEUI.Name = "lAppEUI";
            this.lAppEUI.Size = new System.Drawing.Size(71, 17);
            this.lAppEUI.TabIndex = 79;
            this.lAppEUI.Text = "AppEUI: ";
            this.lAppEUI.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lDevEUI
            this.lDevEUI.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lDevEUI.AutoSize = true;
            this.lDevEUI.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDevEUI.Location = new System.Drawing.Point(62, 102);
            this.lDevEUI.Name = "lDevEUI";
            this.lDevEUI.Size = new System.Drawing.Size(70, 17);
            this.lDevEUI.TabIndex = 77;
            this.lDevEUI.Text = "DevEUI: ";
            this.lDevEUI.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lFirmwareRev
            this.lFirmwareRev.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lFirmwareRev.AutoSize = true;
            this.lFirmwareRev.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lFirmwareRev.Location = new System.Drawing.Point(62, 62);
            this.lFirmwareRev.Name = "lFirmwareRev";
            this.lFirmwareRev.Size = new System.Drawing.Size(140, 17);
            this.lFirmwareRev.TabIndex = 75;
            this.lFirmwareRev.Text = "Firmware Revision:";
            this.lFirmwareRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lExecutionStatusValue
            this.lExecutionStatusValue.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lExecutionStatusValue.AutoSize = true;
            this.lExecutionStatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lExecutionStatusValue.Location = new System.Drawing.Point(274, 313);
            this.lExecutionStatusValue.Name = "lExecutionStatusValue";
            this.lExecutionStatusValue.Size = new System.Drawing.Size(197, 17);
            this.lExecutionStatusValue.TabIndex = 88;
            this.lExecutionStatusValue.Text = "---------------------------";
            this.lExecutionStatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lExecutionStatus
            this.lExecutionStatus.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lExecutionStatus.AutoSize = true;
            this.lExecutionStatus.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lExecutionStatus.Location = new System.Drawing.Point(62, 313);
            this.lExecutionStatus.Name = "lExecutionStatus";
            this.lExecutionStatus.Size = new System.Drawing.Size(140, 17);
            this.lExecutionStatus.TabIndex = 87;
            this.lExecutionStatus.Text = "Execution Status: ";
            this.lExecutionStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // lbTitle
            this.lbTitle.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lbTitle.AutoSize = true;
            this.lbTitle.Font = new System.Drawing.Font("Verdana", 10.2F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbTitle.Location = new System.Drawing.Point(169, 19);
            this.lbTitle.Name = "lbTitle";
            this.lbTitle.Size = new System.Drawing.Size(252, 20);
            this.lbTitle.TabIndex = 89;
            this.lbTitle.Text = "LoRa Module Information";
            this.lbTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // ucOvervAdvSet_LoRa
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lbTitle);
            this.Controls.Add(this.lExecutionStatusValue);
            this.Controls.Add(this.lExecutionStatus);
            this.Controls.Add(this.lDeviceStateValue);
            this.Controls.Add(this.lDeviceState);
            this.Controls.Add(this.lNetworkID_Value);
            this.Controls.Add(this.lNetworkID);
            this.Controls.Add(this.lRSSI_Value);
            this.Controls.Add(this.lRSSI);
            this.Controls.Add(this.lAppEUIValue);
            this.Controls.Add(this.lAppEUI);
            this.Controls.Add(this.lDevEUIValue);
            this.Controls.Add(this.lDevEUI);
            this.Controls.Add(this.lFirmwareRevValue);
            this.Controls.Add(this.lFirmwareRev);
            this.Name = "ucOvervAdvSet_LoRa";
            this.Size = new System.Drawing.Size(639, 343);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion 
        internal System.Windows.Forms.Label lRSSI_Value;
        internal System.Windows.Forms.Label lAppEUIValue;
        internal System.Windows.Forms.Label lDevEUIValue;
        internal System.Windows.Forms.Label lFirmwareRevValue;
        internal System.Windows.Forms.Label lNetworkID_Value;
        internal System.Windows.Forms.Label lDeviceStateValue;
        internal System.Windows.Forms.Label lRSSI;
        internal System.Windows.Forms.Label lDeviceState;
        internal System.Windows.Forms.Label lNetworkID;
        internal System.Windows.Forms.Label lAppEUI;
        internal System.Windows.Forms.Label lDevEUI;
        internal System.Windows.Forms.Label lFirmwareRev;
        internal System.Windows.Forms.Label lExecutionStatusValue;
        internal System.Windows.Forms.Label lExecutionStatus;
        internal System.Windows.Forms.Label lbTitle;
    }
}
