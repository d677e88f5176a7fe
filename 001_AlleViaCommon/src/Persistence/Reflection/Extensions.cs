/*
 * Finds on a type a public method whose name and parameter types match those of a given method.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;

namespace AlleVia.Common.Persistence.Reflection {
    public static class Extensions {
        public static MethodInfo FindCompatibleMethod(this Type type, MethodInfo method) {
            if (method == null)
                throw new System.ArgumentNullException("method");
            // Yields null when no such overload exists on the type.
            return type.GetMethod(method.Name, method.GetParameters().Select(parameterInfo => parameterInfo.ParameterType).ToArray());
        }
    }
}
