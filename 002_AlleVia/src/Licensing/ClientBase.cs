using System;
using System.Threading;
using AlleVia.Licensing.Contracts;
using AlleVia.Common.Asynchronous;
using AlleVia.Common.Base;
using AlleVia.Common.Persistence.Reflection;

namespace AlleVia.Licensing
{
    /// <summary>
    /// Licencing genric client code
    /// </summary>
    /// <remarks>
    /// Derive classes should implement the next next methods in order to running OK:
    /// 1. <see cref="ClientBase.CreateClientProxy"/>
    /// 2. <see cref="ClientBase.DestroyClientProxy"/>
    /// 3. Create a receiver object
    /// </remarks>

    public abstract class ClientBase
    {
        /// <summary>
        /// Namespace of the Client type, shared by derived clients; it is resolved once, when the
        /// type is first used.
        /// </summary>
        protected static readonly string LRSNS = typeof(Client).Namespace;
        /// <summary>
        /// The keep-alive timer pings the server every 30 seconds and is paused while the exception
        /// handler runs.
        /// </summary>
        protected static readonly TimeSpan KEEP_ALIVE_TIMER_PERIOD = TimeSpan.FromSeconds(30);

        /// <summary>
        /// Custom mode only changes behaviour when WaitDialog or ExceptionHandler is set; without
        /// them it behaves like Silent.
        /// </summary>
        public enum ClientMode
        {
            /// <summary>
            /// Silently communicates with License Server
            /// </summary>
            Silent,
            /// <summary>
            /// Uses <see cref="ClientBase.WaitDialog"/> and <see cref="ClientBase.ExceptionHandler"/>
            /// </summary>
            Custom
        }

        protected Contracts.ContractExtensions contractExtensions;

        /// <summary>
        /// Returned by ExceptionHandler to tell Run how to continue after a failed server call.
        /// </summary>
        public enum ExceptionHandlerResult 
        { 
            /// <summary>
            /// Run then returns default(TResult), so callers get false, null or zero instead of an
            /// exception.
            /// </summary>
            NoAction, 
            Retry,
            /// <summary>
            /// Destroys and recreates the proxy, rebinds the pending call to the new
            /// ServerContract, then runs it again.
            /// </summary>
            Reconnect,
            /// <summary>
            /// Ends the whole process through ForceQuitApplication, not only this client.
            /// </summary>
            Quit 
        }

        /// <summary>
        /// Guards keepAliveTimer; the timer callback also takes it, so a ping never overlaps a
        /// change to the timer.
        /// </summary>
        protected object locker = new object();
        
        private ClientMode mode = ClientMode.Silent;
        private Timer keepAliveTimer;
        private bool keepAlive;
        private WaitDialog waitDialog;
        private Func<Exception, ExceptionHandlerResult> exceptionHandler;

        protected abstract ILicenseServerContract ServerContract { get; }

        /// <summary>
        /// Client has to create an instance of the proxy class
        /// </summary>
        protected abstract void CreateClientProxy();

        /// <summary>
        /// Client has to destroy an instance of the proxy class
        /// </summary>
        protected abstract void DestroyClientProxy();

        public ClientMode Mode
        {
            get { return mode; }
            set { mode = value; }
        }

        public string Company
        {
            get { return Run(new Function<string>(() => ServerContract.Company)); }
        }

        /// <summary>
        /// Indicates whether the client will keepalive the license server connection
        /// </summary>
        public bool KeepAlive
        {
            get { return keepAlive; }
            set 
            { 
                lock (locker) 
                {
                    keepAlive = value;
                    // Setting true twice keeps the existing timer, and setting false with no timer
                    // does nothing.
                    if (value && keepAliveTimer == null)
                    {
                        // Due time zero sends the first ping at once; the callback checks for null
                        // because the timer may have been disposed after the tick was queued, and
                        // skips the ping while there is no proxy.
                        keepAliveTimer = new Timer(
                            (state) => { lock (locker) { if (keepAliveTimer != null && ServerContract != null) Run(new Function<bool>((state as ClientBase).ServerContract.IsAlive)); } }, 
                            this, 
                            TimeSpan.Zero, 
                            KEEP_ALIVE_TIMER_PERIOD);
                    }
                    else if (!value && keepAliveTimer != null)
                    {
                        // Nulling the field after Dispose makes a late callback skip its ping.
                        keepAliveTimer.Dispose();
                        keepAliveTimer = null;
                    }
                }
            }
        }

        /// <summary>
        /// WaitDialog to use when running async function (when Mode == <see cref="ClientMode.Custom"/>)
        /// </summary>
        public WaitDialog WaitDialog
        {
            get { return waitDialog; }
            set { waitDialog = value; }
        }

