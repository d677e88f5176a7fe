/*
 * Holds the legend settings for a part comparison: a colored style and a show/hide flag for each
 * kind of volume and face result, plus a background color. Every property setter raises
 * NotifyChanged so bound controls refresh. Setting Background also fires BackgroundChanged for
 * listeners outside data binding. Load and Save round-trip the flags, several styles and the
 * background through ISettingsStorage under each property's name. Map copies the current state
 * into a ComparisonLegend for a given document type and pushes the volume flags into the styles'
 * IsChecked.
 */
using PartCompare.Application;
using PartCompare.Application.Documents;
using PartCompare.Application.Interfaces;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.ValueObjects;
using System;
using System.Drawing;

namespace PartCompare.GUI.ViewModels
{
#pragma warning disable 67
    /// <summary>
    /// Load and Save key every value by the string nameof gives, so renaming a property changes its
    /// storage key and an earlier saved value under the old name would no longer be read.
    /// </summary>
    public class ComparisonLegendViewModel : BaseViewModel, IStorable
    {
        /// <summary>
        /// The RemovedVolume, TranslatedVolume and ChangedPosition styles are neither saved nor
        /// loaded, so they always start from the constructor's values.
        /// </summary>
        private ColoredStyle _AddedVolume;
        private ColoredStyle _RemovedVolume;
        private ColoredStyle _CommonVolume;
        private ColoredStyle _TranslatedVolume;
        private ColoredStyle _ChangedPosition;
        /// <summary>
        /// The four volume and position flags are set to true in the constructor; the three face
        /// flags are never set there and so start false.
        /// </summary>
        private bool _IsAddedVolumeChecked;
        private bool _IsRemovedVolumeChecked;
        private bool _IsCommonVolumeChecked;
        private bool _IsChangedPositionChecked;
        private ColoredStyle _UnalteredFaces;
        private ColoredStyle _NewFaces;
        private ColoredStyle _ChangedFaces;
        private bool _IsUnalteredFacesChecked;
        private bool _IsNewFacesChecked;
        private bool _IsChangedFacesChecked;
        private Color _Background;

        public ColoredStyle AddedVolume { get { return _AddedVolume; } set { _AddedVolume = value; NotifyChanged(nameof(AddedVolume)); } }

        public ColoredStyle RemovedVolume { get { return _RemovedVolume; } set { _RemovedVolume = value; NotifyChanged(nameof(RemovedVolume)); } }

        public ColoredStyle CommonVolume { get { return _CommonVolume; } set { _CommonVolume = value; NotifyChanged(nameof(CommonVolume)); } }
        public ColoredStyle TranslatedVolume { get { return _TranslatedVolume; } set { _TranslatedVolume = value; NotifyChanged(nameof(TranslatedVolume)); } }
        public ColoredStyle ChangedPosition { get { return _ChangedPosition; } set { _ChangedPosition = value; NotifyChanged(nameof(ChangedPosition)); } }
        public bool IsAddedVolumeChecked { get { return _IsAddedVolumeChecked; } set { _IsAddedVolumeChecked = value; NotifyChanged(nameof(IsAddedVolumeChecked)); } }

        public bool IsRemovedVolumeChecked { get { return _IsRemovedVolumeChecked; } set { _IsRemovedVolumeChecked = value; NotifyChanged(nameof(IsRemovedVolumeChecked)); } }

        public bool IsCommonVolumeChecked { get { return _IsCommonVolumeChecked; } set { _IsCommonVolumeChecked = value; NotifyChanged(nameof(IsCommonVolumeChecked)); } }

        public bool IsChangedPositionChecked { get { return _IsChangedPositionChecked; } set { _IsChangedPositionChecked = value; NotifyChanged(nameof(IsChangedPositionChecked)); } }

        public ColoredStyle UnalteredFaces { get { return _UnalteredFaces; } set { _UnalteredFaces = value; NotifyChanged(nameof(UnalteredFaces)); } }

