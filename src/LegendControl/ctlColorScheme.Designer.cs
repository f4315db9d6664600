namespace LegendControl
{
    partial class ctlColorScheme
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
            this.cmbSchemeType = new System.Windows.Forms.ComboBox();
            this.btnLowColor = new System.Windows.Forms.Button();
            this.btnMidColor = new System.Windows.Forms.Button();
            this.btnHighColor = new System.Windows.Forms.Button();
            this.lblLow = new System.Windows.Forms.Label();
            this.lblHigh = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // cmbSchemeType
            // 
            this.cmbSchemeType.FormattingEnabled = true;
            this.cmbSchemeType.Location = new System.Drawing.Point(0, 0);
            this.cmbSchemeType.Name = "cmbSchemeType";
            this.cmbSchemeType.Size = new System.Drawing.Size(203, 24);
            this.cmbSchemeType.TabIndex = 0;
            this.cmbSchemeType.SelectedIndexChanged += new System.EventHandler(this.cmbSchemeType_SelectedIndexChanged);
            // 
            // btnLowColor
            // 
            this.btnLowColor.Location = new System.Drawing.Point(44, 30);
            this.btnLowColor.Name = "btnLowColor";
            this.btnLowColor.Size = new System.Drawing.Size(33, 33);
            this.btnLowColor.TabIndex = 1;
            this.btnLowColor.UseVisualStyleBackColor = true;
            this.btnLowColor.Click += new System.EventHandler(this.btnLowColor_Click);
            // 
            // btnMidColor
            // 
            this.btnMidColor.Location = new System.Drawing.Point(83, 30);
            this.btnMidColor.Name = "btnMidColor";
            this.btnMidColor.Size = new System.Drawing.Size(33, 33);
            this.btnMidColor.TabIndex = 2;
            this.btnMidColor.UseVisualStyleBackColor = true;
            this.btnMidColor.Click += new System.EventHandler(this.btnMidColor_Click);
            // 
            // btnHighColor
            // 
            this.btnHighColor.Location = new System.Drawing.Point(122, 30);
            this.btnHighColor.Name = "btnHighColor";
            this.btnHighColor.Size = new System.Drawing.Size(33, 33);
            this.btnHighColor.TabIndex = 3;
            this.btnHighColor.UseVisualStyleBackColor = true;
            this.btnHighColor.Click += new System.EventHandler(this.btnHighColor_Click);
            // 
            // lblLow
            // 
            this.lblLow.AutoSize = true;
            this.lblLow.Location = new System.Drawing.Point(10, 38);
            this.lblLow.Name = "lblLow";
            this.lblLow.Size = new System.Drawing.Size(28, 17);
            this.lblLow.TabIndex = 4;
            this.lblLow.Text = "low";
            // 
            // lblHigh
            // 
            this.lblHigh.AutoSize = true;
            this.lblHigh.Location = new System.Drawing.Point(161, 38);
            this.lblHigh.Name = "lblHigh";
            this.lblHigh.Size = new System.Drawing.Size(35, 17);
            this.lblHigh.TabIndex = 5;
            this.lblHigh.Text = "high";
            // 
            // ctlColorScheme
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblHigh);
            this.Controls.Add(this.lblLow);
            this.Controls.Add(this.btnHighColor);
            this.Controls.Add(this.btnMidColor);
            this.Controls.Add(this.btnLowColor);
            this.Controls.Add(this.cmbSchemeType);
            this.Name = "ctlColorScheme";
            this.Size = new System.Drawing.Size(207, 72);
            this.Load += new System.EventHandler(this.ctlColorScheme_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblLow;
        private System.Windows.Forms.Label lblHigh;
    }
}