        /// <summary>
        /// Action when exception occurs
        /// </summary>
        public Func<Exception, ExceptionHandlerResult> ExceptionHandler
        {
            get { return exceptionHandler; }
            set { exceptionHandler = value; }
        }

        public event EventHandler<EventArgs> BeforeForceQuit = delegate { };

        protected ClientBase()
        {
            ExceptionHandler = null;
        }

        /// <summary>
        /// Only Custom mode with a handler set can ask for retry, reconnect or quit; otherwise
        /// every failure becomes NoAction.
        /// </summary>
        protected ExceptionHandlerResult HandleException(Exception exception)
        {
            if (Mode == ClientMode.Custom && ExceptionHandler != null)
            {
                // Stops the timer while a possibly interactive handler runs, so pings cannot fail
                // and call the handler again.
                lock (locker) if (keepAliveTimer != null) keepAliveTimer.Change(Timeout.Infinite, Timeout.Infinite);
                ExceptionHandlerResult result = ExceptionHandler(exception);
                // Restarts with a full period rather than zero, so the next ping waits 30 seconds
                // after the handler returns.
                lock (locker) if (keepAliveTimer != null) keepAliveTimer.Change(KEEP_ALIVE_TIMER_PERIOD, KEEP_ALIVE_TIMER_PERIOD);

                return result;// Not thread safe
            }

            return ClientBase.ExceptionHandlerResult.NoAction;
        }

        /// <summary>
        /// Runs with the wait dialog allowed.
        /// </summary>
        protected TResult Run<TResult>(IAsyncExecution<TResult> asyncExecution)
        {
            return Run(asyncExecution, false);
        }

        /// <summary>
        /// Runs server function asynchronously
        /// </summary>
        /// <typeparam name="TResult">Function result type</typeparam>
        /// <param name="asyncExecution"></param>
        /// <param name="alwaysSilent"></param>
        protected TResult Run<TResult>(IAsyncExecution<TResult> asyncExecution, bool alwaysSilent)
        {
            try
            {
                // Only the two defined modes are handled; any other value falls through to
                // default(TResult).
                switch (Mode)
                {
                    case ClientMode.Silent:
                        return AsyncExecutor<TResult>.RunOne(asyncExecution);

                    case ClientMode.Custom:
                        // alwaysSilent skips the dialog even in Custom mode, for calls that must
                        // not show UI.
                        return alwaysSilent || WaitDialog == null ? 
                            AsyncExecutor<TResult>.RunOne(asyncExecution) : 
                            WaitDialog.RunAsync(asyncExecution);
                }
            }
            catch (Exception exception)
            {
                switch (HandleException(exception))
                {
                    case ExceptionHandlerResult.Quit:
                        ForceQuitApplication();
                        break;

                    case ExceptionHandlerResult.Retry:
                        // Retry recurses with no limit, so a handler that keeps returning Retry
                        // keeps calling the server.
                        return Run(asyncExecution, alwaysSilent);

                    // Reconnect needs the execution to implement IRebindable so it can target the
                    // new proxy.
                    case ExceptionHandlerResult.Reconnect:
                        DestroyClientProxy();
                        CreateClientProxy();
                        (asyncExecution as IRebindable).RebindDelegates(ServerContract);
                        return Run(asyncExecution, alwaysSilent);
                }
            }

            // Reached after NoAction, or after Quit if the process has not exited yet.
            return default(TResult);
        }

        /// <summary>
        /// Synchronous variant with no wait dialog; the keep-alive ping and the Company getter use
        /// it.
        /// </summary>
        protected TResult Run<TResult>(IFunction<TResult> function)
        {
            try
            {
                return function.Execute();
            }
            catch (Exception exception)
            {
                switch (HandleException(exception))
                {
                    case ExceptionHandlerResult.Quit:
                        ForceQuitApplication();
                        break;

                    case ExceptionHandlerResult.Retry:
                        return Run(function);

                    case ExceptionHandlerResult.Reconnect:
                        DestroyClientProxy();
                        CreateClientProxy();
                        (function as IRebindable).RebindDelegates(ServerContract);
                        return Run(function);
                }
            }

            return default(TResult);
        }

        /// <summary>
        /// Subscribers to BeforeForceQuit run before the proxy is torn down and before the process
        /// exits with code 0.
        /// </summary>
        protected void ForceQuitApplication()
        {
            BeforeForceQuit(this, EventArgs.Empty);
            DestroyClientProxy();
            Environment.Exit(0);
        }
    }
}
