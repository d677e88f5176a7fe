using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;

namespace AlleVia.Common.Persistence
{
    /// <summary>
    /// A cross process settings manager class that can share settings from multiple processes.
    /// </summary>
    internal class ConcurrentSettingsManager : IConcurrentSettingsManager
    {
        private static readonly TimeSpan LockWaitTimeout = TimeSpan.FromSeconds(30);

        private readonly Mutex _mutex;
        private readonly ISettingsManager _settingsManager;
        private readonly Dictionary<string, string> _loadedValues;

        public string CompanyName => _settingsManager.CompanyName;
        public string ProductName => _settingsManager.ProductName;
        public string ExecutingFileName => _settingsManager.ExecutingFileName;
        public string SettingFilePath => _settingsManager.SettingFilePath;

        /// <summary>
        /// Occurs when a setting value is changed.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Occurs when a conflict between set value and existing value is detected.
        /// </summary>
        public event EventHandler<SettingValueConflictEventArgs> SaveConflict;

        /// <summary>
        /// Occurs when a single setting value is about to be read.
        /// </summary>
        public event EventHandler<SettingValueEventArgs> ValueGetting;

        /// <summary>
        /// Occurs when a single setting value is about to be set.
        /// </summary>
        public event EventHandler<SettingValueEventArgs> ValueSetting;

        public ConcurrentSettingsManager(ISettingsManagerFactory settingsManagerFactory, SettingsManagerLocation location, SettingsManagerOptions options)
        {
            // Locking is done here around the inner manager, so the inner manager is created
            // without its own cross-process support.
            options.CrossProcessSupport = false;

            switch (location)
            {
                case SettingsManagerLocation.Roaming:
                    _settingsManager = settingsManagerFactory.CreateRoaming(options);
                    break;
                case SettingsManagerLocation.Local:
                    _settingsManager = settingsManagerFactory.CreateLocal(options);
                    break;
                case SettingsManagerLocation.AllUsers:
                    _settingsManager = settingsManagerFactory.CreateProgramData(options);
                    break;
            }

            _settingsManager.PropertyChanged += (sender, e) => PropertyChanged?.Invoke(sender, e);
            _loadedValues = new Dictionary<string, string>();
            // The mutex name is derived from the file path, so every process using the same file
            // shares one lock. Backslashes are replaced because a backslash in a mutex name is
            // reserved for the namespace prefix; for example, "C:\Data\s.xml" becomes
            // "C:_Data_s.xml".
            _mutex = new Mutex(false, SettingFilePath.Replace('\\', '_'));
        }

        /// <summary>
        /// Gets or sets the setting value of the specified key. The value is automatically saved through the save method to the underneath settings storage.
        /// </summary>
        public string this[string key]
        {
            get { return GetValues(new[] { key })[0]; }
            set { SetValues(new[] { new KeyValuePair<string, string>(key, value) }); }
        }

        /// <summary>
        /// Gets the setting values of the specified keys. The values are automatically saved through the save method to the underneath settings storage.
        /// </summary>
        public string[] Get(params string[] keys) => GetValues(keys);

        /// <summary>
        /// Sets the setting values of the specified key value pairs. The values are automatically saved through the save method to the underneath settings storage.
        /// </summary>
        public void Set(params KeyValuePair<string, string>[] keyValuePairs) => SetValues(keyValuePairs);

        /// <summary>
        /// Indicates whether any of the specified setting has been modified since the last call of save, load or creation of the instance.
        /// </summary>
        public bool IsAnyModified(params string[] keys) => GetIsAnyModified(keys);

        /// <summary>
        /// Explicitly loads the setting values from the underneath settings storage.
        /// The setting values loaded by other processes before calling this method are discared after calling.
        /// </summary>
        public void Reload()
        {
            // Do nothing.
        }

        /// <summary>
        /// Explicitly saves the setting values to the underneath settings storage.
        /// </summary>
        public void Save()
        {
            // Do nothing.
        }

        /// <summary>
        /// A handler replaces the value only when it sets Handled.
        /// </summary>
        private string OnGetValue(string key, string value)
        {
            var e = new SettingValueEventArgs(key, value);
            ValueGetting?.Invoke(this, e);
            return e.Handled ? e.Value : value;
        }

