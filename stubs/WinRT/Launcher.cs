// Stand-in for WinRT's Windows.System.Launcher and Windows.Foundation.IAsyncOperation: the URI goes to the
// shell, as the desktop Process.Start does.
using System;
using System.Diagnostics;
using System.Threading.Tasks;

namespace Windows.Foundation
{
    /// <summary>
    /// GetResults here blocks until the launch finishes, whereas WinRT's GetResults fails when
    /// called before the operation has completed.
    /// </summary>
    public interface IAsyncOperation<TResult>
    {
        TResult GetResults();
    }

    internal sealed class TaskOperation<TResult> : IAsyncOperation<TResult>
    {
        private readonly Task<TResult> _task;

        public TaskOperation(Task<TResult> task)
        {
            _task = task;
        }

        public TResult GetResults()
        {
            return _task.Result;
        }
    }
}

namespace Windows.System
{
    public static class Launcher
    {
        public static Windows.Foundation.IAsyncOperation<bool> LaunchUriAsync(Uri uri)
        {
            return new Windows.Foundation.TaskOperation<bool>(Task.Run(() =>
            {
                try
                {
                    return Process.Start(new ProcessStartInfo(uri.ToString()) { UseShellExecute = true }) != null;
                }
                catch (Exception)
                {
                    return false;
                }
            }));
        }
    }
}
