using System;
using System.Collections.Generic;
using System.Drawing;

using AlleVia.Licensing.MultiServerClient.Data;

namespace AlleVia.Licensing
{

    /// <summary>
    /// Data record describing one license as reported by a license server, covering the product,
    /// customer, type, dates, counts and current holders. It does no validation, so any value
    /// combination can be set.
    /// </summary>
    public sealed class LicenseDetails
    {
        /// <summary>
        /// Starts as an empty list, so reading it never gives null unless a caller assigns null.
        /// Adding a UserInfo here does not set that user's LicenseDetails back-reference.
        /// </summary>
        public List<UserInfo> Users

        {

            get;

            set;

        } = new List<UserInfo>();



        /// <summary>

        /// The Max as in the license file.

        /// </summary>

        public int Total { get; set; }



        /// <summary>

        /// Flag, denoting that a user decided to use this license even though it was assigned to a different user.

        /// </summary>

        public Boolean IsAssigned { get; set; }



        /// <summary>

        /// The license is currently borrowed. At the moment, borrowing is not supported, and this flag will be false, but

        /// you should develop to make use of this flag as soon as borrowing is supported. (First, better safe than sorry.)

        /// </summary>

        public Boolean IsBorrowed { get; set; }



        /// <summary>

        /// [Optional] This is an additional method to block cracking. The product version will be checked, when the

        /// license is enabled. Once the application is available for paying customers, this parameter should be defined,

        /// preferably with several allowed versions. During transition to new versions, new versions should be allowed, but

        /// don't make it too easy to circumvent this check. No wildcards or anything, just a string list with the version

        /// numbers. This string list will not show up in the 1.x versions, but it is of crucial importance to support this

        /// kind of logic in the underlying libraries. 

        /// </summary>

        public string ProductHash { get; set; }



        /// <summary>

        /// The product name as from license file.

        /// </summary>

        public string ProductName { get; set; }



        /// <summary>

        /// [Optional] Same as product hash, for versions.

        /// </summary>

        public Version ProductVersion { get; set; }



        /// <summary>

        /// [Optional] A custom license number. Might be a string on closer inspection? Configuration sets the data type.

        /// </summary>

        public int LicenseNumber { get; set; }



        /// <summary>

        /// [Optional] A hash to allow for restricted authenticity checks.

        /// </summary>

        public string LicenseHash { get; set; }



        /// <summary>

        /// [Optional] Certified name.

        /// </summary>

        public string Customer { get; set; }



        /// <summary>

        /// [Optional] A custom customer number. Might be a string on closer inspection. Configuration sets the data

        /// type.

        /// </summary>

        public string CustomerNr { get; set; }



        /// <summary>

        /// [Optional] Originating reseller, if any.

        /// </summary>

        public string Reseller { get; set; }



        /// <summary>

        /// The date of the license check.

        /// </summary>

        public DateTime StartDate { get; set; }



        /// <summary>

        /// [Optional] Currently not used.

        /// </summary>

        public string Category { get; set; }



        /// <summary>

        /// Numeric license type as defined in the enumtation (or the numeric value, in case this becomes currently

        /// desirable.)

        /// </summary>

        public int LicenseType { get; set; }

        /// <summary>
        /// Read-only view of LicenseType, recomputed on every read. Setting LicenseType is the only
        /// way to change it.
        /// </summary>
        public ELicenseType LicenseTypeE
        {
            get
            {
                // The mapping is fixed: 0 is NodeLocked, 1 is Floating, 2 is Local and 3 is Named.
                // Any other value, including negatives, gives Undefined rather than throwing. If
                // the meaning of these numbers changes, this switch has to change with it.
                switch (LicenseType)
                {
                    case 0:
                        return ELicenseType.NodeLocked;
                    case 1:
                        return ELicenseType.Floating;
                    case 2:
                        return ELicenseType.Local;
                    case 3:
                        return ELicenseType.Named;
                    default:
                        return ELicenseType.Undefined;
                }
            }
        }


        /// <summary>

        /// Expiration date of the license.

        /// </summary>

        public Nullable<DateTime> Expiration { get; set; }



        /// <summary>

        /// Computer name, if assigned. Computer names are applicable for all license types except floating.

        /// </summary>

        public string ComputerName { get; set; }



        /// <summary>

        /// The number of days this license is valid. After this time the license will cease to work - no matter if expired

        /// or not. There might be an error message or not, mostly there won't be. Will rather report a reason for

        /// rejection, if things screw up.

        /// 

        /// Intended use is the base for any offline licensing component. The validity to this may be expressed via

        /// properties like "activation_initiated". 

        /// </summary>

        public int Duration { get; set; }



        /// <summary>

        /// Number of days left until the subscription expires. The purpose is to remind the user that his

        /// subscription/maintenance will expire soon.

        /// </summary>

        public int DurationLeft { get; set; }



        /// <summary>
        /// Image for display, from System.Drawing. This record does not dispose it, so whoever
        /// creates the icon owns its lifetime.
        /// </summary>
        public Icon Icon { get; set; }



        /// <summary>
        /// Set independently of Users.Count and Total. Nothing here keeps the three consistent, so
        /// TotalInUse may exceed Total if a caller sets it so.
        /// </summary>
        public int TotalInUse { get; set; }

        public LicensePathDetails LicensePathDetails { get; set; }
    }
}
