using System.Windows.Forms;

namespace Teldelix.UI
{
	/// <summary>
	/// A page of a <see cref="WizardForm"/>.
	/// </summary>
	public class WizardPage : UserControl
	{
		/// <summary>
		/// The wizard the page was added to.
		/// </summary>
		public WizardForm WizardForm { get; internal set; }
	}
}
