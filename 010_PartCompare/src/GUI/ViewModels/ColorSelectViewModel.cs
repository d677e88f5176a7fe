/*
 * Immutable holder that pairs a ColorPicker with a part name and a default colour string. All
 * three are set once in the constructor, and it raises no change notifications.
 */
using PartCompareForSolidEdge.Views;

namespace PartCompare.GUI.ViewModels
{
    public class ColorSelectViewModel
    {
        public ColorPicker Picker { get; }
        public string PartName { get; }
        public string DefaultColor { get; }

        public ColorSelectViewModel(ColorPicker picker, string partName, string defaultColor)
        {
            Picker = picker;
            PartName = partName;
            DefaultColor = defaultColor;
        }
    }
}
