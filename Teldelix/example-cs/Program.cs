using System;
using Teldelix.UI;

namespace Teldelix.Example
{
	/// <summary>
	/// Shows a wizard page of command buttons and prints the value chosen.
	/// </summary>
	static class Program
	{
		[STAThread]
		static void Main()
		{
			var page = new GenericWizardPage<string> { Width = 400 };
			page.AddCommandButton("Open", "Opens an existing project.", "open");
			page.AddCommandButton("New", "Starts a new project.", "new");
			page.AddDirectoryBrowserCommandButton("Folder", "Picks a folder to work in.");
			Console.WriteLine("Chosen: " + (page.ShowPage() ?? "(nothing)"));
		}
	}
}
