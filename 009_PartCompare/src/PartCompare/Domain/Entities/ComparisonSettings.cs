using SolidEdge.Constant.Interop;

namespace PartCompare.Domain.Entities
{
    /// <summary>Class holding the data for the comparison settings.</summary>
    public class ComparisonSettings
    {
        /// <summary>Gets or sets the name of the reference model.</summary>
        /// <value>The name of the reference model.</value>
        public string ReferenceModel { get; set; }
        /// <summary>Gets or sets the display name of the reference model.</summary>
        /// <value>The display name of the reference model.</value>
        public string ReferenceDisplayName { get; set; }
        /// <summary>Gets or sets the name of the working model.</summary>
        /// <value>The name of the working model.</value>
        public string WorkingModel { get; set; }
        /// <summary>Gets or sets the display name of the working model.</summary>
        /// <value>The display name of the working model.</value>
        public string WorkingDisplayName { get; set; }
        /// <summary>Gets or sets a value indicating whether this is alignment enabled.</summary>
        /// <value><c>true</c> if this instance is alignment enabled; otherwise, <c>false</c>.</value>
        public bool IsAlignmentEnabled { get; set; }
        /// <summary>Gets or sets the reference model's coordinate system index.</summary>
        /// <value>The reference model coordinate system index.</value>
        public int ReferenceModelCoordinateSystemIndex { get; set; }
        /// <summary>Gets or sets the working model's coordinate system index.</summary>
        /// <value>The working model coordinate system index.</value>
        public int WorkingModelCoordinateSystemIndex { get; set; }
        /// <summary>Gets or sets the name of the reference model's coordinate system.</summary>
        /// <value>The name of the reference model's coordinate system.</value>
        public string ReferenceModelCoordinateSystemName { get; set; }
        /// <summary>Gets or sets the name of the working model's coordinate system.</summary>
        /// <value>The name of the working model's coordinate system.</value>
        public string WorkingModelCoordinateSystemName { get; set; }
        /// <summary>Gets or sets the volume percentage tolerance.</summary>
        /// <value>The volume percentage tolerance.</value>
        public double VolumePercentageTolerance { get; set; }
        /// <summary>Gets or sets value that represents the angular tolerance in grads.</summary>
        /// <value>The angular tolerance in grads.</value>
        public double AngularTolerance { get; set; }
        /// <summary>
        /// Determines whether to compare geometry or not.
        /// </summary>
        /// <value><c>true</c> if [compare geometry]; otherwise, <c>false</c>.</value>
        public bool CompareGeometry { get; set; }
        /// <summary>
        /// Determines whether to compare properties or not.
        /// </summary>
        /// <value><c>true</c> if [compare properties]; otherwise, <c>false</c>.</value>
        public bool CompareProperties { get; set; }
        /// <summary>Gets or sets the type of the document.</summary>
        /// <value>The type of the document.</value>
        public Enumerations.DocumentType DocumentType { get; set; }
        // Report
        /// <summary>Gets or sets the report options.</summary>
        /// <value>The report options.</value>
        public ReportOptions ReportOptions { get; set; }
    }
}
