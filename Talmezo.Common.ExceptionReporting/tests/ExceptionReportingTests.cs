/*
 * Tests exception logging and reporting in four areas: XML serialization of exceptions by
 * Logger.SerializeException, logging to a TraceSource, the whole crash path from a thread
 * exception through the reporting dialog to an HTTP post caught by a local listener, and the text
 * and layout of the reporting and details forms. The tests share the ExceptionReporter singleton
 * and inspect Application.OpenForms, so the assembly attribute turns off parallel runs. Thrown
 * gives exceptions a real stack trace. Serialize wraps the serializer's output so it parses as a
 * document. NewSettings supplies values that the assertions look for in captions and report XML.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using System.Xml;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Talmezo.Common.ExceptionReporting.Tests
{
    public class ExceptionReportingTests
    {
        /// <summary>
        /// Throws and catches the exception so that it carries a stack trace naming this method. An
        /// exception that is never thrown has no trace, and the first test checks that case on its
        /// inner exception.
        /// </summary>
        private static Exception Thrown(Exception exception)
        {
            try
            {
                throw exception;
            }
            catch (Exception ex)
            {
                return ex;
            }
        }

        private static string Serialize(Exception exception)
        {
            StringBuilder sb = new StringBuilder();
            // Fragment conformance writes no XML declaration. The "exception" element written
            // around the serializer's output gives the result the single root that LoadXml needs.
            using (XmlWriter writer = XmlWriter.Create(sb, new XmlWriterSettings { ConformanceLevel = ConformanceLevel.Fragment }))
            {
                writer.WriteStartElement("exception");
                Logger.SerializeException(exception, writer);
                writer.WriteEndElement();
            }
            // The builder is read only after the using block has disposed the writer, which
            // flushes anything the writer still buffers.
            return sb.ToString();
        }

        [Fact]
        public void SerializeExceptionWritesTypeMessageStackDataAndInnerExceptions()
        {
            Exception inner = new SocketException(10061);
            // The angle brackets in the message are there to test escaping. InnerText compares the
            // unescaped text, so the value must survive the round trip unchanged.
            Exception outer = Thrown(new InvalidOperationException("outer <msg>", inner));
            // A Data entry is expected to come out as a datum element with key and value
            // attributes.
            outer.Data["file"] = "a.txt";

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(Serialize(outer));
            XmlElement root = doc.DocumentElement;
            Assert.Equal("System.InvalidOperationException", root["type"].InnerText);
            Assert.Equal("outer <msg>", root["msg"].InnerText);
            Assert.Contains("Thrown", root["stacktrace"].InnerText);
            Assert.Equal("file", root["data"]["datum"].GetAttribute("key"));
            Assert.Equal("a.txt", root["data"]["datum"].GetAttribute("value"));
            // Only the socket exception gets a type-specific-code element. The outer
            // InvalidOperationException has none.
            Assert.Null(root["type-specific-code"]);
            XmlElement innerElement = root["inner-exception"];
            Assert.Equal("System.Net.Sockets.SocketException", innerElement["type"].InnerText);
            // The socket exception's error code is written as text: 10061 here, as passed to its
            // constructor.
            Assert.Equal("10061", innerElement["type-specific-code"].InnerText);
            // The inner exception was never thrown, so its stacktrace element is empty. With no
            // Data entries, no data element is written at all.
            Assert.Equal("", innerElement["stacktrace"].InnerText);
            Assert.Null(innerElement["data"]);
        }

        [Fact]
        public void ServiceLogExceptionWritesTheXmlToTheTraceSource()
        {
            // SourceLevels.All lets every event type through, whatever type ServiceLogException
            // uses.
            TraceSource source = new TraceSource("test", SourceLevels.All);
            StringWriter output = new StringWriter();
            source.Listeners.Add(new TextWriterTraceListener(output));
            Logger.ServiceLogException(source, new ArgumentException("bad value"), 42);
            // Flush pushes the listener's writer into the StringWriter before the output is read.
            source.Flush();

            Assert.Contains("<type>System.ArgumentException</type>", output.ToString());
            Assert.Contains("<msg>bad value</msg>", output.ToString());
            // The third argument, 42, is only checked to appear somewhere in the written output.
            Assert.Contains("42", output.ToString());
            // A null source or a null exception is rejected with ArgumentNullException before
            // anything is written.
            Assert.Throws<ArgumentNullException>(() => Logger.ServiceLogException(null, new Exception(), 0));
            Assert.Throws<ArgumentNullException>(() => Logger.ServiceLogException(source, null, 0));
        }

        /// <summary>
        /// Builds settings whose product name, company name, licence signature and "iid" custom
        /// datum are asserted later in report XML and form captions.
        /// </summary>
        private static ExceptionReporterSettings NewSettings()
        {
            ExceptionReporterSettings settings = new ExceptionReporterSettings();
            settings.ProductName = "Test Product";
            settings.CompanyName = "Test Company";
            settings.LicenceSignature = "1234-5678";
            settings.CustomData.Add("iid", "abc");
            return settings;
        }

        [Fact]
        public void CrashOnAnotherThreadHidesTheOpenFormsAndSendsTheReportFromTheDialog()
        {
            int port;
            // Binding to port 0 lets the system choose a free port. The probe is stopped so that
            // the HttpListener can then take the same port number.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();

            HttpListener listener = new HttpListener();
            // The prefix is the root, so the submission path set later under it is matched by this
            // listener.
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            string received = null, contentType = null;
            // Serves exactly one request: it records the content type and the decoded "report"
            // form field, then answers with a short text body.
            Thread server = new Thread(() =>
            {
                HttpListenerContext context = listener.GetContext();
                contentType = context.Request.ContentType;
                using (StreamReader reader = new StreamReader(context.Request.InputStream))
                {
                    // The body is URL-encoded form data, so ParseQueryString decodes the report
                    // XML back out of the "report" field.
                    received = HttpUtility.ParseQueryString(reader.ReadToEnd())["report"];
                }
                byte[] answer = Encoding.UTF8.GetBytes("Report 1 received.");
                context.Response.OutputStream.Write(answer, 0, answer.Length);
                // Closing the response completes the request, so the send from the dialog can
                // return.
                context.Response.Close();
            });
            server.Start();
            // The open form runs on a thread of its own; the exception is raised on another,
            // whose modal loop shows the dialog.
            Form openForm = new Form();
            // The event lets the test wait until the open form is really on screen. Otherwise its
            // visibility during the crash would prove nothing.
            ManualResetEvent shown = new ManualResetEvent(false);
            openForm.Shown += (s, e) => shown.Set();
            Thread formThread = new Thread(() => Application.Run(openForm));
            // A background thread keeps a still-running message loop from holding the test process
            // open.
            formThread.IsBackground = true;
            try
            {
                ExceptionReporterSettings settings = NewSettings();
                settings.AllowUserMessage = true;
                settings.AllowUserMessageInResponse = false;
                settings.RestartOption = ExceptionReporterSettings.RestartOptions.NeverRestart;
                settings.SubmissionUrl = "http://127.0.0.1:" + port + "/exceptionreporting/submitreport.asp";
                // The handler is attached before the form thread starts and before the exception
                // is raised.
                ExceptionReporter.SingletonInstance.AttachExceptionHandler(settings);
                formThread.Start();
                Assert.True(shown.WaitOne(5000));

                bool openFormHidden = false;
                // The timer is created on this worker thread before the exception is raised. It
                // ticks every 50 ms while the dialog's loop pumps messages, and it finds the
                // dialog once that dialog is visible.
                Thread worker = new Thread(() =>
                {
                    System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 };
                    timer.Tick += (s, e) =>
                    {
                        ExceptionReportingForm form = Application.OpenForms.OfType<ExceptionReportingForm>().FirstOrDefault();
                        if (form != null && form.Visible)
                        {
                            timer.Stop();
                            // Records, while the dialog is showing, whether the earlier form has
                            // been hidden.
                            openFormHidden = !openForm.Visible;
                            // Under Mono the timer mostly ticks on the open form's thread, so the
                            // dialog is typed into and sent on its own thread.
                            form.BeginInvoke(new MethodInvoker(() =>
                            {
                                // The angle brackets check that the user's message is escaped in
                                // the sent XML.
                                form.Controls.Find("userMessageTextBox", true)[0].Text = "I clicked <Save>";
                                ((Button)form.Controls.Find("sendReportButton", true)[0]).PerformClick();
                            }));
                        }
                    };
                    timer.Start();
                    // Goes to the attached handler, which shows the dialog. The worker thread ends
                    // only after the handler returns, which the Join below waits for.
                    Application.OnThreadException(Thrown(new IOException("disk full")));
                });
                worker.IsBackground = true;
                worker.Start();

                // A 30-second bound on the whole round trip, from the exception through the dialog
                // to the post.
                Assert.True(worker.Join(30000));
                Assert.True(openFormHidden);
                // The server thread ends after its single request, so joining it confirms the
                // report was received.
                Assert.True(server.Join(5000));
                Assert.Equal("application/x-www-form-urlencoded", contentType);
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(received);
                XmlElement root = doc.DocumentElement;
                Assert.Equal("Test Product", root["product"].InnerText);
                // The report's version is the test process's own Application.ProductVersion.
                Assert.Equal(Application.ProductVersion, root["version"].InnerText);
                Assert.Equal("1234-5678", root["licenceSignature"].InnerText);
                Assert.Equal("abc", ((XmlElement)root.SelectSingleNode("customData/datum[@key='iid']")).GetAttribute("value"));
                Assert.Equal("System.IO.IOException", root["exception"]["type"].InnerText);
                // Checked on the raw text, so the user message must appear with its brackets
                // escaped as entities.
                Assert.Contains("<userMsg>I clicked &lt;Save&gt;</userMsg>", received);
            }
            finally
            {
                // Releases the listener's prefix even when an assertion fails.
                listener.Close();
            }
        }

        [Fact]
        public void ReportingFormFollowsTheRestartOptionAndUserMessageSetting()
        {
            ExceptionReporterSettings settings = NewSettings();
            // Reuses one settings object across every RestartOptions value, building a new form
            // each time.
            foreach (ExceptionReporterSettings.RestartOptions option in Enum.GetValues(typeof(ExceptionReporterSettings.RestartOptions)))
            {
                settings.RestartOption = option;
                using (ExceptionReportingForm form = new ExceptionReportingForm(settings, "<report/>"))
                {
                    form.Show();
                    Control restart = form.Controls.Find("restartSoftware", true)[0];
                    // The restart checkbox is visible only for AskUser. RestartSoftware starts
                    // true for every option except NeverRestart.
                    Assert.Equal(option == ExceptionReporterSettings.RestartOptions.AskUser, restart.Visible);
                    Assert.Equal(option != ExceptionReporterSettings.RestartOptions.NeverRestart, form.RestartSoftware);
                    Assert.Equal("&Restart Test Product.", restart.Text);
                    Assert.Equal("Test Product Exception Reporting", form.Text);
                    Assert.Contains("Test Product", form.Controls.Find("errorReportLabel", true)[0].Text);
                }
            }

            settings.AllowUserMessage = false;
            using (ExceptionReportingForm form = new ExceptionReportingForm(settings, "<report/>"))
            {
                form.Show();
                Control message = form.Controls.Find("userMessageTextBox", true)[0];
                Assert.False(message.Visible);
                // With user messages off, the text box is hidden and the form's client area ends
                // at the box's top edge.
                Assert.Equal(message.Top, form.ClientSize.Height);
            }
            settings.AllowUserMessage = true;
            using (ExceptionReportingForm form = new ExceptionReportingForm(settings, "<report/>"))
            {
                form.Show();
                Control message = form.Controls.Find("userMessageTextBox", true)[0];
                Assert.True(message.Visible);
                // With user messages on, the client area extends below the box.
                Assert.True(form.ClientSize.Height > message.Bottom);
            }
        }

        [Fact]
        public void DetailsFormPutsTheEscapedMessageInPlaceOfTheFragment()
        {
            ExceptionReporterSettings settings = NewSettings();
            // The "[none entered]" placeholder inside userMsg should be replaced by the third
            // argument, with its angle brackets escaped.
            using (ExceptionReportDetailsForm form = new ExceptionReportDetailsForm(settings, "<r><userMsg>[none entered]</userMsg></r>", "a<b>"))
            {
                Assert.Equal("<r><userMsg>a&lt;b&gt;</userMsg></r>", form.Controls.Find("reportContentsTextbox", true)[0].Text);
                Assert.Equal("Test Product Error Report Details", form.Text);
                Assert.Contains("Test Company", form.Controls.Find("explainLabel", true)[0].Text);
            }
        }
    }
}
