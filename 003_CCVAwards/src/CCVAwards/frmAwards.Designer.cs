namespace CCVAwards
{
    partial class frmAwards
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
            this.treeAwards = new System.Windows.Forms.TreeView();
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
            // treeAwards
            // 
            this.treeAwards.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.treeAwards.Cursor = System.Windows.Forms.Cursors.Hand;
            this.treeAwards.HotTracking = true;
            this.treeAwards.Location = new System.Drawing.Point(2, 2);
            this.treeAwards.Margin = new System.Windows.Forms.Padding(0);
            this.treeAwards.Name = "treeAwards";
            this.treeAwards.ShowNodeToolTips = true;
            this.treeAwards.ShowPlusMinus = false;
            this.treeAwards.ShowRootLines = false;
            this.treeAwards.Size = new System.Drawing.Size(286, 271);
            this.treeAwards.TabIndex = 1;
            this.treeAwards.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.treeAwards_NodeMouseClick);
            // 
            // frmAwards
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 277);
            this.ControlBox = false;
            this.Controls.Add(this.treeAwards);
            this.Controls.Add(this.cbClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmAwards";
            this.Text = "Awards";
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.Button cbClose;
        private System.Windows.Forms.TreeView treeAwards;
    }
}
