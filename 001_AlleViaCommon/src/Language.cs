namespace AlleVia.Common
{
    /// <summary>
    /// Languages of the translations. The numbering is the index into LRS.LangSymbols, so the
    /// order must match it. The alias names are the ones the callers use for the same values.
    /// </summary>
    public enum Language
    {
        Empty = 0,
        German,
        English,
        French,
        Italian,
        Spanish,
        Russian,
        Japanese,
        Korean,
        Chinese_traditional,
        Chinese_simplified,
        Hungarian,
        Polish,
        Czech,
        Portuguese,

        /// <summary>
        /// Any language (wildcard); it has no symbol and is not one of LRS.Languages.
        /// </summary>
        MulLang = 255,

        NONE = Empty,
        NOLANG = Empty,
        LANG_NOTHING = Empty,
        EN = English,
        JP = Japanese
    }
}
