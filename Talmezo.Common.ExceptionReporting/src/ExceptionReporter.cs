/*
 * Turns a program's unhandled exceptions into an XML report that the user may send.
 * AttachExceptionHandler stores an ExceptionReporterSettings on the single ExceptionReporter and
 * subscribes it to Windows Forms thread exceptions and AppDomain unhandled exceptions. Both events
 * go to ReportException, which builds the report with CreateReport (using
 * Logger.SerializeException for the exception chain), hides open forms if asked, shows
 * ExceptionReportingForm and, on Send, posts the report through SendReport before restarting or
 * exiting. The settings drive form texts, control visibility, restart behaviour and the submission
 * address, so AttachExceptionHandler has to run before any report is made.
 * Logger.ServiceLogException writes the same exception XML to a TraceSource.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Talmezo.Common;
using System.Globalization;
using System.Xml;
using System.IO;
using System.Windows.Forms;
using Talmezo.Common.ExceptionReporting.Properties;
using System.Web;
using Talmezo.Common.Licencing;
using System.Diagnostics;
using System.Net;
using System.Threading;

namespace Talmezo.Common.ExceptionReporting
{
	/// <summary>
	/// Holds the choices that the reporter and both forms read. The constructor gives every field a
	/// default, with AllowUserMessage off and RestartOption set to AskUser.
	/// </summary>
	[Serializable]
	public class ExceptionReporterSettings
	{
		/// <summary>
		/// Drives the restart box: NeverRestart hides it unchecked, AlwaysRestart hides it checked,
		/// and AskUser shows it checked, so the program restarts unless the user clears it.
		/// </summary>
		public enum RestartOptions { NeverRestart, AskUser, AlwaysRestart };

        private string productName;
        private string companyName;
        private string submissionUrl;
		private bool hideOpenForms;
        private RestartOptions restartOption;
        private bool allowUserMessageInResponse;
        private bool offerTellMeMoreLink;
        private string dataCollectionPolicyLink;
        private string licenceSignature;
        /// <summary>
        /// Created once and never replaced. CustomData returns this same dictionary, so callers add
        /// entries to it, and CreateReport writes each pair as a datum element in the dictionary's
        /// enumeration order.
        /// </summary>
        private Dictionary<string, string> customData = new Dictionary<string,string>();
        /// <summary>
        /// Decides both whether ExceptionReportingForm shows the message box and whether SendReport
        /// puts the typed text into the report.
        /// </summary>
        private bool allowUserMessage;

        public ExceptionReporterSettings()
        {
            allowUserMessageInResponse = true;
            companyName = "[SAMPLE COMPANY NAME]";
            dataCollectionPolicyLink = "http://127.0.0.1/exceptionreporting/datacollectionpolicy.htm";
            hideOpenForms = true;
            licenceSignature = "0000-0000-0000-0000";
            offerTellMeMoreLink = true;
            productName = "[SAMPLE PRODUCT NAME]";
            restartOption = RestartOptions.AskUser;
            submissionUrl = "http://127.0.0.1/exceptionreporting/submitreport.asp";
            allowUserMessage = false;
        }

        [System.Xml.Serialization.XmlIgnore]
        public string LicenceSignature
        {
            get { return licenceSignature; }
            set { licenceSignature = value; }
        }

        [System.Xml.Serialization.XmlIgnore]
        public string DataCollectionPolicyLink
        {
            get { return dataCollectionPolicyLink; }
            set { dataCollectionPolicyLink = value; }
        }

        [System.Xml.Serialization.XmlIgnore]
        public bool OfferTellMeMoreLink
        {
            get { return offerTellMeMoreLink; }
            set { offerTellMeMoreLink = value; }
        }

        /// <summary>
        /// Decides only whether ReportException shows a non-empty server reply in a message box; it
        /// has no effect on the user's own message.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool AllowUserMessageInResponse
        {
            get { return allowUserMessageInResponse; }
            set { allowUserMessageInResponse = value; }
        }

        [System.Xml.Serialization.XmlIgnore]
		public RestartOptions RestartOption
		{
			get { return restartOption; }
			set { restartOption = value; }
		}

        [System.Xml.Serialization.XmlIgnore]
		public bool HideOpenForms
		{
			get { return hideOpenForms; }
			set { hideOpenForms = value; }
		}

        [System.Xml.Serialization.XmlIgnore]
		public string ProductName
		{
			get { return productName; }
			set { productName = value; }
		}

        [System.Xml.Serialization.XmlIgnore]
		public string CompanyName
		{
			get { return companyName; }
			set { companyName = value; }
		}

        [System.Xml.Serialization.XmlIgnore]
        public string SubmissionUrl
        {
            get { return submissionUrl; }
            set { submissionUrl = value; }
        }

        [System.Xml.Serialization.XmlIgnore]
        public Dictionary<string, string> CustomData
        {
            get { return customData; }
        }

        [System.Xml.Serialization.XmlIgnore]
        public bool AllowUserMessage
        {
            get { return allowUserMessage; }
            set { allowUserMessage = value; }
        }
	}

	/// <summary>
	/// This class is used to format exception data which will be logged into trace output.
	/// </summary>
	public static class Logger
	{
		private const string EXCEPTION_XML_ROOT_NODE_EL = "exception";
		private const string TYPE_NODE_EL = "type";
		private const string MESSAGE_NODE_EL = "msg";
		private const string TYPE_SPECIFIC_CODE_NODE_EL = "type-specific-code";
		private const string STACKTRACE_NODE_EL = "stacktrace";
		private const string DATA_NODE_EL = "data";
		private const string DATUM_NODE_EL = "datum";
		private const string KEY_ATTR = "key";
		private const string VALUE_ATTR = "value";
		private const string INNER_EXCEPTION_NODE_EL = "inner-exception";

		/// <summary>
		/// Logs the exception details to the trace source.
		/// </summary>
		/// <param name="logToTraceSource">The log to trace source.</param>
		/// <param name="exception">The exception which details are to be logged.</param>
		/// <param name="eventId">The event id for the log record.</param>
		[Conditional("TRACE")]
		public static void ServiceLogException(TraceSource logToTraceSource, Exception exception, int eventId)
		{
			// Because of the Conditional attribute, calls to this method are removed when TRACE is
			// not defined in the calling build, and then neither these checks nor the trace run.
			if (logToTraceSource == null) throw new ArgumentNullException("logToTraceSource");
			if (exception == null) throw new ArgumentNullException("exception");

			StringBuilder sb = new StringBuilder();
			XmlWriterSettings settings = new XmlWriterSettings { Indent = true, IndentChars = "  " };
			XmlWriter xmlWriter = XmlWriter.Create(sb, settings);
			xmlWriter.WriteStartElement(EXCEPTION_XML_ROOT_NODE_EL);
			SerializeException(exception, xmlWriter);
			xmlWriter.WriteEndElement();
            // Closing flushes the writer's buffered output into sb; reading sb before this point
            // could return incomplete XML.
            xmlWriter.Close();
			logToTraceSource.TraceEvent(TraceEventType.Error, eventId, sb.ToString());
        }

        /// <summary>
        /// Serializes the given exception and routes data to <see cref="XmlWriter"/>.
        /// </summary>
        public static void SerializeException(Exception exception, XmlWriter xmlWriter)
        {
            // Writes type, msg, an optional type-specific-code, stacktrace, optional data and an
            // optional inner-exception as siblings inside whatever element the caller has open. It
            // recurses once per inner exception, so A wrapping B wrapping C gives two nested
            // inner-exception elements.
            if (exception == null) throw new ArgumentNullException("exception");
            if (xmlWriter == null) throw new ArgumentNullException("xmlWriter");

            System.Net.Sockets.SocketException socketException = exception as System.Net.Sockets.SocketException;

            xmlWriter.WriteElementString(TYPE_NODE_EL, exception.GetType().ToString());

            xmlWriter.WriteElementString(MESSAGE_NODE_EL, exception.Message);

            if (socketException != null)
            {
                // Only a SocketException adds a code. It is formatted with the en-US culture so
                // the text doesn't depend on the user's locale.
                xmlWriter.WriteElementString(TYPE_SPECIFIC_CODE_NODE_EL,
                                                 socketException.ErrorCode.ToString(CultureInfo.GetCultureInfoByIetfLanguageTag("en-US")));
            }

            xmlWriter.WriteElementString(STACKTRACE_NODE_EL, exception.StackTrace);

            if (exception.Data.Count > 0)
            {
                // Keys and values are copied to separate arrays and paired by index, which relies
                // on the dictionary listing both in the same order. For example, Data["id"] = 5 is
                // written as <datum key="id" value="5" />.
                object[] keys = new object[exception.Data.Keys.Count];
                exception.Data.Keys.CopyTo(keys, 0);
                object[] values = new object[exception.Data.Values.Count];
                exception.Data.Values.CopyTo(values, 0);

                xmlWriter.WriteStartElement(DATA_NODE_EL);
                for (int i = 0; i < exception.Data.Count; i++)
                {
                    xmlWriter.WriteStartElement(DATUM_NODE_EL);
                    xmlWriter.WriteAttributeString(KEY_ATTR, Convert.ToString(keys[i], CultureInfo.InvariantCulture));
                    xmlWriter.WriteAttributeString(VALUE_ATTR, Convert.ToString(values[i], CultureInfo.InvariantCulture));
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();
            }

            // Recursion stops at the first exception that has no inner exception.
            if (exception.InnerException != null)
            {
                xmlWriter.WriteStartElement(INNER_EXCEPTION_NODE_EL);
                SerializeException(exception.InnerException, xmlWriter);
                xmlWriter.WriteEndElement();
            }
        }
	}

	/// <summary>
	/// Handles the program's unhandled exceptions: it writes a report, asks the user whether to
	/// send it, posts it to the submission address, then restarts or closes the program.
	/// </summary>
	public class ExceptionReporter
	{
		/// <summary>
		/// Must equal exactly what CreateReport writes for the userMsg element and the literal used
		/// in ExceptionReportDetailsForm. If they differ, Replace finds nothing and the user's
		/// message is left out of the report.
		/// </summary>
		private const string USER_MESSAGE_FRAGMENT = "<userMsg>[none entered]</userMsg>";

		/// <summary>
		/// Created when the type is first used. The private constructor makes this the only
		/// instance, and settings stays null until AttachExceptionHandler runs.
		/// </summary>
		private static readonly ExceptionReporter singletonInstance = new ExceptionReporter();

		private ExceptionReporterSettings settings;
		private bool isHandlerAttached;

		private ExceptionReporter()
		{
		}

		public static ExceptionReporter SingletonInstance
		{
			get { return singletonInstance; }
		}

		public ExceptionReporterSettings Settings
		{
			get { return settings; }
		}

		/// <summary>
		/// Keeps the settings and handles the unhandled exceptions of the program's threads. The
		/// handlers are attached once; a later call only replaces the settings.
		/// </summary>
		public void AttachExceptionHandler(ExceptionReporterSettings settings)
		{
			// The flag keeps each event subscribed at most once, so repeated calls can't make one
			// exception be reported twice. The lock makes the check and the set a single step for
			// callers on different threads.
			lock (this)
			{
				this.settings = settings;
				if (!isHandlerAttached)
				{
					Application.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);
					AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
					isHandlerAttached = true;
				}
			}
		}

		private void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
		{
			ReportException(e.Exception);
		}

		private void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
		{
			// ExceptionObject is typed as object, so a thrown value that isn't an Exception
			// arrives here as null.
			ReportException(e.ExceptionObject as Exception);
		}

		private void ReportException(Exception exception)
		{
			string report = CreateReport(exception);
			if (settings.HideOpenForms)
			{
				// The loop walks a copied list rather than Application.OpenForms itself, so the
				// live collection isn't enumerated while forms are being hidden.
				foreach (Form openForm in new List<Form>(Application.OpenForms.Cast<Form>()))
				{
					// Each form is hidden on its own thread, as the exception may come from another.
					openForm.Invoke(new MethodInvoker(openForm.Hide));
				}
			}
			bool restart;
			// The dialog result decides only whether to send: OK from Send Report posts the
			// report, and Cancel from Don't Send skips it. The restart choice is read in both
			// cases, before the form is disposed.
			using (ExceptionReportingForm form = new ExceptionReportingForm(settings, report))
			{
				if (form.ShowDialog() == DialogResult.OK)
				{
					try
					{
						string response = SendReport(report, form.UserMessage);
						if (settings.AllowUserMessageInResponse && !string.IsNullOrEmpty(response))
						{
							MessageBox.Show(response, settings.ProductName);
						}
					}
					catch (WebException ex)
					{
						// Only WebException is caught here, which is how WebClient reports network
						// and HTTP failures. After the warning the program still restarts or
						// exits.
						MessageBox.Show("The report could not be sent: " + ex.Message, settings.ProductName,
						                MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}
				}
				restart = form.RestartSoftware;
			}
			if (restart)
			{
				// The restart or exit follows the checkbox, whether or not the report was sent.
				Application.Restart();
			}
			else
			{
				Application.Exit();
			}
		}

		/// <summary>
		/// Writes the report: the product, its version, the licence signature, the custom data,
		/// the exception and the fragment that the user's message replaces.
		/// </summary>
		internal string CreateReport(Exception exception)
		{
			StringBuilder sb = new StringBuilder();
			// OmitXmlDeclaration makes the text start at <report>. The writer is disposed at the
			// end of the using block, which flushes it before sb is read.
			XmlWriterSettings writerSettings = new XmlWriterSettings { Indent = true, IndentChars = "  ", OmitXmlDeclaration = true };
			using (XmlWriter xmlWriter = XmlWriter.Create(sb, writerSettings))
			{
				xmlWriter.WriteStartElement("report");
				xmlWriter.WriteElementString("product", settings.ProductName);
				// Taken from the running application, not from the settings.
				xmlWriter.WriteElementString("version", Application.ProductVersion);
				xmlWriter.WriteElementString("licenceSignature", settings.LicenceSignature);
				xmlWriter.WriteStartElement("customData");
				foreach (KeyValuePair<string, string> datum in settings.CustomData)
				{
					xmlWriter.WriteStartElement("datum");
					xmlWriter.WriteAttributeString("key", datum.Key);
					xmlWriter.WriteAttributeString("value", datum.Value);
					xmlWriter.WriteEndElement();
				}
				xmlWriter.WriteEndElement();
				xmlWriter.WriteStartElement("exception");
				Logger.SerializeException(exception, xmlWriter);
				xmlWriter.WriteEndElement();
				// Written as USER_MESSAGE_FRAGMENT, which SendReport and the details form replace.
				xmlWriter.WriteElementString("userMsg", "[none entered]");
				xmlWriter.WriteEndElement();
			}
			return sb.ToString();
		}

		/// <summary>
		/// Puts the user's message into the report, when the settings allow one, and posts the
		/// report form-encoded to the submission address.
		/// </summary>
		/// <returns>The server's answer.</returns>
		internal string SendReport(string report, string userMessage)
		{
			// With AllowUserMessage off, the placeholder element is sent unchanged. Only angle
			// brackets are escaped, so "x > y" is sent as "x &gt; y".
			if (settings.AllowUserMessage)
			{
				report = report.Replace(USER_MESSAGE_FRAGMENT, "<userMsg>" + userMessage.Replace("<", "&lt;").Replace(">", "&gt;") + "</userMsg>");
			}
			using (WebClient client = new WebClient())
			{
				// The body is a single form field. HttpUtility.UrlEncode turns spaces into + and
				// encodes characters such as <, > and line breaks as %xx escapes, so the server
				// can read the XML back from the report field. UploadString returns the reply body
				// and throws WebException on failure.
				client.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
				return client.UploadString(settings.SubmissionUrl, "report=" + HttpUtility.UrlEncode(report));
			}
		}
	}
}
