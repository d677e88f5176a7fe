using System;

namespace AlleVia.Licensing
{
    /// <summary>
    /// One holder of a license. The fields are public and mutable, and none of them is initialized,
    /// so string and object fields start as null.
    /// </summary>
    public class UserInfo
    {
        public String Name;
        public String Node;
        public String Display;
        public Version Version;
        public Int32 Options;

        /// <summary>
        /// The license is currently borrowed.
        /// </summary>
        public Boolean IsBorrowed;

        /// <summary>
        /// The user borrowed this license from this start time.
        /// </summary>
        public DateTime BorrowedFrom;

        /// <summary>
        /// The user borrowed this license until this end time.
        /// </summary>
        public DateTime BorrowedTo;

        /// <summary>
        /// Back-reference to the owning license. It stays null unless a caller sets it.
        /// </summary>
        public LicenseDetails LicenseDetails;
    }
}
