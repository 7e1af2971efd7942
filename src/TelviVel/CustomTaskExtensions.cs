/*
 * Runs an action repeatedly on a dedicated thread until a cancellation token fires, and offers a
 * timed wait on a token.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

namespace TelviVel
{
    static class Repeat
    {
        public static Task Interval(TimeSpan pollInterval, Action action, CancellationToken token)
        {
            // LongRunning asks for a thread of its own. If the token is already cancelled, the
            // loop never starts.
            return Task.Factory.StartNew(() =>
            {
                for (; ; )
                {
                    try
                    {
                        // The action runs immediately on the first pass, then after each pause.
                        action.Invoke();

                        // WaitOne returns true as soon as cancellation is signalled, ending the
                        // loop; it returns false after a full interval, starting the next run.
                        if (token.WaitHandle.WaitOne(pollInterval))
                            break;
                    }
                    catch
                    {
                        // Any exception from the action ends the loop and faults the task.
                        throw;
                    }
                }
            }, token, TaskCreationOptions.LongRunning, TaskScheduler.Default);
        }
    }

    static class CancellationTokenExtensions
    {
        /// <summary>
        /// Returns true if cancellation arrives within the timeout, and false once the timeout
        /// passes.
        /// </summary>
        public static bool WaitCancellationRequested(this CancellationToken token, TimeSpan timeout)
        {
            return token.WaitHandle.WaitOne(timeout);
        }
    }
}
