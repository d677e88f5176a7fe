/*
 * Serves localized strings from one shared instance: providers registered with AddProvider each
 * claim namespaces, and a namespace is read from its provider on first use per language and cached
 * in a per-language array. The indexers, GetEnum and ShortCut append "-STRINGS" to the namespace,
 * load it, take the item's value or the caller's default, then expand "$N$" and the replacement
 * table. Load walks a form's components and control tree, raising ControlLoading and ControlLoaded
 * so handlers can change what is localized, and writes translated text, tooltips, help paths and
 * reflected properties back into the controls. A lrsmagic.ini file beside the assembly switches on
 * a test mode that fixes the language, and in debug builds a save mode records missing strings so
 * Save can hand them to the debug provider.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Resources;
using System.IO;
using System.Windows.Forms;
using TraceEventType = System.Diagnostics.TraceEventType;
using AlleVia.Common;
using AlleVia.Common.LangResImpl;
using AlleVia.Common.Actions;
using Action = AlleVia.Common.Actions.Action;

namespace AlleVia.Common
{
	/// <summary>
	/// Only one instance exists, through Singleton&lt;LRS&gt; and the private constructor; static
	/// members hold the language tables and test-mode state, instance members the provider registry
	/// and the string cache.
	/// </summary>
	public class LRS : Singleton<LRS>, ILRS
	{
		/// <summary>
		/// Set only by the constructor when lrsmagic.ini parses; while it is set, Language ignores
		/// assignments and LoadNamespace caches every language.
		/// </summary>
		internal static bool _TestMode = false;
		#region Localize Part		
		/// <summary>
		/// True only while Load runs, and reset in its finally block, so test-mode result rewriting
		/// applies only to strings fetched for a form.
		/// </summary>
		internal static bool _TestModeInForm = false;
		internal static TestModeInfo _TestModeInfo = null;
		#endregion //Localize Part

		#region inner class	
		/// <summary>
		/// Lrsable has a setter so ControlLoading handlers can override the option LangRes chose;
		/// LoadControl acts on the value after the event returns.
		/// </summary>
		public class LoadControlEventArgs : ControlEventArgs
		{
			private LRSOption _lrsable;
			public LoadControlEventArgs(Control control, LRSOption lrsable): base(control)
			{
				_lrsable = lrsable;
			}

			public LRSOption Lrsable
			{
				set { _lrsable = value; }
				get { return _lrsable; } 
			}
		
		}	
		/// <summary>
		/// Carries the cache entry used for a control after its text and properties were localized.
		/// </summary>
		public class ControlLoadedEventArgs : ControlEventArgs
		{
			private LRSItem _item;
			public ControlLoadedEventArgs(Control control, LRSItem item)
				: base(control)
			{
				_item = item;
			}
			public LRSItem Item
			{
				get { return _item; }
			}
		}
		/// <summary>
		/// Raised by LoadNamespaceInternal on every call, including cache hits.
		/// </summary>
		public class NamespaceLoadedEventArgs : System.EventArgs
		{
			private LRSNamespaceItem _namespace;
			public NamespaceLoadedEventArgs(LRSNamespaceItem @namespace)
			{
				_namespace = @namespace;
			}
			public LRSNamespaceItem Namespace
			{
				get { return _namespace; }
			}
		}
		#endregion
		#region Events

		/// <summary>
		/// Raised from the constructor before any state exists, with a null sender because the
		/// event is static.
		/// </summary>
		[Obsolete("Use 'InstanceCreating' event instead.")]
		public static event EventHandler<EventArgs> Initializing;
		protected static void OnInitializing(EventArgs e)
		{
			if (Initializing != null) Initializing(null, e);
		}
		public event EventHandler<ControlEventArgs> RootControlLoading;
		protected virtual void OnRootControlLoading(ControlEventArgs e)
		{
			if (RootControlLoading != null) RootControlLoading(this, e);
		}
		public event EventHandler<LoadControlEventArgs> ControlLoading;
		protected virtual void OnControlLoading(LoadControlEventArgs e)
		{
			if (ControlLoading != null) ControlLoading(this, e);
		}
		public event EventHandler<ControlLoadedEventArgs> ControlLoaded;
		protected virtual void OnControlLoaded(ControlLoadedEventArgs e)
		{
			if (ControlLoaded != null) ControlLoaded(this, e);
		}
		public event EventHandler<NamespaceLoadedEventArgs> NamespaceLoaded;
		protected virtual void OnNamespaceLoaded(NamespaceLoadedEventArgs e)
		{
			if( NamespaceLoaded != null ) NamespaceLoaded(this, e);
		}
		#endregion

		#region Constants
		private const string GLOBAL = "GLOBAL";
		private const string STRINGS = "STRINGS";
		private const string TOOLTIP = "ToolTip";
		/// <summary>
		/// NOTFOUND prefixes enum defaults, e.g. "#Red"; SAVEMODE_PREFIX marks values that were
		/// saved from defaults.
		/// </summary>
		internal const string NOTFOUND = "#";
		internal const string SAVEMODE_PREFIX = "@";
		internal const char   DELIM = '.';
		internal const char   PROPERTY_DELIM = '#';
		internal const string RELEASE_FILE = "resources.lrs";
		#endregion

		#region readonly dictionary
		/// <summary>
		/// Indexed by the Language value: index 0 is the empty symbol, and the static constructor
		/// drops enum values at or beyond this length from Languages.
		/// </summary>
		internal static readonly 
			string[] LangSymbols = new string[]
				{"", "DE", "EN", "FR", "IT", "ES", "RU", "JP", "KO", "CT", "CS","HU", "PL","CZ","PT"};
		/// <summary>
		/// Parallel to LangSymbols, one flag per index.
		/// </summary>
		internal static readonly 
			bool[] IsLatin = new bool[]
				{true, true, true, true, true, true, false, false, false, false, false,true,true,true,true};

		/// <summary>
		/// Windows locale IDs per language; LangToLCID returns the first entry of each array, while
		/// LangFromLCID searches all of them.
		/// </summary>
		internal static readonly 
			Dictionary<Language, int[]> LCIDs = new Dictionary<Language, int[]>
			{
 				{Language.German, new int[]{1031, 3079, 5127, 4103, 2055}},
 				{Language.English, new int[]{1033, 3081, 10249, 4105, 9225, 6153, 8201, 5129, 13321, 7177, 11273, 2057, 12297}},
 				{Language.French, new int[]{1036, 2060, 3084, 5132, 6156, 4108}},
 				{Language.Italian, new int[]{1040, 2064}},
 				{Language.Spanish, new int[]{1034, 11274, 16394, 13322, 9226, 5130, 7178, 12298, 17418, 4106, 18442, 2058, 19466, 6154, 15370, 10250, 20490, 14346, 8202, 3082}},
 				{Language.Russian, new int[]{1049}},
 				{Language.Japanese, new int[]{1041}},
 				{Language.Korean, new int[]{1042}},
 				{Language.Chinese_traditional, new int[]{1028, 3076, 5124, 4100}},
 				{Language.Chinese_simplified, new int[]{2052}},
				{Language.Hungarian, new int[]{1038}},
				{Language.Polish, new int[]{1045}},
				{Language.Czech, new int[]{1029}},
				{Language.Portuguese,new int[]{2070,1046}}
			};
		#endregion

		/// <summary>
		/// Builds Languages in enum order, dropping the first value and any value with no symbol,
		/// so only values below 15 other than the first remain.
		/// </summary>
		static LRS()
		{
			List<Language> langList = new List<Language>(Enum<Language>.GetValues());
			langList.RemoveAt(0);
			langList.RemoveAll(l => (int)l >= LangSymbols.Length);
			_languages = langList.AsReadOnly();
		}

		private List<ILRSProvider> _providers;
		/// <summary>
		/// One cache per Language value, created lazily; each maps a namespace name to its loaded
		/// items.
		/// </summary>
		private Dictionary<string, LRSNamespaceItem>[] _items;
		/// <summary>
		/// Maps a namespace name to the provider that supplies it; the last provider registered for
		/// a name wins.
		/// </summary>
		private Dictionary<string, ILRSProvider> _namespaces;
		/// <summary>
		/// Recipe per namespace, set by AddProvider or defaulted on first load;
		/// LRSReflect.LoadProperties reads it.
		/// </summary>
		private Dictionary<string, Recipe> _recipes;
		private Recipe _defaultRecipe;

		private bool _SAVE_MODE = false;
		/// <summary>
		/// Set by the indexers and LoadAction in debug builds, so that GetStrUncodedCore saves
		/// instead of reading while save mode is on.
		/// </summary>
		private bool _SaveNextItem = false;
		public static bool CaseSensitive = true;
		public static int SolutionDirLevel = 1;
		private Language _language = Language.English;

		private LRS()
		{
			OnInitializing(new EventArgs());

			_items = new Dictionary<string, LRSNamespaceItem>[LangSymbols.Length];
			_providers = new List<ILRSProvider>();
			_namespaces = new Dictionary<string, ILRSProvider>();
			_recipes = new Dictionary<string, Recipe>();
			_defaultRecipe = Recipe.DefaultRecipe;

			// The ini sits beside this assembly; its first non-comment line is an eTestMode name
			// and the second is the Language as a number, e.g. "2" gives the value 2.
			string mFileName =Path.Combine(Path.GetDirectoryName(Assembly.GetAssembly(typeof(LRS)).Location), "lrsmagic.ini");
			if(File.Exists(mFileName))
			{
				_TestMode = true;
				_TestModeInfo = new TestModeInfo();

				string[] lines = File.ReadAllLines(mFileName);
				List<string> rightLines = new List<string>();
				string trimmedLine;
				foreach(string line in lines)
				{
					trimmedLine = line.Trim();

					// Lines starting with # after trimming are comments; blank lines are kept and
					// count as entries.
					if(trimmedLine.StartsWith("#"))
					{
						continue;
					}

					rightLines.Add(trimmedLine);
				}

				// A missing line, an unknown mode name or a non-numeric language lands in the
				// catch, which shows the message and leaves test mode off.
				try
				{
					_TestModeInfo.Mode = (eTestMode)Enum.Parse(typeof(eTestMode), rightLines[0]);
					_TestModeInfo.Language = (Language)Int32.Parse(rightLines[1]);
					_language = _TestModeInfo.Language;
				}
				catch(Exception e)
				{
					MessageBox.Show(e.Message);
					_TestMode = false;
				}
			}

			// Provider order matters: Save expects a DebugProvider at index 0, and only this
			// branch puts it there.
			if (CommonFlags.DEBUG) AddProvider(new AlleVia.Common.LangResImpl.DebugProvider());
			else
			{
				string resourceFile = Path.Combine(GetAssemblyDir(), RELEASE_FILE);
				AddProvider(new ZipProvider(resourceFile));
			}

			// The embedded base strings are registered last, so this provider wins the
			// AlleVia.Common.Base-STRINGS namespace that ShortCut reads, even if an earlier
			// provider also lists it.
			AlleVia.Common.LangResImpl.ResourceProvider res = new ResourceProvider(
				new string[] { "AlleVia.Common.Base-STRINGS" }, 
				new string[] { AlleVia.Common.Properties.Resources.AlleVia_Common_Base_STRING });
			AddProvider(res);
		}

		public void AddProvider(ILRSProvider p)
		{
			AddProvider(p, _defaultRecipe);
		}

		/// <summary>
		/// Claims every namespace the provider lists; a namespace that is already claimed is logged
		/// as critical and then reassigned to the new provider with recipe r. Namespaces already
		/// cached keep their loaded items.
		/// </summary>
		public void AddProvider(ILRSProvider p, Recipe r)
		{
			_providers.Add(p);
			foreach (string s in p.GetNamespaces())
			{
				if (_namespaces.ContainsKey(s)) Singleton<Trace>.Instance.TraceEvent(TraceEventType.Critical, string.Format("A namespace {0} is in more providers: {1}, {2}", s, _namespaces[s].GetType().Name, p.GetType().Name));
				_namespaces[s] = p;
				_recipes[s] = r;
			}
		}

		private string GetAssemblyDir()
		{
			if (CommonFlags.DEBUG)
				return Path.GetDirectoryName(Assembly.GetAssembly(GetType()).Location);
			else
				return Path.GetDirectoryName(Assembly.GetAssembly(GetType()).Location);
		}

		#region Language and Symbols
		/// <summary>
		/// Example: a value of 2 gives "EN"; negative values also fall back to the name.
		/// </summary>
		public static string LangToSymbol(Language lang)
		{
			// A value without a symbol (MulLang) gives its name.
			return (int)lang >= 0 && (int)lang < LangSymbols.Length ? LangSymbols[(int)lang] : lang.ToString();

		}
		/// <summary>
		/// Case-insensitive through ToUpper: "fr" finds "FR" at index 3 and gives the value 3; an
		/// unknown symbol gives index -1, which LangFromIdx turns into the value 0.
		/// </summary>
		public static Language LangFromSymbol(string symbol)
		{
			return LangFromIdx(Array.IndexOf(LangSymbols, symbol.ToUpper()));
		}

		/// <summary>
		/// Indexes IsLatin by the enum value, so it covers the same values 0 to 14 as LangSymbols.
		/// </summary>
		public static bool IsLangLatin(Language lang)
		{
			return IsLatin[(int)lang];
		}

		/// <summary>
		/// Takes the first LCID listed, e.g. English gives 1033; a language with no entry in LCIDs
		/// throws KeyNotFoundException.
		/// </summary>
		public static int LangToLCID(Language lang)
		{
			return LCIDs[lang][0];
		}

		/// <summary>
		/// Scans every list, e.g. 3084 gives French; an LCID in no list gives English.
		/// </summary>
		public static Language LangFromLCID(int lcid)
		{
			if (LCIDs.Any(item => item.Value.Contains(lcid)))
				return LCIDs.Where(item => item.Value.Contains(lcid)).FirstOrDefault().Key;

			return Language.English;
		}

		/// <summary>
		/// Applied to every namespace-based coded string after the $N$ expansion; see
		/// GetStrReplaced.
		/// </summary>
		protected Dictionary<string, string> replStrings = new Dictionary<string, string>();
		#endregion

		#region static functions
		/// <summary>
		/// E.g. "MyApp.Forms" gives "MyApp.Forms-STRINGS", the same form the indexers look up.
		/// </summary>
		public static string GetStringNS(string ns)
		{
			return BuildNSP(ns, STRINGS);
		}
		#endregion

		#region Properties
		public Language Language
		{
			set { if (_TestMode) return; _language = value; }
			get
			{
				if (_TestMode)
					return _TestModeInfo.Language;

				return _language;
			} 
		}

		private static ReadOnlyCollection<Language> _languages;
		public static ReadOnlyCollection<Language> Languages
		{
			get { return _languages; }
		}
		public bool SAVEMODE
		{
			set { _SAVE_MODE = value; }
			get { return _SAVE_MODE; }
		}
		public bool CHECKMODE { get; set; }
		
		public bool TestMode { get { return _TestMode; } }
		#endregion
		#region indexer
		/// <summary>
		/// Every indexer appends "-STRINGS" to the namespace, or uses GLOBAL when none is given,
		/// and in debug builds marks the lookup for saving. This form reads "GLOBAL-STRINGS" in the
		/// current Language.
		/// </summary>
		public string this[string key, string defaultValue]
		{
			get
			{
				if (CommonFlags.DEBUG)
					_SaveNextItem = true;

				return GetStrCoded(BuildNSP(GLOBAL, STRINGS), key, defaultValue);
			}
		}
		public string this[string ns, string key, string defaultValue]
		{
			get
			{
				if (CommonFlags.DEBUG)
					_SaveNextItem = true;

				string namesp = BuildNSP(ns, STRINGS);
				return GetStrCoded(namesp, key, defaultValue);
			}
		}
		/// <summary>
		/// property selects a named value of the item instead of its main value, as LoadAction does
		/// with "ToolTip".
		/// </summary>
		public string this[string ns, string key, string property, string defaultValue]
		{
			get
			{
				if (CommonFlags.DEBUG)
					_SaveNextItem = true;

				string namesp = BuildNSP(ns, STRINGS);
				return GetStrCoded(namesp, key, property, defaultValue, Language);
			}
		}

		/// <summary>
		/// Reads a given language without changing Language; GetTranslations uses the namespace
		/// form below.
		/// </summary>
		public string this[string key, string defaultValue, Language lang]
		{
			get
			{
				if (CommonFlags.DEBUG)
					_SaveNextItem = true;

				return GetStrCoded(BuildNSP(GLOBAL, STRINGS), key, defaultValue, lang);
			}
		}
		public string this[string ns, string key, string defaultValue, Language lang]
		{
			get
			{
				if (CommonFlags.DEBUG)
					_SaveNextItem = true;

				string namesp = BuildNSP(ns, STRINGS);
				return GetStrCoded(namesp, key, defaultValue, lang);
			}
		}
		#endregion

		/// <summary>
		/// Looks in GLOBAL with "#" plus the key as default, so a missing translation shows e.g.
		/// "#Title".
		/// </summary>
		public IDictionary<Language, string> GetTranslations(string key)
		{
			return GetTranslations(GLOBAL, key, "#" + key);
		}

		/// <summary>
		/// One lookup per language in Languages other than Empty; a null key returns null instead
		/// of a dictionary.
		/// </summary>
		public IDictionary<Language, string> GetTranslations(string ns, string key, string defaultValue)
		{
			if (key == null)
				return null;

			return (from language in Languages
					where language != Language.Empty
					select language)
					.ToDictionary(language => language,
						language => this[ns, key, defaultValue, language]);
		}

		/// <summary>
		/// Returns the cached value or the default with only the debug check marker added, without
		/// $N$ expansion or replacements.
		/// </summary>
		public string GetStrUncoded(string ns, string id, string property, string defaultValue, Language lng)
		{
			return CheckStr(GetStrUncodedCore(ns, id, property, defaultValue, lng));
		}
		private string GetStrUncodedCore(string ns, string id, string property, string defaultValue, Language lng)
		{
			// Loading first fills _items for lng, and in save or test mode for every language,
			// before the cache is read below.
			LRSNamespaceItem namesp = LoadNamespace(ns, lng);
			if (ns == null || id == null)
			 return defaultValue;
		
			// In debug save mode, a lookup flagged by _SaveNextItem records defaultValue into the
			// item and returns what was stored.
			if (CommonFlags.DEBUG)
				if (_SAVE_MODE)
					if (_SaveNextItem)
						return SaveItem(ns, id, property, defaultValue, lng);

			// Three-level cache lookup by language slot, namespace and item id; any miss yields
			// defaultValue.
			int idxlang = (int)lng;
			if (_items[idxlang] != null && _items[idxlang].ContainsKey(ns) && _items[idxlang][ns].ContainsKey(id))
			{
				string s;
				LRSItem _LRSItem = _items[idxlang][ns][id];
				s = _LRSItem.GetValue(property);
				// While a form is loading in test mode, TestModeInfo decides the result from the
				// found value and the default.
				if (_TestMode && _TestModeInForm)
				{
					return _TestModeInfo.GetResultValue(s, defaultValue, property, ns, id, _items);
				}

				// An item that exists but has a null or empty value also falls back to the
				// default.
				if (string.IsNullOrEmpty(s))
					return defaultValue;
				return s;
			}
			else return defaultValue;
		}
		/// <summary>
		/// Item-based variant used by Load; it has no _SaveNextItem check, so in debug save mode it
		/// always saves.
		/// </summary>
		private string GetStrUncoded(LRSItem li, string property, string defaultvalue, string ns)
		{
			if (CommonFlags.DEBUG)
				if (_SAVE_MODE) return SaveItem(li, property, defaultvalue);

			string s = li.GetValue(property);
			if (_TestMode && _TestModeInForm)
				return
					_TestModeInfo.GetResultValue(s, defaultvalue, li, ns, property, _items);
			if (string.IsNullOrEmpty(s))
				return defaultvalue;
			return s;
		}

		/// <summary>
		/// Prefixes "%" in debug builds when CHECKMODE is on, e.g. "OK" becomes "%OK".
		/// </summary>
		internal string CheckStr(string text)
		{
			return CommonFlags.DEBUG && CHECKMODE ? "%" + text : text;
		}

		/// <summary>
		/// Builds the display string from the modifiers and then the key. Each modifier found is
		/// appended as its localized name plus "+" and removed with XOR, so the switch sees only
		/// the key code. Keys.Control | Keys.Shift | Keys.D5 gives "CTRL+SHIFT+5" with the default
		/// names, and Keys.F5 reaches the default case and gives "F5".
		/// </summary>
		public static string ShortCut(Keys what)
		{
			LRS lrs = Singleton<LRS>.Instance;

			// Keys.None on its own gives the localized "None"; a modifier with no key reaches case
			// Keys.None below, e.g. Keys.Control gives "CTRL+???".
			if (what == Keys.None) return lrs["AlleVia.Common.Base", "None", "None"];

			StringBuilder sb = new StringBuilder();

			if (Utils.TestFlag((int)what, (int)Keys.Control))
			{
				sb.Append(lrs["AlleVia.Common.Base", "CTRL", "CTRL"] + "+");
				what ^= Keys.Control;
			}
			if (Utils.TestFlag((int)what, (int)Keys.Shift))
			{
				sb.Append(lrs["AlleVia.Common.Base", "SHIFT", "SHIFT"] + "+");
				what ^= Keys.Shift;
			}
			if (Utils.TestFlag((int)what, (int)Keys.Alt))
			{
				sb.Append(lrs["AlleVia.Common.Base", "ALT", "ALT"] + "+");
				what ^= Keys.Alt;
			}
			string res = "";

			switch (what)
			{
				case Keys.Add:
					res = "Num +";
					break;
				case Keys.Apps:
				case Keys.BrowserBack:
				case Keys.BrowserForward:
				case Keys.BrowserRefresh:
				case Keys.BrowserStop:
				case Keys.BrowserSearch:
				case Keys.BrowserFavorites:
				case Keys.BrowserHome:
				case Keys.Attn:
				case Keys.Crsel:
				case Keys.Cancel:
				case Keys.Clear:
				case Keys.Capital:
					res = "???";
					break;
				case Keys.D0:
					res = "0";
					break;
				case Keys.D1:
					res = "1";
					break;
				case Keys.D2:
					res = "2";
					break;
				case Keys.D3:
					res = "3";
					break;
				case Keys.D4:
					res = "4";
					break;
				case Keys.D5:
					res = "5";
					break;
				case Keys.D6:
					res = "6";
					break;
				case Keys.D7:
					res = "7";
					break;
				case Keys.D8:
					res = "8";
					break;
				case Keys.D9:
					res = "9";
					break;
				case Keys.Decimal:
					res = "Num .";
					break;
				case Keys.Divide:
					res = "Num /";
					break;
				case Keys.Down:
					res = "v";
					break;
				case Keys.Left:
					res = "<";
					break;
				case Keys.MediaNextTrack:
				case Keys.MediaPreviousTrack:
				case Keys.MediaStop:
				case Keys.MediaPlayPause:
				case Keys.LaunchMail:
				case Keys.LaunchApplication1:
				case Keys.LaunchApplication2:
				case Keys.EraseEof:
				case Keys.NoName:
				case Keys.KeyCode:
				case Keys.ProcessKey:
				case Keys.Packet:
				case Keys.Play:
				case Keys.Zoom:
				case Keys.Pa1:
				case Keys.OemClear:
					res = "???";
					break;
				// A modifier key pressed by itself returns only the prefix, e.g. Keys.Shift |
				// Keys.ShiftKey gives "SHIFT+".
				case Keys.ShiftKey:
				case Keys.ControlKey:
				case Keys.Menu:
					return sb.ToString();
				case Keys.Multiply:
					res = "*";
					break;
				// Keys.Next has the same value as Keys.PageDown, so this case covers both.
				case Keys.Next:
					res = lrs["AlleVia.Common.Base", "Page_Down", "Page_Down"];
					break;
				case Keys.Oem8:
					res = "???";
					break;
				case Keys.OemSemicolon:
					res = ";";
					break;
				case Keys.OemPipe:
					res = "\\";
					break;
				case Keys.OemCloseBrackets:
					res =
								res = "]";
					break;
				case Keys.OemQuotes:
					res = "\"";
					break;
				case Keys.OemBackslash:
					res = "\\";
					break;
				case Keys.OemMinus:
					res = "-";
					break;
				case Keys.OemOpenBrackets:
					res = "[";
					break;
				case Keys.OemPeriod:
					res = ".";
					break;
				case Keys.OemQuestion:
					res = "?";
					break;
				case Keys.Oemcomma:
					res = ",";
					break;
				case Keys.Oemplus:
					res = "+";
					break;
				case Keys.Oemtilde:
					res = "~";
					break;
				case Keys.PageUp:
					res = lrs["AlleVia.Common.Base", "Page_Up", "Page_Up"];
					break;
				case Keys.Right:
					res = "->";
					break;
				case Keys.Select:
				case Keys.Print:
				case Keys.Snapshot:
				case Keys.Sleep:
				case Keys.VolumeMute:
				case Keys.VolumeDown:
				case Keys.VolumeUp:
				case Keys.SelectMedia:
				case Keys.Separator:
				case Keys.XButton1:
				case Keys.XButton2:
				case Keys.Pause:
					res = "???";
					break;
				case Keys.Subtract:
					res = "Num -";
					break;
				case Keys.Up:
					res = "^";
					break;
				case Keys.Back:
					res = lrs["AlleVia.Common.Base", "Back", "Back"];
					break;
				case Keys.LineFeed:
				case Keys.MButton:
				case Keys.Modifiers:
				case Keys.None:
					res = "???";
					break;
				case Keys.IMEConvert:
				case Keys.IMENonconvert:
				case Keys.IMEAccept:
				case Keys.IMEModeChange:
				case Keys.FinalMode:
				case Keys.HanjaMode:
				case Keys.JunjaMode:
				case Keys.KanaMode:
					res = "???";
					break;
				default:
					res = what.ToString();
					break;
			}

			sb.Append(res);
			return sb.ToString();
		}

		/// <summary>
		/// Keys are "EnumType.Value" in the ns-STRINGS namespace, with "#Value" as default; there
		/// is one entry per language except Empty.
		/// </summary>
		public IDictionary<Language, string> GetEnumTranslations<TEnum>(string ns, TEnum value)
		{
			string enumName = typeof(TEnum).Name;
			return (from language in Languages
					where language != Language.Empty
					select language)
					.ToDictionary(language => language,
						language => this[ns, enumName + DELIM + value, NOTFOUND + value, language]);
		}

		/// <summary>
		/// E.g. an enum Color with value Red in ns "App" reads the key "Color.Red" from
		/// "App-STRINGS" and falls back to "#Red".
		/// </summary>
		public string GetEnum<E>(string ns, E value)
		{
			string name = typeof(E).Name;
			return this[ns, name + "." + value, NOTFOUND + value];
		} 
		
		public string GetEnum<E>(E value)
		{
			return this.GetEnum<E>(GLOBAL, value);
		}

		/// <summary>
		/// Enum.ToObject turns a boxed underlying number into the enum member, so the key uses the
		/// member name rather than the digits; a null value gives an empty string.
		/// </summary>
		public string GetEnum(string ns, Type enumType, object value)
		{
			if (value == null) return "";
			string name = enumType.Name;
			string sv = Enum.ToObject(enumType, value).ToString();
			return this[ns, name + "." + sv, NOTFOUND + sv];
		}
		public string GetEnum(Type enumType, object value)
		{
			return GetEnum(GLOBAL, enumType, value);
		}
		/// <summary>
		/// No LangRes is passed, so each action's own LRSable flag decides. The empty path still
		/// gets a delimiter from Build, giving keys like ".Save".
		/// </summary>
		public void LoadALP(ActionListProvider alp, string Namespace)
		{
			foreach (Action a in alp.Actions)
			{
				LoadAction(null, a, "", Namespace);
			}
		}

		public void Load(LangRes rs)
		{
			#region Localize Part			
			// Enables test-mode result rewriting for this form load only.
			_TestModeInForm = true;
			#endregion

			try
			{
				// An empty namespace defaults to the namespace of the form's own type.
				if (rs.Namespace == "")
				{
					rs.Namespace = rs.Parent.GetType().Namespace;
				}


				OnRootControlLoading(new ControlEventArgs(rs.Parent));
				LRSNamespaceItem nsp = LoadNamespace(rs.Namespace, _language);
				// controlClass is the first segment of every item key for this form, e.g.
				// "MainForm.okButton".
				string controlClass = string.IsNullOrEmpty(rs.ControlClass) ? rs.Parent.GetType().Name : rs.ControlClass;

				// Tooltips are only gathered here; their texts are set per control inside
				// LoadControl.
				List<Component> ToolTips = new List<Component>();

				LRSOption opt;
				foreach (Component comp in rs.GetAllComponents())
				{
					opt = rs.IsLrsable(comp);
					// Only Yes and Yes_Break components are localized; No and Break skip the
					// component.
					if (opt == LRSOption.Yes || opt == LRSOption.Yes_Break)
					{
						if (comp is ToolTip) ToolTips.Add(comp);
						if (comp is HelpProvider) LoadHelp(comp as HelpProvider, controlClass, rs.Namespace);
						if (comp is ContextMenuStrip)
						{
							ContextMenuStrip cms = comp as ContextMenuStrip;
							LRSItem li = nsp.GetItem(Build(controlClass, cms.Name));
							// _recipes has an entry here because loading the namespace above
							// registers the default recipe for any namespace that has none.
							LRSReflect.LoadProperties(cms, li, _recipes[nsp.Namespace], rs);
						}
						if (comp is Menu)
						{
							Menu men = comp as Menu;
							LRSItem li = nsp.GetItem(Build(controlClass, men.Name));
							LRSReflect.LoadProperties(men, li, _recipes[nsp.Namespace], rs);
						}
						else if (comp is Action) LoadAction(rs, comp as Action, controlClass, rs.Namespace);
					}
				}
				// The root control is keyed by controlClass itself, and its children extend that
				// path.
				LoadControl(rs, rs.Parent, controlClass, nsp, ToolTips);
			}
			finally
			{
				#region Localize Part
				_TestModeInForm = false;
				#endregion
			}

		}
		/// <summary>
		/// Recursive walk keyed by a dotted path. Break skips the control and all its children; No
		/// skips the control but still visits its children; Yes localizes it and recurses;
		/// Yes_Break localizes it and stops.
		/// </summary>
		private void LoadControl(LangRes res, Control ctrl, string path, LRSNamespaceItem lni, List<Component> cmps)
		{
			LoadControlEventArgs lrsable = new LoadControlEventArgs(ctrl, res.IsLrsable(ctrl));
			OnControlLoading(lrsable);

			switch (lrsable.Lrsable)
			{
				case LRSOption.Break:
					return;
				case LRSOption.No:
					break;
				case LRSOption.Yes:
				case LRSOption.Yes_Break:
					#region LoadControl
					LRSItem li = lni.GetItem(path);

					ProcessExtenderProviders(ctrl, cmps, li);

					// The current Text serves as the default; TextBox and ComboBox are excluded,
					// and empty text is never looked up.
					if (ctrl.Text != "" && !(ctrl is TextBox) && !(ctrl is ComboBox))
						ctrl.Text = GetStrCoded(li, ctrl.Text, lni.Namespace);

					LRSReflect.LoadProperties(ctrl, li, _recipes[lni.Namespace], res);

					OnControlLoaded(new ControlLoadedEventArgs(ctrl, li));

					if (lrsable.Lrsable == LRSOption.Yes_Break)
						return;
					break;
					#endregion LoadControl
			}

			// E.g. path "MainForm.panel1" with a child okButton gives "MainForm.panel1.okButton".
			foreach (Control child in ctrl.Controls)
			{
				LoadControl(res, child, Build(path, child.Name), lni, cmps);
			}

		}

		/// <summary>
		/// With a LangRes only exactly LRSOption.Yes passes, so Yes_Break actions are skipped;
		/// without one, the action's LRSable flag decides.
		/// </summary>
		private void LoadAction(LangRes rs, Action act, string path, string Namespace)
		{

			if (!(rs == null))
			{
				if (rs.IsLrsable(act) != LRSOption.Yes) return;
			}
			else if (!act.LRSable) return;

			string name = Build(path, act.Name);

			if (CommonFlags.DEBUG) _SaveNextItem = true;
			if (act.Text != "") act.Text = GetStrCoded(Namespace, name, act.Text);

			// The flag is set again before the tooltip lookup so that both strings can be saved in
			// save mode.
			if (CommonFlags.DEBUG) _SaveNextItem = true;
			// The tooltip is the "ToolTip" property of the same item that holds the action text.
			if (act.ToolTipText != "") act.ToolTipText = GetStrCoded(Namespace, name, TOOLTIP, act.ToolTipText, Language);

		}
		private void ProcessExtenderProviders(Control c, IEnumerable<Component> cmp, LRSItem li)
		{
			foreach (Component ep in cmp)
			{
				if (ep is ToolTip) LoadToolTip(c, ep as ToolTip, li);
			}
		}
		/// <summary>
		/// The current tooltip is the default, and the text goes into the item's "ToolTip"
		/// property; an empty tooltip is left unchanged.
		/// </summary>
		private void LoadToolTip(Control ctrl, ToolTip tt, LRSItem li)
		{
			string ttt = tt.GetToolTip(ctrl);
			if (ttt != "") tt.SetToolTip(ctrl, GetStrCoded(li, TOOLTIP, ttt, null));
		}

		/// <summary>
		/// Looks up "&lt;control&gt;.Help" with the current HelpNamespace as default, strips "@"
		/// and makes sure the name ends in ".chm". Unless it already contains "\Helps", it becomes
		/// Helps\&lt;name&gt;&lt;symbol&gt;.chm beside the assembly, e.g. "Manual" with the symbol
		/// DE gives "Helps\ManualDE.chm"; if that file is missing, the EN variant is used instead.
		/// </summary>
		private void LoadHelp(HelpProvider hp, string controlname, string ns)
		{
			if (hp == null || string.IsNullOrEmpty(hp.HelpNamespace))
				return;
			string s = GetStrCoded(ns, Build(controlname, "Help"), hp.HelpNamespace);
			if (s == null) return;
			s = s.Replace("@", "");
			if (!s.EndsWith(".chm")) s = s + ".chm";
			hp.HelpNamespace = s;

			if (!hp.HelpNamespace.Contains("\\Helps"))
				hp.HelpNamespace = Path.Combine(GetAssemblyDir(), "Helps\\" + s.Replace(".chm", LangToSymbol(Language) + ".chm"));

			if (!File.Exists(hp.HelpNamespace))
			{
				hp.HelpNamespace = Path.Combine(GetAssemblyDir(), "Helps\\" + s.Replace(".chm", "EN.chm"));
			}
		}

		/// <summary>
		/// Adds or overwrites the replacement for find.
		/// </summary>
		public void AddReplacement(string find, string repl)
		{
			if (replStrings.ContainsKey(find)) replStrings[find] = repl;
			else replStrings.Add(find, repl);
		}
		public void RemoveReplacement(string find)
		{
			if (replStrings.ContainsKey(find)) replStrings.Remove(find);
		}
		/// <summary>
		/// Applies each pair in the dictionary's enumeration order to the result of the previous
		/// one, so the output of one replacement can be replaced again.
		/// </summary>
		private string GetStrReplaced(string s)
		{
			foreach (KeyValuePair<string, string> pair in replStrings)
			{
				s = s.Replace(pair.Key, pair.Value);
			}
			return s;
		}

		/// <summary>
		/// Pipeline for namespace lookups: the raw value with the debug marker, then "$N$" turned
		/// into Environment.NewLine, then the replacement table.
		/// </summary>
		private string GetStrCoded(string ns, string id, string property, string emptyval, Language lng)
		{
			string retVal = GetStrUncoded(ns, id, property, emptyval, lng);
			retVal = retVal.Replace("$N$", Environment.NewLine);
			return GetStrReplaced(retVal);
		}
		private string GetStrCoded(string ns, string id, string emptyval, Language lng)
		{
			return GetStrCoded(ns, id, null, emptyval, lng);
		}
		private string GetStrCoded(string ns, string id, string emptyval)
		{
			return GetStrCoded(ns, id, null, emptyval, Language);
		}
		/// <summary>
		/// Item-based lookups used by Load skip the $N$ and replacement steps and only add the
		/// debug marker.
		/// </summary>
		private string GetStrCoded(LRSItem li, string emptyval, string ns)
		{
			return GetStrCoded(li, null, emptyval, ns);
		}
		private string GetStrCoded(LRSItem li, string property, string emptyval, string ns)
		{
			return CheckStr(GetStrUncoded(li, property, emptyval, ns));
		}
		/// <summary>
		/// In save or test mode every language except Empty is loaded, so all translations are
		/// cached together, and the item for lng is returned; otherwise only lng is loaded.
		/// </summary>
		private LRSNamespaceItem LoadNamespace(string ns, Language lng)
		{
			LRSNamespaceItem lrs = null;
			if (SAVEMODE || _TestMode)
			{
				foreach (Language lang in Languages)
				{
					if (lang == Language.Empty)
						continue;
					if (lang == lng)
						lrs = LoadNamespaceInternal(ns, lang);
					else LoadNamespaceInternal(ns, lang);
				}
			}
			else lrs = LoadNamespaceInternal(ns, lng);


			return lrs;
		}
		private LRSNamespaceItem LoadNamespaceInternal(string ns, Language lng)
		{
			Dictionary<string, LRSNamespaceItem> languages;
			// The per-language slot is created on first use.
			if (_items[(int)lng] == null)
			{
				languages = new Dictionary<string, LRSNamespaceItem>();
				_items[(int)lng] = languages;
			}
			else
				languages = _items[(int)lng];
			LRSNamespaceItem result;
			// A namespace is read from its provider only once per language. On that first load,
			// it gets the default recipe if it has no recipe yet.
			if (!languages.TryGetValue(ns, out result))
			{
				result = new LRSNamespaceItem(ns);
				languages[ns] = result;
				if (!_recipes.ContainsKey(ns)) _recipes[ns] = _defaultRecipe;

				// A namespace that no provider claims stays cached as an empty item, so a provider
				// added later is not asked for it in that language.
				if (_namespaces.ContainsKey(ns))
					foreach (LRSItem li in _namespaces[ns].LoadNamespace(ns, lng))
					{
						result[li.ID] = li;
					}
			}

			OnNamespaceLoaded(new NamespaceLoadedEventArgs(result));
			return result;
		}

		/// <summary>
		/// Joins the parts with '.', e.g. ("Form1", "btnOk") gives "Form1.btnOk"; the trailing
		/// delimiter is removed after the loop.
		/// </summary>
		private static string Build(params string[] what)
		{
			StringBuilder sb = new StringBuilder();
			foreach (string part in what)
			{
				sb.Append(part);
				sb.Append(DELIM);
			}
			sb.Remove(sb.Length - 1, 1);
			return sb.ToString();
		}

		/// <summary>
		/// E.g. ("GLOBAL", "STRINGS") gives "GLOBAL-STRINGS".
		/// </summary>
		private static string BuildNSP(string parent, string child)
		{
			return parent + '-' + child;
		}

		/// <summary>
		/// Fetches or creates the item through the namespace cache, then stores the value in it.
		/// </summary>
		private string SaveItem(string ns, string id, string property, string value, Language lng)
		{
			LRSNamespaceItem lni = LoadNamespace(ns, lng);
			return SaveItem(lni.GetItem(id), property, value);
		}
		private string SaveItem(LRSItem li, string property, string value)
		{
			string retVal = value;
			if (!li.HasProperty(property)) retVal = SAVEMODE_PREFIX + value;
			li.SetValue(property, retVal, false);
			return li.GetValue(property);
		}

		/// <summary>
		/// A value not defined in Language, such as -1 from a failed symbol search, maps to 0.
		/// </summary>
		private static Language LangFromIdx(int idxLang)
		{
			return (Language)(Enum<Language>.IsDefined(idxLang) ? idxLang : 0);
		}
		public void Save() { Save(false); }
		/// <summary>
		/// Acts only in debug builds with save mode on and a DebugProvider first in the list. With
		/// DebugOnly, the namespaces of every other provider are collected and passed, together
		/// with the whole cache, to DebugProvider.Save.
		/// </summary>
		public void Save(bool DebugOnly)
		{
			if (CommonFlags.DEBUG)
				if (_SAVE_MODE && _providers[0] is DebugProvider)
				{
					SortedSet<string> namespaces = new SortedSet<string>();
					if (DebugOnly)
					{
						foreach (ILRSProvider p in _providers)
							if (!(p is DebugProvider))
							{
								foreach (string s in p.GetNamespaces())
									if (!namespaces.Contains(s)) namespaces.Add(s);
							}
					}
					(_providers[0] as DebugProvider).Save(_items, namespaces);
				}
		}
	}
}
