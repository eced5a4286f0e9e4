using System;

namespace Talmezo.Common
{
	/// <summary>
	/// Event arguments for ThreadPooledTaskList.TaskStatusChanged event.
	/// </summary>
	public class ThreadPooledTaskStatusChangedEventArgs : EventArgs
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="currentMessage">The current summary message for the overall task list.</param>
		/// <param name="currentProgressMaximum">The maximum progress value for the overall task list.</param>
		/// <param name="currentProgressValue">The current progress value for the overall task list.</param>
		public ThreadPooledTaskStatusChangedEventArgs(String currentMessage, int currentProgressMaximum, int currentProgressValue)
		{
			// The values are copied here, so handlers see the totals as they were when the event
			// was raised, even if other tasks change them afterward.
			this.currentMessage = currentMessage;
			this.currentProgressMaximum = currentProgressMaximum;
			this.currentProgressValue = currentProgressValue;
		}

		/// <summary>
		/// Returns the current summary message.
		/// </summary>
		public String CurrentMessage
		{
			get { return this.currentMessage; }
		}

		/// <summary>
		/// Returns the maximum progress value for the overall task list.
		/// </summary>
		public int CurrentProgressMaximum
		{
			get
			{
				return this.currentProgressMaximum;
			}
		}

		/// <summary>
		/// Returns the current progress value for the overall task list.
		/// </summary>
		public int CurrentProgressValue
		{
			get
			{
				return this.currentProgressValue;
			}
		}

		/// <summary>
		/// These are set only in the constructor and have no setters, so an instance never changes
		/// after it is raised.
		/// </summary>
		private String currentMessage;
		private int currentProgressMaximum;
		private int currentProgressValue;
	}
}
