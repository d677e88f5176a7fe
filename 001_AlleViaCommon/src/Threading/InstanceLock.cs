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
            // Ownership is granted only if this call creates the mutex. If another process already
            // created it, this process does not own it.
            instanceMutex = new Mutex(true, instanceHash);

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
