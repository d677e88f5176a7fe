/*
 * Holds the display name and file path of one family member; both setters raise change
 * notifications, and ToString returns the name so list controls show it.
 */
namespace PartCompare.GUI.ViewModels
{
    public class FamilyMemberViewModel : BaseViewModel
    {
        private string _Name;
        private string _Path;

        public FamilyMemberViewModel(string displayName, string documentName)
        {
            Name = displayName;
            Path = documentName;
        }

        /// <summary>
        /// True when either the name or the path is null or empty, so a member with a name but no
        /// file still counts as empty.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                return string.IsNullOrEmpty(Name) || string.IsNullOrEmpty(Path);
            }
        }

        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
                NotifyChanged(nameof(Name));
            }
        }

        public string Path
        {
            get
            {
                return _Path;
            }
            set
            {
                _Path = value;
                NotifyChanged(nameof(Path));
            }
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
