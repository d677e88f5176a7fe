/*
 * Extends the serialization-info registry for tuples, sets and generics. Before a type is
 * registered, each closed type argument it has is registered first. Types without an explicit tag
 * name get an XML-safe replacement name. Tuple-like types get the Tuple kind, set types the Set
 * kind, and all others fall through to the base.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace AlleVia.Common.Persistence.Reflection {
    public class ClassSerializationInfoCollectionEx : ClassSerializationInfoCollection {
        public ClassSerializationInfoCollectionEx() {
        }
        void RegisterGenericParametersIfNeeded(Type type) {
            if ((type == null) || !type.IsGenericType)
                return;
            Type[] genericArugments = type.GetGenericArguments();
            // For Dictionary<string, int> this registers string and int, while open parameters
            // such as T in an unbound definition are skipped.
            foreach (Type argType in genericArugments)
                if (!argType.IsGenericParameter)
                    RegisterTypeIfNeeded(argType);
        }
        public override ClassSerializationInfo RegisterType(Type type) {
            RegisterGenericParametersIfNeeded(type);
            return base.RegisterType(type);
        }
        public override ClassSerializationInfo CreateSerializationInfo(Type type, string name, string keyProperty, SerializedClassAttribute attrib) {
            if(attrib == null || string.IsNullOrWhiteSpace(attrib.TagName))
                tagNameReplacements.Add(name, XmlFormatterEx.GenerateTypeXmlSafeName(type));

            if (type.GetInterface("ITuple") != null) {
                Type baseType = type;
                // Climbs to the highest base class that still implements ITuple and registers it,
                // so an inherited tuple base gets its own info.
                while ((baseType.BaseType != null) && (baseType.BaseType.GetInterface("ITuple") != null))
                    baseType = baseType.BaseType;
                if (baseType != type)
                    RegisterTypeIfNeeded(baseType);
                return new ClassSerializationInfoEx(type, name, SerializeType.Tuple, keyProperty);
            }
            else if (type.GetInterface(typeof(ISet<>).Name) != null) {
                return new ClassSerializationInfoEx(type, name, SerializeType.Set, keyProperty);
            }
            else
                return base.CreateSerializationInfo(type, name, keyProperty, attrib);
        }
    }
}
