/*
 * Shows localized, categorized messages through a swappable UI provider and can also trace them.
 * Each Info, Warning and Error overload looks up its text through Singleton<LRS>.Instance, may
 * pass it through StringUtils.SafeFormat, and hands it to ShowText. ShowText calls Log and then
 * Provider.ShowMessage, and returns the provider's DialogResult. ApplicationName, Provider and
 * LogEnabled are static and shared by every call, so Init or the setters should run before the
 * first message. If they don't, a SystemMsgBoxUIProvider is created on first use and the caption
 * is empty.
 */
namespace AlleVia.Common.Messaging
{
    #region Using Directives
    using System;
    using System.Linq;
    using System.Windows.Forms;
    using TraceEventType = System.Diagnostics.TraceEventType;
    #endregion

    public static class MSG
    {
        public enum StandardProviders { WINDOWS, CONSOLE }
        /// <summary>
        /// Backing field that stays null until assigned; the property below turns that null into an
        /// empty string.
        /// </summary>
        private static string applicationName;
        /// <summary>
        /// Backing field for Provider; it stays null until it is assigned or first read.
        /// </summary>
        private static IMsgBoxUIProvider provider;

        /// <summary>
        /// Log checks this on every call, so logging can be switched on or off at any time; it
        /// starts off, so nothing is traced until a caller sets it.
        /// </summary>
        public static bool LogEnabled = false;

        /// <summary>
        /// SystemMsgBoxUIProvider uses this as the dialog caption; assigning null is allowed and
        /// reads back as an empty string.
        /// </summary>
        public static string ApplicationName
        {
            get { return applicationName ?? string.Empty; }
            set { applicationName = value; }
        }

        public static IMsgBoxUIProvider Provider
        {
            // Creates a SystemMsgBoxUIProvider on the first read when none is set; assigning null
            // later makes the next read create a fresh one.
            get { return provider ?? (provider = new SystemMsgBoxUIProvider()); }
            set { provider = value; }
        }
        /// <summary>
        /// Sets caption and provider together; a null provider falls back to the lazily created
        /// SystemMsgBoxUIProvider.
        /// </summary>
        public static void Init(string appCaption, IMsgBoxUIProvider provider)
        {
            ApplicationName = appCaption;
            Provider = provider;
        }
        public static void Init(string appCaption, StandardProviders providertype)
        {
            ApplicationName = appCaption;
            // A providertype outside the two listed values matches no case, so the caption changes
            // but the previous Provider is kept.
            switch (providertype)
            {
                case StandardProviders.WINDOWS: Provider = new SystemMsgBoxUIProvider(); break;
                case StandardProviders.CONSOLE: Provider = new ConsoleMsgBoxUIProvider(); break;
            }
        }

        /// <summary>
        /// Button sets a caller can request; SystemMsgBoxUIProvider maps them to MessageBoxButtons
        /// and maps any unmatched value to OK.
        /// </summary>
        public enum Buttons
        {
            OK,
            OK_CANCEL,
            YES_NO,
            YES_NO_CANCEL,
            ABORT_RETRY_IGNORE
        }

        /// <summary>
        /// Message category: it picks the icon in SystemMsgBoxUIProvider and the trace level in
        /// Log, and ConsoleMsgBoxUIProvider writes it before the text.
        /// </summary>
        public enum Type
        {
            INFO, WARNING, ERROR
        }

