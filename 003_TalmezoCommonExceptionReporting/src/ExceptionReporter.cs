using System;
using System.Collections.Generic;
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

namespace Talmezo.Common.ExceptionReporting
{
	/// <summary>
	/// Every public property is XmlIgnore, so XML serialization of this type writes none of these
	/// values; only binary serialization through [Serializable] carries them.
	/// </summary>
	[Serializable]
	public class ExceptionReporterSettings
	{
		/// <summary>
		/// AskUser shows the restart checkbox ticked; AlwaysRestart hides it ticked; NeverRestart
		/// hides it unticked.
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
        private Dictionary<string, string> customData = new Dictionary<string,string>();
        private bool allowUserMessage;

        /// <summary>
        /// Defaults are placeholders, so the text shown and the addresses used are only meaningful
        /// once the caller overwrites them.
        /// </summary>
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
            // With this false the reporting form hides the message box and shrinks to end at its
            // top edge.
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
            // Read-only reference: callers add or remove entries in place; the dictionary itself
            // cannot be replaced.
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
			// Both arguments are checked before any XML is built, so a null throws without writing
			// to the trace.
			if (logToTraceSource == null) throw new ArgumentNullException("logToTraceSource");
			if (exception == null) throw new ArgumentNullException("exception");

			StringBuilder sb = new StringBuilder();
			XmlWriterSettings settings = new XmlWriterSettings { Indent = true, IndentChars = "  " };
			// Writing to a StringBuilder makes the writer emit a UTF-16 declaration; the result
			// only goes into the trace message text.
			XmlWriter xmlWriter = XmlWriter.Create(sb, settings);
			xmlWriter.WriteStartElement(EXCEPTION_XML_ROOT_NODE_EL);
			SerializeException(exception, xmlWriter);
			xmlWriter.WriteEndElement();
            // Close flushes buffered output into sb; reading sb before this may return incomplete
            // XML.
            xmlWriter.Close();
			logToTraceSource.TraceEvent(TraceEventType.Error, eventId, sb.ToString());
        }

        /// <summary>
        /// Serializes the given exception and routes data to <see cref="XmlWriter"/>.
        /// </summary>
        public static void SerializeException(Exception exception, XmlWriter xmlWriter)
        {
            if (exception == null) throw new ArgumentNullException("exception");
            if (xmlWriter == null) throw new ArgumentNullException("xmlWriter");

            System.Net.Sockets.SocketException socketException = exception as System.Net.Sockets.SocketException;

            // Full type name, e.g. "System.IO.IOException", so nested inner exceptions can be told
            // apart.
            xmlWriter.WriteElementString(TYPE_NODE_EL, exception.GetType().ToString());

            xmlWriter.WriteElementString(MESSAGE_NODE_EL, exception.Message);

            if (socketException != null)
            {
                // The integer is formatted under a fixed culture so the digits do not change with
                // the user's locale.
                xmlWriter.WriteElementString(TYPE_SPECIFIC_CODE_NODE_EL,
                                                 socketException.ErrorCode.ToString(CultureInfo.GetCultureInfoByIetfLanguageTag("en-US")));
            }

            // StackTrace is null for an exception that was never thrown; WriteElementString then
            // writes an empty element.
            xmlWriter.WriteElementString(STACKTRACE_NODE_EL, exception.StackTrace);

            if (exception.Data.Count > 0)
            {
                // Keys and values are copied into separate arrays and matched by index, assuming
                // the IDictionary lists both in the same order.
                object[] keys = new object[exception.Data.Keys.Count];
                exception.Data.Keys.CopyTo(keys, 0);
                object[] values = new object[exception.Data.Values.Count];
                exception.Data.Values.CopyTo(values, 0);

                xmlWriter.WriteStartElement(DATA_NODE_EL);
                for (int i = 0; i < exception.Data.Count; i++)
                {
                    xmlWriter.WriteStartElement(DATUM_NODE_EL);
                    // A null key or value becomes an empty string through Convert.ToString, so the
                    // attribute is always written.
                    xmlWriter.WriteAttributeString(KEY_ATTR, Convert.ToString(keys[i], CultureInfo.InvariantCulture));
                    xmlWriter.WriteAttributeString(VALUE_ATTR, Convert.ToString(values[i], CultureInfo.InvariantCulture));
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();
            }

            // Recurses once per nested InnerException, producing one inner-exception element
            // inside another for each level.
            if (exception.InnerException != null)
            {
                xmlWriter.WriteStartElement(INNER_EXCEPTION_NODE_EL);
                SerializeException(exception.InnerException, xmlWriter);
                xmlWriter.WriteEndElement();
            }
        }
	}
}
