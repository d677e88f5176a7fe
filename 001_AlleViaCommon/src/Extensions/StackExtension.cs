/*
 * Pop and peek helpers that return default(T) for an empty stack. The Ex variants also return
 * default(T) for a null stack, while the others check for null first. A returned default cannot be
 * told apart from a stored default element.
 */
using System.Collections.Generic;

namespace AlleVia.Common.Extensions
{
    public static class StackExtension
    {
        public static T PopOrDefault<T>(this Stack<T> stack)
        {
            stack.ThrowIfNull(nameof(stack));
            return stack.PopOrDefaultUnsafe();
        }

        public static T PopOrDefaultEx<T>(this Stack<T> stack) => stack == null ? default(T) : stack.PopOrDefaultUnsafe();
        private static T PopOrDefaultUnsafe<T>(this Stack<T> stack) => stack.Count > 0 ? stack.Pop() : default(T);

        public static T PeekOrDefault<T>(this Stack<T> stack)
        {
            stack.ThrowIfNull(nameof(stack));
            return stack.PeekOrDefaultUnsafe();
        }

        public static T PeekOrDefaultEx<T>(this Stack<T> stack) => stack == null ? default(T) : stack.PeekOrDefaultUnsafe();
        private static T PeekOrDefaultUnsafe<T>(this Stack<T> stack) => stack.Count > 0 ? stack.Peek() : default(T);
    }
}
