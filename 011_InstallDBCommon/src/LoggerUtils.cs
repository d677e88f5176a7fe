/*
 * Writes log messages to the console and, once Init has run, also appends them with a timestamp to
 * a log file in the temp directory. Init must be called first, because the console output reads
 * the stored program type's assembly title and version.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace InstallDBCommon
{
  public class LoggerUtils
  {
    private static readonly object writeLoglocker = new object();

    private static string _logFullName = null;

    private static Type _programType = null;

    private static bool _writeOnFileSystem = false;

    public static void Init(Type programType, string logName)
    {
      _programType = programType;
      SettingsUtils.GetGlobalLogFullName(logName, out _logFullName);
      _writeOnFileSystem = true;
    }

    public static void WriteLog(string message, bool includeWriteToConsole = true)
    {
      // One lock covers both the console and the file output, so concurrent callers neither
      // interleave lines nor open the log file at the same time.
      lock (writeLoglocker)
      {
        if (includeWriteToConsole)
        {
          WriteInConsoleWithAppHeader(message);
        }

        if (_writeOnFileSystem)
        {
          using (StreamWriter w = File.AppendText(_logFullName))
          {
            string logLine = $"{System.DateTime.Now.ToString("dd/MM/yyyy H:mm")}: {message}";
            w.WriteLine(logLine);
          }
        }
      }
    }

    public static void WriteInConsoleWithAppHeader(string message)
    {
      var titleAttribute = _programType.GetTypeInfo().Assembly.GetCustomAttributes(typeof(AssemblyTitleAttribute))?.SingleOrDefault() as
        AssemblyTitleAttribute;
      var assemblyVersion = _programType.GetTypeInfo().Assembly.GetName().Version;
      // Each message clears the console, so only the latest message shows beneath the title and
      // version.
      Console.Clear();
      Console.WriteLine(titleAttribute?.Title + " " + assemblyVersion + Environment.NewLine);
      Console.WriteLine(message + Environment.NewLine);
    }
  }
}
