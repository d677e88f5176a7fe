using System;

namespace AlleVia.Common
{
    /// <summary>
    /// A closed range from Item1 to Item2. Compared with a point it gives 0 when the point lies
    /// in the range, 1 when the range lies after the point and -1 when before.
    /// </summary>
    [Serializable]
    public class Interval<T> : Tuple<T, T>, IComparable<T> where T : IComparable<T>
    {
        /// <summary>
        /// How ToString writes intervals of this type; null gives the default form.
        /// </summary>
        public static ContinuousInterval.FormatSettings Settings { get; set; }

        public Interval(T left, T right)
            : base(left, right)
        {
        }

        public int CompareTo(T other)
        {
            if (other.CompareTo(Item1) < 0) return 1;
            if (other.CompareTo(Item2) > 0) return -1;
            return 0;
        }

        public override string ToString()
        {
            return ToString(null);
        }

        public virtual string ToString(IFormatProvider provider)
        {
            var settings = Settings ?? ContinuousInterval.FormatSettings.Default;
            return String.Format(provider, "{0}{1}{2}{3}{4}", settings.LeftParenthesis, Item1, settings.Delimiter, Item2, settings.RightParenthesis);
        }
    }

    public static class ContinuousInterval
    {
        [Serializable]
        public class FormatSettings
        {
            public static readonly FormatSettings Default = new FormatSettings { LeftParenthesis = "<", Delimiter = "; ", RightParenthesis = ">" };

            public string LeftParenthesis { get; set; }
            public string Delimiter { get; set; }
            public string RightParenthesis { get; set; }
        }
    }

    public static class Limit
    {
        /// <summary>
        /// Where a limit lies against its value: just before it (Left), on it (None) or just after
        /// it (Right).
        /// </summary>
        public enum DirectionEnum { Left = -1, None = 0, Right = 1 }
    }

    /// <summary>
    /// Two values kept together.
    /// </summary>
    [Serializable]
    public class Pair<T1, T2>
    {
        public Pair() { }

        public Pair(T1 first, T2 second)
        {
            First = first;
            Second = second;
        }

        public T1 First { get; set; }
        public T2 Second { get; set; }
    }

    public delegate bool TryFunc<TValue>(out TValue value);
    public delegate bool TryFunc<T1, TValue>(T1 arg1, out TValue value);

    public interface ITryResult<TValue>
    {
        bool Result { get; }
        TValue Value { get; }
    }
}
