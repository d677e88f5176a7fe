using System;
using System.Diagnostics;
using Xunit;

namespace AlleVia.Licensing.Tests
{
    /// <summary>
    /// No license server runs here (Mono has no duplex named pipes), so every license is refused.
    /// </summary>
    public class LicenseClientTests
    {
        /// <summary>
        /// The binding's open and send timeouts (5 s) bound how long a refusal may take.
        /// </summary>
        private static readonly TimeSpan PROXY_TIMEOUT = TimeSpan.FromSeconds(5);

        private static readonly ProductId PRODUCT = new ProductId("A1B2C3", new Version(6, 0));
        private static readonly ProductId OTHER_PRODUCT = new ProductId("D4E5F6", new Version(6, 0));

        public LicenseClientTests()
        {
            LicenseClient.Init<Client>();
        }

        [Fact]
        public void GetLicenseWithoutServerIsRefusedWithinTimeout()
        {
            Stopwatch watch = Stopwatch.StartNew();
            Assert.False(LicenseClient.Instance.GetLicense(PRODUCT));
            Assert.True(watch.Elapsed < PROXY_TIMEOUT, watch.Elapsed.ToString());
        }

        [Fact]
        public void IsLicenseAvailableWithoutServerIsFalseForEachProduct()
        {
            Assert.Equal(new[] { false, false }, LicenseClient.Instance.IsLicenseAvailable(PRODUCT, OTHER_PRODUCT));
        }
    }
}
