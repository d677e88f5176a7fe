/*
 * Base for types that are compared by value. Subclasses list their component values in
 * GetAtomicValues, and both Equals and GetHashCode work from that list, so two instances of one
 * runtime type with equal components compare equal and hash alike.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace PartCompare.Domain.Infrastructure
{
	public abstract class ValueObject
	{
		protected abstract IEnumerable<object> GetAtomicValues();

		/// <summary>
		/// Two nulls are equal and exactly one null is unequal; otherwise the instance Equals
		/// decides.
		/// </summary>
		protected static bool EqualOperator(ValueObject left, ValueObject right)
		{
			if (left == null ^ right == null)
				return false;
			return left == null || left.Equals(right);
		}

		protected static bool NotEqualOperator(ValueObject left, ValueObject right)
		{
			return !EqualOperator(left, right);
		}

		public override bool Equals(object obj)
		{
			// The runtime types must match exactly, so a derived instance never equals a base
			// instance, even when their components are the same.
			if (obj == null || obj.GetType() != GetType() ) 
				return false;

			var other = (ValueObject)obj;

			var thisEnumerator = this.GetAtomicValues().GetEnumerator();
			var otherEnumerator = other.GetAtomicValues().GetEnumerator();

			while (thisEnumerator.MoveNext() && otherEnumerator.MoveNext())
			{
				if (thisEnumerator.Current == null ^ otherEnumerator.Current == null)
					return false;
				if (thisEnumerator.Current != null && !thisEnumerator.Current.Equals(otherEnumerator.Current))
					return false;
			}
			return !thisEnumerator.MoveNext() && !otherEnumerator.MoveNext();
		}

		public override int GetHashCode()
		{
			// Component hashes are combined with XOR, and a null component counts as 0.
			return GetAtomicValues().Select(x => x != null ? x.GetHashCode() : 0).Aggregate((x, y) => x ^ y);
		}
	}
}
