/*
 * Checks that ExceptionHandling.EnsureLoaded gives the shared ExceptionReporter the tool's product
 * name, no-restart option and installation id, and that a second call keeps the same settings
 * object. It also checks that InstallationIdChanged pushes a new id into the reporter's custom
 * data, and that LogException writes through ExceptionHandling.TraceSource.
 */
using System;
using System.Diagnostics;
using System.IO;
using Talmezo.Common.ExceptionReporting;
using Xunit;

namespace Talmezo.Tools.FileUsage.Update.Tests {
	public class ExceptionHandlingTests {
		[Fact]
		public void EnsureLoadedGivesTheReporterTheToolsSettings() {
			ExceptionHandling.EnsureLoaded();
			ExceptionReporterSettings settings = ExceptionReporter.SingletonInstance.Settings;
			Assert.Equal("Talmezo FileUsage", settings.ProductName);
			Assert.Equal(ExceptionReporterSettings.RestartOptions.NeverRestart, settings.RestartOption);
			// The id is reported in "D" form, 32 hex digits with hyphens; reading InstallationId
			// creates and saves one if none is stored.
			Assert.Equal(Settings.SingletonInstance.InstallationId.ToString("D"), settings.CustomData["iid"]);

			ExceptionHandling.EnsureLoaded();
			Assert.Same(settings, ExceptionReporter.SingletonInstance.Settings);
		}

		[Fact]
		public void InstallationIdChangedUpdatesTheReportedId() {
			ExceptionHandling.EnsureLoaded();
			Guid old = Settings.SingletonInstance.InstallationId;
			try {
				Guid newId = Guid.NewGuid();
				// The new id is saved before InstallationIdChanged runs, so both the reporter and
				// Reload see it, and finally puts the old id back.
				Settings.SingletonInstance.InstallationId = newId;
				Settings.SingletonInstance.Save();
				ExceptionHandling.InstallationIdChanged();
				Assert.Equal(newId.ToString("D"), ExceptionReporter.SingletonInstance.Settings.CustomData["iid"]);

				Settings.SingletonInstance.Reload();
				Assert.Equal(newId, Settings.SingletonInstance.InstallationId);
			}
			finally {
				Settings.SingletonInstance.InstallationId = old;
				Settings.SingletonInstance.Save();
			}
		}

		[Fact]
		public void LogExceptionWritesToTheTraceSourcesListeners() {
			StringWriter output = new StringWriter();
			TextWriterTraceListener listener = new TextWriterTraceListener(output);
			ExceptionHandling.TraceSource.Listeners.Add(listener);
			try {
				ExceptionHandling.LogException(new InvalidOperationException("update failed"));
				// The listener is flushed before its writer is read, so buffered output is not
				// missed.
				listener.Flush();
				Assert.Contains("<msg>update failed</msg>", output.ToString());
			}
			finally {
				ExceptionHandling.TraceSource.Listeners.Remove(listener);
			}
		}
	}
}
