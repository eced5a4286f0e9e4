using System.Drawing;
using System.Windows.Forms;

namespace Teldelix.UI
{
	/// <summary>
	/// A button that shows its title on the first line and its description under it.
	/// </summary>
	public class CommandButton : Button
	{
		string title, description;

		public CommandButton()
		{
			TextAlign = ContentAlignment.MiddleLeft;
		}

		public string Title
		{
			get { return title; }
			set { title = value; UpdateText(); }
		}

		public string Description
		{
			get { return description; }
			set { description = value; UpdateText(); }
		}

		void UpdateText()
		{
			Text = string.IsNullOrEmpty(description) ? title : title + "\n" + description;
		}
	}
}
