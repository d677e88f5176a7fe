/*
 * Runs a delegate while holding a lock and passes its result or exception back to the caller. Each
 * method enters either a Monitor lock on an arbitrary object or one of the three
 * ReaderWriterLockSlim modes, and releases it when the delegate finishes, even when it throws. The
 * Ex variants accept a null locker and then run the delegate with no synchronization, so callers
 * can make locking optional by passing null. With a non-null locker they forward to the matching
 * plain method.
 */
namespace AlleVia.Common.Threading
{
    using System;
    using System.Collections.Concurrent;
    using System.Threading;

    /// <summary>
    /// Zjednodušující metody pro zámky.
    /// </summary>
    public static class ObjectThreadSafeExtensions
    {
        public static TResult InvokeLocked<TResult>(this object locker, Func<TResult> method)
        {
            // lock uses Monitor, which is reentrant for the same thread, so nested InvokeLocked
            // calls on one locker do not deadlock. A null locker throws ArgumentNullException
            // here, unlike InvokeLockedEx.
            lock (locker)
            {
                return method.Invoke();
            }
        }

        public static TResult InvokeReadOnlyLocked<TResult>(this ReaderWriterLockSlim locker, Func<TResult> method)
        {
            // Entering stays outside the try so that a failed EnterReadLock does not reach
            // finally. Otherwise ExitReadLock would be called on a lock this thread never held and
            // would throw SynchronizationLockException.
            locker.EnterReadLock();

            try
            {
                return method.Invoke();
            }
            finally
            {
                locker.ExitReadLock();
            }
        }

        public static TResult InvokeUpgradeableLocked<TResult>(this ReaderWriterLockSlim locker, Func<TResult> method)
        {
            // Only one thread can hold upgradeable mode at a time, though plain readers may run
            // alongside it. The delegate may call InvokeWriteLocked on the same lock to upgrade,
            // whereas doing so from inside InvokeReadOnlyLocked throws LockRecursionException.
            locker.EnterUpgradeableReadLock();

            try
            {
                return method.Invoke();
            }
            finally
            {
                locker.ExitUpgradeableReadLock();
            }
        }

        public static TResult InvokeWriteLocked<TResult>(this ReaderWriterLockSlim locker, Func<TResult> method)
        {
            locker.EnterWriteLock();

            try
            {
                return method.Invoke();
            }
            finally
            {
                locker.ExitWriteLock();
            }
        }
        public static void InvokeLocked(this object locker, Action action)
        {
            lock (locker)
            {
                action.Invoke();
            }
        }

        public static void InvokeReadOnlyLocked(this ReaderWriterLockSlim locker, Action action)
        {
            locker.EnterReadLock();

            try
            {
                action.Invoke();
            }
            finally
            {
                locker.ExitReadLock();
            }
        }

        public static void InvokeUpgradeableLocked(this ReaderWriterLockSlim locker, Action action)
        {
            locker.EnterUpgradeableReadLock();

            try
            {
                action.Invoke();
            }
            finally
            {
                locker.ExitUpgradeableReadLock();
            }
        }

        public static void InvokeWriteLocked(this ReaderWriterLockSlim locker, Action action)
        {
            locker.EnterWriteLock();

            try
            {
                action.Invoke();
            }
            finally
            {
                locker.ExitWriteLock();
            }
        }
        public static TResult InvokeLockedEx<TResult>(this object locker, Func<TResult> method)
        {
            // With a null locker the delegate runs directly on the calling thread and nothing
            // guards it. A non-null locker behaves exactly like InvokeLocked.
            if (locker == null) return method(); else return locker.InvokeLocked(method);
        }

        public static TResult InvokeReadOnlyLockedEx<TResult>(this ReaderWriterLockSlim locker, Func<TResult> method)
        {
            if (locker == null) return method(); else return locker.InvokeReadOnlyLocked(method);
        }

        public static TResult InvokeUpgradeableLockedEx<TResult>(this ReaderWriterLockSlim locker, Func<TResult> method)
        {
            if (locker == null) return method(); else return locker.InvokeUpgradeableLocked(method);
        }

        public static TResult InvokeWriteLockedEx<TResult>(this ReaderWriterLockSlim locker, Func<TResult> method)
        {
            if (locker == null) return method(); else return locker.InvokeWriteLocked(method);
        }
        public static void InvokeLockedEx(this object locker, Action action)
        {
            if (locker == null) action(); else locker.InvokeLocked(action);
        }

        public static void InvokeReadOnlyLockedEx(this ReaderWriterLockSlim locker, Action action)
        {
            if (locker == null) action(); else locker.InvokeReadOnlyLocked(action);
        }

        public static void InvokeUpgradeableLockedEx(this ReaderWriterLockSlim locker, Action action)
        {
            if (locker == null) action(); else locker.InvokeUpgradeableLocked(action);
        }

        public static void InvokeWriteLockedEx(this ReaderWriterLockSlim locker, Action action)
        {
            if (locker == null) action(); else locker.InvokeWriteLocked(action);
        }
    }
}
