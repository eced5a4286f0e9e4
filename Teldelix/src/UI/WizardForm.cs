using System.Collections.Generic;
using System.Windows.Forms;

namespace Teldelix.UI
{
	/// <summary>
	/// A dialog that shows its pages one after another and closes with OK after the last one.
	/// </summary>
	public class WizardForm : Form
	{
		List<WizardPage> pages = new List<WizardPage>();
		int current = -1;

		public WizardForm()
		{
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent;
		}

		public void AddPage(WizardPage page)
		{
			page.WizardForm = this;
			page.Dock = DockStyle.Fill;
			pages.Add(page);
			if (current < 0)
				ShowPage(0);
		}

		public void NextPage()
		{
			if (current + 1 < pages.Count)
				ShowPage(current + 1);
			else
				DialogResult = DialogResult.OK;
		}

		void ShowPage(int index)
		{
			Controls.Clear();
			current = index;
			Controls.Add(pages[index]);
		}
	}
}
