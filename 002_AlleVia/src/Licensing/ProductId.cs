using System;
using System.Collections.Generic;
using System.Diagnostics.Contracts;
using System.ComponentModel;

namespace AlleVia.Licensing {
    /// <summary>
    /// Product identifier.
    /// </summary>
    [ImmutableObject(true)]
    public sealed class ProductId : IEquatable<ProductId> {
        #region Properties

        /// <summary>
        /// Hash of the product.
        /// </summary>
        public String Hash {
            get;
            set;
        }

        /// <summary>
        /// Version of the product.
        /// </summary>
        public Version Version {
            get;
            set;
        }

        #endregion Properties

        #region Contructors

        /// <summary>
        /// Creates a new instance of <see cref="ProductId"/> class.
        /// </summary>
        public ProductId() {
        }

        /// <summary>
        /// Creates a new instance of <see cref="ProductId"/> class.
        /// </summary>
        /// <param name="hash">Hash of the product.</param>
        /// <param name="version">Version of the product.
        /// <note>
        /// If a product has no version, it may be set to <see langword="null"/>.
        /// </note>
        /// </param>
        /// <exception cref="System.ArgumentNullException"><paramref name="hash"/> is <see langword="null"/>.</exception>
        public ProductId(String hash, Version version)
            : this() {
            // Only the hash is required; a null version means the product has none.
            if (hash == null) {
                throw new ArgumentNullException("hash");
            }
            // Marks the null check above as this constructor's precondition for Code Contracts
            // tools.
            Contract.EndContractBlock();

            Hash = hash;
            Version = version;
        }

        #endregion Contructors

        #region IEquatable<ProductId> members

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="other">The object to compare with the current object.</param>
        /// <returns>
        /// true if the specified object is equal to the current object; otherwise, false.
        /// </returns>
        public bool Equals(ProductId other) {
            if (other == null) {
                return false;
            }

            // Two null hashes compare as equal here. Two null versions are equal, but a null
            // version never equals a set one.
            return String.Compare(Hash, other.Hash, StringComparison.InvariantCultureIgnoreCase) == 0 &&
                EqualityComparer<Version>.Default.Equals(Version, other.Version);
        }

        #endregion IEquatable<ProductId> members

        #region Public override methods

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">The object to compare with the current object.</param>
        /// <returns>
        /// true if the specified object is equal to the current object; otherwise, false.
        /// </returns>
        public override bool Equals(Object obj) {
            // A non-ProductId argument becomes null here and so yields false.
            return Equals(obj as ProductId);
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>
        /// A hash code for the current System.Object.
        /// </returns>
        public override int GetHashCode() {
            // Uses the same case-insensitive comparer as Equals, so ids whose hashes differ only
            // in case get the same code. A null Hash or null Version each count as 0.
            return (Hash == null ? 0 : StringComparer.InvariantCultureIgnoreCase.GetHashCode(Hash)) * 37 + EqualityComparer<Version>.Default.GetHashCode(Version);
        }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents the current object.
        /// </summary>
        /// <returns>A <see cref="System.String"/> that represents the current object.</returns>
        public override string ToString() {
            var result = Hash;
            if (Version != null) {
                result += " v. " + Version.ToString(2);
            }
            return result;
        }
        #endregion Public override methods
    }
}
