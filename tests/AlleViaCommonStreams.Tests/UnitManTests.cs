/*
 * Checks unit handling: parsing text with a unit into metres, display in another unit, unknown
 * units, interval text, rounding and unit class names.
 */
using AlleVia.Common.Streams;
using Xunit;

namespace AlleViaCommonStreams.Tests
{
	public class UnitManTests
	{
		static PropItem Length(string text)
		{
			PropItem pi = new PropItem(0);
			pi.nMultiValClass = MULTI_VAL_CLASS.NO_MULTI;
			pi.setDisplayValueWithUnit(text);
			return pi;
		}

		[Fact]
		public void MillimetresShownInInch()
		{
			// 25.4 mm is kept as 0.0254 metres; switching the unit to inch shows it as 1 in.
			PropItem pi = Length("25.4 mm");
			Assert.Equal(0.0254, pi.numVal(), 10);
			pi.nUnit = UNIT.INCH_UNIT;
			Assert.Equal("1 in", pi.strDisplayValueWithUnit);
		}

		[Fact]
		public void InchFractionParsed()
		{
			// 1 1/2 in is 1.5 × 0.0254 = 0.0381 m, and the FRACTION format keeps the display as a
			// mixed fraction.
			PropItem pi = Length("1 1/2 in");
			Assert.Equal(UNIT_CLASS.LENGTH, pi.nUnitClass);
			Assert.Equal(UNIT.INCH_UNIT, pi.nUnit);
			Assert.Equal(VAL_FORMAT.FRACTION, pi.nValFormat());
			Assert.Equal(0.0381, pi.numVal(), 10);
			Assert.Equal("1 1/2 in", pi.strDisplayValueWithUnit);
		}

		[Fact]
		public void UnknownUnitRejected()
		{
			UNIT_CLASS uc = UNIT_CLASS.EMPTY;
			UNIT u = UNIT.EMPTY_UNIT;
			Assert.Throws<UnknownUnitException>(() => UnitMan.UnitFromString("furlong", ref uc, ref u));
			Assert.Throws<UnknownUnitException>(() => UnitMan.UnitToString(UNIT_CLASS.LENGTH, (UNIT)99));
		}

		[Fact]
		public void NumberWithUnitDetectedFromText()
		{
			UNIT_CLASS uc = UNIT_CLASS.EMPTY;
			UNIT u = UNIT.EMPTY_UNIT;
			VAL_FORMAT vf = VAL_FORMAT.EMPTY;
			// Parsing the same text with ValueFromString reports NUMSTR, not FRACTION.
			object metres = UnitMan.ValueFromString("1 1/2 in", ref uc, ref u, ref vf);
			Assert.Equal(0.0381, (double)metres, 10);
			Assert.Equal(UNIT.INCH_UNIT, u);
			Assert.Equal(VAL_FORMAT.NUMSTR, vf);
		}

		[Fact]
		public void IntervalBoundsKeepTheirText()
		{
			PropItem pi = new PropItem(0);
			pi.nMultiValClass = MULTI_VAL_CLASS.INTERVAL;
			// Bounds in parentheses separated by ; come back joined by ~.
			pi.setDisplayValue("(1 1/2 in ; 2 1/2 in)");
			Assert.Equal("1 1/2 in ~ 2 1/2 in", pi.strDisplayValue());
		}

		[Fact]
		public void SmallValuesRoundToSignificantDigits()
		{
			// Both results keep six significant digits.
			Assert.Equal(0.0123457, UnitMan.SmartRound(0.0123456789));
			Assert.Equal(1234.57, UnitMan.SmartRound(1234.56789));
		}

		[Fact]
		public void UntranslatedUnitClassKeepsItsName()
		{
			// With no translation, the class name is the enum name.
			Assert.Equal("LENGTH", UnitMan.UnitClassToString(UNIT_CLASS.LENGTH));
		}
	}
}
