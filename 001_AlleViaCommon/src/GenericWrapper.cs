/*
 * TypeOf<T> walks up from T through its base types and looks for a generic type whose definition
 * carries WrapperType. From that type it returns the argument bound to the parameter marked
 * WrappedTypeParameter; if none is found, it returns T. GenericWrapper<TObject> is marked this
 * way, so its subclasses resolve to the type they wrap. ToStringWrapper adds a replaceable
 * ToString and converts implicitly back to the wrapped object.
 */
using System;
using System.Linq;

namespace AlleVia.Common
{
    public static class GenericWrapper
    {
        public static Type TypeOf<T>()
        {
            Type type = typeof(T);

            Type def, type2 = type;

            // Example: for ToStringWrapper<Int32>, the first type's definition has no attribute
            // because Inherited is false, so the loop moves to GenericWrapper<Int32> and returns
            // Int32 from parameter position 0.
            for (; type2 != null; type2 = type2.BaseType)
                if (type2.IsGenericType && (def = type2.GetGenericTypeDefinition()).GetCustomAttributes(typeof(WrapperTypeAttribute), false).Any())
                    foreach (Type param in def.GetGenericArguments())
                        if (param.GetCustomAttributes(typeof(WrappedTypeParameterAttribute), false).Any())
                            return type2.GetGenericArguments()[param.GenericParameterPosition];

            return type;
        }

        [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, Inherited = false, AllowMultiple = false)]
        public sealed class WrapperTypeAttribute : Attribute { }

        [AttributeUsage(AttributeTargets.GenericParameter, Inherited = false, AllowMultiple = false)]
        public sealed class WrappedTypeParameterAttribute : Attribute { }
    }

    [GenericWrapper.WrapperType]
    public class GenericWrapper<[GenericWrapper.WrappedTypeParameter] TObject>
    {
        protected virtual TObject WrappedObject { get; set; }

        protected GenericWrapper(TObject wrappedObject)
        {
            this.WrappedObject = wrappedObject;
        }
    }

    public class ToStringWrapper<TObject> : GenericWrapper<TObject>
    {
        protected Func<String> ToStringMethod;

        public ToStringWrapper(TObject wrappedObject, Func<String> toStringMethod)
            : base(wrappedObject)
        {
            this.ToStringMethod = toStringMethod;
        }

        public override String ToString()
        {
            // With no delegate, this falls back to object's ToString.
            return this.ToStringMethod == null ? base.ToString() : this.ToStringMethod();
        }

        public static implicit operator TObject(ToStringWrapper<TObject> wrapper)
        {
            // A null wrapper throws here, because WrappedObject is read through it.
            return wrapper.WrappedObject;
        }
    }
}
