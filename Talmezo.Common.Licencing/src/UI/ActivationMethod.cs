/*
 * Fixed-size page that asks how to activate, with a caption label, a question and two radio
 * buttons; the Internet option is checked initially. Caption replaces the label text, and
 * IsAutomaticActivation reports the choice.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Talmezo.Common.Licencing.UI
{
    internal class ActivationMethod : UserControl
    {
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.RadioButton activateManuallyRadioButton;
        private System.Windows.Forms.RadioButton activateOverInternetRadioButton;
        private System.Windows.Forms.Label methodLabel;
        private System.Windows.Forms.Label requiresActivationLabel;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.activateManuallyRadioButton = new System.Windows.Forms.RadioButton();
            this.activateOverInternetRadioButton = new System.Windows.Forms.RadioButton();
            this.methodLabel = new System.Windows.Forms.Label();
            this.requiresActivationLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // activateManuallyRadioButton
            // 
            this.activateManuallyRadioButton.AutoSize = true;
            this.activateManuallyRadioButton.BackColor = System.Drawing.Color.Transparent;
            this.activateManuallyRadioButton.Location = new System.Drawing.Point(23, 137);
            this.activateManuallyRadioButton.Name = "activateManuallyRadioButton";
            this.activateManuallyRadioButton.Padding = new System.Windows.Forms.Padding(1);
            this.activateManuallyRadioButton.Size = new System.Drawing.Size(108, 19);
            this.activateManuallyRadioButton.TabIndex = 7;
            this.activateManuallyRadioButton.TabStop = false;
            this.activateManuallyRadioButton.Text = "Activate manually";
            this.activateManuallyRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.activateManuallyRadioButton.UseVisualStyleBackColor = false;
            // 
            // activateOverInternetRadioButton
            // 
            this.activateOverInternetRadioButton.AutoSize = true;
            this.activateOverInternetRadioButton.BackColor = System.Drawing.Color.Transparent;
            this.activateOverInternetRadioButton.Checked = true;
            this.activateOverInternetRadioButton.Location = new System.Drawing.Point(23, 102);
            this.activateOverInternetRadioButton.Name = "activateOverInternetRadioButton";
            this.activateOverInternetRadioButton.Padding = new System.Windows.Forms.Padding(1);
            this.activateOverInternetRadioButton.Size = new System.Drawing.Size(209, 19);
            this.activateOverInternetRadioButton.TabIndex = 6;
            this.activateOverInternetRadioButton.Text = "Activate immediately over the Internet";
            this.activateOverInternetRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.activateOverInternetRadioButton.UseVisualStyleBackColor = false;
            // 
            // methodLabel
            // 
            this.methodLabel.AutoSize = true;
            this.methodLabel.BackColor = System.Drawing.Color.Transparent;
            this.methodLabel.Location = new System.Drawing.Point(-1, 72);
            this.methodLabel.Name = "methodLabel";
            this.methodLabel.Size = new System.Drawing.Size(214, 13);
            this.methodLabel.TabIndex = 5;
            this.methodLabel.Text = "How would you like to activate this product?";
            // 
            // requiresActivationLabel
            // 
            this.requiresActivationLabel.BackColor = System.Drawing.Color.Transparent;
            this.requiresActivationLabel.Location = new System.Drawing.Point(-1, 0);
            this.requiresActivationLabel.Name = "requiresActivationLabel";
            this.requiresActivationLabel.Size = new System.Drawing.Size(326, 59);
            this.requiresActivationLabel.TabIndex = 4;
            this.requiresActivationLabel.Text = "This software requires activation before you can use it.  ";
            // 
            // ActivationMethod
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.activateManuallyRadioButton);
            this.Controls.Add(this.activateOverInternetRadioButton);
            this.Controls.Add(this.methodLabel);
            this.Controls.Add(this.requiresActivationLabel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MaximumSize = new System.Drawing.Size(327, 262);
            this.MinimumSize = new System.Drawing.Size(327, 262);
            this.Name = "ActivationMethod";
            this.Size = new System.Drawing.Size(327, 262);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        public ActivationMethod()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Both radio buttons sit in this control, so checking one clears the other; false
        /// therefore means the manual option is selected.
        /// </summary>
        public bool IsAutomaticActivation
        {
            get { return activateOverInternetRadioButton.Checked; }
        }

        public string Caption
        {
            get { return requiresActivationLabel.Text; }
            set { requiresActivationLabel.Text = value; } 
        }
    }
}
