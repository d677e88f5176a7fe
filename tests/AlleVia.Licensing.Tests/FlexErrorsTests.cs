/*
 * Checks FlexErrors lookups: error -5 gives its code and message, and numbers outside the table,
 * positive or negative, give FlexErrors.Unused for both.
 */
using Xunit;

namespace AlleVia.Licensing.Tests
{
    public class FlexErrorsTests
    {
        [Fact]
        public void NegativeErrorNumberMapsToItsCodeAndMessage()
        {
            Assert.Equal("NOFEATURE", FlexErrors.ErrorCode(-5));
            Assert.Equal("No such feature exists.", FlexErrors.ErrorMessage(-5));
        }

        [Fact]
        public void ErrorNumberPastTheTableIsUnused()
        {
            Assert.Equal(FlexErrors.Unused, FlexErrors.ErrorCode(100000));
            Assert.Equal(FlexErrors.Unused, FlexErrors.ErrorMessage(-100000));
        }
    }
}
