using System;
using System.Threading;

namespace AlleVia.Common.Threading
{
    /// <summary>
    /// Provides common operations for all locks.
    /// </summary>
    public abstract class Lock : IDisposable
    {
        /// <summary>
        /// Derived classes create and dispose this lock; the base class does not.
        /// </summary>
        protected ReaderWriterLockSlim locker;

        public abstract void Dispose();
    }
}
