/*
 * Wraps a Solid Edge document, forwarding saving, closing and state queries to it and leaving
 * family-member listing to subclasses. GetFamilyMember searches that list by display name. After
 * Dispose the reference is null, so FullName returns null while members that read the document
 * throw.
 */
using PartCompare.Domain.Entities;
using PartCompare.Utils;
using SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PartCompare.Application.Documents
{
    public abstract class SEBaseDocument
    {
        protected SolidEdgeDocument Document;
        /// <summary>
        /// Rebuilt from the document on every access, not cached.
        /// </summary>
        public IEnumerable<SEFamilyMember> FamilyMembers => GetFamilyMembers();

        public SEBaseDocument(SolidEdgeDocument document)
        {
            Document = document;
        }

        public DocumentTypeConstants Type => Document.Type;
        public string FullName => Document?.FullName;
        public virtual PhysicalProperties PhysicalProperties { get { return null; } }

        public virtual void Commit()
        {
            Document.Save();
        }
        public virtual void Save()
        {
            Document.Save();
        }

        /// <summary>
        /// SaveChanges is handed to the document's Close unchanged.
        /// </summary>
        public virtual void Close(object SaveChanges)
        {
            Document.Close(SaveChanges);
        }

        /// <summary>
        /// Only drops the reference; it neither saves nor closes the document.
        /// </summary>
        public virtual void Dispose()
        {
            Document = null;
        }

        public bool InPlaceActivated => Document.InPlaceActivated;
        public bool Dirty => Document.Dirty;
        public bool ReadOnly => Document.ReadOnly;
        /// <summary>
        /// True when the path lies under the application temp folder, as paths from CreateCopy do;
        /// throws if FullName is null.
        /// </summary>
        protected bool IsTempDocument => FullName.StartsWith(PathHelper.GetTmpFolder());

        /// <summary>
        /// First member whose display name equals name, or null when none does.
        /// </summary>
        public virtual SEFamilyMember GetFamilyMember(string name)
        {
            return GetFamilyMembers().FirstOrDefault(x => x.DisplayName == name);
        }
        protected abstract IEnumerable<SEFamilyMember> GetFamilyMembers();
    }

}
