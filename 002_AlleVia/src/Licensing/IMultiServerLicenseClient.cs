using AlleVia.Licensing.MultiServerClient.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace AlleVia.Licensing
{
    public interface IMultiServerLicenseClient
    {
        string LicenseSearchPath { get; }

        IEnumerable<string> LicensePathList();
        IEnumerable<ProductId> OfferedProductsByLicensePath(string licensePath);

        /// <summary>
        /// Returns LicensingData for all license search path paths
        /// </summary>
        /// <returns>LicensingData object with encountered licenses from the current set LicenseSearchPath</returns>
        LicensingData AllLicensingData(XmlDocument ProductData);

        /// <summary>
        /// Returns the LicensePathDetails of the defined LicensPath
        /// </summary>
        /// <returns>Container for details of the defined LicensePath</returns>
        LicensePathDetails AllLicenseDetailsBySearchPath(string licensePath);

        /// <summary>
        /// Returns the LicensePathDetails of the defined LicensPath
        /// </summary>
        /// <returns>Container for details of the defined LicensePath</returns>
        LicensePathDetails AllLicenseDetailsBySearchPath(string licensePath, string productHash);

        bool Borrow(string licensePath, ProductId Product, DateTime Period);
        bool ReturnEarly(string licensePath, ProductId Product);
        /// <summary>
        /// A null FirstAssign means no first-assignment date is given.
        /// </summary>
        bool Assign(string licensePath, ProductId Product, DateTime? FirstAssign);
        bool UnAssign(string licensePath, ProductId Product);
        bool IsLicensePathLocal(string licensePath);
        bool TestLicensePathConnection(string licensePath);
        ELicensePathStatus GetLicensePathStatus(string licensePath);
    }
}
