using PartCompare.Domain.Enumerations;
using PartCompare.Domain.ValueObjects;
using System;
using System.Drawing;

namespace PartCompare.Domain.Entities
{
    /// <summary>Part Comparison Color Legend.</summary>
    public class ComparisonLegend
    {
        /// <summary>
        /// Gets or sets the type of the document.
        /// </summary>
        public DocumentType DocumentType { get; set; }
        /// <summary>
        /// Gets or sets the added volume.
        /// </summary>
        public ColoredStyle AddedVolume { get; set; }
        /// <summary>
        /// Gets or sets the removed volume.
        /// </summary>
        public ColoredStyle RemovedVolume { get; set; }
        /// <summary>
        /// Gets or sets the common volume.
        /// </summary>
        public ColoredStyle CommonVolume { get; set; }
        /// <summary>
        /// Gets or sets the translated volume.
        /// </summary>
        public ColoredStyle TranslatedVolume { get; set; }
        /// <summary>
        /// Gets or sets the changed position.
        /// </summary>
        public ColoredStyle ChangedPosition { get; set; }
        /// <summary>
        /// Gets or sets the changed faces.
        /// </summary>
        public ColoredStyle ChangedFaces { get; set; }
        /// <summary>
        /// Gets or sets the unaltered faces.
        /// </summary>
        public ColoredStyle UnalteredFaces { get; set; }
        /// <summary>
        /// Gets or sets the new faces.
        /// </summary>
        public ColoredStyle NewFaces { get; set; }
        /// <summary>
        /// Gets or sets the background color.
        /// </summary>
        public Color Background { get; set; }
    }
}
