/*
 * Forwards trace events to the subscribers of OnLogRecieved when its TraceFileLogFilter accepts
 * them.
 */
namespace AlleVia.Common.Tracing.Logs.FileLogs
{
    using System;
    using System.Diagnostics;

    internal class TraceFileLogListener : TraceListener<LangTrace.TraceInfo>
    {
        public delegate void LogRecieved(TraceEventCache eventCache, string source, LangTrace.TraceInfo? activityInfo, TraceEventType eventType, System.Collections.Generic.IEnumerable<LangTrace.TraceInfo> infos);

        public event LogRecieved OnLogRecieved;

        public override void TraceInfo(TraceEventCache eventCache, string source, LangTrace.TraceInfo? activityInfo, TraceEventType eventType, System.Collections.Generic.IEnumerable<LangTrace.TraceInfo> infos)
        {
            // Without a subscriber the event is dropped before the filter runs.
            if (this.OnLogRecieved == null) return;                

            // Calls the eight-argument ShouldTrace overload with id 0, an empty message and null
            // args. The activity info is passed as the only element of the data array.
            if (this.Filter.ShouldTrace(eventCache, source, eventType, 0, "", null, null, new Object[] { activityInfo }))
            {
                this.OnLogRecieved(eventCache, source, activityInfo, eventType, infos);
            }
        }

        internal TraceFileLogListener(TraceFileLogFilter filter)
        {
            this.Filter = filter;
        }
    }
}
