/*
 * Appends timestamped lines to one log file, each tagged with the current process id and name. A
 * named mutex derived from the path guards the constructor's size check and each write, so every
 * instance opened on the same path takes turns. The constructor creates the log directory if
 * needed and moves an oversized log aside to a ".1" copy. File errors in both steps are caught and
 * dropped.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Security.AccessControl;
using System.Security.Principal;

namespace AlleVia.Common
{
    public class FileLog : ILogSimple, IDisposable
    {
        public FileLog(string logfilepath)
        {
            proc = Process.GetCurrentProcess();
            // Backslashes are removed so the path can form part of a mutex name; equal paths give
            // equal names, so those instances share one lock.
            WriteLock = new Mutex(false, "LicMutName" + logfilepath.Replace("\\",""));

            logFN = logfilepath;
            string logDir = Path.GetDirectoryName(logfilepath);
            WriteLock.WaitOne();
            try
            {
                if (!Directory.Exists(logDir))
                {
                    Directory.CreateDirectory(logDir);
                }

                if (File.Exists(logFN))
                {
                    FileInfo fl = new FileInfo(logFN);
                    // Example: a 60,000,000-byte log is renamed to logFN + ".1", and the next
                    // WriteLine starts a fresh file.
                    if (fl.Length > 50000000)
                    {
                        string logFN1 = logFN + ".1";
                        if (File.Exists(logFN1))
                        {
                            // File.Move fails when the target exists, so any earlier copy is
                            // deleted first.
                            File.Delete(logFN1);
                        }
                        File.Move(logFN, logFN1);
                    }
                }
            }
            catch (Exception)
            {
            }
            // Released after the catch, so the lock is freed even when directory creation or the
            // move fails.
            WriteLock.ReleaseMutex();
        }

        private string logFN;

        #region ILog Member

        public void WriteLine(string text)
        {
            WriteLock.WaitOne();
            try
            {
                try
                {
                    if (!File.Exists(logFN))
                    {
                        // A newly made file gets a rule letting the world SID modify it, so
                        // processes under other accounts can append; if that fails, the write
                        // still proceeds.
                        File.Create(logFN).Close();
                        var fSecurity = File.GetAccessControl(logFN);
                        SecurityIdentifier worldSid = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                        fSecurity.AddAccessRule(new FileSystemAccessRule(worldSid, FileSystemRights.Modify | FileSystemRights.Synchronize, AccessControlType.Allow));
                        File.SetAccessControl(logFN, fSecurity);
                    }
                }
                catch (Exception)
                { }

                // The file is opened in append mode for each line and closed again, so it is not
                // held open between writes.
                using (TextWriter tw = new StreamWriter(logFN, true))
                {
                    // Line layout: timestamp with milliseconds, then "(pid name)", then the text.
                    tw.Write(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff "));
                    tw.Write("({0} {1}) ", proc.Id, proc.ProcessName);
                    tw.WriteLine(text);
                    tw.Flush();
                    tw.Close();
                }

            }
            catch (Exception) { }
            WriteLock.ReleaseMutex();
        }

        #endregion

        #region IDisposable Member

        /// <summary>
        /// Frees only the Process object used for the line prefix.
        /// </summary>
        public void Dispose()
        {
            proc.Dispose();
        }

        #endregion

        Mutex WriteLock;
        Process proc;
    }

}
