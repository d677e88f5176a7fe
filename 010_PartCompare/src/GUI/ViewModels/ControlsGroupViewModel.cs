/*
 * Groups references to the 3D viewer control and the two combo boxes, ModelCSControl and
 * FamilyMembersControl, kept for one document.
 */
using ViewerControl3d;
using System.Windows.Forms;

namespace PartCompare.GUI.ViewModels
{
    public class ControlsGroupViewModel
    {
        public ViewerControl3d.ViewerControl3d Viewer3DControl { get; set; }
        public ComboBox ModelCSControl { get; set; }
        public ComboBox FamilyMembersControl { get; set; }
    }
}
