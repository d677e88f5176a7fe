namespace AlleVia.Common.Threading
{
    using System;
    using System.Threading;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Zámek pro globální synchronizaci. Vždy je nutné instanci uvolnit!
    /// </summary>
    public class InstanceLock : IDisposable
    {
        private Mutex instanceMutex;

        public bool FirstInstance { get; private set; }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public InstanceLock(string instanceHash)
        {
            // Ownership is not requested at creation; it is acquired below only if no other process
            // holds the mutex.
            instanceMutex = new Mutex(false, instanceHash);

            // Pokud je hlavní instance již spuštěna, FirstInstance je false
            FirstInstance = instanceMutex.WaitOne(TimeSpan.Zero, true);
        }

        public void Dispose()
        {
            if (instanceMutex != null)
            {
                // Only the owning process may release the mutex. Releasing it from any other
                // process would throw.
                if (FirstInstance) instanceMutex.ReleaseMutex();
                instanceMutex.Close();
            }
        }
    }
}
