using System.ComponentModel;

namespace AlleVia.Common.Persistence
{
    public sealed class SettingsManagerFactory : ISettingsManagerFactory
    {
        public ISettingsManager CreateRoaming(SettingsManagerOptions options) => CreateSettingsManager(SettingsManagerLocation.Roaming, options);
        public ISettingsManager CreateLocal(SettingsManagerOptions options) => CreateSettingsManager(SettingsManagerLocation.Local, options);
        public ISettingsManager CreateProgramData(SettingsManagerOptions options) => CreateSettingsManager(SettingsManagerLocation.AllUsers, options);

        private ISettingsManager CreateSettingsManager(SettingsManagerLocation location, SettingsManagerOptions options)
        {
            options = options ?? new SettingsManagerOptions();
            // Cross-process support delegates to ConcurrentSettingsManager. The company, product
            // and application names are then applied only through the options passed to it.
            if (options.CrossProcessSupport)
            {
                return new ConcurrentSettingsManager(this, location, options);
            }
            else
            {
                // Exactly one scope is enabled here: application-specific by default, or global
                // when ApplicationSpecific is false. The manager is initialized before it is
                // returned.
                var settingManager = new SettingsManager(location, options.ApplicationSpecific ? SettingsManagerType.Application : SettingsManagerType.Global)
                {
                    CompanyName = options.Company,
                    ExecutingFileName = options.Application,
                    ProductName = options.Product,
                };
                settingManager.InitializeSettings();
                return settingManager;
            }
        }
    }

    /// <summary>
    /// Options when creating settings manager
    /// </summary>
    public sealed class SettingsManagerOptions
    {
        public string Application { get; set; }
        public string Product { get; set; }
        public string Company { get; set; }

        /// <summary>
        ///[Default: true] When true, the settings manager works with application-specific settings.
        ///Otherwise, it works with global settings.
        /// </summary>
        [DefaultValue(true)]
        public bool ApplicationSpecific { get; set; } = true;

        /// <summary>
        /// [Default: false] When true, this will ensure settings manager can be used safely from multiple processes.
        /// </summary>
        [DefaultValue(false)]
        public bool CrossProcessSupport { get; set; } = false;
    }
}
