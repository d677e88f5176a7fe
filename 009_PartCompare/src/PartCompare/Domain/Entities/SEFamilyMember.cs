/*
 * Describes one family member, built from a bare display name, from a part family member, or from
 * an assembly family member with a document path passed in by the caller.
 */
using SolidEdge.Assembly.Interop;

namespace PartCompare.Domain.Entities
{
	public class SEFamilyMember
	{
		public bool IsUpToDate { get; }

		public string DisplayName { get; }

		public string DocumentName { get; }

		public SEFamilyMember(string displayName)
		{
			DisplayName = displayName;
			IsUpToDate = true;
		}

		public SEFamilyMember(SolidEdge.Part.Interop.FamilyMember member)
		{
			// Any part status other than up to date marks the member as stale. The other two
			// constructors always report up to date.
			IsUpToDate = member.Status == SolidEdge.Part.Interop.FamilyMemberStatusConstants.seStatusUpToDate;
			DisplayName = member.DisplayName;
			DocumentName = member.DocumentName;
		}

		public SEFamilyMember(AssemblyFamilyMember member, string documentPath)
		{
			IsUpToDate = true;
			DisplayName = member.MemberName;
			DocumentName = documentPath;
		}
	}
}
