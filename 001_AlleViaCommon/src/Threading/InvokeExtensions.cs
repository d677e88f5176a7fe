/*
 * Runs delegates on the thread that owns an ISynchronizeInvoke target. Each helper checks
 * InvokeRequired first and calls the delegate directly when no marshaling is needed, otherwise
 * through the target's Invoke or BeginInvoke. ObjectDisposedException and
 * InvalidOperationException are caught. Void helpers then do nothing, and most value-returning
 * helpers return default(TResult). The awaitable variants run the blocking Invoke on a thread-pool
 * thread, so the caller's thread is not held while the owning thread runs the delegate.
 */
using System;
using System.Threading.Tasks;

namespace AlleVia.Common.Threading
{
    /// <summary>
    /// Provides safe synchronization with UI thread.
    /// </summary>
    /// <remarks>Provides more simple syntax for syncronization with UI thread avoiding double checking for InvokeRequired.</remarks>
    public static class InvokeExtensions
    {
        /// <summary>
        /// Synchronuously invokes a given method.
        /// </summary>
        public static void SafeInvoke<T>(this T target, Action method) where T : System.ComponentModel.ISynchronizeInvoke
        {
            try
            {
                // A null target counts as needing no marshaling, so the action runs on the calling
                // thread.
                if (target != null && target.InvokeRequired)
                    target.Invoke(method, null);
                else
                    method.Invoke();
            }
            catch (ObjectDisposedException) { }
            catch (InvalidOperationException) { }
        }

        /// <summary>
        /// Asynchronously invokes a given method.
        /// </summary>
        public static void SafeInvokeAsync<T>(this T target, Action method) where T : System.ComponentModel.ISynchronizeInvoke
        {
            try
            {
                // With no target, the delegate's own BeginInvoke queues the action to the thread
                // pool. With a target, the action is posted to the owning thread without waiting
                // for it to finish.
                if (target == null)
                    method.BeginInvoke(null, null);
                else
                    target.BeginInvoke(method, null);
            }
            catch (ObjectDisposedException) { }
            catch (InvalidOperationException) { }
        }

        public static async Task SafeInvokeAsync2<T>(this T target, Action method) where T : System.ComponentModel.ISynchronizeInvoke
        {
            // On the owning thread the action runs synchronously and the returned task is already
            // complete. Exceptions from the action are not caught on this path.
            if (!target.InvokeRequired)
            {
                method.Invoke();
            }
            else
            {
                try
                {
                    // Task.Run blocks a pool thread in the synchronous Invoke, so the await
                    // resumes only once the owning thread has finished the action.
                    await Task.Run(() => target.Invoke(method, null));
                }
                catch (ObjectDisposedException) { }
                catch (InvalidOperationException) { }
            }
        }
        
        public static async Task<TResult> SafeInvokeAsync2<T, TResult>(this T target, Func<TResult> method) where T : System.ComponentModel.ISynchronizeInvoke
        {
            if (!target.InvokeRequired)
                return method.Invoke();

            try
            {
                return await Task.Run(() => (TResult)target.Invoke(method, null));
            }
            catch (ObjectDisposedException) { }
            catch (InvalidOperationException) { }
            // Reached only after one of the two caught exceptions, so callers cannot tell a
            // skipped call from a function that returned default.
            return default(TResult);
        }

        public static async Task SafeInvokeAsync<T>(this T target, Func<Task> taskFactory) where T : System.ComponentModel.ISynchronizeInvoke
        {
            if (!target.InvokeRequired)
            {
                await taskFactory.Invoke();
            }
            else
            {
                try
                {
                    // The factory is marshaled so the task is created on the owning thread. Invoke
                    // returns that Task as object; it is cast back and awaited on the pool thread,
                    // so the caller resumes only after all the asynchronous work ends.
                    await Task.Run(async () => await (Task)target.Invoke(new Func<Task>(() => taskFactory.Invoke()), null));
                }
                catch (ObjectDisposedException) { }
                catch (InvalidOperationException) { }
            }
        }

        public static async Task<TResult> SafeInvokeAsync<T, TResult>(this T target, Func<Task<TResult>> taskFactory) where T : System.ComponentModel.ISynchronizeInvoke
        {
            if (!target.InvokeRequired)
                return await taskFactory.Invoke();

            try
            {
                return await Task.Run(async () => await (Task<TResult>)target.Invoke(new Func<Task<TResult>>(() => taskFactory.Invoke()), null));
            }
            catch (ObjectDisposedException) { }
            catch (InvalidOperationException) { }
            return default(TResult);
        }

        /// <summary>
        /// Synchronuously invokes a given method.
        /// </summary>
        public static void SafeInvoke<T, TParam>(this T target, Action<TParam> method, TParam param) where T : System.ComponentModel.ISynchronizeInvoke
        {
            try
            {
                if (target != null && target.InvokeRequired)
                    target.Invoke(method, new object[] { param });
                else
                    method.Invoke(param);
            }
            catch (ObjectDisposedException) { }
            catch (InvalidOperationException) { }
        }

        /// <summary>
        /// Asynchronously invokes a given method.
        /// </summary>
        public static void SafeInvokeAsync<T, TParam>(this T target, Action<TParam> method, TParam param) where T : System.ComponentModel.ISynchronizeInvoke
        {
            try
            {
                if (target == null)
                    method.BeginInvoke(param, null, null);
                else
                    target.BeginInvoke(method, new object[] { param });
            }
            catch (ObjectDisposedException) { }
            catch (InvalidOperationException) { }
        }

        /// <summary>
        /// Synchronuously invokes a given function which has a return value.
        /// </summary>
        public static TResult SafeInvoke<T, TResult>(this T target, Func<TResult> method) where T : System.ComponentModel.ISynchronizeInvoke
        {
            // Becomes true once the user function begins. It separates failures before the call
            // (swallowed, default returned) from ObjectDisposedException or
            // InvalidOperationException raised after the function started, which are rethrown.
            bool started = false;
            Func<TResult> run = () => { started = true; return method.Invoke(); };
            try
            {
                if (target != null && target.InvokeRequired)
                    return (TResult)target.Invoke(run, null);
                else
                    return run.Invoke();
            }
            catch (ObjectDisposedException) { if (started) throw; }
            catch (InvalidOperationException) { if (started) throw; }
            // Example: if target.Invoke throws ObjectDisposedException before run executes,
            // started stays false and the caller gets default(TResult), such as null or 0.
            return default(TResult);
        }

        /// <summary>
        /// Synchronuously invokes a given function which has a return value.
        /// </summary>
        public static TResult SafeInvoke<T, TParam, TResult>(this T target, Func<TParam, TResult> method, TParam param) where T : System.ComponentModel.ISynchronizeInvoke
        {
            bool started = false;
            // Same started flag as above, with param passed through the object array to the
            // wrapper.
            Func<TParam, TResult> run = p => { started = true; return method.Invoke(p); };
            try
            {
                if (target != null && target.InvokeRequired)
                    return (TResult)target.Invoke(run, new object[] { param });
                else
                    return run.Invoke(param);
            }
            catch (ObjectDisposedException) { if (started) throw; }
            catch (InvalidOperationException) { if (started) throw; }
            return default(TResult);
        }
    }
}
