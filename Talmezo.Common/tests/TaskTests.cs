/*
 * Tests the process-wide ThreadPooledTaskList singleton's running totals and status messages,
 * ScheduleDispatcher running one due callback per Tick, and RegistrySettingsProvider round trips
 * and scope checks. Because the task list is shared, each test removes its handler in finally, and
 * the tests rely on every task completing so the totals return to zero. Tasks left behind by one
 * test would change the totals and messages the next one sees.
 */
namespace Talmezo.Common.Tests
{
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Threading;
    using Xunit;

    public class TaskTests
    {
        [Fact]
        public void TaskListKeepsOverallTotalsAndStatusMessage()
        {
            ThreadPooledTaskList list = ThreadPooledTaskList.SingletonInstance;
            List<string> messages = new List<string>();
            EventHandler<ThreadPooledTaskStatusChangedEventArgs> handler = (s, e) => messages.Add(e.CurrentMessage);
            list.TaskStatusChanged += handler;
            ManualResetEvent ran = new ManualResetEvent(false);
            try
            {
                // The list's message follows the earliest task still present: "Copying" while the
                // first exists, then "Indexing" once it completes. The ran event shows the first
                // delegate has actually run.
                ThreadPooledTask first = list.CreateTask(state => ran.Set(), "Copying", 100);
                ThreadPooledTask second = list.CreateTask(state => { }, "Indexing", 200);
                Assert.True(ran.WaitOne(5000));
                // ProgressMaximum is the sum of the tasks' maximums: 100 + 200 = 300.
                Assert.Equal(300, list.ProgressMaximum);
                Assert.Equal("Copying", messages[messages.Count - 1]);

                first.ProgressValue = 99;
                first.IncrementProgress();
                second.IncrementProgress();
                second.ProgressMaximum = 250;
                // first is at 99 + 1 = 100 and second at 1, giving 101; the maximums are 100 + 250
                // = 350.
                Assert.Equal(101, list.ProgressValue);
                Assert.Equal(350, list.ProgressMaximum);

                // first is already at its maximum of 100, so one more step throws. A value above
                // the maximum, or a maximum below the current value, throws ArgumentException.
                Assert.Throws<InvalidOperationException>(() => first.IncrementProgress());
                Assert.Throws<ArgumentException>(() => first.ProgressValue = 101);
                Assert.Throws<ArgumentException>(() => first.ProgressMaximum = 50);

                first.Complete();
                // Completing first removes its 100 of 100, leaving second's 1 of 250.
                Assert.Equal(1, list.ProgressValue);
                Assert.Equal(250, list.ProgressMaximum);
                Assert.Equal("Indexing", messages[messages.Count - 1]);
                second.Complete();
                Assert.Equal("Ready.", messages[messages.Count - 1]);
                // With no task left, the message reverts to "Ready." and the maximum to 0.
                Assert.Equal(0, list.ProgressMaximum);
            }
            finally
            {
                list.TaskStatusChanged -= handler;
            }
        }

        [Fact]
        public void TasksThatEndTogetherLeaveTheListReady()
        {
            ThreadPooledTaskList list = ThreadPooledTaskList.SingletonInstance;
            string lastMessage = null;
            EventHandler<ThreadPooledTaskStatusChangedEventArgs> handler = (s, e) => lastMessage = e.CurrentMessage;
            list.TaskStatusChanged += handler;
            List<Exception> errors = new List<Exception>();
            try
            {
                for (int round = 0; round < 200; round++)
                {
                    // The message of the round's first task is taken only if the last round left
                    // the list at its default message with no task in it.
                    ManualResetEvent go = new ManualResetEvent(false);
                    // All four tasks of a round wait on go, so they are created and counted first
                    // and then released at once to complete concurrently.
                    CountdownEvent done = new CountdownEvent(4);
                    for (int i = 0; i < 4; i++)
                    {
                        list.CreateTask(state =>
                        {
                            go.WaitOne();
                            try
                            {
                                // The delegate receives its own task as state.
                                ThreadPooledTask task = (ThreadPooledTask)state;
                                task.IncrementProgress();
                                task.Complete();
                            }
                            catch (Exception ex)
                            {
                                // Several pool threads may fail at the same time, so errors is
                                // locked; done.Signal runs after the catch so a failure is not
                                // hidden by a timeout.
                                lock (errors)
                                {
                                    errors.Add(ex);
                                }
                            }
                            done.Signal();
                        }, "Round " + round + " task " + i, 1);
                    }
                    // Each task has a maximum of 1, so four tasks give 4.
                    Assert.Equal("Round " + round + " task 0", lastMessage);
                    Assert.Equal(4, list.ProgressMaximum);

                    go.Set();
                    Assert.True(done.Wait(5000));
                    Assert.Empty(errors);
                    // After concurrent completion the totals must be back at 0, otherwise the next
                    // round's message and maximum checks fail.
                    Assert.Equal(0, list.ProgressMaximum);
                    Assert.Equal(0, list.ProgressValue);
                }
            }
            finally
            {
                list.TaskStatusChanged -= handler;
            }
        }

