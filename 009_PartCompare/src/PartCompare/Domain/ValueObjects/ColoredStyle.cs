/*
 * Value object for a named, colored style that can be checked. ToString writes the id, the name,
 * the checked flag and the ARGB color joined by ':', and TryParse reads that form back.
 */
using System.Collections.Generic;
using System.Drawing;
using PartCompare.Domain.Infrastructure;

namespace PartCompare.Domain.ValueObjects
{
	public class ColoredStyle : ValueObject
	{
		public int Id { get; set; }

		public string Name { get; set; }

		public bool IsChecked { get; set; }

		public Color Color { get; set; }

		protected override IEnumerable<object> GetAtomicValues()
		{
			yield return Id;
			yield return Name;
			yield return IsChecked;
			yield return Color;
		}

		public override string ToString()
		{
			// For example, Id 3, Name "A", checked and Color.Lime give "3:A:True:-16711936".
			return $"{Id}{IMPLICIT_CONVERT_SEPARATOR}{Name}{IMPLICIT_CONVERT_SEPARATOR}{IsChecked}{IMPLICIT_CONVERT_SEPARATOR}{Color.ToArgb()}";
		}

		public static bool TryParse(string str, out ColoredStyle result)
		{
			result = null;

			var parts = str.Split(IMPLICIT_CONVERT_SEPARATOR);
			// With fewer than four parts it fails at once and leaves result null.
			if (parts.Length < 4)
				return false;

			// A failure to parse any number or bool is swallowed and returned as false, with
			// result still null.
			try
			{
				var color = Color.FromArgb(int.Parse(parts[3]));
				result = new ColoredStyle
				{
					Id = int.Parse(parts[0]),
					Name = parts[1],
					IsChecked = bool.Parse(parts[2]),
					Color = color
				};
				return true;
			}
			catch {}

			return false;
		}

		private const char IMPLICIT_CONVERT_SEPARATOR = ':';
	}
}
