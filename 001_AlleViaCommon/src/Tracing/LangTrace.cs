/*
 * Routes language and text trace output to listeners. LangTrace keeps its own listener list and
 * hands each entry to it. Listeners derived from TraceListener<TraceInfo> get the struct itself.
 * Any other listener gets the entry's ToString text through the usual filter and TraceEvent path.
 * TraceFilter<T> turns the data array of a standard filter call back into an activity and entries,
 * and Trace wraps a TraceSource for plain text. Both traces are created once per process through
 * Singleton, which calls their private constructors.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace AlleVia.Common
{
    /// <summary>
    /// A trace listener that takes LangTrace entries (structs of type T) besides plain text.
    /// </summary>
    public abstract class TraceListener<T> : TraceListener where T : struct
    {
        /// <summary>
        /// Receives entries as structs; LangTrace passes a null activity and a one-element
        /// sequence.
        /// </summary>
        public abstract void TraceInfo(TraceEventCache eventCache, string source, T? activityInfo, TraceEventType eventType, IEnumerable<T> infos);

        /// <summary>
        /// Text written through the base TraceListener paths is dropped, so such a listener reports
        /// only through TraceInfo.
        /// </summary>
        public override void Write(string message) { }
        public override void WriteLine(string message) { }
    }

    /// <summary>
    /// A trace filter deciding on LangTrace entries. The base ShouldTrace gets the activity as the
    /// first element of data and the entries as the rest.
    /// </summary>
    public abstract class TraceFilter<T> : TraceFilter where T : struct
    {
        public abstract bool ShouldTrace(TraceEventCache cache, string source, TraceEventType eventType, T? activityInfo, IEnumerable<T> infos);

        /// <summary>
        /// Unpacks data in this way: data[0] becomes the activity only when it is a boxed T, and
        /// later items that are not T are skipped. Null data gives no activity and no entries.
        /// </summary>
        public override bool ShouldTrace(TraceEventCache cache, string source, TraceEventType eventType, int id, string formatOrMessage, object[] args, object data1, object[] data)
        {
            T? activity = data != null && data.Length > 0 ? data[0] as T? : null;
            IEnumerable<T> infos = data == null ? Enumerable.Empty<T>() : data.Skip(1).OfType<T>();
            return ShouldTrace(cache, source, eventType, activity, infos);
        }
    }

    /// <summary>
    /// Process-wide trace of texts.
    /// </summary>
    public class Trace : Singleton<Trace>
    {
        private readonly TraceSource _source;

        private Trace()
        {
            // SourceLevels.All lets every event type through the source switch, leaving the choice
            // to the listeners' filters.
            _source = new TraceSource(CommonFlags.ApplicationPrefix + "Trace", SourceLevels.All);
        }

        public TraceListenerCollection Listeners
        {
            get { return _source.Listeners; }
        }

        public void TraceEvent(TraceEventType eventType, string message)
        {
            _source.TraceEvent(eventType, 0, message);
        }
    }

    /// <summary>
    /// Process-wide trace of language entries (namespace, key, text, exception) to the
    /// registered listeners.
    /// </summary>
    public class LangTrace : Singleton<LangTrace>
    {
        public struct TraceInfo
        {
            public string ns;
            public string key;
            public string text;
            public Exception exception;
            public object[] args;
            public DateTime time;

            public override string ToString()
            {
                return ns + "." + key + ": " + text;
            }
        }

        /// <summary>
        /// Guarded by locking the list itself; the Contains check in RegisterListener keeps one
        /// entry per listener.
        /// </summary>
        private readonly List<TraceListener> _listeners = new List<TraceListener>();

        private LangTrace() { }

        public string Source { get; set; } = "LangTrace";

        public void RegisterListener(TraceListener listener)
        {
            lock (_listeners)
                if (!_listeners.Contains(listener)) _listeners.Add(listener);
        }

        public void UnregisterListener(TraceListener listener)
        {
            lock (_listeners)
                _listeners.Remove(listener);
        }

        public void TraceEvent(TraceEventType eventType, Exception ex, string ns, string key, string text)
        {
            Dispatch(eventType, new TraceInfo { ns = ns, key = key, text = text, exception = ex, time = DateTime.Now });
        }

        /// <summary>
        /// An entry of category ns whose key is the source's type name and whose text is the
        /// arguments joined.
        /// </summary>
        public void TraceEvent(TraceEventType eventType, object source, string category, params object[] args)
        {
            // Example: source an InvalidOperationException, category "IO", args "x" and 3. These
            // give key "InvalidOperationException", text "x 3" and the exception attached, and a
            // plain listener gets "IO.InvalidOperationException: x 3".
            Dispatch(eventType, new TraceInfo
            {
                ns = category,
                key = source == null ? "" : source.GetType().Name,
                text = args == null ? "" : string.Join(" ", args),
                exception = source as Exception,
                args = args,
                time = DateTime.Now
            });
        }

        private void Dispatch(TraceEventType eventType, TraceInfo info)
        {
            TraceListener[] listeners;
            // Copies the list under the lock, so listeners are called without holding it and may
            // register or unregister while an entry is dispatched.
            lock (_listeners) listeners = _listeners.ToArray();
            TraceEventCache cache = new TraceEventCache();
            foreach (TraceListener l in listeners)
            {
                TraceListener<TraceInfo> tl = l as TraceListener<TraceInfo>;
                // Typed listeners get the entry with no filter check here. Other listeners pass
                // through their Filter with the entry's text as message and null data, then get
                // that text with id 0.
                if (tl != null)
                    tl.TraceInfo(cache, Source, null, eventType, new[] { info });
                else if (l.Filter == null || l.Filter.ShouldTrace(cache, Source, eventType, 0, info.ToString(), null, null, null))
                    l.TraceEvent(cache, Source, eventType, 0, info.ToString());
            }
        }
    }
}
