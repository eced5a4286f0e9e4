/*
 * Provides a fixed-size wizard dialog that forwards Next and Previous clicks to virtual hooks for
 * derived pages to override, while Cancel closes the dialog through its DialogResult and has no
 * hook. Derived pages drive navigation by overriding those hooks and calling SetButtonStatus to
 * enable or disable the two navigation buttons.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Talmezo.Common.Licencing.UI
{
    /// <summary>
    /// Base form for the activation wizard pages. It owns the Previous, Next and Cancel buttons and
    /// passes button clicks to the virtual hooks that subclasses override.
    /// </summary>
    internal class ActivationWizardBase : Form
    {
        private System.ComponentModel.IContainer components;

        private Button nextButton;
        private Button cancelButton;
        private Button previousButton;

        public ActivationWizardBase()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Derived pages call this whenever they change stage, so the Previous and Next buttons
        /// match the page now shown.
        /// </summary>
        protected void SetButtonStatus(bool previousEnabled, bool nextEnabled)
        {
            previousButton.Enabled = previousEnabled;
            nextButton.Enabled = nextEnabled;
        }

        /// <summary>
        /// Called when Next is clicked, or when Enter is pressed, because Next is the form's
        /// AcceptButton. The base implementation does nothing.
        /// </summary>
        protected virtual void OnNextClicked()
        {
        }

        /// <summary>
        /// Called when Previous is clicked. Unlike Next it is not the AcceptButton, so Enter never
        /// reaches it, but its Alt+P mnemonic still does.
        /// </summary>
        protected virtual void OnPreviousClicked()
        {
        }

        private void nextButton_Click(object sender, EventArgs e)
        {
            OnNextClicked();
        }

        private void previousButton_Click(object sender, EventArgs e)
        {
            OnPreviousClicked();
        }

        #region Windows Form Designer generated code

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Tab order runs Next, Cancel, Previous. With AutoScaleMode None, the 543 by 394 client
        /// area and the button positions stay in pixels whatever the system DPI.
        /// </summary>
        private void InitializeComponent()
        {
            this.nextButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.previousButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            //
            // nextButton
            //
            this.nextButton.Location = new System.Drawing.Point(319, 356);
            this.nextButton.Name = "nextButton";
            this.nextButton.Size = new System.Drawing.Size(103, 26);
            this.nextButton.TabIndex = 0;
            this.nextButton.Text = "&Next  >>";
            this.nextButton.Click += new System.EventHandler(this.nextButton_Click);
            //
            // cancelButton
            //
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(428, 356);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(103, 26);
            this.cancelButton.TabIndex = 1;
            this.cancelButton.Text = "&Cancel";
            //
            // previousButton
            //
            this.previousButton.Location = new System.Drawing.Point(210, 356);
            this.previousButton.Name = "previousButton";
            this.previousButton.Size = new System.Drawing.Size(103, 26);
            this.previousButton.TabIndex = 2;
            this.previousButton.Text = "<<  &Previous";
            this.previousButton.Click += new System.EventHandler(this.previousButton_Click);
            //
            // ActivationWizardBase
            //
            this.AcceptButton = this.nextButton;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackgroundImage = global::Talmezo.Common.Licencing.Properties.Resources.ActivationBg;
            this.BackgroundImageLayout = ImageLayout.None;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(543, 394);
            this.Controls.Add(this.previousButton);
            this.Controls.Add(this.nextButton);
            this.Controls.Add(this.cancelButton);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ActivationWizardBase";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Activation";
            this.ResumeLayout(false);
        }
    }
}
