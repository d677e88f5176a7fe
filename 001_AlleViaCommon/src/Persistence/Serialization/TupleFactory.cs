/*
 * Builds System.Tuple instances from a dictionary of ordered item values, and turns tuples back
 * into such dictionaries. CreateObject reads the item list under ORDERED_ITEMS_KEY and optional
 * item types under ORDERED_ITEMS_TYPES_KEY. It then finds the private MakeTupleN method matching
 * the item count by name, closes it over the item types and invokes it. GetObjectData walks up to
 * the tuple base type and collects its non-public instance fields, giving the list shape
 * CreateObject expects. CreateTupleType separately closes the open Tuple definition for 1 to 8
 * type arguments.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace AlleVia.Common.Persistence.Serialization
{
    internal class TupleFactory : IObjectFactory
    {
        /// <summary>
        /// Dictionary keys shared with ClassSerializationInfoEx, which adds the types entry before
        /// calling CreateObject.
        /// </summary>
        internal const string ORDERED_ITEMS_KEY = "orderedList";
        internal const string ORDERED_ITEMS_TYPES_KEY = "orderedItemsTypes";

        #region Specific tuple creators

        /// <summary>
        /// CreateObject finds each MakeTupleN by its name, so renaming one or changing its
        /// parameters breaks that lookup. Each method checks the item count and casts items to its
        /// type arguments, throwing InvalidCastException on a mismatch.
        /// </summary>
        private static Tuple<T> MakeTuple1<T>(params object[] items)
        {
            if (items == null || items.Length != 1)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T>((T)items[0]);
        }

        private static Tuple<T1, T2> MakeTuple2<T1, T2>(params object[] items)
        {
            if (items == null || items.Length != 2)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T1, T2>((T1)items[0], (T2)items[1]);
        }

        private static Tuple<T1, T2, T3> MakeTuple3<T1, T2, T3>(params object[] items)
        {
            if (items == null || items.Length != 3)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T1, T2, T3>((T1)items[0], (T2)items[1], (T3)items[2]);
        }

        private static Tuple<T1, T2, T3, T4> MakeTuple4<T1, T2, T3, T4>(params object[] items)
        {
            if (items == null || items.Length != 4)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T1, T2, T3, T4>((T1)items[0], (T2)items[1], (T3)items[2], (T4)items[3]);
        }

        private static Tuple<T1, T2, T3, T4, T5> MakeTuple5<T1, T2, T3, T4, T5>(params object[] items)
        {
            if (items == null || items.Length != 5)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T1, T2, T3, T4, T5>((T1)items[0], (T2)items[1], (T3)items[2], (T4)items[3], (T5)items[4]);
        }

        private static Tuple<T1, T2, T3, T4, T5, T6> MakeTuple6<T1, T2, T3, T4, T5, T6>(params object[] items)
        {
            if (items == null || items.Length != 6)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T1, T2, T3, T4, T5, T6>((T1)items[0], (T2)items[1], (T3)items[2], (T4)items[3], (T5)items[4], (T6)items[5]);
        }

        private static Tuple<T1, T2, T3, T4, T5, T6, T7> MakeTuple7<T1, T2, T3, T4, T5, T6, T7>(params object[] items)
        {
            if (items == null || items.Length != 7)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T1, T2, T3, T4, T5, T6, T7>((T1)items[0], (T2)items[1], (T3)items[2], (T4)items[3], (T5)items[4], (T6)items[5], (T7)items[6]);
        }

        /// <summary>
        /// Tuple.Create with eight values nests the eighth in a one-item tuple, so the result type
        /// is Tuple&lt;T1..T7, Tuple&lt;TRest&gt;&gt;.
        /// </summary>
        private static Tuple<T1, T2, T3, T4, T5, T6, T7, Tuple<TRest>> MakeTuple8<T1, T2, T3, T4, T5, T6, T7, TRest>(params object[] items)
        {
            if (items == null || items.Length != 8)
                throw new ArgumentException("Number of item values is not of expected count.");

            return Tuple.Create<T1, T2, T3, T4, T5, T6, T7, TRest>((T1)items[0], (T2)items[1], (T3)items[2], (T4)items[3], (T5)items[4], (T6)items[5], (T7)items[6], (TRest)items[7]);
        }

        #endregion

        private static Type GetTupleType(int numberOfGenericParameters)
        {
            switch (numberOfGenericParameters)
            {
                case 1: return typeof(Tuple<>);
                case 2: return typeof(Tuple<,>);
                case 3: return typeof(Tuple<,,>);
                case 4: return typeof(Tuple<,,,>);
                case 5: return typeof(Tuple<,,,,>);
                case 6: return typeof(Tuple<,,,,,>);
                case 7: return typeof(Tuple<,,,,,,>);
                case 8: return typeof(Tuple<,,,,,,,>);
                default: throw new ArgumentException("Tuple factory is designed only for tuples of 1 to 8 generic parameters.");
            }
        }

        /// <summary>
        /// Example: typeof(int), typeof(string) gives Tuple&lt;int,string&gt;; an empty array or
        /// more than eight types throws ArgumentException from GetTupleType.
        /// </summary>
        public static Type CreateTupleType(params Type[] genericParametersTypes)
        {
            if (genericParametersTypes == null)
                throw new ArgumentNullException("genericParametersTypes");

            Type tupleGenericType = GetTupleType(genericParametersTypes.Length);
            return tupleGenericType.MakeGenericType(genericParametersTypes);
        }

        public object CreateObject(IDictionary members)
        {
            // Items must arrive as an IList under ORDERED_ITEMS_KEY; the types entry, if present,
            // must be a List<Type> or the cast fails.
            if (!members.Contains(ORDERED_ITEMS_KEY) || !(members[ORDERED_ITEMS_KEY] is IList))
                throw new ArgumentException("Cannot create tuple from input argument, expected item is not available.");

            List<Type> orderedItemTypes = null;

            if (members.Contains(ORDERED_ITEMS_TYPES_KEY))
                orderedItemTypes = (List<Type>)members[ORDERED_ITEMS_TYPES_KEY];

            IList orderedItems = (IList)members[ORDERED_ITEMS_KEY];
            List<Type> itemsTypes = new List<Type>();
            var classType = GetType();

            // Types and items pair up by index, so their counts must agree.
            if (orderedItemTypes != null && orderedItemTypes.Count != orderedItems.Count)
                throw new InvalidOperationException("Number of items and generic parameter definition types must match.");

            // Without declared types, each item's runtime type is used, e.g. items [1, "a"] give
            // int and string, and the tuple becomes Tuple<int,string>.
            for (int i = 0; i < orderedItems.Count; i++)
                itemsTypes.Add(orderedItemTypes != null ? orderedItemTypes[i] : orderedItems[i].GetType());

            object[] itemValues = orderedItems.Cast<object>().ToArray();

            // An eighth item that is already a one-item rest tuple is unwrapped, since MakeTuple8
            // wraps its eighth item in a one-item tuple itself.
            if (itemsTypes.Count == 8 && itemValues[7] != null && itemsTypes[7].IsGenericType && itemsTypes[7].GetGenericTypeDefinition() == typeof(Tuple<>))
            {
                // Example: an eighth type Tuple<int> with value Tuple.Create(5) becomes int and 5.
                itemsTypes[7] = itemsTypes[7].GetGenericArguments()[0];
                itemValues[7] = itemValues[7].GetType().GetProperty("Item1").GetValue(itemValues[7], null);
            }

            // The item count selects the method, e.g. three items call MakeTuple3; only counts 1
            // to 8 have a method.
            MethodInfo makeTupleX = classType.GetMethod("MakeTuple" + itemsTypes.Count, BindingFlags.Static | BindingFlags.NonPublic);
            MethodInfo makeTupleXGeneric = makeTupleX.MakeGenericMethod(itemsTypes.ToArray());
            // The whole value array goes in as the single params argument.
            object tupleObj = makeTupleXGeneric.Invoke(null, new object[] { itemValues });

            return tupleObj;
        }

        public IDictionary GetObjectData(object instance)
        {
            List<object> values = new List<object>();

            Type classType = instance.GetType();

            // Fields are read from the topmost tuple ancestor, so a class derived from a tuple
            // yields only the tuple's fields, matching what ClassSerializationInfoEx copies back.
            while (classType.BaseType != null && classType.BaseType.GetInterface("ITuple") != null)
                classType = classType.BaseType;

            // Values are taken in the order GetFields returns them, and that order becomes the
            // item order on load.
            foreach (FieldInfo field in classType.GetFields(BindingFlags.NonPublic | BindingFlags.Instance))
                values.Add(field.GetValue(instance));

            return new Dictionary<string, object> { { ORDERED_ITEMS_KEY, values } };
        }
    }
}
