/*
 * Keeps a time-ordered list of one-shot callbacks and hands due ones to the thread pool. Add
 * stamps each entry with the current time plus its interval and re-sorts the list under a lock.
 * Tick, which a caller must invoke repeatedly, looks only at the earliest entry, queues its
 * callback if due and removes it, so at most one entry fires per Tick.
 */
using System;
using System.Collections.Generic;
using System.Threading;

namespace Talmezo.Common
{
	public struct ScheduledEntry: IComparable<ScheduledEntry>
	{
		public ScheduledEntry(DateTime nextTriggerTime, TimeSpan requestedInterval, IScheduledCallback callbackObject)
		{
			this.nextTriggerTime = nextTriggerTime;
			this.requestedInterval = requestedInterval;
			this.callbackObject = callbackObject;
		}


		#region Properties
		public DateTime NextTriggerTime { get { return nextTriggerTime; } set { nextTriggerTime = value; } }
		public TimeSpan RequestedInterval { get { return requestedInterval; } set { requestedInterval = value; } }
		public IScheduledCallback CallbackObject { get { return callbackObject; } set { callbackObject = value; } }
		#endregion


		#region IComparable<ScheduledEntry> Implementation

		/// <summary>
		/// Orders by trigger time, then by interval; when both match, the result is 0 only for the
		/// same callback object.
		/// </summary>
		int IComparable<ScheduledEntry>.CompareTo(ScheduledEntry other)
		{

			int result = nextTriggerTime.CompareTo(other.nextTriggerTime);
			if (result == 0)
			{
				result = requestedInterval.CompareTo(other.requestedInterval);
				if (result == 0)
				{
					result = (callbackObject == other.callbackObject) ? 0 : 1;
				}
			}
			return result;
		}
		#endregion IComparable<ScheduledEntry> Implementation

		#region Member Variables
		DateTime nextTriggerTime;
		TimeSpan requestedInterval;
		IScheduledCallback callbackObject;
		#endregion Member Variables

	}

	public class ScheduleDispatcher
	{
		public ScheduleDispatcher() { }

		public void Tick()
		{
			lock (_entries)
			{
				if (_entries.Count > 0)
				{
					// Index 0 holds the earliest entry because Add sorts after each insert.
					ScheduledEntry entry = _entries[0];
					if (DateTime.Now >= entry.NextTriggerTime)
					{
						// The callback runs later on a pool thread with a null state argument.
						ThreadPool.QueueUserWorkItem(new WaitCallback(entry.CallbackObject.ScheduledCallback));
						_entries.RemoveAt(0);
					}
				}
			}
		}

		public void Add(TimeSpan interval, IScheduledCallback obj)
		{
			// An entry added at time t with a 5-second interval becomes due at t + 5s.
			ScheduledEntry entry = new ScheduledEntry(DateTime.Now + interval, interval, obj);
			lock (_entries)
			{
				_entries.Add(entry);
				_entries.Sort();
			}
		}

		#region Member Variables
		List<ScheduledEntry> _entries = new List<ScheduledEntry>();
		#endregion Member Variables
	}

	public interface IScheduledCallback 
	{
		void ScheduledCallback(object state);
	}
}
