using System;
using System.Windows.Forms;
using Talmezo.Common.ExceptionReporting.Properties;
using System.Diagnostics;
using System.Threading;

namespace Talmezo.Common.ExceptionReporting
{
	internal partial class ExceptionReportDetailsForm : Form
	{
        private ExceptionReporterSettings settings;

        public ExceptionReportDetailsForm()
			: this(new ExceptionReporterSettings(), "[LOG]","")
		{
		}


        public ExceptionReportDetailsForm(ExceptionReporterSettings settings, string log, string userMsgText)
		{
            this.settings = settings;
			InitializeComponent();
			// Product name fills the title placeholder; company name fills the heading placeholder
			// on the next line.
			Text = string.Format(Thread.CurrentThread.CurrentUICulture, Resources.UI_EXCEPTION_REPORT_TITLE, this.settings.ProductName);
            explainLabel.Text = string.Format(Thread.CurrentThread.CurrentUICulture, Resources.UI_EXCEPTION_REPORT_HEADING, this.settings.CompanyName);
            // Only an exact "<userMsg>[none entered]</userMsg>" fragment in the log gets the typed
            // message; with any other text there the log is shown unchanged. Angle brackets in the
            // message are escaped, so "a<b" appears as "a&lt;b".
            reportContentsTextbox.Text = log.Replace("<userMsg>[none entered]</userMsg>", "<userMsg>" + userMsgText.Replace("<", "&lt;").Replace(">", "&gt;") + "</userMsg>");
		}

        private void dataCollectionPolicyLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
             // Hands the configured link to the shell, which opens it with the program registered
             // for that kind of address.
             Process.Start(settings.DataCollectionPolicyLink);
        }
	}
}
