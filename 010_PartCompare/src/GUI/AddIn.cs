/*
 * Implements the entry points the host calls through COM. On connection it stores the host
 * application, hooks add-in events, sets up logging, strips temporary paths from the recent-files
 * lists and picks the UI culture. For each environment it declares one command button, and when
 * that command runs it shows the comparison dialog modally over the host window and cleans up
 * afterwards. Disconnection unhooks events and removes temporary files. Static methods write the
 * CLSID registry entries at COM registration, and a static resolver loads localized satellite
 * assemblies from a resdlls folder.
 */
using Microsoft.Win32;
using OleMessageFilter = PartCompareCommunity.OleMessageFilter;
using PartCompare.Application.Documents;
using PartCompare.Community;
using PartCompare.GUI.Properties;
using PartCompare.GUI.Views;
using PartCompare.GUI.ViewModels;
using PartCompare.Utils;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;
using System.Windows.Forms;
using SolidEdge.Framework.Interop;

namespace PartCompare.GUI
{
    using static MessageBox;
    using Application = SolidEdge.Framework.Interop.Application;

    /// <summary>
    /// Solid Edge add-in that opens the model comparison dialog.
    /// </summary>
    [
        ComVisible(true),
        Guid("B813DB43-74E6-41DF-9A11-DA574986C71A"),
        ProgId("PartCompare")
    ]
    public class AddIn : ISolidEdgeAddIn, ISEAddInEvents
    {
        /// <summary>
        /// Maps each advised connection point to the cookie that Advise returned, so
        /// UnhookAllEvents can pass the same cookie back to Unadvise.
        /// </summary>
        private Dictionary<IConnectionPoint, int> _connectionPointDictionary = new Dictionary<IConnectionPoint, int>();
        private ISEAddInEx _addin;

        /// <summary>
        /// Ties the command string, the command bar button and OnCommand together; OnCommand
        /// ignores every other ID.
        /// </summary>
        private const int COMMAND_ID = 101010;
        private const int COLOR_BITMAP_ID = 101;

