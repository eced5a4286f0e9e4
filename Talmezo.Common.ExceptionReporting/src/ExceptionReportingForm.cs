/*
 * Shows the dialog that asks whether to send an exception report and whether to restart, with its
 * texts built from resource formats filled with the product or company name. ReportException reads
 * the dialog result, RestartSoftware and UserMessage after ShowDialog returns. The link opens
 * ExceptionReportDetailsForm with the report and the current text of the message box.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Talmezo.Common.ExceptionReporting.Properties;

namespace Talmezo.Common.ExceptionReporting
{
	internal partial class ExceptionReportingForm : Form
	{
        /// <summary>
        /// Must match the designer's initial text, because UserMessage and userMessageTextBox_Enter
        /// both compare against it. A typed message equal to it counts as no message.
        /// </summary>
        private const string USER_MESSAGE_DEFAULT = "(if you want to leave more information, please enter details of what you were trying to do here)";
		private string reportDetails;
        private ExceptionReporterSettings settings;
		
		public ExceptionReportingForm() : this(new ExceptionReporterSettings(), "")
		{
		}

        public ExceptionReportingForm(ExceptionReporterSettings settings, string errorLog)
		{
            this.settings = settings;
            InitializeComponent();
            this.Text = string.Format(Thread.CurrentThread.CurrentUICulture, Resources.UI_EXCEPTION_FORM_TITLE, this.settings.ProductName);
            headingLabel.Text = string.Format(Thread.CurrentThread.CurrentUICulture, Resources.UI_EXCEPTION_FORM_HEADING, this.settings.ProductName);
            restartSoftware.Text = string.Format(Thread.CurrentThread.CurrentUICulture, Resources.UI_EXCEPTION_FORM_RESTART, this.settings.ProductName);
            // When the box is hidden, RestartSoftware still returns the fixed choice, because
            // Checked is set from the option on the next line whether the box is visible or not.
            restartSoftware.Visible = this.settings.RestartOption == ExceptionReporterSettings.RestartOptions.AskUser;
            restartSoftware.Checked = this.settings.RestartOption != ExceptionReporterSettings.RestartOptions.NeverRestart;
            pleaseTellLabel.Text = string.Format(Thread.CurrentThread.CurrentUICulture, Resources.UI_EXCEPTION_FORM_PLEASE_TELL, this.settings.CompanyName);
            errorReportLabel.Text = string.Format(Thread.CurrentThread.CurrentUICulture, Resources.UI_EXCEPTION_FORM_REPORT, this.settings.ProductName);
            tellMeMoreLink.Text = Resources.UI_EXCEPTION_FORM_LINK;
            tellMeMoreLink.Visible = this.settings.OfferTellMeMoreLink;
            sendReportButton.Text = Resources.UI_EXCEPTION_FORM_SENDREPORT;
            dontSendReportButton.Text = Resources.UI_EXCEPTION_FORM_DONTSEND;
            if (!settings.AllowUserMessage)
            {
                userMessageTextBox.Visible = false;
                // Shrinks the client area so it ends where the hidden box began. At the designer
                // sizes, 476 by 368 becomes 476 by 272.
                this.ClientSize = new Size(this.ClientSize.Width, userMessageTextBox.Top);
            }
            else
            {
                userMessageTextBox.Text = USER_MESSAGE_DEFAULT;
            }
            reportDetails = errorLog;
		}

        public bool RestartSoftware
        {
            get { return restartSoftware.Checked; }
        }

        /// <summary>
        /// Returns the box's text, or "" while it holds the placeholder or user messages are off,
        /// so only what the user typed is reported.
        /// </summary>
        public string UserMessage
        {
            get { return settings.AllowUserMessage && userMessageTextBox.Text != USER_MESSAGE_DEFAULT ? userMessageTextBox.Text : ""; }
        }

        #region Event methods

        private void ExceptionReporting_Paint(object sender, PaintEventArgs e)
        {
            // Draw a two-tone horizontal line just below the heading label.
            using (Pen pen = new Pen(SystemColors.ButtonShadow, 1))
            using (Pen pen2 = new Pen(SystemColors.ButtonHighlight, 1))
            {
                e.Graphics.DrawLine(pen, 0, headingLabel.Height, Width, headingLabel.Height);
                e.Graphics.DrawLine(pen2, 0, headingLabel.Height + 1, Width, headingLabel.Height + 1);
            }
        }

        private void tellMeMoreLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Passes the box text as it stands, including the placeholder if the user hasn't
            // touched the box.
            using (ExceptionReportDetailsForm f = new ExceptionReportDetailsForm(settings, reportDetails, userMessageTextBox.Text))
            {
                f.ShowDialog();
            }
        }
        #endregion

        private void userMessageTextBox_Enter(object sender, EventArgs e)
        {
            // Clears the placeholder on focus so typed text doesn't run into it. Any other text is
            // kept as it is.
            if (userMessageTextBox.Text == USER_MESSAGE_DEFAULT)
                userMessageTextBox.Text = "";
        }
    }
}