        /// <summary>
        /// Sets an event when called, so the test can wait for a callback that may run on another
        /// thread.
        /// </summary>
        private class Callback : IScheduledCallback
        {
            public ManualResetEvent Called = new ManualResetEvent(false);

            public void ScheduledCallback(object state)
            {
                Called.Set();
            }
        }

        [Fact]
        public void ScheduleDispatcherRunsOneDueEntryPerTickEarliestFirst()
        {
            ScheduleDispatcher dispatcher = new ScheduleDispatcher();
            Callback later = new Callback(), earlier = new Callback(), notDue = new Callback();
            // Negative offsets make these entries due at once, and -100 is earlier than -50.
            dispatcher.Add(TimeSpan.FromMilliseconds(-50), later);
            dispatcher.Add(TimeSpan.FromMilliseconds(-100), earlier);
            dispatcher.Add(TimeSpan.FromHours(1), notDue);

            // Each Tick runs only the earliest due entry: first "earlier", then "later", while the
            // entry an hour ahead is never run. The 200 ms waits give a wrongly run callback time
            // to show.
            dispatcher.Tick();
            Assert.True(earlier.Called.WaitOne(5000));
            Assert.False(later.Called.WaitOne(200));
            dispatcher.Tick();
            Assert.True(later.Called.WaitOne(5000));
            dispatcher.Tick();
            Assert.False(notDue.Called.WaitOne(200));
        }

        [SettingsProvider(typeof(RegistrySettingsProvider))]
        private class TestSettings : ApplicationSettingsBase
        {
            [UserScopedSetting]
            [DefaultSettingValue("none")]
            public string Colour
            {
                get { return (string)this["Colour"]; }
                set { this["Colour"] = value; }
            }
        }

        [SettingsProvider(typeof(RegistrySettingsProvider))]
        private class BothScopesSettings : ApplicationSettingsBase
        {
            [UserScopedSetting]
            [ApplicationScopedSetting]
            public string Both
            {
                get { return (string)this["Both"]; }
            }
        }

        [Fact]
        public void RegistrySettingsProviderKeepsUserValuesAcrossReload()
        {
            // A fresh GUID in the value means a value saved by an earlier run cannot make the test
            // pass.
            string colour = "blue " + Guid.NewGuid();
            TestSettings settings = new TestSettings();
            settings.Colour = colour;
            settings.Save();

            // A new instance reads from the provider, so a match shows that Save wrote the value.
            TestSettings reloaded = new TestSettings();
            Assert.Equal(colour, reloaded.Colour);
            // A property marked with both scopes is rejected on read with
            // ConfigurationErrorsException or a type derived from it.
            Assert.ThrowsAny<ConfigurationErrorsException>(() => new BothScopesSettings().Both);

            // A property with neither scope never reaches the provider through
            // ApplicationSettingsBase, so it is handed to the provider directly.
            SettingsContext context = new SettingsContext();
            // The context carries the settings class type under "SettingsClassType" for the
            // provider.
            context["SettingsClassType"] = typeof(TestSettings);
            SettingsPropertyCollection properties = new SettingsPropertyCollection();
            properties.Add(new SettingsProperty("Neither"));
            Assert.Throws<ConfigurationErrorsException>(() => new RegistrySettingsProvider().GetPropertyValues(context, properties));
        }
    }
}