        public ColoredStyle NewFaces { get { return _NewFaces; } set { _NewFaces = value; NotifyChanged(nameof(NewFaces)); } }

        public ColoredStyle ChangedFaces { get { return _ChangedFaces; } set { _ChangedFaces = value; NotifyChanged(nameof(ChangedFaces)); } }

        public bool IsUnalteredFacesChecked { get { return _IsUnalteredFacesChecked; } set { _IsUnalteredFacesChecked = value; NotifyChanged(nameof(IsUnalteredFacesChecked)); } }

        public bool IsNewFacesChecked { get { return _IsNewFacesChecked; } set { _IsNewFacesChecked = value; NotifyChanged(nameof(IsNewFacesChecked)); } }

        public bool IsChangedFacesChecked { get { return _IsChangedFacesChecked; } set { _IsChangedFacesChecked = value; NotifyChanged(nameof(IsChangedFacesChecked)); } }

        public Color Background

        {
            get
            {
                return _Background;
            }
            set
            {
                _Background = value;
                NotifyChanged(nameof(Background));
                NotifyBackgroundChanged();
            }
        }

        /// <summary>
        /// Computed on each read as true when any of the added, common or removed flags is set; the
        /// changed-position flag does not count, so with only that flag on this is false.
        /// </summary>
        public bool IsVolumeComparisonChecked { get { return IsAddedVolumeChecked || IsCommonVolumeChecked || IsRemovedVolumeChecked; } }

        /// <summary>
        /// Raised by the Background setter after the ordinary property notification, including the
        /// first assignment in the constructor, before any handler can be attached.
        /// </summary>
        public event EventHandler BackgroundChanged;

        /// <summary>
        /// Only the removed and translated styles get a Name here; the others keep whatever Name a
        /// new ColoredStyle has.
        /// </summary>
        public ComparisonLegendViewModel()
        {
            AddedVolume = new ColoredStyle
            {
                IsChecked = true
            };
            RemovedVolume = new ColoredStyle
            {
                Name = AppConstants.RemovedVolume,
                IsChecked = true
            };
            TranslatedVolume = new ColoredStyle
            {
                Name = AppConstants.TranslatedVolume,
                IsChecked = true
            };
            CommonVolume = new ColoredStyle
            {
                IsChecked = true
            };

            ChangedFaces = new ColoredStyle
            {
                IsChecked = false
            };
            NewFaces = new ColoredStyle
            {
                IsChecked = false
            };
            UnalteredFaces = new ColoredStyle
            {
                IsChecked = false
            };
            ChangedPosition = new ColoredStyle
            {
                IsChecked = true
            };
            // Background goes through its setter and fires both notifications, while the flags
            // below are written straight to their fields, so their initial true values raise no
            // change notification.
            Background = Color.White;
            _IsRemovedVolumeChecked = true;
            _IsAddedVolumeChecked = true;
            _IsCommonVolumeChecked = true;
            _IsChangedPositionChecked = true;
        }

        /// <summary>
        /// Builds the legend for documentType from the current styles, then overwrites IsChecked on
        /// the legend's added, common, removed and changed-position styles from the matching flags;
        /// the face styles keep the IsChecked they already hold, false from the constructor unless
        /// a loaded style carries another value.
        /// </summary>
        internal ComparisonLegend Map(DocumentType documentType)
        {
            var legend = new ComparisonLegend();
            legend.DocumentType = documentType;
            legend.AddedVolume = AddedVolume;
            legend.RemovedVolume = RemovedVolume;
            legend.CommonVolume = CommonVolume;
            legend.ChangedFaces = ChangedFaces;
            legend.NewFaces = NewFaces;
            legend.UnalteredFaces = UnalteredFaces;
            legend.Background = Background;
            legend.TranslatedVolume = TranslatedVolume;
            legend.ChangedPosition = ChangedPosition;


            legend.AddedVolume.IsChecked = IsAddedVolumeChecked;
            legend.CommonVolume.IsChecked = IsCommonVolumeChecked;
            legend.RemovedVolume.IsChecked = IsRemovedVolumeChecked;
            legend.ChangedPosition.IsChecked = IsChangedPositionChecked;
            return legend;
        }

