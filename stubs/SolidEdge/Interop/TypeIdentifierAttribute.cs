// Stands in for System.Runtime.InteropServices.TypeIdentifierAttribute inside this interop assembly only.
// The declarations linked here carry [TypeIdentifier] because they were written as embedded interop types.
// A compiler hides such types from every assembly that references them, so within this assembly the attribute
// binds to this conditional copy and is never emitted: the interfaces stay plain public types.
namespace System.Runtime.InteropServices
{
    [System.Diagnostics.Conditional("EMBEDDED_INTEROP_TYPES")]
    [AttributeUsage(AttributeTargets.Interface | AttributeTargets.Enum | AttributeTargets.Struct | AttributeTargets.Delegate, Inherited = false)]
    internal sealed class TypeIdentifierAttribute : Attribute
    {
        public TypeIdentifierAttribute() { }
        public TypeIdentifierAttribute(string scope, string identifier) { }
    }
}
