/*
 * Holds the comparison options that the GUI binds to, and combines them with two documents into a
 * ComparisonSettings object. Each setter stores its value and then raises PropertyChanged for that
 * property. Only the volume tolerance is persisted, through Load and Save against an
 * ISettingsStorage, and both use the same key.
 */
using PartCompare.Application.Interfaces;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.GUI.Views;

namespace PartCompare.GUI.ViewModels
{

    public class ComparisonSettingsViewModel : BaseViewModel, IStorable
    {
        private bool _IsAlignmentEnabled;
        public bool IsAlignmentEnabled
        {
            get => _IsAlignmentEnabled;
            set
            {
                // The notification fires on every set, even when the value has not changed.
                _IsAlignmentEnabled = value;
                NotifyChanged(nameof(IsAlignmentEnabled));
            }
        }


        private double _VolumePercentageTolerance;
        public double VolumePercentageTolerance
        {
            get => _VolumePercentageTolerance;
            set
            {
                _VolumePercentageTolerance = value;
                NotifyChanged(nameof(VolumePercentageTolerance));
            }
        }

        private double _AngularTolerance;
        public double AngularTolerance
        {
            get => _AngularTolerance;
            set
            {
                _AngularTolerance = value;
                NotifyChanged(nameof(AngularTolerance));
            }
        }

        private bool _CompareGeometry;
        public bool CompareGeometry
        {
            get => _CompareGeometry;
            set
            {
                _CompareGeometry = value;
                NotifyChanged(nameof(CompareGeometry));
            }
        }

        private bool _CompareProperties;
        public bool CompareProperties
        {
            get => _CompareProperties;
            set
            {
                _CompareProperties = value;
                NotifyChanged(nameof(CompareProperties));
            }
        }

        // Alignment

        private string _ReferenceModelCoordinateSystemName = "Base";
        /// <summary>
        /// The property's name is shorter than its backing field's. Map copies it into
        /// ComparisonSettings.ReferenceModelCoordinateSystemName.
        /// </summary>
        public string ReferenceCoordinateSystemName
        {
            get => _ReferenceModelCoordinateSystemName;
            set
            {
                _ReferenceModelCoordinateSystemName = value;
                NotifyChanged(nameof(ReferenceCoordinateSystemName));
            }
        }

        private string _WorkingModelCoordinateSystemName = "Base";
        public string WorkingCoordinateSystemName
        {
            get => _WorkingModelCoordinateSystemName;
            set
            {
                _WorkingModelCoordinateSystemName = value;
                NotifyChanged(nameof(WorkingCoordinateSystemName));
            }
        }


        /// <summary>
        /// Defaults are written straight into the fields, so no change notifications fire here.
        /// Alignment stays off, and both coordinate system names start as "Base".
        /// </summary>
        public ComparisonSettingsViewModel()
        {
            _CompareGeometry = true;
            _CompareProperties = true;
            _AngularTolerance = 0.1;
            _VolumePercentageTolerance = 0.1;
        }

        /// <summary>
        /// Working values come from modifiedDocument and reference values from referenceDocument.
        /// Both documents are dereferenced, so neither may be null. Tolerances, flags and
        /// coordinate system names come from this view model; paths, display names and coordinate
        /// system indices come from the documents.
        /// </summary>
        public ComparisonSettings Map(DocumentType documentType, ReportOptions reportOptions, DocumentViewModel referenceDocument, DocumentViewModel modifiedDocument)
        {
            

            return new ComparisonSettings
            {
                AngularTolerance = AngularTolerance,
                CompareGeometry = CompareGeometry,
                CompareProperties = CompareProperties,
                VolumePercentageTolerance = VolumePercentageTolerance,
                WorkingModel = modifiedDocument.CurrentModelPath,
                WorkingDisplayName = modifiedDocument.MasterDisplayName,
                ReferenceModel = referenceDocument.CurrentModelPath,
                ReferenceDisplayName = referenceDocument.MasterDisplayName,
                DocumentType = documentType,
                IsAlignmentEnabled = IsAlignmentEnabled,
                ReferenceModelCoordinateSystemName = ReferenceCoordinateSystemName,
                WorkingModelCoordinateSystemName = WorkingCoordinateSystemName,
                ReferenceModelCoordinateSystemIndex = referenceDocument.ModelCoordinateSystemIndex,
                WorkingModelCoordinateSystemIndex = modifiedDocument.ModelCoordinateSystemIndex,
                ReportOptions = reportOptions,
            };
        }

        /// <summary>
        /// Passes the current value (0.1 from the constructor unless changed earlier) along with
        /// the key. Assigning through the setter raises PropertyChanged for the loaded value.
        /// </summary>
        public void Load(ISettingsStorage settingsStorage)
        {
            VolumePercentageTolerance = settingsStorage.Get(nameof(VolumePercentageTolerance), VolumePercentageTolerance);
        }

        /// <summary>
        /// Writes under the same nameof key that Load reads, so renaming the property also changes
        /// the stored key.
        /// </summary>
        public void Save(ISettingsStorage settingsStorage)
        {
            settingsStorage.Put(nameof(VolumePercentageTolerance), VolumePercentageTolerance);
        }
    }
}
