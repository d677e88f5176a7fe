/*
 * Exception types that validation code logs when stream data breaks a rule. The
 * FilterLangException types carry the language, and the two part-property types also carry the
 * part index as a string. The MultiLangException types carry either no detail or a detail string,
 * such as the text that failed to parse.
 */
namespace AlleVia.Common.Streams
{
  #region MultiLang Exceptions
  // No parts
  public class NoPartsException : MultiLangException
  {
    public NoPartsException()
    {
    }
  }
  // No language data
  public class NoLangsException : MultiLangException
  {
    public NoLangsException()
    {
    }
  }
  // -- part properties
  // Empty part filename
  public class EmptyFileNameException : FilterLangException
  {
    /// <summary>
    /// nVariant is the part index, and LangData.Check passes its iPart here.
    /// </summary>
    public EmptyFileNameException(Language lang,
      int nVariant = 0)
      : base(nVariant.ToString(), lang)
    {
    }
  }
  // Empty part name
  public class EmptyPartNameException : FilterLangException
  {
    public EmptyPartNameException(Language lang,
      int nVariant = 0)
      : base(nVariant.ToString(), lang)
    {
    }
  }
  // -- container properties
  // Empty category name
  public class EmptyCategoryException : FilterLangException
  {
    public EmptyCategoryException(Language lang) : base(lang)
    {
    }
  }
  // Long category name
  public class LongCategoryException : FilterLangException
  {
    public LongCategoryException(Language lang) : base(lang)
    {
    }
  }
  #endregion
  #region SingleLang Exceptions
  /// <summary>
  /// StreamHeader.Check logs this when PartVersion is null.
  /// </summary>
  public class EmptyPartVersionException : MultiLangException
  {
    public EmptyPartVersionException()
    {
    }
  }
  public class EmptyCatSpecException : FilterLangException
  {
    public EmptyCatSpecException(Language lang) : base(lang)
    {
    }
  }
  public class InvalidPriorityException : MultiLangException
  {
    public InvalidPriorityException(string det)
      : base(det)
    {
    }
  }
  public class InvalidVNCException : MultiLangException
  {
    public InvalidVNCException(string det)
      : base(det)
    {
    }
  }
  public class UnknownNormException : MultiLangException
  {
    /// <summary>
    /// StreamHeader.NormFromString passes the norm name that matched no entry as det.
    /// </summary>
    public UnknownNormException(string det)
      : base(det)
    {
    }
  }
  #endregion
}
