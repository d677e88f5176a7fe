/*
 * Writes timestamped, prefixed lines to a daily text file under the local application data folder.
 * Each public method maps to one level. Log drops messages below the level set by
 * SetMinimumErrorLevel before it takes the lock. The file path is worked out on the first logged
 * entry and reused after that. Every entry opens, appends to and closes the file under one shared
 * lock, so writes from several threads don't interleave.
 */
using System;
using System.IO;

namespace PartCompare
{
	/// <summary>
	/// Provides log
	/// </summary>
	public static class Logger
	{
		private const string LOG_FOLDER_NAME = "SolidEdge3DCompare";
		private const string LOG_FILE_NAME_TEMPLATE = "log_{0:yyyy-MM-dd}.txt";
		private static string logFileName;
		private static string _logFilePath;
		private static object locker = new object();
		/// <summary>
		/// Until SetMinimumErrorLevel is called, this holds the default value of the enum.
		/// </summary>
		private static ErrorLevels _minimumErrorLevel;

		/// <summary>
		/// Sets minimum level of logging
		/// </summary>
		/// <param name="level">Level</param>
		public static void SetMinimumErrorLevel(ErrorLevels level)
		{
			_minimumErrorLevel = level;
		}

		/// <summary>
		/// Debug message 
		/// </summary>
		/// <param name="message">text</param>
		public static void Debug(string message)
		{
			Log("DEBUG", message, ErrorLevels.Debug);
		}

		/// <summary>
		/// Info message 
		/// </summary>
		/// <param name="message">text</param>
		public static void Info(string message)
		{
			Log("INFO", message, ErrorLevels.Info);
		}

		/// <summary>
		/// Warning message 
		/// </summary>
		/// <param name="message">text</param>
		public static void Warning(string message)
		{
			Log("WARNING", message, ErrorLevels.Warning);
		}

		/// <summary>
		/// Error message 
		/// </summary>
		/// <param name="message">text</param>
		public static void Error(string message)
		{
			Log("ERROR", message, ErrorLevels.Error);
		}

		/// <summary>
		/// Exception
		/// </summary>
		/// <param name="exception">exception</param>
		public static void Error(Exception exception)
		{
			// Written as a single Error entry: the type name, the message, a line break, then the
			// stack trace.
			Error(exception.GetType().Name + ": " + exception.Message + Environment.NewLine + exception.StackTrace);
		}

		private static void Log(string prefix, string message, ErrorLevels level)
		{
			if (_minimumErrorLevel > level)
				return;

			lock (locker)
			{
				// Setup runs inside the lock, so concurrent first calls can't compute and create
				// the file twice.
				if (string.IsNullOrEmpty(_logFilePath))
				{
					SetupLogger();
				}

				var entry = string.Format("[{0}] {1}: {2}", DateTime.Now, prefix, message);

				File.AppendAllLines(_logFilePath, new[] { entry });
			}
		}

		private static void SetupLogger()
		{
			var directory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), LOG_FOLDER_NAME);
			if (!Directory.Exists(directory))
			{
				Directory.CreateDirectory(directory);
			}

			// The date is read only once, here, and later entries keep this file name for the rest
			// of the process.
			logFileName = string.Format(LOG_FILE_NAME_TEMPLATE, DateTime.Today);

			_logFilePath = Path.Combine(directory, logFileName);
			if (!File.Exists(_logFilePath))
			{
				File.WriteAllText(_logFilePath, string.Empty);
			}
		}
	}
}
