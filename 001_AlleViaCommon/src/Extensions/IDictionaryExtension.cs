/*
 * Extension methods that read, insert and update entries of an IDictionary, optionally guarded by
 * a caller-supplied ReaderWriterLockSlim, plus a breadth-first walk that spreads marks from
 * sub-tree roots to their descendants. Methods that might write first look up keys under an
 * upgradeable read lock and take the write lock only when something has to change. Overloads
 * without a locker pass null and forward to the locker overloads. The bulk setters return how many
 * keys were newly added, so overwriting an existing key never raises the count. TryAddCore and
 * AddOrUpdateCore carry the shared logic for their public overloads.
 */
using AlleVia.Common.Threading;
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace AlleVia.Common.Extensions
{
    using System.Collections.Concurrent;
    using static ObjectThreadSafeExtensions;

    public static class IDictionaryExtension
    {
        public static TValue Acquire<TKey, TValue>(this IDictionary<TKey, TValue> dict, TKey key) where TValue : new() => Acquire(dict, key, (ReaderWriterLockSlim)null);
        /// <summary>
        /// Looks up the key under the upgradeable lock and takes the write lock only to add a new
        /// default-constructed TValue, which is then returned.
        /// </summary>
        public static TValue Acquire<TKey, TValue>(this IDictionary<TKey, TValue> dict, TKey key, ReaderWriterLockSlim locker) where TValue : new()
        {
            return locker.InvokeUpgradeableLockedEx(() =>
            {
                if (dict.ContainsKey(key))
                    return dict[key];

                var value = new TValue();
                locker.InvokeWriteLockedEx(() => dict.Add(key, value));
                return value;
            });
        }

        /// <summary>
        /// The constructor runs only when the key is absent, and it runs while the upgradeable lock
        /// is held.
        /// </summary>
        public static TValue Acquire<TKey, TValue>(this IDictionary<TKey, TValue> dict, TKey key, Func<TValue> constructor) => Acquire(dict, key, null, constructor);
        public static TValue Acquire<TKey, TValue>(this IDictionary<TKey, TValue> dict, TKey key, ReaderWriterLockSlim locker, Func<TValue> constructor)
        {
            return locker.InvokeUpgradeableLockedEx(() =>
            {
                if (dict.ContainsKey(key))
                    return dict[key];

                var value = constructor();
                locker.InvokeWriteLockedEx(() => dict.Add(key, value));
                return value;
            });
        }

        public static bool GetValues<TKey, TValue>(this IDictionary<TKey, TValue> dict, IEnumerable<TKey> keys, out TValue[] values, out TKey[] missingKeys) => dict.GetValues(null, keys, out values, out missingKeys);
        /// <summary>
        /// Splits keys into present values and missing keys and returns true only when nothing is
        /// missing.
        /// </summary>
        public static bool GetValues<TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TKey> keys, out TValue[] values, out TKey[] missingKeys)
        {
            dict.ThrowIfNull();
            keys.ThrowIfNullOrNullElements("keys");

            if (locker != null) locker.EnterReadLock();
            try
            {
                // The first pass only counts, so both arrays can be sized exactly. keys is
                // enumerated twice, so it must yield the same sequence both times.
                int v = 0, m = 0;
                foreach (var key in keys)
                    if (dict.ContainsKey(key))
                        v++;
                    else
                        m++;

                values = new TValue[v];
                missingKeys = new TKey[m];
                // Arrays are filled from the end with --v and --m, so results come out in reverse
                // key order: for keys a, b, c, all present, v starts at 3 and c lands at index 0,
                // a at index 2. A duplicate key is counted and stored once per occurrence.
                foreach (var key in keys)
                    if (dict.ContainsKey(key))
                        values[--v] = dict[key];
                    else
                        missingKeys[--m] = key;

                return missingKeys.Length == 0;
            }
            finally { if (locker != null) locker.ExitReadLock(); }
        }

        public static int SetValues<TKey, TValue>(this IDictionary<TKey, TValue> dict, IEnumerable<KeyValuePair<TKey, TValue>> keyedValues, bool @override) => dict.SetValues(null, keyedValues, @override);
        public static int SetValues<TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<KeyValuePair<TKey, TValue>> keyedValues, bool @override) => dict.SetValues(locker, keyedValues, kv => kv.Key, kv => kv.Value, @override);
        public static int SetValues<TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TValue> values, Func<TValue, TKey> getKey, bool @override) => dict.SetValues(locker, values, getKey, v => v, @override);
        public static int SetValues<TItem, TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TItem> items, Func<TItem, TKey> getKey, Func<TItem, TValue> getValue, bool @override)
        {
            dict.ThrowIfNull();
            getKey.ThrowIfNull();
            getValue.ThrowIfNull();

            items.ThrowIfNullOrNullElements("keyedValues");
            if (!items.Any()) return 0;

            if (locker != null) locker.EnterUpgradeableReadLock();
            try
            {
                // Without @override, a batch whose keys all exist changes nothing, so this returns
                // 0 without taking the write lock.
                if (!@override && items.All(item => dict.ContainsKey(getKey(item)))) return 0;

                // The write lock is entered while the upgradeable lock is held and released first,
                // in the inner finally, keeping the exit order the lock requires.
                if (locker != null) locker.EnterWriteLock();
                try
                {
                    var countOld = dict.Count;
                    foreach (var item in items)
                    {
                        var key = getKey(item);
                        if (@override || !dict.ContainsKey(key))
                            dict[key] = getValue(item);
                    }

                    // Example: dict holds a, items are a and b, @override is true: a is
                    // overwritten, b is added, the result is 1.
                    return dict.Count - countOld;
                }
                finally { if (locker != null) locker.ExitWriteLock(); }
            }
            finally { if (locker != null) locker.ExitUpgradeableReadLock(); }
        }

        #region TryAdds

        #region KeyedValues

        public static IEnumerable<KeyValuePair<TKey, TValue>> TryAdd<TKey, TValue>(this IDictionary<TKey, TValue> dict, IEnumerable<KeyValuePair<TKey, TValue>> keyedValues) => dict.TryAdd(null, keyedValues);
        /// <summary>
        /// ToDictionary throws if two added entries share a key.
        /// </summary>
        public static IDictionary<TKey, TValue> TryAdd<TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<KeyValuePair<TKey, TValue>> keyedValues) => dict.TryAddCore(locker, keyedValues, kv => kv.Key, kv => kv.Value).ToDictionary(iv => iv.Key, iv => iv.Value);

        #endregion

        public static IDictionary<TKey, TValue> TryAdd<TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TKey> keys, Func<TKey, TValue> getValue) => dict.TryAddCore(locker, keys, key => key, getValue).ToDictionary(iv => iv.Key, iv => iv.Value);

        /// <summary>
        /// Returns the added values themselves, not their keys.
        /// </summary>
        public static IEnumerable<TValue> TryAdd<TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TValue> values, Func<TValue, TKey> getKey) => dict.TryAddCore(locker, values, getKey, value => value).Select(iv => iv.Item).ToArray();
        /// <summary>
        /// Maps each added item to the key and value stored for it.
        /// </summary>
        public static IDictionary<TItem, KeyValuePair<TKey, TValue>> TryAdd<TItem, TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TItem> items, Func<TItem, TKey> getKey, Func<TItem, TValue> getValue) => dict.TryAddCore(locker, items, getKey, getValue).ToDictionary(iiv => iiv.Item, iiv => new KeyValuePair<TKey, TValue>(iiv.Key, iiv.Value));
        /// <summary>
        /// Adds only items whose key is absent and returns those items with their keys and their
        /// stored values. getValue is called only for items that are actually added.
        /// </summary>
        private static IEnumerable<ItemKeyValue<TItem, TKey, TValue>> TryAddCore<TItem, TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TItem> items, Func<TItem, TKey> getKey, Func<TItem, TValue> getValue)
        {
            dict.ThrowIfNull();
            getKey.ThrowIfNull();
            getValue.ThrowIfNull();

            items.ThrowIfNullOrNullElements("keyedValues");

            var newItemKeyValues = Enumerable.Empty<ItemKeyValue<TItem, TKey, TValue>>();
            locker.InvokeUpgradeableLockedEx(() =>
            {
                // ToArray forces the key lookups to run now, inside the upgradeable lock, rather
                // than later when the caller enumerates the result.
                newItemKeyValues = items.Select(item =>
                {
                    var itemKeyValue = new ItemKeyValue<TItem, TKey, TValue> { Item = item, Key = getKey(item) };
                    // Value stays default until the item is added below.
                    itemKeyValue.Value = default(TValue);
                    return itemKeyValue;
                }).Where(itemKeyValue => !dict.ContainsKey(itemKeyValue.Key)).ToArray();

                if (newItemKeyValues.Any())
                    locker.InvokeWriteLockedEx(() =>
                    {
                        // Assigning Value inside the Add call keeps the computed value on the
                        // returned record. Two new items with the same key make the second Add
                        // throw, so new keys must be distinct.
                        foreach (var itemKeyValue in newItemKeyValues)
                            dict.Add(itemKeyValue.Key, itemKeyValue.Value = getValue(itemKeyValue.Item));
                    });
            });

            return newItemKeyValues;
        }

        #endregion

        #region Add or Update

        /// <summary>
        /// For reference-type values changed in place: the wrapper hands the same object back, so
        /// the slot is rewritten with the value it already holds.
        /// </summary>
        public static int AddOrUpdate<TItem, TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TItem> items, Func<TItem, TKey> keySelector, Func<TItem, TValue> valueFactory, Action<TItem, TValue> valueUpdater) where TValue : class
        {
            dict.ThrowIfNull();
            keySelector.ThrowIfNull();
            valueFactory.ThrowIfNull();
            valueUpdater.ThrowIfNull();

            return dict.AddOrUpdateCore(locker, items, keySelector, valueFactory, (item, value) => { valueUpdater(item, value); return value; });
        }
        public static int AddOrUpdate<TItem, TKey, TValue>(this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TItem> items, Func<TItem, TKey> keySelector, Func<TItem, TValue> valueFactory, Func<TItem, TValue, TValue> valueUpdater)
        {
            dict.ThrowIfNull();
            keySelector.ThrowIfNull();
            valueFactory.ThrowIfNull();
            valueUpdater.ThrowIfNull();
 
            return dict.AddOrUpdateCore(locker, items, keySelector, valueFactory, valueUpdater);
        }

        private static int AddOrUpdateCore<TItem, TKey, TValue>( this IDictionary<TKey, TValue> dict, ReaderWriterLockSlim locker, IEnumerable<TItem> items, Func<TItem, TKey> keySelector, Func<TItem, TValue> valueFactory, Func<TItem, TValue, TValue> valueUpdater)
        {
            // Items are materialised once so they are enumerated a single time. An empty input
            // returns 0 before the null-element check and without locking.
            var aItems = items.ToArray();
            if (aItems.Length == 0) return 0;
            aItems.ThrowIfNullOrNullElements(nameof(items));

            // The whole batch runs under one write lock, so no reader sees it half applied.
            return locker.InvokeWriteLockedEx(() =>
            {
                var countOld = dict.Count;
                foreach (var item in aItems)
                {
                    var key = keySelector(item);
                    // An existing key's value goes through valueUpdater and a missing key's
                    // through valueFactory. Example: dict holds a = 1, items are a and b: a is
                    // updated, b is created, the method returns 1.
                    dict[key] = dict.ContainsKey(key) ? valueUpdater(item, dict[key]) : valueFactory(item);
                }

                return dict.Count - countOld;
            });
        }

        #endregion

        #region Weak Value

        public static TValue GetValue<TKey, TValue>(this IDictionary<TKey, WeakReference<TValue>> dict, TKey key) where TValue : class
        {
            // Returns null both for a missing key and for a target that has already been
            // collected.
            return dict.ContainsKey(key) && dict[key].TryGetTarget(out TValue value) ? value : null;
        }

        public static bool TryGetValues<TKey, TValue>(this IDictionary<TKey, WeakReference<TValue>> dict, ReaderWriterLockSlim locker, IEnumerable<TKey> keys, out List<TValue> values, out List<TKey> missingKeys) where TValue : class
        {
            // The locals exist because C# lambdas cannot capture out parameters. The lambda fills
            // the locals, and they are copied back afterwards.
            List<TValue> vals = values = new List<TValue>();
            List<TKey> missings = missingKeys = new List<TKey>();

            // A null or empty key set returns true with two empty lists and takes no lock.
            if (keys == null || !keys.Any())
                return true;

            locker.InvokeReadOnlyLockedEx(() =>
            {
                foreach (var key in keys)
                {
                    // A key whose target has been collected is reported as missing.
                    var value = dict.GetValue(key);
                    if (value != null)
                        vals.Add(value);
                    else
                        missings.Add(key);
                }
            });

            values = vals;
            missingKeys = missings;
            return missingKeys.Count == 0;
        }
        #endregion

        public static IEnumerable<KeyValuePair<TNode, TMark>> MarkSubTreeNodes<TNode, TMark>(this IReadOnlyDictionary<TNode, TMark> subTreeRoots, Func<TNode, IEnumerable<TNode>> childNodeSelector)
        {
            subTreeRoots.ThrowIfNull(nameof(subTreeRoots));
            childNodeSelector.ThrowIfNull(nameof(childNodeSelector));

            return MarkSubTreeNodesUnsafe(subTreeRoots, childNodeSelector);
        }

        /// <summary>
        /// Walks level by level: each child gets the mark of the parent it was reached from.
        /// Children that are themselves roots are skipped, so they keep their own mark and are not
        /// walked again from this parent. Example: roots A: x and D: y, A has children B and D, B
        /// has child C: the result is A: x, D: y, B: x, C: x, plus D's descendants marked y.
        /// </summary>
        internal static IEnumerable<KeyValuePair<TNode, TMark>> MarkSubTreeNodesUnsafe<TNode, TMark>(IReadOnlyDictionary<TNode, TMark> subTreeRoots, Func<TNode, IEnumerable<TNode>> childNodeSelector)
        {
            var marks = (IEnumerable<KeyValuePair<TNode, TMark>>)subTreeRoots;

            var levelNodeTreeKeys = (IReadOnlyCollection<KeyValuePair<TNode, TMark>>)subTreeRoots;
            while (levelNodeTreeKeys.Any())
            {
                var levelNodeTreeKeysNew = new List<KeyValuePair<TNode, TMark>>();
                foreach (var nodeTreeKey in levelNodeTreeKeys)
                {
                    var newChildNodes = childNodeSelector(nodeTreeKey.Key).Where(folder => !subTreeRoots.ContainsKey(folder));
                    levelNodeTreeKeysNew.AddRange(newChildNodes.Select(childNode => new KeyValuePair<TNode, TMark>(childNode, nodeTreeKey.Value)));
                }

                // Concat only chains sequences together; each finished level is already a List, so
                // the returned sequence does not call childNodeSelector again.
                marks = marks.Concat(levelNodeTreeKeysNew);
                levelNodeTreeKeys = levelNodeTreeKeysNew;
            }

            return marks;
        }

        /// <summary>
        /// Mutable record so TryAddCore can fill Value after filtering.
        /// </summary>
        private class ItemKeyValue<TItem, TKey, TValue>
        {
            public TItem Item;
            public TKey Key;
            public TValue Value;
        }
    }
}
