/*
 * Shows an FDI frame progress bar while communication is active. Setting IsActive to true queues
 * the display on the dispatcher captured at construction and starts a 200 ms DispatcherTimer whose
 * ticks advance the bar; setting it to false stops the timer and ends the bar. The timer also runs
 * on the constructing thread's dispatcher, so the object should be created on the UI thread.
 */
using Fdi.Frame;
using HMI.Core;
using System;
using System.Windows.Threading;
using Dispatcher = System.Windows.Threading.Dispatcher;

namespace HMI.Runtime.FDI.Services.Communication
{
    public class CommunicationProgress : ICommunicationProgress
    {
        private IFrame frame;
        private Fdi.Frame.Ui.IProgressUi progressBarUi;
        private DispatcherTimer timer;
        private Dispatcher _uiDispatcher;
        private int progressPercentage;
        private bool isActive;

        public CommunicationProgress(Fdi.Frame.IFrame frame)
        {
            this.frame = frame;
            this._uiDispatcher = Dispatcher.CurrentDispatcher;

            // Timer
            this.timer = new DispatcherTimer();
            // Initialize the timer and set it to fire every 200ms:
            timer.Interval = new TimeSpan(0, 0, 0, 0, 200);
            timer.Tick += Timer_Tick;
        }

        private void StartProgress()
        {
            this.progressPercentage = 0;
            this._uiDispatcher.InvokeAsync(() =>
            {
                // Checked when the queued work runs, so IsActive set back to false before then
                // shows nothing.
                if (!this.isActive)
                {
                    return;
                }
                // A cancel from the frame's progress UI calls StopProgress, which ends the bar and
                // the timer but leaves IsActive unchanged.
                Fdi.Frame.Ui.CancelEventHandler cancel = new Fdi.Frame.Ui.CancelEventHandler(this.StopProgress);
                this.progressBarUi = this.frame.FrameUi.ShowProgress(string.Empty, cancel);
                timer.Start();  // This is only used for mocking purposes
                Logger.Debug("Start progress");
            }, System.Windows.Threading.DispatcherPriority.Send);
        }

        private void StopProgress()
        {
            Logger.Debug("Stop progress");
            // Runs directly on the calling thread, unlike start and update, which are marshalled
            // to the dispatcher.
            timer.Stop();
            this.progressPercentage = 0;
            this.progressBarUi?.EndProgress(null);
            this.progressBarUi = null;
        }

        private void UpdateProgress()
        {
            this._uiDispatcher.InvokeAsync(() =>
            {
                if (this.progressBarUi == null)
                {
                    return;
                }
                // This is only used for mocking purposes
                if (this.progressPercentage == 100)
                {
                    this.progressPercentage = 0;
                }
                else
                {
                    // The percentage cycles 0, 25, 50, 75, 100 and then back to 0.
                    this.progressPercentage += 25;
                }
                Logger.Debug("Update progress at : " + this.progressPercentage.ToString());
                Fdi.ProgressInfo progressInformation = new Fdi.ProgressInfo(this.progressPercentage);
                // A tick arriving after StopProgress cleared the progress UI is ignored above.
                this.progressBarUi.UpdateProgress(progressInformation);
            }, System.Windows.Threading.DispatcherPriority.Send);
        }

        private void Timer_Tick(object sender, EventArgs e)
        {
            UpdateProgress();
        }

        public bool IsActive
        {
            get
            {
                return this.isActive;
            }
            set
            {
                this.isActive = value;
                if (this.IsActive)
                {
                    this.StartProgress();
                }
                else
                {
                    this.StopProgress();
                }
            }
        }
    }
}
