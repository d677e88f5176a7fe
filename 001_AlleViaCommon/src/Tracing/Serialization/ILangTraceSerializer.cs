using System.Diagnostics;
using System.Xml.Linq;
using static AlleVia.Common.LangTrace;

namespace AlleVia.Common.Tracing.Serialization
{
	/// <summary>
	/// Represents an object which is capable to handle serialization of <see cref="TraceInfo"/>.
	/// </summary>
	public interface ILangTraceSerializer
	{
		/// <summary>
		/// Serializes the specified event cache.
		/// </summary>
		/// <param name="eventCache">The event cache.</param>
		/// <param name="source">The source.</param>
		/// <param name="activityInfo">The activity info.</param>
		/// <param name="eventType">Type of the event.</param>
		/// <param name="traceInfo">The trace info.</param>
		XElement Serialize(TraceEventCache eventCache, string source, TraceInfo? activityInfo, TraceEventType eventType, TraceInfo traceInfo);
	}
}
