/*
 * Pairs a coordinate system index with a display name; ToString returns the name, so list controls
 * show it.
 */
namespace PartCompare.GUI.ViewModels
{
    public class CoordinateSystemViewModel
    {
        public int Index { get; set; }
        public string Name { get; set; }

        public CoordinateSystemViewModel(int index, string displayName)
        {
            Index = index;
            Name = displayName;
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
