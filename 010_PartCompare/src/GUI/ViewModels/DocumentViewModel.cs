/*
 * Represents one opened model in the GUI: its path, an optional family member, a coordinate system
 * index and the controls tied to it. The shown name comes from GetModelName. It reads a static,
 * case-insensitive cache shared by every instance. On a miss it fills the cache from either the
 * application's document-name formula or the file name, depending on the mode GetTeamCenterMode
 * reports. Setting Model or FamilyMember also notifies DisplayName so the computed name is
 * re-read. Close unloads the documents through DocumentManager.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using PartCompare.Utils;
using PartCompare.Application;

namespace PartCompare.GUI.ViewModels
{
    public class DocumentViewModel : BaseViewModel
    {
        public Dictionary<string, string> ModelTree { get; set; } = new Dictionary<string, string>();
        private string _Model;
        private FamilyMemberViewModel _FamilyMember;
        private int _ModelCoordinateSystemIndex;

        public string Model
        {
            get
            {
                return _Model;
            }
            set
            {
                _Model = value;
                NotifyChanged(nameof(Model));
                NotifyChanged(nameof(DisplayName));
            }
        }

        public int ModelCoordinateSystemIndex
        {
            get { return _ModelCoordinateSystemIndex; }
            set
            {
                _ModelCoordinateSystemIndex = value;
                NotifyChanged(nameof(ModelCoordinateSystemIndex));
            }
        }

        public FamilyMemberViewModel FamilyMember
        {
            get
            {
                return _FamilyMember;
            }

            set
            {
                _FamilyMember = value;
                NotifyChanged(nameof(FamilyMember));
                NotifyChanged(nameof(DisplayName));
            }
        }

        public string DisplayName
        {
            get
            {
                return GetModelName();
            }
        }
        public string MasterDisplayName
        {
            get
            {
                // Joins the folder of Model with the display name, so a family member suffix, when
                // present, becomes part of the last path segment.
                return Path.Combine(PathHelper.GetFileDirectory(_Model), GetModelName());
            }
        }

        public string CurrentModelPath
        {
            get
            {
                // A family member with a non-empty path takes priority; otherwise, including when
                // FamilyMember is null, the plain Model path is used.
                if (!string.IsNullOrEmpty(FamilyMember?.Path))
                {
                    return FamilyMember?.Path;
                }
                else
                {
                    return Model;
                }
            }
        }

        public BindingList<DocumentViewModel> DocumentList { get; }
        public BindingList<FamilyMemberViewModel> FamilyMembers { get; }
        /// <summary>
        /// Keys ignore letter case, so two paths differing only in case share one cached name; this
        /// class never removes entries, so a name computed once is reused afterwards.
        /// </summary>
        public static Dictionary<string, string> mapOfdocNameFormulas = new Dictionary<string, string>(System.StringComparer.OrdinalIgnoreCase);
        public ControlsGroupViewModel Controls { get; }

        /// <summary>
        /// Writes the backing field directly, so construction raises no change notifications.
        /// </summary>
        public DocumentViewModel(string path) : this()
        {
            _Model = path;
        }

        public DocumentViewModel()
        {
            FamilyMembers = new BindingList<FamilyMemberViewModel>();
            DocumentList = new BindingList<DocumentViewModel>();
            Controls = new ControlsGroupViewModel();
        }

        public void Close()
        {
            // When no family member path is in use CurrentModelPath equals Model, and this check
            // keeps the same document from being unloaded twice.
            if (CurrentModelPath != Model)
            {
                DocumentManager.UnloadSolidEdgeDocument(CurrentModelPath);
            }
            DocumentManager.UnloadSolidEdgeDocument(Model);
        }

        public override string ToString()
        {
            return DisplayName;
        }

        /// <summary>
        /// Rewrites the Model of the first item whose path equals oldName exactly, case-sensitive,
        /// which changes that item's DisplayName; ResetItem then makes bound list controls redraw
        /// that row, and later matches stay unchanged.
        /// </summary>
        public void ChangeDocumentListItemDisplayName(string oldName, string newName)
        {
            foreach (DocumentViewModel item in DocumentList)
            {
                if (item.Model == oldName)
                {
                    item.Model = newName;
                    DocumentList.ResetItem(DocumentList.IndexOf(item));
                    break;
                }
            }
        }


        private string GetModelName()
        {
            string displayName = "";
            bool isTeamCenterOn = false;
            // The mode is queried on every call, even when the cache already has the name or the
            // model path is empty.
            SolidEdgeApplication.Instance.SolidEdgeTCE.GetTeamCenterMode(out isTeamCenterOn);
            if (string.IsNullOrEmpty(_Model))
            {
                displayName = string.Empty;
            }
            else
            {
                string docPath = PathHelper.GetAssemblyNameWithoutFamily(_Model);

                // The cache is checked before the mode, so a name stored under one mode keeps
                // being used after the mode changes.
                if (mapOfdocNameFormulas.ContainsKey(docPath))
                {
                    displayName = mapOfdocNameFormulas[docPath];
                }
                else if (isTeamCenterOn)
                {
                    displayName = SolidEdgeApplication.Instance.GetDocNameFormulaForFile(docPath);
                    mapOfdocNameFormulas[docPath] = displayName;
                }
                else
                {
                    displayName = PathHelper.GetFilename(docPath);
                    mapOfdocNameFormulas[docPath] = displayName;
                }
                // For example a cached name Bracket with a family member named Short yields
                // Bracket (Short); a member with an empty name adds nothing.
                if (_FamilyMember != null && !string.IsNullOrEmpty(_FamilyMember.Name))
                {
                    {
                        displayName = displayName + " (" + _FamilyMember.Name + ")";
                    }
                }
            }
            return displayName;
        }
    }
}
