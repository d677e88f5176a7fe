/*
 * Describes how generic, tuple and set types are serialized, extending the base class info. For a
 * closed generic type the constructor collects class info for each concrete type argument, and
 * Tuple mode installs a TupleFactory. On save, tuples become an ordered item dictionary through
 * that factory, and sets are returned as they are. On load, the stored item types are filled in
 * from the generic arguments before the factory builds the tuple. A class derived from a tuple is
 * built as its tuple base, and its fields are then copied into a new instance of the derived
 * class.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Collections.Generic;
using System.Collections;

namespace AlleVia.Common.Persistence.Reflection
{
    public class ClassSerializationInfoEx : ClassSerializationInfo
    {
        /// <summary>
        /// Class info for each concrete generic argument, in declaration order; it stays null for
        /// non-generic types.
        /// </summary>
        protected List<ClassSerializationInfo> parameters;

        public IEnumerable<ClassSerializationInfo> GenericParameters
        {
            // Skip(0) hands out a sequence over the list rather than the list itself, so callers
            // cannot add to it.
            get { return parameters.Skip(0); }
        }

        public ClassSerializationInfoEx(Type type, string tagName, SerializeType mode, string keyPropertyName)
            : this(type, tagName, mode, null, null, keyPropertyName)
        { }

        public ClassSerializationInfoEx(Type type, string tagName, SerializeType mode)
            : this(type, tagName, mode, null, null, null)
        { }

        public ClassSerializationInfoEx(Type type, string tagName, SerializeType mode, IObjectFactory factory, IObjectParser parser, string keyPropertyName)
            : base(type, tagName, mode, factory, parser, keyPropertyName)
        {
            if (type.IsGenericType)
            {
                parameters = new List<ClassSerializationInfo>();

                // Open generic parameters such as the T in List<T> are skipped, so the list can be
                // shorter than the argument count.
                foreach (Type genArg in type.GetGenericArguments())
                    if (!genArg.IsGenericParameter)
                        parameters.Add(ClassSerializationInfoCollection.Instance.GetClassInfo(genArg));
            }

            // Tuple mode replaces the base factory with a TupleFactory, which GetSerializableData
            // and CreateObject then use.
            if (mode == SerializeType.Tuple)
            {
                modeType = SerializeMode.Tuple;
                fact = new Serialization.TupleFactory();
            }
            else if (mode == SerializeType.Set)
            {
                modeType = SerializeMode.Set;
            }
        }

        public override object GetSerializableData(object instance)
        {
            // Tuples become an ordered item dictionary; sets are returned unchanged.
            if (mod == SerializeType.Tuple)
                return fact.GetObjectData(instance);
            else if (mod == SerializeType.Set)
                return instance;
            else
                return base.GetSerializableData(instance);
        }

        public override object CreateObject(object data)
        {
            if (data == null)
                return null;
            else if (mod == SerializeType.Tuple)
            {
                // For a type derived from a tuple, climb to the ancestor TupleFactory can build,
                // since it only makes Tuple instances.
                Type parentType = tarType;

                while (parentType.BaseType != null && parentType.BaseType.GetInterface("ITuple") != null)
                    parentType = parentType.BaseType;

                if (parentType == tarType)
                {
                    IDictionary mems = (IDictionary)data;

                    // Supplies the declared item types only when the data lacks them, e.g. [int,
                    // string] for Tuple<int,string>, so values are cast to those types instead of
                    // typed from their runtime values.
                    if (!mems.Contains(Serialization.TupleFactory.ORDERED_ITEMS_TYPES_KEY) && parameters != null)
                        mems.Add(Serialization.TupleFactory.ORDERED_ITEMS_TYPES_KEY, parameters.Select(classInfo => classInfo.TargetType).ToList());

                    return fact.CreateObject(mems);
                }
                else
                {
                    ClassSerializationInfoEx classInfo = ClassSerializationInfoCollection.Instance.GetClassInfo(parentType) as ClassSerializationInfoEx;

                    IDictionary mems = (IDictionary)data;

                    if (!mems.Contains(Serialization.TupleFactory.ORDERED_ITEMS_TYPES_KEY) && classInfo.GenericParameters.Any())
                        mems.Add(Serialization.TupleFactory.ORDERED_ITEMS_TYPES_KEY, classInfo.GenericParameters.Select(g => g.TargetType).ToList());

                    // parentObj is a plain Tuple; its item fields are copied into a new instance
                    // of the derived type, which inherits those fields.
                    object parentObj = fact.CreateObject(mems);
                    object childObj = CreateInstance();

                    // copy fields from parent object
                    foreach (FieldInfo field in parentObj.GetType().GetFields(BindingFlags.NonPublic | BindingFlags.Instance))
                    {
                        field.SetValue(childObj, field.GetValue(parentObj));
                    }

                    return childObj;
                }
            }
            else
                return base.CreateObject(data);
        }
    }
}
