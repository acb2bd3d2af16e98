/*
 * Runs an async action after a delay, either once or repeatedly until cancelled.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
namespace Comunication.Utils

{
    public class PeriodicTask
    {
        public static async Task Run(Func<Task> action, TimeSpan period, CancellationToken cancellationToken)
        {
            while (!cancellationToken.IsCancellationRequested)
            {
                // The delay comes before each call and the action is awaited, so calls never
                // overlap and each gap is measured from the end of the previous call. Cancelling
                // during the delay throws TaskCanceledException out of Run.
                await Task.Delay(period, cancellationToken);

                if (!cancellationToken.IsCancellationRequested)
                    await action.Invoke();
            }
        }

        public static async Task RunOnce(Func<Task> action, TimeSpan period, CancellationToken cancellationToken)
        {
            await Task.Delay(period, cancellationToken);
            if (!cancellationToken.IsCancellationRequested)
                await action.Invoke();
        }
    }
}