        // INFO methods
        public static DialogResult Info(string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, Singleton<LRS>.Instance[key, defaultText ?? key], parent); }
        /// <summary>
        /// These overloads differ only in how the text is found and formatted. A lone key, or a
        /// namespace plus key, goes to the Singleton&lt;LRS&gt; indexer, with defaultText (or the
        /// key itself when defaultText is null) as the last argument. A third positional string
        /// binds to arg0, not defaultText, so pass defaultText by name, e.g. Info("ns", "k",
        /// defaultText: "Saved").
        /// </summary>
        public static DialogResult Info(string lrsNamespace, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], parent); }
        /// <summary>
        /// The single argument is wrapped in a one-element object array so SafeFormat gets the same
        /// shape as in the string[] overload. For example, looked-up text "File {0}" with arg0
        /// "a.txt" reaches SafeFormat as ("File {0}", {"a.txt"}).
        /// </summary>
        public static DialogResult Info(string lrsNamespace, string key, string arg0, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], new object[] { arg0 }), parent); }
        /// <summary>
        /// The cast relies on array covariance, so the caller's own string array is passed to
        /// SafeFormat without a copy.
        /// </summary>
        public static DialogResult Info(string lrsNamespace, string key, string[] args, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], (object[])args), parent); }

        /// <summary>
        /// Same lookups as above, but the chosen buttons reach the provider instead of a fixed OK,
        /// so the returned DialogResult can reflect the user's choice.
        /// </summary>
        public static DialogResult Info(Buttons buttons, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, buttons, Singleton<LRS>.Instance[key, defaultText ?? key], parent); }
        public static DialogResult Info(Buttons buttons, string lrsNamespace, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, buttons, Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], parent); }
        public static DialogResult Info(Buttons buttons, string lrsNamespace, string key, string arg0, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, buttons, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], new object[] { arg0 }), parent); }
        public static DialogResult Info(Buttons buttons, string lrsNamespace, string key, string[] args, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.INFO, buttons, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], (object[])args), parent); }

        // WARNING methods
        public static DialogResult Warning(string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, Singleton<LRS>.Instance[key, defaultText ?? key], parent); }
        /// <summary>
        /// Mirrors the Info overloads one for one; only the Type passed to ShowText differs.
        /// </summary>
        public static DialogResult Warning(string lrsNamespace, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], parent); }
        public static DialogResult Warning(string lrsNamespace, string key, string arg0, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], new object[] { arg0 }), parent); }
        public static DialogResult Warning(string lrsNamespace, string key, string[] args, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], (object[])args), parent); }

        public static DialogResult Warning(Buttons buttons, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, buttons, Singleton<LRS>.Instance[key, defaultText ?? key], parent); }
        public static DialogResult Warning(Buttons buttons, string lrsNamespace, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, buttons, Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], parent); }
        public static DialogResult Warning(Buttons buttons, string lrsNamespace, string key, string arg0, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, buttons, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], new object[] { arg0 }), parent); }
        public static DialogResult Warning(Buttons buttons, string lrsNamespace, string key, string[] args, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.WARNING, buttons, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], (object[])args), parent); }

        // ERROR methods
        public static DialogResult Error(string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, Singleton<LRS>.Instance[key, defaultText ?? key], parent); }
        /// <summary>
        /// Mirrors the Info overloads one for one, passing Type.ERROR instead.
        /// </summary>
        public static DialogResult Error(string lrsNamespace, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], parent); }
        public static DialogResult Error(string lrsNamespace, string key, string arg0, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], new object[] { arg0 }), parent); }
        public static DialogResult Error(string lrsNamespace, string key, string[] args, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], (object[])args), parent); }

        public static DialogResult Error(Buttons buttons, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, buttons, Singleton<LRS>.Instance[key, defaultText ?? key], parent); }
        public static DialogResult Error(Buttons buttons, string lrsNamespace, string key, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, buttons, Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], parent); }
        public static DialogResult Error(Buttons buttons, string lrsNamespace, string key, string arg0, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, buttons, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], new object[] { arg0 }), parent); }
        public static DialogResult Error(Buttons buttons, string lrsNamespace, string key, string[] args, IWin32Window parent = null, string defaultText = null) { return ShowText(Type.ERROR, buttons, StringUtils.SafeFormat(Singleton<LRS>.Instance[lrsNamespace, key, defaultText ?? key], (object[])args), parent); }

        // Generic methods
        public static DialogResult ShowText(Type type, string text, IWin32Window parent = null)
        {
            // Logging runs before the provider is called, so the message is traced even if showing
            // it blocks or throws.
            Log(type, text);
            // Without explicit buttons only OK is requested, but the result still comes from the
            // provider; ConsoleMsgBoxUIProvider, for one, returns Cancel.
            return Provider.ShowMessage(text, Buttons.OK, type, parent);
        }
        public static DialogResult ShowText(Type type, string[] texts, IWin32Window parent = null)
        {
            // Lines are joined with a bare newline character, so {"Saved", "Restart needed"}
            // becomes two lines. A null array makes string.Join throw before anything is logged or
            // shown.
            string message = string.Join("\n", texts);
            Log(type, message);
            return Provider.ShowMessage(message, Buttons.OK, type, parent);
        }

        public static DialogResult ShowText(Type type, Buttons buttons, string text, IWin32Window parent = null)
        {
            Log(type, text);
            return Provider.ShowMessage(text, buttons, type, parent);
        }
        public static DialogResult ShowText(Type type, Buttons buttons, string[] texts, IWin32Window parent = null)
        {
            string message = string.Join("\n", texts);
            Log(type, message);
            return Provider.ShowMessage(message, buttons, type, parent);
        }

        static void Log(Type t, string text)
        {
            if (!LogEnabled) return;

            // Maps INFO to Verbose, WARNING to Warning and ERROR to Error, and prefixes the text
            // with an asterisk. For example, an ERROR "Disk full" is traced as "*Disk full"; any
            // other Type value traces nothing.
            switch (t)
            {
                case Type.INFO: Singleton<Trace>.Instance.TraceEvent(TraceEventType.Verbose, "*" + text); break;
                case Type.WARNING: Singleton<Trace>.Instance.TraceEvent(TraceEventType.Warning, "*" + text); break;
                case Type.ERROR: Singleton<Trace>.Instance.TraceEvent(TraceEventType.Error, "*" + text); break;
            }
        }
        private static string GetMultiLine(string[] keys)
        {
            // An empty array yields an empty string, and a null array throws here on Length. Each
            // key serves as its own fallback text, and the lookups are joined with newlines: keys
            // {"A", "B"} give the lookup of A, a newline, then the lookup of B.
            if (keys.Length == 0) return "";
            string r = Singleton<LRS>.Instance[keys[0], keys[0]];
            for (int i = 1; i < keys.Length; i++) r += "\n" + Singleton<LRS>.Instance[keys[i], keys[i]];
            return r;
        }

        private static string GetMultiLine(string lrsNamespace, string[] keys)
        {
            // Works like the overload above, with every lookup scoped to lrsNamespace.
            if (keys.Length == 0) return "";
            string r = Singleton<LRS>.Instance[lrsNamespace, keys[0], keys[0]];
            for (int i = 1; i < keys.Length; i++) r += "\n" + Singleton<LRS>.Instance[lrsNamespace, keys[i], keys[i]];
            return r;
        }

    }
}
