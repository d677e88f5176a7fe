using System.Collections.Generic;

namespace AlleVia.Licensing.MultiServerClient.Data
{
    /// <summary>
    /// Container for all relevant data on the licensing server
    /// </summary>
    public class LicensingData
    {
        /// <summary>
        /// Internal constructor: only this assembly can build instances.
        /// </summary>
        internal LicensingData() { }

        /// <summary>
        /// LicenseDetails objects for all available licenses on the license searchpath member
        /// </summary>
        public IEnumerable<LicensePathDetails> AvailableLicensePathsDetails;

        /// <summary>
        /// LicenseDetails objects for all active licenses on the connected license server
        /// </summary>
        public IEnumerable<LicensePathDetails> ActiveLicensePathsDetails;
    }
}
