/*
 * Activation wizard built on ActivationWizardBase, with two pages placed at the same spot.
 * NavigateToStage hides both pages, shows the one for the stage, sets the wizard buttons and
 * records currentStage. Next on the welcome stage moves to the automatic or manual stage according
 * to the radio choice, and Previous from either returns to welcome. Both of those stages show the
 * product key page.
 */
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace Talmezo.Common.Licencing.UI
{
    internal class RequiresActivation : ActivationWizardBase
    {

        protected enum Stages
        {
            FirstTimeWelcome = 0,
            FirstTimeAutomatic = 100,
            FirstTimeManual = 200,
        }

        System.ComponentModel.IContainer components;
        ActivationMethod activationMethod;
        EnterProductKey enterProductKey;
        /// <summary>
        /// Holds FirstTimeWelcome (0) until the constructor navigates.
        /// </summary>
        Stages currentStage;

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
            this.activationMethod = new ActivationMethod();
            this.enterProductKey = new EnterProductKey();
            this.SuspendLayout();
            //
            // activationMethod
            //
            this.activationMethod.BackColor = System.Drawing.Color.Transparent;
            this.activationMethod.Caption = "This software requires activation before you can use it.  ";
            this.activationMethod.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.activationMethod.Location = new System.Drawing.Point(201, 75);
            this.activationMethod.MaximumSize = new System.Drawing.Size(327, 262);
            this.activationMethod.MinimumSize = new System.Drawing.Size(327, 262);
            this.activationMethod.Name = "activationMethod";
            this.activationMethod.Size = new System.Drawing.Size(327, 262);
            this.activationMethod.TabIndex = 6;            
            //
            // enterProductKey
            //
            this.enterProductKey.BackColor = System.Drawing.Color.Transparent;
            this.enterProductKey.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.enterProductKey.Location = new System.Drawing.Point(201, 75);
            this.enterProductKey.MaximumSize = new System.Drawing.Size(327, 262);
            this.enterProductKey.MinimumSize = new System.Drawing.Size(327, 262);
            this.enterProductKey.Name = "enterProductKey";
            this.enterProductKey.Size = new System.Drawing.Size(327, 262);
            this.enterProductKey.TabIndex = 7;            
            // RequiresActivation
            //
            this.ClientSize = new System.Drawing.Size(543, 394);
            this.Controls.Add(this.enterProductKey);
            this.Controls.Add(this.activationMethod);
            this.Name = "RequiresActivation";
            this.Controls.SetChildIndex(this.activationMethod, 0);
            this.Controls.SetChildIndex(this.enterProductKey, 0);
            this.ResumeLayout(false);
        }

        public RequiresActivation()
            : this("[Requires activation message]")
        {
        }

        public RequiresActivation(string requiresActivationMessage)
            : base()
        {
            InitializeComponent();
            activationMethod.Caption = requiresActivationMessage;
            // Must come after InitializeComponent, because navigation sets Visible on the pages
            // that InitializeComponent creates.
            NavigateToStage(Stages.FirstTimeWelcome);
        }

        protected void NavigateToStage(Stages stage)
        {
            activationMethod.Visible = false;
            enterProductKey.Visible = false;
            // A stage without a case leaves both pages hidden and the buttons unchanged, but is
            // still stored in currentStage.
            switch (stage)
            {
                case Stages.FirstTimeWelcome:
                    activationMethod.Visible = true;
                    SetButtonStatus(false, true);
                    break;
                case Stages.FirstTimeAutomatic:
                    enterProductKey.Visible = true;
                    SetButtonStatus(true, false);
                    break;
                case Stages.FirstTimeManual:
                    enterProductKey.Visible = true;
                    SetButtonStatus(true, false);
                    break;
            }
            currentStage = stage;
        }

        protected override void OnNextClicked()
        {
            // Next does nothing on any stage other than welcome.
            switch (currentStage)
            {
                case Stages.FirstTimeWelcome:
                    if (activationMethod.IsAutomaticActivation)
                    {
                        NavigateToStage(Stages.FirstTimeAutomatic);
                    }
                    else
                    {
                        NavigateToStage(Stages.FirstTimeManual);
                    }
                    break;

            }
        }

        protected override void OnPreviousClicked()
        {
            // Previous on the welcome stage does nothing.
            switch (currentStage)
            {
                case Stages.FirstTimeAutomatic:
                case Stages.FirstTimeManual:
                    NavigateToStage(Stages.FirstTimeWelcome);
                    break;
            }
        }
    }
}
