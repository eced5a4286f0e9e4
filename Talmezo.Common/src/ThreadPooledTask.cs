/*
 * Tracks the progress of one task as a value between zero and a maximum, and reports each change
 * of either number, with its old and new value, to the owning ThreadPooledTaskList. The setters
 * and IncrementProgress validate, update and notify the parent while holding a lock on the task,
 * so concurrent updates to one task reach the parent one at a time. Complete hands the task to its
 * parent and then resets both numbers to zero.
 */
namespace Talmezo.Common
{
    public class ThreadPooledTask
    {
        #region - Constructors -

        /// <summary>
        /// Initializes a new instance of the <see cref="ThreadPooledTask"/> class.
        /// </summary>
        /// <param name="parentList">The parent list.</param>
        /// <param name="progressMaximum">The progress maximum.</param>
        /// <param name="statusMessage">The status message.</param>
        internal ThreadPooledTask(ThreadPooledTaskList parentList, int progressMaximum, string statusMessage)
        {
            this.parentList = parentList;
            this.progressMaximum = progressMaximum;
            this.statusMessage = statusMessage;
        } 
        #endregion

        #region - Properties -

        public int ProgressMaximum
        {
            get
            {
                return progressMaximum;
            }
            set
            {
                lock (this)
                {
                    // The maximum may never fall below the current value, so shrinking a task
                    // whose value is 5 to a maximum of 4 throws.
                    if (value < 0 || value < progressValue)
                    {
                        throw new System.ArgumentException(
                            "Argument cannot be less than zero or greater than the current ProgressValue.", 
                            "ProgressMaximum");
                    }

                    int oldMaximum = progressMaximum;
                    progressMaximum = value;
                    parentList.ChildMaximumChanged(oldMaximum, progressMaximum);
                }
            }
        }

        public int ProgressValue
        {
            get
            {
                return progressValue;
            }

            set
            {
                lock (this)
                {
                    if (value < 0 || value > progressMaximum)
                    {
                        throw new System.ArgumentException(
                            "Value must be between zero and the current ProgressMaximum.", 
                            "value");
                    }
                    int oldValue = progressValue;
                    progressValue = value;
                    // Only an accepted value is reported, and the parent receives both the old and
                    // the new value rather than a difference.
                    parentList.ChildValueChanged(oldValue, progressValue);
                }
            }
        }

        public string StatusMessage
        {
            get
            {
                return statusMessage;
            }
            // Unlike the numeric properties, the message is read and written without the lock and
            // is not reported to the parent.
            set
            {
                statusMessage = value;
            }
        }
        #endregion

        #region - Methods -
        public void IncrementProgress()
        {
            lock (this)
            {
                // Once the value equals the maximum a further increment throws; after Complete
                // both are zero, so every increment then throws.
                if (progressValue >= progressMaximum)
                {
                    throw new System.InvalidOperationException("Cannot increase progress value beyond maximum.");
                }
                progressValue++;
                // The old value is rebuilt from the new one: going from 3 to 4 reports (3, 4).
                parentList.ChildValueChanged(progressValue - 1, progressValue);
            }
        }
        
        public void Complete()
        {
            lock (this)
            {
                // The parent is told before the reset, while value and maximum still hold their
                // last numbers.
                parentList.ChildCompleted(this);
                progressValue = 0;
                progressMaximum = 0;
            }
        } 
        #endregion

        #region - Fields -
        private ThreadPooledTaskList parentList;
        private int progressMaximum;
        private int progressValue;
        private string statusMessage;
        #endregion
    }
}
