/*
 * Lists subtract directions; the members take implicit values 0, 1 and 2 in declared order.
 */
namespace SolidEdge.Part.Interop
{
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;

	[TypeIdentifier("8A7EFA42-F000-11D1-BDFC-080036B4D502", "SolidEdge.Part.Interop.SESubtractDirection")]
	public enum SESubtractDirection
	{
		igSubtractDirectionNone,
		igSubtractDirectionRight,
		igSubtractDirectionLeft
	}
}
