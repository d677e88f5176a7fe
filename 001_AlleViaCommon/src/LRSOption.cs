namespace AlleVia.Common
{
    /// <summary>
    /// How LangRes treats a component. LRS.LoadControl knows Yes, No, Break and Yes_Break; the
    /// other names are the ones the designers set and stand for one of these four.
    /// </summary>
    public enum LRSOption
    {
        /// <summary>Translate the control and its children.</summary>
        Yes,
        /// <summary>Leave the control, translate its children.</summary>
        No,
        /// <summary>Leave the control and its children.</summary>
        Break,
        /// <summary>Translate the control, leave its children.</summary>
        Yes_Break,

        LRSable = Yes,
        LRSEnable = Yes,
        Enableable = Yes,
        LRSizableAndTranslatable = Yes,
        LRSizableAndFontVarying = Yes,
        Size = Yes,
        Text = Yes,
        Text_Only = Yes,
        Text_Icon = Yes,
        Trait = Yes,
        EnterMode = Yes,
        NetoManaged = Yes,
        OS_Language_Specific = Yes,
        OS_Language_Dependent = Yes,

        NotLRSable = No,
        NoLRS = No,
        False = No,
        Fix = No,
        Style = No,
        Constant = No,
        LRSCanExpandX = No,
        OS_Language_Independent = No,
        Read_Only = No,
        ScaleValue = No
    }
}
