/*
 * Pairs a value with a direction and orders limits by value first, then by the direction enum's
 * order, so two limits at the same value are told apart by direction. Comparing with a bare T
 * treats it as a limit with direction None. Equality is defined through comparison. DoubleLimit
 * rejects NaN and forces infinite values to point inward.
 */
using System;

namespace AlleVia.Common
{
    [Serializable]
    public class Limit<T> : IEquatable<Limit<T>>, IComparable<Limit<T>>, IEquatable<T>, IComparable<T> where T : IEquatable<T>, IComparable<T>
    {
        public Limit(T value, Limit.DirectionEnum direction)
        {
            this.Value = value;
            this.Direction = direction;
        }

        public virtual T Value { get; protected set; }
        public virtual Limit.DirectionEnum Direction { get; protected set; }

        public override bool Equals(object obj)
        {
            var other = obj as Limit<T>;

            // Objects that are not a Limit<T> fall back to object.Equals, which is reference
            // equality.
            return other == null ? base.Equals(obj) : Equals(other);
        }
        public override int GetHashCode()
        {
            // Equal limits share both Value and Direction, so their hashes match.
            return this.Value.GetHashCode() ^ this.Direction.GetHashCode();
        }

        public bool Equals(Limit<T> other)
        {
            return CompareTo(other) == 0;
        }

        public int CompareTo(Limit<T> other)
        {
            // A null other throws here, as does a null Value when T is a reference type.
            var valueComparison = this.Value.CompareTo(other.Value);

            return valueComparison == 0
                 ? this.Direction.CompareTo(other.Direction)
                 : valueComparison;
        }

        public bool Equals(T other)
        {
            return CompareTo(other) == 0;
        }

        public int CompareTo(T other)
        {
            var valueComparison = this.Value.CompareTo(other);

            // Gives the same result as comparing with a limit that has the same value and
            // direction None.
            return valueComparison == 0
                 ? this.Direction.CompareTo(Limit.DirectionEnum.None)
                 : valueComparison;
        }
    }
 
    [Serializable]
    public class DoubleLimit : Limit<Double>
    {
        public DoubleLimit(Double value, Limit.DirectionEnum direction)
            : base(value, direction)
        {
            if (Double.IsNaN(value))
                throw new ArgumentException("NaN");

            // The passed direction is overridden for infinite values: new DoubleLimit(+∞, None)
            // ends up with direction Left.
            if (Double.IsNegativeInfinity(value))
                Direction = Limit.DirectionEnum.Right;

            if (Double.IsPositiveInfinity(value))
                Direction = Limit.DirectionEnum.Left;
        }
    }
}
