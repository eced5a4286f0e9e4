namespace Talmezo.Common.ExceptionReporting
{
    partial class ExceptionReportingForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExceptionReportingForm));
            this.headingLabel = new System.Windows.Forms.Label();
            this.restartSoftware = new System.Windows.Forms.CheckBox();
            this.pleaseTellLabel = new System.Windows.Forms.Label();
            this.errorReportLabel = new System.Windows.Forms.Label();
            this.tellMeMoreLink = new System.Windows.Forms.LinkLabel();
            this.sendReportButton = new System.Windows.Forms.Button();
            this.dontSendReportButton = new System.Windows.Forms.Button();
            this.userMessageTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // headingLabel
            // 
            this.headingLabel.BackColor = System.Drawing.Color.White;
            this.headingLabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.headingLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.headingLabel.ForeColor = System.Drawing.Color.Black;
            this.headingLabel.Location = new System.Drawing.Point(0, 0);
            this.headingLabel.Margin = new System.Windows.Forms.Padding(0);
            this.headingLabel.Name = "headingLabel";
            this.headingLabel.Padding = new System.Windows.Forms.Padding(16, 2, 48, 2);
            this.headingLabel.Size = new System.Drawing.Size(476, 54);
            this.headingLabel.TabIndex = 0;
            this.headingLabel.Text = "[System Name] has encountered a problem and needs to close.  We are sorry for the inconvenience.";
            this.headingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // restartSoftware
            // 
            this.restartSoftware.AutoSize = true;
            this.restartSoftware.Checked = true;
            this.restartSoftware.CheckState = System.Windows.Forms.CheckState.Checked;
            this.restartSoftware.Location = new System.Drawing.Point(22, 70);
            this.restartSoftware.Name = "restartSoftware";
            this.restartSoftware.Size = new System.Drawing.Size(137, 17);
            this.restartSoftware.TabIndex = 1;
            this.restartSoftware.Text = "&Restart [System Name].";
            // 
            // pleaseTellLabel
            // 
            this.pleaseTellLabel.AutoSize = true;
            this.pleaseTellLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pleaseTellLabel.Location = new System.Drawing.Point(20, 98);
            this.pleaseTellLabel.Name = "pleaseTellLabel";
            this.pleaseTellLabel.Size = new System.Drawing.Size(265, 13);
            this.pleaseTellLabel.TabIndex = 2;
            this.pleaseTellLabel.Text = "Please tell [Manufacturer] about this problem.";
            // 
            // errorReportLabel
            // 
            this.errorReportLabel.Location = new System.Drawing.Point(20, 122);
            this.errorReportLabel.Name = "errorReportLabel";
            this.errorReportLabel.Size = new System.Drawing.Size(435, 81);
            this.errorReportLabel.TabIndex = 3;
            this.errorReportLabel.Text = resources.GetString("errorReportLabel.Text");
            // 
            // tellMeMoreLink
            // 
            this.tellMeMoreLink.AutoSize = true;
            this.tellMeMoreLink.Location = new System.Drawing.Point(21, 210);
            this.tellMeMoreLink.Name = "tellMeMoreLink";
            this.tellMeMoreLink.Size = new System.Drawing.Size(268, 13);
            this.tellMeMoreLink.TabIndex = 4;
            this.tellMeMoreLink.TabStop = true;
            this.tellMeMoreLink.Text = "Click here to learn more about what the report contains.";
            this.tellMeMoreLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.tellMeMoreLink_LinkClicked);
            // 
            // sendReportButton
            // 
            this.sendReportButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.sendReportButton.Location = new System.Drawing.Point(217, 234);
            this.sendReportButton.Name = "sendReportButton";
            this.sendReportButton.Size = new System.Drawing.Size(116, 24);
            this.sendReportButton.TabIndex = 5;
            this.sendReportButton.Text = "&Send Report";
            // 
            // dontSendReportButton
            // 
            this.dontSendReportButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.dontSendReportButton.Location = new System.Drawing.Point(339, 234);
            this.dontSendReportButton.Name = "dontSendReportButton";
            this.dontSendReportButton.Size = new System.Drawing.Size(116, 24);
            this.dontSendReportButton.TabIndex = 6;
            this.dontSendReportButton.Text = "&Don't Send";
            // 
            // userMessageTextBox
            // 
            this.userMessageTextBox.AcceptsReturn = true;
            this.userMessageTextBox.Location = new System.Drawing.Point(22, 272);
            this.userMessageTextBox.Multiline = true;
            this.userMessageTextBox.Name = "userMessageTextBox";
            this.userMessageTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.userMessageTextBox.Size = new System.Drawing.Size(433, 75);
            this.userMessageTextBox.TabIndex = 7;
            this.userMessageTextBox.Text = "(if you want to leave more information, please enter details of what you were trying to do here)";
            this.userMessageTextBox.Enter += new System.EventHandler(this.userMessageTextBox_Enter);
            // 
            // ExceptionReportingForm
            // 
            this.AcceptButton = this.sendReportButton;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.dontSendReportButton;
            this.ClientSize = new System.Drawing.Size(476, 368);
            this.Controls.Add(this.userMessageTextBox);
            this.Controls.Add(this.dontSendReportButton);
            this.Controls.Add(this.sendReportButton);
            this.Controls.Add(this.tellMeMoreLink);
            this.Controls.Add(this.errorReportLabel);
            this.Controls.Add(this.pleaseTellLabel);
            this.Controls.Add(this.restartSoftware);
            this.Controls.Add(this.headingLabel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ExceptionReportingForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "[System Name] Exception Reporting";
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.ExceptionReporting_Paint);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label headingLabel;
        private System.Windows.Forms.Label pleaseTellLabel;
        private System.Windows.Forms.Label errorReportLabel;
        private System.Windows.Forms.LinkLabel tellMeMoreLink;
        private System.Windows.Forms.Button sendReportButton;
        private System.Windows.Forms.Button dontSendReportButton;
        private System.Windows.Forms.CheckBox restartSoftware;
        private System.Windows.Forms.TextBox userMessageTextBox;
    }
}
