using System;
using System.Windows.Forms;

namespace Talmezo.Tools.FileUsage.Update.Example {
	/// <summary>
	/// Loads the tool's crash reporting; the window's button throws, so the reporting dialog appears.
	/// </summary>
	internal static class Program {
		[STAThread]
		private static void Main() {
			ExceptionHandling.EnsureLoaded();
			Form form = new Form();
			form.Text = "FileUsage Update example";
			Button button = new Button();
			button.Text = "Throw an exception";
			button.AutoSize = true;
			button.Location = new System.Drawing.Point(20, 20);
			button.Click += delegate {
				throw new InvalidOperationException("The example's button was clicked.");
			};
			form.Controls.Add(button);
			Application.Run(form);
		}
	}
}
