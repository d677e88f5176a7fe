namespace PartCompare.Domain.Enumerations
{
    /// <summary>
    /// The standard views rendered for a report.
    /// </summary>
    public enum CommonViews
    {
        ISO,
        FrontView,
        BackView,
        LeftSideView,
        RightSideView,
        TopView,
        BottomView
    }
}
