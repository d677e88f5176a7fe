using System;
using System.Reflection;
using AlleVia.Common.Extensions;
using AlleVia.Common.Persistence.Reflection;

namespace AlleVia.Common.Asynchronous
{
    /// <summary>
    /// Encapsulates a Begin/End method pair with one argument.
    /// </summary>
    /// <typeparam name="T">Type of the argument.</typeparam>
    /// <typeparam name="TResult">Result of the End method.</typeparam>
    public class AsyncExecution<T, TResult> : IAsyncExecution<TResult>
    {
        /// <summary>
        /// Both delegates are replaced together by RebindDelegates; the argument stays.
        /// </summary>
        private Func<T, AsyncCallback, object, IAsyncResult> begin;
        private Func<IAsyncResult, TResult> end;
        private T param;

        public AsyncExecution(Func<T, AsyncCallback, object, IAsyncResult> begin, Func<IAsyncResult, TResult> end, T param)
        {
            begin.ThrowIfNull(nameof(begin));
            end.ThrowIfNull(nameof(end));
            this.begin = begin;
            this.end = end;
            this.param = param;
        }

        public IAsyncResult BeginExecute(AsyncCallback callback, object state)
        {
            return begin(param, callback, state);
        }

        public TResult EndExecute(IAsyncResult asyncResult)
        {
            return end(asyncResult);
        }

        /// <summary>
        /// Rebinds delegates to another instance (Clone of this Method) 
        /// </summary>
        /// <param name="anotherInstance"></param>
        public void RebindDelegates(object anotherInstance)
        {
            anotherInstance.ThrowIfNull(nameof(anotherInstance));
            MethodInfo cb = anotherInstance.GetType().FindCompatibleMethod(begin.Method);
            MethodInfo ce = anotherInstance.GetType().FindCompatibleMethod(end.Method);
            if (cb == null || ce == null)
                throw new InvalidOperationException("Cannot find compatible method in given object type.");
            begin = (Func<T, AsyncCallback, object, IAsyncResult>)Delegate.CreateDelegate(typeof(Func<T, AsyncCallback, object, IAsyncResult>), anotherInstance, cb);
            end = (Func<IAsyncResult, TResult>)Delegate.CreateDelegate(typeof(Func<IAsyncResult, TResult>), anotherInstance, ce);
        }
    }
}
