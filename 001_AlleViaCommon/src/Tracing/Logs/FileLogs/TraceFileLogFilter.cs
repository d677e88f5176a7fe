/*
 * Decides by activity and severity whether a trace event reaches a file log.
 */
namespace AlleVia.Common.Tracing.Logs.FileLogs
{
    using System.Diagnostics;

    internal class TraceFileLogFilter : TraceFilter<LangTrace.TraceInfo>
    {
        internal string ActivityKey { get; private set; }

        internal TraceEventType EventType { get; private set; }

        public override bool ShouldTrace(TraceEventCache cache, string source, TraceEventType eventType, LangTrace.TraceInfo? activityInfo, System.Collections.Generic.IEnumerable<LangTrace.TraceInfo> infos)
        {
            // An empty ActivityKey accepts events from any activity. Otherwise the event needs an
            // activity whose key matches exactly.
            if (this.ActivityKey != "")
            {
                if (!activityInfo.HasValue) return false;

                if (this.ActivityKey != activityInfo.Value.key) return false;
            }

            // TraceEventType values grow as severity drops. With EventType set to Warning (4),
            // Critical (1) and Error (2) pass, and Information (8) is rejected.
            return this.EventType >= eventType;
        }

        internal TraceFileLogFilter(TraceEventType EventType, string activityKey)
        {
            this.EventType = EventType;
            this.ActivityKey = activityKey;
        }
    }
}
