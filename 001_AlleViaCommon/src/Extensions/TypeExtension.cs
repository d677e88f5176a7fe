using System;
using System.Collections.Concurrent;

namespace AlleVia.Common.Extensions
{
    public static class TypeExtension
    {
        /// <summary>
        /// Cache of boxed default instances, one per value type.
        /// </summary>
        static ConcurrentDictionary<Type, object> typeDefaults = new ConcurrentDictionary<Type, object>();
        /// <summary>
        /// Value types get a cached Activator.CreateInstance result, for example a boxed 0 for int.
        /// Reference types get null.
        /// </summary>
        public static object GetDefaultValue(this Type type) => type.IsValueType ? typeDefaults.GetOrAdd(type, t => Activator.CreateInstance(t)) : null;
    }
}
