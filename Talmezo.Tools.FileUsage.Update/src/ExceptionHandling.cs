/*
 * Creates one shared exception reporter on first use, with settings that carry the installation id
 * as custom data, and holds a trace source that logged exceptions are written to. EnsureLoaded
 * must run before InstallationIdChanged, which reads the reporter field directly.
 */
using System;
using System.Windows.Forms;
using Talmezo.Common.ExceptionReporting;
using System.Diagnostics;

namespace Talmezo.Tools.FileUsage.Update {
	public static class ExceptionHandling {
		/// <summary>
		/// The Warning level lets only warnings and more severe events through this source.
		/// </summary>
		private static TraceSource traceSource = new TraceSource("Talmezo FileUsage", SourceLevels.Warning);
		private static ExceptionReporter exceptionReporter;

		public static void EnsureLoaded() {
			// The check outside the lock skips locking once the reporter is set; the check inside
			// keeps two racing threads from attaching handlers twice.
			if (exceptionReporter == null) {
				lock (typeof(ExceptionHandling)) {
					if (exceptionReporter == null) {
						ExceptionReporterSettings settings = new ExceptionReporterSettings();
						settings.AllowUserMessageInResponse = true;
						settings.CompanyName = "Talmezo";
						settings.DataCollectionPolicyLink = "http://www.product-vendor.example/go?dcp";
						settings.HideOpenForms = true;
						settings.OfferTellMeMoreLink = true;
						settings.ProductName = "Talmezo FileUsage";
						settings.RestartOption = ExceptionReporterSettings.RestartOptions.NeverRestart;
						settings.SubmissionUrl = "http://www.product-vendor.example/SubmitReport.asp";
						settings.LicenceSignature = "LICENCE_SIGNATURE_PLACEHOLDER";
						settings.CustomData.Add("iid", Settings.SingletonInstance.InstallationId.ToString("D"));
						exceptionReporter = ExceptionReporter.SingletonInstance;
						exceptionReporter.AttachExceptionHandler(settings);
					}
				}
			}
		}

		public static void InstallationIdChanged() {
			// Throws if EnsureLoaded has not run yet, because the reporter field is still null.
			exceptionReporter.Settings.CustomData["iid"] = Settings.SingletonInstance.InstallationId.ToString("D");
		}

		public static void LogException(Exception e) {
			Logger.ServiceLogException(TraceSource, e, 0);
		}

		public static TraceSource TraceSource {
			get {
				return traceSource;
			}
		}
	}
}
