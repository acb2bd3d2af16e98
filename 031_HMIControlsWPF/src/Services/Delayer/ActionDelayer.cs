/*
 * Debounces an action on the UI dispatcher. Every DelayAction call restarts a DispatcherTimer, and
 * the action runs once when the interval elapses with no further call. Initialize must be called
 * first, because it creates the timer the other members use.
 */
using System;
using System.Windows.Threading;

namespace HMI.Controls.WPF.Services.Delayer
{
    public class ActionDelayer : IActionDelayer
    {
        private DispatcherTimer timer;
        private Boolean executionNeeded;
        private Action action;

        public void Initialize(Int32 delay, Action action)
        {
            timer = new DispatcherTimer();
            // The delay is in milliseconds. With 300, calls at 0, 100 and 200 ms give one run at
            // about 500 ms.
            timer.Interval = new TimeSpan(0, 0, 0, 0, delay);
            timer.Tick += this.OnCountingEnds;
            executionNeeded = false;
            this.action = action;
        }

        /// <summary>
        /// Delay a new action/refresh
        /// </summary>
        public void DelayAction()
        {
            timer.Stop();
            executionNeeded = true;
            timer.Start();
        }

        ///event that is called when the timer passed the delaytime
        private void OnCountingEnds(Object sender, EventArgs e)
        {
            // The timer is stopped on tick, so the action runs once per burst rather than
            // repeatedly.
            timer.Stop();
            if (executionNeeded && action != null)
            {
                action.Invoke();
                executionNeeded = false;
            }
        }

        public void SetNewDaly(Int32 newDelay)
        {
            timer.Interval = new TimeSpan(0, 0, 0, 0, newDelay);
        }

        /// <summary>
        /// Only stops the timer. executionNeeded stays set, but the action cannot run until a later
        /// DelayAction starts the timer again.
        /// </summary>
        public void Cancel()
        {
            this.timer.Stop();
        }
    }
}
