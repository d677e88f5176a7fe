/*
 * Holds the outcome of one comparison. The settings are fixed by the constructor, while the
 * legend, the result model, both documents' properties and the face, body and assembly data are
 * set afterwards. The collections start empty rather than null, so they can be enumerated before
 * anything is assigned.
 */
using System.Collections.Generic;
using System.Linq;
using PartCompare.Application.Identity;

namespace PartCompare.Domain.Entities
{
	public class ComparisonResult
	{
		public ComparisonSettings Settings { get; }

		public ComparisonLegend Legend { get; set; }

		public string ResultModel { get; set; }

		public DocumentProperties ReferenceModelProperties { get; set; }

		public DocumentProperties WorkingModelProperties { get; set; }

		/// <summary>
		/// Body entries are bytes, so each one is limited to values 0 to 255.
		/// </summary>
		public HashSet<byte> OverlapedBodies { get; set; } = new HashSet<byte>();

		public IEnumerable<FaceInfo> RemoveExceptFaces { get; set; } = Enumerable.Empty<FaceInfo>();

		public IEnumerable<FaceInfo> CommonExceptFaces { get; set; } = Enumerable.Empty<FaceInfo>();

		public Dictionary<string, string> AssemblyCompare { get; set; } = new Dictionary<string, string>();

		public ComparisonResult(ComparisonSettings settings)
		{
			Settings = settings;
		}
	}
}
