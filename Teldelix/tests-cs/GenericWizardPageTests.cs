/*
 * Drives GenericWizardPage through its modal ShowPage, using a WinForms timer that waits until a
 * WizardForm is open and visible and then acts on it. Parallel test runs are turned off for the
 * assembly because each test finds the wizard through Application.OpenForms, which the whole
 * process shares.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Teldelix.UI;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Teldelix.Tests
{
	public class GenericWizardPageTests
	{
		/// <summary>
		/// Runs the action on the open wizard once the modal loop has started.
		/// </summary>
		static void WhenWizardShown(Action<WizardForm> action)
		{
			// The timer ticks on the UI thread inside the modal loop started by ShowPage, so the
			// action can click or close the form there.
			var timer = new Timer { Interval = 50 };
			timer.Tick += (s, e) =>
			{
				var wizard = Application.OpenForms.OfType<WizardForm>().FirstOrDefault();
				if (wizard != null && wizard.Visible)
				{
					// The timer is stopped before the action, so the action runs only once.
					timer.Stop();
					action(wizard);
				}
			};
			timer.Start();
		}

		[Fact]
		public void AddCommandButtonStacksButtonsAndGrowsThePage()
		{
			var page = new GenericWizardPage<int> { Width = 300, Height = 20 };
			page.AddCommandButton("One", 1);
			page.AddCommandButton("Two", "second", 2);
			var first = (CommandButton)page.Controls[0];
			var second = (CommandButton)page.Controls[1];

			Assert.Equal("Two\nsecond", second.Text);
			// Each command button is 64 high and as wide as the page less its horizontal margins,
			// and the buttons stack with their margins between them.
			Assert.Equal(64, first.Height);
			Assert.Equal(page.Width - first.Margin.Horizontal, first.Width);
			Assert.Equal(first.Bottom + first.Margin.Bottom + second.Margin.Top, second.Top);
			// The page was created 20 high but grows to hold the last button.
			Assert.True(page.ClientSize.Height >= second.Bottom);
		}

		[Fact]
		public void ClickingAButtonEndsShowPageWithItsValue()
		{
			var page = new GenericWizardPage<string>();
			page.AddCommandButton("One", "one");
			page.AddCommandButton("Two", "two");
			WhenWizardShown(w => ((Button)page.Controls[1]).PerformClick());
			Assert.Equal("two", page.ShowPage());
		}

		[Fact]
		public void ClosingWithoutAChoiceGivesDefault()
		{
			var page = new GenericWizardPage<int>();
			page.AddCommandButton("One", 1);
			WhenWizardShown(w => w.Close());
			// Closing without a choice gives default(int), which is 0.
			Assert.Equal(0, page.ShowPage());
		}
	}
}
