/*
 * Builds intervals whose ends are Limit<T> values, turning an open end into a limit shifted toward
 * the inside of the interval and a closed end into a plain limit. Comparing a bare value wraps it
 * as a closed point and hands it to the base interval comparison. DoubleInterval does the same
 * with DoubleLimit ends.
 */
using System;

namespace AlleVia.Common
{
    [Serializable]
    public class ContinuousInterval<T> : Interval<Limit<T>>, IEquatable<T>, IComparable<T> where T : IEquatable<T>, IComparable<T>
    {
        /// <summary>
        /// An open left end gets direction Right and an open right end gets direction Left; closed
        /// ends get None. For example, (1, true, 5, false) builds the limits 1/Right and 5/None.
        /// </summary>
        public ContinuousInterval(T left, Boolean isLeftOpen, T right, Boolean isRightOpen)
            : this(new Limit<T>(left, isLeftOpen ? Limit.DirectionEnum.Right : Limit.DirectionEnum.None),
                   new Limit<T>(right, isRightOpen ? Limit.DirectionEnum.Left : Limit.DirectionEnum.None))
        {
        }

        protected ContinuousInterval(Limit<T> left, Limit<T> right)
            : base(left, right)
        {
        }


        public bool Equals(T other)
        {
            return CompareTo(other) == 0;
        }

        public int CompareTo(T other)
        {
            // The value is wrapped with direction None, so it is measured like a closed point
            // against the two bounds.
            return base.CompareTo(new Limit<T>(other, Limit.DirectionEnum.None));
        }

        public override string ToString(IFormatProvider provider)
        {
            // Settings is static on the base type, so it is shared by every interval of the same
            // limit type; when it is null, the default format is used.
            var settigns = Interval<Limit<T>>.Settings ?? ContinuousInterval.FormatSettings.Default;

            return String.Format(provider, "{0}{1}{2}{3}{4}", settigns.LeftParenthesis, this.Item1, settigns.Delimiter, this.Item2, settigns.RightParenthesis);
        }
    }

    [Serializable]
    public class DoubleInterval : ContinuousInterval<Double>
    {
        /// <summary>
        /// DoubleLimit ends reject NaN and override the direction of infinite ends.
        /// </summary>
        public DoubleInterval(Double left, Boolean isLeftOpen, Double right, Boolean isRightOpen)
            : base(new DoubleLimit(left, isLeftOpen ? Limit.DirectionEnum.Right : Limit.DirectionEnum.None),
                   new DoubleLimit(right, isRightOpen ? Limit.DirectionEnum.Left : Limit.DirectionEnum.None))
        {
        }
    }
}
