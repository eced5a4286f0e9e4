/*
 * A nag form that shows a message built from the product name and the signed data, a link whose
 * text is the more-info address, and a count-down Continue button that closes the form with OK.
 * Setting either of the two name properties rebuilds the message, so they can be set in any order.
 * Until both are set, the missing part reads as empty.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;

namespace Talmezo.Common.Licencing.UI
{
    /// <summary>
    /// The nag screen shown when a licence key does not verify. Its Continue button only enables
    /// after a count-down.
    /// </summary>
    internal class SimpleLicenceWarning : Form
    {
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Label messageLabel;
        private System.Windows.Forms.LinkLabel moreInfoLinkLabel;
        private TimedButton continueButton;

        private string licencedProductName;
        private string signedData;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// With ControlBox off, the window has no close box, and Continue, which is also the accept
        /// button, closes the form with OK.
        /// </summary>
        private void InitializeComponent()
        {
            this.messageLabel = new System.Windows.Forms.Label();
            this.moreInfoLinkLabel = new System.Windows.Forms.LinkLabel();
            this.continueButton = new TimedButton();
            this.SuspendLayout();
            // 
            // messageLabel
            // 
            this.messageLabel.Location = new System.Drawing.Point(12, 12);
            this.messageLabel.Name = "messageLabel";
            this.messageLabel.Size = new System.Drawing.Size(360, 60);
            this.messageLabel.TabIndex = 0;
            // 
            // moreInfoLinkLabel
            // 
            this.moreInfoLinkLabel.Location = new System.Drawing.Point(12, 80);
            this.moreInfoLinkLabel.Name = "moreInfoLinkLabel";
            this.moreInfoLinkLabel.Size = new System.Drawing.Size(360, 17);
            this.moreInfoLinkLabel.TabIndex = 1;
            this.moreInfoLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.moreInfoLinkLabel_LinkClicked);
            // 
            // continueButton
            // 
            this.continueButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.continueButton.Location = new System.Drawing.Point(269, 110);
            this.continueButton.Name = "continueButton";
            this.continueButton.Size = new System.Drawing.Size(103, 26);
            this.continueButton.TabIndex = 2;
            this.continueButton.Text = "Continue";
            // 
            // SimpleLicenceWarning
            // 
            this.AcceptButton = this.continueButton;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(384, 160);
            this.ControlBox = false;
            this.Controls.Add(this.messageLabel);
            this.Controls.Add(this.moreInfoLinkLabel);
            this.Controls.Add(this.continueButton);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "SimpleLicenceWarning";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Licence";
            this.ResumeLayout(false);
        }

        public SimpleLicenceWarning()
        {
            InitializeComponent();
        }

        private void UpdateMessage()
        {
            // A null field concatenates as an empty string, so this never throws before both
            // properties are set.
            messageLabel.Text = licencedProductName + " is not licensed for " + signedData + ".";
        }

        private void moreInfoLinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Passes the link label's text, the value set through MoreInfoUrl, to Process.Start.
            Process.Start(moreInfoLinkLabel.Text);
        }

        /// <summary>
        /// Gets or sets the name of the product the licence is for.
        /// </summary>
        public string LicencedProductName
        {
            get { return licencedProductName; }
            set { licencedProductName = value; UpdateMessage(); }
        }

        /// <summary>
        /// Gets or sets the data the licence key was signed for.
        /// </summary>
        public string SignedData
        {
            get { return signedData; }
            set { signedData = value; UpdateMessage(); }
        }

        /// <summary>
        /// Gets or sets the address offered for more information.
        /// </summary>
        public string MoreInfoUrl
        {
            get { return moreInfoLinkLabel.Text; }
            set { moreInfoLinkLabel.Text = value; }
        }
    }
}
