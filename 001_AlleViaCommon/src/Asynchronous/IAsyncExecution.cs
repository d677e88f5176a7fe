using System;
using AlleVia.Common.Persistence.Reflection;

namespace AlleVia.Common.Asynchronous
{
    /// <summary>
    /// An operation run in the Begin/End pattern. Rebinding moves it to another instance of the
    /// object it was started on, e.g. a recreated proxy.
    /// </summary>
    /// <typeparam name="TResult">Result of the operation.</typeparam>
    public interface IAsyncExecution<TResult> : IRebindable
    {
        IAsyncResult BeginExecute(AsyncCallback callback, object state);

        /// <summary>
        /// Blocks until the operation has ended; an exception of the operation is thrown here.
        /// </summary>
        TResult EndExecute(IAsyncResult asyncResult);
    }
}
