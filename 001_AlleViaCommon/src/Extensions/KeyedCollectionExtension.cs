/*
 * Get-or-create for KeyedCollection, with and without a ReaderWriterLockSlim. The stored item's
 * key comes from the collection, not from the key argument, so constructor must build an item
 * whose key equals key, or later calls will not find it.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading;

namespace AlleVia.Common.Extensions
{
    public static class KeyedCollectionExtension
    {
        public static TValue Acquire<TKey, TValue>(this KeyedCollection<TKey, TValue> dict, TKey key, Func<TValue> constructor) 
        {
            TValue value;

            if (dict.Contains(key))
                value = dict[key];
            else
            {
                var newValue = constructor();
                dict.Add(newValue);
                value = newValue;
            }

            return value;
        }

        /// <summary>
        /// The constructor runs under the upgradeable lock. Only one thread can hold that lock at a
        /// time, so two callers cannot both build an item for the same key.
        /// </summary>
        public static TValue Acquire<TKey, TValue>(this KeyedCollection<TKey, TValue> dict, TKey key, ReaderWriterLockSlim locker, Func<TValue> constructor)
        {
            TValue value;

            locker.EnterUpgradeableReadLock();
            try
            {
                if (dict.Contains(key))
                    value = dict[key];
                else
                {
                    var newValue = constructor();
                    // The write lock is nested inside the upgradeable lock and released first.
                    locker.EnterWriteLock();
                    try
                    {
                        dict.Add(newValue);
                        value = newValue;
                    }
                    finally { locker.ExitWriteLock(); }
                }
            }
            finally { locker.ExitUpgradeableReadLock(); }

            return value;
        }
    }
}
