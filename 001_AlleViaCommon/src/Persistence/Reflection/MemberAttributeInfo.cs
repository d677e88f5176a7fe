/*
 * Bundles a custom attribute object with the member it was found on and that member's type, as
 * three public mutable fields.
 */
using System;
using System.Reflection;

namespace AlleVia.Common.Persistence.Reflection {
    public struct MemberAttributeInfo {
        public object Attribute;
        public MemberInfo Member;
        public Type MemberType;

        public MemberAttributeInfo(object attrib, MemberInfo member, Type memberType) {
            Attribute = attrib;
            Member = member;
            MemberType = memberType;
        }
    }
}