        private string OnSetValue(string key, string value)
        {
            var e = new SettingValueEventArgs(key, value);
            ValueSetting?.Invoke(this, e);
            return e.Handled ? e.Value : value;
        }

        private void OnSave()
        {
            _settingsManager.Save();
        }

        private T GuardedWithMutex<T>(Func<T> method)
        {
            var acquired = false;
            try
            {
                // When an AbandonedMutexException is thrown, the mutex is still owned by this
                // thread, so it must be released like a normal acquisition.
                acquired = _mutex.WaitOne(LockWaitTimeout);
            }
            catch (AbandonedMutexException)
            {
                // What can we do for this exception? Let's just ignore and keep running.
                acquired = true;
            }

            if (!acquired)
                throw new TimeoutException($"Acquiring the lock for file '{SettingFilePath}' time outed after {LockWaitTimeout}.");

            try
            {
                return method.Invoke();
            }
            finally
            {
                // This is reached only after the lock was acquired, so ReleaseMutex always runs on
                // a mutex this thread owns.
                _mutex.ReleaseMutex();
            }
        }

        private string[] GetValues(string[] keys)
        {
            return GuardedWithMutex(() =>
            {
                // This reload runs inside the lock so the values include writes other processes
                // made since the last access.
                _settingsManager.Reload();

                var results = new List<string>();
                foreach (var key in keys)
                {
                    var rawValue = _settingsManager[key];
                    var filteredValue = OnGetValue(key, rawValue);

                    // This records the value callers saw as the baseline for later conflict and
                    // modification checks.
                    if (!_loadedValues.ContainsKey(key))
                        _loadedValues.Add(key, filteredValue);
                    else
                        _loadedValues[key] = filteredValue;

                    // When a handler altered the value, it is written back and saved so the file
                    // matches what callers received.
                    if (rawValue != filteredValue)
                    {
                        _settingsManager[key] = filteredValue;
                        OnSave();
                    }

                    results.Add(filteredValue);
                }
                return results.ToArray();
            });
        }

        private bool SetValues(KeyValuePair<string, string>[] pairs)
        {
            return GuardedWithMutex(() =>
            {
                _settingsManager.Reload();

                var baseline = new Dictionary<string, string>(_loadedValues);

                foreach (var pair in pairs)
                {
                    var key = pair.Key;
                    var value = pair.Value;

                    // This compares the stored value against the last value this instance read or
                    // wrote. A difference means another process changed it in between. A key never
                    // read or written here compares against null, so any non-null stored value
                    // counts as a conflict.
                    var filteredValue = OnGetValue(key, _settingsManager[key]);
                    var loadedValue = _loadedValues.ContainsKey(key) ? _loadedValues[key] : null;
                    if (filteredValue != loadedValue)
                    {
                        var e = new SettingValueConflictEventArgs(key, filteredValue, loadedValue, value);
                        SaveConflict?.Invoke(this, e);
                        // Cancelling returns before the save, and the baseline goes back to
                        // what it was before this batch, whose earlier pairs are not saved.
                        if (e.Cancel)
                        {
                            _loadedValues.Clear();
                            foreach (var saved in baseline)
                                _loadedValues.Add(saved.Key, saved.Value);
                            return false;
                        }
                        if (e.Handled) value = e.Value;
                    }

                    // The setting filter runs after conflict resolution, so it sees the resolved
                    // value.
                    value = OnSetValue(key, value);

                    // The baseline is updated to this instance's own write so the next call does
                    // not report it as a conflict.
                    if (!_loadedValues.ContainsKey(key))
                        _loadedValues.Add(key, value);
                    else
                        _loadedValues[key] = value;

                    _settingsManager[key] = value;
                }

                // The batch is saved once, after all pairs are assigned.
                OnSave();

                return true;
            });
        }

        private bool GetIsAnyModified(string[] keys)
        {
            return GuardedWithMutex(() =>
            {
                _settingsManager.Reload();

                foreach (var key in keys)
                {
                    // Keys this instance never loaded are never reported as modified.
                    if (!_loadedValues.ContainsKey(key))
                        continue;

                    var originalValue = _settingsManager[key];
                    var filteredValue = OnGetValue(key, originalValue);
                    if (filteredValue != _loadedValues[key]) return true;
                }

                return false;
            });
        }
    }
}
