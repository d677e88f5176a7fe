/*
 * Defines the data-contract types passed to and from the license service. ProductId identifies a
 * product by hash and version and compares equal regardless of the hash's letter case. The other
 * types are request payloads for getting, borrowing and releasing licenses, payloads about license
 * files and assigned computers, and a description of a taken license. BorrowLicenseData extends
 * GetLicenseData, so a borrow request carries the product, identity and duration fields plus its
 * own target computer and license id.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace AlleVia.Licensing.Contracts
{
	[DataContract()]
	public sealed class ProductId : IEquatable<ProductId>
	{
		[DataMember()]
		public string Hash { get; set; }
		[DataMember()]
		public Version Version { get; set; }

		public ProductId()
		{
		}
		public ProductId(string hash, Version version)
			: this()
		{
			// Only the hash is required; a null version is allowed, and ToString and Equals both
			// handle it.
			if (hash == null) throw new ArgumentNullException("hash");
			Hash = hash;	Version = version;
		}
		public bool Equals(ProductId other)
		{
			if (other == null) return false;
			// The hash comparison is culture-invariant and ignores case, so "ABC" v1.0 equals
			// "abc" v1.0. The static Equals treats two null versions as equal.
			return string.Compare(Hash, other.Hash, StringComparison.InvariantCultureIgnoreCase) == 0 
				&& Equals(Version, other.Version);
		}
		public override bool Equals(object obj)
		{
			return this.Equals(obj as ProductId);
		}
		public override int GetHashCode()
		{
			return Hash.GetHashCode() * 37 + EqualityComparer<Version>.Default.GetHashCode(Version);
		}
		public override string ToString()
		{
			string s = this.Hash;
      if (Version != null) s += " v. " + this.Version.ToString(2);
			return s;
		}
	}

	[DataContract()]
	public class GetLicenseData
	{
		[DataMember()]
		public ProductId ProductId { get; set; }	// Product information
		[DataMember()]
		public string IdentityId { get; set; }	// Identity id
		[DataMember()]
    public int? Duration { get; set; }	// License duration
	}

	[DataContract()]
	public sealed class BorrowLicenseData : GetLicenseData
	{
		[DataMember()]
		public string TargetComputer { get; set; }	// The computer whom the license has been borrowed to
		[DataMember()]
		public string LicenseId { get; set; }	// For license release only
	}

	[DataContract()]
	public sealed class LicenseFileData
	{
		[DataMember()]
		public string TargetComputer { get; set; }
		[DataMember()]
		public string LicenseFilePath { get; set; }
	}

	[DataContract()]
	public sealed class AssignedComputersData
	{
		[DataMember()]
		public string TargetComputer { get; set; }
		[DataMember()]
		public string LicenseId { get; set; }
		[DataMember()]
		public string[] AssignedComputers { get; set; }
		[DataMember()]
		public bool Remove { get; set; }
	}

	[DataContract()]
	public sealed class LicenseDetails
	{
		[DataMember()]
		public string ProductName { get; set; }	// Product name for this license
		[DataMember()]
		public Version ProductVersion { get; set; }	// Product version for this license
		[DataMember()]
		public string Customer { get; set; }	// Customer information
		[DataMember()]
		public int LicenseType { get; set; }	// License type
    [DataMember()]
    public DateTime? Expiration { get; set; }	// License expiration date
		[DataMember()]
		public string ComputerName { get; set; }	// Name of the computer whom the license was assigned to
	}
}
