/*
 * Fixed-size page with an explanatory message, a ProductKeyControl for typing the key, and a label
 * showing an example of the five-group key format.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Talmezo.Common.Licencing.UI
{
    internal class EnterProductKey : UserControl
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label message;
        private ProductKeyControl productKeyControl1;
        private System.Windows.Forms.Label productKeyLabel;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The message text is loaded from this control's resources under "message.Text".
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EnterProductKey));
            this.message = new System.Windows.Forms.Label();
            this.productKeyLabel = new System.Windows.Forms.Label();
            this.productKeyControl1 = new ProductKeyControl();
            this.SuspendLayout();
            // 
            // message
            // 
            this.message.BackColor = System.Drawing.Color.Transparent;
            this.message.Location = new System.Drawing.Point(0, 0);
            this.message.Name = "message";
            this.message.Size = new System.Drawing.Size(326, 69);
            this.message.TabIndex = 5;
            this.message.Text = resources.GetString("message.Text");
            // 
            // productKeyLabel
            // 
            this.productKeyLabel.Location = new System.Drawing.Point(18, 106);
            this.productKeyLabel.Name = "productKeyLabel";
            this.productKeyLabel.Size = new System.Drawing.Size(289, 17);
            this.productKeyLabel.TabIndex = 7;
            this.productKeyLabel.Text = "Example: BG9V5-3RTJM-XBY72-HL23C-Q68GP";
            this.productKeyLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // productKeyControl1
            // 
            this.productKeyControl1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.productKeyControl1.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold);
            this.productKeyControl1.Location = new System.Drawing.Point(19, 81);
            this.productKeyControl1.Name = "productKeyControl1";
            this.productKeyControl1.Size = new System.Drawing.Size(288, 22);
            this.productKeyControl1.TabIndex = 8;
            // 
            // EnterProductKey
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.productKeyControl1);
            this.Controls.Add(this.productKeyLabel);
            this.Controls.Add(this.message);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MaximumSize = new System.Drawing.Size(327, 262);
            this.MinimumSize = new System.Drawing.Size(327, 262);
            this.Name = "EnterProductKey";
            this.Size = new System.Drawing.Size(327, 262);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        public EnterProductKey()
        {
            InitializeComponent();
        }
    }
}