        private void NotifyBackgroundChanged()
        {
            // The null-conditional call skips raising when nothing is subscribed.
            BackgroundChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Each Get passes the current value as its fallback, so a key missing from storage leaves
        /// the constructor default in place. Values go through the setters, so each loaded property
        /// raises its notification, and Background, set last, fires BackgroundChanged after
        /// everything else is loaded.
        /// </summary>
        public void Load(ISettingsStorage settingsStorage)
        {
            IsAddedVolumeChecked = settingsStorage.Get<bool>(nameof(IsAddedVolumeChecked), IsAddedVolumeChecked);
            IsRemovedVolumeChecked = settingsStorage.Get<bool>(nameof(IsRemovedVolumeChecked), IsRemovedVolumeChecked);
            IsCommonVolumeChecked = settingsStorage.Get<bool>(nameof(IsCommonVolumeChecked), IsCommonVolumeChecked);
            IsChangedPositionChecked = settingsStorage.Get<bool>(nameof(IsChangedPositionChecked), IsChangedPositionChecked);
            AddedVolume = settingsStorage.Get<ColoredStyle>(nameof(AddedVolume), AddedVolume);
            CommonVolume = settingsStorage.Get<ColoredStyle>(nameof(CommonVolume), CommonVolume);
            IsChangedFacesChecked = settingsStorage.Get<bool>(nameof(IsChangedFacesChecked), IsChangedFacesChecked);
            IsNewFacesChecked = settingsStorage.Get<bool>(nameof(IsNewFacesChecked), IsNewFacesChecked);
            IsUnalteredFacesChecked = settingsStorage.Get<bool>(nameof(IsUnalteredFacesChecked), IsUnalteredFacesChecked);
            ChangedFaces = settingsStorage.Get<ColoredStyle>(nameof(ChangedFaces), ChangedFaces);
            NewFaces = settingsStorage.Get<ColoredStyle>(nameof(NewFaces), NewFaces);
            UnalteredFaces = settingsStorage.Get<ColoredStyle>(nameof(UnalteredFaces), UnalteredFaces);
            Background = settingsStorage.Get<Color>(nameof(Background), Background);
        }

        /// <summary>
        /// Writes the same thirteen keys Load reads; the order differs from Load but does not
        /// matter, since each value sits under its own key.
        /// </summary>
        public void Save(ISettingsStorage settingsStorage)
        {
            settingsStorage.Put(nameof(IsAddedVolumeChecked), IsAddedVolumeChecked);
            settingsStorage.Put(nameof(IsRemovedVolumeChecked), IsRemovedVolumeChecked);
            settingsStorage.Put(nameof(IsCommonVolumeChecked), IsCommonVolumeChecked);
            settingsStorage.Put(nameof(IsChangedPositionChecked), IsChangedPositionChecked);
            settingsStorage.Put(nameof(AddedVolume), AddedVolume);
            settingsStorage.Put(nameof(CommonVolume), CommonVolume);
            settingsStorage.Put(nameof(IsNewFacesChecked), IsNewFacesChecked);
            settingsStorage.Put(nameof(IsChangedFacesChecked), IsChangedFacesChecked);
            settingsStorage.Put(nameof(IsUnalteredFacesChecked), IsUnalteredFacesChecked);
            settingsStorage.Put(nameof(NewFaces), NewFaces);
            settingsStorage.Put(nameof(ChangedFaces), ChangedFaces);
            settingsStorage.Put(nameof(UnalteredFaces), UnalteredFaces);
            settingsStorage.Put(nameof(Background), Background);
        }
    }
}