        /// <summary>
        /// Resolved next to the add-in assembly and passed to SetAddInInfoEx together with
        /// COLOR_BITMAP_ID.
        /// </summary>
        private string NativeResourcesDllPath => Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), "ViewerControl3dLib.dll");

        /// <summary>
        /// Hooks the resolver once per AppDomain before any instance exists, so resource lookups
        /// made during OnConnection can already find the satellite assemblies.
        /// </summary>
        static AddIn()
        {
            AppDomain.CurrentDomain.AssemblyResolve += ResolveAssembly;
        }

        private static Assembly ResolveAssembly(object sender, ResolveEventArgs args)
        {
            var resourceAssemblyName = new AssemblyName(args.Name);
            var currentAssembly = Assembly.GetAssembly(typeof(AddIn));

            if (!resourceAssemblyName.Name.Equals(currentAssembly.GetName().Name + ".resources"))
            {
                return null;
            }

            var currentPath = Path.GetDirectoryName(currentAssembly.Location);
            var filename = Path.ChangeExtension(currentAssembly.Location, ".resources.dll").GetFilename();
            var culture = resourceAssemblyName.CultureInfo.LCID.ToString("x4");
            var path = Path.Combine(currentPath, "resdlls", culture, filename);

            try
            {
                return Assembly.LoadFrom(path);
            }
            catch (FileNotFoundException) { }

            culture = resourceAssemblyName.CultureInfo.Parent.LCID.ToString("x4");
            path = Path.Combine(currentPath, "resdlls", culture, filename);

            try
            {
                return Assembly.LoadFrom(path);
            }
            catch (FileNotFoundException) { }

            return null;
        }

        /// <summary>
        /// Asks the host for its default user language ID, starting from 1033. If that call throws
        /// COMException, it reads InstalledLanguage under HKLM &lt;RegistryPath&gt;\CurrentVersion,
        /// again defaulting to 1033.
        /// </summary>
        private int GetSolidEdgeLocale()
        {
            object value = 1033;

            try
            {
                SolidEdgeApplication.Instance.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalDefaultUserLangID, ref value);
                return (int)value;
            }
            catch (COMException)
            {
                string path = SolidEdgeApplication.Instance.RegistryPath;
                path += @"\CurrentVersion";

                using (var key = Registry.LocalMachine.OpenSubKey(path))
                   return (int)key.GetValue("InstalledLanguage", (int)1033);
            }
        }
        #region ISolidEdgeAddIn Members

        public void OnConnection(object Application, SeConnectMode ConnectMode, SolidEdge.Framework.Interop.AddIn AddInInstance)
        {
            // The extended interface is needed later for SetAddInInfoEx and AddCommandBarButton.
            _addin = (object)AddInInstance as ISEAddInEx;
            // Must run before anything reads SolidEdgeApplication.Instance, because that property
            // keeps the first value it sees.
            SolidEdgeApplication.SetApplication(Application as Application);

            // Don't show SE command bar button until we add a command.
            _addin.Visible = false;

            // Advises this object as the ISEAddInEvents sink, so the host can call members such as
            // OnDisconnection.
            HookEvents(_addin, typeof(ISEAddInEvents).GUID);

            InitializeLogging();
            Logger.Debug("Add-in was started.");
            Logger.Debug($"SolidEdge Compare Models version: {Assembly.GetExecutingAssembly().GetName().Version.ToString()}.");

            // Removes recent-file entries that point into the temporary folder before any
            // comparison runs.
            ClearRecentFilesList(SolidEdgeApplication.Instance);

            var se_locale = GetSolidEdgeLocale();
            var culture = new CultureInfo(se_locale);

            // Both the app-wide culture and the thread's UI culture follow the host language, so
            // Resources lookups pick the matching satellite assembly.
            AppConstants.CurrentCulture = culture;
            Thread.CurrentThread.CurrentUICulture = culture;

            AppConstants.SetLocalizationSource(x => Resources.ResourceManager.GetString(x));
        }

        public void OnConnectToEnvironment(string EnvCatID, object pEnvironmentDispatch, bool bFirstTime)
        {
            var paCommandBarNames = Array.CreateInstance(typeof(string), 1);
            var paCommandBarIds = Array.CreateInstance(typeof(int), 1);

            // Specify all the command buttons we implement with caption,tooltip,statusbar,commandname.
            var command = string.Format("{0}\n{1}\n{2}\n{3}", COMMAND_ID, Resources.AddinButtonLabel, Resources.AddinButtonDescription, Resources.AddinButtonText);

            paCommandBarNames.SetValue(command, 0);
            paCommandBarIds.SetValue(COMMAND_ID, 0);

            // Row of the bitmap to use for the button icons
            _addin.SetAddInInfoEx(NativeResourcesDllPath, EnvCatID, Resources.AddinCategoryName, COLOR_BITMAP_ID, COLOR_BITMAP_ID, -1, -1, paCommandBarNames.Length,
                ref paCommandBarNames, ref paCommandBarIds);

            // The button is created only when the host reports a first-time connection to this
            // environment.
            if (bFirstTime == true)
            {
                var commandbar = _addin.AddCommandBarButton(EnvCatID, Resources.AddinCommandBarName, COMMAND_ID);

                //  Style for the command bar button.
                commandbar.Style = SeButtonStyle.seButtonIconAndCaptionBelow;
            }
        }

        public void OnCommand(int CommandID)
        {
            if (CommandID != COMMAND_ID)
            {
                return;
            }

            try
            {
                // For the span of the dialog, the message filter is registered and host alerts are
                // off; the finally block undoes both.
                OleMessageFilter.Register();
                SolidEdgeApplication.Instance.DisplayAlerts = false;

                using (var form = new ComparePartsForm())
                {
                    // Wrapping the host's main window handle makes it the owner of the modal form.
                    var wrapper = new WindowWrapper(new IntPtr(SolidEdgeApplication.Instance.hWnd));
                    form.ShowDialog(wrapper);
                    // Reached only when ShowDialog returns; if it throws, control goes straight to
                    // the catch block.
                    DocumentManager.CloseTempDocuments();
                }
            }
            catch (Exception ex)
            {
                // Any failure is logged and shown in an error box instead of propagating into the
                // host.
                Logger.Error(ex);
                Show(
                    string.Format(AppConstants.CriticalError, ex.Message),
                    AppConstants.DefaultTitle,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
            finally
            {
                // Empties the static formula map shared with DocumentViewModel, whether or not the
                // dialog failed, so the next run starts clean.
                DocumentViewModel.mapOfdocNameFormulas.Clear();
                SolidEdgeApplication.Instance.DisplayAlerts = true;
                OleMessageFilter.Unregister();
            }
        }

        public void OnCommandHelp(int hFrameWnd, int HelpCommandID, int CommandID)
        {
            // RegisterWindowMessage returns the same ID for the same name across processes. The
            // message is posted to the host's main window with zero parameters, and PostMessage
            // returns without waiting.
            var E_JCONTEXTHELPBYHELPID = MessagesHelper.RegisterWindowMessage("JContextHelpByHelpID");

            MessagesHelper.PostMessage(
                new HandleRef(SolidEdgeApplication.Instance, new IntPtr(SolidEdgeApplication.Instance.hWnd)),
                E_JCONTEXTHELPBYHELPID,
                IntPtr.Zero,
                IntPtr.Zero);
        }

        public void OnCommandUpdateUI(int CommandID, ref int CommandFlags, out string MenuItemText, ref int BitmapID)
        {
            // CommandFlags and BitmapID are left as passed in; only the required out parameter is
            // set.
            MenuItemText = string.Empty;
        }

        #endregion ISolidEdgeAddIn Members

        #region ISEAddInEvents Members

        public void OnDisconnection(SeDisconnectMode DisconnectMode)
        {
            // Unadvises the events before DocumentManager removes its temporary files.
            UnhookAllEvents();
            DocumentManager.CleanTmpFiles();
        }

        #endregion ISEAddInEvents Members

        #region Private Methods

        /// <summary>
        /// Finds the connection point for eventGuid on the source; if there is none, nothing is
        /// advised or recorded. Adding the same connection point twice would throw from
        /// Dictionary.Add.
        /// </summary>
        private void HookEvents(object eventSource, Guid eventGuid)
        {
            IConnectionPointContainer connectionPointContainer = (IConnectionPointContainer)eventSource;
            IConnectionPoint connectionPoint = null;
            Int32 cookie = 0;
            Guid _eventGuid = eventGuid;
            connectionPointContainer.FindConnectionPoint(ref _eventGuid, out connectionPoint);

            if (connectionPoint != null)
            {
                connectionPoint.Advise(this, out cookie);
                _connectionPointDictionary.Add(connectionPoint, cookie);
            }
        }

        /// <summary>
        /// Unadvises every recorded cookie, then empties the map so that a second call does
        /// nothing.
        /// </summary>
        private void UnhookAllEvents()
        {
            foreach (var cookie in _connectionPointDictionary)
            {
                cookie.Key.Unadvise(cookie.Value);
            }

            _connectionPointDictionary.Clear();
        }

        /// <summary>
        /// The default level is Debug. A log_setup.txt in the AppDomain base directory can override
        /// it with an ErrorLevels member name; a missing file or unparsable text keeps Debug.
        /// </summary>
        private void InitializeLogging()
        {
            Logger.SetMinimumErrorLevel(ErrorLevels.Debug);

            var path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log_setup.txt");

            if (!File.Exists(path))
            {
                return;
            }

            var text = File.ReadAllText(path);

            if (!Enum.TryParse(text, out ErrorLevels level))
            {
                return;
            }

            Logger.SetMinimumErrorLevel(level);
        }

        /// <summary>
        /// Opens the host's key under HKCU read-only and processes whichever of the two MRU subkeys
        /// exist. Any error, including a missing host key, is only logged.
        /// </summary>
        private static void ClearRecentFilesList(Application application)
        {
            try
            {
                using (var seKey = Registry.CurrentUser.OpenSubKey(application.RegistryPath))
                {
                    var subKeyNames = seKey.GetSubKeyNames();

                    if (subKeyNames.Contains(AppConstants.MRU1RegistryKey))
                    {
                        ClearRecentFilesList(application, seKey, AppConstants.MRU1RegistryKey);
                    }

                    if (subKeyNames.Contains(AppConstants.MRU2RegistryKey))
                    {
                        ClearRecentFilesList(application, seKey, AppConstants.MRU2RegistryKey);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }
        }

        /// <summary>
        /// Opens the MRU key writable and deletes each string value whose text contains the
        /// temporary folder name, leaving other value kinds alone. For example,
        /// "C:\x\&lt;TmpFolderName&gt;\a.par" is removed and "C:\work\a.par" stays.
        /// </summary>
        private static void ClearRecentFilesList(Application application, RegistryKey seKey, string mruKeyName)
        {
            var temporaryPath = AppConstants.TmpFolderName;

            using (var mruKey = seKey.OpenSubKey(mruKeyName, true))
            {
                foreach (var valueName in mruKey.GetValueNames())
                {
                    var valueKind = mruKey.GetValueKind(valueName);
                    if (valueKind == RegistryValueKind.String)
                    {
                        var value = mruKey.GetValue(valueName) as string;
                        if (value.Contains(temporaryPath))
                        {
                            mruKey.DeleteValue(valueName);
                        }
                    }
                }

                // Writes the deletions to the registry before the key is closed.
                mruKey.Flush();
            }
        }

        #endregion Private Methods

        #region Registration Methods

        /// <summary>
        /// Runs at COM registration of the assembly and registers for the application environment
        /// and all document environments. An error is logged and shown rather than rethrown.
        /// </summary>
        [ComRegisterFunction]
        public static void OnRegister(Type t)
        {
            var title = "Compare Models";
            var summary = "Compare Models Add-in";
            var enabled = true;
            var environments = new [] { EnvironmentCategories.Application, EnvironmentCategories.AllDocumentEnvrionments };

            try
            {
                Register(t, title, summary, enabled, environments);
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
                MessageBox.Show(ex.Message);
            }
        }

        [ComUnregisterFunction]
        public static void OnUnregister(Type t)
        {
            Unregister(t);
        }

        protected static void Register(Type type, string title, string summary, Guid[] environments)
        {
            Register(type, title, summary, true, environments);
        }

        protected static void Register(Type type, string title, string summary, bool enabled, Guid[] environments)
        {
            var assembly = type.Assembly;
            // The single category GUID written as a subkey of Implemented Categories.
            var categoryGuids = new[] { new Guid("26B1D2D1-2B03-11d2-B589-080036E8B802") };

            RegisterImplementedCategories(type, categoryGuids);
            RegisterOptions(type, enabled);
            RegisterEnvironments(type, environments);

            // Title and summary are stored only under the current culture's LCID.
            var culture = CultureInfo.CurrentCulture;

            RegisterTitle(type, culture, title);
            RegisterSummary(type, culture, summary);
        }

        protected static void Unregister(Type t)
        {
            // Deletes the whole CLSID\{guid} tree; false means no exception if the key is already
            // gone.
            var keyname = string.Format(@"CLSID\{0}", t.GUID.ToRegistryString());

            Registry.ClassesRoot.DeleteSubKeyTree(keyname, false);
        }

        /// <summary>
        /// CreateSubKey opens the key if it already exists, so each Register* helper can call this
        /// on its own and add to the same key.
        /// </summary>
        private static RegistryKey CreateBaseKey(Guid guid)
        {
            var keyname = string.Format(@"CLSID\{0}", guid.ToRegistryString());

            return Registry.ClassesRoot.CreateSubKey(keyname);
        }

        private static void RegisterEnvironments(Type t, Guid[] environments)
        {
            using (var root = CreateBaseKey(t.GUID))
            {
                foreach (var guid in environments)
                {
                    var keyname = string.Format(@"Environment Categories\{0}", guid.ToRegistryString());

                    // Creating the subkey is all the registration needs; the using only closes its
                    // handle.
                    using (var key = root.CreateSubKey(keyname))
                    {
                    }
                }
            }
        }

        private static void RegisterImplementedCategories(Type t, Guid[] categoryGuids)
        {
            using (var root = CreateBaseKey(t.GUID))
            {
                foreach (var guid in categoryGuids)
                {
                    var keyname = string.Format(@"Implemented Categories\{0}", guid.ToRegistryString());

                    using (var key = root.CreateSubKey(keyname))
                    {
                    }
                }
            }
        }

        private static void RegisterOptions(Type t, bool autoConnect)
        {
            using (var root = CreateBaseKey(t.GUID))
            {
                // Stored as a DWORD, 1 or 0.
                root.SetValue("AutoConnect", autoConnect ? 1 : 0);
            }
        }

        private static void RegisterTitle(Type t, CultureInfo culture, string title)
        {
            // The LCID in upper-case hex with leading zeros trimmed: 1033 gives "0409" and then
            // "409", which becomes the value name for the title.
            var cultureKey = culture.LCID.ToString("X4");
            cultureKey = cultureKey.TrimStart('0');

            using (var root = CreateBaseKey(t.GUID))
            {
                root.SetValue(cultureKey, title);
            }
        }

        private static void RegisterSummary(Type t, CultureInfo culture, string summary)
        {
            // Uses the same value-name rule as RegisterTitle, but writes under the Summary subkey.
            var cultureKey = culture.LCID.ToString("X4");
            cultureKey = cultureKey.TrimStart('0');

            using (var root = CreateBaseKey(t.GUID))
            using (var key = root.CreateSubKey("Summary"))
            {
                key.SetValue(cultureKey, summary);
            }
        }

        #endregion Registration Methods
    }

    /// <summary>
    /// Lets a raw window handle serve as the owner argument of Form.ShowDialog.
    /// </summary>
    internal class WindowWrapper : IWin32Window
    {
        public IntPtr Handle { get; private set; }

        public WindowWrapper(IntPtr hwnd)
        {
            Handle = hwnd;
        }
    }
}
