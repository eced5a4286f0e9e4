namespace Talmezo.Common.ExceptionReporting
{
    partial class ExceptionReportDetailsForm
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
            this.explainLabel = new System.Windows.Forms.Label();
            this.reportContentsTextbox = new System.Windows.Forms.TextBox();
            this.bottomPanel = new System.Windows.Forms.Panel();
            this.closeButton = new System.Windows.Forms.Button();
            this.dataCollectionPolicyLabel = new System.Windows.Forms.LinkLabel();
            this.bottomPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // explainLabel
            // 
            this.explainLabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.explainLabel.Location = new System.Drawing.Point(6, 6);
            this.explainLabel.Name = "explainLabel";
            this.explainLabel.Size = new System.Drawing.Size(439, 44);
            this.explainLabel.TabIndex = 0;
            this.explainLabel.Text = "The data which we collect will only be used to fix the problem.  We do not collect your name, email address or other personal information.  The exact report sent to Talmezo is shown below.";
            // 
            // reportContentsTextbox
            // 
            this.reportContentsTextbox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.reportContentsTextbox.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.reportContentsTextbox.Location = new System.Drawing.Point(6, 50);
            this.reportContentsTextbox.Multiline = true;
            this.reportContentsTextbox.Name = "reportContentsTextbox";
            this.reportContentsTextbox.ReadOnly = true;
            this.reportContentsTextbox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.reportContentsTextbox.Size = new System.Drawing.Size(439, 163);
            this.reportContentsTextbox.TabIndex = 1;
            this.reportContentsTextbox.WordWrap = false;
            // 
            // bottomPanel
            // 
            this.bottomPanel.Controls.Add(this.closeButton);
            this.bottomPanel.Controls.Add(this.dataCollectionPolicyLabel);
            this.bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.bottomPanel.Location = new System.Drawing.Point(6, 213);
            this.bottomPanel.Name = "bottomPanel";
            this.bottomPanel.Padding = new System.Windows.Forms.Padding(6, 6, 12, 6);
            this.bottomPanel.Size = new System.Drawing.Size(439, 33);
            this.bottomPanel.TabIndex = 4;
            // 
            // closeButton
            // 
            this.closeButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.closeButton.Dock = System.Windows.Forms.DockStyle.Right;
            this.closeButton.Location = new System.Drawing.Point(342, 6);
            this.closeButton.Name = "closeButton";
            this.closeButton.Size = new System.Drawing.Size(85, 21);
            this.closeButton.TabIndex = 5;
            this.closeButton.Text = "&Close";
            // 
            // dataCollectionPolicyLabel
            // 
            this.dataCollectionPolicyLabel.AutoSize = true;
            this.dataCollectionPolicyLabel.Dock = System.Windows.Forms.DockStyle.Left;
            this.dataCollectionPolicyLabel.Location = new System.Drawing.Point(6, 6);
            this.dataCollectionPolicyLabel.Name = "dataCollectionPolicyLabel";
            this.dataCollectionPolicyLabel.Size = new System.Drawing.Size(279, 13);
            this.dataCollectionPolicyLabel.TabIndex = 4;
            this.dataCollectionPolicyLabel.TabStop = true;
            this.dataCollectionPolicyLabel.Text = "Click here to learn more about our Data Collection Policy.";
            this.dataCollectionPolicyLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.dataCollectionPolicyLabel_LinkClicked);
            // 
            // ExceptionReportDetailsForm
            // 
            this.AcceptButton = this.closeButton;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.closeButton;
            this.ClientSize = new System.Drawing.Size(451, 252);
            this.Controls.Add(this.reportContentsTextbox);
            this.Controls.Add(this.bottomPanel);
            this.Controls.Add(this.explainLabel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ExceptionReportDetailsForm";
            this.Padding = new System.Windows.Forms.Padding(6);
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "[System Name] Error Report Details";
            this.bottomPanel.ResumeLayout(false);
            this.bottomPanel.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label explainLabel;
        private System.Windows.Forms.TextBox reportContentsTextbox;
        private System.Windows.Forms.Panel bottomPanel;
        private System.Windows.Forms.Button closeButton;
        private System.Windows.Forms.LinkLabel dataCollectionPolicyLabel;
    }
}
