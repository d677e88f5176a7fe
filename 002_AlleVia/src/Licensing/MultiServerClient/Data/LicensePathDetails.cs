/*
 * Mutable holder for one license path's status, two versions and its license details. The details
 * list starts empty and cannot be replaced, only filled.
 */
using System;
using System.Collections.Generic;

namespace AlleVia.Licensing.MultiServerClient.Data
{
    public class LicensePathDetails
    {
        public string LicensePath { get; set; }
        public ELicensePathStatus Status { get; set; }
        public Version VendorVersion { get; set; }
        public Version LMAdminVersion { get; set; }
        public List<LicenseDetails> LicenseDetails { get; } = new List<LicenseDetails>();
    }
}
