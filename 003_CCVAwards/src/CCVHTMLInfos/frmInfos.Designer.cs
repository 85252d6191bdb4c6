namespace CCVHTMLInfos
{
    partial class frmInfos
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.cbClose = new System.Windows.Forms.Button();
            this.webInfos = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // cbClose
            // 
            this.cbClose.Location = new System.Drawing.Point(210, 240);
            this.cbClose.Name = "cbClose";
            this.cbClose.Size = new System.Drawing.Size(70, 21);
            this.cbClose.TabIndex = 0;
            this.cbClose.Text = "Close";
            this.cbClose.UseVisualStyleBackColor = true;
            this.cbClose.Visible = false;
            this.cbClose.Click += new System.EventHandler(this.cbClose_Click);
            // 
            // webInfos
            // 
            this.webInfos.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.webInfos.Location = new System.Drawing.Point(3, 5);
            this.webInfos.MinimumSize = new System.Drawing.Size(20, 20);
            this.webInfos.Name = "webInfos";
            this.webInfos.Size = new System.Drawing.Size(286, 285);
            this.webInfos.TabIndex = 1;
            this.webInfos.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.webInfos_Navigating);
            // 
            // frmInfos
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 291);
            this.ControlBox = false;
            this.Controls.Add(this.webInfos);
            this.Controls.Add(this.cbClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmInfos";
            this.Text = "Awards";
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.Button cbClose;
        private System.Windows.Forms.WebBrowser webInfos;
    }
}
