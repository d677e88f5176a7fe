using System;
using AlleVia.Common.Extensions;

namespace AlleVia.Common.Asynchronous
{
    /// <summary>
    /// Runs asynchronous executions from a thread that waits for their result.
    /// </summary>
    /// <typeparam name="TResult">Result of the execution.</typeparam>
    public static class AsyncExecutor<TResult>
    {
        /// <summary>
        /// Starts one execution and waits until it has ended. Exceptions of Begin and End reach the
        /// caller.
        /// </summary>
        public static TResult RunOne(IAsyncExecution<TResult> asyncExecution)
        {
            asyncExecution.ThrowIfNull(nameof(asyncExecution));
            IAsyncResult asyncResult = asyncExecution.BeginExecute(null, null);
            return asyncExecution.EndExecute(asyncResult);
        }
    }
}
