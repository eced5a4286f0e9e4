/*
 * Button that stays disabled during a countdown, showing the remaining seconds after its text, and
 * then takes the enabled state last requested. A System.Threading.Timer ticks once a second on
 * another thread, and TimerCallback marshals itself onto the UI thread before changing the
 * control. Enabled and Text are hidden with new, so the wanted values are kept apart from what the
 * base button shows.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Text;
using System.Threading;

namespace Talmezo.Common.Licencing.UI
{
    class TimedButton : Button
    {
        private string text;
        private int secondsTillEnabled = 4, secondsToGo = 4;
        private bool shouldBeEnabled = true;
        private System.Threading.Timer timer;

        public TimedButton()
            : base()
        {
            base.Enabled = false;
            if (!DesignMode)
            {
                RegisterTimer();
            }
        }

        private void RegisterTimer()
        {
            // The immediate call counts the first second. Starting from 4, it shows "(3)" at once;
            // ticks at 1, 2 and 3 seconds then show (2), (1) and finally the plain text, enabling
            // the button.
            TimerCallback(null);
            timer = new System.Threading.Timer(new System.Threading.TimerCallback(TimerCallback), null, TimeSpan.FromSeconds(1), TimeSpan.FromSeconds(1));
        }

        private void TimerCallback(object state)
        {
            if (InvokeRequired)
            {
                VoidDelegateWithState d = new VoidDelegateWithState(TimerCallback);
                Invoke(d, new object[] { null });
                return;
            }
            secondsToGo--;
            if (secondsToGo < 1)
            {
                // Disposing the timer stops further ticks once the countdown ends.
                timer.Dispose();
                base.Text = text;
                base.Enabled = shouldBeEnabled;
                return;
            }

            base.Text = text + " (" + secondsToGo + ")"; 
        }
        [DefaultValue(3)]
        public int SecondsTillEnabled
        {
            get { return secondsTillEnabled; }
            // Also resets the countdown, so setting 10 while counting makes the next tick show
            // (9).
            set 
            { 
                secondsTillEnabled = value;
                secondsToGo = value;
            }
        }

        [DefaultValue(true)]
        public new bool Enabled
        {
            get { return shouldBeEnabled; }
            // False disables the button at once. True enables the base button only if the
            // countdown has finished; otherwise TimerCallback applies it when the count reaches
            // zero.
            set 
            { 
                shouldBeEnabled = value;
                if (!value)
                {
                    base.Enabled = false;
                }
                else
                {
                    if (secondsToGo < 1)
                    {
                        base.Enabled = true;
                    }
                }
            }
        }

        [DefaultValue("Continue")]
        public new string Text
        {
            get { return text; }
            set 
            { 
                text = value;
                if (base.Enabled)
                {
                    base.Text = value;
                }
                else
                {
                    base.Text = value + " (" + secondsToGo + ")"; 
                }
            }
        }
    }
}
