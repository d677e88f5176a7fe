using System;

namespace InstallDBCommon
{
  /// <summary>
  /// Obsolete as a warning: the loader still reads the norm arguments by these names.
  /// </summary>
  [Obsolete("Could be useful in the futur (small code)->Used to migrate code of view.xml->of part. Should not be never used.")]
  public enum ID_NORMS
  {
    ANSI = 1,
    DIN = 2,
    JIS = 3,
    UNI = 4,
    GB = 5,
    GOST = 6,
    BS = 7,
    CSN = 8,
    ISO = 9,
    /// <summary>
    /// The numbering has gaps, so values cannot be treated as a contiguous range.
    /// </summary>
    IS = 12,
    KS = 20,
    CNS = 21
  }

}
