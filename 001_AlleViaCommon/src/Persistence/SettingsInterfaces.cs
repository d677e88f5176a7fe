using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace AlleVia.Common.Persistence
{
    /// <summary>
    /// A settings manager that also stores whole objects and controls through the registered
    /// <see cref="ISettingsSerializer"/>s.
    /// </summary>
    public interface IObjectSettingsManager
    {
        void RegisterSerializer(Type typ, ISettingsSerializer serializer);
        void SaveObject(string propertyName, object value);
        bool LoadObject(string propertyName, object valueToChange);
        void SaveControls(params Control[] controls);
        void LoadControls(params Control[] controls);
    }

    /// <summary>
    /// A settings manager shared by several processes: every read reloads and every write saves
    /// under a cross-process lock.
    /// </summary>
    public interface IConcurrentSettingsManager : ISettingsManager
    {
        event EventHandler<SettingValueConflictEventArgs> SaveConflict;
        event EventHandler<SettingValueEventArgs> ValueGetting;
        event EventHandler<SettingValueEventArgs> ValueSetting;

        string[] Get(params string[] keys);
        void Set(params KeyValuePair<string, string>[] keyValuePairs);
        bool IsAnyModified(params string[] keys);
    }

    /// <summary>
    /// Provider of the settings shared by every application of the product: its own file
    /// (Global.config) beside the application's one.
    /// </summary>
    public class GlobalSettingsManagerProvider : SettingsManagerProvider
    {
        public GlobalSettingsManagerProvider(string rootFolder = null)
            : base(rootFolder)
        {
            APPNODE = "AlleVia.GlobalSettings";
        }

        public override string Name
        {
            get { return SettingsManager.GLOBAL_SETTINGS_PROVIDER_NAME; }
        }

        public override string GetSettingsFilename()
        {
            return SettingsManager.GLOBAL_SETTINGS_PROVIDER_NAME + ".config";
        }
    }
}
