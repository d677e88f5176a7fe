/*
 * Identifies catalogues by number: ALL as 1, then machinery, then piping.
 */
namespace InstallDBCommon
{
  public enum CATALOGUES
  {
    ALL=1,
    MACHINERY=2,
    PIPING=3
  }
}
