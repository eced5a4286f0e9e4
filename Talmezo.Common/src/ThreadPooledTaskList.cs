using System;
using System.Collections.Generic;
using System.Threading;

namespace Talmezo.Common
{
	/// <summary>
	/// Provides a container to track a list of multiple ThreadPooledTasks
	/// where a summary of the overall status of the collection is required.
	/// This class is a singleton.
	/// </summary>
	public class ThreadPooledTaskList
	{
		/// <summary>
		/// Wrapper delegate.
		/// </summary>
		public delegate void TaskStatusChangedEventHandler(object sender, ThreadPooledTaskStatusChangedEventArgs e);

		// Member variables:
		private static readonly ThreadPooledTaskList singletonInstance = new ThreadPooledTaskList();

		/// <summary>
		/// Returns the single instance of the ThreadPooledTaskList class.
		/// </summary>
		public static ThreadPooledTaskList SingletonInstance
		{
			get { return singletonInstance; }
		}

		// Member variables
		private const string DEFAULT_STATUS_MESSAGE = "Ready.";

		// Members to track the overall progress
		private List<ThreadPooledTask> tasksRunning = new List<ThreadPooledTask>();
		// Guards tasksRunning and the message taken from it, which the tasks' threads change.
		private readonly object tasksRunningLock = new object();
		private int overallProgressMaximum;
		private int overallProgressValue;
		private string statusMessage;

		/// <summary>
		/// Raised when a running task update its own status.
		/// </summary>
		public event EventHandler<ThreadPooledTaskStatusChangedEventArgs> TaskStatusChanged;

		// Constructor
		private ThreadPooledTaskList()
		{
			statusMessage = DEFAULT_STATUS_MESSAGE;
		}

		/// <summary>
		/// Creates a task to run asynchronously on a thread pool thread.
		/// </summary>
		/// <param name="taskMethodToRun">The method that will perform the task.</param>
		/// <param name="taskStatusMessage">Descriptive message for the task.</param>
		/// <param name="taskProgressMaximum">Progress maximum for the task.</param>
		/// <returns>Returns a ThreadPooledTask object that can be used to monitor the task.</returns>
		public ThreadPooledTask CreateTask(WaitCallback taskMethodToRun, string taskStatusMessage, int taskProgressMaximum)
		{
			ThreadPooledTask newChild = new ThreadPooledTask(this, taskProgressMaximum, taskStatusMessage);
			lock (tasksRunningLock)
			{
				tasksRunning.Add(newChild);
				// The message follows the oldest running task. It is replaced only while it is still
				// the default, so a later task never overwrites the message of one already running.
				if (statusMessage == DEFAULT_STATUS_MESSAGE)
				{
					statusMessage = tasksRunning[0].StatusMessage;
				}
			}

			// The maximum is added before the work item is queued, so the overall maximum already
			// includes this task when its method starts.
			Interlocked.Add(ref overallProgressMaximum, taskProgressMaximum);
			OnTaskStatusChanged();

			ThreadPool.QueueUserWorkItem(taskMethodToRun, newChild);
			return newChild;
		}

		/// <summary>
		/// Called from child ThreadPooledTask class objects.
		/// </summary>
		/// <param name="oldValue">The previous maximum value.</param>
		/// <param name="newValue">The new maximum value.</param>
		internal void ChildMaximumChanged(int oldValue, int newValue)
		{
			// Only the difference is applied. For example, a task's maximum going from 100 to 150
			// adds 50 to the overall maximum.
			Interlocked.Add(ref overallProgressMaximum, newValue - oldValue);
			OnTaskStatusChanged();
		}

		/// <summary>
		/// Called from child ThreadPooledTask class objects.
		/// </summary>
		/// <param name="oldValue">The previous value.</param>
		/// <param name="newValue">The new value.</param>
		internal void ChildValueChanged(int oldValue, int newValue)
		{
			Interlocked.Add(ref overallProgressValue, newValue - oldValue);
			OnTaskStatusChanged();
		}

		/// <summary>
		/// Called from child ThreadPooledTask class objects.
		/// </summary>
		/// <param name="child">The child that is completing.</param>
		internal void ChildCompleted(ThreadPooledTask child)
		{
			lock (tasksRunningLock)
			{
				tasksRunning.Remove(child);
				// This removes the child's final share so the totals cover only running tasks. For
				// example, totals of 130/300 less a finished task at 100/100 leave 30/200.
				Interlocked.Add(ref overallProgressValue, -child.ProgressValue);
				Interlocked.Add(ref overallProgressMaximum, -child.ProgressMaximum);

				if (tasksRunning.Count == 0)
				{
					// Going back to the default also lets the next CreateTask take over the message.
					statusMessage = DEFAULT_STATUS_MESSAGE;
				}
				else
				{
					statusMessage = tasksRunning[0].StatusMessage;
				}
			}

			OnTaskStatusChanged();
		}

		/// <summary>
		/// Raises the TaskStatusChanged event.
		/// </summary>
		protected void OnTaskStatusChanged()
		{
			// The local copy keeps a handler that unsubscribes after the null check from making
			// the call fail. Handlers run synchronously on the thread that raised the change.
			EventHandler<ThreadPooledTaskStatusChangedEventArgs> temp = TaskStatusChanged;
			if (temp != null)
			{
				ThreadPooledTaskStatusChangedEventArgs args = new ThreadPooledTaskStatusChangedEventArgs(statusMessage, overallProgressMaximum, overallProgressValue);
				temp(this, args);
			}
		}

		/// <summary>
		/// Returns the maximum progress value for all ThreadPooledTask objects
		/// that are currently running.
		/// </summary>
		public int ProgressMaximum
		{
			get
			{
				return overallProgressMaximum;
			}
		}

		/// <summary>
		/// Returns the current progress value for all ThreadPooledTask objects
		/// that are currently running.
		/// </summary>
		public int ProgressValue
		{
			get
			{
				return overallProgressValue;
			}
		}
	}
}
