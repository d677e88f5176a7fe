/*
 * Stores named settings for a Windows Forms application on top of ApplicationSettingsBase. Each
 * setting belongs either to an application-specific provider or to a global provider, depending on
 * the SettingsManagerType flags, and lives under a folder chosen by SettingsManagerLocation.
 * Writes go through SetPropertyValue, which rebuilds a property when its provider side or
 * serialize mode changes; the PropertyChanged handler then fetches values from providers for
 * properties whose value slot is still empty. Controls and other objects are stored as
 * provider-specific values by serializers registered on the providers, keyed by a path built from
 * the control's parent chain. Static members expose three lazily created shared instances
 * (roaming, local, all users) and search them in that order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;

namespace AlleVia.Common.Persistence
{
    public class SettingsManager : ApplicationSettingsBase, INotifyPropertyChanged, IObjectSettingsManager, ISettingsManager
    {
        public const string GLOBAL_SETTINGS_PROVIDER_NAME = "Global";
        /// <summary>
        /// True when the Application flag is set. It decides which provider the default indexers,
        /// SaveObject and SettingFilePath use; when false, the global provider is used.
        /// </summary>
        private bool HasLocal => _type.HasFlag(SettingsManagerType.Application);
        private readonly SettingsManagerLocation _location;
        private readonly SettingsManagerType _type;
        private readonly SettingsManagerProvider _settingsProvider;
        private readonly GlobalSettingsManagerProvider _globalSettingsProvider;
        /// <summary>
        /// Holds serializers registered before InitializeSettings. A later registration for the
        /// same type replaces the earlier one. Each is passed to every provider at initialization,
        /// after the built-in Form, Control, CheckBox and RadioButton serializers.
        /// </summary>
        private readonly Dictionary<Type, ISettingsSerializer> _preregisteredSerializers = new Dictionary<Type, ISettingsSerializer>();
        /// <summary>
        /// Set only after the providers are added and both setting files have loaded without
        /// throwing.
        /// </summary>
        private bool _initialized = false;
        /// <summary>
        /// A provider is created only for each flag that is set, so the other provider field stays
        /// null.
        /// </summary>
        internal SettingsManager(SettingsManagerLocation location, SettingsManagerType type = SettingsManagerType.Application | SettingsManagerType.Global)
        {
            _location = location;
            _type = type;

            string userAppDataPath = null;
            // A location outside these three cases leaves the path null, and null is what the
            // providers receive.
            switch (location)
            {
                case SettingsManagerLocation.AllUsers:
                    userAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                    break;
                case SettingsManagerLocation.Local:
                    userAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData); //"%USERPROFILE%\AppData\Local"
                    break;
                case SettingsManagerLocation.Roaming:
                    userAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData); //"%USERPROFILE%\AppData\Roaming"
                    break;
            }

            if (type.HasFlag(SettingsManagerType.Application)) _settingsProvider = new SettingsManagerProvider(userAppDataPath);
            if (type.HasFlag(SettingsManagerType.Global)) _globalSettingsProvider = new GlobalSettingsManagerProvider(userAppDataPath);
            // Each change notification makes the handler fetch provider values for any named
            // property that has a definition but no value yet.
            PropertyChanged += SettingsManager_PropertyChanged;
        }

        
        /// <summary>
        /// The handler is detached first so that notifications raised during base.Reload are only
        /// recorded as names. Those names are then read back from their providers with notify set.
        /// The handler is reattached only afterwards, so the re-raised notifications do not trigger
        /// a second read.
        /// </summary>
        public new void Reload()
        {
            PropertyChanged -= SettingsManager_PropertyChanged;
            List<string> propertyNames = new List<string>();
            PropertyChangedEventHandler l = (s, e) => propertyNames.Add(e.PropertyName);
            PropertyChanged += l;
            base.Reload();
            PropertyChanged -= l;
            ReadPropertyValuesFromProviders(propertyNames, true);
            PropertyChanged += SettingsManager_PropertyChanged;
        }
        
        /// <summary>
        /// Asks the chosen provider's InitializePropertyValues for a fresh list and looks up the
        /// name. If found, the value is written as text through the two-argument indexer (String
        /// mode) and read back. If not found, both the definition and the value are dropped and
        /// null is returned. With local true the application provider is asked; otherwise the
        /// global one is.
        /// </summary>
        public string ReloadPropertyFromSettingsFile(string propertyName, bool local = true)
        {
            if (!_initialized) InitializeSettings();

            var property = (local ? _settingsProvider.InitializePropertyValues() : _globalSettingsProvider.InitializePropertyValues())
                .FirstOrDefault(settingsPropertyValue => settingsPropertyValue.Name == propertyName);
            if (property != null)
            {
                this[propertyName, local] = property.PropertyValue != null ? property.PropertyValue.ToString() : null;
                return this[propertyName, local];
            }
            else
            {
                if (this.Properties[propertyName] != null) this.Properties.Remove(propertyName);
                if (this.PropertyValues[propertyName] != null) this.PropertyValues.Remove(propertyName);
                return null;
            }
        }

        /// <summary>
        /// Throws if called twice, leaving the loaded settings as they are. On any other failure it
        /// clears properties, values and providers before rethrowing, so a later call can start
        /// again from scratch.
        /// </summary>
        public void InitializeSettings()
        {
            // Adds the provider to Providers and gives it the identity strings, which must be in
            // place before LoadSettingsFromProvider reads through it. It then registers the
            // built-in serializers, followed by the queued ones.
            Action<SettingsManagerProvider> initializeProvider = (settingsProvider) =>
            {
                Providers.Add(settingsProvider);
                settingsProvider.productName = ProductName;
                settingsProvider.companyName = CompanyName;
                settingsProvider.executingAssemblyFileName = ExecutingFileName;

                settingsProvider.RegisterSerializer(typeof(Form), new FormSettingsSerializer());
                settingsProvider.RegisterSerializer(typeof(Control), new ControlSettingsSerializer());
                settingsProvider.RegisterSerializer(typeof(CheckBox), new CheckBoxSettingsSerializer());
                settingsProvider.RegisterSerializer(typeof(RadioButton), new RadioButtonSettingsSerializer());
                foreach (var preregisteredSerializer in _preregisteredSerializers)
                {
                    settingsProvider.RegisterSerializer(preregisteredSerializer.Key, preregisteredSerializer.Value);
                }
            };

            if (_initialized) throw new InvalidOperationException("Settings manager is already initialized.");
            try
            {
                if (_type.HasFlag(SettingsManagerType.Application)) initializeProvider(_settingsProvider);
                if (_type.HasFlag(SettingsManagerType.Global)) initializeProvider(_globalSettingsProvider);

                // Runs before _initialized is set, so a failure while loading goes to the catch
                // and leaves the manager uninitialized.
                LoadSettingsFromProvider();
                _initialized = true;
            }
            catch (Exception)
            {
                PropertyValues.Clear();
                Properties.Clear();
                Providers.Clear();
                _initialized = false;
                throw;
            }
        }
        private void SettingsManager_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            ReadPropertyValuesFromProviders(new[]{e.PropertyName});
        }
        /// <summary>
        /// Each name must have a definition in Properties. Names whose value slot is empty are
        /// grouped by their definition's provider, so each provider gets a single GetPropertyValues
        /// call. For example, empty names A (application), B and C (global) produce two calls: one
        /// for A and one for B and C.
        /// </summary>
        private void ReadPropertyValuesFromProviders(IEnumerable<string> propertyNames, bool notify = false)
        {
            var newValues = new Dictionary<SettingsProvider, SettingsPropertyCollection>();
            foreach (var item in propertyNames)
                if (PropertyValues[item] == null)
                {
                    var prop = Properties[item];
                    if (!newValues.ContainsKey(prop.Provider))
                        newValues.Add(prop.Provider, new SettingsPropertyCollection());
                    newValues[prop.Provider].Add(prop);
                }

            foreach (var item in newValues)
            {
                var spvc = item.Key.GetPropertyValues(Context, item.Value);
                foreach (SettingsProperty prop in item.Value)
                {
                    PropertyValues.Add(spvc[prop.Name]);
                    if (notify)
                    {
                        // Used only from Reload, while the handler is detached, so these
                        // notifications cannot re-enter this method.
                        base.OnPropertyChanged(this, new PropertyChangedEventArgs(prop.Name));
                    }
                }
            }
        }
        /// <summary>
        /// Before initialization the serializer is queued; afterwards it goes straight to each
        /// provider that exists, and null providers are skipped.
        /// </summary>
        public void RegisterSerializer(Type typ, ISettingsSerializer serializer)
        {
            if (_initialized)
            {
                _settingsProvider?.RegisterSerializer(typ, serializer);
                _globalSettingsProvider?.RegisterSerializer(typ, serializer);
            }
            else _preregisteredSerializers[typ] = serializer;
        }
        public string CompanyName { get; set; }
        public string ProductName { get; set; }
        public string ExecutingFileName { get; set; }
        /// <summary>
        /// Combines the provider's app path with its file name, taking the application provider
        /// when present and the global one otherwise.
        /// </summary>
        public string SettingFilePath => HasLocal ?
            Path.Combine(_settingsProvider.GetAppPath(), _settingsProvider.GetSettingsFilename()) :
            Path.Combine(_globalSettingsProvider.GetAppPath(), _globalSettingsProvider.GetSettingsFilename());
        /// <summary>
        /// Global values load first, then application values. A name present in both files is
        /// rebuilt by SetPropertyValue for the application side, so the application copy is the one
        /// kept. Each loaded value raises SettingChanging and PropertyChanged like a normal write.
        /// </summary>
        private void LoadSettingsFromProvider()
        {
            if (_type.HasFlag(SettingsManagerType.Global))
            {
                IEnumerable<SettingsPropertyValue> props = _globalSettingsProvider.InitializePropertyValues();
                foreach (var prop in props) SetPropertyValue(prop, false);
            }

            if (_type.HasFlag(SettingsManagerType.Application))
            {
                IEnumerable<SettingsPropertyValue> props = _settingsProvider.InitializePropertyValues();
                foreach (var prop in props) SetPropertyValue(prop, true);
            }
        }

        public void SaveControls(params Control[] controls)
        {
            foreach (Control c in controls)
            {
                SaveControl(c, "");
            }

        }
        /// <summary>
        /// A null prefix is treated as empty. The prefix is joined to the key with no separator, so
        /// "x" gives "xApp.MainForm/Main/ok".
        /// </summary>
        public void SaveControls(string extendedId, params Control[] controls)
        {
            if (extendedId == null)
                extendedId = "";

            foreach (Control c in controls)
            {
                SaveControl(c, extendedId);
            }

        }

        private void SaveControl(Control control, string keyNamePrefix = "")
        {
            var name = keyNamePrefix + GetControlKeyName(control);
            SaveObject(name, control);
        }

        /// <summary>
        /// Writes nothing when no serializer is found for the value's runtime type. Otherwise the
        /// serialized result is stored in ProviderSpecific mode on the HasLocal side, which
        /// replaces any String-mode entry of the same name.
        /// </summary>
        public void SaveObject(string propertyName, object value)
        {
            if (!_initialized) InitializeSettings();
            ISettingsSerializer settingsSerializer = (HasLocal ? _settingsProvider : _globalSettingsProvider).GetSerializer(value.GetType());
            if (settingsSerializer == null) return;

            var properResult = settingsSerializer.Serialize(value);
            SetPropertyValue(propertyName, properResult, HasLocal, SettingsSerializeAs.ProviderSpecific);
        }

        /// <summary>
        /// Routes both directions through the two-argument indexer on the HasLocal side. The setter
        /// stores value.ToString(), so the value must not be null.
        /// </summary>
        public override object this[string propertyName]
        {
            get
            {
                return this[propertyName,HasLocal];
            }
            set
            {
                this[propertyName, HasLocal] = value.ToString();
            }
        }

        string ISettingsManager.this[string PropertyName]
        {
            get
            {
                return this[PropertyName, HasLocal];
            }
            set
            {
                this[PropertyName, HasLocal] = value;
            }
        }

        /// <summary>
        /// The getter returns null in three cases: when there is no value, when the value's
        /// provider type belongs to the other side, or when the stored value is null. Otherwise it
        /// returns the value's text. For example, a property loaded only from the global file reads
        /// as null with local true and as its text with local false.
        /// </summary>
        public string this[string PropertyName, bool local = true]
        {
            get
            {
                if (!_initialized) InitializeSettings();

                var propertyValue = PropertyValues[PropertyName];
                if (propertyValue == null) 
                    return null;
                else if(
                    (local && propertyValue.Property.Provider.GetType() == _globalSettingsProvider?.GetType()) ||
                    (!local && propertyValue.Property.Provider.GetType() == _settingsProvider?.GetType()))
                    return null;
                else if (propertyValue.PropertyValue == null) return null;
                else return propertyValue.PropertyValue.ToString();
            }
            // Writes in String mode, so an existing ProviderSpecific entry with this name is
            // removed and rebuilt as text.
            set
            {
                if (!_initialized) InitializeSettings();

                SetPropertyValue(PropertyName, value, local, SettingsSerializeAs.String);
            }
        }

        /// <summary>
        /// Used while loading. ProviderSpecific values carry their serialized node, while other
        /// modes carry the already typed PropertyValue.
        /// </summary>
        private void SetPropertyValue(SettingsPropertyValue propertyValue, bool local)
        {
            var value = propertyValue.Property.SerializeAs == SettingsSerializeAs.ProviderSpecific ? propertyValue.SerializedValue : propertyValue.PropertyValue;
            SetPropertyValue(propertyValue.Property.Name, value, local, propertyValue.Property.SerializeAs);
        }

        /// <summary>
        /// SettingChanging is raised first. If a subscriber sets Cancel, the method returns before
        /// the try, so nothing changes and no PropertyChanged is raised. After that, an existing
        /// definition is removed together with its value when it belongs to the other side's
        /// provider type or uses a different serialize mode. This lets CreatePropertyValue build a
        /// fresh one with the right provider and mode.
        /// </summary>
        private void SetPropertyValue(string propertyName, object value, bool local, SettingsSerializeAs serializeAs)
        {
            var settingChangingArgs = new SettingChangingEventArgs(propertyName, GetType().FullName, SettingsKey, value, false);
            OnSettingChanging(this, settingChangingArgs);
            if (settingChangingArgs.Cancel) return;

            try
            {
                var existingProperty = Properties[propertyName];
                if (existingProperty != null &&
                        ((local && existingProperty.Provider.GetType() == _globalSettingsProvider?.GetType()) || 
                        (!local && existingProperty.Provider.GetType() == _settingsProvider?.GetType()) ||
                    serializeAs != existingProperty.SerializeAs))
                {
                    Properties.Remove(propertyName);
                    PropertyValues.Remove(propertyName);
                }

                // ProviderSpecific values are kept in SerializedValue and other modes in
                // PropertyValue, so that each mode is read back the way it was stored.
                if (serializeAs == SettingsSerializeAs.ProviderSpecific)
                {
                    if (PropertyValues[propertyName] == null)
                    {
                        var prop = CreatePropertyValue(propertyName, value, local, serializeAs);
                        PropertyValues.Add(prop);
                    }
                    else
                    {
                        PropertyValues[propertyName].SerializedValue = value;
                    }
                }
                else
                {
                    if (PropertyValues[propertyName] == null)
                    {
                        var prop = CreatePropertyValue(propertyName, value, local, serializeAs);
                        PropertyValues.Add(prop);
                    }
                    else
                    {
                        PropertyValues[propertyName].PropertyValue = value;
                    }

                }
            }
            catch (Exception)
            {

                var prop = Properties[propertyName];
                if (prop == null)
                {
                    SettingsProvider provider = local ? _settingsProvider : _globalSettingsProvider;
                    prop = new SettingsProperty(propertyName, typeof(string), provider, false, string.Empty, serializeAs, new SettingsAttributeDictionary(), false, false);
                    Properties.Add(prop);
                }
                SettingsPropertyValue prop1 = new SettingsPropertyValue(prop);
                if (serializeAs == SettingsSerializeAs.ProviderSpecific) prop1.SerializedValue = value;
                else prop1.PropertyValue = value;
                prop1.IsDirty = serializeAs != SettingsSerializeAs.ProviderSpecific;
                PropertyValues.Add(prop1);

            }
            finally
            {
                // Raised whether the update succeeded or went through the catch. The handler then
                // finds the value slot filled and reads nothing from the providers.
                OnPropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Reuses an existing definition; otherwise it creates a string-typed, writable one with an
        /// empty default, attached to the provider picked by local.
        /// </summary>
        private SettingsPropertyValue CreatePropertyValue(string propertyName, object value, bool local, SettingsSerializeAs serializeAs)
        {
            SettingsProperty prop = Properties[propertyName];
            if (prop == null)
            {
                SettingsProvider provider = local ? _settingsProvider : _globalSettingsProvider;
                prop = new SettingsProperty(propertyName, typeof(string), provider, false, string.Empty, serializeAs, new SettingsAttributeDictionary(), false, false);
                Properties.Add(prop);
            }
            SettingsPropertyValue prop1 = new SettingsPropertyValue(prop);
            if (serializeAs == SettingsSerializeAs.ProviderSpecific) prop1.SerializedValue = value;
            else prop1.PropertyValue = value;
            // Mono serializes a dirty value again from PropertyValue, which would drop a
            // ProviderSpecific node; the provider writes every value, dirty or not.
            prop1.IsDirty = serializeAs != SettingsSerializeAs.ProviderSpecific;

            return prop1;
        }

        public void LoadControls(params Control[] controls)
        {
            foreach (Control c in controls)
                LoadControl(c, "");
        }
            

        /// <summary>
        /// A null prefix is treated as empty. The success flag of each LoadControl call is ignored
        /// here.
        /// </summary>
        public void LoadControls(string extendedId, params Control[] controls)
        {
            if (extendedId == null)
                extendedId = "";
            foreach (Control c in controls)
                LoadControl(c, extendedId);
        }

        private bool LoadControl(Control control, string keynamePrefix = "")
        {
            return LoadObject(keynamePrefix + GetControlKeyName(control), control);
        }

        /// <summary>
        /// Returns true only when a serializer exists, a value with this name exists and
        /// Deserialize returns without throwing; any exception in that part yields false. The
        /// stored SerializedValue is passed on as an XmlNode, and anything that is not a node
        /// arrives as null. The value's provider side is not checked. Initialization runs outside
        /// the try, so its failures still propagate.
        /// </summary>
        public bool LoadObject(string propertyName, object valueToChange)
        {
            if (!_initialized) InitializeSettings();

            try
            {
                ISettingsSerializer settingsSerializer = (_type.HasFlag(SettingsManagerType.Application) ? _settingsProvider : _globalSettingsProvider).GetSerializer(valueToChange.GetType());
                if (settingsSerializer != null)
                {
                    var pv = PropertyValues[propertyName];
                    if (pv != null)
                    {
                        settingsSerializer.Deserialize(pv.SerializedValue as XmlNode, valueToChange);
                        return true;
                    }

                }

            }
            catch { }
            return false;
        }
        /// <summary>
        /// Walks up the Parent chain. Each control that has a parent adds "/" plus its Name in
        /// front, and the topmost control adds its full type name and its Name. For example, button
        /// "ok" in panel "p" on a form of type App.MainForm named "Main" yields "/ok", then
        /// "/p/ok", then "App.MainForm/Main/p/ok".
        /// </summary>
        private string GetControlKeyName(Control control)
        {
            var name = "";
            Control parent;
            for (parent = control; parent.Parent != null; parent = parent.Parent)
            {
                name = "/" + parent.Name + name;
            }

            name = parent.GetType().ToString() + "/" + parent.Name + name;

            return name;
        }
        #region static 

        /// <summary>
        /// Lazy with thread safety enabled, so each shared instance is built at most once, with
        /// both flags set. Building one does not initialize it; Initialize or the first read or
        /// write does that.
        /// </summary>
        private static Lazy<SettingsManager> _instanceRoaming = new Lazy<SettingsManager>(() => new SettingsManager(SettingsManagerLocation.Roaming, SettingsManagerType.Application | SettingsManagerType.Global), true);
        private static Lazy<SettingsManager> _instanceLocal = new Lazy<SettingsManager>(() => new SettingsManager(SettingsManagerLocation.Local, SettingsManagerType.Application | SettingsManagerType.Global), true);
        private static Lazy<SettingsManager> _instanceAllUsers = new Lazy<SettingsManager>(() => new SettingsManager(SettingsManagerLocation.AllUsers, SettingsManagerType.Application | SettingsManagerType.Global), true);

        /// <summary>
        /// Returns a new, already initialized instance that is separate from the shared AllUsers
        /// instance.
        /// </summary>
        public static SettingsManager CreateAllUsersSettingsAndInitialize(string company, string product, string executingAssemblyFileName = null)
        {
            return CreateSettingsManagerAndInitialize(SettingsManagerLocation.AllUsers, company, product, executingAssemblyFileName);
        }
        public static SettingsManager CreateLocalSettingsAndInitialize(string company, string product, string executingAssemblyFileName = null)
        {
            return CreateSettingsManagerAndInitialize(SettingsManagerLocation.Local, company, product, executingAssemblyFileName);
        }

        public static SettingsManager CreateRoamingSettingsAndInitialize(string company, string product, string executingAssemblyFileName = null)
        {
            return CreateSettingsManagerAndInitialize(SettingsManagerLocation.Roaming, company, product, executingAssemblyFileName);
        }
        /// <summary>
        /// Identity values are assigned before InitializeSettings because it hands them to the
        /// providers.
        /// </summary>
        private static SettingsManager CreateSettingsManagerAndInitialize(SettingsManagerLocation type, string company, string product, string executingAssemblyFileName)
        {
            var setting = new SettingsManager(type);
            setting.CompanyName = company;
            setting.ProductName = product;
            setting.ExecutingFileName = executingAssemblyFileName;
            setting.InitializeSettings();
            return setting;
        }

        public static SettingsManager Roaming => _instanceRoaming.Value;
        public static SettingsManager Local => _instanceLocal.Value;
        public static SettingsManager AllUsers => _instanceAllUsers.Value;
        /// <summary>
        /// Refreshes the property in all three shared instances for the chosen side, so an instance
        /// whose file lacks the property drops it. It then does the same ordered lookup as
        /// GetStringValue.
        /// </summary>
        public static string ReloadStringValueFromSettings(string property, bool local = true)
        {
            SettingsManager[] managers = { Roaming, Local, AllUsers };
            foreach(var manager in managers)
                manager.ReloadPropertyFromSettingsFile(property, local);
            

            return GetStringValue(property, local);
        }

        /// <summary>
        /// The first instance that holds the property on the requested side decides the result,
        /// searching Roaming, then Local, then AllUsers. A match whose value is null returns null
        /// and ends the search. The result is also null when no instance holds it.
        /// </summary>
        public static string GetStringValue(string property, bool local = true)
        {
            string propertyValue = string.Empty;
            SettingsManager[] managers = { Roaming, Local, AllUsers };
            foreach (var manager in managers)
                if (GetValueFromProvider(manager,property,local,out propertyValue))
                    return propertyValue;

            return null;
        }

        /// <summary>
        /// Stops at the first shared instance, in Roaming, Local, AllUsers order, whose LoadObject
        /// succeeds.
        /// </summary>
        public static bool LoadObjectValue(string propertyName, object value)
        {
            SettingsManager[] managers = { Roaming, Local, AllUsers };
            foreach (var manager in managers)
                if (manager.LoadObject(propertyName, value))
                    return true;

            return false;
        }
        
        public static void LoadControlsValue(params Control[] controls)
        {
            LoadControlsValue(string.Empty, controls);
        }

        /// <summary>
        /// For each control, the search stops at the first instance that loads it; every control is
        /// searched on its own.
        /// </summary>
        public static void LoadControlsValue(string extendedId, params Control[] controls)
        {
            SettingsManager[] managers = { Roaming, Local, AllUsers };

            foreach (var c in controls)
            {
                foreach (var manager in managers)
                {
                    if (manager.LoadControl(c, extendedId))
                    {
                        break;
                    }
                }
            }

        }

        /// <summary>
        /// Reading each static property creates that instance if it does not exist yet, so all
        /// three are saved, even ones never used before.
        /// </summary>
        public static void SaveToFile()
        {
            Roaming.Save();
            Local.Save();
            AllUsers.Save();
        }

        /// <summary>
        /// Read only by Initialize, so they must be set before it is called.
        /// </summary>
        public static string Company { get; set; }
        public static string ExecutingAssemblyFileName { get; set; }
        public static string Product { get; set; }

        /// <summary>
        /// Must run before any static read, write or load touches the shared instances, since those
        /// initialize them on first use and InitializeSettings then throws here. Calling Initialize
        /// twice throws for the same reason.
        /// </summary>
        public static void Initialize()
        {
            Roaming.CompanyName = Company;
            Roaming.ProductName = Product;
            Roaming.ExecutingFileName = ExecutingAssemblyFileName;
            Local.CompanyName = Company;
            Local.ProductName = Product;
            Local.ExecutingFileName = ExecutingAssemblyFileName;
            AllUsers.CompanyName = Company;
            AllUsers.ProductName = Product;
            AllUsers.ExecutingFileName = ExecutingAssemblyFileName;
            Roaming.InitializeSettings();
            Local.InitializeSettings();
            AllUsers.InitializeSettings();

        }

        /// <summary>
        /// Each instance either queues the serializer or registers it at once, depending on whether
        /// it is initialized.
        /// </summary>
        public static void RegisterSerializers(Type typ, ISettingsSerializer serializer)
        {
            Local.RegisterSerializer(typ, serializer);
            Roaming.RegisterSerializer(typ, serializer);
            AllUsers.RegisterSerializer(typ, serializer);
        }
        /// <summary>
        /// Unlike the indexer, this matches the side by provider Name rather than by provider type.
        /// A match with a null value returns true, so GetStringValue stops there and returns null.
        /// </summary>
        private static bool GetValueFromProvider(SettingsManager manager, string property, bool local, out string propertyValue)
        {
            if (!manager._initialized) manager.InitializeSettings();

            var propertyFromLocal = manager.PropertyValues[property];
            if (propertyFromLocal == null)
            {
                propertyValue = null;
                return false;
            }
            SettingsManagerProvider provider = local ? manager._settingsProvider : manager._globalSettingsProvider;
            if (propertyFromLocal.Property.Provider.Name != provider.Name)
            {
                propertyValue = null;
                return false;
            }
            if (propertyFromLocal.PropertyValue == null)
            {
                propertyValue = null;
                return true;
            }
            
            propertyValue = propertyFromLocal.PropertyValue.ToString();
            return true;
        }
        #endregion
    }
}
