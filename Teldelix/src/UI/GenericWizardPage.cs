/*
 * Builds a wizard page that stacks command buttons vertically, each holding a value of type T in
 * its Tag. Clicking one stores that value and advances the hosting wizard. The directory variant
 * stores the chosen folder path instead. ShowPage hosts this page in a modal WizardForm and
 * returns the stored value, which is default(T) if no button was clicked.
 */
using System;
using System.Windows.Forms;

namespace Teldelix.UI
{
	public class GenericWizardPage<T> : WizardPage
	{
		/// <summary>
		/// Set by the click handlers and read by ShowPage after the dialog closes.
		/// </summary>
		T Value;
		public GenericWizardPage() : base()
		{
		}

		public void AddCommandButton(string title, T value)
		{
			AddCommandButton(title, null, value);

		}

		public void AddCommandButton(string title, string description, T value)
		{
			AddCommandButton(title, description, value, CommandButtonClick);
		}

		void AddCommandButton(string title, string description, T value, EventHandler handler)
		{
			var btn = new CommandButton();
			btn.Title = title;
			btn.Description = description;
			btn.Tag = value;
			btn.Click += handler;

			AddControl(btn);
		}

		public void AddDirectoryBrowserCommandButton(string title, string description)
		{
			AddCommandButton (title, description, default(T), DirectoryBrowserCommandButtonClick);
		}

		public void AddControl(Control c)
		{
			SuspendLayout ();

			// The first control sits at top padding plus its margin; later ones go below the last
			// child, e.g. Top 10, Height 64, bottom margin 3 and top margin 3 give 80.
			c.Top = Padding.Top + c.Margin.Top;
			if (Controls.Count > 0)
			{
				var last = Controls[Controls.Count - 1];
				c.Top = last.Top + last.Height + last.Margin.Bottom + c.Margin.Top;
			}

			c.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			c.Location = new System.Drawing.Point (Padding.Left + c.Margin.Left, c.Top);
			// Spans the width between paddings and margins; the height is always 64.
			c.Size = new System.Drawing.Size (Width - Padding.Left - c.Margin.Left - Padding.Right - c.Margin.Right, 64);

			var h = c.Top + c.Height + c.Margin.Bottom + Padding.Bottom;
			// Grows the page to fit the new control, never shrinks it.
			if (ClientSize.Height < h)
				ClientSize = new System.Drawing.Size (ClientSize.Width, h);

			Controls.Add (c);

			ResumeLayout ();
		}

		void CommandButtonClick(object o, EventArgs e)
		{
			Value = (T)((CommandButton)o).Tag;
			WizardForm.NextPage();
		}

		void DirectoryBrowserCommandButtonClick(object o, EventArgs e)
		{
			using (var dialog = new FolderBrowserDialog())
			{
				dialog.Description = "Please select a directory.";
				if (dialog.ShowDialog() == DialogResult.OK)
				{
					object val = dialog.SelectedPath;
					// This cast succeeds only when T is string or object.
					Value = (T)val;
					WizardForm.NextPage();
				}
			}
		}

		public T ShowPage()
		{
			T val;
			using (var wizard = new WizardForm())
			{
				wizard.Text = Application.ProductName;
				// Sizes the wizard to the page's grown client area.
				wizard.ClientSize = ClientSize;
				wizard.AddPage(this);
				wizard.ShowDialog();
				val = Value;
			}
			return val;
		}
	}
}
