using System;

namespace InstallDBCommon
{
  /// <summary>
  /// A failure of the database transfer, with a message for the user and the log.
  /// </summary>
  public class TransformException : Exception
  {
    public TransformException(string message) : base(message)
    {
    }
  }
}
